' Reads and writes dBase tables through the ODBC dBase driver. A MyDBF instance holds one file
' path and the connection string derived from it. That path comes from the constructor or from
' CargarFileDBF. ConectarOdbc must open dbConn before LeerDBF or UpdateDbf, because both run their
' SQL against it. EscribirDTtoDBF and CopyAndDeleteFromDBF build their own connections to a target
' folder and do not use the instance's state.
Imports System.Data.Odbc
Imports System.IO

Public Class MyDBF

    Private dbConn As OdbcConnection
    Private xFileDbf As String = ""
    Private xTablaDbf As String = ""
    Private xStringConexion As String = ""
    ''' <summary>
    ''' Holds the last table filled by LeerDBF; it stays Nothing until a read succeeds.
    ''' </summary>
    Private DataTableDbf As DataTable

    Public Property _xFileDbf()
        Get
            Return xFileDbf
        End Get
        Set(ByVal value)
            xFileDbf = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by CargarFileDBF, to the file name without its extension.
    ''' </summary>
    Public ReadOnly Property _xTablaDbf()
        Get
            Return xTablaDbf
        End Get
    End Property

    Public ReadOnly Property _DataTableDbf() As DataTable
        Get
            Return DataTableDbf
        End Get
    End Property

    Public Property _stringConexion()
        Get
            Return xStringConexion
        End Get
        Set(ByVal value)
            xStringConexion = value
        End Set
    End Property

    ''' <summary>
    ''' The dBase driver treats a folder as the database and each .dbf file in it as a table. For
    ''' that reason SourceDB gets the file's directory, not the file itself.
    ''' </summary>
    Public Sub New(ByVal xFile As String)
        xFileDbf = xFile
        xStringConexion = "Driver={Microsoft dBase Driver (*.dbf)};SourceType=DBF;SourceDB=" & System.IO.Path.GetDirectoryName(xFileDbf) & ";Exclusive=No; Collate=Machine;NULL=NO;DELETED=NO;BACKGROUNDFETCH=NO;"
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' On a failed Open, dbConn is left as Nothing with no message. Later calls that use it then
    ''' fail inside their own handlers.
    ''' </summary>
    Public Sub ConectarOdbc()
        dbConn = New OdbcConnection(xStringConexion)
        Try
            dbConn.Open()
        Catch ex As Exception
            dbConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' On cancel, the file and table names are cleared but the previous connection string is kept.
    ''' </summary>
    Public Sub CargarFileDBF()
        Dim xDlg As New OpenFileDialog
        With xDlg
            .Filter = "Ficheros DBF (*.dbf)|*.dbf|Todos (*.*)|*.*"
            If .ShowDialog = DialogResult.OK Then
                xTablaDbf = Path.GetFileNameWithoutExtension(xDlg.FileName)
                xFileDbf = xDlg.FileName
                xStringConexion = "Driver={Microsoft dBase Driver (*.dbf)};SourceType=DBF;SourceDB=" & System.IO.Path.GetDirectoryName(xFileDbf) & ";Exclusive=No; Collate=Machine;NULL=NO;DELETED=NO;BACKGROUNDFETCH=NO;"
            Else
                xTablaDbf = ""
                xFileDbf = ""
            End If
        End With
        xDlg.Dispose()
    End Sub
    ''' <summary>
    ''' Replaces the destination with a copy of the source, then empties the copy. The DELETE names
    ''' the full path, and Dbq points the driver at that file's folder.
    ''' </summary>
    Public Sub CopyAndDeleteFromDBF(ByVal xPathFileDBFO As String, ByVal xPathFileDBFD As String)
        If System.IO.File.Exists(xPathFileDBFD) Then System.IO.File.Delete(xPathFileDBFD)
        System.IO.File.Copy(xPathFileDBFO, xPathFileDBFD)
        Dim xPath As String = Path.GetDirectoryName(xPathFileDBFD)
        Dim xFile As String = Path.GetFileName(xPathFileDBFD)

        Dim xConn As String = "Driver={Microsoft dBASE Driver (*.dbf)};DriverID=277;Dbq=" & xPath & "; "
        Using connection As New OdbcConnection(xConn)
            Dim xSQL As String = "DELETE * FROM " & xPathFileDBFD
            Using command As New OdbcCommand(xSQL, connection)
                connection.Open()
                command.ExecuteNonQuery()
                connection.Close()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Recreates xNameNewTbl as a .dbf file in xPath and inserts every row of xDT, one INSERT per
    ''' row. The connection is opened and closed for each statement.
    ''' </summary>
    Public Sub EscribirDTtoDBF(ByVal xDT As DataTable, ByVal xPath As String, ByVal xNameNewTbl As String)
        Dim xNewTable As String = ""
        Dim xListFields As String = ""
        Dim xSQL As String = ""
        Dim xConn As String = ""
        Dim xNewFile As String = ""

        ' A Nothing table writes nothing. A table with no columns would produce an empty CREATE
        ' TABLE.
        If xDT Is Nothing Then Exit Sub

        xConn = "Driver={Microsoft dBASE Driver (*.dbf)};DriverID=277;Dbq=" & xPath & "; "

        For Each xDc As DataColumn In xDT.Columns
            ' The list is empty only before the first column, so separators are added from the
            ' second column onward.
            If xNewTable.Trim > "" Then
                xNewTable += ", "
                xListFields += ","
            End If
            ' Padding with spaces and then cutting to 8 characters fits the dBase field-name
            ' limit. For example, "Descripcion" becomes "Descripc", and "Id" becomes "Id" followed
            ' by six spaces. That padding is trimmed only in the CREATE list.
            xListFields += (xDc.ColumnName + "           ").Substring(0, 8)
            xNewTable += "[" + ((xDc.ColumnName + "           ").Substring(0, 8)).Trim + "] " + GetFormato(xDc)
        Next
        Using connection As New OdbcConnection(xConn)
            Try
                xSQL = " CREATE TABLE " + xNameNewTbl + " ( " + xNewTable + " )"
                Using command As New OdbcCommand(xSQL, connection)
                    connection.Open()
                    ' Builds the path of the table's file from the connected folder. File.Delete
                    ' does not throw when the file is absent, so the old file is removed before
                    ' CREATE TABLE, which would otherwise fail on an existing table.
                    xNewFile = connection.Database & "" & xNameNewTbl & ".dbf"
                    System.IO.File.Delete(xNewFile)
                    command.ExecuteNonQuery()
                    connection.Close()
                End Using

                'Recorremos las filas para añadir los datos
                Dim xPosCampo As Short
                For Each xDR As DataRow In xDT.Rows
                    xSQL = "INSERT INTO " + xNameNewTbl + " ( " + xListFields + ") VALUES ( "
                    For xPosCampo = 0 To xDT.Columns.Count - 1
                        ' Number and Boolean values go in unquoted. Everything else, including
                        ' dates, becomes a quoted string with single quotes doubled, so O'Neil is
                        ' written as 'O''Neil'.
                        Select Case xDT.Columns.Item(xPosCampo).DataType.FullName
                            Case "System.Int64", "System.Int32", "System.Int16", "System.Int"
                                xSQL &= xDR(xPosCampo) & ","
                            Case "System.Decimal", "System.Double"
                                xSQL &= xDR(xPosCampo) & ","
                            Case "System.Boolean"
                                If xDR(xPosCampo) Then
                                    xSQL += "true,"
                                Else
                                    xSQL += "false,"
                                End If
                            Case Else
                                xSQL &= "'" & Replace(xDR(xPosCampo) & "", "'", "''") & "',"
                        End Select
                    Next
                    ' Removes the trailing comma left by the last value. For example, a row (5,
                    ' True, "Ana") yields "VALUES ( 5,true,'Ana')".
                    xSQL = xSQL.Trim(",") + ")"

                    Using command As New OdbcCommand(xSQL, connection)
                        connection.Open()
                        command.ExecuteNonQuery()
                        connection.Close()
                    End Using
                Next

            Catch ex As OdbcException

                connection.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Needs ConectarOdbc first. It selects by full file path, caches the result in DataTableDbf
    ''' and returns it. A missing file returns Nothing silently, and a failed fill returns Nothing
    ''' after a message.
    ''' </summary>
    Public Function LeerDBF() As DataTable
        If IO.File.Exists(xFileDbf) Then
            Try
                Dim da As New OdbcDataAdapter("SELECT * FROM " & xFileDbf, dbConn)
                Dim xDT As New DataTable
                da.Fill(xDT)
                DataTableDbf = xDT
                Return xDT
            Catch ex As Exception
                MessageBox.Show("Error al abrir la base de datos" & Environment.NewLine & ex.Message)
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' xSet and xWhere are inserted verbatim as SQL fragments against the open dbConn. ODBC errors
    ''' are ignored, and other errors show only the exception's source.
    ''' </summary>
    Public Sub UpdateDbf(ByVal xSet As String, ByVal xWhere As String)
        Dim xSQL As String

        xSQL = "UPDATE " + xFileDbf + " SET " + xSet + " WHERE " + xWhere

        Using command As New OdbcCommand(xSQL, dbConn)
            Try
                command.ExecuteNonQuery()

            Catch ex As OdbcException

            Catch ex As Exception
                MessageBox.Show(ex.Source, "Error en la generación del fichero")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Maps a column's .NET type to a dBase column type for CREATE TABLE, for example Int32 to
    ''' Integer and Boolean to Bit. Types that are not listed become Varchar(200). The leading space
    ''' separates the type from the bracketed field name.
    ''' </summary>
    Private Function GetFormato(ByVal xDC As DataColumn) As String
        Dim xFrm As String
        Select Case xDC.DataType.FullName
            Case "System.Int64", "System.Int32", "System.Int16", "System.Int"
                xFrm = " Integer"
            Case "System.Decimal", "System.Double"
                xFrm = " Double"
            Case "System.Boolean"
                xFrm = " Bit"
            Case "System.DateTime"
                xFrm = " DateTime "
            Case Else
                xFrm = " Varchar(200)"
        End Select
        Return xFrm
    End Function


End Class
