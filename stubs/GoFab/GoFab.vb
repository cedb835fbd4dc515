' Stand-in for the suite's GoFab plug-in (GoFab.dll, manufacturing module), not in this repo.
' MyDAF.oFabricacionDev creates Daf.Fabricacion.ToFab and hands it the connection with aBegins.
Public Class ToFab
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
