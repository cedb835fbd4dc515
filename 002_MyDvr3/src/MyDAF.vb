' MyDAF builds a set of library objects over one MyDVR connection, finds forms by name across
' those libraries, and shows them either embedded in a host window or as modal dialogs. The load
' methods fill the library fields and the aColl search table, so one of them must run first
' because every form method uses oCnx. CargaFRM and CargaFRMModal split the request string, load
' the form's saved configuration, get the form through aGetObjDlls and track it in xFrms.
' CerrarFrm saves that configuration back, closes the form, prunes xFrms and raises the close
' event. CtrlFrmNet supplies the host handle and size shared by the embedding and resizing code.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports MySql.Data.MySqlClient
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.OleDb
<ComClass()> _
Partial Public Class MyDAF
    Implements IeGoDAF

#Region " Eventos Nuevos "
    ''' <summary>
    ''' Raised by openWinGODAF with the window handle, name and modal flag; closing is reported
    ''' through onCloseWinGODAF.
    ''' </summary>
    Public Event onOpenWinGoDAF As onOpenWinGoDAFEventHandler
    Public Event onCloseWinGODAF As onCloseWinGODAFEventHandler
    Public Delegate Sub onOpenWinGoDAFEventHandler(ByVal e As IeGoDAF.eWinGoDaf)
    Public Delegate Sub onCloseWinGODAFEventHandler(ByVal e As IeGoDAF.eWinGoDaf)

    ''' <summary>
    ''' Packs the three arguments into one eWinGoDaf value and raises onOpenWinGoDAF;
    ''' ComVisible(False) keeps this method out of the COM interface.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub openWinGODAF(<MarshalAs(UnmanagedType.BStr)> ByVal xFrm As String, ByVal xHnd As Integer, ByVal Modal As Boolean) Implements IeGoDAF.openWinGODAF
        Dim U As IeGoDAF.eWinGoDaf
        U.Handle = xHnd
        U.Nombre = xFrm
        U.esModal = Modal
        RaiseEvent onOpenWinGoDAF(U)
    End Sub
    ''' <summary>
    ''' Only the name is filled in before raising the close event; CerrarFrm passes the same
    ''' name-plus-tag key it used to save the configuration.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub closeWinGODAF(<MarshalAs(UnmanagedType.BStr)> ByVal xFrm As String) Implements IeGoDAF.closeWinGODAF
        Dim U As IeGoDAF.eWinGoDaf
        U.Nombre = xFrm
        RaiseEvent onCloseWinGODAF(U)
    End Sub
#End Region

#Region " Funciones Locales "

    ''' <summary>
    ''' xHnd is the parent window that CargaFRM hands to SetParent. xWidth and xHeight start at 300
    ''' and are applied by CargaFRM and by action 4 of AccionFrms.
    ''' </summary>
    Public Class ZFrmsNet
        Public xHnd As Long = 0
        Public xWidth As Long = 300
        Public xHeight As Long = 300
        Public xIPUDP As String = ""
        Public xPtoUDP As Long = 0
    End Class

    ''' <summary>
    ''' Typed list of the open forms; new forms are appended, so the last index, NroFrms() - 1, is
    ''' the form just loaded.
    ''' </summary>
    Public Class FrmsGoDAF
        Inherits System.Collections.CollectionBase
        Public Function Agregar(ByVal FormObject As Form) As Form
            Me.List.Add(FormObject)
            Return FormObject
        End Function

        Public Function FRM(ByVal Index As Integer) As Form
            Return CType(Me.List.Item(Index), Form)
        End Function

        Public Function NroFrms() As Integer
            Return Me.List.Count
        End Function

        Public Sub Quitar(ByVal FormObject As Form)
            Me.List.Remove(FormObject)
        End Sub

        Public Sub Limpiar()
            Dim nodo As Form
            Dim i As Integer = 0
            ' Count is re-read on each pass. After a removal the later items shift down, and the
            ' decrement keeps i on the same index. Example: with [A closed, B], i=0 removes A, i
            ' goes to -1 then 0, and B is checked next.
            Do While i <= Me.List.Count - 1
                nodo = Me.List.Item(i)
                ' Created is False once a form has been closed or disposed, so such forms drop out
                ' here.
                If Not nodo.Created Then
                    Me.List.Remove(Me.List.Item(i))
                    i -= 1
                End If
                i += 1
            Loop
        End Sub

    End Class


