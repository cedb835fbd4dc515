' Stand-in for the suite's GoArt plug-in (GoArt.dll, articles module), not in this repo.
' MyDAF.oArticulosDev creates Daf.Articulo.ToArt (aBegins), the ControlStock object and the article forms below.
Public Class ToArt
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Traceability: hands the work on to the library's MyCtrlStock.ObtenerTrazabilidad, which answers
' the name of a new table holding the trace with its running totals.
Public Class ControlStock
    Public xOidDoc As Long
    Public Function ObtenerTrazabilidad(ByVal tblart As String, ByVal dateini As String, ByVal datefin As String, ByVal oidempresa As Integer) As String
        Return New MyDvr3.MyCtrlStock(ToArt.oCnx, oidempresa).ObtenerTrazabilidad(tblart, dateini, datefin, oidempresa)
    End Function
    Public Function ObtenerTrazabilidadLotes(ByVal tblartlote As String, ByVal dateini As String, ByVal datefin As String, ByVal oidempresa As Integer) As String
        Return ObtenerTrazabilidad(tblartlote, dateini, datefin, oidempresa)
    End Function
    Public Sub CtrlStockIniciar(ByVal pOidDoc As Long)
        xOidDoc = pOidDoc
    End Sub
End Class

Public Class ArtCaracteristicas : Inherits Frm
    Public xTabla As String = "", EsAddNew As Short
End Class
Public Class ReferenciaProv : Inherits Frm
    Public xTabla As String = "", EsModifica As Boolean, xTipoRefProv As Short
End Class
Public Class ArticuloHtml : Inherits Frm
    Public xoidempresa As Integer, xoidart As String = ""
End Class
Public Class DescripcionHtmlArticulo : Inherits ArticuloHtml : End Class
Public Class ArticulosRelacionados : Inherits ArticuloHtml : End Class
Public Class ArticulosAtributos : Inherits ArticuloHtml : End Class
Public Class AlmaSel : Inherits Frm
    Public xNomTabla As String = ""
End Class
Public Class ArtAsignaAlmacen : Inherits Frm
    Public oidAlmacen, oidArticulo, oidFormaFac, oidConceFac As Integer
    Public TituloAlma As String = "", TituloArt As String = "", TituloFFCF As String = "", TieneSeries As Byte
End Class
