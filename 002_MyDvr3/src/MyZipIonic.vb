Imports System.IO
Imports Ionic.Zip
Imports Ionic.Zlib

Public Class MyZipIonic
    Private xNombreFicheroZip As String
    Private xPswFichero As String = Nothing
    Private xSizeFichero As Integer = 0
    Private xCompresionFichero As Short = 11
    'xCompresionFichero:	Especifica el nivel de compresión a usar cuando se comprimen archivos con esta entrada.
    Private oZ As ZipFile

    ''' <summary>
    ''' The values equal ExtractExistingFileAction members, so a TExtratZip can be passed straight
    ''' to Extract.
    ''' </summary>
    Public Enum TExtratZip
        NOSobreescribe = ExtractExistingFileAction.DoNotOverwrite
        Sobreescribe = ExtractExistingFileAction.OverwriteSilently
    End Enum


    'Evento que se lanza antes de añadir ficheros al ZIP.
    '(nF)=Total de Ficheros en el ZIP.
    Public Event Comprimiendo(nF As Integer)

    'Evento que se lanza en el momento de empezar a guardar el fichero ZIP.
    '(xf)=Nombre del Fichero a CREAR. (x)=Total de Ficheros en el ZIP.
    Public Event InicioGuardado(xf As String, x As Integer)

    'Evento que se lanza al terminar de crear el fichero ZIP.
    '(xf)=Nombre del Fichero a CREAR. (x)=Total de Ficheros en el ZIP.
    Public Event FinalGuardado(xf As String, x As Integer)

    'Evento que se lanza por cada file que se va extraendo del Fichero ZIP.
    Public Event Descomprimiendo()

    ''' <summary>
    ''' Crear Objeto para manipula ficheros y carpetas en Ficheros ZIP
    ''' </summary>
    ''' <param name="xNFZ">Nombre y ruta del Fichero para guardar el zip</param>
    ''' <remarks></remarks>
    Public Sub New(xNFZ As String)
        oZ = New ZipFile(xNFZ)
        _NameFileZip = xNFZ
        oZ.Name = _NameFileZip
    End Sub

    ''' <summary>
    ''' Añade Ficheros Indicado que quieras Comprimir. El nombre del fichero interior en el zip saldrá sin rutas, solo el nombre de fichero con extensión
    ''' </summary>
    ''' <param name="xNF">Lista del Nombre de Fichero a Añadir.</param>
    ''' <remarks></remarks>
    Public Function añadeEnZip(xNF As List(Of String)) As String
        Try
            Using oZ
                ' These overloads only build new archives, so an existing file on disk is refused.
                ' Errors come back as the return value, and "" means success.
                If File.Exists(oZ.Name) Then
                    Throw New Exception("Ya existe el fichero: " & oZ.Name)
                End If
                ' Reports the entry count before this call adds anything.
                RaiseEvent Comprimiendo(_NumFiles)

                For i = 0 To xNF.Count - 1
                    ' Level and password are set before each AddItem because the archive applies
                    ' them to entries as they are added.
                    oZ.CompressionLevel = IndicaCompresion()
                    oZ.Password = _PasswordFile
                    ' "" puts the entry at the archive's root, under its bare file name.
                    oZ.AddItem(xNF(i).ToString.Trim, "")
                Next

                Return ""
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Añade Ficheros Indicado que quieras Comprimir.
    ''' </summary>
    ''' <param name="xNF">Nombre de la Ruta-Fichero a Añadir. Puede ser varios ficheros pasados en una List(of String). El Fichero dentro del zip respetará el FileName.</param>
    ''' <param name="xD">Aquí se puede Indicar Los directorios dentro del zip a buscar los ficheros. Si lo dejas vacío, el fichero buscado se almacenará en la Rita del mismo fichero a comprimir.</param>
    ''' <remarks></remarks>
    Public Function añadeEnZip(xNF As List(Of String), xD As String) As String
        Try
            Using oZ
                If File.Exists(oZ.Name) Then
                    Throw New Exception("Ya existe el fichero: " & oZ.Name)
                End If
                RaiseEvent Comprimiendo(_NumFiles)

                For i = 0 To xNF.Count - 1
                    oZ.CompressionLevel = IndicaCompresion()
                    oZ.Password = _PasswordFile
                    oZ.AddItem(xNF(i).ToString.Trim, xD)
                Next

                Return ""
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Añadir a un Fichero ZIP
    ''' </summary>
    ''' <param name="xD">Directorio que se va añadir al ZIP</param>
    ''' <param name="xNInZip">Nombre que tendrá dentro del zip el fichero. si se deja vacio, saldrá el nombre del fichero dentro de la ruta del fichero buscado</param>
    ''' <remarks></remarks>
    Public Function añadeEnZip(xD As String, Optional xNInZip As String = "") As String
        Try
            Using oZ
                If System.IO.File.Exists(oZ.Name) Then
                    Throw New Exception("Ya existe el fichero: " & oZ.Name)
                End If

                ' With no name given, the directory is stored in the archive under its own path.
                If xNInZip = "" Then xNInZip = xD
                RaiseEvent Comprimiendo(_NumFiles)
                oZ.CompressionLevel = IndicaCompresion()
                oZ.Password = _PasswordFile
                oZ.AddDirectory(xD, xNInZip)
                Return ""
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Sub salvarFile()
        If Path.GetExtension(_NameFileZip).Substring(1) <> "zip" Then
        End If
        Try
            Using oZ
                oZ.CompressionLevel = IndicaCompresion()
                If oZ.Name Is Nothing Then
                    Throw New Exception("No existe nombre de para guardar el fichero de compresión.")
                End If
                RaiseEvent InicioGuardado(oZ.Name, oZ.Count)
                ' FinalGuardado fires only after Save returns. A failed save reaches the caller
                ' as its exception, without FinalGuardado.
                oZ.Save()
                RaiseEvent FinalGuardado(oZ.Name, oZ.Count)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Guardar el Fichero comprimido. Además permite la creación de un Ejecutable autodescomprimible.
    ''' </summary>
    ''' <param name="xNFZ">Nombre del fichero comprimido. Puede ser un Fichero ZIP o un Fichero AUTOEXTRAIBLE con el sufijo EXE</param>
    ''' <param name="creaAutoExe">Indica sí se desea crear un file AutoExtraible. Por defecto es No</param>
    ''' <remarks></remarks>
    Public Sub salvarFile(xNFZ As String, Optional creaAutoExe As Boolean = False)
        ' The file is saved under xNFZ (the setter also renames oZ).
        _NameFileZip = xNFZ
        'Si al enviar un nombre de fichero zip para generar un EXE, ha enviado una extensión que no sea .EXE le cambiamos el sufijo y lo ponemos EXE
        If Path.GetExtension(xNFZ).Substring(1) <> "exe" And creaAutoExe Then
            ' Assumes a dot plus a three-letter extension: "C:\a\b.zip" becomes "C:\a\b" and then
            ' "C:\a\b.exe". The property setter also renames oZ, so the events report the .exe
            ' name.
            _NameFileZip = _NameFileZip.Substring(0, _NameFileZip.Length - 4)
            _NameFileZip = Path.GetDirectoryName(_NameFileZip) & "\" & Path.GetFileName(_NameFileZip) & ".exe"
        End If
        Try
            Using oZ
                ' A plain ZIP is saved under _NameFileZip, which is now xNFZ.
                If creaAutoExe = False Then salvarFile() : Exit Sub
                RaiseEvent InicioGuardado(oZ.Name, oZ.Count)
                oZ.SaveSelfExtractor(_NameFileZip, SelfExtractorFlavor.WinFormsApplication)
                RaiseEvent FinalGuardado(oZ.Name, oZ.Count)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Eliminar ficheros o Carpeta dentro del ZIP
    ''' </summary>
    ''' <param name="xNF">Lista de Entradas que se quieran Eliminar.</param>
    ''' <remarks></remarks>
    Public Function eliminadeFichero(xNF As List(Of String)) As String
        Dim oE As ZipEntry
        Try
            Using oZ
                ' Matching is an exact, case-sensitive comparison with the entry name as stored in
                ' the archive.
                Dim ListBorrar As New List(Of ZipEntry)
                For Each oE In oZ.Entries
                    If xNF.Contains(oE.FileName) Then
                        ListBorrar.Add(oE)
                    End If
                Next
                ''Ojo con usar el enumerador ( dentro del forEach ) sobre la colección oZ que está siendo modificada
                For Each oE In ListBorrar
                    oZ.RemoveEntry(oE)
                Next
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Actualización de ficheros dentro del ZIP. 
    ''' </summary>
    ''' <param name="xNF">La Ruta-Fichero que se va actualizar. Si es varios poner varias rutas.</param>
    ''' <remarks></remarks>
    Public Function actualizadeFichero(xNF As List(Of String)) As String
        Dim oE As ZipEntry
        Try
            Dim ListBorrar As New List(Of ZipEntry)
            For Each oE In oZ.Entries
                'Se modifica el fichero Interno del zip si este existe y su fecha se ha modificado
                If xNF.Contains(oE.FileName) AndAlso oE.LastModified < Date.Now Then
                    ListBorrar.Add(oE)
                End If
            Next
            For Each oE In ListBorrar
                'AÑADIMOS EL FICHERO ACTUALIZADO
                oZ.UpdateFiles(New List(Of String)({oE.FileName}), Path.GetDirectoryName(oE.FileName))
            Next
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Descomprimir el Fichero ZIP actual en la carpeta que se indique.
    ''' </summary>
    ''' <param name="xExtratRuta">String con la ruta donde se extraerán los ficheros</param>
    ''' <returns>String con el mensaje de error</returns>
    Public Function descomprimir(tModo As TExtratZip, xExtratRuta As String) As String
        ' Raised once here and again for each entry, so an archive of 3 entries produces 4 events.
        RaiseEvent Descomprimiendo()
        Try 'Si el file a extraer existe lanza EXCEPTION
            If Not File.Exists(oZ.Name) Then
                Throw New Exception("No existe el fichero a descromprimir")
            End If

            ' The archive is read back from disk, so only what was saved under oZ.Name is
            ' extracted, not entries held unsaved in oZ.
            Using z1 As ZipFile = ZipFile.Read(oZ.Name)
                Dim ee As ZipEntry
                For Each ee In z1
                    RaiseEvent Descomprimiendo()
                    ' The check runs per entry inside the loop, so entries before the first
                    ' rejected one are already written when the exception stops extraction.
                    If Not RutaDentroDe(xExtratRuta, ee.FileName) Then
                        Throw New Exception("Entrada no válida en el fichero: " & ee.FileName)
                    End If
                    ' The tModo overwrite choice reaches encrypted and unencrypted entries alike.
                    If ee.UsesEncryption Then
                        ee.ExtractWithPassword(xExtratRuta, tModo, _PasswordFile)
                    Else
                        ee.Extract(xExtratRuta, tModo)
                    End If
                Next
            End Using
            Return ""
        Catch Ex As Exception
            Return Ex.Message()
        End Try
    End Function

    ''' <summary>
    ''' Extraer ficheros de un ZIP.
    ''' </summary>
    ''' <param name="xNF">Lista con los nombre de ficheros.</param>
    ''' <param name="xExtratRuta">Ruta donde se extraerá los ficheros</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function extraeFile(xNF As List(Of String), tModo As TExtratZip, xExtratRuta As String) As String
        RaiseEvent Descomprimiendo()
        Try 'Si el file a extraer existe lanza EXCEPTION
            If Not File.Exists(oZ.Name) Then
                Throw New Exception("No existe el fichero a descromprimir")
            End If

            Using oZR As ZipFile = ZipFile.Read(oZ.Name)
                ' The reader password is set only when one was given; a Nothing password leaves
                ' the reader as read.
                If xPswFichero IsNot Nothing Then oZR.Password = xPswFichero

                For Each lExr In oZR
                    ' Only the entries named in xNF are extracted.
                    If Not xNF.Contains(lExr.FileName) Then Continue For
                    RaiseEvent Descomprimiendo()
                    If Not RutaDentroDe(xExtratRuta, lExr.FileName) Then
                        Throw New Exception("Entrada no válida en el fichero: " & lExr.FileName)
                    End If
                    If lExr.UsesEncryption Then
                        lExr.Password = xPswFichero
                        lExr.ExtractWithPassword(xExtratRuta, tModo, _PasswordFile)
                    Else
                        lExr.Extract(xExtratRuta, tModo)
                    End If
                Next
            End Using
            Return ""
        Catch Ex As Exception
            Return Ex.Message()
        End Try
    End Function

    ''' <summary>
    ''' True only when the entry, resolved against the base folder, stays inside it. For example,
    ''' with base "C:\out", entry "..\x.txt" resolves to "C:\x.txt" and is rejected. An empty base
    ''' means the current directory.
    ''' </summary>
    Private Function RutaDentroDe(xBase As String, xEntrada As String) As Boolean
        Dim xRaiz As String = If(String.IsNullOrEmpty(xBase), Directory.GetCurrentDirectory(), Path.GetFullPath(xBase))
        ' Trim, then add exactly one separator. Both "C:\out" and "C:\out\" become "C:\out\", so
        ' "C:\outros\a" cannot pass the prefix test.
        xRaiz = xRaiz.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' Path.Combine returns a rooted entry name unchanged, so an absolute entry is judged on
        ' its own path. GetFullPath resolves ".." segments before the comparison.
        Dim xDestino As String = Path.GetFullPath(Path.Combine(xRaiz, xEntrada))
        ' Case is ignored because Windows paths compare that way.
        Return xDestino.StartsWith(xRaiz, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function IndicaCompresion() As CompressionLevel
        ' -1 and 1 both give BestSpeed, and 9 and 10 both give BestCompression. 11 (the field's
        ' initial value) and anything outside -1..10 give Default.
        Select Case xCompresionFichero
            Case -1 : Return CompressionLevel.BestSpeed  'Indica que utilizará el nivel de compresión 1.
            Case 0 : Return CompressionLevel.None  'No compress en absoluto: utilice esto para los archivos ya comprimidos que agrega.
            Case 1 : Return CompressionLevel.BestSpeed  'El mejor esfuerzo en la compresión (velocidad óptima, la compresión más pobre), agregue archivos más grandes a rápido.
            ' Levels 2 to 8 are returned as their number, relying on the enum values matching
            ' them. This implicit Short-to-enum conversion needs Option Strict Off.
            Case 2 To 8 : Return xCompresionFichero
            Case 9 : Return CompressionLevel.BestCompression 'Empeño por ahorrar el máximo de espacio al agregar archivos. 
            Case 10 : Return CompressionLevel.BestCompression  'La máxima compresión más 70 segundos cada Mg
            Case Else : Return CompressionLevel.Default  'Opción por DEFECTO 
        End Select
    End Function

    ''' <summary>
    ''' Nombre del FICHERO ZIP a con la Ruta del mismo
    ''' </summary>
    ''' <returns>Nombre y Ruta del Fichero ZIP</returns>
    ''' <remarks></remarks>
    Public Property _NameFileZip As String
        Get
            Return xNombreFicheroZip
        End Get
        Set(value As String)
            xNombreFicheroZip = value
            ' Keeps oZ.Name in step with the field. Saving writes to oZ.Name, and both extract
            ' methods read the archive from it.
            oZ.Name = xNombreFicheroZip
        End Set
    End Property

    ''' <summary>
    ''' Indicar la Password para encriptar el Fichero ZIP
    ''' </summary>
    ''' <value>Nueva Psw para el Fichero Zip Se puede dejar vacío para anular la nueva password.</value>
    ''' <remarks></remarks>
    Public Property _PasswordFile As String
        Get
            Return xPswFichero
        End Get
        Set(value As String)
            xPswFichero = value
            ' Trim is called here, so value must not be Nothing. A blank value clears the archive
            ' password, yet the getter still returns the blank string.
            If xPswFichero.Trim.Length = 0 Then
                oZ.Password = Nothing
            Else
                oZ.Password = xPswFichero
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tamaño del Fichero Partido. 
    ''' </summary>
    ''' <value>Número de Bytes de cada fichero. Si es 0 no se parte el fichero.</value>
    ''' <remarks>El maximo Tamaño es 1.610.612.736.Bytes (que es igual a 1,5GB). </remarks>
    Public Property _SizeFile As Integer
        Get
            Return xSizeFichero
        End Get
        Set(value As Integer)
            xSizeFichero = value
            ' &H60000000 = 1,610,612,736 bytes = 1.5 × 1024³. Sizes at or above it, or at zero and
            ' below, set segment size 0, which means no splitting. The getter still returns the
            ' raw value.
            Dim maxSize As Integer = &H60000000
            If xSizeFichero <= 0 Or value >= maxSize Then
                oZ.MaxOutputSegmentSize = 0
            Else
                oZ.MaxOutputSegmentSize = xSizeFichero
            End If
        End Set
    End Property

    ''' <summary>
    ''' Retorna el total de ficheros existentes en el fichero ZIp actual
    ''' </summary>
    ''' <value>ReadOnly</value>
    ''' <returns>Integer con el número de ficheros</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property _NumFiles As Integer
        Get
            ' Counts entries held in oZ, including those added but not yet saved.
            Return oZ.Count
        End Get
    End Property

    ''' <summary>
    ''' Valores para el Nivel de Compresión. Por Defecto es 6
    ''' 0-> Sin Compresión.
    ''' 1-> Máxima Velocidad.
    ''' 9-> Mejor Compresión.
    ''' -1 -> Máxima Velocidad. 
    ''' </summary>
    ''' <value>Nivel de compresión indicado</value>
    ''' <returns>Devuelve el nivel de compresión actual</returns>
    ''' <remarks></remarks>
    Public Property _NivelCompresion As Short
        Get
            Return xCompresionFichero
        End Get
        Set(value As Short)
            ' There is no range check here; IndicaCompresion maps out-of-range values to Default.
            xCompresionFichero = value
        End Set
    End Property
End Class
