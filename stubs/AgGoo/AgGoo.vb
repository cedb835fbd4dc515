' Stand-in for the suite's AgGoo plug-in (AgGoo.dll, Google services module), not in this repo.
' MyDAF.oGooDev creates AgGooObj and hands it the connection with aBegins.
Public Class AgGooObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
