' Opens forms and runs routines that live in separately loaded plug-in assemblies, all reached
' through late binding. The parts and PDA wrappers each load their assembly from the application
' folder and pass the connection object to an entry type's aBegins. They then build further
' objects from a full type name (namespace plus short name) through oGetObj. Callers set
' properties on the returned object by name and either show it modally or call a named method, so
' those names are checked only at run time. The parts wrapper also deletes a part's rows across
' its tables, and exports a stored rich-text fault description as plain text into a one-row
' scratch table.
Imports MySql.Data.MySqlClient
Imports MyTimer = System.Timers.Timer
Imports System.IO

Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Threading
Imports Microsoft.Win32
Imports System.Text

Partial Public Class MyDAF
    Implements IeGoDAF

    Partial Public Class oMaestrosDev

        ''' <summary>
        ''' Loads the form's configuration before creating it, then passes the seller's oid, code
        ''' and name through late-bound properties. Any exception is swallowed, including the one
        ''' raised when the form object is Nothing, so the caller gets no signal.
        ''' </summary>
        Public Sub OpenRelPrevVendFam(ByVal xOidVend As Integer, ByVal xCod As String, ByVal xVend As String)
            oCnx.aCNET.aLoadCnfForm("RelPrevVenFam")
            Dim Form As Object = oGetObj("RelPrevVenFam")
            Try
                Form.xOidVend = xOidVend
                Form.xCodVend = xCod
                Form.xVend = xVend
                Form.ShowDialog()
            Catch ex As Exception
            Finally
                Form = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern as OpenRelPrevVendFam but for an account. The configuration key and the
        ''' form name are both RelPrevCueFam, and failures are silently caught.
        ''' </summary>
        Public Sub OpenRelPrevCueEnt(ByVal xOidCue As Integer, ByVal xCod As String, ByVal xCuenta As String)
            oCnx.aCNET.aLoadCnfForm("RelPrevCueFam")
            Dim Form As Object = oGetObj("RelPrevCueFam")
            Try
                Form.xOidCue = xOidCue
                Form.xCodCue = xCod
                Form.xCuenta = xCuenta
                Form.ShowDialog()
            Catch ex As Exception
            Finally
                Form = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Shows the copy form modally with no arguments, so the call blocks until the dialog
        ''' closes.
        ''' </summary>
        Public Sub OpenCopiaPrevCueEnt()
            oCnx.aCNET.aLoadCnfForm("CopiaPrevCueFam")
            Dim Form As Object = oGetObj("CopiaPrevCueFam")
            Try
                Form.ShowDialog()
            Catch ex As Exception
            Finally
                Form = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Opens UpdEspecialVnd the same way, with its configuration loaded first and errors
        ''' swallowed.
        ''' </summary>
        Public Sub OpenProcesosEspecialesVendedor()
            oCnx.aCNET.aLoadCnfForm("UpdEspecialVnd")
            Dim Form As Object = oGetObj("UpdEspecialVnd")
            Try
                Form.ShowDialog()
            Catch ex As Exception
            Finally
                Form = Nothing
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Wraps the parts plug-in assembly. The connection passed to the constructor is kept in oCnx
    ''' and used by the SQL helpers below.
    ''' </summary>
    Public Class oPartesDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Friend oCnx As MyDVR = Nothing
        Public Sub New(ByRef pCone As MyDVR)
            Dim Form As Object
            Try
                ' If the file is absent, or if ToPartes or aBegins fails, oDLLfsc is reset to
                ' Nothing. oCnx then stays Nothing because it is assigned last, so later oGetObj
                ' calls fail and aDeleteParteFromOid throws on oCnx.
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoPartes.dll")
                oSpaceName = "Daf.Partes"
                Form = oDLLfsc.CreateInstance(oSpaceName & ".ToPartes")
                ' aBegins runs on a throwaway ToPartes instance before any other object is created
                ' from this assembly.
                Form.aBegins(pCone)
                Form = Nothing
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        ''' <summary>
        ''' Builds the full type name; for example, TextoLargo becomes Daf.Partes.TextoLargo.
        ''' Assembly.CreateInstance returns Nothing for an unknown name. If oDLLfsc is Nothing the
        ''' call throws, the message is shown and Nothing is returned.
        ''' </summary>
        Function oGetObj(ByVal pNameFrm As String) As Object
            Dim dObj = Nothing
            Try
                dObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return dObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' DirectCast passes Nothing through unchanged but throws InvalidCastException when the
        ''' created object is not a Form.
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return DirectCast(oGetObj(pNameFrm), Form)
        End Function

        ''' <summary>
        ''' Removes a part by oid from seven tables, one statement at a time through the shared aSql
        ''' field, which is overwritten at each step. pOid is a Long, so only a number is
        ''' concatenated into the SQL. If ESql throws, the remaining statements do not run and
        ''' earlier deletions stay done.
        ''' </summary>
        Public Sub aDeleteParteFromOid(ByVal pOid As Long)
            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svpartepro WHERE  oid_parte =" & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svpartesave WHERE oid_parte =" & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svpartes WHERE oid_parte =" & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svparteart WHERE oid_parte =" & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svpartedoc WHERE oid_parte = " & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svparteobs WHERE oid_parte = " & pOid
            oCnx.ESql(oCnx.aSql)

            oCnx.aSql = "DELETE FROM " & oCnx.aDB.Proyecto & " svproduparte WHERE oid_parte= " & pOid
            oCnx.ESql(oCnx.aSql)
        End Sub

        Public Sub aTextoLargo(xNumPar As Long, xOidAveria As Long, xOidParte As Long,
                                xOidPartePro As Long, xInd As Integer, xDescrip As String, xActivo As Byte)
            ' Opens the long-text editor modally for one fault line of a part. The seven arguments
            ' map to late-bound properties such as N_Par and xOidAve, and any error, including a
            ' missing form, is swallowed.
            Dim Formulario = oGetObj("TextoLargo")
            Try
                Formulario.N_Par = xNumPar
                Formulario.xOidAve = xOidAveria
                Formulario.xOidPar = xOidParte
                Formulario.xOidParPro = xOidPartePro
                Formulario.xInd_A = xInd
                Formulario.xDesc_Ave = xDescrip
                Formulario.xAct = xActivo
                Formulario.StartPosition = FormStartPosition.CenterScreen
                Formulario.ShowInTaskbar = False
                Formulario.Tag = ""
                Formulario.ShowDialog()
                Formulario = Nothing
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Turns one stored long description into plain text inside a scratch table. The table
        ''' named by TBTxtLargo is dropped and recreated on every call, so after a successful run it
        ''' holds exactly one row. That row holds an empty string when no matching file is found.
        ''' </summary>
        Public Sub aTextoLargoPlano(ByVal xOidAveria As Long, ByVal xOidParte As Long, ByVal xOidPartePro As Long,
                                    ByVal xInd As Integer, ByVal TBTxtLargo As String)
            Dim xmTextoAverLargo As String = ""

            Try
                ' The table name is concatenated as given. The scratch-table statements go through
                ' xConeMyDvr, while the table prefix in the lookup below comes from oCnx.
                xConeMyDvr.ESql("DROP TABLE IF EXISTS " & TBTxtLargo)
                xConeMyDvr.ESql("CREATE TABLE " & TBTxtLargo & " (textolargo VARCHAR(21000) NOT NULL DEFAULT '')")

                Dim xmRTBAverLargo = New System.Windows.Forms.RichTextBox()

                Dim xSql As String = String.Empty
                xSql = "SELECT oid_file FROM " & oCnx.aDB.Proyecto & "svpartesaveldes "
                xSql &= "WHERE oid_parte = " & xOidParte & " "
                xSql &= "AND oid_partepro = " & xOidPartePro & " "
                xSql &= "AND oid_averia = " & xOidAveria & " "
                ' Matches on part, part line, fault and index; only the first matching row's
                ' oid_file is used.
                xSql &= "AND inda = " & xInd & "  "

                Dim xTblTextoLargo = xConeMyDvr.LDT(xSql)
                If xTblTextoLargo IsNot Nothing Then
                    If xTblTextoLargo.Rows.Count > 0 Then
                        ' The referenced file is written to a fixed name in the Listados folder,
                        ' read back, and deleted straight afterwards.
                        xConeMyDvr.getFile(CLng(xTblTextoLargo.Rows(0)("oid_file").ToString)).ToFilePath(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf")

                        If File.Exists(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf") Then
                            Try
                                ' Loading into a RichTextBox strips the RTF markup, and Text
                                ' yields the plain content. If the data is not valid RTF, LoadFile
                                ' throws and the raw file is read as UTF-8 instead.
                                xmRTBAverLargo.LoadFile(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf")

                                Dim xRtbText As String = xmRTBAverLargo.Text
                                xmTextoAverLargo = xRtbText
                            Catch ex As Exception
                                xmTextoAverLargo = File.ReadAllText(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf", System.Text.Encoding.UTF8)
                            End Try
                        End If

                        ' Runs whether or not loading succeeded, so the fixed path is cleared
                        ' before the next call.
                        File.Delete(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf")

                    End If
                End If
                xmRTBAverLargo.Dispose()

                ' Escapes the text for a MySQL string literal by doubling backslashes first and
                ' then quotes; for example, C:\a 'b' is sent as C:\\a ''b''.
                xConeMyDvr.ESql("INSERT INTO " & TBTxtLargo & " (textolargo) VALUES ('" & xmTextoAverLargo.Replace("\", "\\").Replace("'", "''") & "')")

            Catch exc As Exception
                ' A failure in the drop, create, lookup, export or insert is reported here, and
                ' the temporary file is removed if it was left behind.
                MessageBox.Show("Problema: " & exc.Message, "INFO PARTES")

                If File.Exists(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf") Then
                    File.Delete(xConeMyDvr.aMyDAF.oFolders.Listados & "\Averia_TextoLargo.rtf")
                End If
            End Try
        End Sub

        Public Sub aDirsEmail(xNumPar As Long, xOidParte As Long, xNomFile As String, xEsEmail As Byte, xOid_user As Long)
            Dim Formulario = oGetObj("DireccionesCorreo")
            Formulario.N_Par = xNumPar
            Formulario.xOidPar = xOidParte
            Formulario.xNomFile = xNomFile
            Formulario.xoid_usuario = xOid_user
            ' An xEsEmail of 1 sets xEsMail True; any other value, such as 0 or 2, sets it False.
            ' There is no Try in this method, so errors reach the caller.
            If xEsEmail = 1 Then
                Formulario.xEsMail = True
            Else
                Formulario.xEsMail = False
            End If
            Formulario.StartPosition = FormStartPosition.CenterScreen
            Formulario.ShowInTaskbar = False
            Formulario.Tag = ""
            Formulario.ShowDialog()
            Formulario = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Wraps the PDA plug-in from GoPda.dll under the namespace Daf.Pda. Unlike the parts wrapper,
    ''' it keeps no connection reference after passing it to ToPda.aBegins.
    ''' </summary>
    Public Class oPDADev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        Public Sub New(ByRef pCone As MyDVR)
            Dim Form As Object
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoPda.dll")
                oSpaceName = "Daf.Pda"
                Form = oDLLfsc.CreateInstance(oSpaceName & ".ToPda")
                Form.aBegins(pCone)
                Form = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        ''' <summary>
        ''' Resolves names the same way as the parts wrapper, prefixing the short name with Daf.Pda.
        ''' It returns Nothing for an unknown name or when the assembly did not load.
        ''' </summary>
        Function oGetObj(ByVal pNameFrm As String) As Object
            Dim dObj = Nothing
            Try
                dObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return dObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return DirectCast(oGetObj(pNameFrm), Form)
        End Function

        ''' <summary>
        ''' Each FTP entry point creates a fresh FTPPreventaAutoventa, sets the same five properties
        ''' and calls one method. None of them catch errors, so a Nothing instance or an exception
        ''' from the plug-in reaches the caller.
        ''' </summary>
        Public Sub aDownloadFilesFTP(xListaVen As String, xOid_user As String, xCarpetaLocal As String, xNomTabla As String, xProg As String)
            Dim Formulario = oGetObj("FTPPreventaAutoventa")
            Formulario.xListaVen = xListaVen
            Formulario.xoid_user = xOid_user
            Formulario.xCarpeta_Local = xCarpetaLocal
            Formulario.xNomTabla = xNomTabla
            Formulario.xProg = xProg
            Formulario.DownloadFilesFTP()
        End Sub
        Public Sub aUploadFilesFTP(xCarpetaLocal As String, xOid_user As String, xNomTabla As String, xProg As String)
            Dim Formulario = oGetObj("FTPPreventaAutoventa")
            ' Upload clears the seller list, since only the local folder, user, table and program
            ' drive it.
            Formulario.xListaVen = ""
            Formulario.xoid_user = xOid_user
            Formulario.xCarpeta_Local = xCarpetaLocal
            Formulario.xNomTabla = xNomTabla
            Formulario.xProg = xProg
            Formulario.UploadFilesFTP()
        End Sub

        Public Sub aBackupCarpetaFTP(xOid_user As String, xNomTabla As String, xProg As String)
            Dim Formulario = oGetObj("FTPPreventaAutoventa")
            ' Backup and restore clear both the seller list and the local folder, leaving only
            ' user, table and program.
            Formulario.xListaVen = ""
            Formulario.xoid_user = xOid_user
            Formulario.xCarpeta_Local = ""
            Formulario.xNomTabla = xNomTabla
            Formulario.xProg = xProg
            Formulario.BackupFTP()
        End Sub

        Public Sub aFilesFTP(xOid_user As String, xProg As String)
            Dim Formulario = oGetObj("ListFilesFTP")
            Formulario.oid_user = xOid_user
            Formulario.Prog = xProg
            ' Show is modeless, so this method returns at once while the file list window stays
            ' open.
            Formulario.Show()
        End Sub

        Public Sub aRestoreCarpetaFTP(xOid_user As String, xNomTabla As String, xProg As String)
            Dim Formulario = oGetObj("FTPPreventaAutoventa")
            Formulario.xListaVen = ""
            Formulario.xoid_user = xOid_user
            Formulario.xCarpeta_Local = ""
            Formulario.xNomTabla = xNomTabla
            Formulario.xProg = xProg
            Formulario.RestoreFTP()
        End Sub
    End Class

    Partial Public Class oSistemaDev
        ''' <summary>
        ''' Holds the system plug-in assembly for oSistemaDev.
        ''' </summary>
        Public oDLLfsc As System.Reflection.Assembly
    End Class

End Class
