' Nested classes of MyDAF load companion assemblies from the application folder at run time and
' create their types by name through reflection. Each loader's constructor loads its DLL, records
' a namespace prefix and hands the MyDVR connection to an entry type through a late-bound aBegins
' call. Later calls go through oGetObj, which joins the prefix to a short type name, and the
' wrapper methods then set properties on the instance and show it as a modal dialog. Option Strict
' Off is what allows these member calls on values typed as Object.
Option Strict Off
Option Explicit On

Partial Public Class MyDAF

    Partial Public Class oCompDev

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObjFrm As Object = Nothing

            Try
                ' Assembly.CreateInstance returns Nothing when no type has that full name, so a
                ' wrong name yields Nothing without an exception. A null oDLLfsc throws instead,
                ' and the Catch turns that into Nothing too, with no message in this class.
                oObjFrm = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObjFrm
            Catch objException As Exception

                oGetObj = Nothing

            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' The Object result is converted to Form implicitly, so Nothing passes through as
            ' Nothing, while an instance that is not a Form raises InvalidCastException in the
            ' caller.
            Return oGetObj(pNameFrm)
        End Function

        Public Sub aCallUpdateHada(ByRef pParentForm As Form)
            MessageBox.Show("se actualizará ...")
        End Sub

    End Class

    Public Class oArticulosDev

        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        ''' <summary>
        ''' Set only after aBegins returns, so it stays Nothing whenever the constructor fails.
        ''' </summary>
        Friend oCnx As MyDVR = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjFrm As Object = Nothing

            Try
                ' The DLL must sit next to the running executable; with an application folder of
                ' C:\App this loads C:\App\GoArt.dll.
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoArt.dll")
                oSpaceName = "Daf.Articulo"
                oObjFrm = oDLLfsc.CreateInstance(oSpaceName & ".ToArt")

                ' If ToArt is not found, oObjFrm is Nothing and this late-bound call throws, which
                ' sends control to the Catch below.
                oObjFrm.aBegins(pCone)

                oObjFrm = Nothing
                oCnx = pCone
            Catch ex As Exception
                ' Clearing the assembly on any failure, even after a successful load, makes every
                ' later oGetObj call fail inside its own Try and return Nothing after showing a
                ' message.
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObjFrm As Object = Nothing

            Try
                ' The full type name is the prefix set in the constructor plus the argument, so
                ' "ControlStock" becomes "Daf.Articulo.ControlStock".
                oObjFrm = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObjFrm
            Catch objException As Exception
                MessageBox.Show("Err. " & objException.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function

        Public Function ObtenerTrazabilidadArticulos(ByVal tblart As String, ByVal dateini As String, ByVal datefin As String, _
                                            ByVal oidempresa As Integer) As String
            Dim Frm_Object As Object
            ' There is no Try here, so if oGetObj returns Nothing the next call throws to the
            ' caller. The late-bound result is converted to String on return.
            Frm_Object = oGetObj("ControlStock")
            ObtenerTrazabilidadArticulos = Frm_Object.ObtenerTrazabilidad(tblart, dateini, datefin, oidempresa)
        End Function

        Public Function ObtenerTrazabilidadLotesArticulos(ByVal tblartlote As String, ByVal dateini As String, ByVal datefin As String, _
                                                ByVal oidempresa As Integer) As String
            Dim Frm_Object As Object
            Frm_Object = oGetObj("ControlStock")
            ObtenerTrazabilidadLotesArticulos = Frm_Object.ObtenerTrazabilidadLotes(tblartlote, dateini, datefin, oidempresa)
        End Function

        ''' <summary>
        ''' Each call creates a fresh ControlStock instance, so no state carries over between calls.
        ''' </summary>
        Public Sub CtrlStockIniciar(ByVal pOidDoc As Long)
            Dim Frm_Object As Object

            Frm_Object = oGetObj("ControlStock")
            With Frm_Object
                .CtrlStockIniciar(pOidDoc)
            End With
            Frm_Object = Nothing
        End Sub


        Public Sub AddNewCaracteristicas(ByVal EsAddNew As Short, ByVal xNomTabla As String)
            Dim ofrm As Object = oGetObj("ArtCaracteristicas")
            ' If oGetObj returned Nothing, the first member access throws and this Catch
            ' shows its message, so no dialog appears. Exceptions raised while the dialog runs
            ' are shown the same way.
            Try
                With ofrm
                    .xTabla = xNomTabla
                    .EsAddNew = EsAddNew
                    .AccessibleDescription = "Características de artículo"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
            End Try
        End Sub

        Public Sub AddNewRefProv(ByVal EsNuevo As Short, ByVal xNomTabla As String, _
                                 Optional ByVal xTipoMnt As Short = 0)
            Dim ofrm As Object = oGetObj("ReferenciaProv")

            ' Every failure is swallowed silently. A message only appears when oGetObj itself
            ' caught an exception, so a missing type shows nothing at all.
            Try
                With ofrm
                    .xTabla = xNomTabla
                    ' EsNuevo is a Short tested as a Boolean: 0 gives False, and any other value,
                    ' such as 1 or -1, gives True.
                    If EsNuevo Then .EsModifica = True Else .EsModifica = False
                    .xTipoRefProv = xTipoMnt
                    .AccessibleDescription = "Referencia proveedor"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub AddNewCuentaProv(ByVal EsNuevo As Short, ByVal xNomTabla As String)
            ' Creates the same ReferenciaProv type as AddNewRefProv but sets neither EsModifica
            ' nor xTipoRefProv, so the instance keeps whatever values it starts with.
            Dim ofrm As Object = oGetObj("ReferenciaProv")

            Try
                With ofrm
                    .xTabla = xNomTabla
                    .AccessibleDescription = "Cuenta proveedor"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Follows the same create, set, ShowDialog pattern as the next three methods and differs
        ''' only in the type name and AccessibleDescription. Errors are discarded without a message.
        ''' </summary>
        Public Sub DescripcionLargaArticulo(ByVal xOidEmpresa As Integer, ByVal xOidArt As String)
            Dim ofrm As Object = oGetObj("DescripcionHtmlArticulo")
            Try
                With ofrm
                    .xoidempresa = xOidEmpresa
                    .xoidart = xOidArt
                    .AccessibleDescription = "descrip"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ArticuloHtml(ByVal xOidEmpresa As Integer, ByVal xOidArt As String)
            Dim ofrm As Object = oGetObj("ArticuloHtml")
            Try
                With ofrm
                    .xoidempresa = xOidEmpresa
                    .xoidart = xOidArt
                    .AccessibleDescription = "articulohtml"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ArticulosRelacionados(ByVal xOidEmpresa As Integer, ByVal xOidArt As String)
            Dim ofrm As Object = oGetObj("ArticulosRelacionados")
            Try
                With ofrm
                    .xoidempresa = xOidEmpresa
                    .xoidart = xOidArt
                    .AccessibleDescription = "articulosrelacionados"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ArticulosAtributos(ByVal xOidEmpresa As Integer, ByVal xOidArt As String)
            Dim ofrm As Object = oGetObj("ArticulosAtributos")
            Try
                With ofrm
                    .xoidempresa = xOidEmpresa
                    .xoidart = xOidArt
                    .AccessibleDescription = "articulosatributos"
                    .startPosition = System.Windows.Forms.FormStartPosition.CenterParent
                    .showintaskbar = False
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Unlike the other dialogs, this one leaves StartPosition and ShowInTaskbar at the
        ''' instance's own settings.
        ''' </summary>
        Public Sub SelecionaAlma(ByVal xNom As String)
            Dim ofrm As Object = oGetObj("AlmaSel")
            Try
                With ofrm
                    .xNomTabla = xNom
                    .showdialog()
                End With
                ofrm = Nothing
            Catch ex As Exception
            End Try
        End Sub


        Public Sub GestionAlmacenesArticulo(ByVal MiOIDAlmacen As Int32, ByVal MiOIDArticulo As Int32, _
                                            ByVal MiOIDFF As Int32, ByVal MiOIDCF As Int32, _
                                            ByVal MiTituloAlma As String, ByVal MiTituloArt As String, _
                                            ByVal MiTituloFFCF As String, ByVal SiTieneSeries As Byte)

            Dim FrmArtAsignaAlmacen As Object
            ' The creation happens outside the Try, but oGetObj catches its own exceptions. A
            ' Nothing result therefore fails on the first property set and is reported by the
            ' Catch below.
            FrmArtAsignaAlmacen = oGetObj("ArtAsignaAlmacen")
            Try
                With FrmArtAsignaAlmacen
                    .oidAlmacen = MiOIDAlmacen
                    .oidArticulo = MiOIDArticulo
                    .oidFormaFac = MiOIDFF
                    .oidConceFac = MiOIDCF
                    .TituloAlma = MiTituloAlma
                    .TituloArt = MiTituloArt
                    .TituloFFCF = MiTituloFFCF
                    ' The Byte is passed through unchanged; how TieneSeries interprets it depends
                    ' on the created type.
                    .TieneSeries = SiTieneSeries
                    .showdialog()
                End With
                FrmArtAsignaAlmacen = Nothing
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
            End Try
        End Sub

        Public Sub SeleccionarArbolArtCrit(ByVal SelTodos As Boolean, ByVal xNom As String)
        End Sub

        Public Sub GestionCambioCodigoArt(ByVal OIDArt As Integer, ByRef ProcesoOK As Boolean)
        End Sub

        Public Sub AddNewFamiliasCom(ByRef CodFamilia As String, ByRef Familia As String)
        End Sub

    End Class

    Partial Public Class oCatalogosDev

        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        ''' <summary>
        ''' Mirrors the oArticulosDev constructor but loads GoCat.dll and starts ToCat. It does not
        ''' keep pCone, so this class holds no connection field.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjFrm As Object = Nothing

            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoCat.dll")
                oSpaceName = "Daf.Catalogo"
                oObjFrm = oDLLfsc.CreateInstance(oSpaceName & ".ToCat")
                oObjFrm.aBegins(pCone)
                oObjFrm = Nothing
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub


        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObjFrm As Object = Nothing

            Try
                ' For example, "ToCat" resolves to "Daf.Catalogo.ToCat". A constructor failure
                ' leaves oDLLfsc Nothing, and this line then throws into the Catch.
                oObjFrm = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObjFrm
            Catch objException As Exception
                MessageBox.Show("Err. " & objException.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function

    End Class

End Class
