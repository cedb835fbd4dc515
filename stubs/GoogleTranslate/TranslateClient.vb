' Stand-in for the client library of Google's retired web translation API (Google.API.Translate).
' The service no longer exists, so there is nothing to call: Translate hands back the text it is given.
Namespace Google.API.Translate

    Public Class TranslateClient

        ' The key the caller gave; the retired service needed one, the stand-in only keeps it.
        Private ReadOnly aKey As String

        Public Sub New(ByVal key As String)
            aKey = key
        End Sub

        ' Returns the text unchanged: no translation service is reachable.
        Public Function Translate(ByVal text As String, ByVal from As String, ByVal [to] As String) As String
            Return text
        End Function

    End Class

End Namespace
