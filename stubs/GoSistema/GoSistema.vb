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

' Runs the plug-in's own SQL on the connection it was given, values as parameters @p0, @p1, ...
Friend Module Sql
    Private Function Cmd(ByVal c As MyDvr3.MyDVR, ByVal s As String, ByVal v() As Object) As MySql.Data.MySqlClient.MySqlCommand
        Dim m As New MySql.Data.MySqlClient.MySqlCommand(s, c.ObjConeMySql)
        For i = 0 To v.Length - 1 : m.Parameters.AddWithValue("@p" & i, v(i)) : Next
        Return m
    End Function
    Sub Exec(ByVal c As MyDvr3.MyDVR, ByVal s As String, ByVal ParamArray v() As Object)
        Cmd(c, s, v).ExecuteNonQuery()
    End Sub
    Function Tabla(ByVal c As MyDvr3.MyDVR, ByVal s As String, ByVal ParamArray v() As Object) As DataTable
        Dim dt As New DataTable
        Using r = Cmd(c, s, v).ExecuteReader() : dt.Load(r) : End Using
        Return dt
    End Function
End Module

' A form of the module, named as its class (as the designer names a form).
Public Class Frm : Inherits Form
    Public Sub New()
        Name = Me.GetType().Name
    End Sub
End Class
