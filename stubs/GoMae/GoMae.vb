' Stand-in for the suite's GoMae plug-in (GoMae.dll, master files module), not in this repo.
' MyDAF.oMaestrosDev creates Daf.Maestros.ToMae (aBegins) and the forms below.
Public Class ToMae
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Person file: the people created in the session are kept by oid with their name. Each action
' shows the form; creating and modifying take effect when the user accepts.
Public Class Persona : Inherits Frm
    Private Shared Personas As New Dictionary(Of Long, String)
    Public _oid_persona As Long, _razon_social As String = ""
    Public Sub Inicializar()
        _oid_persona = 0 : _razon_social = ""
    End Sub
    Public Sub Cargar(ByVal pOid As Long)
        _oid_persona = pOid
        If Personas.ContainsKey(pOid) Then _razon_social = Personas(pOid)
    End Sub
    Public Sub Consultar(ByVal pFrm As Form)
        pFrm.ShowDialog()
    End Sub
    Public Function Modificar(ByVal pFrm As Form, ByVal pOidUser As Long) As Boolean
        If pFrm.ShowDialog() <> DialogResult.OK OrElse Not Personas.ContainsKey(_oid_persona) Then Return False
        Personas(_oid_persona) = _razon_social
        Return True
    End Function
    Public Sub CrearNueva(ByVal pFrm As Form)
        If pFrm.ShowDialog() <> DialogResult.OK Then Return
        _razon_social = _razon_social.Trim
        _oid_persona = ToMae.oCnx.ObtenerOid()
        Personas(_oid_persona) = _razon_social
    End Sub
End Class

Public Class TarifaF4 : Inherits Frm
    Public xNomTabla As String = ""
End Class
Public Class CtasF9 : Inherits Frm
    Public xOid_cue As Long, xCanal As Byte
End Class
Public Class CtasF9Otras : Inherits Frm
    Public xOIDCue As Long, xCanal As Byte
End Class
Public Class RelPrevVenFam : Inherits Frm
    Public xOidVend As Integer, xCodVend As String = "", xVend As String = ""
End Class
Public Class RelPrevCueFam : Inherits Frm
    Public xOidCue As Integer, xCodCue As String = "", xCuenta As String = ""
End Class
Public Class CopiaPrevCueFam : Inherits Frm : End Class
Public Class UpdEspecialVnd : Inherits Frm : End Class
