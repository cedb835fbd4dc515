' Caches and saves per-user form settings held in usuarios.syscnfuser, and writes user activity
' rows to usuarios.sysloguser, all through the shared MyDVR connection object. aLoadCnfForm pulls
' the current session's company and user rows into one in-memory DataTable. Those rows are then
' read by key or filter, changed in memory, and written back form by form with aSaveCnfForm. Key
' lookups need aLoadCnfForm to have run once, since that first call gives the table its columns
' and four-column primary key. Some methods change only the cache, some only the database, some
' both.
Imports MySql.Data.MySqlClient

Public Class MyCnet
    Friend oCnx As MyDVR = Nothing
    ''' <summary>
    ''' Cache of syscnfuser rows for every form loaded so far; columns 0 to 4 are read by position
    ''' as company, user, form key, option and value.
    ''' </summary>
    Friend xSysCnfUser As DataTable = Nothing
    Public Sub New(ByVal pCnx As MyDVR)
        oCnx = pCnx
        xSysCnfUser = New DataTable
    End Sub

    Public Sub aLoadCnfForm(ByVal xFrm As String)
        With oCnx
            ' Filters by the session company and user ids so only the current user's settings for
            ' this form key come back; the key is escaped for MySQL.
            .aSql = "Select * from usuarios.syscnfuser where syscnfuser.oid_perfil =" & oCnx.cnx.aDatosSession.OidEmpr & " and syscnfuser.oid_user = " & oCnx.cnx.aDatosSession.OidUser & " and syscnfuser.clave = '" & MySqlHelper.EscapeString(xFrm) & "'"
            Dim oDt As DataTable = oCnx.LDT(oCnx.aSql)
            If oDt IsNot Nothing Then
                ' The first load copies schema and rows in one Merge and then sets the key, so
                ' later LoadDataRow and Rows.Find calls match on the first four columns.
                If xSysCnfUser.Columns.Count = 0 Then
                    xSysCnfUser.Merge(oDt)
                    Dim PrimaryCols(3) As DataColumn          'Set primarykey
                    PrimaryCols(0) = xSysCnfUser.Columns(0)   'oid_perfil
                    PrimaryCols(1) = xSysCnfUser.Columns(1)   'oid_user
                    PrimaryCols(2) = xSysCnfUser.Columns(2)   'clave
                    PrimaryCols(3) = xSysCnfUser.Columns(3)   'opcion
                    xSysCnfUser.PrimaryKey = PrimaryCols
                Else
                    ' Later loads upsert: with the key set, LoadDataRow overwrites the value of a
                    ' row whose company, user, form and option already exist and adds any other
                    ' row. Company and user come from the session, the rest as strings.
                    Dim newCustomersData(4) As Object
                    newCustomersData(0) = oCnx.cnx.aDatosSession.OidEmpr
                    newCustomersData(1) = oCnx.cnx.aDatosSession.OidUser
                    Dim insertedCust As DataRow
                    ' BeginLoadData suspends notifications and constraint checks until
                    ' EndLoadData.
                    xSysCnfUser.BeginLoadData()
                    For Each oCust As DataRow In oDt.Rows
                        newCustomersData(2) = oCust.ItemArray(2).ToString
                        newCustomersData(3) = oCust.ItemArray(3).ToString
                        newCustomersData(4) = oCust.ItemArray(4).ToString
                        insertedCust = xSysCnfUser.LoadDataRow(newCustomersData, LoadOption.OverwriteChanges)
                    Next
                    xSysCnfUser.EndLoadData()
                End If
            End If
        End With
    End Sub

