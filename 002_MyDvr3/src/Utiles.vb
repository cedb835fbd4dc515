Imports System.Runtime.CompilerServices

' Extensions the library's files call on their values (Imports MyDvr3.Utiles).
Public Module Utiles

    <Extension()>
    Public Function ToBool(ByVal s As String) As Boolean
        Return cVt.ToBool(s)
    End Function

End Module
