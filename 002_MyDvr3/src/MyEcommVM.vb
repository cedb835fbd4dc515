''' <summary>
''' Keeps one company's settings for two parallel sets of database, FTP and process options (VM and
''' PS), stored as opcion/valor rows in usuarios.syscnfempresa under the group key aKeyToCnfVM. Call
''' aLoadCnfToEmpr with a company oid first. It builds the default dictionary, adds any missing
''' options to the table and loads the rows into oDTVM. aGetValue and aPutValue then read and change
''' oDTVM only in memory. aUdpAllCnf writes the whole in-memory set back by deleting the group and
''' inserting every row again.
''' </summary>
Public Class MyEcommVM

    ''' <summary>
    ''' Each member's ToString name is the opcion text stored in the table, so renaming a member
    ''' changes which row it reads and orphans the old one.
    ''' </summary>
    Public Enum eNVM
        cnfDB_HostVM
        cnfDB_PortVM
        cnfDB_UserVM
        cnfDB_UserPassVM
        cnfDB_NameDBVM

        cnfFTP_HostVM
        cnfFTP_PortVM
        cnfFTP_UserVM
        cnfFTP_UserPassVM
        cnfFTP_FolderVM

        VM_OidTarifa
        VM_OidCntPedCli
        VM_OidSerieDoc
        VM_CatIActive
        VM_CatIIActive
        VM_CatIIIActive
        VM_CatIPos
        VM_CatIIPos
        VM_CatIIIPos
        VM_Status

        cnfDB_HostPS
        cnfDB_PortPS
        cnfDB_UserPS
        cnfDB_UserPassPS
        cnfDB_NameDBPS

        cnfFTP_HostPS
        cnfFTP_PortPS
        cnfFTP_UserPS
        cnfFTP_UserPassPS
        cnfFTP_FolderPS

        PS_OidTarifa
        PS_OidCntPedCli
        PS_OidSerieDoc
        PS_CatIActive
        PS_CatIIActive
        PS_CatIIIActive
        PS_CatIPos
        PS_CatIIPos
        PS_CatIIIPos
        PS_Status

    End Enum

    Private oDTVM As DataTable = Nothing
    ''' <summary>
    ''' Default value for every option, keyed by enum name; its keys are also the full list of
    ''' options that must exist for the company.
    ''' </summary>
    Private aDicCnfDflVM As New Dictionary(Of String, String)
    ''' <summary>
    ''' Value of the clave column that groups this class's rows apart from other settings of the
    ''' same company.
    ''' </summary>
    Friend aKeyToCnfVM As String = "ec_tiendas"
    Friend aOidEmpr As Long = 0

