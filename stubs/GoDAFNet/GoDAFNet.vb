' Stand-in for the suite's GoDAFNet plug-in (GoDAFNet.dll, the GoDAF shell module), not in this repo.
' MyDAF.oGoDafDev creates Daf.ObjGoDaf (BeginsGoDaf) and hands out the SearchF4 form.
Public Class ObjGoDaf
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub BeginsGoDaf(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class SearchF4 : Inherits Frm : End Class

' A form of the module, named as its class (as the designer names a form).
Public Class Frm : Inherits Form
    Public Sub New()
        Name = Me.GetType().Name
    End Sub
End Class
