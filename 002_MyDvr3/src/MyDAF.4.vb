Option Explicit On

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
Imports System.Xml.XPath


Partial Public Class MyDAF

    ''' <summary>
    ''' Subs de comandos q hay q pasarlos a Dato
    ''' </summary>
    Partial Public Class oAgCmdDev

        ''' <summary>
        ''' A través de Agente Carga los controles 
        ''' para q puedar buscar lo que Quieras con 2 de SQL q le pase
        ''' </summary>
        Public Function aFndQry(ByVal pCtrlFather As Windows.Forms.Control, ByVal pQuery As String, ByVal pTxtToFnd As String, ByVal pQryFndColShow As String, ByVal pQryFndColShowName As String) As System.Data.DataRow

            Try

                'Muestro la Forma:
                'Si ya está Instanciada No vuelvo a Crearla, 
                '   de Cualquier Modo la Cargo .. !!!

                If Me.oFrmFnd Is Nothing Then

                    'Normalizando ... !!! en lugar de usar la FrmCopiada, se puede usar está pues es q yo la aca>>>
                    Me.oCnx.qDF.aLoad("tblfnd")
                    Me.oFrmFnd = Me.oGetObjForm("tblfnd") 'ya l e puse su query
                End If

                ' The cached form is reused, so the query, columns and search text are all set
                ' again on every call. aLoadQry then reloads it, so a result from an earlier
                ' search is not shown.
                Me.oFrmFnd.xQry = pQuery
                Me.oFrmFnd.aQryFndColShow = pQryFndColShow
                Me.oFrmFnd.aQryFndColShowName = pQryFndColShowName
                Me.oFrmFnd.xTxtToFnd = pTxtToFnd

                Me.oFrmFnd.aLoadQry()
                Me.oFrmFnd.ShowDialog(pCtrlFather)

                ' The row is read after ShowDialog returns, and oDrRta keeps the last result until
                ' the next call.
                Me.oDrRta = Me.oFrmFnd.xRta

                ' Focus goes back to the calling control once the modal dialog closes.
                pCtrlFather.Focus()

                Return Me.oDrRta

            Catch ex As Exception
                ' Any failure, in loading, showing or reading the result, is shown to the user and
                ' gives Nothing.
                MessageBox.Show(ex.Message, "Err... aFndQry")
                Me.oDrRta = Nothing
                Return Me.oDrRta
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Clase Exclusiva para cargar Formas de Agente
    ''' </summary>
    Partial Public Class oAgUsDev

        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        Public oGraph As MyGrafBin = Nothing '<------------------ PARTE DE LA ESTRUCTURA del cliente para abrir ventanas



        Friend oCnx As MyDvr3.MyDVR = Nothing

        Private Const FLASHW_STOP As Integer = 0
        Private Const FLASHW_CAPTION As Integer = 1
        Private Const FLASHW_TRAY As Integer = 2
        ''' <summary>
        ''' This equals FLASHW_CAPTION Or FLASHW_TRAY (1 Or 2).
        ''' </summary>
        Private Const FLASHW_ALL As Integer = 3
        Private Const FLASHW_TIMER As Integer = 4
        'Parpadeo continuo hasta el próximo mensaje a la ventana
        Private Const FLASHW_TIMERNOFG As Integer = 12
        Private Declare Function FlashWindowEx Lib "User32" (ByRef FWInfo As FLASHWINFO) As Integer


        Sub New(ByRef pCone As MyDVR)
            MyBase.New()

            Try

                'Esta parte iniciaria la carga de basicas y toda la estructura que se requiera para q esto funcione:

                'En la Carga de MyDvr, se reinicia esto, pues se iniciará desde antes.
                Me.oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoAgente.dll")
                Me.oSpaceName = "Agente"
                Dim oTmp As Object

                ' aBegins has to receive the connection before any other form in the assembly is
                ' created through oGetObj.
                oTmp = CType(oDLLfsc.CreateInstance(Me.oSpaceName & ".ObjAgUs"), Object)
                oTmp.aBegins(pCone)
                oTmp = Nothing

                'Control de Errores

                Me.oGraph = New MyGrafBin(MyGrafBin.TypeGrafBin.GBagusMDI)
                ' oCnx is assigned last, so if loading GoAgente.dll or calling aBegins fails, oCnx
                ' and oGraph stay Nothing as well as oDLLfsc.
                Me.oCnx = pCone

            Catch ex As Exception
                Me.oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

#Region "CARGAR OBJETO FORMA De AgUs"


        ''' <summary>
        ''' Regresa Objeto De un cnf De Proyecto 
        ''' </summary>
        ''' <param name="pNameFrm">Nombre Del Form q quiero cargar y cuyo fuente está en el proyecto</param>
        ''' <returns>Devuelve un nombre de objeto que puedo asignarle a una variable Object y que puedo manejarlo como
        ''' Regresa Objeto De un cnf De Proyecto 
        ''' </returns>
        Public Function oGetObj(ByVal pNameFrm As String) As Object

            Dim oObjTmp As Object = Nothing

            Try

                ' The type name is the namespace plus the form name, for example "Agente.AgMsg".
                ' CreateInstance gives Nothing when no such type exists, and callers then fail on
                ' their first late-bound member.
                oObjTmp = Me.oDLLfsc.CreateInstance(Me.oSpaceName & "." & pNameFrm)

                Return oObjTmp

            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Para poder tener tip intelliSense correcto
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
           ' CType raises InvalidCastException if the created object is not a Form. A missing type
           ' passes through as Nothing.
           Return CType(Me.oGetObj(pNameFrm), Form)
        End Function

