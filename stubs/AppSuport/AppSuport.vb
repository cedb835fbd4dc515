' Stand-in for the suite's AppSuport plug-in (AppSuport.dll, Google mail and calendar accounts), not in this repo.
' MyDAF.oAgAppDev creates appGMObj (aBegins) and appGMail for the company's account and its users' calendars.
' No web service: the accounts, calendars and events are kept in memory for the session.
Public Class appGMObj
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

Public Class appGMail
    ' Company oid -> {account, key}; calendar path -> events (from, to, text).
    Private Shared Ctas As New Dictionary(Of Long, String())
    Private Shared Cals As New Dictionary(Of String, DataTable)
    Public xCta As String = "", xCtaPass As String = ""

    Private Shared ReadOnly Property Empr As Long
        Get
            Return appGMObj.oCnx.cnx.aDatosSession.OidEmpr
        End Get
    End Property

    Public Sub aLoadCtaGMToEmpr()
        If Ctas.ContainsKey(Empr) Then xCta = Ctas(Empr)(0) : xCtaPass = Ctas(Empr)(1)
    End Sub
    Public Sub aSaveCtaGMToEmpr(ByVal pCta As String, ByVal pKey As String)
        Ctas(Empr) = {pCta, pKey}
    End Sub
    Public Sub aDelCtaGMToEmpr(ByVal pOidEmpr As Long)
        Ctas.Remove(pOidEmpr)
    End Sub
    ' "" when the account can be used (an address with its key), else the reason.
    Public Function aTestCtasGMail(ByVal pCta As String, ByVal pKey As String) As String
        If pCta.Contains("@") AndAlso pKey.Trim <> "" Then Return ""
        Return "Invalid account: " & pCta
    End Function
    ' The company's users with their calendar: aOid, aNameCal (the user's ident), aPathCal ("" when none yet).
    Public Function aGetFeedsForUsers(ByVal pOidEmpr As Long, ByVal pCta As String, ByVal pKey As String) As DataTable
        Dim dt = Tabla(appGMObj.oCnx, "SELECT oid_user AS aOid, ident AS aNameCal, '' AS aPathCal FROM usuarios.svusers WHERE oid_empr = @p0", pOidEmpr)
        dt.Columns("aPathCal").MaxLength = -1 : dt.Columns("aPathCal").ReadOnly = False
        For Each r As DataRow In dt.Rows
            If Cals.ContainsKey(CalPath(r("aNameCal"))) Then r("aPathCal") = CalPath(r("aNameCal"))
        Next
        Return dt
    End Function
    Private Function CalPath(ByVal pName As String) As String
        Return xCta & "/calendars/" & pName
    End Function
    Public Function aADDcalendar(ByVal pName As String) As String
        aLoadCtaGMToEmpr()
        Dim p = CalPath(pName)
        If Not Cals.ContainsKey(p) Then
            Dim dt As New DataTable
            dt.Columns.Add("desde", GetType(Date)) : dt.Columns.Add("hasta", GetType(Date)) : dt.Columns.Add("texto")
            Cals(p) = dt
        End If
        Return p
    End Function
    Public Function aDelFeedToGm(ByVal pCta As String, ByVal pKey As String, ByVal pPath As String) As String
        Return If(Cals.Remove(pPath), "", "Not found: " & pPath)
    End Function
    ' Adds the event; answers the event's key (path#number) or the reason it could not.
    Public Function aAddEvntFeed(ByVal pPath As String, ByVal pFrom As Date, ByVal pTo As Date, ByVal pTxt As String) As String
        If Not Cals.ContainsKey(pPath) Then Return "Not found: " & pPath
        Cals(pPath).Rows.Add(pFrom, pTo, pTxt)
        Return pPath & "#" & Cals(pPath).Rows.Count
    End Function
    ' Events of the calendar that start between the two dates, at most pMax.
    Public Function aGetCitas(ByVal pPath As String, ByVal pFi As Date, ByVal pFF As Date, ByVal pMax As Long) As DataTable
        Dim dt As DataTable = Cals(pPath).Clone
        For Each r As DataRow In Cals(pPath).Select("desde >= #" & pFi.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "# AND desde <= #" & pFF.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#", "desde")
            If dt.Rows.Count < pMax Then dt.ImportRow(r)
        Next
        Return dt
    End Function
End Class

Public Class AgGMCnf : Inherits Frm : End Class
Public Class TestMail : Inherits Frm : End Class
Public Class TestPop3 : Inherits Frm : End Class
