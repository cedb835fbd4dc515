' Connects the application to desktop office software through late-bound COM automation: Outlook
' to send and list mail, and Excel or the OpenOffice/LibreOffice Calc and Writer components to
' export a DataGridView to a spreadsheet. The constructor probes once which of these can be
' created. It stores the availability flags, plus the Calc service manager and desktop that the
' Calc helpers need later. Each export or open method checks its flag first. The nested tool class
' cleans semicolon-separated e-mail and mobile lists read from the database. The nested Outlook
' wrapper, obtained through aGetNewObjOutlook, uses it to build contact tables and to search the
' inbox and sent folders for messages exchanged with those addresses.
Imports System.Data.SqlClient
Imports System.IO
Imports MySql.Data.MySqlClient


Public Class MyToOficce

    ''' <summary>
    ''' Shared cleaning helper, built in the constructor with the same connection object as the rest
    ''' of the class.
    ''' </summary>
    Public oToolsMyTooffice As ClToolMyToOffice = Nothing

    Public xObjOutlook As Object
    ''' <summary>
    ''' Availability flags set once by aTestExitSoft from the constructor. aGetNewObjOutlook, the
    ''' two export functions, AbrirWriter and AbrirCalc return early when their flag is False.
    ''' </summary>
    Public xExisteOutlook As Boolean = False
    Public xExisteExcel As Boolean = False
    Public xDatosSessionOut As String = ""

    ''' <summary>
    ''' UNO service manager and desktop kept from the detection step. CreaPOO returns Nothing while
    ''' xSM is Nothing, and the Writer and Calc methods call loadComponentFromURL on xDesk.
    ''' </summary>
    Public xSM, xDesk As Object
    Public xExisteCalc As Boolean = False
    Public xExisteWiter As Boolean = False

    ''' <summary>
    ''' Stateless string-cleaning helpers plus one database lookup. The cleaners turn free-text
    ''' contact fields into semicolon-joined lists of accepted values and drop anything they reject.
    ''' </summary>
    Public Class ClToolMyToOffice
        Friend aCone As MyDVR = Nothing
        Public Sub New(ByRef pCone As MyDVR)
            Me.aCone = pCone
        End Sub

        Public Function LimpiarEmailsmal(ByVal xCtsEMail As String) As String
            Dim mailArray As String() = Nothing
            Dim xMail As String = ""
            Dim i As Integer
            mailArray = xCtsEMail.Split(";")
            For i = 0 To mailArray.Length - 1
                xMail = mailArray(i).Trim
                ' When an entry has a space, only the text from the last space on is kept. This
                ' strips a display name placed before the address.
                If xMail.IndexOf(" ") > 0 Then
                    xMail = xMail.Substring((xMail.LastIndexOf(" "))).Trim
                End If
                ' After the cut, inner spaces are removed. An entry must still contain both "@"
                ' and "." or it is blanked.
                xMail = xMail.Replace(" ", "")
                If xMail.IndexOf("@") < 0 Then xMail = ""
                If xMail.IndexOf(".") < 0 Then xMail = ""
                mailArray(i) = xMail.Trim
            Next
            ' Rejoins only the surviving entries with ";", so rejected entries leave no empty
            ' slots or doubled separators.
            Dim xRet As String = ""
            For i = 0 To mailArray.Length - 1
                If mailArray(i).Trim <> "" Then
                    If xRet.Trim <> "" Then xRet = xRet & ";"
                    xRet = xRet & mailArray(i).Trim
                End If
            Next
            xRet = xRet.Trim
            Return xRet
        End Function

        Public Function LimpiarMobilesmal(ByVal xCtsMobiles As String) As String
            Dim mailArray As String() = Nothing
            Dim xMail As String = ""
            Dim i As Integer
            ' Same split, clean and rejoin pattern as LimpiarEmailsmal, but the accepted form is
            ' an 11-character value.
            mailArray = xCtsMobiles.Split(";")
            For i = 0 To mailArray.Length - 1
                xMail = mailArray(i).Trim
                ' Unlike the e-mail cleaner, this cuts at the first space and keeps the text from
                ' that space on. For example, "+34 600123456" becomes "600123456".
                If xMail.IndexOf(" ") > 0 Then xMail = xMail.Substring((xMail.IndexOf(" "))).Trim

                ' An "@" or "." after position 0 cuts the value the same way, keeping that
                ' character and what follows.
                If xMail.IndexOf("@") > 0 Then xMail = xMail.Substring((xMail.IndexOf("@"))).Trim
                If xMail.IndexOf(".") > 0 Then xMail = xMail.Substring((xMail.IndexOf("."))).Trim

                ' A 9-character value gets "34" in front: "600123456" becomes "34600123456", 11
                ' characters, and is kept. Any other length after this step is blanked.
                If xMail.Length = 9 Then xMail = "34" & xMail.Trim
                If xMail.Length <> 11 Then xMail = ""

                mailArray(i) = xMail.Trim
            Next
            Dim xRet As String = ""
            For i = 0 To mailArray.Length - 1
                If mailArray(i).Trim <> "" Then
                    If xRet.Trim <> "" Then xRet = xRet & ";"
                    xRet = xRet & mailArray(i).Trim
                End If
            Next
            xRet = xRet.Trim
            Return xRet
        End Function

        Public Function ObtenerTelfsMobil(ByVal xOid_PerUser As Long) As DataTable
            Dim xSelect As String
            Dim xTablaCtasGdS As DataTable
            Dim xDatoLimp As String = ""
            ' The constant columns give every row the same zero flags and blank label. Only the
            ' mobile column carries data from svdire.
            xSelect = "SELECT 0 as xTo, 0 as xCC, 0 as xCCo, ' ' as TT, ' ' as Cts, svdire.movil as Mbls" & _
                      " FROM " & aCone.aDB.DraritecComun & "svdire WHERE svdire.oid_persona = " & xOid_PerUser
            xTablaCtasGdS = aCone.LDT(xSelect)
            ' The upper bound is Rows.Count, not Count - 1, and is fixed when the loop starts. The
            ' guard ends the loop at that extra index.
            For xr As Integer = 0 To xTablaCtasGdS.Rows.Count
                If xr >= xTablaCtasGdS.Rows.Count Then Exit For
                xDatoLimp = LimpiarMobilesmal(xTablaCtasGdS.Rows(xr).Item("Mbls"))
                If xDatoLimp.Trim <> "" Then
                    xTablaCtasGdS.Rows(xr).Item("Mbls") = xDatoLimp.Trim
                Else
                    ' Rows with no usable mobile are only marked deleted here. AcceptChanges below
                    ' drops them, so the caller gets just the rows with a cleaned number.
                    xTablaCtasGdS.Rows(xr).Delete()
                End If
            Next
            xTablaCtasGdS.AcceptChanges()
            Return xTablaCtasGdS
        End Function
    End Class

    ''' <summary>
    ''' Wrapper around one Outlook application object. VersionOutlook, OutLookOpenCorreo,
    ''' OutLookOpenCalendario and OutlookMailsCtas use oOutlook as already set, normally by
    ''' aGetNewObjOutlook. OutLookSendMail creates its own.
    ''' </summary>
    Public Class MyOutlookAg
        Public oOutlook As Object
        Friend oTools As ClToolMyToOffice = Nothing

        Friend aCone As MyDVR = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Me.aCone = pCone
            oTools = New ClToolMyToOffice(pCone)
        End Sub

        Public Function VersionOutlook() As String
            ' Fails if oOutlook has not been set, because there is no check for Nothing.
            Return oOutlook.Version.ToString.Trim
        End Function

        Public Sub OutLookOpenCorreo()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Displays the folder with code 6, which OutlookMailsCtas treats as the inbox. It then
            ' starts a send/receive without Outlook's progress dialog.
            oOutlook.Session.GetDefaultFolder(6).Display()
            oOutlook.Session.SendAndReceive(False)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        Public Sub OutLookOpenCalendario()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            oOutlook.Session.GetDefaultFolder(9).Display()
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Builds one Outlook mail from either a plain-text body or a body file, fills recipients,
        ''' subject and attachments, and then shows or sends it. Defaults of " " for both body
        ''' parameters make the plain-text branch the default.
        ''' </summary>
        Public Sub OutLookSendMail(ByRef MostrarAntesEnviar As Boolean, ByVal idPerUser As Integer, Optional ByRef xPara As String = "", Optional ByRef xCC As String = "", Optional ByRef xCCo As String = "", Optional ByRef xAsunto As String = "", Optional ByRef xBodyTxtPlano As String = " ", Optional ByRef xBodyFileHtml As String = " ", Optional ByVal xAtachs() As String = Nothing)
            ' The log row is inserted before Outlook is touched, so it is written even if building
            ' or sending the mail fails. Only the recipient list and subject are free text, and
            ' both pass through MySqlHelper.EscapeString.
            aCone.ESql("INSERT INTO agente.agentfs (std,idcita,idperuser,typentfs,fhntfs,medio,txtntfs,rlts,para,fhpross)" & _
                        " VALUES ('1',0," & idPerUser & ",1,'" & DateTime.Now.ToString("yyyy-MM.dd HH:mm:ss") & "','" & MySqlHelper.EscapeString(If(xPara, "")) & "','" & MySqlHelper.EscapeString(If(xAsunto, "")) & "'" & _
                        ", 'procesado',''  ,'" & DateTime.Now.ToString("yyyy-MM.dd HH:mm:ss") & "')")

            Dim oMailItem As Object
            Dim xAdjunto As Object
            ' A new application object replaces any oOutlook already held, so this method works
            ' even on a wrapper that aGetNewObjOutlook did not fill.
            oOutlook = CreateObject("Outlook.Application")

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' A body file path that is blank after trimming selects the plain-text body instead.
            If xBodyFileHtml.Trim <> "" Then
                Try
                    ' The extension is taken from the last "." in the path. A path with no dot
                    ' makes Substring(-1) throw, which lands in the Catch and produces the "Error
                    ' de carga" body.
                    Dim aFichPath As String = xBodyFileHtml.Substring(xBodyFileHtml.LastIndexOf("."))
                    Dim xHtmlBody As String = ""
                    Select Case aFichPath.ToLower.Trim
                        ' A ".agc" template has its session placeholders replaced in the HTML
                        ' body: user name, user e-mail, company name and the current date and time
                        ' as dd/MM/yyyy HH:mm.
                        Case ".agc" 'Plantilla para poder enviar corrreos
                            If File.Exists(xBodyFileHtml) Then
                                oMailItem = oOutlook.CreateItemFromTemplate(xBodyFileHtml)
                                xHtmlBody = oMailItem.HTMLBody
                                xHtmlBody = xHtmlBody.Replace("[NNUser]", Me.aCone.cnx.aDatosSession.aNameUser)
                                xHtmlBody = xHtmlBody.Replace("[NNEmail]", Me.aCone.cnx.aDatosSession.aEmailUser)
                                xHtmlBody = xHtmlBody.Replace("[NNEmpresa]", Me.aCone.cnx.aDatosSession.aNameEmpr)
                                xHtmlBody = xHtmlBody.Replace("[DateDD/MM/YYYY]", DateTime.Now.ToString("dd/MM/yyyy HH:mm"))

                                oMailItem.HTMLBody = xHtmlBody
                            Else
                                ' A missing ".agc" file does not raise an error. The mail is still
                                ' created, with a warning naming the path as its body.
                                oMailItem = oOutlook.CreateItem(0)
                                oMailItem.HTMLBody = "Verifique la configuración de su Entorno AgUs, el fichero (" & xBodyFileHtml.Trim & ") no se encuentra en su sistema "
                            End If
                        Case ".msg" 'Plantilla para poder enviar corrreos
                            ' A ".msg" template is used exactly as saved, with no placeholder
                            ' replacement.
                            oMailItem = oOutlook.CreateItemFromTemplate(xBodyFileHtml)
                        Case Else
                            ' Any other extension is read as HTML text. A missing or unreadable
                            ' file throws into the Catch below.
                            xHtmlBody = System.IO.File.ReadAllText(xBodyFileHtml)
                            oMailItem = oOutlook.CreateItem(0)
                            oMailItem.HTMLBody = xHtmlBody
                    End Select
                Catch ex As Exception
                    oMailItem = oOutlook.CreateItem(0)
                    oMailItem.HTMLBody = "Error de carga " & xBodyFileHtml
                End Try
            Else
                oMailItem = oOutlook.CreateItem(0)
                oMailItem.Body = xBodyTxtPlano
            End If

            ' Recipients and subject always come from the parameters, so they override any values
            ' stored in a template.
            oMailItem.To = xPara
            oMailItem.CC = xCC
            oMailItem.BCC = xCCo
            oMailItem.Subject = xAsunto
            If xAtachs IsNot Nothing Then
                Dim xAattchs As Object = oMailItem.Attachments
                For Each xFich As String In xAtachs
                    If xFich.Trim <> "" Then
                        ' Each non-blank path is attached with its full path as display name,
                        ' positioned just past the current body length.
                        xAdjunto = xAattchs.Add(xFich, , oMailItem.Body.Length + 1, xFich)
                    End If
                Next
            End If

            ' True opens the mail in Outlook for the user to edit and send. False sends it
            ' immediately without showing it.
            If MostrarAntesEnviar Then
                oMailItem.Display()
            Else
                oMailItem.Send()
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Returns one row per matching message. xE searches received mail from the given
        ''' addresses, and xS searches sent mail to them. Both passes cover the default folder and
        ''' its direct subfolders, and the two passes can both run.
        ''' </summary>
        Public Function OutlookMailsCtas(ByVal xE As Boolean, ByVal xS As Boolean, ByVal xCtas As String, ByVal xFI As DateTime, ByVal xFF As DateTime) As DataTable

            Dim Mensajes As Object
            ' Slot 0 holds the default folder itself, and slots 1..n hold its direct subfolders.
            ' Outlook collections start at 1, so subfolder i lands in slot i.
            Dim Mailitmes(0) As Object
            Dim StrBody As Object = System.Environment.NewLine
            Dim StrBody2 As Object = System.Environment.NewLine & System.Environment.NewLine
            Dim xCtmails As String() = xCtas.Split(";")
            Dim xSQLTxt As String = ""

            Dim rowDat(8) As Object
            Dim xRw As System.Data.DataRow
            Dim aTblRdMg As DataTable = Nothing

            aTblRdMg = CreaTblMailOut()

            ' With the day added, both Restrict filters keep items later than xFF and earlier than
            ' the day after xFI. For example, xFF = 01/03 and xFI = 10/03 give the range > 01/03
            ' and < 11/03, so xFI's whole day is inside.
            xFI = xFI.AddDays(1)

            Try
                If xE Then
                    '' ''Buscar en Recibidos
                    'Buscamos en la bandeja de entrada.
                    Dim oFoldersEntrada As Object = oOutlook.Application.Session.GetDefaultFolder(6) ' La carpeta 6 es la predeterminada de Bandeja de entrada de Outlook.
                    ' ReDim Preserve sets the array to this folder's subfolder count plus one. The
                    ' loop then overwrites every slot.
                    ReDim Preserve Mailitmes(oFoldersEntrada.Folders.Count)
                    For ie As Integer = 1 To oFoldersEntrada.Folders.Count
                        Mailitmes(ie) = oFoldersEntrada.Folders(ie)
                    Next
                    Mailitmes(0) = oFoldersEntrada

                    For iFolders As Integer = 0 To Mailitmes.Length - 1
                        oFoldersEntrada = Mailitmes(iFolders)
                        For im As Integer = 0 To xCtmails.Length - 1
                            If xCtmails(im).Trim <> "" Then
                                ' Received mail is filtered in Outlook by sender address and date,
                                ' with one Restrict call per non-blank address and folder.
                                xSQLTxt = " [SenderEmailAddress] = '" & xCtmails(im).Trim & _
                                                    "' AND [ReceivedTime] > '" & xFF.ToString("dd/MM/yyyy") & " '" & _
                                                    " AND [ReceivedTime] < '" & xFI.ToString("dd/MM/yyyy") & "'"

                                Mensajes = oFoldersEntrada.Items.Restrict(xSQLTxt)
                                For i As Long = 1 To Mensajes.Count
                                    rowDat(0) = xCtmails(im).Trim

                                    rowDat(1) = Mensajes(i).UnRead
                                    rowDat(2) = "<<"
                                    rowDat(3) = Mensajes(i).ReceivedTime
                                    rowDat(4) = Mensajes(i).Subject
                                    rowDat(5) = "Para: " & Mensajes(i).To & StrBody & "CC: " & Mensajes(i).CC
                                    ' Size is shown in kilobytes rounded to two decimals. For
                                    ' example, 2560 bytes gives 2.5 Kb., with the decimal
                                    ' separator of the current culture.
                                    rowDat(6) = (Math.Round(Mensajes(i).Size / 1024, 2).ToString & " Kb.").Trim
                                    rowDat(7) = oFoldersEntrada.Name
                                    ' The Outlook item itself is stored, so the caller can later
                                    ' open or act on the message from the row.
                                    rowDat(8) = Mensajes(i)

                                    ' The table has no primary key, so LoadDataRow appends a new
                                    ' row each time. rowDat can therefore be reused for every
                                    ' message.
                                    xRw = aTblRdMg.LoadDataRow(rowDat, LoadOption.OverwriteChanges)
                                Next
                            End If
                        Next
                    Next
                End If

                If xS Then
                    '' ''Buscar en enviados
                    'Buscamos en carpeta de salida primeramente.
                    Dim oFoldersSalida As Object = oOutlook.Application.Session.GetDefaultFolder(5) ' La carpeta 5 es la predeterminada de Bandeja de elementos enviados de Outlook.
                    ' Resizing to the sent folder's count also truncates slots left over from a
                    ' larger inbox pass, so only sent folders are visited below.
                    ReDim Preserve Mailitmes(oFoldersSalida.Folders.Count)
                    For ie As Integer = 1 To oFoldersSalida.Folders.Count
                        Mailitmes(ie) = oFoldersSalida.Folders(ie)
                        MessageBox.Show(oFoldersSalida.Folders(ie).name)
                    Next
                    Mailitmes(0) = oFoldersSalida

                    For iFolders As Integer = 0 To Mailitmes.Length - 1
                        oFoldersSalida = Mailitmes(iFolders)

                        ' Sent mail is filtered only by date here. The address match is done per
                        ' recipient in the loop below.
                        xSQLTxt = " [SentOn] > '" & xFF.ToString("dd/MM/yyyy") & " '" & _
                                  " AND [SentOn] < '" & xFI.ToString("dd/MM/yyyy") & "'"

                        Mensajes = oFoldersSalida.Items.Restrict(xSQLTxt)

                        For i As Long = 1 To Mensajes.Count
                            For re As Integer = 1 To Mensajes(i).Recipients.Count
                                ' The match is a substring test against the whole original xCtas
                                ' string, not an exact comparison with each address.
                                If xCtas.Contains(Mensajes(i).Recipients(re).Address.Trim) Then
                                    rowDat(0) = Mensajes(i).Recipients(re).Address.Trim
                                    rowDat(1) = Mensajes(i).UnRead
                                    rowDat(2) = ">"
                                    rowDat(3) = Mensajes(i).ReceivedTime
                                    rowDat(4) = Mensajes(i).Subject
                                    rowDat(5) = "Para: " & Mensajes(i).To & StrBody & "CC: " & Mensajes(i).CC
                                    rowDat(6) = (Math.Round(Mensajes(i).Size / 1024, 2).ToString & " Kb.").Trim

                                    rowDat(7) = oFoldersSalida.Name
                                    rowDat(8) = Mensajes(i)

                                    xRw = aTblRdMg.LoadDataRow(rowDat, LoadOption.OverwriteChanges)
                                    ' Only the first matching recipient adds a row, so a message
                                    ' sent to several tracked addresses appears once.
                                    Exit For
                                End If
                            Next
                        Next
                    Next
                End If
            Catch ex As Exception
                ' Any COM or permission error ends both passes. The rows loaded before the failure
                ' are still returned.
                MessageBox.Show("El sistema AgUs no ha podido obtener acceso a OutLook " & StrBody2 & _
                                "Es necesario obtener permisos de acceso, o configurar su sistema para que no lo solicite. " & StrBody2 & _
                                "Error: " & ex.Message, "Problema de acceso a datos", MessageBoxButtons.OK)
            End Try

            Return aTblRdMg
        End Function

        ''' <summary>
        ''' Column order matches rowDat indices 0 to 8 in OutlookMailsCtas. The last column is typed
        ''' Object so it can hold the Outlook item.
        ''' </summary>
        Private Function CreaTblMailOut() As DataTable
            Dim xTbl As New DataTable
            xTbl.Columns.Add("cta", Type.GetType("System.String"))
            xTbl.Columns.Add("NoRead", Type.GetType("System.Int16"))
            xTbl.Columns.Add("es", Type.GetType("System.String"))
            xTbl.Columns.Add("fecha", Type.GetType("System.DateTime"))
            xTbl.Columns.Add("Asunto", Type.GetType("System.String"))
            xTbl.Columns.Add("OtC", Type.GetType("System.String"))
            xTbl.Columns.Add("size", Type.GetType("System.String"))
            xTbl.Columns.Add("Folder", Type.GetType("System.String"))
            xTbl.Columns.Add("ID", Type.GetType("System.Object"))
            Return xTbl
        End Function

        ''' <summary>
        ''' Returns contact rows with cleaned e-mail (Cts) and mobile (Mbls) values. esUsuario reads
        ''' the user's own address from the users table. Otherwise addresses come from svdire joined
        ''' to svtdir for the address type label.
        ''' </summary>
        Public Function ObtenerCtasCorreos(ByVal xOid_PerUser As Long, ByVal esUsuario As Boolean, ByVal verCitas As Boolean) As DataTable
            Dim xSelect As String
            Dim xTablaCtasGdS As DataTable
            Dim xDatoLimpMail As String = ""
            Dim xDatoLimpTelf As String = ""
            Dim xFiltroFischa As String = ""
            ' verCitas widens the query from one person's addresses to every svdire row with a
            ' non-empty e-mail.
            If verCitas = False Then
                xFiltroFischa = "svdire.oid_persona = " & xOid_PerUser
            Else
                xFiltroFischa = "svdire.e_mail  <> ''"
            End If

            ' The user query fills Mbls with a blank, which always cleans to empty, so such a row
            ' survives only through its e-mail.
            If esUsuario Then
                xSelect = "SELECT 0 as xTo, 0 as xCC, 0 as xCCo, 'E-mail usuario: ' as TT, correo as Cts, ' ' as Mbls, oid_user as oid_age, 0 as oid_cue FROM " & _
                                     "usuarios.svusers" & _
                                     " WHERE svusers.oid_user = " & xOid_PerUser
            Else
                xSelect = "SELECT 0 as xTo, 0 as xCC, 0 as xCCo, svtdir.tipo_direccion as TT, svdire.e_mail as Cts, svdire.movil as Mbls, oid_persona as oid_age, 0 as oid_cue FROM " & _
                                    aCone.aDB.DraritecComun & "svdire, " & aCone.aDB.DraritecComun & "svtdir WHERE " & xFiltroFischa & _
                                    " AND svtdir.oid_tdir = svdire.oid_tdir ORDER By svtdir.oid_tdir "
            End If
            xTablaCtasGdS = aCone.LDT(xSelect)
            ' Same fixed-bound loop with an exit guard as ObtenerTelfsMobil.
            For xr As Integer = 0 To xTablaCtasGdS.Rows.Count
                If xr >= xTablaCtasGdS.Rows.Count Then Exit For
                xDatoLimpMail = oTools.LimpiarEmailsmal(xTablaCtasGdS.Rows(xr).Item("Cts"))
                xDatoLimpTelf = oTools.LimpiarMobilesmal(xTablaCtasGdS.Rows(xr).Item("Mbls"))

                ' A cleaned value replaces the raw one only when it is non-empty. A row with a
                ' rejected e-mail but a valid mobile keeps its original e-mail text.
                If xDatoLimpMail.Trim <> "" Then
                    xTablaCtasGdS.Rows(xr).Item("Cts") = xDatoLimpMail.Trim
                End If
                If xDatoLimpTelf.Trim <> "" Then
                    xTablaCtasGdS.Rows(xr).Item("Mbls") = xDatoLimpTelf.Trim
                End If
                ' A row is dropped only when both e-mail and mobile clean to empty. The deletion
                ' is applied by AcceptChanges after the loop.
                If xDatoLimpMail.Trim = "" And xDatoLimpTelf.Trim = "" Then
                    xTablaCtasGdS.Rows(xr).Delete()
                End If

            Next
            xTablaCtasGdS.AcceptChanges()
            Return xTablaCtasGdS
        End Function
    End Class

    Friend aCone As MyDVR = Nothing

    ''' <summary>
    ''' Detection runs once here. Later installs or removals are not seen until a new instance is
    ''' created.
    ''' </summary>
    Public Sub New(ByRef pCone As MyDVR)
        aCone = pCone
        oToolsMyTooffice = New ClToolMyToOffice(pCone)
        aTestExitSoft()
    End Sub

    ''' <summary>
    ''' Outlook and Excel are checked by creating their automation object from its ProgID.
    ''' OpenOffice/LibreOffice is actually exercised by opening hidden Writer and Calc documents.
    ''' </summary>
    Private Sub aTestExitSoft()
        ' xObjOutlook is cleared and not assigned afterwards in this method. Outlook presence is
        ' judged only by whether CreateObject succeeds.
        xObjOutlook = Nothing
        xExisteOutlook = False

        Dim xTipoOut As System.Type = Nothing
        Try
            ' Creating the application object is the whole test: a failure throws and leaves
            ' xExisteOutlook False.
            xTipoOut = CreateObject("OutLook.Application").GetType
            If xTipoOut Is Nothing Then
                xExisteOutlook = False
                xDatosSessionOut = ""
            Else
                xExisteOutlook = True
            End If
        Catch ex As Exception
            xExisteOutlook = False
        End Try

        xExisteExcel = False
        Try
            Dim aExc As Type = Nothing
            aExc = CreateObject("Excel.Application").GetType
            If aExc IsNot Nothing Then
                xExisteExcel = True
            Else
                xExisteExcel = False
            End If
        Catch ex As Exception
            xExisteExcel = False
        End Try

        Dim oWriter As Object = Nothing
        Dim oCalc As Object = Nothing

        xSM = Nothing
        xDesk = Nothing
        Try
            ' CreateObject on the UNO service manager either yields the bridge or throws. Both
            ' failure paths leave both flags False.
            Dim sm As Object = CreateObject("com.sun.star.ServiceManager")
            If sm Is Nothing Then
                xExisteCalc = False
                xExisteWiter = False
            Else
                xSM = sm
                ' xSM is stored before CreaPOO is called below, because CreaPOO returns Nothing
                ' while xSM is unset.
                xDesk = xSM.createInstance("com.sun.star.frame.Desktop")
                If xDesk Is Nothing Then
                    xExisteCalc = False
                    xExisteWiter = False
                Else
                    Dim oArgs(0) As Object
                    oArgs(0) = CreaPOO("Hidden", True)

                    ' Both hidden documents are requested before either is checked. An exception
                    ' from the Writer load skips the Calc check, and the Catch resets both flags.
                    oWriter = xDesk.loadComponentFromURL("private:factory/swriter", "_blank", 0, oArgs)
                    oCalc = xDesk.loadComponentFromURL("private:factory/scalc", "_blank", 0, oArgs)

                    ' Each test document is closed as soon as it has proved its component works.
                    If oWriter IsNot Nothing Then
                        xExisteWiter = True
                        oWriter.close(True)
                    End If

                    If oCalc IsNot Nothing Then
                        xExisteCalc = True
                        oCalc.close(True)
                    End If

                    oWriter = Nothing
                    oCalc = Nothing
                End If
            End If
        Catch ex As Exception
            xExisteCalc = False
            xExisteWiter = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns a wrapper with a live Outlook object, or Nothing when detection found no Outlook or
    ''' creating a fresh instance now fails.
    ''' </summary>
    Public Function aGetNewObjOutlook() As MyOutlookAg
        Dim oOutlook As MyOutlookAg = Nothing
        If xExisteOutlook Then
            Dim rOutlook As New MyOutlookAg(Me.aCone)

            Try
                rOutlook.oOutlook = CreateObject("OutLook.Application")
                oOutlook = rOutlook
            Catch ex As Exception
                oOutlook = Nothing
            End Try
        Else
            Return Nothing
        End If
        Return oOutlook
    End Function

    ''' <summary>
    ''' Writes the visible columns of the grid to a new Excel workbook and returns the saved file's
    ''' full path. It returns "" when Excel was not detected, no file name is given or chosen, or
    ''' saving fails.
    ''' </summary>
    Public Function ExportarGridToExcel(ByRef xDGv As DataGridView, ByVal xPathNN As String, ByVal xTmpfile As Boolean) As String
        Dim xRet As String = ""
        If Not xExisteExcel Then Return xRet
        Dim xMsgError As String = ""
        Dim wSheet As Object
        Dim xCelda As String
        Dim Column0 As Integer
        Dim ColumnX As Integer
        Dim oApp As Object
        Dim aBook As Object = Nothing

        If xTmpfile Then
            ' The temporary name comes from the current minute, millisecond and second and has no
            ' extension. Excel's SaveAs adds its default one.
            xPathNN = My.Computer.FileSystem.SpecialDirectories.Temp() & "\TmpFile" & DateTime.Now.Minute.ToString & DateTime.Now.Millisecond.ToString & DateTime.Now.Second.ToString
        Else
            If xPathNN.Trim = "" Then
                Dim SaveFileDialog1 As New SaveFileDialog
                SaveFileDialog1.FileName = ""
                SaveFileDialog1.Title = "Nombre y ruta del fichero a generar..."
                SaveFileDialog1.CheckPathExists = True
                SaveFileDialog1.CreatePrompt = False
                SaveFileDialog1.DefaultExt = ""
                SaveFileDialog1.OverwritePrompt = True
                SaveFileDialog1.ValidateNames = True
                SaveFileDialog1.ShowDialog()
                xPathNN = SaveFileDialog1.FileName.Trim
                ' Dots are removed from the file name so it has no extension and Excel applies its own.
                xPathNN = xPathNN.Substring(0, xPathNN.Length - Path.GetFileName(xPathNN).Length) & Path.GetFileName(xPathNN).Replace(".", "")
            End If
        End If
        ' A cancelled dialog leaves FileName empty, which ends here with "".
        If xPathNN.Trim = "" Then Return xRet

        Cursor.Current = Cursors.WaitCursor
        ' Columns are tracked as character codes, 65 to 90. Column0 is the current letter and
        ' xColX an optional prefix letter.
        Column0 = 65 '"A"
        ColumnX = 65 '"A"
        Dim numliniaX As Integer = 1
        Dim xCellB As String = "A1"
        Dim xColX As String = ""
        Dim xColN As String = ""

        oApp = CreateObject("Excel.Application")
        aBook = Nothing
        Try

            aBook = oApp.Workbooks.Add
            wSheet = aBook.Worksheets(1) 'Para Abreviar :ws_obj
            wSheet.Activate()
            ' The sheet name is the session's PC key name in parentheses after a leading space.
            wSheet.Name = " (" & aCone.cnx.aDatosSession.aKeyNamePC & ")"

            If aBook.ActiveSheet IsNot Nothing And xDGv.Rows IsNot Nothing Then
                For xc As Integer = 0 To xDGv.Columns.Count - 1 'numcoln came de gridactivo.header
                    If xDGv.Columns(xc).Visible Then
                        If xDGv.ColumnHeadersVisible Then
                            ' Row 1 holds headers, so only visible columns with visible headers
                            ' get header cells.
                            xCelda = xColX.Trim & Convert.ToChar(Column0) & "1"
                            wSheet.Range(xCelda).Value = xDGv.Columns(xc).HeaderText
                            ' Excel's Color value keeps red in the low byte, so R and B are
                            ' swapped when building the integer. Pure red (255,0,0) becomes
                            ' FromArgb(0,0,0,255).ToArgb = 255.
                            wSheet.Range(xCelda).Interior.Color = Color.FromArgb(0, xDGv.Columns(xc).HeaderCell.Style.BackColor.B, xDGv.Columns(xc).HeaderCell.Style.BackColor.G, xDGv.Columns(xc).HeaderCell.Style.BackColor.R).ToArgb
                            wSheet.Range(xCelda).Font.Name = xDGv.ColumnHeadersDefaultCellStyle.Font.Name
                            wSheet.Range(xCelda).Font.Size = xDGv.ColumnHeadersDefaultCellStyle.Font.Size
                            wSheet.Range(xCelda).Font.Bold = xDGv.ColumnHeadersDefaultCellStyle.Font.Bold
                            ' Divides the grid's pixel width to approximate Excel's
                            ' character-based ColumnWidth, at about 7 pixels per character.
                            wSheet.Range(xCelda).ColumnWidth = xDGv.Columns(xc).Width / 7
                        End If
                        For f As Integer = 0 To xDGv.Rows.Count - 1 '- numcolGride
                            ' Grid row f goes to sheet row f + 2, so data starts at row 2 even
                            ' when headers are hidden and row 1 stays empty.
                            xCelda = xColX.Trim & Convert.ToChar(Column0) & (f + 2)
                            If xDGv(xc, f).Value IsNot Nothing Then
                                Select Case xDGv(xc, f).ValueType.Name.ToLower
                                    Case "string", "mysqldatetime"
                                        ' A leading apostrophe makes Excel store strings and
                                        ' MySqlDateTime values as text, so values such as "0012"
                                        ' are not converted to numbers. Other types are passed as
                                        ' native values.
                                        wSheet.Range(xCelda).Value = "'" & xDGv(xc, f).Value.ToString
                                    Case Else
                                        wSheet.Range(xCelda).Value = xDGv(xc, f).Value
                                End Select
                            End If
                            'II PintCell
                            If xDGv(xc, f).Style.BackColor.ToArgb() Then
                                ' The cell is painted only when its back color converts to a
                                ' non-zero ARGB value. An unset Color.Empty gives 0 and leaves the
                                ' cell unpainted.
                                wSheet.Range(xCelda).Interior.Color = Color.FromArgb(0, xDGv(xc, f).Style.BackColor.B, xDGv(xc, f).Style.BackColor.G, xDGv(xc, f).Style.BackColor.R).ToArgb
                            End If
                            'II PintCell
                        Next f
                        Column0 = Column0 + 1
                        ' After Z the letter wraps to A and the prefix advances. The 27th visible
                        ' column becomes "AA", the 28th "AB", and after the 52nd the prefix
                        ' becomes "B".
                        If Column0 > 90 Then '90 Z
                            Column0 = 65 '"A"
                            xColX = Convert.ToChar(ColumnX)
                            ColumnX = ColumnX + 1
                        End If
                        ' The body font is reapplied after each column from A2 to the last cell
                        ' written, so the range grows as columns are added.
                        wSheet.Range("A2:" & xCelda).Font.Name = xDGv.DefaultCellStyle.Font.Name
                        wSheet.Range("A2:" & xCelda).Font.Size = xDGv.DefaultCellStyle.Font.Size
                    End If
                Next
            End If

            oApp.Workbooks.Item(1).SaveAs(xPathNN) 'Modificado 29-01-2009
            ' FullName is read after SaveAs, so the returned path includes the extension Excel
            ' added.
            xPathNN = oApp.Workbooks.Item(1).FullName
            oApp.Workbooks.Item(1).Close
            oApp.Quit
            wSheet = Nothing
            aBook = Nothing
            oApp = Nothing
            xMsgError = ""
            ' Dropping the references and forcing a collection lets the runtime release its COM
            ' wrappers so the Excel process can end after Quit.
            System.GC.Collect()
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            xMsgError = ex.Message
            ' On error the first workbook is closed and Excel quit. xMsgError stays set, so the
            ' user sees the message and the function returns "".
            oApp.Workbooks.Item(1).Close
            oApp.Quit
            System.GC.Collect()
        End Try

        Cursor.Current = Cursors.Default
        If xMsgError.Trim <> "" Then
            MessageBox.Show("No es posible generar el fichero, error: " & xMsgError, "Error al generar el fichero", MessageBoxButtons.OK)
        Else
            xRet = xPathNN
        End If
        Return xRet
    End Function

    ''' <summary>
    ''' Builds a UNO PropertyValue struct through the service manager's Bridge_GetStruct. It returns
    ''' Nothing until detection has stored xSM.
    ''' </summary>
    Public Function CreaPOO(ByVal cName As Object, ByVal uValue As Object) As Object
        Dim oPOO As Object = Nothing
        If xSM Is Nothing Then Return oPOO

        oPOO = xSM.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        oPOO.Name = cName
        oPOO.Value = uValue

        Return oPOO
    End Function

    Public Function FileToUrl(ByVal xFileWin As String) As String
        Dim xRetF As String
        xRetF = "file:///" & xFileWin.Replace("\", "/")
        Return xRetF
    End Function

    Public Sub AbrirWriter()
        If Not xExisteWiter Then Exit Sub
        Dim oArgs(0) As Object
        ' Hidden False opens a new, visible, empty document. Nothing happens when Writer was not
        ' detected.
        oArgs(0) = CreaPOO("Hidden", False)
        xDesk.loadComponentFromURL("private:factory/swriter", "_blank", 0, oArgs)
        oArgs = Nothing
    End Sub

    Public Sub AbrirCalc()
        If Not xExisteCalc Then Exit Sub
        Dim oArgs(0) As Object
        oArgs(0) = CreaPOO("Hidden", False)
        xDesk.loadComponentFromURL("private:factory/scalc", "_blank", 0, oArgs)
        oArgs = Nothing
    End Sub

    ''' <summary>
    ''' Calc counterpart of ExportarGridToExcel. It fills a hidden Calc document from the visible
    ''' grid columns, stores it as .ods and returns the local path, or "" when Calc is missing, no
    ''' name is given or storing fails.
    ''' </summary>
    Public Function ExportarGridToCalc(ByRef xDGv As DataGridView, ByVal xPathNN As String, ByVal xTmpfile As Boolean) As String
        Dim xRet As String = ""
        If Not xExisteCalc Then Return xRet
        Dim xMsgError As String = ""

        If xTmpfile Then
            xPathNN = My.Computer.FileSystem.SpecialDirectories.Temp() & "\TmpFile" & DateTime.Now.Minute.ToString & DateTime.Now.Millisecond.ToString & DateTime.Now.Second.ToString
        Else
            If xPathNN.Trim = "" Then
                Dim SaveFileDialog1 As New SaveFileDialog
                SaveFileDialog1.FileName = ""
                SaveFileDialog1.Title = "Nombre y ruta del fichero a generar..."
                SaveFileDialog1.CheckPathExists = True
                SaveFileDialog1.CreatePrompt = False
                SaveFileDialog1.DefaultExt = ""
                SaveFileDialog1.OverwritePrompt = True
                SaveFileDialog1.ValidateNames = True
                SaveFileDialog1.ShowDialog()
                xPathNN = SaveFileDialog1.FileName.Trim
                xPathNN = xPathNN.Substring(0, xPathNN.Length - Path.GetFileName(xPathNN).Length) & Path.GetFileName(xPathNN).Replace(".", "")
            End If
        End If
        If xPathNN.Trim = "" Then Return xRet

        Cursor.Current = Cursors.WaitCursor
        Dim xMsg As String = ""

        Try
            ' The path is turned into a file URL here because storeAsURL below takes a URL, not a
            ' Windows path.
            xPathNN = FileToUrl(xPathNN)
            Dim oArgs(0) As Object
            Dim oardata As Object
            Dim foldata As Object
            Dim cName As Object
            Dim cColumna As Object
            Dim iC, [iF] As Integer
            iC = 0 : [iF] = 1
            ' The working document stays hidden for the whole export.
            oArgs(0) = CreaPOO("Hidden", True)
            foldata = xDesk.loadComponentFromURL("private:factory/scalc", "_blank", 0, oArgs)
            oardata = foldata.getSheets.getByIndex(0)
            ' Headers go to row 0, and the data always starts at row 1, whether or not headers are
            ' shown.
            If xDGv.ColumnHeadersVisible Then
                For xc As Integer = 0 To xDGv.Columns.Count - 1
                    If xDGv.Columns(xc).Visible Then
                        cName = oardata.getcellbyposition(iC, 0)
                        ' Style calls are layered from general to specific. Each later call with a
                        ' set value overwrites the earlier one, so the header cell's own color and
                        ' font win over the grid's header defaults.
                        PintaCellCalc(cName, xDGv.ColumnHeadersDefaultCellStyle.BackColor)
                        PintaCellCalc(cName, xDGv.Columns(xc).HeaderCell.Style.BackColor)

                        FontCellCalc(cName, xDGv.ColumnHeadersDefaultCellStyle.Font, xDGv.ColumnHeadersDefaultCellStyle.ForeColor)
                        FontCellCalc(cName, xDGv.Columns(xc).HeaderCell.Style.Font, xDGv.Columns(xc).HeaderCell.Style.ForeColor)

                        JustifyCellCalc(cName, xDGv.ColumnHeadersDefaultCellStyle.Alignment)
                        cName.string = xDGv.Columns(xc).HeaderText

                        iC = iC + 1

                    End If
                Next
            End If
            '-- +encabez
            iC = 0 : [iF] = 1
            For xc As Integer = 0 To xDGv.Columns.Count - 1
                If xDGv.Columns(xc).Visible Then
                    ' iC counts only visible columns, so hidden grid columns leave no gaps in the
                    ' sheet.
                    cColumna = oardata.columns(iC)

                    For f As Integer = 0 To xDGv.Rows.Count - 1
                        cName = oardata.getcellbyposition(iC, [iF])
                        'II PintCell
                        PintaCellCalc(cName, xDGv.BackgroundColor)
                        ' Background layers run from grid background to column, row and cell
                        ' style. The most specific set color ends up on the cell.
                        PintaCellCalc(cName, xDGv.Columns(xc).DefaultCellStyle.BackColor) 'CalcBG COLUMNA
                        PintaCellCalc(cName, xDGv.Rows(f).DefaultCellStyle.BackColor)
                        PintaCellCalc(cName, xDGv(xc, f).Style.BackColor)
                        'II PintCell
                        'II FONT
                        FontCellCalc(cName, xDGv.Columns(xc).DefaultCellStyle.Font, xDGv.Columns(xc).DefaultCellStyle.ForeColor)
                        ' Fonts are layered the same way: column default, then the grid's row
                        ' default, then the cell's own style.
                        FontCellCalc(cName, xDGv.RowsDefaultCellStyle.Font, xDGv.RowsDefaultCellStyle.ForeColor)
                        FontCellCalc(cName, xDGv(xc, f).Style.Font, xDGv(xc, f).Style.ForeColor)
                        'II FONT

                        JustifyCellCalc(cName, xDGv(xc, f).Style.Alignment)

                        If xDGv(xc, f).Value IsNot Nothing Then
                            ' The column's type where it has one (on Mono a cell reports Object). A date
                            ' goes in as text, as a MySqlDateTime does.
                            Select Case If(xDGv.Columns(xc).ValueType, xDGv(xc, f).ValueType).Name.ToLower
                                Case "string", "mysqldatetime", "datetime"
                                    ' Text goes in through the string property, and other values
                                    ' through Value as their ToString text.
                                    cName.string = xDGv(xc, f).Value.ToString
                                Case Else
                                    cName.Value = xDGv(xc, f).Value.ToString
                            End Select

                        End If

                        [iF] = [iF] + 1
                    Next
                    ' Width is auto-fitted after the whole column is filled, so it reflects every
                    ' value.
                    cColumna.optimalwidth = True
                    iC = iC + 1
                    ' The row counter restarts at 1 for the next column because the sheet is
                    ' filled column by column.
                    [iF] = 1
                End If
            Next

            ' The same one-element argument array is reused, now to allow storeAsURL to replace an
            ' existing file.
            oArgs(0) = CreaPOO("Overwrite", True)
            ' ".ods" is appended because the chosen or temporary name was left without an
            ' extension.
            xPathNN = xPathNN & ".ods"
            foldata.storeAsURL(xPathNN, oArgs)
            foldata.close(True)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            xMsgError = ex.Message
        End Try

        Cursor.Current = Cursors.Default
        If xMsgError.Trim <> "" Then
            MessageBox.Show("No es posible generar el fichero, error: " & xMsgError, "Error al generar el fichero", MessageBoxButtons.OK)
        Else
            ' Stripping the URL prefix gives the local path but keeps forward slashes, for example
            ' "C:/tmp/x.ods".
            xRet = xPathNN.Replace("file:///", "")
        End If
        Return xRet
    End Function

    Private Sub PintaCellCalc(ByVal oCell As Object, ByVal xColor As Color)
        ' Only non-zero ARGB colors are applied, so an unset Color.Empty leaves earlier layers in
        ' place. Calc takes 0xRRGGBB, so R, G and B keep their order with alpha 0.
        If xColor.ToArgb Then
            oCell.cellbackcolor = (Color.FromArgb(0, xColor.R, xColor.G, xColor.B)).ToArgb
        End If
    End Sub

    ''' <summary>
    ''' Name, size and color are always overwritten when a font is given. Underline and bold are
    ''' only switched on, so an earlier layer's bold or underline survives a later plain font.
    ''' </summary>
    Private Sub FontCellCalc(ByVal oCell As Object, ByVal xFnt As Font, ByVal xForecolor As Color)
        If xFnt IsNot Nothing Then
            oCell.CharFontName = xFnt.Name
            oCell.CharHeight = xFnt.Size
            oCell.CharColor = xForecolor.ToArgb
            If xFnt.Underline Then
                oCell.CharUnderline = 1
            End If
            If xFnt.Bold Then
                oCell.CharWeight = 200
            End If
        End If
    End Sub

    Private Sub JustifyCellCalc(ByVal oCell As Object, ByVal xJst As Integer)
        ' The case values are the DataGridView alignment flags: 1, 2 and 4 share vertical code 1
        ' with horizontal codes 1 to 3, 16, 32 and 64 use vertical code 2, and 256, 512 and 1024
        ' use vertical code 3.
        Select Case xJst
            Case 1
                oCell.HoriJustify = 1
                oCell.VertJustify = 1
            Case 2
                oCell.HoriJustify = 2
                oCell.VertJustify = 1
            Case 4
                oCell.HoriJustify = 3
                oCell.VertJustify = 1
            Case 16
                oCell.HoriJustify = 1
                oCell.VertJustify = 2

            Case 32
                oCell.HoriJustify = 2
                oCell.VertJustify = 2
            Case 64
                oCell.HoriJustify = 3
                oCell.VertJustify = 2
            Case 256
                oCell.HoriJustify = 1
                oCell.VertJustify = 3
            Case 512
                oCell.HoriJustify = 2
                oCell.VertJustify = 3
            Case 1024
                oCell.HoriJustify = 3
                oCell.VertJustify = 3
            ' 0 leaves the cell's alignment untouched. Any unlisted value falls to Case Else and
            ' gets code 2 for both directions.
            Case 0
            Case Else
                oCell.HoriJustify = 2
                oCell.VertJustify = 2
        End Select
    End Sub

End Class
