' Stand-in for the suite's AgAcc plug-in (AgAcc.dll, accounting module), not in this repo.
' MyDAF.oAccountDev creates AgAccObj (aBegins) and shows the accounting forms below by name.
Public Class AgAccObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class AgIntroPrev : Inherits Frm : End Class
Public Class AgIntroApuntes : Inherits Frm : End Class
Public Class AgTraspAccount : Inherits Frm : End Class
Public Class AgMntClave : Inherits Frm : End Class
Public Class AgAperturaCierre : Inherits Frm : End Class
Public Class AgMntApProg : Inherits Frm : End Class
Public Class AggDiario : Inherits Frm : End Class
