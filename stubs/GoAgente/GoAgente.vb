' Stand-in for the suite's GoAgente plug-in (GoAgente.dll, the AgUs agent desk), not in this repo.
' MyDAF.oAgUsDev creates Agente.ObjAgUs (aBegins) and opens the forms below by name with the values it sets.
Public Class ObjAgUs
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
' Task reminder of a document: saved when the user accepts it.
Public Class TaskDoc : Inherits Frm
    Public aDRTaskDoc As DataRow
    Public ReadOnly Property aPushSave As Boolean
        Get
            Return DialogResult = DialogResult.OK
        End Get
    End Property
End Class
Public Class GestorAgUs : Inherits Frm
    Public xTipo As Byte, xFExterna As Date, xOid_user As Long, xNNUser As String = ""
End Class
Public Class AgScnFeed : Inherits Frm
    Public xOidSnc As Long
    Public Sub aLoadSnc(ByVal pOid As Long)
        xOidSnc = pOid
    End Sub
End Class
Public Class AgMsg : Inherits Frm
    Public aTpOid As Byte, aOidSend As Long
End Class
Public Class AgMsgRead : Inherits Frm
    Public aStrMsg As String = "", aOidUserOrg As Long, aTxtUserOrg As String = "", aMsgGuardar As Boolean
End Class
Public Class AgendaTel : Inherits Frm
    Public xOidAgePass As Long
End Class
Public Class AgGestorMsg : Inherits AgendaTel : End Class
Public Class AgendaGrp : Inherits Frm
    Public xType As Integer, xOid As String = "", xFechaIni As Date
End Class
Public Class CitaGrp : Inherits Frm
    Public xOidCita As Long
End Class
Public Class ConsultaCorreoOutCtas : Inherits Frm
    Public xTipo As Byte, xOidPerUser As Long, xTitulo As String = ""
End Class
Public Class SendMailOut : Inherits Frm
    Public xOid_perUser As Long, xEsUser As Boolean, xVerCtas As Boolean, xmascara As String = ""
End Class
Public Class IETpvFlash : Inherits Frm : End Class
Public Class AgCnfSms : Inherits Frm : End Class
Public Class AgCnfs : Inherits Frm : End Class
Public Class AgCnfCould : Inherits Frm : End Class
Public Class CnfPerfilesAgUs : Inherits Frm : End Class
Public Class AgScnOut : Inherits Frm : End Class
Public Class GruposA : Inherits Frm : End Class
Public Class LisAgeCitas : Inherits Frm : End Class
