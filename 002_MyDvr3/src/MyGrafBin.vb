' Loads the pictures of one zip archive from the res folder beside the application into an
' in-memory dictionary, keyed by lowercase file name without extension. The archive is chosen by
' the TypeGrafBin value given to the constructor. The constructor sets the path and calls LoadLib,
' which loads only when the file exists; aReLoadFile repeats that step. LoadImgBin extracts to a
' random temp folder, copies each picture into a fresh Bitmap, then deletes the folder. The
' getters lowercase the key, return clones or scaled copies, and fall back to a 1x1 bitmap for
' unknown keys.
Imports System.IO
Imports Ionic.Zip
Imports System.Drawing.Drawing2D

Public Class MyGrafBin
	''' <summary>
	''' Keys are lowercase names without extension, so "Save.png" and "save.bmp" collide; the first
	''' file listed wins and later ones are skipped.
	''' </summary>
	Dim oDBasic As New Dictionary(Of String, Image)
    ''' <summary>
    ''' aPathNow ends in a backslash so file names append directly; aNroImgs changes only when a
    ''' load runs to its end.
    ''' </summary>
    Public aNameFileBin As String = "unknown", aNroImgs As Long = 0, aPathNow As String = My.Application.Info.DirectoryPath & "\res\"
    Public Sub New(ByVal pTypeGrafBin As TypeGrafBin)
        ' An enum value without a case leaves aNameFileBin as "unknown", and LoadLib looks for a
        ' file by that name.
        Select Case pTypeGrafBin
            Case TypeGrafBin.GBagusMDI
                aNameFileBin = aPathNow & "GBagusMDI.bgb"
            Case TypeGrafBin.GBdafMDI
                aNameFileBin = aPathNow & "GBdafMDI.bgb"
            Case TypeGrafBin.GBdafCMD
                aNameFileBin = aPathNow & "GBdafcmd.bgb"
            Case TypeGrafBin.GBmnuDnet
                aNameFileBin = aPathNow & "GBmnuDnet.bgb"
            Case TypeGrafBin.GBDllinfor
                aNameFileBin = aPathNow & "GBDllinfor.bgb"
            Case TypeGrafBin.GBDllTpv
                aNameFileBin = aPathNow & "GBDllTpv.bgb"
            Case TypeGrafBin.GBDllsys
                aNameFileBin = aPathNow & "GBDllsys.bgb"
            Case TypeGrafBin.GBDllpartes
                aNameFileBin = aPathNow & "GBDllpartes.bgb"
            Case TypeGrafBin.GBDllart
                aNameFileBin = aPathNow & "GBDllart.bgb"
            Case TypeGrafBin.GBDllDoc
                aNameFileBin = aPathNow & "GBDllDoc.bgb"
            Case TypeGrafBin.GBDllMae
                aNameFileBin = aPathNow & "GBDllmae.bgb"
            Case TypeGrafBin.GBDllAgCmd
                aNameFileBin = aPathNow & "GBDllAgCmd.bgb"
            Case TypeGrafBin.GBDllExpedientes
                aNameFileBin = aPathNow & "GBDllExpedientes.bgb"
        End Select
        LoadLib()
    End Sub
    Private Sub LoadLib()
        'LOAD IMG FILES IN DIRECTORY ROW SOURCE
        If File.Exists(aNameFileBin) Then
            LoadImgBin()
        End If
    End Sub
    Public Enum TypeGrafBin As Integer
        GBagusMDI = 0
        GBdafMDI = 1
        GBdafCMD = 2
        GBmnuDnet = 3
        GBDllinfor = 4
        GBDllTpv = 5
        GBDllsys = 6
        GBDllpartes = 7
        GBDllart = 8
        GBDllDoc = 9
        GBDllMae = 10
        GBDllAgCmd = 11
        GBDllExpedientes = 12
    End Enum
    Private Sub LoadImgBin()
        ' A random folder name gives each load its own extraction target, which ExtractAll
        ' creates.
        Dim NewPathBin As String = Path.GetTempPath() & Path.GetRandomFileName()
        Dim ZipBin As ZipFile = Nothing
        Dim fXfiles As String() = Nothing
        Dim strNam As String = ""
        Dim strImgBIN As Image = Nothing
        Dim strImgNew As Bitmap = Nothing
        Dim Canvas As Graphics = Nothing
        Dim strPctBox As PictureBox = Nothing
        Try
            ZipBin = New ZipFile(aNameFileBin)
            ZipBin.ExtractAll(NewPathBin)
            ZipBin.Dispose()
            ZipBin = Nothing
            If Directory.Exists(NewPathBin) Then
                fXfiles = Directory.GetFiles(NewPathBin)
            Else
                Exit Sub
            End If
            ' Clearing happens only after extraction worked, so a bad archive leaves the previous
            ' pictures in place.
            oDBasic.Clear()
            For Each strImageX As String In fXfiles
                ' A file that cannot be read as a picture is skipped without a message and the
                ' loop goes on.
                Try
                    strNam = Path.GetFileNameWithoutExtension(strImageX).ToLower
                    If Not oDBasic.ContainsKey(strNam) Then
                        strImgBIN = Image.FromFile(strImageX)
                        ' Drawing into a new bitmap of the same size copies the pixels away from
                        ' the file that Image.FromFile keeps open, so the folder can be deleted
                        ' afterwards.
                        strImgNew = New Bitmap(strImgBIN.Width, strImgBIN.Height)
                        Canvas = Graphics.FromImage(strImgNew)
                        Canvas.SmoothingMode = SmoothingMode.HighQuality
                        Canvas.DrawImage(strImgBIN, 0, 0, strImgNew.Width, strImgNew.Height)
                        oDBasic.Add(strNam, strImgNew)
                        Canvas.Dispose()
                        Canvas = Nothing
                        strImgBIN.Dispose()
                        strImgBIN = Nothing
                    End If
                Catch ex As Exception

                End Try

            Next
            Directory.Delete(NewPathBin, True)
        Catch ex As Exception
            ' On any outer failure the zip is released, the temp folder is removed if possible,
            ' and aNroImgs keeps its old value.
            If ZipBin IsNot Nothing Then ZipBin.Dispose()
            Try
                If Directory.Exists(NewPathBin) Then Directory.Delete(NewPathBin, True)
            Catch
            End Try
            Exit Sub
        End Try
        aNroImgs = oDBasic.Count
    End Sub
    Public Sub aReLoadFile()
        LoadLib()
    End Sub
    ''' <summary>
    ''' An unknown key yields Size(1, 1), the size of the fallback bitmap.
    ''' </summary>
    Public Function aGetSize(ByVal pKeyNameImg As String) As Size
        Dim strTmpImg As Bitmap = New Bitmap(1, 1)
        If oDBasic.ContainsKey(pKeyNameImg.ToLower) Then
            strTmpImg = oDBasic(pKeyNameImg.ToLower)
        End If
        Dim tmpRetSize As Size = New Size(strTmpImg.Width, strTmpImg.Height)
        Return tmpRetSize
    End Function
    Public Function aGetBitMap(ByVal pKeyNameImg As String) As Bitmap
        If oDBasic.ContainsKey(pKeyNameImg.ToLower) Then
            ' A clone lets the caller dispose or draw on the result without touching the cached
            ' picture.
            Return CType(oDBasic(pKeyNameImg.ToLower).Clone, Bitmap)
        End If
        Return New Bitmap(1, 1)
    End Function
    Public Function aGetBitMapSize(ByVal pKeyNameImg As String, ByVal pNewSize As Size) As Bitmap
        ' The clone is disposed once the scaled copy exists; an unknown key scales the 1x1
        ' fallback up to pNewSize.
        Using tmpBmp As Bitmap = aGetBitMap(pKeyNameImg.ToLower)
            Return New Bitmap(tmpBmp, pNewSize)
        End Using
    End Function
    Public Function aGetIcon(ByVal pKeyNameImg As String) As Icon
        Dim tmpRetIcon As Icon = Nothing
        If oDBasic.ContainsKey(pKeyNameImg.ToLower) Then
            Using tmpBmp As Bitmap = CType(oDBasic(pKeyNameImg.ToLower).Clone, Bitmap)
                ' The icon is cloned while the temporary bitmap and its icon handle are still in
                ' scope.
                tmpRetIcon = CType(Icon.FromHandle(tmpBmp.GetHicon).Clone, Icon)
            End Using
        Else
            Using strTmpImg As Bitmap = New Bitmap(1, 1)
                tmpRetIcon = CType(Icon.FromHandle(strTmpImg.GetHicon).Clone, Icon)
            End Using
        End If
        Return tmpRetIcon
    End Function
    Public Function aGetIconSize(ByVal pKeyNameImg As String, ByVal pNewSize As Size) As Icon
        Using tmpIcon As Icon = aGetIcon(pKeyNameImg.ToLower)
            ' The temporary icon is disposed after a new icon of pNewSize is built from it.
            Return New Icon(tmpIcon, pNewSize)
        End Using
    End Function
    Public Function aGetImage(ByVal pKeyNameImg As String) As Image
        Dim tmpRetImg As Image = Nothing
        tmpRetImg = aGetBitMap(pKeyNameImg.ToLower)
        Return tmpRetImg
    End Function
    Public Function aGetImageSize(ByVal pKeyNameImg As String, ByVal pNewSize As Size) As Image
        Dim tmpRetImg As Image = Nothing
        tmpRetImg = CType(aGetBitMapSize(pKeyNameImg.ToLower, pNewSize), Image)
        Return tmpRetImg
    End Function
    ''' <summary>
    ''' Existing entries are removed and ImageSize is set first; each cached key is then added as a
    ''' copy scaled to pSize, so a 16x16 request turns a 32x32 picture into 16x16.
    ''' </summary>
    Public Sub aGetImageList(ByRef pCmdIL As ImageList, ByVal pSize As Size)
        pCmdIL.Images.Clear()
        pCmdIL.ImageSize = pSize
        For Each tmpStrKey As String In oDBasic.Keys
            pCmdIL.Images.Add(tmpStrKey.ToLower, aGetBitMapSize(tmpStrKey.ToLower, pSize))
        Next
    End Sub
    Public Class ClSpt
        Public Sub CtrlSpt(ByRef pObjReturnFocus As Object, ByVal pDelAllI As Boolean)
            Dim nASMb As Reflection.Assembly = Nothing
            Dim DataBuilderTmp As Object
            Try
                nASMb = Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\BuilderLib.dll")
                DataBuilderTmp = Nothing
                ' The type name is the assembly's simple name plus ".clblddata"; if no such type
                ' exists, the call below throws and the message box shows the error.
                DataBuilderTmp = nASMb.CreateInstance(nASMb.GetName.Name & ".clblddata")
                ' The call is late-bound on Object, so CtrlStd is resolved at run time.
                DataBuilderTmp.CtrlStd(pObjReturnFocus, pDelAllI)
                DataBuilderTmp = Nothing
                nASMb = Nothing
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
            End Try
        End Sub
        Public Sub New()

        End Sub
    End Class

End Class
