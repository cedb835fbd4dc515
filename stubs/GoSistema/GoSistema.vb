' Stand-in for the suite's GoSistema plug-in (GoSistema.dll, system/users module), not in this repo.
' MyDAF.oSistemaDev creates Daf.Sistema.ToSistema (aBegins) and the Usuario form (Cargar, Consultar).
Public Class ToSistema
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class Usuario : Inherits Frm
    Public xOidUser As Long
    ' Loads the user's row (usuarios.svusers) and titles the form with its ident.
    Public Sub Cargar(ByVal pOid As Long)
        xOidUser = pOid
        Dim dt = Tabla(ToSistema.oCnx, "SELECT ident FROM usuarios.svusers WHERE oid_user = @p0", pOid)
        If dt.Rows.Count = 0 Then Throw New ArgumentException("No user " & pOid)
        Text = dt.Rows(0)("ident").ToString
    End Sub
    Public Sub Consultar(ByVal pFrm As Form)
        pFrm.ShowDialog()
    End Sub
End Class