#End Region

    ''' <summary>
    ''' Each library field stays Nothing unless the chosen load method creates it.
    ''' </summary>
    Public oAccount As oAccountDev = Nothing

    Public oAgCmd As oAgCmdDev = Nothing
    Public oAgUs As oAgUsDev = Nothing
    Public oAgBuilder As oAgBuilderDev = Nothing

    Public oAgPrt As oAgPrtDev = Nothing
    Public oAgDoc As oAgDocDev = Nothing
    Public oAgApp As oAgAppDev = Nothing

    Public oArticulos As oArticulosDev = Nothing
    Public oCatalogos As oCatalogosDev = Nothing
    Public oDocumentos As oDocumentosDev = Nothing
    Public oFabricacion As oFabricacionDev = Nothing
    Public oInformes As oInformesDev = Nothing
    Public oMaestros As oMaestrosDev = Nothing
    Public oPartes As oPartesDev = Nothing
    Public oPDA As oPDADev = Nothing
    Public oSistema As oSistemaDev = Nothing
    Public oTPV As oTpvDev = Nothing
    Public oHada As oHadaDev = Nothing

    Public oComp As oCompDev = Nothing
    Public oGoDAF As oGoDafDev = Nothing
    Public oMdlDaf As cl_Mdl = Nothing
    Public oEmpresa As cL_Company = Nothing
    Public oUsuario As cL_User = Nothing
    Public oModulos As cL_Modulos = Nothing
    Public oFolders As cL_Directorios = Nothing

    ''' <summary>
    ''' xPos is the aColl slot where aGetObjDlls stopped. aColl(20) has slots 0 to 20; aCreateLibs
    ''' fills 0-14, 16 and 17, and the search covers 0-17.
    ''' </summary>
    Friend xPos As Byte = 0
    Friend aColl(20) As Object : Friend oCnx As MyDVR = Nothing

    '#Reg Funciones Formularios
    Public Sub CerrarFrm(ByRef xFrm As Form)
        ' An empty Tag is set so that Tag.ToString below cannot fail on Nothing.
        If xFrm.Tag Is Nothing Then xFrm.Tag = ""
        Dim aDsgn As Boolean
        ' The key is the form name plus its tag. CargaFRM stores the configuration part in Tag, so
        ' this mirrors the name-plus-configuration key the form was loaded with.
        Dim xTitFrm As String = xFrm.Name.Trim() + " " + xFrm.Tag.ToString.Trim
        oCnx.aCNET.aSaveCnfForm(xTitFrm.Trim)

        ' Modal is read before Close and Dispose, because the close event is raised only for
        ' non-modal forms.
        aDsgn = xFrm.Modal
        ' Action 0 matches no case in AccionFrms, so the call only runs Limpiar.
        Call AccionFrms(0, 0)

        ' After Dispose the form is no longer Created, so Limpiar removes it from xFrms before the
        ' close event is raised.
        xFrm.Close() : xFrm.Dispose() : xFrms.Limpiar() : GC.Collect() : If Not aDsgn Then Call closeWinGODAF(xTitFrm)

    End Sub

    Public xFrms As New FrmsGoDAF
    Public CtrlFrmNet As New ZFrmsNet

    ''' <summary>
    ''' The request has the form "Form cfg%Name". Example: "FrmA ven%Ventas" gives xFr "FrmA", xCfg
    ''' "ven" and xNm "Ventas". Returns the new window handle, or 0 when any step fails.
    ''' </summary>
    Public Function CargaFRM(ByVal xFr As String) As Long

        Try
            Dim xCfg As String = ""
            Dim xNm As String = ""
            Dim _indEXE As Long = 0

            ' The test needs a space after position 0; with no space, xCfg and xNm stay empty.
            If xFr.IndexOf(" ") > 0 Then
                xCfg = xFr.Substring(xFr.IndexOf(" ")).Trim()
                xFr = xFr.Substring(0, xFr.IndexOf(" ")).Trim
                ' If there is a space but no "%", IndexOf returns -1, the next Substring(0, -1)
                ' throws, and the Catch returns 0.
                xNm = xCfg.Substring(xCfg.IndexOf("%") + 1).Trim()
                xCfg = xCfg.Substring(0, xCfg.IndexOf("%")).Trim()
            Else
                xFr = xFr.Trim
            End If

            oCnx.aCNET.aLoadCnfForm(xFr.Trim + " " + xCfg)

            ' If no library supplies a Form, an exception follows here or on the next lines and
            ' the method returns 0.
            Call xFrms.Agregar(aGetObjDlls(xFr))

            Dim nFrm As Integer = xFrms.NroFrms() - 1
            ' A manual start position plus the CtrlFrmNet size makes the form fill the host area
            ' instead of being placed by Windows.
            xFrms.FRM(nFrm).StartPosition = FormStartPosition.Manual
            xFrms.FRM(nFrm).Width = CtrlFrmNet.xWidth
            xFrms.FRM(nFrm).Height = CtrlFrmNet.xHeight
            xFrms.FRM(nFrm).Tag = xCfg
            xFrms.FRM(nFrm).AccessibleDescription = xNm
            xFrms.FRM(nFrm).BringToFront()
            ' Show comes before reading Handle, and SetParent then moves the live window into the
            ' host window CtrlFrmNet.xHnd.
            xFrms.FRM(nFrm).Show()
            _indEXE = xFrms.FRM(nFrm).Handle
            MdlMyDVR.SetParent(_indEXE, CtrlFrmNet.xHnd)

            oCnx.aCNET.LogUser(xFrms.FRM(nFrm).Handle, xNm, "Iniciar", "Abrir formulario", "", "0"c, 0, "0"c)
            Return _indEXE
        Catch ex As System.Exception
            MessageBox.Show(ex.Message.Trim, "CargaFRM")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same parsing and tracking as CargaFRM, but the form is centred, kept off the taskbar, titled
    ''' with its name and shown as a dialog.
    ''' </summary>
    Public Function CargaFRMModal(ByVal xFr As String) As Long

        Dim _indEXE As Long
        Try
            Dim xCfg As String = ""
            Dim xNm As String = ""
            If xFr.IndexOf(" ") > 0 Then
                xCfg = xFr.Substring(xFr.IndexOf(" ")).Trim()
                xFr = xFr.Substring(0, xFr.IndexOf(" ")).Trim
                xNm = xCfg.Substring(xCfg.IndexOf("%") + 1).Trim()
                xCfg = xCfg.Substring(0, xCfg.IndexOf("%")).Trim()
            Else
                xFr = xFr.Trim
            End If

            oCnx.aCNET.aLoadCnfForm(xFr + " " + xCfg)

            Call xFrms.Agregar(aGetObjDlls(xFr))

            Dim nFrm As Integer = xFrms.NroFrms() - 1
            xFrms.FRM(nFrm).StartPosition = FormStartPosition.CenterScreen
            xFrms.FRM(nFrm).ShowInTaskbar = False
            xFrms.FRM(nFrm).Tag = xCfg
            xFrms.FRM(nFrm).Text = xFr
            xFrms.FRM(nFrm).AccessibleDescription = xNm
            xFrms.FRM(nFrm).BringToFront()
            ' The log entry is written before ShowDialog, which blocks until the dialog closes.
            oCnx.aCNET.LogUser(xFrms.FRM(nFrm).Handle, xNm, "Iniciar (Modal)", "Abrir formulario", "", "0"c, 0, "0"c)
            xFrms.FRM(nFrm).ShowDialog()
            Return _indEXE
        Catch ex As System.Exception
            MessageBox.Show(ex.Message.Trim, "CargaFRMModal")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' xA selects the action: 1 disposes, 2 shows and brings to front, 3 hides, 4 resizes to
    ''' CtrlFrmNet. An xHandle of 0 targets every tracked form; forms that need Invoke are skipped.
    ''' </summary>
    Public Sub AccionFrms(ByVal xA As Byte, ByVal xHandle As Long)
        xFrms.Limpiar()
        Try
            For Each xForm As Form In xFrms
                If Not xForm.InvokeRequired Then
                    ' Or evaluates both sides, so xForm.Handle is read even when xHandle is 0.
                    If xHandle = 0 Or xForm.Handle = xHandle Then
                        Select Case xA
                            Case 1 '// Eliminar el Form
                                ' Disposing does not remove the form from xFrms during the loop;
                                ' the next Limpiar call drops it.
                                xForm.Dispose()
                            Case 2 '// Visualizar
                                xForm.Visible = True
                                xForm.BringToFront()
                            Case 3 '// OCULTAR LOS FORM
                                xForm.Visible = False
                            Case 4 '// Ajustando Forms
                                xForm.Width = CtrlFrmNet.xWidth
                                xForm.Height = CtrlFrmNet.xHeight
                        End Select
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error al realizar la accion = AccionForms(xa) " + ex.Message.Trim())
        End Try
    End Sub

    ''' <summary>
    ''' True when a live tracked form on this thread has the given handle.
    ''' </summary>
    Public Function FrmActivo(ByVal xHandle As Long) As Boolean

        Dim xOk As Boolean = False
        xFrms.Limpiar()

        Try
            For Each xForm As Form In xFrms
                If Not xForm.InvokeRequired Then
                    If xForm.Handle = xHandle Then xOk = True
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error al realizar la accion = FRMACTIVO" + ex.Message.Trim())
        End Try

        Return xOk
    End Function


    ''' <summary>
    ''' Counts tracked forms that are live and visible, skipping those that need Invoke.
    ''' </summary>
    Public Function NroFrmVisibles() As Integer

        Dim xOk As Integer = 0
        xFrms.Limpiar()

        Try
            For Each xForm As Form In xFrms
                If Not xForm.InvokeRequired Then
                    If xForm.Visible Then
                        xOk += 1
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error al realizar la accion = FRMACTIVO" + ex.Message.Trim())
        End Try

        Return xOk
    End Function
    '#EndReg 

    '#Reg Funciones Acceso a la BBDD
    Private Sub aCreateLibs(ByRef pCone As MyDVR)
        ' The connection is initialised before any library is built, because every library
        ' receives the same pCone.
        oCnx = pCone
        oCnx.aLoadObjDB()
        oCnx.aBeginsCNET()
        oCnx.aBeginsGblAgUs()
        oCnx.aBeginsToOficce()

        oComp = New oCompDev(pCone)
        oEmpresa = New cL_Company(pCone)

        xConeMyDvr = pCone
        oGoDAF = New oGoDafDev(pCone)
        oMdlDaf = New cl_Mdl()
        oUsuario = New cL_User(pCone)
        oModulos = New cL_Modulos(pCone)
        oFolders = New cL_Directorios()

        oAccount = New oAccountDev(pCone)
        ' The aColl slot numbers set the order in which aGetObjDlls asks the libraries for an
        ' object.
        aColl(0) = oAccount
        
        oAgCmd = New oAgCmdDev(pCone)
        aColl(1) = oAgCmd
        oAgUs = New oAgUsDev(pCone)
        aColl(2) = oAgUs
        oAgBuilder = New oAgBuilderDev(pCone)
        aColl(3) = oAgBuilder

        oArticulos = New oArticulosDev(pCone)
        aColl(4) = oArticulos
        oCatalogos = New oCatalogosDev(pCone)
        aColl(5) = oCatalogos
        oDocumentos = New oDocumentosDev(pCone)
        aColl(6) = oDocumentos
        oFabricacion = New oFabricacionDev(pCone)
        aColl(7) = oFabricacion
        oInformes = New oInformesDev(pCone)
        aColl(8) = oInformes
        oMaestros = New oMaestrosDev(pCone)
        aColl(9) = oMaestros
        oPartes = New oPartesDev(pCone)
        aColl(10) = oPartes
        oPDA = New oPDADev(pCone)
        aColl(11) = oPDA
        oSistema = New oSistemaDev(pCone)
        aColl(12) = oSistema
        oTPV = New oTpvDev(pCone)
        aColl(13) = oTPV
        oHada = New oHadaDev(pCone)
        aColl(14) = oHada

        ' Slot 15 stays empty, and oAgApp is not put in aColl, so aGetObjDlls never queries it.
        oAgPrt = New oAgPrtDev(pCone)
        aColl(16) = oAgPrt
        oAgDoc = New oAgDocDev(pCone)
        aColl(17) = oAgDoc
        oAgApp = New oAgAppDev(pCone)

        ' The SMS object is bound to the session's company id.
        xConeMyDvr.oSMSDAF = New MySMS(xConeMyDvr, xConeMyDvr.cnx.aDatosSession.OidEmpr)

    End Sub

    ''' <summary>
    ''' A lighter setup that does not touch aColl, so aGetObjDlls only finds objects placed by an
    ''' earlier full load.
    ''' </summary>
    Public Sub aLoadAssemblysAgUs(ByRef pCone As MyDVR)
        oCnx = pCone : xConeMyDvr = pCone
        oCnx.aLoadObjDB() 'By Default
        oCnx.aBeginsCNET() 'By Default
        oCnx.aBeginsGblAgUs() 'By Default 
        oComp = New oCompDev(pCone)
        oAgCmd = New oAgCmdDev(pCone)
        oAgUs = New oAgUsDev(pCone)
        oDocumentos = New oDocumentosDev(pCone)
        ' With no company in the session (OidEmpr = 0), no SMS object is created.
        If pCone.cnx.aDatosSession.OidEmpr = 0 Then Return
        xConeMyDvr.oSMSDAF = New MySMS(pCone, pCone.cnx.aDatosSession.OidEmpr)
    End Sub

    'llamamos a crear todo (antes llamabamos a cargar asamblys)
    Public Sub aLoadAssemblys(ByRef pCone As MyDVR)
        aCreateLibs(pCone)
    End Sub

    ''' <summary>
    ''' Each flag creates one library; none of them fills aColl. Once a company is set, oEmpresa and
    ''' oUsuario are always created, whatever the empresa flag says. The sms flag only matters in
    ''' that case.
    ''' </summary>
    Public Sub aLoadAssemblysOnDemand(ByRef pCone As MyDVR, Optional ByVal dticomp As Boolean = True, Optional ByVal godaf As Boolean = True, Optional ByVal agus As Boolean = True, Optional ByVal cuenta As Boolean = True, Optional ByVal articulo As Boolean = True, Optional ByVal documento As Boolean = False, Optional ByVal empresa As Boolean = False, Optional ByVal folder As Boolean = False, Optional ByVal sms As Boolean = False, Optional ByVal contabilidad As Boolean = False)
        oCnx = pCone
        oCnx.aLoadObjDB() 'By Default
        oCnx.aBeginsCNET() 'By Default
        oCnx.aBeginsGblAgUs() 'By Default 

        If dticomp Then oComp = New oCompDev(pCone)
        If godaf Then oGoDAF = New oGoDafDev(pCone)

        If agus Then
            oAgCmd = New oAgCmdDev(pCone)
            oAgUs = New oAgUsDev(pCone)
        End If
        If cuenta Then oMaestros = New oMaestrosDev(pCone)
        If articulo Then oArticulos = New oArticulosDev(pCone)
        If documento Then oDocumentos = New oDocumentosDev(pCone)
        If empresa Then oEmpresa = New cL_Company(pCone)
        If folder Then oFolders = New cL_Directorios()
        If contabilidad Then oAccount = New oAccountDev(pCone)

        'MM detectamos que no esta definida la empresa, 
        If pCone.cnx.aDatosSession.OidEmpr = 0 Then Return

        oEmpresa = New cL_Company(pCone)
        oUsuario = New cL_User(pCone)

        xConeMyDvr = pCone
        If sms Then xConeMyDvr.oSMSDAF = New MySMS(pCone, pCone.cnx.aDatosSession.OidEmpr)
    End Sub
    '#EndReg

    Public Function aGetObjDlls(ByVal pNamObj As String) As Object

        ' Searches slots 0 to 17 in order, skipping empty ones, and stops at the first library that
        ' returns an object. xPos keeps the index of the matching slot.
        Dim mO As Object = Nothing : xPos = 0

        Do
            ' aColl holds Object, so oGetObj is late-bound and is resolved at run time.
            If aColl(xPos) IsNot Nothing Then mO = aColl(xPos).oGetObj(pNamObj)
            If mO IsNot Nothing Then Exit Do
            ' When no slot matches, the loop ends with xPos at 18 and the method returns Nothing.
            xPos += 1
        Loop While xPos <= 17

        Return mO

    End Function

    ''' <summary>
    ''' A Nothing result passes through as Nothing; any non-Form object makes CType throw.
    ''' </summary>
    Public Function aGetFormDlls(ByVal pNameForm As String) As System.Windows.Forms.Form
        Return CType(aGetObjDlls(pNameForm), System.Windows.Forms.Form)
    End Function

    ''' <summary>
    ''' Parses "Form cfg%Title" differently from CargaFRM. Example: "FrmA ven%Ventas" gives xCfg
    ''' "FrmA", xNm "ven" and xFm "Ventas". Without a "%", the inner Catch leaves both xNm and xFm
    ''' as the whole remainder.
    ''' </summary>
    Public Function aGetFormDllsFromOPTmn(ByVal pLineOptMn As String) As System.Windows.Forms.Form

        Try

            Dim xCfg As String = ""
            Dim xNm As String = ""
            Dim xFm As String = ""

            If pLineOptMn.IndexOf(" ") > 0 Then
                xNm = pLineOptMn.Substring(pLineOptMn.IndexOf(" ")).Trim()
                xCfg = pLineOptMn.Substring(0, pLineOptMn.IndexOf(" ")).Trim
                Try
                    xFm = xNm.Substring(xNm.IndexOf("%") + 1).Trim
                    xNm = xNm.Substring(0, xNm.IndexOf("%")).Trim
                Catch ex As Exception
                End Try
            Else
                xCfg = pLineOptMn.Trim
            End If

            oCnx.aCNET.aLoadCnfForm(xCfg.Trim + " " + xNm)

            ' The lookup goes through the connection's aMyDAF. The form is neither added to xFrms
            ' nor shown here.
            Dim _Form As System.Windows.Forms.Form = oCnx.aMyDAF.aGetObjDlls(xCfg.Trim)

            _Form.AccessibleDescription = xFm
            _Form.Text = xFm
            _Form.Tag = xNm

            oCnx.aCNET.LogUser(_Form.Handle, xFm, "Iniciar (Modal)", "Abrir formulario", "", "0"c, 0, "0"c)
            Return _Form
        Catch ex As System.Exception
            ' On any failure, including no matching form, an empty new Form is returned, so
            ' callers never get Nothing.
            Return New Form
        Finally

        End Try

    End Function

End Class
