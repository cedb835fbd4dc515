' Stand-in for the suite's hADA_Lib plug-in (hADA_Lib.dll, mail/notice service module), not in this repo.
' MyDAF.oHadaDev creates hAdaObj (IniciarhAdaLib) and opens ControlGeneral with xAddNew.
Public Class hAdaObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub IniciarhAdaLib(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class ControlGeneral : Inherits Frm
    Public xAddNew As Integer
End Class