#End Region

#Region "PARPADEAR Formas"

        ''' <summary>
        ''' Para Parpadear las formas:
        ''' </summary>
        Public Function FlashWindowAgUs(ByRef frm As Form, ByVal FlashTitleBar As Boolean, ByVal FlashTray As Boolean, _
                                            ByVal NumTimes2Flash As Integer) As Integer
            Try
                Dim FWInfo As New FLASHWINFO

                ' FlashWindowEx needs cbSize to equal the structure size, or the call fails.
                FWInfo.cbSize = Runtime.InteropServices.Marshal.SizeOf(FWInfo)

                ' With no form, hwnd is zero and the API call has no window to flash.
                If frm Is Nothing Then
                    FWInfo.hwnd = IntPtr.Zero
                Else
                    FWInfo.hwnd = frm.Handle
                End If

                ' If neither option is set, dwFlags stays 0 (FLASHW_STOP), which stops any
                ' flashing instead of starting it.
                If FlashTitleBar Then
                    FWInfo.dwFlags = FWInfo.dwFlags Or FLASHW_CAPTION
                End If

                If FlashTray Then
                    FWInfo.dwFlags = FWInfo.dwFlags Or FLASHW_TRAY
                End If

                FWInfo.uCount = NumTimes2Flash
                ' The rate is in milliseconds. For example, aOpenAgMsgRead asks for 100 flashes,
                ' so 100 × 250 ms gives about 25 seconds of flashing.
                FWInfo.dwTimeout = 250

                Return FlashWindowEx(FWInfo)
            Catch
                ' The value -1 marks an exception here. Otherwise the caller gets whatever
                ' FlashWindowEx returned.
                Return -1
            End Try
        End Function

#End Region

#Region "VALIDACIONES Y CONTROLES"

#Region "oAuthFn_oFormInc>>comun"
        ''' <summary>
        ''' SIRVE TMB PARA DESK,, ,,HAY Q CREARLO , Á CAUSA:: AGUS >> SE COPIO,, POR LO CUAL SE FUE DICHA POS: DERIVANDO no colocarle si no a la FINAL nadamas O bien >> PODER USAR EL SOBREESCRIBIR DE CLASES :))
        ''' hACERES: VALIDAR PASSWORD DE UN USURIO PIDIENDOLO, ,ESTO PUEDE USARSE ANTES DE inPUNISH ANTES DE OF CUALQUIER frm Q VAYAMOS A hACER... ,EL METODO DE VALIDAR PASSWORD DE DESK1 HABLA SOBRE: INC... A HORA ES ESO CUANDO INICIEMOS.. PARA tenerLA OJALA Y nadie lo qUIERA tocar... '' pALABRAS Clave: VALIDAR PASSWORD DE UN USUARIO .. hABERES: uSAR UN FORM sTANDARD "pASS"  CADA UNO...vAL.. rEQUISITOS Q ME PERMITAN TENERLO PRE EN CUANTA EN DESK. ... dEBO uSAR LA PLANTILLA ESTA: OBVIO!!!
        ''' </summary>
        Public Function aValidatePassUs(ByVal pOidUs As Long, ByVal pNameUs As String, ByVal pNameEmpr As String) As Boolean
            Me.oCnx.qDF.aLoad("AgChkPass")
            Dim frm7 As Object = Me.oCnx.aMyDAF.oAgCmd.oGetObjForm("AgChkPass")

            'Datos q necesita para funcionar
            Dim aValidateOk As Boolean = False

            frm7.aOidUs = pOidUs
            frm7.aNameUs = pNameUs
            frm7.aNameEmpr = pNameEmpr

            frm7.ShowDialog()
            ' The result is read before Dispose, because the disposed form's members cannot be
            ' relied on afterwards.
            aValidateOk = CType(frm7.aValidateOk, Boolean)

            'Dispose el objeto?
            frm7.Dispose()

            Return aValidateOk
        End Function

        ''' <summary>
        ''' Pide Login Y PWS DE UN USUARIO
        ''' </summary>
        Public Function aValidateEmpUserPass(ByRef pOidUserVal As Long, ByRef pOidEmpVal As Long) As Boolean
            Me.oCnx.qDF.aLoad("AgSession")
            Dim frm6 As Object = Me.oCnx.aMyDAF.oAgCmd.oGetObjForm("AgSession")

            'Datos q necesita para funcionar
            Dim aValidateOk As Boolean = False

            frm6.ShowDialog()
            aValidateOk = CType(frm6.aPushValidate, Boolean)
            ' Both ByRef values are overwritten even when validation fails, so callers must check
            ' the return value first.
            pOidUserVal = frm6.aOidUserSel
            pOidEmpVal = frm6.aOidEmpSel

            'Dispose el objeto?
            frm6.Dispose()

            Return aValidateOk
        End Function

