' Stand-in for the suite's GoInf plug-in (GoInf.dll, reports module), not in this repo.
' MyDAF.oInformesDev creates Daf.Informes.ToInf and hands it the connection with aBegins.
Public Class ToInf
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
