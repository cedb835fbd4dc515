Imports System.Reflection

' Drives the real AuditaIVA form: closes the message boxes it raises (keeping their texts) and
' calls its private handlers by name, as the form's own events do.
Public Module Ui

    Public Mensajes As New List(Of String)
    ' While set, the closer leaves the dialogs to the test (MyDAF's tests answer them themselves).
    Public Pausado As Boolean
    <ThreadStatic> Private Cerrador As Timer

    ' A timer of the calling thread, so it ticks in the modal loops of that thread's message boxes.
    Public Sub CerrarMensajes()
        If Cerrador Is Nothing Then
            Cerrador = New Timer With {.Interval = 50}
            AddHandler Cerrador.Tick, AddressOf Cerrador_Tick
            Cerrador.Start()
        End If
    End Sub

    Private Sub Cerrador_Tick(sender As Object, e As EventArgs)
        If Pausado Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal Then
                ' Mono's message box paints its text: it is kept in its field msgbox_text.
                Dim aTexto As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                Mensajes.Add(f.Text & "|" & If(aTexto Is Nothing, "", CStr(aTexto.GetValue(f))))
                f.Close()
            End If
        Next
    End Sub

    Public Function Llamar(o As Object, nombre As String, ParamArray args As Object()) As Object
        Dim m As MethodInfo = o.GetType().GetMethod(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return m.Invoke(o, args)
    End Function

    Public Function Control(Of T As Control)(o As Object, nombre As String) As T
        Return CType(o.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o), T)
    End Function

    ' Shows the form and lets its Load and Shown handlers run.
    Public Function Abrir() As AuditoriaIVA.AuditaIVA
        CerrarMensajes()
        Dim f As New AuditoriaIVA.AuditaIVA
        f.Show()
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        Return f
    End Function

End Module