#End Region

#End Region

#Region "MODULO De Mensajes"

        ''' <summary>
        ''' Muestra el frm de crear msg
        ''' </summary>
        Public Sub aOpenIETpvFlash()
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            ' The wait cursor covers only form creation. It is reset before Show, because Show and
            ' ShowDialog hand control to the form.
            Cursor.Current = Cursors.WaitCursor

            Dim frm5 As Object = Me.oGetObjForm("IETpvFlash")
            Cursor.Current = Cursors.Default
            frm5.Show()
        End Sub

        ''' <summary>
        ''' Muestra el frm de crear snc...
        ''' </summary>
        Public Sub aOpenSnc(ByVal pOidToSnc As Long)
            'Muestro La caja De Búsqueda para seleccionar Una o + Persona
            Dim frm5 As Object

            Me.oCnx.qDF.aLoad("AgScnFeed")

            ' Any error in creating or showing the sync form is shown to the user. Only the aLoad
            ' above it can raise to the caller.
            Try

                frm5 = Me.oGetObjForm("AgScnFeed") 'Funciono.

                frm5.aLoadSnc(pOidToSnc)

                'Muestro la forma y decido lo q hago
                frm5.ShowDialog()

                frm5 = Nothing

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Err... aOpenSnc")
            End Try

        End Sub

        ''' <summary>
        ''' Para crear cualquier msg: nuevo, resp, resp a todos, a varios.
        ''' Entonces aquí... yo seteo esto y puedo usar la misma fúnción para responder... 
        ''' VARIOS.
        ''' </summary>
        ''' <param name="pTypeOid">1 si es de tipo msg, 2 File, 3 event</param>
        ''' <param name="pOidToSend">OID de la persona q le vas a enviar el msg .. Si lo estas respondiendo estos seran sus datos.</param>
        Public Sub aOpenAgMsg(ByVal pTypeOid As Byte, ByVal pOidToSend As Long)

            'Validación Bloqueo x password:
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            'Muestro el frm de crear msg:

            Me.oCnx.qDF.aLoad("AgMsg") 'cargo la Class porq está dinamica, entonces SU BIN debe ser 0 para q dispare el evento de carga.

            Dim frm3 As Object = Me.oGetObjForm("AgMsg")
            frm3.aTpOid = pTypeOid
            frm3.aOidSend = pOidToSend

            Cursor.Current = Cursors.Default
            frm3.Show()

        End Sub

        ''' <summary>
        ''' msg Read
        ''' </summary>
        ''' <param name="pStrMsg">Txt del msg a tener.</param>
        ''' <param name="pOidUserOrg">Oid del usuario O sistema Q ENVIA el msg.</param>
        ''' <param name="pNameUserOrg">Lo muestro en las vistas resumen y en la forma.</param>
        Public Sub aOpenAgMsgRead(ByVal pStrMsg As String, _
                                   ByVal pOidUserOrg As Long, ByVal pNameUserOrg As String, _
                        Optional ByVal pGuardarMsg As Boolean = False)

            'Validación Bloqueo x password:
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            'Muestro el frm de crear msg:
            Me.oCnx.qDF.aLoad("AgMsg") 'cargo la Class porq está dinamica, entonces SU BIN debe ser 0 para q dispare el evento de carga.
            Dim frm8 As Object = Me.oGetObjForm("AgMsgRead")
            frm8.aStrMsg = pStrMsg
            frm8.aOidUserOrg = pOidUserOrg
            frm8.aTxtUserOrg = pNameUserOrg
            frm8.aMsgGuardar = pGuardarMsg

            'Lo minimizo:
            frm8.WindowState = FormWindowState.Minimized

            frm8.Show()
            'Ahora Hago Visible la Forma y la parpadeo!!!
            FlashWindowAgUs(frm8, True, True, 100)

        End Sub

#End Region

#Region "CARGANDO FORMAS De Agente"

        ''' <summary>
        ''' Config del Usuario... Este cnf comun no lo pone en modo agente...
        ''' </summary>
        Public Sub aOpenAgUsCnfs()
            'Validación Bloqueo x password:
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            Me.oCnx.qDF.aLoad("AgCnfs") 'cargo la Class porq está dinamica, entonces SU BIN debe ser 0 para q dispare el evento de carga.

            Dim frm8 As Object = Me.oGetObjForm("AgCnfs")
            Cursor.Current = Cursors.Default

            ' This is modal over cFormFather, so the caller waits until the settings form closes.
            frm8.ShowDialog(Me.oCnx.cFormFather)
        End Sub

        ''' <summary>
        ''' Abre La configuracion En la nube. 
        ''' Solo para perfil de sistemas o administrador de agente, pues si al cliente le abro Una cnf de Atencion de sistemas y entra el, puede romper el envio de msgs del programa a este.
        ''' </summary>
        Public Sub aOpenCnfCould()
            ' The profile check runs before the password check, so a user without the profile is
            ' refused without being asked for a password.
            If Not Me.aIsPerSisOrAdminAgus Then
                'Niego la petición.
                Me.oCnx.aMyDAF.oAgCmd.aNtfBasic(Me.oCnx.cFormFather, MyNtfsBasic.eN_NtfsBsc.Desk_NoIsUserSys, MyNtfsBasic.eN_NtfsAsk.Ask_NTFS, "", "Desk")
                Exit Sub
            End If

            'Validación Bloqueo x password:
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            Me.oCnx.qDF.aLoad("AgCnfCould") 'cargo la Class porq está dinamica, entonces SU BIN debe ser 0 para q dispare el evento de carga.

            Dim frm8 As Object = Me.oGetObjForm("AgCnfCould")
            Cursor.Current = Cursors.Default
            frm8.ShowDialog(Me.oCnx.cFormFather)
            frm8 = Nothing
            ' Focus is returned to the main window after the modal form closes.
            Me.oCnx.cFormFather.Focus()

        End Sub


        ''' <summary>
        ''' Cnf de Configuracion de los perfiles de agus q hay en el sistema.
        ''' </summary>
        Public Sub aOpenCnfPerfilesAgUs()
            If Not Me.aIsPerSisOrAdminAgus Then
                'Niego la petición.
                Me.oCnx.aMyDAF.oAgCmd.aNtfBasic(Me.oCnx.cFormFather, MyNtfsBasic.eN_NtfsBsc.Desk_NoIsUserSys, MyNtfsBasic.eN_NtfsAsk.Ask_NTFS, "", "Desk")
                Exit Sub
            End If

            'Validación Bloqueo x password:
            If Not Me.aCtrlUsoUser() Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            Dim frm8 As Object = Me.oGetObjForm("CnfPerfilesAgUs")
            Cursor.Current = Cursors.Default
            frm8.ShowDialog(Me.oCnx.cFormFather)
            frm8 = Nothing
            Me.oCnx.cFormFather.Focus()
        End Sub


#End Region

#Region "msg ComDoc"

        ''' <summary>
        ''' Se usa para controlar msg al sistema, de sus bienes de comercio, de Documentos anexos Digitalizados, de tareas para ejecutar Desde Escritorio y demas coordinacion 
        ''' de información del sistema Y comunicación
        ''' </summary>
        Public Sub aMsgComDoc(ByVal pStrParam As String)
            Dim partsbyCh As String() = Nothing
            Dim bAviso As Boolean = False

            ' Empty or blank text is ignored silently, before any split is attempted.
            If pStrParam.Trim = "" Then
                Exit Sub
            End If

            ' The text is lowercased before splitting on ";", so the command words match in any
            ' case. The expected shape is "taskdoc;addudpntfs;<long>;<long>;<byte>". Fewer fields,
            ' text that is not numeric, or a last field above 255 raises an exception out of this
            ' Sub.
            partsbyCh = pStrParam.ToLower.Split(";"c)

            Select Case partsbyCh(0)

                Case "taskdoc"

                    ' An unknown second field, including "viewdoc", does nothing and shows no
                    ' message. The notice below appears only for an unknown first field.
                    Select Case partsbyCh(1)

                        Case "addudpntfs"
                            Me.AddTaskDocAgUs(CLng(partsbyCh(2)), CLng(partsbyCh(3)), CByte(partsbyCh(4)))

                        Case "delntfs"
                            Me.DelTaskDocAgUs(CLng(partsbyCh(2)), CLng(partsbyCh(3)), CByte(partsbyCh(4)))

                        Case "viewdoc"

                    End Select

                Case Else
                    bAviso = True
            End Select

            If bAviso Then
                MessageBox.Show("No ha sido posible interpretar el msg: " & pStrParam, "Err Confirguración")
            End If

        End Sub

#End Region

#Region "FORMAS PROPIAS DESK"

        ''' <summary> ' =============================================
        ''' Limita el uso de unas formas de Agente, Desktiendas, sucursales, a ciertos perfiles, Especificamente Atención a sistema. O AdminAgus
        ''' 
        ''' Es temporal se debe hacer Un Mpto De permisos Prinpal de permisos Generales del sistema
        ''' Es necesario Tener Una forma de Seleccionar contraseña de Usuario Genérico, O Popo Del User Q Use El programa:
        ''' </summary>
        Public Function aIsPerSisOrAdminAgus() As Boolean
            ' Or does not short-circuit, so aGblAgUs.xAdminAgUs is always evaluated and aGblAgUs
            ' must be set even when the profile already matches.
            If Me.oCnx.cnx.aDatosSession.OidPerfil = 2 Or Me.oCnx.aGblAgUs.xAdminAgUs Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Valida que se desee Usar el programa Desktiendas esta Desactivado por que(último caso de Seguridad) Lo busca En lista de Acceso Rapido Regional
        ''' Y Càpture q hay Pide su password y Obvio en Un lapso de  Tiempo POR DIOS><> 
        ''' Q Haces , Es Mucho importante Tiempo, Ojo Q no Esperaba 30min Genial,, El error...JA) 1 BYTE A Lo Zorra ASÍ FACILIZAR LA VIDA A RENTAS)
        ''' </summary>
        Public Function aCtrlUsoUser() As Boolean

            ' bLock ends up True when use is allowed, not when the desk is locked. If the session
            ' has no user and employee on this PC, it stays False and every caller opens nothing.
            ' If the xVldaEscritorio check is off, it is True with no password asked.
            Dim bLock As Boolean = False

            'Bloqueo el uso del escritorio solo x Tema RENTAS Visto Bueno:
            If Me.oCnx.cnx.aDatosSession.aHaveUserEmpThisPC Then
                If Me.oCnx.aGblAgUs.xVldaEscritorio Then
                    'valido si el escritorio está Abierto:
                    If Not Me.oCnx.cnx.aDatosSession.aDeskOpen Then

                        bLock = Me.oCnx.aMyDAF.oAgUs.aValidatePassUs(Me.oCnx.cnx.aDatosSession.OidUser, Me.oCnx.cnx.aDatosSession.aNameUser, Me.oCnx.cnx.aDatosSession.aNameEmpr)

                        If bLock Then
                            ' Once the password passes, aDeskOpen stays True for the session, so
                            ' later windows skip the dialog. A failed or cancelled check leaves it
                            ' False and asks again next time.
                            Me.oCnx.cnx.aDatosSession.aDeskOpen = True
                        End If

                    Else
                        bLock = True
                    End If
                Else
                    bLock = True
                End If
            End If

            Return bLock

        End Function

        ''' <summary>
        ''' Campturado @ def_Users::aRegisterConect() ASIGNADO Mayo1709
        ''' </summary>
        Public Sub RecordUserConect()

            ' The statement is kept in oCnx.aSql before ESql runs it, so it replaces whatever
            ' query text was there.
            Me.oCnx.aSql = "INSERT INTO agente.sysconeagus (OidUser,idConeUser,Oid_empr,TipoCone,PC,Estado,MsgUser) " & _
                    "VALUES " & _
                    " ('" & Me.oCnx.cnx.aDatosSession.OidUser & _
                    "', '" & Me.oCnx.aGetIdConextion().ToString & _
                    "', '" & Me.oCnx.cnx.aDatosSession.OidEmpr & _
                    "', '" & "Desk" & _
                    "', '" & (Me.oCnx.ObteneNNPCandTS() & "").Replace("\", "\\").Replace("'", "''") & _
                    "', '" & "Conectado" & _
                    "', '" & "..." & _
                    "') "
            Me.oCnx.ESql(Me.oCnx.aSql)

        End Sub

#End Region

#Region "RECONSTRUIR OBJETOS PROPIOS DE DESKTIENDAS"

#Region "Def_Cont>COMUN>AGUS>> Un Comun Hubiera Sido Mucho Más RAPIDO. > contabilidad electronica en Ope ASIGNADO Jan0217"

        ''' <summary>
        ''' Campturado >> mProjAgenteComandos.OpenSncOutl.aOpenSncOutl() ; Segun esto les representa algo, sino no creeo.
        ''' Me Llevo parte de este Sub Pues Me sirve Para Abrir ese FRM Pero en forma mejorada Primero valido Usuario Conectado y luego que no Esté ya Abierto Un Form de estatus de Info LOCAL Segun Esto
        ''' ASIGNADO:: Registro del Operador DE que Usuario está usando que pc...:(((
        ''' </summary>
        Public Sub aOpenSncOutl()

            'ojo con la carga de Objetos Internos.!!'
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Me.oCnx.qDF.aLoad("AgScnOut")
                Dim frmCnf As Object = Me.oGetObjForm("AgScnOut")
                Cursor.Current = Cursors.Default
                frmCnf.ShowDialog(Me.oCnx.cFormFather)
                frmCnf = Nothing
                Me.oCnx.cFormFather.Focus()

            End If
        End Sub


