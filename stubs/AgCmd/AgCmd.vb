' Stand-in for the suite's AgCmd plug-in (AgCmd.dll, agent commands module), not in this repo.
' MyDAF.oAgCmdDev creates AgCmdObj (aBegins) and opens the forms below by name. A dialog's answer is
' what the user did with it: DialogResult OK is accepting.
Public Class AgCmdObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Edits one dictionary entry (aUdpLanDict).
Public Class AgLang : Inherits Frm
    Public aDType As Integer, aPKey As String = "", aSKey As String = ""
    Public Sub aUdpLan(ByVal pDType As Integer, ByVal pPKey As String, ByVal pSKey As String)
        aDType = pDType : aPKey = pPKey : aSKey = pSKey
        Text = pPKey & "." & pSKey
    End Sub
End Class

' Basic notice (aNtfBasic): aRta is the button the user chose (the DialogResult's value).
Public Class AgNtfsBasic : Inherits Frm
    Public aNtfsBasic As Object, aNtfsAsk As Object
    Public Function aRta() As Integer
        Return CInt(DialogResult)
    End Function
End Class

' Search box (aFndQry): runs xQry on the connection and answers the first row whose shown column
' holds the text searched, when the user accepts.
Public Class tblfnd : Inherits Frm
    Public xQry As String = "", aQryFndColShow As String = "", aQryFndColShowName As String = "", xTxtToFnd As String = ""
    Public xDT As DataTable
    Public Sub aLoadQry()
        xDT = AgCmdObj.oCnx.LDT(xQry)
    End Sub
    Public ReadOnly Property xRta As DataRow
        Get
            If DialogResult <> DialogResult.OK OrElse xDT Is Nothing Then Return Nothing
            For Each r As DataRow In xDT.Rows
                If r(aQryFndColShow).ToString.IndexOf(xTxtToFnd, StringComparison.OrdinalIgnoreCase) >= 0 Then Return r
            Next
            Return Nothing
        End Get
    End Property
End Class

' Password check (aValidatePassUs): valid when the user accepts it.
Public Class AgChkPass : Inherits Frm
    Public aOidUs As Long, aNameUs As String = "", aNameEmpr As String = ""
    Public ReadOnly Property aValidateOk As Boolean
        Get
            Return DialogResult = DialogResult.OK
        End Get
    End Property
End Class

' Login (aValidateEmpUserPass): offers the session's user and company.
Public Class AgSession : Inherits Frm
    Public aOidUserSel As Long = AgCmdObj.oCnx.cnx.aDatosSession.OidUser
    Public aOidEmpSel As Long = AgCmdObj.oCnx.cnx.aDatosSession.OidEmpr
    Public ReadOnly Property aPushValidate As Boolean
        Get
            Return DialogResult = DialogResult.OK
        End Get
    End Property
End Class
