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

    ' Answers the next file dialogs (Mono's own: a name box and an Open or Save button) with these paths
    ' and closes any other dialog, until the timer it answers is disposed.
    Public Function ElegirArchivos(ParamArray rutas As String()) As Timer
        Dim pendientes As New Queue(Of String)(rutas)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                   Dim todos As New List(Of Control)(f.Controls.Cast(Of Control))
                                   Dim i = 0
                                   While i < todos.Count
                                       todos.AddRange(todos(i).Controls.Cast(Of Control))
                                       i += 1
                                   End While
                                   Dim nombre = todos.OfType(Of ComboBox).FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                                   If nombre IsNot Nothing AndAlso pendientes.Count > 0 Then
                                       nombre.Text = pendientes.Dequeue()
                                       todos.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                                   Else
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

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