#End Region

#Region "Agenda"

        ''' <summary>
        ''' Por el momento carga la forma estandar
        ''' </summary>
        Public Sub aOpenCnfGrp()
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor

                Me.oCnx.aCNET.aLoadCnfForm("GruposA")
                Dim frmCnf As Object = Me.oGetObj("GruposA")
                frmCnf.ShowDialog()
                frmCnf = Nothing

                Cursor.Current = Cursors.Default
            End If
        End Sub


        ''' <summary>
        ''' Abre La forma para registrar info De Gente o Instituciones:, mas que todo para Nextel
        ''' </summary>
        ''' <param name="pOidUserOrPerson">Para Buscar o virgen: Dependiendo si es uso o 
        ''' el nombre podra ser de un uso o de una persona x registrarse</param>
        Public Sub aOpenAgendaContact(Optional ByVal pOidUserOrPerson As Long = 0)
            'ojo con la carga de Objetos Internos.!!'
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Me.oCnx.aCNET.aLoadCnfForm("AgendaTel")
                Dim frmCnf As Object = Me.oGetObjForm("AgendaTel")
                ' The id is passed to the form unchanged, and the default 0 reaches the form as 0.
                frmCnf.xOidAgePass = pOidUserOrPerson
                frmCnf.Show()
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' hp2700w3c Listo Todos los Grupos para Utilizarlos 
        ''' </summary>
        ''' <param name="pOidUserOrPerson">Para Buscar o virgen: Dependiendo si es uso o 
        ''' el nombre podra ser de un uso o de una persona x registrarse</param>
        Public Sub aOpenGestorMsg(Optional ByVal pOidUserOrPerson As Long = 0)
            'ojo con la carga de Objetos Internos.!!'
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Me.oCnx.aCNET.aLoadCnfForm("AgGestorMsg")
                Dim frmCnf As Object = Me.oGetObjForm("AgGestorMsg")
                frmCnf.xOidAgePass = pOidUserOrPerson
                frmCnf.Show()
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Para Agendar En La Agenda
        ''' </summary>
        ''' <param name="pType">para Seleccion Cliente Pros</param>
        ''' <param name="pOids">Pros Separados por coma Ejem: "1, 4, 76" </param>
        ''' <param name="pFhBegins">Fecha los litsos se cargan con Estas Fechas de Inicio y las Horas Actuales</param>
        Public Sub aOpendPlanning(ByVal pType As MyEnums.ETypeAccAge, ByVal pOids As String, _
                                    ByVal pFhBegins As Date)
            'ojo con la carga de Objetos Internos.!!'
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Me.oCnx.aCNET.aLoadCnfForm("AgendaGrp")
                Dim frmCnf As Object = Me.oGetObjForm("AgendaGrp")
                frmCnf.xType = pType
                ' pOids is passed as the comma-separated text given, for example "1, 4, 76", with
                ' no parsing here.
                frmCnf.xOid = pOids
                frmCnf.xFechaIni = pFhBegins
                frmCnf.Show()
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Campturado debe ser >> OpenPlaningFrm.aOpenAgeCitas()
        ''' </summary>
        Public Sub aOpendListCit()
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Me.oCnx.aCNET.aLoadCnfForm("LisAgeCitas")
                Dim frmCnf As Object = Me.oGetObjForm("LisAgeCitas")
                Cursor.Current = Cursors.Default
                frmCnf.Showdialog()
            End If
        End Sub


        Public Sub aOpenCita(ByVal pOidCita As Long)
            If Me.aCtrlUsoUser() Then
                Cursor.Current = Cursors.WaitCursor
                Dim frmCita As Object = Me.oGetObjForm("CitaGrp")
                frmCita.xOidCita = pOidCita
                Cursor.Current = Cursors.Default
                frmCita.ShowDialog()
            End If
        End Sub


#End Region


#End Region

    End Class


End Class
