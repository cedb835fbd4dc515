' Stand-in for the suite's GoArt plug-in (GoArt.dll, articles module), not in this repo.
' MyDAF.oArticulosDev creates Daf.Articulo.ToArt (aBegins), the ControlStock object and the article forms below.
Public Class ToArt
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Traceability: answers the name of a new table holding the rows of the articles table given,
' each with the period asked for.
Public Class ControlStock
    Public xOidDoc As Long
    Public Function ObtenerTrazabilidad(ByVal tblart As String, ByVal dateini As String, ByVal datefin As String, ByVal oidempresa As Integer) As String
        Dim t = "mantener._trz" & ToArt.oCnx.AsignarUUID()
        Exec(ToArt.oCnx, "CREATE TABLE " & t & " SELECT a.*, @p0 AS oid_empr, @p1 AS fecha_ini, @p2 AS fecha_fin FROM " & tblart & " a", oidempresa, dateini, datefin)
        Return t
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
