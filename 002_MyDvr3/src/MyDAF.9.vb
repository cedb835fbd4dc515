' Loads plug-in assemblies (GoFab, GoInf, GoMae) from the application folder at run time and
' drives the forms and objects inside them through late-bound calls, which Option Strict Off
' allows on variables typed Object. Each loader class has the same lifecycle. Its constructor
' loads the DLL, fixes a namespace prefix, creates that assembly's "To..." entry type and hands it
' the MyDVR connection through aBegins. Its oGetObj then creates any type in that assembly by
' short name. oDocumentosDev and oMaestrosDev use oGetObj to build an object, set its properties,
' and then run or show it.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient  '4.5 Framework
Imports MyDvr3.MyConsts
Imports System.Runtime.InteropServices
Imports System.Reflection

Partial Public Class MyDAF
    Implements IeGoDAF

    Partial Public Class oDocumentosDev
        ''' <summary>
        ''' Dispatches on ptype: 0 posts a document, 1 a forecast, and 2 an amortisation, which also
        ''' forwards the grouping flag and type. The integer returned is whatever the chosen
        ''' generator returns. Any other ptype (for example 5) leaves the result at 0 without
        ''' calling anything.
        ''' </summary>
        Public Function GeneraApunteContable(ByVal pOidDoc As String, ByVal pdatabase As String, ByVal ptype As Short, ByVal pclavediario As String, Optional ByVal agrupaAmortizacion As Boolean = False, Optional ByVal tipoAmortizacion As String = "1") As Integer
            Dim xFrm = oGetObj("CApuntesContable")
            GeneraApunteContable = 0
            Select Case ptype
                Case 0 'Factura
                    GeneraApunteContable = xFrm.GeneraApunteContableDocumento(pOidDoc, pdatabase, pclavediario)
                Case 1 'Previsión
                    GeneraApunteContable = xFrm.GeneraApunteContablePrevision(pOidDoc, pdatabase, pclavediario)
                Case 2
                    GeneraApunteContable = xFrm.GeneraApunteContableAmortizacion(pOidDoc, pdatabase, pclavediario, agrupaAmortizacion, tipoAmortizacion)
            End Select
            xFrm = Nothing
        End Function
        ''' <summary>
        ''' Same dispatch, but returns the entries as a DataTable. Here ptype 1 goes to the
        ''' remittance variant rather than the forecast one. The amortisation call takes pdatabase
        ''' last, not second. Any ptype outside 0 to 2 returns Nothing.
        ''' </summary>
        Public Function GetDTApunteContable(ByVal pOidDoc As String, ByVal pdatabase As String, ByVal ptype As Short, Optional ByVal agrupaAmortizacion As Boolean = False, Optional ByVal tipoAmortizacion As String = "1") As DataTable
            Dim xFrm = oGetObj("CApuntesContable")
            GetDTApunteContable = Nothing
            Select Case ptype
                Case 0 'Factura
                    GetDTApunteContable = xFrm.GetDatableApunteContableDocumento(pOidDoc, pdatabase)
                Case 1 'Remesa
                    GetDTApunteContable = xFrm.GetDatableApunteContableRemesa(pOidDoc, pdatabase)
                Case 2
                    GetDTApunteContable = xFrm.GetDatableApunteContableAmortizacion(pOidDoc, agrupaAmortizacion, tipoAmortizacion, pdatabase)
            End Select
            xFrm = Nothing
        End Function

        ''' <summary>
        ''' EstadoCanal is stored in the exporter's xEmpresa property before Inicio runs. Any
        ''' exception, including one from a Nothing exporter, is shown in a message box and not
        ''' passed to the caller.
        ''' </summary>
        Public Sub ExportarLineasDocExcel(OidDocExp As String, ByVal EstadoCanal As String)
            Dim orden = oGetObj("ExpLinsDocExcel")
            Try
                orden.xOid_doc = OidDocExp
                orden.xEmpresa = EstadoCanal
                orden.Inicio()
                orden = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        Public Sub ImpDocXls(ByVal xTipo As String)
            Dim Proc = oGetObj("ProcImpDocXls")
            Try
                Proc.xtipo = xTipo
                ' Show is non-modal, so this method returns while the import form is still open.
                Proc.show()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class
    ''' <summary>
    ''' Loader for GoFab.dll under the "Daf.Fabricacion" namespace, following the load, aBegins,
    ''' oGetObj pattern.
    ''' </summary>
    Public Class oFabricacionDev
        Public oDLLfsc As Assembly
        Public oSpaceName As String = ""
        Public Sub New(ByRef pCone As MyDVR)
            Dim fObj As Object
            Try
                ' Any failure in this block, including a missing DLL, resets oDLLfsc to Nothing.
                ' Every later oGetObj call then fails inside its Try, shows "Err. ..." and returns
                ' Nothing.
                oDLLfsc = Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoFab.dll")
                oSpaceName = "Daf.Fabricacion"
                ' CreateInstance returns Nothing when the type name is not found. The late-bound
                ' aBegins call on Nothing then throws and lands in the same Catch.
                fObj = oDLLfsc.CreateInstance(oSpaceName & ".ToFab")
                fObj.aBegins(pCone)
                fObj = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
        ''' <summary>
        ''' Builds the full type name from the prefix, so "CtasF9" in the Maestros loader becomes
        ''' "Daf.Maestros.CtasF9". The result is Nothing both on an error and when no such type
        ''' exists, and callers must handle it.
        ''' </summary>
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim fObj As Object = Nothing
            Try
                fObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return fObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' The implicit conversion to Form is allowed by Option Strict Off. A created object that
        ''' is not a Form throws InvalidCastException to the caller, because this line is outside
        ''' any Try.
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function
    End Class
    ''' <summary>
    ''' Loader for GoInf.dll under "Daf.Informes", identical in behaviour to the fabrication loader.
    ''' </summary>
    Public Class oInformesDev
        Public oDLLfsc As Assembly
        Public oSpaceName As String = ""
        Public Sub New(ByRef pCone As MyDVR)
            Dim fObj As Object
            Try
                oDLLfsc = Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoInf.dll")
                oSpaceName = "Daf.Informes"
                fObj = oDLLfsc.CreateInstance(oSpaceName & ".ToInf")
                fObj.aBegins(pCone)
                fObj = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim fObj As Object = Nothing
            Try
                fObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return fObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function
    End Class
    Partial Public Class oMaestrosDev
        Public oDLLfsc As Assembly
        Public oSpaceName As String = ""
        ''' <summary>
        ''' Assigned only after aBegins succeeds. If the constructor fails it stays Nothing, and the
        ''' person and account methods below throw when they reach oCnx.
        ''' </summary>
        Friend oCnx As MyDVR = Nothing
        Public Sub New(ByRef pCone As MyDVR)
            Dim fObj As Object
            Try
                oDLLfsc = Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoMae.dll")
                oSpaceName = "Daf.Maestros"
                fObj = oDLLfsc.CreateInstance(oSpaceName & ".ToMae")
                fObj.aBegins(pCone)
                fObj = Nothing
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim fObj As Object = Nothing
            Try
                fObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return fObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function
        ''' <summary>
        ''' Opens the tariff search dialog modally with the given table name. The Long result is
        ''' never assigned, so callers always receive 0, and any exception is swallowed without a
        ''' message.
        ''' </summary>
        Public Function aOpenF4MaestrosAg(ByVal xTipoMnt As Short, ByVal xNomTabla As String) As Long
            Dim xFrmAg As Object = oGetObj("TarifaF4")
            Try
                xFrmAg.xNomTabla = xNomTabla
                xFrmAg.AccessibleDescription = "Buscar tarifas"
                xFrmAg.startPosition = FormStartPosition.CenterParent
                xFrmAg.showintaskbar = False
                xFrmAg.showdialog()
                xFrmAg = Nothing
            Catch ex As Exception
            End Try

        End Function

        'Personas
        Public Function aUDPPerson(ByVal pOid_persona As Long) As Boolean
            'Preparamos formulario
            Dim xFrm As Object = oGetObj("Persona")
            ' Loads the person by oid, then returns Modificar's result. The form is passed to its
            ' own method along with the session user's oid. There is no Try here, so errors reach
            ' the caller.
            aUDPPerson = False
            xFrm.Cargar(pOid_persona)
            aUDPPerson = xFrm.Modificar(xFrm, oCnx.cnx.aDatosSession.OidUser)
            xFrm = Nothing
        End Function
        Public Sub aViewPerson(ByVal pOid_persona As Long)
            'Preparamos formulario
            Dim xFrm As Object = oGetObj("Persona")
            xFrm.Cargar(pOid_persona)
            xFrm.Consultar(xFrm)
            xFrm = Nothing
        End Sub
        ''' <summary>
        ''' pNew_Razon_Social is ByRef so it works both ways. It seeds the new record and comes back
        ''' holding whatever name the creation form ended with. The return value is the form's
        ''' _oid_persona after CrearNueva.
        ''' </summary>
        Public Function aNewPerson(ByRef pNew_Razon_Social As String) As Long
            'Preparamos formulario
            Dim xFrm As Object = oGetObj("Persona")
            aNewPerson = 0
            xFrm.Inicializar()
            xFrm._razon_social = pNew_Razon_Social
            xFrm.CrearNueva(xFrm)
            aNewPerson = xFrm._oid_persona
            pNew_Razon_Social = xFrm._razon_social
            xFrm = Nothing
        End Function
        'Cuentas
        Public Sub CargaFrmModalCtasF9(ByVal pOidCta As Long, Optional ByVal xConfEntra As String = "")
            ' The "CtasF9" form configuration is loaded through oCnx before the form is created.
            ' That call sits outside the Try, so a failure there propagates instead of showing a
            ' message box.
            Dim xFrmTo As Object
            'Preparamos formulario
            oCnx.aCNET.aLoadCnfForm("CtasF9")

            xFrmTo = oGetObj("CtasF9")
            Try
                xFrmTo.xOid_cue = pOidCta
                ' xCanal is set to 2 in both account dialogs in this class.
                xFrmTo.xCanal = 2
                xFrmTo.AccessibleDescription = "Consulta general de cuentas (F9) "
                xFrmTo.StartPosition = FormStartPosition.CenterScreen
                xFrmTo.ShowInTaskbar = False
                xFrmTo.Tag = ""
                xFrmTo.ShowDialog()
                ' ShowDialog does not dispose the form when it closes, so it is disposed
                ' explicitly once the modal call returns.
                xFrmTo.Dispose()
                xFrmTo = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Same flow as CargaFrmModalCtasF9 but for the "CtasF9Otras" form, whose account property
        ''' is named xOIDCue rather than xOid_cue.
        ''' </summary>
        Public Sub CargaFrmModalCtasF9Otras(ByVal xOid_cta As Long)
            Dim xFrmTo As Object
            'Preparamos formulario
            oCnx.aCNET.aLoadCnfForm("CtasF9Otras")

            xFrmTo = oGetObj("CtasF9Otras")
            Try
                xFrmTo.xOIDCue = xOid_cta
                xFrmTo.xCanal = 2
                xFrmTo.AccessibleDescription = "Consulta general de cuentas (F9) "
                xFrmTo.StartPosition = FormStartPosition.CenterScreen
                xFrmTo.ShowInTaskbar = False
                xFrmTo.Tag = ""
                xFrmTo.ShowDialog()
                xFrmTo.Dispose()
                xFrmTo = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub
    End Class

End Class
