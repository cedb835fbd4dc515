' Stand-in for the suite's GoCat plug-in (GoCat.dll, catalogues module), not in this repo.
' MyDAF.oCatalogosDev creates Daf.Catalogo.ToCat (aBegins) and the forms below.
Public Class ToCat
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
' New town: when the user accepts, the town gets a new oid and keeps the code given.
Public Class PoblacionesMnt : Inherits Frm
    Public AddTitulo As String = "", AddCod_pobl As String = "", xEsAddNew As Boolean, AddOid_pobl As Long
    Public ReadOnly Property addAcepto As Boolean
        Get
            If DialogResult = DialogResult.OK AndAlso AddOid_pobl = 0 Then AddOid_pobl = ToCat.oCnx.ObtenerOid()
            Return DialogResult = DialogResult.OK
        End Get
    End Property
End Class
Public Class SeanTexto : Inherits Frm
    Public _xTipoCons As Byte, _OidSean As Integer
End Class
