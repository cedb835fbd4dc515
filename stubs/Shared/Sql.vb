' Shared by the plug-in stand-ins (linked into each project that runs SQL).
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
