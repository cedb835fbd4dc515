' Shared by the plug-in stand-ins (linked into each project with forms).
' A form of the module, named as its class (as the designer names a form).
Public Class Frm : Inherits Form
    Public Sub New()
        Name = Me.GetType().Name
    End Sub
End Class
