' Wraps FtpWebRequest calls against one FTP server. The constructor fixes the URL, credentials,
' port and transfer mode, and every request reads them from public fields. ReadFolders lists a
' directory with ListDirectoryDetails: it sends each folder row back into itself and each file row
' to GetFileFtp, which asks the server for the file's date and size, and so builds a tree of
' MyFTPFolders and MyFTPFiles. LoadTreeView hands that tree to LG, which mirrors it as
' MyFTPNodeTree nodes, while TakeFiles gives a flat, file-only listing. Upload, download, delete,
' create and rename report success as an empty string and failure as a message.
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Net

Public Class MyFTP

    ''' <summary>
    ''' One file entry of a listing, filled by GetFileFtp from a listing row plus two extra server
    ''' queries.
    ''' </summary>
    Public Class MyFTPFiles
        Public NameFile As String = ""      'Nombre del fichero
        Public Permiss As String = ""       'Permisos
        Public SizeBytes As Long = 0        'Size del fichero
        Public SizeKb As Double = 0         'Size kb del fichero
        ''' <summary>
        ''' Stays at the moment of construction unless the server's timestamp query succeeds.
        ''' </summary>
        Public DateFile As DateTime = Date.Now 'Fecha de modificaccion
        Public PathFile As String = ""      'URL del fichero (si lo llevara de cabecera)
    End Class

    ''' <summary>
    ''' One directory level; the Files and Folders arrays grow one slot at a time, and the two
    ''' counters give both their length and the next free index.
    ''' </summary>
    Public Class MyFTPFolders
        Public NameFolder As String = ""                'Nomre del folder
        Public PathFolder As String = ""                'Full Path del Folder
        Public NroFileds As Long = 0                    'Nro de ficheros de ese subfolder
        Public NroSubFolders As Long = 0                'Nro de subfolders que tiene el folder
        ''' <summary>
        ''' Stays Nothing while NroFileds is zero, so callers check the counter before looping.
        ''' </summary>
        Public Files() As MyFTPFiles = Nothing          'Lista de ficheros del folder actual
        Public Folders() As MyFTPFolders = Nothing      'Inforamcion subfolder (si tuviera)
    End Class

    ''' <summary>
    ''' Tree node that also carries the listing object it shows, so a selected node can be traced
    ''' back to its folder or file data.
    ''' </summary>
    Public Class MyFTPNodeTree
        Inherits System.Windows.Forms.TreeNode

        Public xIsFolder As Boolean = False     'Si es un folder. De lo contrario es File
        Public xObj As Object = Nothing         'Si es Folder es la propiedad MyFTPFolders. Si es file es la MyFTPFiles

    End Class

    ''' <summary>
    ''' Parses one non-folder listing row and returns its entry, or Nothing when either server query
    ''' fails; the caller then leaves that file out.
    ''' </summary>
    Private Function GetFileFtp(ByVal xParam As String, ByVal xPath As String) As MyFTPFiles
        Dim DataRta As New MyFTPFiles
        Dim iPrm1 As String = ""
        Dim iNameFile As String = ""
        Dim ivectorNames() As String = Nothing

        ' The first 36 characters are taken as the permissions-and-metadata block and the rest as
        ' the name part; a row shorter than 36 characters makes Substring throw, and that
        ' exception is not caught here but reaches the caller's handler.
        iPrm1 = xParam.Substring(0, 36).ToString.Trim
        iNameFile = xParam.Substring(36).ToString.Trim
        ivectorNames = iPrm1.Split(New Char() {" "c})
        DataRta.Permiss = ivectorNames(0)               'Permisos del fichero
        ivectorNames = iNameFile.Split(New Char() {" "c})
        ' Only the last space-separated token is kept, so for a name containing spaces only its
        ' last word survives.
        DataRta.NameFile = ivectorNames(ivectorNames.Length - 1).Trim  'Name File
        ' xPath is the listed directory's URL; for example, the root URL plus "docs/" and file
        ' "a.txt" gives that URL followed by "/a.txt".
        DataRta.PathFile = xPath & "/" & DataRta.NameFile & ""          'Full Path actual (Requerimos el fecha del fichero y size)

        'Get Date Modifiy y Size
        Try
            Dim iReq As FtpWebRequest = DirectCast(WebRequest.Create(New Uri(DataRta.PathFile)), FtpWebRequest)
            iReq.Credentials = New NetworkCredential(Me.xUserFTP, Me.xPassW)
            iReq.Method = WebRequestMethods.Ftp.GetDateTimestamp
            iReq.KeepAlive = False
            iReq.UseBinary = True
            iReq.UsePassive = Not Me.xConexionActiva
            Try
                Dim FF_u As FtpWebResponse = DirectCast(iReq.GetResponse, FtpWebResponse)
                DataRta.DateFile = FF_u.LastModified
                FF_u.Close()

                ' The second request, for the size, sets neither KeepAlive nor UsePassive, so it
                ' uses the library defaults rather than xConexionActiva.
                iReq = DirectCast(WebRequest.Create(New Uri(DataRta.PathFile)), System.Net.FtpWebRequest)
                iReq.Credentials = New NetworkCredential(Me.xUserFTP, Me.xPassW)
                iReq.Method = WebRequestMethods.Ftp.GetFileSize
                FF_u = DirectCast(iReq.GetResponse, FtpWebResponse)
                DataRta.SizeBytes = FF_u.ContentLength
                FF_u.Close()
                ' Plain division into a Double, for example 2048 bytes gives 2.0.
                DataRta.SizeKb = DataRta.SizeBytes / 1024
            Catch ex As Exception
                Return Nothing
            End Try
        Catch ex As Exception
            Return Nothing
        End Try
        Return DataRta
    End Function

    ''' <summary>
    ''' Walks a folder tree depth-first and adds child nodes under xFather: all subfolders first,
    ''' each followed at once by its own contents through recursion, then the folder's files.
    ''' </summary>
    Private Sub LG(ByVal vLF As MyFTPFolders, ByRef xFather As MyFTPNodeTree)

        'Es un folder! Inserta en el arbol
        Dim iNodo As MyFTPNodeTree
        ' The counter check is needed because Folders is Nothing when there are no subfolders, and
        ' For Each over Nothing throws.
        If vLF.NroSubFolders > 0 Then
            Dim ObjF As MyFTPFolders
            For Each ObjF In vLF.Folders

                iNodo = New MyFTPNodeTree
                ' Slashes are removed only from the displayed text; the full data stays reachable
                ' through xObj.
                iNodo.Text = ObjF.NameFolder.Replace("/", "")
                iNodo.xIsFolder = True
                iNodo.ForeColor = Color.Blue
                xFather.Nodes.Add(iNodo)
                iNodo.xObj = ObjF

                Call LG(ObjF, iNodo)

            Next
        End If
        If vLF.NroFileds > 0 Then
            Dim OBJFL As MyFTPFiles
            For Each OBJFL In vLF.Files

                iNodo = New MyFTPNodeTree
                iNodo.Text = OBJFL.NameFile
                iNodo.xIsFolder = False
                iNodo.ForeColor = Color.Green
                xFather.Nodes.Add(iNodo)
                iNodo.xObj = OBJFL

            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses a timestamp query as an existence probe. Any failure, such as a missing file, bad
    ''' credentials or no connection, shows a message box and returns False.
    ''' </summary>
    Private Function ExistFileFTP(ByVal xPathFtpFile As String) As Boolean
        Try
            Dim req As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(New Uri(xPathFtpFile)), System.Net.FtpWebRequest)
            req.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
            req.Method = System.Net.WebRequestMethods.Ftp.GetDateTimestamp
            ' xConexionActiva True means active mode, hence the negation; every request in the
            ' class follows this rule.
            req.UsePassive = Not Me.xConexionActiva

            Dim Sel_FF_uu As System.Net.FtpWebResponse = DirectCast(req.GetResponse, System.Net.FtpWebResponse)
            Sel_FF_uu.Close()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