#Region "*** Gestion Valores en form **********************************************************************************************************"
    Public Sub aSaveCnfForm(ByVal xFrm As String)
        With oCnx
            ' This is a DataTable filter expression, so quotes are doubled for its syntax rather
            ' than escaped for MySQL.
            .aSql = "oid_perfil =" & oCnx.cnx.aDatosSession.OidEmpr & " and oid_user = " & oCnx.cnx.aDatosSession.OidUser & " and clave = '" & xFrm.Replace("'", "''") & "'"
            ' Rows are taken from the cache before the delete below, and the database is then
            ' rewritten to hold exactly the cached rows of this form. Options removed from the
            ' cache therefore also vanish from the table.
            Dim xD() As DataRow = xSysCnfUser.Select(oCnx.aSql)
            Dim xSql As String
            oCnx.ESql("DELETE FROM usuarios.syscnfuser WHERE oid_perfil =" & oCnx.cnx.aDatosSession.OidEmpr & " and oid_user = " & oCnx.cnx.aDatosSession.OidUser & " and clave = '" & MySqlHelper.EscapeString(xFrm) & "'")
            For Each xRowCmd As DataRow In xD
                xSql = "INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor ) VALUES (" & _
                    xRowCmd.ItemArray(0).ToString.Trim & ", " & xRowCmd.ItemArray(1).ToString.Trim & "," & _
                    "'" & MySqlHelper.EscapeString(xRowCmd.ItemArray(2).ToString.Trim) & "','" & MySqlHelper.EscapeString(xRowCmd.ItemArray(3).ToString.Trim) & "','" & MySqlHelper.EscapeString(xRowCmd.ItemArray(4).ToString).Trim & "')"
                oCnx.ESql(xSql)

            Next
            xD = Nothing
        End With
    End Sub

    Public Sub aUdpValueAlmacenCmp(ByVal xFrm As String, ByVal xOpcion As String, ByVal xValorSave As String)
        Dim addrow As DataRow
        Dim newCustomersData As Object() = New Object(4) {}
        'xSysCnfUser
        newCustomersData(0) = oCnx.cnx.aDatosSession.OidEmpr
        newCustomersData(1) = oCnx.cnx.aDatosSession.OidUser
        newCustomersData(2) = xFrm
        newCustomersData(3) = xOpcion
        newCustomersData(4) = xValorSave
        xSysCnfUser.BeginLoadData()
        ' Updates only the cache; nothing reaches the database until aSaveCnfForm or
        ' aUdpValueDBCmp runs.
        addrow = xSysCnfUser.LoadDataRow(newCustomersData, LoadOption.OverwriteChanges)
        xSysCnfUser.EndLoadData()
    End Sub

    Public Sub aDelValueAlmacenAndDBCmp(ByVal xFrm As String, ByVal xOpcion As String)

        'xSysCnfUser
        Dim newCustomersData As Object() = New Object(4) {}
        newCustomersData(0) = oCnx.cnx.aDatosSession.OidEmpr
        newCustomersData(1) = oCnx.cnx.aDatosSession.OidUser
        newCustomersData(2) = xFrm
        newCustomersData(3) = xOpcion
        ' LoadDataRow returns the row with this key, creating it if missing, so the Remove below
        ' always has a row to drop; AcceptChanges then commits the removal.
        Dim xDrow As DataRow = xSysCnfUser.LoadDataRow(newCustomersData, LoadOption.OverwriteChanges)
        xSysCnfUser.Rows.Remove(xDrow)
        xSysCnfUser.AcceptChanges()

        ' The database row is deleted whether or not the cache held it.
        aDelValueDBCmp(xFrm, xOpcion)
    End Sub

    Public Sub aUdpValueDBCmp(ByVal xFrm As String, ByVal xOpcion As String, ByVal xValorSave As String)
        ' Delete-then-insert replaces the row in the table; the cache is not touched.
        aDelValueDBCmp(xFrm, xOpcion)
        With oCnx
            .aSql = "INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor ) VALUES (" & oCnx.cnx.aDatosSession.OidEmpr & ", " & oCnx.cnx.aDatosSession.OidUser & "," & _
                    "'" & MySqlHelper.EscapeString(xFrm.Trim) & "','" & MySqlHelper.EscapeString(xOpcion) & "','" & MySqlHelper.EscapeString(xValorSave.ToString).Trim & "')"
            oCnx.ESql(oCnx.aSql)
        End With
    End Sub

    Public Sub aDelValueDBCmp(ByVal xFrm As String, ByVal xOpcion As String)
        With oCnx
            .aSql = "DELETE FROM usuarios.syscnfuser WHERE oid_perfil=" & oCnx.cnx.aDatosSession.OidEmpr & " AND " & "oid_user=" & oCnx.cnx.aDatosSession.OidUser & " AND " & "clave='" & MySqlHelper.EscapeString(xFrm.Trim) & "' AND opcion='" & MySqlHelper.EscapeString(xOpcion) & "'"
            oCnx.ESql(oCnx.aSql)
        End With
    End Sub

    Public Function aGetDataRowValueCmdAlamacen(ByVal xFrm As String, ByVal xOpcion As String) As DataRow()
        Dim xRtn As DataRow()
        Dim xStrFind As String
        'Get Oid_user del cliente
        xStrFind = "oid_perfil = '" & oCnx.cnx.aDatosSession.OidEmpr & "' AND "
        xStrFind = xStrFind & "oid_user = '" & oCnx.cnx.aDatosSession.OidUser & "' AND "
        xStrFind = xStrFind & "clave = '" & xFrm & "'"
        ' An empty option returns every cached row for the form; otherwise LIKE lets the caller
        ' pass a wildcard pattern.
        If xOpcion <> "" Then
            xStrFind = xStrFind & " AND opcion LIKE '" & xOpcion & "'"
        End If

        xRtn = xSysCnfUser.Select(xStrFind)
        Return xRtn
    End Function

    Public Function aGetValueCmdAlmacen(ByVal xFrm As String, ByVal xOpcion As String, Optional ByVal xValorDef As String = "") As String
        ' Key values are trimmed strings matched against the four primary key columns; for
        ' example, option " color " finds the row stored as "color".
        Dim newCustomersData As Object() = New Object(3) {}
        Dim xRwX As DataRow
        newCustomersData(0) = oCnx.cnx.aDatosSession.OidEmpr.ToString.Trim
        newCustomersData(1) = oCnx.cnx.aDatosSession.OidUser.ToString.Trim
        newCustomersData(2) = xFrm.ToString.Trim
        newCustomersData(3) = xOpcion.ToString.Trim
        xRwX = xSysCnfUser.Rows.Find(newCustomersData)
        If xRwX Is Nothing Then
            ' A missing row yields the caller's default, or an empty string if none was given.
            Return xValorDef
        Else
            Return CType(xRwX.ItemArray(4), String)
        End If
    End Function
