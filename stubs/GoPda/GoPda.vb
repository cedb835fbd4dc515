' Stand-in for the suite's GoPda plug-in (GoPda.dll, presale/autosale PDA module), not in this repo.
' MyDAF.oPDADev creates Daf.Pda.ToPda (aBegins), FTPPreventaAutoventa and ListFilesFTP. No FTP server:
' each transfer writes what it was asked into the result table named by xNomTabla (operation, salesmen,
' local folder, user, program).
Public Class ToPda
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class
Public Class FTPPreventaAutoventa : Inherits Frm
    Public xListaVen As String = "", xoid_user As String = "", xCarpeta_Local As String = "", xNomTabla As String = "", xProg As String = ""
    Private Sub Anotar(ByVal pOp As String)
        Dim c = ToPda.oCnx
        c.ESql("CREATE TABLE IF NOT EXISTS " & xNomTabla & " (operacion VARCHAR(20), vendedores VARCHAR(255), carpeta VARCHAR(255), oid_user VARCHAR(20), prog VARCHAR(50))")
        Exec(c, "INSERT INTO " & xNomTabla & " VALUES (@p0, @p1, @p2, @p3, @p4)", pOp, xListaVen, xCarpeta_Local, xoid_user, xProg)
    End Sub
    Public Sub DownloadFilesFTP()
        Anotar("download")
    End Sub
    Public Sub UploadFilesFTP()
        Anotar("upload")
    End Sub
    Public Sub BackupFTP()
        Anotar("backup")
    End Sub
    Public Sub RestoreFTP()
        Anotar("restore")
    End Sub
End Class
Public Class ListFilesFTP : Inherits Frm
    Public oid_user As String = "", Prog As String = ""
End Class