#Region "Private Vars FTP"
    Public xUrlOrIP As String = ""          'Url del servidor Ftp
    ''' <summary>
    ''' Used only by the TCP check in CompruebaConexionFTP; the FTP request URLs are built from
    ''' xUrlOrIP alone.
    ''' </summary>
    Public xPort As String = ""
    Public xUserFTP As String = ""          'User Ftp
    Public xPassW As String = ""            'Pass Ftp
    ''' <summary>
    ''' Set by ReadFolders and TakeFiles; holds the last caught exception's message, or is cleared
    ''' when ReadFolders finishes.
    ''' </summary>
    Public xLastErr As String = ""
    Public xConexionActiva As Boolean = True
#End Region

#Region "Constructores"
    Public Sub New(ByVal UrlOrIP As String, ByVal UserFTP As String, ByVal PassW As String, Optional Activa As Boolean = True, Optional ByVal Port As String = "21")
        ' The test is case-sensitive, and an argument shorter than six characters makes Substring
        ' throw.
        If UrlOrIP.Substring(0, 6) = "ftp://" Then
            xUrlOrIP = UrlOrIP.Trim
        Else
            xUrlOrIP = "ftp://" & UrlOrIP.Trim
        End If
        xPort = Port.Trim
        xUserFTP = UserFTP.Trim
        xPassW = PassW.Trim
        xConexionActiva = Activa
    End Sub
