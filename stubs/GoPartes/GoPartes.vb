' Stand-in for the suite's GoPartes plug-in (GoPartes.dll, work orders module), not in this repo.
' MyDAF.oPartesDev creates Daf.Partes.ToPartes (aBegins) and opens TextoLargo and DireccionesCorreo.
Public Class ToPartes
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class TextoLargo : Inherits Frm
    Public N_Par, xOidAve, xOidPar, xOidParPro As Long
    Public xInd_A As Integer, xDesc_Ave As String = "", xAct As Byte
End Class
Public Class DireccionesCorreo : Inherits Frm
    Public N_Par, xOidPar, xoid_usuario As Long
    Public xNomFile As String = "", xEsMail As Boolean
End Class
