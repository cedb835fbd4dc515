' This PC, or the client of the terminal session this program runs in.
Public Class DvrTServer

    Public Function aIsTSRuning() As Boolean
        Return SystemInformation.TerminalServerSession
    End Function

    ' The key of this PC: its name, and in a terminal session the name of the client PC too.
    Public Function aObteneNNPCandTS() As String
        Dim aClient As String = Environment.GetEnvironmentVariable("CLIENTNAME")
        If aIsTSRuning() AndAlso Not String.IsNullOrEmpty(aClient) Then
            Return Environment.MachineName & "_" & aClient
        End If
        Return Environment.MachineName
    End Function

End Class