#End Region

#Region "Parte Publica"

    ''' <summary>
    ''' Returns the folder tree under FromFolder, or Nothing when there is no URL or the listing
    ''' fails, with the message in xLastErr. Each subfolder costs a further listing, and each file
    ''' costs two more server requests.
    ''' </summary>
    Public Function ReadFolders(ByVal FromFolder As String) As MyFTPFolders

        If Me.xUrlOrIP.Trim = "" Then
            Return Nothing
        End If

        Try
            Dim Rta1 As New MyFTPFolders
            'Raiz del Folder. Si se va a cargar un subfolder, se marca directamentel el path completo
            'Basicamente se ponen en el fichero de configuracion las direcciones de los ficheros con su respecto folder y ftp
            'y en estos solo se cita el nombre del fichero, por tanto debemos crear las rutas alternativas.

            Dim PathF As String = xUrlOrIP
            If FromFolder.Trim <> "" Then
                ' Adds a trailing slash and collapses any doubled one, so both "docs" and "docs/"
                ' become "docs/", which is then appended to xUrlOrIP with no separator added.
                FromFolder = FromFolder + "/"                   'Voy a agregar un subfolder
                FromFolder = FromFolder.Replace("//", "/").Trim   'Genera la ruta completa (+ el folder actual)
                PathF += FromFolder                             'subfolder
            End If

            Dim reqFTP As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(PathF)
            reqFTP.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
            reqFTP.KeepAlive = False
            reqFTP.UseBinary = True
            reqFTP.UsePassive = Not Me.xConexionActiva
            reqFTP.Method = System.Net.WebRequestMethods.Ftp.ListDirectoryDetails
            Dim stReader As New StreamReader(reqFTP.GetResponse.GetResponseStream())
            Dim xls As String = stReader.ReadToEnd
            stReader.Close()

            ' CChar keeps only the first character of Environment.NewLine, so on Windows the rows
            ' split on CR, and the leftover LF at each row's start is removed by the Trim below.
            Dim xRlist() As String = xls.Split(CChar(Environment.NewLine))
            Dim rta As String = ""
            Dim [iN]() As String = Nothing
            Dim folder As String = ""
            Dim X_File As MyFTPFiles = Nothing
            Dim X_Folder As MyFTPFolders = Nothing
            Rta1.NameFolder = FromFolder
            Rta1.PathFolder = PathF      'PathFolder
            Dim p2 As String = ""

            '10-08-2022 22:09    <DIR>          procesos
            For Each row In xRlist

                row = row.Trim
                If row.Trim <> "" Then
                    ' Rows beginning with "d", or DOS rows holding "<DIR>", count as folders. Every
                    ' other non-empty row goes to GetFileFtp.
                    If row.Substring(0, 1).ToLower = "d" OrElse row.Contains("<DIR>") Then
                        [iN] = row.Split(New Char() {" "c})
                        ' The folder name is the last space-separated token; in a DOS row this is
                        ' the text after the size or <DIR> column.
                        p2 = [iN]([iN].Length - 1).Trim
                        folder = p2

                        If FromFolder.Trim <> "" Then
                            ' Builds the subfolder path relative to the root, for example "docs/"
                            ' plus "img" gives "docs/img", which the recursive call turns into
                            ' "docs/img/".
                            p2 = FromFolder.Trim & p2
                        End If
                        ' A subfolder whose listing fails comes back as Nothing and is skipped.
                        ' The error it wrote to xLastErr is later cleared by this call when it
                        ' finishes without error.
                        X_Folder = Me.ReadFolders(p2)

                        'Leer Subfolder
                        If X_Folder IsNot Nothing Then
                            X_Folder.NameFolder = folder
                            X_Folder.PathFolder = p2 & "/"
                            ' Grows the array by one and uses the old count as the new index: with
                            ' a count of 0, the array gets one slot, the entry goes to index 0,
                            ' and the count becomes 1.
                            ReDim Preserve Rta1.Folders(Rta1.NroSubFolders)
                            Rta1.Folders(Rta1.NroSubFolders) = X_Folder
                            Rta1.NroSubFolders = Rta1.NroSubFolders + 1
                        End If
                    Else
                        'Leer ficheros
                        X_File = Me.GetFileFtp(row, PathF)
                        If X_File IsNot Nothing Then
                            ReDim Preserve Rta1.Files(Rta1.NroFileds)
                            Rta1.Files(Rta1.NroFileds) = X_File
                            Rta1.NroFileds = Rta1.NroFileds + 1
                        End If
                    End If
                End If
            Next
            xLastErr = ""
            ' Only this top-level result is returned; NameFolder and PathFolder of nested levels
            ' were overwritten above with the short name and the relative path.
            ReadFolders = Rta1
        Catch ex As Exception
            xLastErr = ex.Message
            ReadFolders = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a "Root" node and the whole tree to xTree only when ReadFolders succeeds; existing
    ''' nodes are not cleared, so repeated calls stack more roots.
    ''' </summary>
    Public Sub LoadTreeView(ByVal FromFolder As String, ByRef xTree As TreeView)
        Dim Lf As MyFTPFolders = Nothing
        Lf = Me.ReadFolders(FromFolder)
        If Lf IsNot Nothing Then
            Dim iNodo As New MyFTPNodeTree
            iNodo.Text = "Root"
            iNodo.xIsFolder = True
            iNodo.ForeColor = Color.Red
            xTree.Nodes.Add(iNodo)
            Call LG(Lf, iNodo)
        End If

        'Crear el nodo raiz
        'Agregar nodo a la estrucura
        'Agregar los ficheros

    End Sub

    ''' <summary>
    ''' The remote target is xFolder joined to xNameFile with no separator, so xFolder must already
    ''' end in a slash. The whole local file is read into memory before sending.
    ''' </summary>
    Public Function UploadFile(ByVal xPathFileLocal As String, ByVal xNameFile As String, Optional ByVal xFolder As String = "") As String
        'Subida de Ficheros. El sistema toma el fichero y lo sube a remoto
        If File.Exists(xPathFileLocal) Then
            Dim FullPathFile As String = Me.xUrlOrIP
            If xFolder.Trim = "" Then
                ' The default is the server root URL given to the constructor.
                xFolder = xUrlOrIP
            End If
            FullPathFile = xFolder & xNameFile

            Dim request As FtpWebRequest = CType(WebRequest.Create(FullPathFile), FtpWebRequest)
            request.Credentials = New NetworkCredential(Me.xUserFTP, Me.xPassW)
            request.Method = WebRequestMethods.Ftp.UploadFile

            Dim bFile() As Byte = File.ReadAllBytes(xPathFileLocal)
            request.KeepAlive = False
            request.UseBinary = True
            request.UsePassive = Not Me.xConexionActiva
            Try
                Dim stream As Stream = request.GetRequestStream()
                stream.Write(bFile, 0, bFile.Length)
                stream.Close()
                stream.Dispose()
                ' An empty string means success; failures come back prefixed with "Err, ".
                UploadFile = ""
            Catch ex As Exception
                UploadFile = "Err, " & ex.Message
            End Try
        Else
            Return "El fichero no existe"
        End If

    End Function

    ''' <summary>
    ''' Two server round trips: an existence probe through ExistFileFTP, which may show a message
    ''' box, then the delete.
    ''' </summary>
    Public Function DeleteFileFTP(ByVal xPathFtpFile As String) As String
        If ExistFileFTP(xPathFtpFile) = True Then
            Dim req As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(New Uri(xPathFtpFile)), System.Net.FtpWebRequest)
            req.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
            req.Method = System.Net.WebRequestMethods.Ftp.DeleteFile
            req.UsePassive = Not Me.xConexionActiva
            Try
                Dim Sel_FF_u As System.Net.FtpWebResponse = DirectCast(req.GetResponse, System.Net.FtpWebResponse)
                Sel_FF_u.Close()
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return "No existe fichero"
        End If

    End Function

    ''' <summary>
    ''' The new directory is xFolder followed directly by xNameNewDir, for example the root URL plus
    ''' "new"; xFolder must be an absolute FTP URL ending in a slash for the Uri to be valid.
    ''' </summary>
    Public Function CreateFTPDirectory(ByVal xNameNewDir As String, Optional ByVal xFolder As String = "") As String
        If xFolder.Trim = "" Then xFolder = xUrlOrIP
        xFolder += xNameNewDir
        Dim req As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(New Uri(xFolder)), System.Net.FtpWebRequest)
        req.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
        req.Method = System.Net.WebRequestMethods.Ftp.MakeDirectory
        req.UsePassive = Not Me.xConexionActiva
        Try
            Dim Sel_FF_u As System.Net.FtpWebResponse = DirectCast(req.GetResponse, System.Net.FtpWebResponse)
            Sel_FF_u.Close()
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An empty argument is refused before any request; otherwise xFolderFTP must be a full FTP
    ''' URL.
    ''' </summary>
    Public Function DeleteFTPDirectory(ByVal xFolderFTP As String) As String
        If xFolderFTP.Trim = "" Then
            Return "No es posible borrar el Root"
        End If
        Dim req As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(New Uri(xFolderFTP)), System.Net.FtpWebRequest)
        req.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
        req.Method = System.Net.WebRequestMethods.Ftp.RemoveDirectory
        req.UsePassive = Not Me.xConexionActiva
        Try
            Dim Sel_FF_u As System.Net.FtpWebResponse = DirectCast(req.GetResponse, System.Net.FtpWebResponse)
            Sel_FF_u.Close()
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' xFolderOri is a full URL, while xFolderNew goes into RenameTo unchanged and is interpreted
    ''' by the server.
    ''' </summary>
    Public Function RenameFTPDirectory(ByVal xFolderOri As String, ByVal xFolderNew As String) As String
        If xFolderOri.Trim = "" Then
            Return "No es posible renombrar el Root"
        End If
        Dim reqFTP As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(New Uri(xFolderOri))
        reqFTP.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
        reqFTP.Method = System.Net.WebRequestMethods.Ftp.Rename
        reqFTP.RenameTo = xFolderNew
        reqFTP.UseBinary = True
        reqFTP.UsePassive = Not Me.xConexionActiva
        Try
            Dim Sel_FF_u As System.Net.FtpWebResponse = DirectCast(reqFTP.GetResponse, System.Net.FtpWebResponse)
            Sel_FF_u.Close()
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on success or a message starting with "Err, ". The local directory
    ''' is checked first, then the remote file, through a separate probe request.
    ''' </summary>
    Public Function DownloadFile(ByVal xPathLocal As String, ByVal xNameFile As String, Optional ByVal xFolder As String = "") As String
        If Directory.Exists(xPathLocal) Then
            Dim PathF As String = Me.xUrlOrIP
            If xFolder.Trim = "" Then
                xFolder = xUrlOrIP
            End If
            ' Unlike UploadFile, a slash is inserted here, so a folder already ending in a slash
            ' gives a double slash in the URL.
            PathF = xFolder & "/" & xNameFile
            'Crear la estructura de solicitud
            Dim request As FtpWebRequest = CType(WebRequest.Create(PathF), FtpWebRequest)
            request.Credentials = New NetworkCredential(Me.xUserFTP, Me.xPassW)
            request.Method = WebRequestMethods.Ftp.DownloadFile
            If ExistFileFTP(PathF) Then
                request.KeepAlive = False
                request.UseBinary = True
                request.UsePassive = Not Me.xConexionActiva
                ' Only the file-name part of xNameFile is used locally, and FileMode.Create
                ' overwrites any existing file with that name.
                Dim ffl As String = Path.Combine(xPathLocal, Path.GetFileName(xNameFile))
                Dim writeFL As New FileStream(ffl, FileMode.Create)
                Dim reqStreamFL As Stream = request.GetResponse.GetResponseStream
                Try
                    reqStreamFL.CopyTo(writeFL)
                    writeFL.Close()
                    reqStreamFL.Close()
                    Return ""
                Catch ex As Exception
                    writeFL.Close()
                    reqStreamFL.Close()
                    DownloadFile = "Err, " & ex.Message
                End Try
            Else
                Return "Err, No existe el fichero en el servidor FTP"
            End If
        Else
            Return "Err, El directorio local no existe"
        End If
    End Function

    ''' <summary>
    ''' Tests only that a TCP connection to the host and xPort can be opened; credentials are not
    ''' checked.
    ''' </summary>
    Public Function CompruebaConexionFTP() As Boolean
        Dim client As System.Net.Sockets.TcpClient = New System.Net.Sockets.TcpClient()
        Try
            Dim xUrlOrIPreal As String
            ' Removes the scheme without regard to case, and any port or path after the host, so
            ' the host name can go to TcpClient. A non-numeric xPort or any connect failure ends in
            ' False.
            If Me.xUrlOrIP.Substring(0, 6).ToLower = "ftp://" Then
                xUrlOrIPreal = Me.xUrlOrIP.Substring(6).Split(":"c, "/"c)(0)
            Else
                xUrlOrIPreal = Me.xUrlOrIP
            End If
            client.Connect(xUrlOrIPreal, CInt(Me.xPort))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the login by building the full tree into a discarded TreeView; a node is added only
    ''' when ReadFolders succeeds, so the count tells success. The cost grows with the size of the
    ''' whole remote tree.
    ''' </summary>
    Public Function CompruebaUserFTP() As Boolean
        Try
            If CompruebaConexionFTP() Then
                Dim xT As New TreeView
                Call LoadTreeView("", xT)
                If xT.Nodes.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills FileRta with the files directly in FromFolder, without recursion. On error, FileRta
    ''' becomes Nothing and the message goes to xLastErr.
    ''' </summary>
    Public Sub TakeFiles(ByVal FromFolder As String, ByRef FileRta() As MyFTPFiles)
        'This function only takes fileds
        If Me.xUrlOrIP.Trim = "" Then
            FileRta = Nothing
            Exit Sub
        End If
        Try
            Dim Rta1 As New MyFTPFolders

            'Raiz del Folder. Si se va a cargar un subfolder, se marca directamentel el path completo
            'Basicamente se ponen en el fichero de configuracion las direcciones de los ficheros con su respecto folder y ftp
            'y en estos solo se cita el nombre del fichero, por tanto debemos crear las rutas alternativas.

            Dim PathF As String = xUrlOrIP
            If FromFolder.Trim <> "" Then
                ' Unlike ReadFolders, no trailing slash is added, so FromFolder must supply its
                ' own.
                FromFolder = FromFolder.Replace("//", "/").Trim   'Genera la ruta completa (+ el folder actual)
                PathF += FromFolder                             'subfolder
            End If

            Dim reqFTP As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(PathF)
            reqFTP.Credentials = New System.Net.NetworkCredential(Me.xUserFTP, Me.xPassW)
            reqFTP.KeepAlive = False
            reqFTP.UseBinary = True
            reqFTP.UsePassive = Not Me.xConexionActiva
            reqFTP.Method = System.Net.WebRequestMethods.Ftp.ListDirectoryDetails
            Dim stReader As New StreamReader(reqFTP.GetResponse.GetResponseStream())
            Dim xls As String = stReader.ReadToEnd
            stReader.Close()

            Dim xRlist() As String = xls.Split(CChar(Environment.NewLine))
            Dim X_File As MyFTPFiles = Nothing
            Rta1.NameFolder = FromFolder
            Rta1.PathFolder = PathF      'PathFolder
            Dim folder As String = ""
            Dim idx As Short = 0

            '10-08-2022 22:09    <DIR>          procesos
            For Each row In xRlist
                If FileRta Is Nothing Then
                    ' When the caller passes Nothing, the array is sized to the number of rows,
                    ' which covers every possible file; an array passed in keeps its own size.
                    ReDim Preserve FileRta(xRlist.Length - 1)
                End If
                row = row.Trim
                If row.Trim <> "" Then
                    ' A file row starts with "-", "r", "w" or "x" but not "d"; DOS-style rows
                    ' start with a digit and so are never taken as files here.
                    If row.Substring(0, 1).ToLower <> "d" And (row.Substring(0, 1).ToLower.Contains("-") Or row.Substring(0, 1).ToLower.Contains("x") Or row.Substring(0, 1).ToLower.Contains("r") Or row.Substring(0, 1).ToLower.Contains("w")) Then
                        'Leer ficheros
                        X_File = Me.GetFileFtp(row, PathF)
                        If X_File IsNot Nothing Then
                            ReDim Preserve Rta1.Files(Rta1.NroFileds)
                            Rta1.Files(Rta1.NroFileds) = X_File
                            Rta1.NroFileds = Rta1.NroFileds + 1
                            FileRta(idx) = X_File
                            idx += 1S
                        End If
                    End If
                End If
            Next
            ' Trims to the files actually found, for example 5 rows and 3 files give indexes 0 to
            ' 2; with no files the bound is -1, which gives an empty array.
            ReDim Preserve FileRta(idx - 1)
        Catch ex As Exception
            xLastErr = ex.Message
            FileRta = Nothing
        End Try
    End Sub
#End Region

End Class
