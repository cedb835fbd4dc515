' Stand-in for the suite's GoDAFNet plug-in (GoDAFNet.dll, the GoDAF shell module), not in this repo.
' MyDAF.oGoDafDev creates Daf.ObjGoDaf (BeginsGoDaf) and hands out the SearchF4 form.
Public Class ObjGoDaf
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub BeginsGoDaf(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class SearchF4 : Inherits Frm : End Class
