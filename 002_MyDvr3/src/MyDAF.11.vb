' Declares the user environment settings, the module switches and a COM window interface, and
' holds two classes that load plug-in assemblies at run time. tDatUserEntorno nests the per-form
' settings and the MDI settings, and both use the button-bar enums declared here. oSistemaDev and
' oTpvDev work the same way. Each loads a DLL from the application folder, creates an entry type,
' calls its aBegins with the MyDVR instance, and then builds further objects by short type name.
' These objects are driven through late-bound calls.
Imports System.Runtime.InteropServices

Partial Public Class MyDAF


    Public Enum PosBotoneraUsr
        SupDer
        SupIzq
        InfDer
        InfIzq
    End Enum

    Public Enum TipoBotoneraUsr
        TxtGraf
        Txt
        Graf
    End Enum

    ''' <summary>
    ''' Groups the per-form settings and the MDI settings so that both can be carried as one value.
    ''' </summary>
    Public Structure tDatUserEntorno
        Dim EntornoFrm As tDatUserEntFrms
        Dim EntornoMDI As tDatUserEntMDI
    End Structure

    Public Structure tDatUserEntFrms
        Dim MDIColorPanelMnt As Color
        Dim MDIColorListaDatos As Color
        Dim TipoBotonera As TipoBotoneraUsr
        Dim PosicionBotonera As PosBotoneraUsr
        Dim OpenFrmMaximizar As Boolean
    End Structure

    Public Structure tDatUserEntMDI
        Dim MDIColorFondo As Color
        Dim MDIPnIzqVisible As Boolean
        Dim MDIPnPrgExtSz As Boolean
        Dim MDIPnMnTreeSz As Boolean
        Dim MDIPnAgUsSz As Boolean
        Dim MDIPnCnfMdiSz As Boolean
        Dim MDIMnHTipoView As TipoBotoneraUsr
        ''' <summary>
        ''' A plain array with no fixed size, so it is Nothing until something assigns it.
        ''' </summary>
        Dim MDIPrgsExternos As String()
        Dim MDIAccesosWebs As String()
    End Structure

    Public Structure CnfModulos
        Dim Series As Boolean
        Dim ArtCom As Boolean
        Dim PDF As Boolean
        Dim Partes As Boolean
        Dim ResPartes As Boolean
        Dim Stock As Boolean
        Dim Presentacion As Boolean
        Dim Alquileres As Boolean
        Dim Escandallos As Boolean
        Dim TPV As Boolean
        Dim Servicios As Boolean
        Dim Comisiones As Boolean
        Dim Residente As Boolean
        Dim Liquidaciones As Boolean
        Dim Tasas As Boolean
        Dim Proyectos As Boolean
        Dim Rutas As Boolean
        Dim Movimientos As Boolean
        Dim Web As Boolean
        Dim Agendas As Boolean
        Dim TPVDesconectado As Boolean
        Dim Biometria As Boolean
        Dim ControlBiometria As Boolean
        Dim Fabricacion As Boolean
        Dim GestionPedidos As Boolean
        Dim Contable As Boolean
        Dim Piezas As Boolean
        Dim PDAGP As Boolean
        Dim Autoventa As Boolean
        Dim Preventa As Boolean
        Dim Amortizaciones As Boolean
        Dim Balanzas As Boolean
        Dim Empleados As Boolean
        Dim TarifasParticulares As Boolean
    End Structure

    ''' <summary>
    ''' Only holds enums with explicit values, so the numbers stay stable if they are stored or
    ''' passed across a boundary.
    ''' </summary>
    Public Class oCompNet
        Public Enum Diseno
            Personalizado = 0
            PorDefecto = 1
        End Enum

        Public Enum EstadoOpt
            EstadoInicial = 0
            Activado = 1
            Desactivado = 2
            Hover = 3
        End Enum

        Public Enum TipoOpt
            SoloUno = 0
            Multiple = 1
            Ninguno = 2
        End Enum
    End Class

    ''' <summary>
    ''' IUnknown-based, so COM callers reach the two methods through the vtable only, with no late
    ''' binding; the string arguments are marshaled as BSTR.
    ''' </summary>
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IeGoDAF

        Structure eWinGoDaf
            Dim Handle As Integer
            <MarshalAs(UnmanagedType.BStr)>
            Dim Nombre As String
            Dim esModal As Boolean
        End Structure

        Sub openWinGODAF(<MarshalAs(UnmanagedType.BStr)> ByVal xFrm As String, ByVal xHnd As Integer, ByVal Modal As Boolean)
        Sub closeWinGODAF(<MarshalAs(UnmanagedType.BStr)> ByVal xFrm As String)

    End Interface


    Partial Public Class oSistemaDev
        ''' <summary>
        ''' Namespace prefix for every type name passed to oGetObj; it is set only after the
        ''' assembly loads.
        ''' </summary>
        Public oSpaceName As String = ""
        ''' <summary>
        ''' Loads GoSistema.dll from the executable's folder and creates Daf.Sistema.ToSistema. It
        ''' then hands pCone to its late-bound aBegins. Any failure, such as a missing file, a
        ''' missing type or an aBegins error, leaves oDLLfsc as Nothing and shows a message.
        ''' </summary>
        Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoSistema.dll")
                oSpaceName = "Daf.Sistema"
                Dim eMyDvrClass As Object = oDLLfsc.CreateInstance(oSpaceName & ".ToSistema")
                eMyDvrClass.aBegins(pCone)
                eMyDvrClass = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
        ''' <summary>
        ''' Builds the full type name, for example "Usuario" becomes "Daf.Sistema.Usuario".
        ''' Assembly.CreateInstance returns Nothing when no such type exists. If the assembly failed
        ''' to load, the call throws; the error is shown and Nothing is returned.
        ''' </summary>
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' CType passes Nothing through unchanged but throws if the created object is not a Form.
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return CType(oGetObj(pNameFrm), Form)
        End Function
        ''' <summary>
        ''' Late-bound. It returns the object after Cargar succeeds and Nothing when Cargar throws,
        ''' which includes the case where oGetObj returned Nothing.
        ''' </summary>
        Public Function CargaUsuario(ByVal OidUser As Integer)
            Dim oFrmUsuario = oGetObj("Usuario")
            Try
                oFrmUsuario.Cargar(OidUser)
                Return oFrmUsuario
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' There is no Try, so a failed lookup or a failed Cargar or Consultar raises to the
        ''' caller. Consultar receives the same object it is called on.
        ''' </summary>
        Public Sub aViewUsuario(ByVal pOid_Usuario As Long)
            Dim oFrmUsuario = oGetObj("Usuario")
            oFrmUsuario.Cargar(pOid_Usuario)
            oFrmUsuario.Consultar(oFrmUsuario)
            oFrmUsuario = Nothing
        End Sub
    End Class


    ''' <summary>
    ''' Mirrors oSistemaDev but loads GoTpv.dll and uses the Daf.Tpv namespace with the entry type
    ''' ToTpv.
    ''' </summary>
    Public Class oTpvDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoTpv.dll")
                oSpaceName = "Daf.Tpv"
                Dim eMyDvrClass As Object = oDLLfsc.CreateInstance(oSpaceName & ".ToTpv")
                eMyDvrClass.aBegins(pCone)
                eMyDvrClass = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return CType(oGetObj(pNameFrm), Form)
        End Function
        ''' <summary>
        ''' Sets the table name and window options on the AuxTickets object through late binding and
        ''' shows it modally. Every exception, including a Nothing object, is swallowed.
        ''' </summary>
        Public Sub VerHistoricoTPV(ByVal xNomTabla As String)
            Dim AuxRqst = oGetObj("AuxTickets")
            Try
                AuxRqst.xTabla = xNomTabla
                AuxRqst.AccessibleDescription = "Historico ventas por TPV"
                AuxRqst.startPosition = FormStartPosition.CenterParent
                AuxRqst.showintaskbar = False
                AuxRqst.showdialog()
                AuxRqst = Nothing
            Catch ex As Exception
            End Try
        End Sub
    End Class

End Class
