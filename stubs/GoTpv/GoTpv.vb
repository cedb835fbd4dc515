' Stand-in for the suite's GoTpv plug-in (GoTpv.dll, point-of-sale module), not in this repo.
' MyDAF.oTpvDev creates Daf.Tpv.ToTpv (aBegins) and opens AuxTickets on a table name.
Public Class ToTpv
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class AuxTickets : Inherits Frm
    Public xTabla As String = ""
End Class
