' Stand-in for the suite's BuilderLib plug-in (BuilderLib.dll beside the program), which is not in this repo.
' MyDVR (cL_Blds.aLoadObjMK) and oAgBuilderDev create ObjBld by name and call aBegins with their MyDVR.
Public Class ObjBld

    ' The connection handed to aBegins; clblddata works on it.
    Friend Shared oCnx As MyDvr3.MyDVR = Nothing

    Public Sub aBegins(ByVal pCnx As MyDvr3.MyDVR)
        oCnx = pCnx
    End Sub

End Class