#End Region

#Region "Log User"
    Public Sub LogUser(ByVal hWnd As Long, ByVal xPathFrm As String, ByVal accion As String, ByVal detalle As String, ByVal dato As String, ByVal tipo As Char, ByVal oid As Long, ByVal canal As Char)
        Dim fyh As String
        Dim xDT As DateTime = DateTime.Now
        ' Local time formatted as year-month-day with 24-hour time, a text form MySQL accepts for
        ' datetime columns.
        fyh = xDT.ToString("yyyy-MM-dd HH:mm:ss")
        With oCnx
            ' Free-text fields are escaped; the numeric ids are concatenated as they are.
            .aSql = "INSERT INTO usuarios.sysloguser (oid_empresa, oid_user, hwnd, fyh, frm, accion, detalle, dato, tipo, oid, canal) VALUES (" & oCnx.cnx.aDatosSession.OidEmpr & ", " & oCnx.cnx.aDatosSession.OidUser & ", " & hWnd & ", '" & fyh & "', '" & MySqlHelper.EscapeString(xPathFrm) & "', '" & MySqlHelper.EscapeString(accion) & "', '" & MySqlHelper.EscapeString(detalle) & "', '" & MySqlHelper.EscapeString(dato) & "', '" & tipo & "', " & oid & ", '" & canal & "')"
            oCnx.ESql(oCnx.aSql)
        End With
    End Sub
#End Region

End Class