#Region "Manejor Valor DFLT "

    ''' <summary>
    ''' Clear comes first because Dictionary.Add throws on a duplicate key, so loading a second
    ''' company would otherwise fail.
    ''' </summary>
    Private Sub aLoadDFLValuesVM()

        aDicCnfDflVM.Clear()

        '*BEGIN DB VM
        aDicCnfDflVM.Add(eNVM.cnfDB_HostVM.ToString, "localhost")
        aDicCnfDflVM.Add(eNVM.cnfDB_PortVM.ToString, "3306")
        aDicCnfDflVM.Add(eNVM.cnfDB_UserVM.ToString, "root")
        aDicCnfDflVM.Add(eNVM.cnfDB_UserPassVM.ToString, "")
        aDicCnfDflVM.Add(eNVM.cnfDB_NameDBVM.ToString, "vm")
        '*END DB VM

        '*BEGIN FTP VM
        aDicCnfDflVM.Add(eNVM.cnfFTP_HostVM.ToString, "localhost")
        aDicCnfDflVM.Add(eNVM.cnfFTP_PortVM.ToString, "021")
        aDicCnfDflVM.Add(eNVM.cnfFTP_UserVM.ToString, "userFtp")
        aDicCnfDflVM.Add(eNVM.cnfFTP_UserPassVM.ToString, "PassuserFtp")
        aDicCnfDflVM.Add(eNVM.cnfFTP_FolderVM.ToString, "xxx")
        '*END FTP VM

        '*BEGIN PROCESO VM
        aDicCnfDflVM.Add(eNVM.VM_OidTarifa.ToString, "-1")
        aDicCnfDflVM.Add(eNVM.VM_OidCntPedCli.ToString, "618")
        aDicCnfDflVM.Add(eNVM.VM_OidSerieDoc.ToString, "-1")
        aDicCnfDflVM.Add(eNVM.VM_CatIActive.ToString, "1")
        aDicCnfDflVM.Add(eNVM.VM_CatIIActive.ToString, "1")
        aDicCnfDflVM.Add(eNVM.VM_CatIIIActive.ToString, "0")
        aDicCnfDflVM.Add(eNVM.VM_CatIPos.ToString, "0") 'cat
        aDicCnfDflVM.Add(eNVM.VM_CatIIPos.ToString, "1")
        aDicCnfDflVM.Add(eNVM.VM_CatIIIPos.ToString, "2")
        aDicCnfDflVM.Add(eNVM.VM_Status.ToString, "0")
        '*END PROCESO VM

        '*PS*

        '*BEGIN DB PS
        aDicCnfDflVM.Add(eNVM.cnfDB_HostPS.ToString, "localhost")
        aDicCnfDflVM.Add(eNVM.cnfDB_PortPS.ToString, "3306")
        aDicCnfDflVM.Add(eNVM.cnfDB_UserPS.ToString, "root")
        aDicCnfDflVM.Add(eNVM.cnfDB_UserPassPS.ToString, "")
        aDicCnfDflVM.Add(eNVM.cnfDB_NameDBPS.ToString, "vm")
        '*END DB PS

        '*BEGIN FTP PS
        aDicCnfDflVM.Add(eNVM.cnfFTP_HostPS.ToString, "localhost")
        aDicCnfDflVM.Add(eNVM.cnfFTP_PortPS.ToString, "021")
        aDicCnfDflVM.Add(eNVM.cnfFTP_UserPS.ToString, "userFtp")
        aDicCnfDflVM.Add(eNVM.cnfFTP_UserPassPS.ToString, "PassuserFtp")
        aDicCnfDflVM.Add(eNVM.cnfFTP_FolderPS.ToString, "xxx")
        '*END FTP PS

        '*BEGIN PROCESO PS
        aDicCnfDflVM.Add(eNVM.PS_OidTarifa.ToString, "-1")
        aDicCnfDflVM.Add(eNVM.PS_OidCntPedCli.ToString, "618")
        aDicCnfDflVM.Add(eNVM.PS_OidSerieDoc.ToString, "-1")
        aDicCnfDflVM.Add(eNVM.PS_CatIActive.ToString, "1")
        aDicCnfDflVM.Add(eNVM.PS_CatIIActive.ToString, "1")
        aDicCnfDflVM.Add(eNVM.PS_CatIIIActive.ToString, "0")
        aDicCnfDflVM.Add(eNVM.PS_CatIPos.ToString, "0") 'cat
        aDicCnfDflVM.Add(eNVM.PS_CatIIPos.ToString, "1")
        aDicCnfDflVM.Add(eNVM.PS_CatIIIPos.ToString, "2")
        aDicCnfDflVM.Add(eNVM.PS_Status.ToString, "0")
        '*END PROCESO PS

    End Sub

    ''' <summary>
    ''' Escapes text for a single-quoted SQL literal by doubling backslashes and quotes, e.g. O'Neil
    ''' becomes O''Neil and C:\x becomes C:\\x.
    ''' </summary>
    Private Function aSqlTxt(ByVal pText As String) As String
        Return pText.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Deleting before inserting keeps at most one row per company, group and option, so this works
    ''' both for adding a missing option and for overwriting one.
    ''' </summary>
    Private Sub aSaveDflValue(ByVal pOpcion As String, ByVal pValue As String)

        xConeMyDvr.aSql = " DELETE FROM usuarios.syscnfempresa " _
                        & " WHERE oid_empr = " & aOidEmpr _
                        & " AND clave = '" & aSqlTxt(aKeyToCnfVM.Trim) & "'" _
                        & " AND opcion = '" & aSqlTxt(pOpcion.Trim) & "'"
        xConeMyDvr.ESql(xConeMyDvr.aSql)

        xConeMyDvr.aSql = "INSERT INTO usuarios.syscnfempresa (oid_empr, clave, opcion, valor) " _
                        & "VALUES  ('" & aOidEmpr & "', '" & aSqlTxt(aKeyToCnfVM.Trim) & "', '" & aSqlTxt(pOpcion.Trim) & "', '" & aSqlTxt(pValue.Trim) & "') "

        xConeMyDvr.ESql(xConeMyDvr.aSql)

    End Sub

    ''' <summary>
    ''' Returns False when at least one default option had no stored row and had to be inserted;
    ''' oDTVM then still lacks those rows because it was read before the inserts.
    ''' </summary>
    Private Function aLoadCnfToEmpr() As Boolean
        Dim LasKeys As Dictionary(Of String, String).KeyCollection = Nothing
        Dim aKey As String = ""
        Dim Result As Boolean = True
        Dim vDrowPat() As DataRow = Nothing

        vDrowPat = Nothing
        xConeMyDvr.aSql = " SELECT * FROM usuarios.syscnfempresa " _
                        & " WHERE oid_empr = " & aOidEmpr _
                        & " AND clave = '" & aSqlTxt(aKeyToCnfVM.Trim) & "'"

        oDTVM = xConeMyDvr.LDT(xConeMyDvr.aSql)

        LasKeys = aDicCnfDflVM.Keys
        For Each aKey In LasKeys
            ' Option names come from enum member names, so they hold no quotes that would break
            ' the filter expression.
            vDrowPat = oDTVM.Select("opcion = '" & aKey.Trim & "'")
            If vDrowPat.Length = 0 Then
                aSaveDflValue(aKey, aDicCnfDflVM(aKey))
                Result = False
            End If
        Next

        Return Result

    End Function

    ''' <summary>
    ''' A False first pass means defaults were just inserted, so the second call reloads oDTVM to
    ''' include them; its own result is not checked.
    ''' </summary>
    Sub aLoadCnfToEmpr(ByVal pOid_empr As Long)
        aOidEmpr = pOid_empr
        aLoadDFLValuesVM()
        If Not aLoadCnfToEmpr() Then
            aLoadCnfToEmpr()
        End If
    End Sub

    ''' <summary>
    ''' Reads from the cached table, so aLoadCnfToEmpr must run first; an option with no row gives
    ''' an empty string instead of its default.
    ''' </summary>
    Function aGetValue(ByVal pKey As eNVM) As String
        Dim vDrowPat() As DataRow = Nothing

        vDrowPat = Nothing
        vDrowPat = oDTVM.Select("opcion = '" & pKey.ToString & "'")

        If vDrowPat.Length = 0 Then Return ""
        Return vDrowPat(0)("valor").ToString

    End Function

    ''' <summary>
    ''' An option that has no row is silently ignored. The change lives only in oDTVM until
    ''' aUdpAllCnf writes it back.
    ''' </summary>
    Sub aPutValue(ByVal pKey As eNVM, ByVal pValue As String)
        Dim vDrowPat() As DataRow = Nothing

        vDrowPat = Nothing
        vDrowPat = oDTVM.Select("opcion = '" & pKey.ToString & "'")

        If vDrowPat.Length > 0 Then
            vDrowPat(0)("valor") = pValue
            ' AcceptChanges marks the edit as committed in memory only, so a later save cannot
            ' tell edited rows apart from unedited ones.
            vDrowPat(0).AcceptChanges()
            vDrowPat(0).Table.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Clears the whole group first, then inserts each cached row, so the database ends up matching
    ''' oDTVM exactly.
    ''' </summary>
    Sub aUdpAllCnf()

        aDellAllCnf()
        For Each Row As DataRow In oDTVM.Rows
            aSaveDflValue(Row("opcion").ToString, Row("valor").ToString)
        Next

    End Sub

    ''' <summary>
    ''' Removes every option of this group for the current company, leaving other groups' rows
    ''' untouched.
    ''' </summary>
    Sub aDellAllCnf()
        xConeMyDvr.aSql = " DELETE FROM usuarios.syscnfempresa " _
                        & " WHERE oid_empr = " & aOidEmpr _
                        & " AND clave = '" & aSqlTxt(aKeyToCnfVM.Trim) & "' "
        xConeMyDvr.ESql(xConeMyDvr.aSql)
    End Sub


#End Region


End Class
