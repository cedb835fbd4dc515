' Stand-in for the suite's AgDoc plug-in (AgDoc.dll, agent documents module), not in this repo.
' MyDAF.oAgDocDev creates AgDocObj (aBegins) and opens the IETpvFlash form.
Public Class AgDocObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class IETpvFlash : Inherits Frm : End Class
