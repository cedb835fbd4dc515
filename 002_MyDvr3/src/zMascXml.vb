' IdXml keeps name and value pairs in t, of which only the first it entries are searched.
Partial Public Module MyPrint
    Partial Public Class zMascXml

        Partial Public Structure IdXml
            Public it As Int16
            Public t() As Object

            Public Sub g()
                it = 0
            End Sub

            ''' <summary>
            ''' Compares each stored name with name lowercased; returns its value, or an empty
            ''' string when t is unset or nothing matches.
            ''' </summary>
            Public Function id(ByVal name As String) As String
                If IsNothing(t) Then Return ""
                For i As Int16 = 0 To it - 1
                    If t(i)(0) = name.ToLower Then Return t(i)(1)
                Next
                Return ""
            End Function

            Public Sub cleartags()
                ReDim t(0)
                it = 0
                t(it) = New Object() {"", ""}
            End Sub

        End Structure

    End Class
End Module
