Imports MyDvr3

' Opens a MyDVR on the local MariaDB the way AuditoriaIVA's IniciarConexion does.
Public Module Db

    Public Function Abrir() As MyDVR
        Dim oCone As New MyDVR
        With oCone.cnx.aDatosCnx
            .cnx_Host = "127.0.0.1"
            .cnx_Port = If(Environment.GetEnvironmentVariable("DBPORT"), "3306")
            .cnx_UserDATO = "app"
            .cnx_PassUserDATO = "secret"
        End With
        oCone.aOpenCnx()
        Return oCone
    End Function

    ' The first value of a query's first row; Nothing when it has no rows.
    Public Function Valor(ByVal c As MyDVR, ByVal sql As String) As Object
        Dim dt = c.LDT(sql)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

End Module
