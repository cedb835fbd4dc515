' Nested parts of MyDAF: oAgUsDev opens named forms (task document, SMS setup, message history,
' mail accounts, mail sending), polls the database for pending work, shows due messages to the
' session user and keeps task-document reminder rows. All database work goes through oCnx: the
' query is built in its shared aSql string, then read with LDT or run with ESql.
' aCtrlMsgsInmeditoPendientes counts due messages and, if any exist, calls aShowMsgUser.
' aShowMsgUser deletes or marks each message read, may mute it through VerificarConfPartes and
' ActualizaStatusMsg, then displays it. AddTaskDocAgUs always calls DelTaskDocAgUs first, so it
' replaces any earlier rows for the same company, document and channel flag.
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.ServiceProcess


Partial Public Class MyDAF
    Implements IeGoDAF

    Partial Public Class oAgUsDev

        ''' <summary>
        ''' Field order and types follow the Win32 FLASHWINFO layout passed to FlashWindowEx, where
        ''' cbSize must hold the structure's own size.
        ''' </summary>
        Private Structure FLASHWINFO
            Public cbSize As Integer
            Public hwnd As IntPtr
            Public dwFlags As Integer
            Public uCount As Integer
            Public dwTimeout As Integer
        End Structure

        ''' <summary>
        ''' Runs only when aCtrlUsoUser passes; otherwise the function ends without Return and
        ''' yields False. The result is the form's aPushSave, so the caller learns whether the user
        ''' saved.
        ''' </summary>
        Public Function aOpenTaskDoc(ByRef sender As Object, ByRef pDRTaskdoc As DataRow) As Boolean
            If aCtrlUsoUser() = True Then
                Dim xOK As Boolean = False
                ' The wait cursor covers only the config load and form lookup, and it is reset
                ' before ShowDialog so the modal dialog does not keep it.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                oCnx.aCNET.aLoadCnfForm("TaskDoc")
                Dim oForm As Object = oGetObjForm("TaskDoc")
                oForm.aDRTaskDoc = pDRTaskdoc
                System.Windows.Forms.Cursor.Current = Cursors.Default
                oForm.ShowDialog(sender)
                ' aPushSave is read before Dispose, while the form object is still valid.
                xOK = oForm.aPushSave
                oForm.Dispose()
                oForm = Nothing
                Return xOK
            End If
        End Function

        ''' <summary>
        ''' Modal, so the cursor is restored only after the dialog closes and the form is disposed.
        ''' </summary>
        Public Sub aOpenCnfSMSEmpr()
            If aCtrlUsoUser() = True Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim oForm As Object = oGetObj("AgCnfSms")
                oForm.ShowDialog()
                oForm.Dispose()
                oForm = Nothing
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Shown non-modal and never disposed here; the form lives on after this returns.
        ''' </summary>
        Public Sub aOpenViewMsgHistory(xTpo As Byte, xFecha As Date, xOidUsr As Long, xNNUsr As String)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim oForm As Object = oGetObj("GestorAgUs")
            oForm.xTipo = xTpo
            oForm.xFExterna = xFecha
            oForm.xOid_user = xOidUsr
            ' User oid 1 is treated as the automatic sender (aShowMsgUser also deletes its
            ' messages), so a fixed label replaces the name.
            If xOidUsr = 1 Then
                oForm.xNNUser = "Auto-Mensaje "
            Else
                oForm.xNNUser = xNNUsr
            End If
            oForm.Show()
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' True when at least one regprgupdater row is still status 0, was scheduled before now and
        ''' belongs to process TVenta or TUP; for example, two overdue TVenta rows give NroPnd 2, so
        ''' the result is True.
        ''' </summary>
        Public Function aCtrlTareasDAFWin() As Boolean
            With oCnx
                ' aDB.Agente is joined straight to the table name, so it must carry the schema
                ' prefix with its trailing dot.
                Dim rs As DataTable = .LDT("SELECT count(*) as NroPnd FROM " & .aDB.Agente & "regprgupdater WHERE regprgupdater.status = 0 AND regprgupdater.fhprg < Now() AND (proceso='TVenta' or proceso='TUP') ")
                Dim xHaveToDo As Boolean = rs.Rows(0).Item("NroPnd") > 0
                rs.Dispose()
                Return xHaveToDo
            End With
        End Function

        ''' <summary>
        ''' The count uses the same status set (0, 2, 3, 4) and due-time test as aShowMsgUser, so
        ''' the popup routine runs only when it will find rows.
        ''' </summary>
        Public Function aCtrlMsgsInmeditoPendientes() As Boolean
            With oCnx
                .aSql = "SELECT count(*) as NroPnd FROM agente.msgs WHERE " &
                        "(msgs.Status = 0 OR msgs.Status = 2 OR msgs.Status = 3 OR msgs.Status = 4) AND msgs.Oid_UDes = " & .cnx.aDatosSession.OidUser & " AND fh_send <= now()"
                Dim rs As DataTable = .LDT(.aSql)
                If rs.Rows(0).Item("NroPnd") > 0 Then
                    aShowMsgUser()
                End If
            End With
        End Function

        ''' <summary>
        ''' Loads the session user's due messages, oldest first, together with the sender's ident,
        ''' and loads the user's AgendaGrp options once for all rows. Each row is then removed or
        ''' marked read in the database, may be muted by its notification values, and is finally
        ''' displayed.
        ''' </summary>
        Public Sub aShowMsgUser()
            With oCnx
                .aSql = " SELECT msgs.Status, msgs.Oid_UOrg, msgs.values_notification  as Valors, svusers.ident, msgs.FH_Send, msgs.Msg " &
                        " FROM " & .aDB.Agente & "msgs, " & .aDB.Usuarios & "svusers " &
                        " WHERE (msgs.Status = 0 or msgs.Status = 2 or msgs.Status = 3 or msgs.Status = 4 ) And msgs.Oid_UDes = " & .cnx.aDatosSession.OidUser & " AND svusers.oid_user = msgs.Oid_UOrg AND msgs.fh_send <= now() " &
                        "ORDER BY msgs.FH_Send "
                Dim rs As DataTable = .LDT(.aSql)
                Dim xSaltar As Boolean = False
                Dim muteConStatus As Boolean = False
                Dim fh As Date = DateTime.Now
                Dim xDTsct As DataTable

                .aSql = "SELECT * FROM " & .aDB.Usuarios & "syscnfuser "
                .aSql &= "WHERE clave = 'AgendaGrp' "
                .aSql &= "AND oid_user = " & .cnx.aDatosSession.OidUser & " "
                xDTsct = .LDT(.aSql)


                For Each MiDr As DataRow In rs.Rows
                    fh = CDate(MiDr("fh_send"))
                    xSaltar = False
                    muteConStatus = False
                    ' Status only chooses deletion (xSaltar) or plain MessageBox (muteConStatus):
                    ' 0 = read, popup window; 2 = read, MessageBox; 3 = delete, popup window; 4 =
                    ' delete, MessageBox. Deleted messages are still displayed below.
                    Select Case MiDr("Status")
                        Case 0
                        Case 2
                            muteConStatus = True
                        Case 3
                            xSaltar = True
                        Case 4
                            muteConStatus = True
                            xSaltar = True
                    End Select
                    ' Messages from origin 1 are always deleted rather than marked read, whatever
                    ' their status.
                    If MiDr("oid_Uorg") = 1 Then
                        xSaltar = True
                    End If

                    ' A message is matched by status, origin, destination and send time to the
                    ' second, so rows sharing all four are deleted or updated together.
                    If xSaltar = True Then
                        .aSql = "DELETE FROM agente.msgs WHERE Status=" & MiDr("Status") & " AND Oid_UOrg= " & MiDr("Oid_UOrg") & " AND Oid_UDes=" & .cnx.aDatosSession.OidUser & " AND fh_send='" & fh.ToString("yyyy-MM-dd HH:mm:ss") & "'"
                        .ESql(.aSql)
                    Else
                        .aSql = "UPDATE agente.msgs SET Status=1, FH_Read = Now() WHERE Status=" & MiDr("Status") & " AND Oid_UOrg= " & MiDr("Oid_UOrg") & " AND Oid_UDes=" & .cnx.aDatosSession.OidUser & " AND fh_send='" & fh.ToString("yyyy-MM-dd HH:mm:ss") & "'"
                        .ESql(.aSql)
                    End If

                    ' Only rows with notification values, and only when the user has AgendaGrp
                    ' options, can be muted by VerificarConfPartes.
                    If MiDr("valors").trim <> "" Then
                        If xDTsct IsNot Nothing Then
                            If xDTsct.Rows.Count <> 0 Then
                                VerificarConfPartes(MiDr, xDTsct)
                            End If
                        End If
                    End If

                    ' VerificarConfPartes may have set the in-memory status to 1, which suppresses
                    ' display; column lookup on the DataRow ignores case, so "status" reaches
                    ' Status.
                    If MiDr("status") <> 1 Then
                        If muteConStatus Then
                            ' aSql is reused here as the MessageBox caption; the next loop pass
                            ' overwrites it with SQL before any query runs.
                            .aSql = ">> " & MiDr("ident") & ", Fecha: " & Convert.ToDateTime(MiDr("FH_Send")).ToString
                            MessageBox.Show(CStr(MiDr("Msg")), .aSql, MessageBoxButtons.OK, MessageBoxIcon.None)
                        Else
                            ' Status 0 passes True to aOpenAgMsgRead and status 3 passes False;
                            ' status 2 and 4 never reach here.
                            Select Case MiDr("Status")
                                Case 0
                                    aOpenAgMsgRead(MiDr("Msg"), MiDr("oid_Uorg"), MiDr("ident"), True)
                                Case Else
                                    aOpenAgMsgRead(MiDr("Msg"), MiDr("oid_Uorg"), MiDr("ident"), False)
                            End Select
                        End If

                    End If
                Next

            End With
        End Sub


        ''' <summary>
        ''' Splits valors on commas: field 1 is the action (Agregar, Modificar, Borrar, Estado,
        ''' Cerrar) and field 4 is the role (Resp, Tec, Orig). Each option whose valor is 0 and
        ''' whose action and role match sets the row to status 1 in memory and in the database.
        ''' Example: "x,Agregar,a,b,Tec" with OCHKPARADDTEC valor 0 mutes the message. The
        ''' non-short-circuit And reads field 4 whenever an Agregar or Modificar option is present,
        ''' so those expect at least five fields.
        ''' </summary>
        Private Sub VerificarConfPartes(ByVal xDTr As DataRow, ByVal xDT As DataTable)
            Dim xParametro() As String = xDTr("valors").Split(",")
            Dim xConfg As String

            For Each sDRP As DataRow In xDT.Rows
                ' Upper-casing makes the option name match regardless of stored case.
                xConfg = sDRP("opcion").ToString.ToUpper
                Select Case xConfg
                    Case "OCHKPARADDRESPO"
                        If xParametro(1) = "Agregar" And xParametro(4) = "Resp" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARADDTEC"
                        If xParametro(1) = "Agregar" And xParametro(4) = "Tec" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARUDPORIGEN"
                        If xParametro(1) = "Modificar" And xParametro(4) = "Orig" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARUDPTEC"
                        If xParametro(1) = "Modificar" And xParametro(4) = "Tec" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARUDPRESPO"
                        If xParametro(1) = "Modificar" And xParametro(4) = "Resp" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARDEL"
                        If xParametro(1) = "Borrar" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARCHNSTATUS"
                        If xParametro(1) = "Estado" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                    Case "OCHKPARCLOSE"
                        If xParametro(1) = "Cerrar" Then
                            If sDRP("valor") = 0 Then
                                xDTr("status") = 1
                                ActualizaStatusMsg(xDTr("fh_send"))
                            End If
                        End If

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Affects only messages from origin 1 to the session user at the given send time; the time
        ''' string is escaped before being quoted into the SQL.
        ''' </summary>
        Private Sub ActualizaStatusMsg(xfecha As String)
            With oCnx
                .aSql = "UPDATE agente.msgs SET Status = 1 WHERE Oid_UOrg = 1 AND Oid_UDes = " & .cnx.aDatosSession.OidUser & " AND fh_send = '" & MySqlHelper.EscapeString(xfecha) & "'"
                .ESql(.aSql)
            End With
        End Sub

        ''' <summary>
        ''' Schema name is "emp" plus the company oid, with "chan" added for a nonzero channel flag;
        ''' company 7 on a channel gives emp7chan.svdoc and emp7chan.svven. When the document exists
        ''' and its seller has a user, one taskdoc row is written, followed by up to two agentfs
        ''' reminders linked by idcita = the new taskdoc oid. DelTaskDocAgUs later uses that link to
        ''' find them.
        ''' </summary>
        Friend Sub AddTaskDocAgUs(ByVal pOid_empr As Long, ByVal pOid_Doc As Long, ByVal pIsChannel As Byte)
            DelTaskDocAgUs(pOid_empr, pOid_Doc, pIsChannel)
            With oCnx
                Dim xDTp As DataTable
                Dim rs As DataTable
                Dim xOid_taskDoc As Long
                Dim xCuerpo As String
                Dim xNSchm As String = "emp" & pOid_empr
                Dim xNSchmAdic As String = ""
                ' Any byte other than 0 marks a channel company.
                If pIsChannel.ToString.Trim <> "0" Then
                    xNSchm &= "chan"
                End If
                xNSchmAdic = xNSchm
                xNSchm &= ".svdoc"

                ' Both date columns drop the time to 00:00:00: fecha_pre is year-first for storage
                ' and TxtFP is day-first for the reminder text.
                .aSql = " SELECT svdoc.oid_ven, svdoc.num_doc, trim(DATE_FORMAT(svdoc.fecha_pre,'%Y-%m-%d 00:00:00')) as fecha_pre, trim(DATE_FORMAT(svdoc.fecha_pre,'%d-%m-%Y 00:00:00')) as TxtFP" _
                        & " FROM " & xNSchm & " WHERE oid_doc = " & pOid_Doc
                xDTp = .LDT(.aSql)
                ' A new oid is requested before checking that the document exists, so one is taken
                ' even when nothing is inserted.
                xOid_taskDoc = .ObtenerOid(1)
                xCuerpo = ""
                If xDTp.Rows.Count > 0 Then
                    ' The join is filtered by the document's seller on both tables; only the first
                    ' returned row is used below.
                    .aSql = " SELECT svusers.oid_user, svusers.ident, svusers.correo, svven.ntfsdocsag, svven.ntfsdocsem " _
                        & " FROM usuarios.svusers, " & xNSchmAdic & ".svven " _
                        & " WHERE svusers.oid_ven = " & xDTp.Rows(0).Item("oid_ven").ToString & " AND svven.oid_ven = " & xDTp.Rows(0).Item("oid_ven").ToString
                    rs = .LDT(.aSql)
                    If rs.Rows.Count > 0 Then
                        .aSql = "INSERT INTO agente.taskdoc (oid_taskdoc,oid_empr,oid_doc,oid_ven,type_taskdoc,fecha_planning,is_expo,type_doc) " _
                                & "VALUES ('" & xOid_taskDoc & "', '" & pOid_empr & "', '" & pOid_Doc & "', '" & xDTp.Rows(0).Item("oid_ven").ToString & "', '0', '" & MySqlHelper.EscapeString(xDTp.Rows(0).Item("fecha_pre").ToString) & "', '" & pIsChannel & "', 'O')"
                        .ESql(.aSql)

                        xCuerpo = " Notificación automática sistema AgUs. " & Environment.NewLine & Environment.NewLine
                        xCuerpo &= " Recordatorio cumplimiento, fecha previsión: " & xDTp.Rows(0).Item("TxtFP").ToString & Environment.NewLine
                        xCuerpo &= " Presupuesto Nro: " & xDTp.Rows(0).Item("num_doc").ToString & Environment.NewLine

                        ' Agenda reminder (typentfs 4) addressed to the seller's user oid, sent
                        ' only when the seller's ntfsdocsag is not "0".
                        If rs.Rows(0).Item("ntfsdocsag").ToString.Trim <> "0" Then
                            .aSql = "INSERT INTO agente.agentfs (Std,idcita,idperuser,typentfs,fhntfs,medio,txtntfs,rlts,para) " _
                                    & "VALUES  ('0', " & xOid_taskDoc & "," & rs.Rows(0).Item("oid_user").ToString & ", '4', '" & MySqlHelper.EscapeString(xDTp.Rows(0).Item("fecha_pre").ToString) & "', '" & rs.Rows(0).Item("oid_user").ToString & "', '" & MySqlHelper.EscapeString(xCuerpo) & "', 'Pendiente...','" & MySqlHelper.EscapeString(rs.Rows(0).Item("ident").ToString) & "')"
                            .ESql(.aSql)
                        End If

                        ' Email reminder (typentfs 1) to the seller's address, sent only when an
                        ' address exists and ntfsdocsem is not "0".
                        If rs.Rows(0).Item("correo").ToString.Trim <> "" AndAlso rs.Rows(0).Item("ntfsdocsem").ToString.Trim <> "0" Then
                            .aSql = "INSERT INTO agente.agentfs (Std,idcita,idperuser,typentfs,fhntfs,medio,txtntfs,rlts,para) " _
                                    & "VALUES  ('0', " & xOid_taskDoc & ",0, '1', '" & MySqlHelper.EscapeString(xDTp.Rows(0).Item("fecha_pre").ToString) & "', '" & MySqlHelper.EscapeString(rs.Rows(0).Item("correo").ToString) & "', '" & MySqlHelper.EscapeString(xCuerpo) & "', 'Pendiente...','" & MySqlHelper.EscapeString(rs.Rows(0).Item("ident").ToString) & "')"
                            .ESql(.aSql)

                        End If
                    End If
                    rs = Nothing
                End If
                xDTp = Nothing
            End With

        End Sub

        ''' <summary>
        ''' Finds every taskdoc row for the company, document and channel flag, then deletes the
        ''' matching agentfs reminders before the taskdoc row itself.
        ''' </summary>
        Friend Sub DelTaskDocAgUs(ByVal pOid_empr As Long, ByVal pOid_Doc As Long, ByVal pIsChannel As Byte)
            With oCnx
                Dim xDT As DataTable = Nothing
                .aSql = "SELECT * FROM Agente.TaskDoc WHERE taskdoc.oid_empr =" & pOid_empr & " AND taskdoc.oid_doc = " & pOid_Doc & " AND  taskdoc.is_expo = '" & pIsChannel & "'"
                xDT = .LDT(.aSql)
                Dim rw As DataRow
                For Each rw In xDT.Rows
                    .aSql = "DELETE FROM agente.agentfs WHERE agentfs.idcita='" & rw.Item("oid_taskdoc") & "' "
                    .ESql(.aSql)
                    .aSql = "DELETE FROM agente.taskdoc WHERE oid_taskdoc='" & rw.Item("oid_taskdoc") & "' "
                    .ESql(.aSql)
                Next
                xDT = Nothing
            End With
        End Sub

        ''' <summary>
        ''' Shown non-modal; the form's own title is kept unless a non-blank one is passed.
        ''' </summary>
        Public Sub aOpenCorreoOutCtas(xTipo As Byte, xOidPerUser As Long, Optional xTitulo As String = "")
            Dim oForm As Object = oGetObjForm("ConsultaCorreoOutCtas")
            oForm.xTipo = xTipo
            oForm.xOidPerUser = xOidPerUser
            If xTitulo.Trim <> "" Then
                oForm.xTitulo = xTitulo
            End If
            oForm.Show()
        End Sub

        ''' <summary>
        ''' Modal; the form is disposed as soon as it closes, so nothing can be read from it
        ''' afterwards.
        ''' </summary>
        Public Sub aSendCtasCorreos(xOid_PerUser As Long, esUsuario As Boolean, xVerCtas As Boolean, Optional xPathFileMasc As String = "")
            Dim oForm As Object = oGetObjForm("SendMailOut")
            oForm.xOid_perUser = xOid_PerUser
            oForm.xEsUser = esUsuario
            oForm.xVerCtas = xVerCtas
            oForm.xmascara = xPathFileMasc
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
        End Sub

    End Class

    Partial Public Class oAgAppDev
        Public oDLLfsc As System.Reflection.Assembly
        Friend aObjGM As Object
        Public aTblFeeds As DataTable
        Friend oCnx As MyDVR
    End Class

End Class
