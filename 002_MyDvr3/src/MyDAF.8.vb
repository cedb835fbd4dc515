' Two nested helper classes open dialog forms that are created by type name at run time and
' accessed through late binding, which is why Option Strict is Off. Each method creates a form,
' sets its input properties, shows it modally and, in some cases, reads results back. In
' oDocumentosDev, the constructor must load GoDoc.dll and initialise it before any oGetObj call.
' Every dialog in that class is created from the assembly stored in oDLLfsc under the namespace in
' oSpaceName. If loading fails, oDLLfsc stays Nothing, oGetObj shows a message and returns
' Nothing, and most callers then silently swallow the resulting error.
Option Strict Off
Option Explicit On
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports FyTranslate.WebBrowserTranslator

Partial Public Class MyDAF

    Partial Public Class oCatalogosDev

        ''' <summary>
        ''' Returns the new población's oid, or 0 when the dialog is not accepted. Only on
        ''' acceptance is pNewCode overwritten with the code the dialog ends with.
        ''' </summary>
        Public Function aNewPobl(ByRef pNewCode As String, ByVal pCtrlFather As Control) As Long
            Dim x = oGetObj("PoblacionesMnt")
            aNewPobl = 0
            x.AddTitulo = "Direcciones - Usuario [Alta nueva población] "
            ' The dialog is prefilled with the caller's code and put into add-new mode before it
            ' is shown.
            x.AddCod_pobl = pNewCode : x.xEsAddNew = True
            x.ShowDialog(pCtrlFather)
            If x.addAcepto Then
                pNewCode = x.AddCod_pobl
                aNewPobl = x.AddOid_pobl
            Else
                aNewPobl = 0
            End If
            x = Nothing
        End Function

        Public Sub EditarLineasTextoSecciones(ByVal pTipo As Byte, ByVal pOidSean As Integer)
            Dim w = oGetObj("SeanTexto")
            Try
                w._xTipoCons = pTipo : w._OidSean = pOidSean
                w.AccessibleDescription = "Edición de líneas de texto de Secciones Analíticas "
                w.StartPosition = FormStartPosition.CenterScreen : w.ShowInTaskbar = False : w.Tag = ""
                ' The form is disposed right after the modal call returns. Any failure, including
                ' a Nothing form, is reported in a message box instead of being raised.
                w.ShowDialog() : w.Dispose() : w = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Err... EditarLineasTextoSecciones")
            End Try
        End Sub

    End Class

    Partial Public Class oDocumentosDev

        ''' <summary>
        ''' This holds the loaded GoDoc assembly and is shared by every oGetObj call. It is set to
        ''' Nothing when loading fails.
        ''' </summary>
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        Public Sub New(ByRef pCone As MyDVR)
            Try
                ' The DLL is resolved from the application's own directory, not from the current
                ' directory.
                oDLLfsc = Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoDoc.dll")
                oSpaceName = "Daf.Documento"
                Dim otemp = oDLLfsc.CreateInstance(oSpaceName & ".ToDoc")
                otemp.aBegins(pCone)
                otemp = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        Function oGetObj(ByVal pNameFrm As String) As Object
            Dim otemp As Object = Nothing
            Try
                ' The full type name is the namespace plus the requested name, for example
                ' "Daf.Documento.IntroDescuentos".
                otemp = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return otemp
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function

        Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' The Object result is converted implicitly to Form. Nothing passes through as
            ' Nothing, and an object of any other type raises InvalidCastException.
            Return oGetObj(pNameFrm)
        End Function

        Public Sub SelDtosCabecera(ByVal xTabla As String)
            Dim w = oGetObj("IntroDescuentos")
            Try
                ' IntroDescuentos is shared with the next two methods, which differ only in the
                ' MiTipoPantalla value: 0, 1 or 2.
                w.sNomTabla = xTabla : w.MiTipoPantalla = 0
                w.StartPosition = FormStartPosition.CenterParent : w.ShowInTaskBar = False : w.ShowDialog() : w.Dispose() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub DesgloseDescuento(ByVal xTabla As String)
            Dim w = oGetObj("IntroDescuentos")
            Try
                w.sNomTabla = xTabla : w.MiTipoPantalla = 1
                w.StartPosition = FormStartPosition.CenterParent : w.ShowInTaskBar = False : w.ShowDialog() : w.Dispose() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub DesgloseImpuesto(ByVal xTabla As String)
            Dim w = oGetObj("IntroDescuentos")
            Try
                w.sNomTabla = xTabla : w.MiTipoPantalla = 2
                w.StartPosition = FormStartPosition.CenterParent : w.ShowInTaskBar = False : w.ShowDialog() : w.Dispose() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub SelCriterios(ByVal xTipo As String, ByVal xTabla As String)
            Dim w = oGetObj("SelCrit")
            Try
                w.xTipo = xTipo : w.xTabla = xTabla : w.startPosition = FormStartPosition.CenterParent
                w.showintaskbar = False
                w.showdialog() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub DescripCabDoc(ByVal xNum As Long, ByVal xDescripcion As String)
            Dim w = oGetObj("DescripCab")
            Try
                w.xdescrip = xDescripcion : w.xnum_doc = xNum
                w.accessibledescription = "Descripción del documento"
                w.startPosition = FormStartPosition.CenterParent : w.showintaskbar = False
                w.showdialog() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub OpenIntroductorDocumentos(ByVal pTipoDoc As Char, ByVal pBD As String)
            Dim w = oGetObj("IntroductorDoc")
            Try
                w._BaseDatos = pBD : w._TipoDoc = pTipoDoc
                w.AccessibleDescription = "Introductor de documentos "
                w.StartPosition = FormStartPosition.CenterScreen : w.ShowInTaskbar = False : w.Tag = ""
                w.ShowDialog() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub EditarPrevisionesDocumento(ByVal pOidDoc As Integer, ByVal pEsCanal As Boolean)
            Dim w = oGetObj("EditPrevisionDoc")
            Try
                w._Canal = pEsCanal : w._OidDoc = pOidDoc
                w.AccessibleDescription = "Edición de previsiones del documento "
                w.StartPosition = FormStartPosition.CenterScreen : w.ShowInTaskbar = False : w.Tag = ""
                w.ShowDialog() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub EditarContrapartidasSeccionesDocumento(ByVal pOidDoc As Integer, ByVal pEsCanal As Boolean)
            Dim w = oGetObj("EditContabDoc")
            Try
                w._Canal = pEsCanal : w._OidDoc = pOidDoc
                w.AccessibleDescription = "Consulta / modificación de contrapartidas - secciones "
                w.StartPosition = FormStartPosition.CenterScreen : w.ShowInTaskbar = False : w.Tag = ""
                w.ShowDialog() : w = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub RecalculoyGrabacionDocumento(ByVal pOidDoc As String, ByVal pDataBase As String,
                    ByVal pTipoCalc As Char, ByVal pParams As String, ByVal pOidDocOrigen As String)
            'Si es T(Todo) o D(Depósito/IVA soportado) o I(Impuesto) pOidDoc se refiere al oid del Albaran 
            'que es documento Origen
            Dim w = oGetObj("CCalcDocumento")
            ' Each digit gets a trailing comma. For example, "101100" becomes "1,0,1,1,0,0,", and
            ' after trimming and splitting it yields six items.
            pParams = pParams.Replace("0", "0,")
            pParams = pParams.Replace("1", "1,")
            Dim paramsSplitted As String() = pParams.TrimEnd(",").Split(",")
            ' Any count other than six, for example from a five-digit string, ends the method
            ' silently without calculating.
            If paramsSplitted.length <> 6 Then
                Exit Sub
            End If
            ' This call has no Try, so any exception here propagates to the caller.
            w.CalculoGrabacionDocumento(pOidDoc, pDataBase, pTipoCalc,
            paramsSplitted(0), paramsSplitted(1), paramsSplitted(2), paramsSplitted(3),
            paramsSplitted(4), paramsSplitted(5), pOidDocOrigen)
            w = Nothing
        End Sub

    End Class

End Class
