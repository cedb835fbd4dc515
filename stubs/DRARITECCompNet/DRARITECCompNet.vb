' Stand-in for the suite's DRARITECCompNet plug-in (DRARITECCompNet.dll, shared controls module), not in this repo.
' MyDAF.oCompDev creates NewObjCompNet and hands it the connection with oBeginsComp.
Public Class NewObjCompNet
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub oBeginsComp(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
