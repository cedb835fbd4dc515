Imports MyDvr3

' MyDvr3's data core on the local MariaDB, each MyDVR opened as the program opens it (Db.Abrir).
Public Module MyDvrUtil

    ''' <summary>
    ''' Port from the DBPORT environment variable, or 3306 when it is not set.
    ''' </summary>
    Public ReadOnly Puerto As String = If(Environment.GetEnvironmentVariable("DBPORT"), "3306")

    ''' <summary>
    ''' Sets the session's company and user directly, with no saved PC row. Both default to 0.
    ''' </summary>
    Public Function AbrirSes(Optional ByVal pEmpr As Long = 0, Optional ByVal pUser As Long = 0) As MyDVR
        Dim o As MyDVR = Db.Abrir()
        o.cnx.aDatosSession.OidEmpr = pEmpr
        o.cnx.aDatosSession.OidUser = pUser
        Return o
    End Function

    ''' <summary>
    ''' Gives the first column of the first row. It throws when the query fails or returns no rows.
    ''' </summary>
    Public Function Uno(ByVal o As MyDVR, ByVal pSql As String) As Object
        Return o.LDT(pSql).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Seeded with the length, so a given size gives the same bytes on every run. An n of 0 gives
    ''' an empty array.
    ''' </summary>
    Public Function Azar(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Call New Random(n).NextBytes(b)
        Return b
    End Function

    ''' <summary>
    ''' Each call makes a new folder under the temp path, so equal file names never overwrite each
    ''' other. It returns the full path.
    ''' </summary>
    Public Function Fichero(ByVal pNombre As String, ByVal pDatos As Byte()) As String
        Dim aDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "mydvr" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(aDir)
        Dim p As String = IO.Path.Combine(aDir, pNombre)
        IO.File.WriteAllBytes(p, pDatos)
        Return p
    End Function

    ''' <summary>
    ''' A blank w by h bitmap, saved as PNG bytes.
    ''' </summary>
    Public Function Png(ByVal w As Integer, ByVal h As Integer) As Byte()
        Using bmp As New Bitmap(w, h), ms As New IO.MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Rewinds to position 0 before copying, so a stream already read to its end comes back whole.
    ''' This needs a seekable stream.
    ''' </summary>
    Public Function Leer(ByVal s As IO.Stream) As Byte()
        Using ms As New IO.MemoryStream
            s.Position = 0
            s.CopyTo(ms)
            Return ms.ToArray
        End Using
    End Function

    ' The company settings objects and the module-wide connection (MdlMyDVR.xConeMyDvr), as a program loads them.
    Public Function AbrirConLibs(ByVal pEmpr As Long) As MyDVR
        Dim o As MyDVR = AbrirSes(pEmpr, 1)
        ' Of the ten flags, only the ninth is True.
        o.aMyDAF.aLoadAssemblysOnDemand(o, False, False, False, False, False, False, False, True, False, False)
        Return o
    End Function

End Module

Public Class MyDvrConnectionTests

    <Fact>
    Public Sub OpensFromTheConnectionFileLoadsTheBuildersAndCloses()
        ' The connection file is written line by line. The sixth line holds fixed-width fields:
        ' name in 20 columns, host in the next 40, port in the next 5.
        Dim f As String = Fichero("cnx.txt", {})
        IO.File.WriteAllLines(f, {"DRARITEC", "", "", "", "cnx1", "cnx2".PadRight(20) & "127.0.0.1".PadRight(40) & Puerto.PadRight(5), "cnx3 LOCAL"})
        Dim o As New MyDVR
        With o.cnx.aDatosCnx
            ' The read sets host, port and the server flag from the file.
            .aReadCNX2ByUbound(f)
            Assert.Equal("127.0.0.1", .cnx_Host)
            Assert.Equal(CLng(Puerto), .cnx_Port)
            Assert.True(.cnx_IsServer)
            ' The file carries no credentials, so they are set after reading.
            .cnx_UserDATO = "app"
            .cnx_PassUserDATO = "secret"
        End With
        o.aOpenCnx()
        Assert.True(o.aIsConected())
        ' The connection id the library reports is the server's CONNECTION_ID.
        Assert.Equal(CLng(Uno(o, "SELECT CONNECTION_ID()")), o.aGetIdConextion())
        ' Opening loads the languages (one, "es") and the image set: three images, with "blank24"
        ' at 24 by 24.
        Assert.Equal("es", o.qLan.Rows(0)("nick"))
        Assert.Equal(1, o.qLan.Rows.Count)
        Assert.Equal(3L, o.oGDesk.aNroImgs)
        Assert.Equal(New Size(24, 24), o.oGDesk.aGetSize("blank24"))
        ' Translating from es to en gives "hola" back unchanged here.
        Assert.Equal("hola", o.cTTApiG("hola", "es", "en"))
        ' Opening also ensures that agente.sysconeagus exists.
        Assert.Equal(1, o.LDT("SHOW TABLES FROM agente LIKE 'sysconeagus'").Rows.Count)
        o.CargarDatosServidorConectado()
        ' The server variables are read into VariablesServidor, where port matches the port in
        ' use.
        Assert.Equal(Puerto, o.VariablesServidor("port"))
        o.CerrarConexion()
        Assert.False(o.aIsConected())
    End Sub

    <Fact>
    Public Sub AFailedOpenLeavesItUnconnected()
        Dim o As New MyDVR
        With o.cnx.aDatosCnx
            ' Right host and port but a wrong password.
            .cnx_Host = "127.0.0.1" : .cnx_Port = Puerto : .cnx_UserDATO = "app" : .cnx_PassUserDATO = "wrong"
        End With
        o.aOpenCnx()
        ' The failure does not throw. The object stays unconnected, and qLan stays Nothing because
        ' languages are loaded only after a successful open.
        Assert.False(o.aIsConected())
        Assert.Null(o.qLan)
    End Sub

    <Fact>
    Public Sub OpenExtraUsesTheGivenDatabase()
        Dim o As MyDVR = Db.Abrir()
        ' The given database becomes the default, so unqualified table names resolve in emp1.
        o.aOpenCnxExtra("emp1")
        Assert.True(o.aIsConected())
        Assert.Equal("emp1", Uno(o, "SELECT DATABASE()"))
        Assert.Equal(2, o.LDT("SELECT * FROM svcue WHERE oid_tcue < 563").Rows.Count)
        o.CerrarConexion()
    End Sub

    <Fact>
    Public Sub DictionaryKeepsUnknownTextsForTheNextConnection()
        Dim o As MyDVR = Db.Abrir()
        ' aGetTT answers the text or the help depending on the last flag. An unknown key is added
        ' to builders.dicsys.
        Assert.Equal("Texto", o.qDDB.aGetTT("MyDvrT", "campo", "Texto", "Ayuda", False))
        Assert.Equal("Ayuda", o.qDDB.aGetTT("MyDvrT", "campo", "Texto", "Ayuda", True))
        Dim o2 As MyDVR = Db.Abrir()
        Dim t As String = "x", tt As String = "y"
        ' A second connection loads the key and finds both texts. t and tt are overwritten through
        ' ByRef.
        o2.qDDB.aLoad("MyDvrT")
        o2.qDDB.aGet("MyDvrT", "campo", t, tt)
        Assert.Equal({"Texto", "Ayuda"}, {t, tt})
        o2.qDDB.aDel("MyDvrT", "campo", t, tt)
        ' aDel removes the row from builders.dicsys.
        Assert.Equal(0, o2.LDT("SELECT * FROM builders.dicsys WHERE pkey = 'MyDvrT'").Rows.Count)
    End Sub

    <Fact>
    Public Sub TheDatabaseServiceIsNotFoundSoItIsNeitherStartedNorStopped()
        Dim o As MyDVR = Db.Abrir()
        ' Neither call finds the service, so both answer False and the open connection is
        ' untouched.
        Assert.False(o.levantarServicio())
        Assert.False(o.bajarServicio())
        Assert.True(o.aIsConected())
    End Sub

End Class

Public Class MyDvrQueryTests

    <Fact>
    Public Sub QueriesReadWriteAndFailWithoutThrowing()
        Dim o As MyDVR = Db.Abrir()
        ' ESql runs writes; LDT reads them back through the same connection.
        o.ESql("INSERT INTO usuarios.svperfil (oid_perfil, per_descripcion) VALUES (77, 'Prueba')")
        Assert.Equal("Prueba", Uno(o, "SELECT per_descripcion FROM usuarios.svperfil WHERE oid_perfil = 77"))
        o.ESql("DELETE FROM usuarios.svperfil WHERE oid_perfil = 77")
        Assert.Equal(0, o.LDT("SELECT * FROM usuarios.svperfil WHERE oid_perfil = 77").Rows.Count)
        ' A failed query gives Nothing and keeps the server's message in DTError. It does not
        ' throw or drop the connection.
        Assert.Null(o.LDT("SELECT * FROM usuarios.noexiste"))
        Assert.Contains("noexiste", o.DTError)
        Assert.True(o.aIsConected())
        ' An empty query leaves the connection free for other threads.
        Assert.Null(o.LDT(""))
        Assert.Null(o.LDTdef("", "builders.dicsys"))
        ' Another thread gets a result within five seconds, so the empty query left nothing held.
        Assert.True(Threading.Tasks.Task.Run(Function() o.LDT("SELECT 1")).Wait(5000))

        ' LDTdef takes the table's defaults, as MyDBMnt creates every column with one.
        Dim r As DataRow = o.LDTdef("SELECT * FROM builders.dicsys WHERE 1 = 0", "builders.dicsys").NewRow
        ' The new row carries the column defaults: 0 for iddic and empty for txt and dateadd.
        Assert.Equal({"0", "", ""}, {r("iddic").ToString, r("txt"), r("dateadd").ToString})

        Dim m As MySql.Data.Types.MySqlDateTime = o.DateMysql(New DateTime(2024, 1, 31, 10, 20, 30))
        Assert.Equal(New DateTime(2024, 1, 31, 10, 20, 30), m.GetDateTime)
        ' DateMysql takes either a DateTime or a "yyyy-MM-dd HH:mm:ss" string and gives the same
        ' value for both.
        Assert.Equal(New DateTime(2024, 1, 31, 10, 20, 30), o.DateMysql("2024-01-31 10:20:30").GetDateTime)
    End Sub

End Class

Public Class MyDvrIdTests

    <Fact>
    Public Sub IdsAreNeverHandedOutTwice()
        ' Two connections take five ids each, interleaved. All ten are distinct, because the
        ' counter is shared through the database.
        Dim a As MyDVR = Db.Abrir(), b As MyDVR = Db.Abrir()
        Dim ids As New List(Of Long)
        For i As Integer = 1 To 5
            ids.Add(a.ObtenerOid())
            ids.Add(b.ObtenerOid())
        Next
        Assert.Equal(ids.Count, ids.Distinct.Count)
        ' ObtenerOid(5) reserves a block of five starting at r. If r is 100, then 100 to 104 are
        ' reserved and the other connection gets 105.
        Dim r As Long = a.ObtenerOid(5)
        Assert.Equal(r + 5, b.ObtenerOid())

        ' droid, the default, and sysoid are separate counters. Each moves by one across
        ' connections.
        Dim d As Long = a.GetOids(), s As Long = a.GetOids(MyDVR.eNtypeOids.sysoid)
        Assert.Equal(d + 1, b.GetOids(MyDVR.eNtypeOids.droid))
        Assert.Equal(s + 1, b.GetOids(MyDVR.eNtypeOids.sysoid))

        ' A UUID is 32 lowercase hex digits, new on each call.
        Dim u1 As String = a.AsignarUUID(), u2 As String = a.AsignarUUID()
        Assert.Matches("^[0-9a-f]{32}$", u1)
        Assert.NotEqual(u1, u2)
    End Sub

End Class

Public Class MyDvrTableTests

    ''' <summary>
    ''' The data includes an apostrophe, an empty string, a time of day and negative values, and all
    ''' must survive the copy.
    ''' </summary>
    <Fact>
    Public Sub CreaTablaFisicaWritesADataTableIntoATable()
        Dim o As MyDVR = Db.Abrir()
        Dim dt As New DataTable
        dt.Columns.Add("activo", GetType(Boolean))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        dt.Columns.Add("importe", GetType(Double))
        dt.Columns.Add("unidades", GetType(Integer))
        dt.Rows.Add(True, "O'Brien", New DateTime(2024, 1, 31, 10, 20, 30), 1234.5678, 7)
        dt.Rows.Add(False, "", New DateTime(2024, 2, 1), -0.5, -3)

        ' Mode 2 writes a real table into the database prefix given, here dticomun.
        Assert.True(o.CreaTablaFisica(dt, "mydvrtf", "dticomun.", 2))
        ' Rows are ordered by unidades descending, so row 0 is the one with 7.
        Dim r As DataTable = o.LDT("SELECT * FROM dticomun.mydvrtf ORDER BY unidades DESC")
        Assert.Equal(2, r.Rows.Count)
        Assert.Equal({"True", "O'Brien", "2024-01-31 10:20:30", "1234.5678", "7"},
                     {r.Rows(0)(0).ToString, r.Rows(0)(1), CDate(r.Rows(0)(2)).ToString("yyyy-MM-dd HH:mm:ss"), CDbl(r.Rows(0)(3)).ToString, r.Rows(0)(4).ToString})
        Assert.Equal(-0.5, CDbl(r.Rows(1)(3)))
        o.ESql("DROP TABLE dticomun.mydvrtf")

        ' Mode 0 is a temporary table: only the connection that made it sees it.
        Assert.True(o.CreaTablaFisica(dt, "mydvrtmp"))
        Assert.Equal(2, o.LDT("SELECT * FROM dticomun.mydvrtmp").Rows.Count)
        ' Another connection gets Nothing, since the temporary table is not visible to it.
        Assert.Null(Db.Abrir().LDT("SELECT * FROM dticomun.mydvrtmp"))
    End Sub

    <Fact>
    Public Sub XlsToTmpHeapTableLoadsTheRowsOfASheet()
        Dim o As MyDVR = Db.Abrir()
        Dim f As String = Fichero("hoja.xls", {})
        ' A tab-separated text file named .xls: a header and two rows, one with an apostrophe and
        ' one with "|~".
        IO.File.WriteAllLines(f, {"Codigo" & vbTab & "Nombre" & vbTab & "Precio", "A1" & vbTab & "O'Brien" & vbTab & "1.5", "A2" & vbTab & "Otro|~" & vbTab & "2"})
        o.ESql("DROP TABLE IF EXISTS dticomun.mydvrxls")
        ' Columns are named Aux0, Aux1 and so on, whatever the header says. The header row is left
        ' out.
        Assert.True(o.xlsToTmpHEAPTable("dticomun.mydvrxls", f, 1, 0))
        Dim r As DataTable = o.LDT("SELECT * FROM dticomun.mydvrxls ORDER BY Aux0")
        Assert.Equal({"Aux0", "Aux1", "Aux2"}, r.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)
        ' The apostrophe and the "|~" are removed from the loaded values, and numbers are kept as
        ' text.
        Assert.Equal({"A1", "OBrien", "1.5"}, r.Rows(0).ItemArray)
        Assert.Equal({"A2", "Otro", "2"}, r.Rows(1).ItemArray)
        o.ESql("DROP TABLE dticomun.mydvrxls")
        ' A missing file gives False.
        Assert.False(o.xlsToTmpHEAPTable("dticomun.mydvrxls", f & ".no", 1, 0))
    End Sub

End Class

Public Class MyDvrFileTests

    <Fact>
    Public Sub AFileStoredFromItsPathComesBackByteForByte()
        Dim o As MyDVR = Db.Abrir()
        Dim datos As Byte() = Azar(20000)
        Dim p As String = Fichero("datos.bin", datos)
        Dim avance As New List(Of Long)
        AddHandler o.Progress, Sub(e) avance.Add(e.bytesAct)
        ' A file stored from its path is read in chunks of 8191 bytes. Progress reports the
        ' running total: 8191, 16382, then 20000 for the last part.
        Dim oid As Long = o.addFile(p, "bin")
        Assert.True(oid > 0)
        Assert.Equal({8191L, 16382L, 20000L}, avance)

        Dim fp As MyDVR.MyFilePath = o.getFile(oid)
        ' The stored name is the file name without its folder.
        Assert.Equal("datos.bin", fp.NombreFichero)
        Assert.Equal(20000L, fp.TamanoFichero)
        Dim destino As String = p & ".out"
        ' Answers False after writing the file. A second call to an existing path answers True.
        Assert.False(fp.ToFilePath(destino))
        Assert.Equal(datos, IO.File.ReadAllBytes(destino))
        Assert.True(o.getFile(oid).ToFilePath(destino))
        Dim dir As String = IO.Path.GetDirectoryName(Fichero("x", {}))
        ' ToPath writes under the stored name inside the given folder.
        Assert.False(o.getFile(oid).ToPath(dir))
        Assert.Equal(datos, IO.File.ReadAllBytes(IO.Path.Combine(dir, "datos.bin")))
        Dim fin As Long = -1
        fp = o.getFile(oid)
        ' finProgress reports the final byte count once the stream has been produced.
        AddHandler fp.finProgress, Sub(e) fin = e.bytesAct
        Assert.Equal(datos, Leer(fp.ToStream()))
        Assert.Equal(20000L, fin)
        Assert.Equal(datos, New IO.BinaryReader(o.getFile(oid).ToStream()).ReadBytes(datos.Length))   ' read where it is handed over
        Assert.Equal(datos, Leer(o.GetOfOIDToStream(oid)))

        ' After deletion, ToFilePath answers True and writes nothing, and GetOfOIDToStream gives
        ' Nothing.
        o.delFile(oid)
        Assert.True(o.getFile(oid).ToFilePath(destino & "2"))
        Assert.False(IO.File.Exists(destino & "2"))
        Assert.Null(o.GetOfOIDToStream(oid))
    End Sub

    <Fact>
    Public Sub StreamsOfEveryChunkBoundaryComeBackWithTheirSize()
        Dim o As MyDVR = Db.Abrir()
        ' Sizes around the 8191-byte chunk: empty, one byte, one chunk, one chunk plus one, and
        ' two chunks.
        For Each n As Integer In {0, 1, 8191, 8192, 16382}
            Dim datos As Byte() = Azar(n)
            Dim oid As Long = o.addFile(New IO.MemoryStream(datos), "s" & n & ".bin")
            Dim fp As MyDVR.MyFilePath = o.getFile(oid)
            Assert.Equal(CLng(n), fp.TamanoFichero)
            Assert.Equal(datos, Leer(fp.ToStream()))
            o.delFile(oid)
        Next
    End Sub

    <Fact>
    Public Sub ImagesComeBackAsImages()
        Dim o As MyDVR = Db.Abrir()
        Dim oid As Long = o.addFile(New IO.MemoryStream(Png(7, 5)), "img.png")
        Assert.Equal(New Size(7, 5), o.GetFileOfOIDToImage(oid).Size)
        Assert.Equal(New Size(7, 5), o.getFile(oid).ToImg().Size)
        o.delFile(oid)
        ' After deletion, the image lookup gives Nothing.
        Assert.Null(o.GetFileOfOIDToImage(oid))
    End Sub

    <Fact>
    Public Sub ArticleImagesAreKeptPerArticle()
        Dim o As MyDVR = AbrirSes(1)
        ' Article files need the company databases, which aLoadObjDB loads.
        o.aLoadObjDB()
        Dim datos As Byte() = Png(9, 4)
        ' The image is stored for article 801 and listed in emp1.svartbmp.
        Dim oid As Long = o.addFileArt(Fichero("art.png", datos), 801, 1, 1)
        Dim fp As MyDVR.MyFilePath = o.getFileArt(801, oid)
        Assert.Equal("art.png", fp.NombreFichero)
        Assert.Equal(datos, Leer(fp.ToStream()))
        ' The overload taking a Bitmap stores it under the name given.
        Dim oid2 As Long = o.addFileArt(New Bitmap(6, 3), "ref.jpg", 801, 1, 1)
        Assert.Equal(New Size(6, 3), o.getFileArt(801, oid2).ToImg().Size)

        ' Deleting both images removes their svartbmp rows and the stored data.
        o.delFileArt(oid, 801, 1, 1)
        o.delFileArt(oid2, 801, 1, 1)
        Assert.Equal(0, o.LDT("SELECT * FROM emp1.svartbmp WHERE oid_art = 801").Rows.Count)
        Assert.Null(o.GetOfOIDToStream(oid))
    End Sub

    <Fact>
    Public Sub AgUsFilesGoThroughTheirOwnTable()
        Dim o As MyDVR = Db.Abrir()
        Dim datos As Byte() = Azar(500000)
        Dim pct As New List(Of Integer)
        ' The load reports percentages, ending at 100.
        AddHandler o.AgUsFileEvLoadUnload, Sub(x) pct.Add(x)
        Dim oid As Long = o.LoadFileToAgUsFile(Fichero("grande.bin", datos))
        Assert.True(oid > 0)
        Assert.Equal(100, pct.Last)
        Dim destino As String = Fichero("vuelta.bin", {})
        ' The unload writes the stored bytes to the given path.
        o.UnLoadFileToAgUsFile(oid, destino)
        Assert.Equal(datos, IO.File.ReadAllBytes(destino))
        ' Each such file lives in its own table agusfile.tmp<oid>, which the test drops itself.
        o.ESql("DROP TABLE agusfile.tmp" & oid)
        ' A missing source file gives 0.
        Assert.Equal(0L, o.LoadFileToAgUsFile(destino & ".no"))
    End Sub

End Class

Public Class MyDvrSessionTests

    <Fact>
    Public Sub ThisPcKeepsItsCompanyAndUser()
        Dim o As MyDVR = Db.Abrir()
        ' Outside a terminal session, the PC name is the machine name.
        Assert.False(o.IsTSRuning())
        Assert.Equal(Environment.MachineName, o.ObteneNNPCandTS())
        ' Company 2 and user 1 are saved for this PC. A separate connection reads them back along
        ' with the user's profile, 1.
        o.aSaveOidEmprUserForPC(2, 1)
        Dim o2 As MyDVR = Db.Abrir()
        o2.aGetOidEmprUserForPC()
        With o2.cnx.aDatosSession
            Assert.Equal({2L, 1L, 1L}, {.OidEmpr, .OidUser, .OidPerfil})
            Assert.True(.aHaveUserEmpThisPC)
        End With
        ' Once the row is deleted, a new connection finds no saved pair and company 0.
        o2.aDelOidEmprUserForPC()
        Dim o3 As MyDVR = Db.Abrir()
        o3.aGetOidEmprUserForPC()
        Assert.False(o3.cnx.aDatosSession.aHaveUserEmpThisPC)
        Assert.Equal(0L, o3.cnx.aDatosSession.OidEmpr)
    End Sub

    <Fact>
    Public Sub ConnectedUsersAreListedAndDeadConnectionsDropped()
        Dim o As MyDVR = AbrirSes(2, 1)
        Dim us As New MyDAF.oAgUsDev(o)
        ' The row holds user 1, company 2, connection type 0 and this PC.
        us.RecordUserConect()
        Dim fila As DataRow = o.LDT("SELECT * FROM agente.sysconeagus WHERE idConeUser = " & o.aGetIdConextion()).Rows(0)
        Assert.Equal({"1", "2", "0", Environment.MachineName}, {fila("OidUser").ToString, fila("Oid_empr").ToString, fila("TipoCone").ToString, fila("PC")})
        ' The online list ends each user id with a comma.
        Assert.Equal("1,", o.aGetOidUserOnline())

        ' Two rows with connection ids no live connection has: one of type 0 for user 5, one of
        ' type 2 for user 6.
        o.ESql("INSERT INTO agente.sysconeagus (OidUser, idConeUser, Oid_empr, TipoCone) VALUES (5, 2147480001, 2, 0), (6, 2147480002, 2, 2)")
        ' Of these dead rows, the type 0 row is removed and the type 2 row stays.
        o.aCtrlDeadConexionAgentes()
        Assert.Equal({"6"}, o.LDT("SELECT OidUser FROM agente.sysconeagus WHERE idConeUser > 2147480000").Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToArray)
        o.ESql("DELETE FROM agente.sysconeagus WHERE Oid_empr = 2")
    End Sub

End Class

Public Class MyDvrSystemTests

    <Fact>
    Public Sub CompanyDatabasesStockLocksTextsAndTheBuildersCheck()
        Dim o As MyDVR = AbrirSes(2)
        ' The database names for company 2 are loaded, each ending in a dot.
        o.aLoadObjDB()
        Assert.Equal({"agente.", "dticomun.", "emp2.", "emp2chan.", "usuarios."}, {o.aDB.Agente, o.aDB.DraritecComun, o.aDB.Proyecto, o.aDB.Canal, o.aDB.Usuarios})
        ' tmp puts a name in the mantener database.
        Assert.Equal("mantener.t", o.aDB.tmp("t"))
        Assert.Equal({"emp1.", "emp2chan."}, {o.aDB.aAllDbsEmpr.Rows(0)("NNempr"), o.aDB.aAllDbsEmpr.Rows(1)("NNemprChan")})

        ' A stock lock whose connection is gone is released; one held by a live dticomun connection stays.
        Dim vivo As MyDVR = Db.Abrir()
        vivo.aOpenCnxExtra("dticomun")
        o.ESql("INSERT INTO emp2.sysactualizastock (estado, id_conexion) VALUES ('Bloqueo', " & vivo.aGetIdConextion() & "), ('Bloqueo', 2147480003)")
        o.CtrlSysActualizastock("emp2.")
        ' The live connection's id sorts first, so its lock stays "Bloqueo" and the dead one's is
        ' cleared.
        Assert.Equal({"Bloqueo", ""}, o.LDT("SELECT estado FROM emp2.sysactualizastock ORDER BY id_conexion").Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToArray)
        o.ESql("DELETE FROM emp2.sysactualizastock")

        ' Blank text translates to an empty string.
        Assert.Equal("", o.cTTApiG("  ", "es", "en"))
        Assert.Equal("xjhwjy", o.Encripta("secret"))
        ' DesEncripta undoes Encripta.
        Assert.Equal("secret", o.DesEncripta("xjhwjy"))
        ' WriteTxt and ReadTxt round-trip text with non-ASCII letters.
        Assert.Equal("Año 1", o.ReadTxt(o.WriteTxt("Año 1")))

        ' The builders check puts back a changed column and a missing dictionary row.
        o.ESql("ALTER TABLE builders.lansys MODIFY nick VARCHAR(5) NOT NULL DEFAULT ''")
        o.ESql("DELETE FROM builders.dicsys WHERE pkey = 'dbr' AND skey = 'svimp'")
        ' The check widens nick back to varchar(10) and restores the missing dictionary row. The
        ' existing "es" row keeps its value.
        Assert.True(o.cnx.aBld.aCheckDBMK())
        Assert.Equal("varchar(10)", o.LDT("SHOW COLUMNS FROM builders.lansys LIKE 'nick'").Rows(0)("Type"))
        Assert.Equal("Impuestos", Uno(o, "SELECT txt FROM builders.dicsys WHERE pkey = 'dbr' AND skey = 'svimp'"))
        Assert.Equal("es", Uno(o, "SELECT nick FROM builders.lansys WHERE idlan = 0"))
    End Sub

    <Fact>
    Public Sub MaintenanceLinesCreateAndChangeStructureAndRunData()
        Dim o As MyDVR = Db.Abrir()
        ' Dropped first, so a run after a failed one starts clean.
        o.ESql("DROP DATABASE IF EXISTS mydvrmnt")
        Dim m As New MyDBMnt(o)
        ' Line formats: "D;db" creates the database, "F;db;table;field;type;default" adds a
        ' column, and "I;db;table;index;fields" adds an index with comma-separated fields. The
        ' empty line is skipped.
        m.aCtrlStd({"D;mydvrmnt", "F;mydvrmnt;t1;a;int(11);0", "F;mydvrmnt;t1;b;varchar(20);x", "", "I;mydvrmnt;t1;PRIMARY;a", "I;mydvrmnt;t1;ix_b;b,a"})
        ' A "V" line runs the SQL after the V. The "X" line is not run, since the database is
        ' still there afterwards, and the empty line is skipped.
        m.aCtrlDatos({"VINSERT INTO mydvrmnt.t1 (a) VALUES (1)", "X DROP DATABASE mydvrmnt", ""})
        Dim c As DataTable = o.LDT("SHOW COLUMNS FROM mydvrmnt.t1")
        Assert.Equal({"a|int(11)|0", "b|varchar(20)|x"}, c.Rows.Cast(Of DataRow).Select(Function(x) x("Field") & "|" & x("Type") & "|" & x("Default")).ToArray)
        Assert.Equal({"PRIMARY", "ix_b", "ix_b"}, o.LDT("SHOW KEYS FROM mydvrmnt.t1").Rows.Cast(Of DataRow).Select(Function(x) x("Key_name").ToString).ToArray)
        ' The inserted row takes b's default, "x".
        Assert.Equal("x", Uno(o, "SELECT b FROM mydvrmnt.t1 WHERE a = 1"))

        ' A field line without its default and an index line without its fields are passed over.
        m.aCtrlStd({"F;mydvrmnt;t1;c;int(11)", "I;mydvrmnt;t1;ix_c", "F;mydvrmnt;t1;b;varchar(40);y", "I;mydvrmnt;t1;ix_b;b"})
        ' Redefining b changes its type and default in place.
        Assert.Equal("varchar(40)|y", o.LDT("SHOW COLUMNS FROM mydvrmnt.t1 LIKE 'b'").Rows.Cast(Of DataRow).Select(Function(x) x("Type") & "|" & x("Default")).Single)
        ' ix_b now has only b, so there are two key rows in all. The one data row is kept.
        Assert.Equal(2, o.LDT("SHOW KEYS FROM mydvrmnt.t1").Rows.Count)
        Assert.Equal(1, o.LDT("SELECT * FROM mydvrmnt.t1").Rows.Count)
        o.ESql("DROP DATABASE mydvrmnt")
    End Sub

End Class

Public Class MyDvrCnetTests

    <Fact>
    Public Sub FormSettingsAndTheValueStoreAreKeptPerUser()
        Dim o As MyDVR = AbrirSes(2, 1)
        o.ESql("DELETE FROM usuarios.syscnfuser WHERE clave = 'FrmMyDvr'")
        o.aBeginsCNET()
        o.aCNET.aLoadCnfForm("FrmMyDvr")
        ' Three updates to two names leave two rows once saved, and the last value for "ancho"
        ' wins.
        o.aCNET.aUdpValueAlmacenCmp("FrmMyDvr", "ancho", "300")
        o.aCNET.aUdpValueAlmacenCmp("FrmMyDvr", "alto", "200")
        o.aCNET.aUdpValueAlmacenCmp("FrmMyDvr", "ancho", "320")
        o.aCNET.aSaveCnfForm("FrmMyDvr")
        ' The rows are stored under oid_perfil 2 and oid_user 1 for this session.
        Assert.Equal(2, o.LDT("SELECT * FROM usuarios.syscnfuser WHERE clave = 'FrmMyDvr' AND oid_perfil = 2 AND oid_user = 1").Rows.Count)

        ' A fresh object loads the saved values from the database.
        Dim c As New MyCnet(o)
        c.aLoadCnfForm("FrmMyDvr")
        Assert.Equal("320", c.aGetValueCmdAlmacen("FrmMyDvr", "ancho"))
        ' A missing name gives the default passed.
        Assert.Equal("d", c.aGetValueCmdAlmacen("FrmMyDvr", "fondo", "d"))
        ' An empty pattern matches every stored name, and "al*" matches by prefix.
        Assert.Equal(2, c.aGetDataRowValueCmdAlamacen("FrmMyDvr", "").Length)
        Assert.Equal("200", c.aGetDataRowValueCmdAlamacen("FrmMyDvr", "al*")(0)("valor"))

        ' Written straight to the database. The second write replaces the first, leaving one row.
        c.aUdpValueDBCmp("FrmMyDvr", "fondo", "azul")
        c.aUdpValueDBCmp("FrmMyDvr", "fondo", "rojo")
        Assert.Equal("rojo", Uno(o, "SELECT GROUP_CONCAT(valor) FROM usuarios.syscnfuser WHERE clave = 'FrmMyDvr' AND opcion = 'fondo'"))
        c.aDelValueDBCmp("FrmMyDvr", "fondo")
        ' Removes "alto" from both the store and the database, so only "ancho" remains.
        c.aDelValueAlmacenAndDBCmp("FrmMyDvr", "alto")
        Assert.Equal("-", c.aGetValueCmdAlmacen("FrmMyDvr", "alto", "-"))
        Assert.Equal({"ancho"}, o.LDT("SELECT opcion FROM usuarios.syscnfuser WHERE clave = 'FrmMyDvr'").Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToArray)
        o.ESql("DELETE FROM usuarios.syscnfuser WHERE clave = 'FrmMyDvr'")

        o.ESql("DELETE FROM usuarios.sysloguser WHERE hwnd = 12345")
        ' The row takes company and user from the session. The form name's backslash and the
        ' data's apostrophe are stored unchanged.
        c.LogUser(12345, "Frm\MyDvr", "Iniciar", "Abrir formulario", "O'Brien", "0"c, 9, "0"c)
        Dim l As DataRow = o.LDT("SELECT * FROM usuarios.sysloguser WHERE hwnd = 12345").Rows(0)
        Assert.Equal({"2", "1", "Frm\MyDvr", "O'Brien", "9"}, {l("oid_empresa").ToString, l("oid_user").ToString, l("frm"), l("dato"), l("oid").ToString})
        c.LogUser(12345, "Frm\MyDvr", "Cerrar", "", "", "0"c, 9, "W"c)
        ' The channel character of each call is kept, here "0" and then "W".
        Assert.Equal("0W", Uno(o, "SELECT GROUP_CONCAT(canal ORDER BY id SEPARATOR '') FROM usuarios.sysloguser WHERE hwnd = 12345"))
        o.ESql("DELETE FROM usuarios.sysloguser WHERE hwnd = 12345")
    End Sub

End Class

Public Class MyDvrValueTests

    <Fact>
    Public Sub LiteralsAndValues()
        ' Quotes are escaped with a backslash, and backslashes become forward slashes.
        Assert.Equal("'O\'Brien'", cVt.ToDB("O'Brien"))
        Assert.Equal("'C:/dir'", cVt.ToDB("C:\dir"))
        Assert.Equal("'7'", cVt.ToDB(7L))
        ' Doubles use a dot as separator, and whole values such as 7.0 are written without
        ' decimals.
        Assert.Equal({"'3.25'", "'-3.25'", "'-0.5'", "'7'", "'0.3'"}, {cVt.ToDB(3.25), cVt.ToDB(-3.25), cVt.ToDB(-0.5), cVt.ToDB(7.0), cVt.ToDB(0.3)})
        Dim d As New DateTime(2024, 1, 31, 22, 5, 9)
        Assert.Equal({"'2024-01-31'", "'2024-01-31 22:05:09'", "'22:05:09'"}, {cVt.ToDBFecha(d), cVt.ToDBFyH(d), cVt.ToDBHora(d)})
        ' "1", "True", -1 and 0.4 count as true. "0", "si" and Nothing count as false.
        Assert.Equal({True, False, True, False, True, True, False}, {cVt.ToBool("1"), cVt.ToBool("0"), cVt.ToBool("True"), cVt.ToBool("si"), cVt.ToBool(-1), cVt.ToBool(0.4), cVt.ToBool(Nothing)})
        Assert.Equal({True, False, False}, {cVt.EsNumerico("12.5"), cVt.EsNumerico("x"), cVt.EsNumerico(Nothing)})
        ' Six hex digits give a color. A shorter code gives Color.Empty.
        Assert.Equal(Color.FromArgb(255, 128, 0), cVt.ToColor_IsHexa("#FF8000"))
        Assert.Equal(Color.Empty, cVt.ToColor_IsHexa("#F8"))
        ' The hex form uses lowercase digits.
        Assert.Equal("#ff0800", cVt.ToHexa_IsColor(Color.FromArgb(255, 8, 0)))
    End Sub

    <Fact>
    Public Sub ExpressionBuildersRunOnTheServer()
        Dim o As MyDVR = Db.Abrir()
        ' The builders return SQL expressions that are evaluated by the server over a one-row
        ' derived table. The last argument of ToStr_IsBool is the column alias, with none given
        ' for a.
        Dim sql As String = "SELECT " & String.Join(", ", {cVt.ToStr_IsBool("t.a", "No", "Si", ""), cVt.ToStr_IsBool("t.b", "No", "Si", "bb"),
            cVt.ToNoSi_IsBool("t.c"), cVt.ToTrueFalse_IsBool("t.d"), cVt.ToPres_IsNum("t.n", "'Uno','Dos'"),
            cVt.ToStr_IsDate("t.f"), cVt.ToStr_IsDateTime("t.g", "fh"), cVt.wStrBoolean("t.w")}) &
            " FROM (SELECT 1 AS a, 0 AS b, -1 AS c, 0 AS d, 2 AS n, '2024-01-31 22:05:09' AS f, '2024-01-31 22:05:09' AS g, 'x' AS w) t"
        Dim r As DataRow = o.LDT(sql).Rows(0)
        ' 1 gives "Si" and 0 gives "No". -1 also counts as true. A numeric 2 picks the second
        ' listed text. Dates come out as dd/MM/yyyy.
        Assert.Equal({"Si", "No", "Si", "False", "Dos", "31/01/2024", "31/01/2024 22:05:09"}, {r("a"), r("bb"), r("c"), r("d"), r("n"), r("f"), r("fh")})
        ' wStrBoolean's column comes back as bytes, here the single byte of "x".
        Assert.Equal(New Byte() {AscW("x"c)}, r("w"))
    End Sub

    <Fact>
    Public Sub NoticesAndAskTexts()
        Dim n As New MyNtfsBasic.cL_NtfsBasic(MyNtfsBasic.eN_NtfsBsc.Desk_NoIsUserSys, " sin idioma ", "FrmMyDvr")
        ' The text is trimmed, and sKey is the enum member's name.
        Assert.Equal({"FrmMyDvr", "Desk_NoIsUserSys", "sin idioma", "Notificación usuarios"}, {n.pKey, n.sKey, n.aTxtNoLand, n.aCaptionFrm})
        Assert.StartsWith("No es posible acceder", n.aCaption)
        Dim x As New MyNtfsBasic.cL_NtfsBasic(CType(99, MyNtfsBasic.eN_NtfsBsc), "t", "F")
        ' An undefined value gives its number as key and empty texts.
        Assert.Equal({"99", "", ""}, {x.sKey, x.aCaption, x.aTxtNoLand})
        ' The yes/no texts start with a Nothing entry before "Sí" and "No".
        Assert.Equal({Nothing, "Sí", "No"}, New MyNtfsBasic.cL_NtfsAskTxt(MyNtfsBasic.eN_NtfsAsk.Ask_YES_NOT).aTexts)
        Assert.Equal(2, New MyNtfsBasic.cL_NtfsAskTxt(MyNtfsBasic.eN_NtfsAsk.Ask_NTFS).aColors.Length)
    End Sub

End Class

Public Class MyDvrCompanyTests

    <Fact>
    Public Sub CompanyUserAndFoldersLoadFromTheSession()
        Dim o As MyDVR = AbrirConLibs(1)
        With o.aMyDAF.oEmpresa
            Assert.Equal({"Empresa Demo Uno S.L.", "001", "7"}, {.Name, .codigo, .digitos_cuenta})
            ' Weight has 3 decimals and pieces 0, which gives the format strings F3 and F0.
            Assert.Equal({2S, 2S, 2S, 3S, 0S}, {.decimales_empresa, .decimalesPrecio, .decimales_bulto, .decimalesPesoEmpresa, .decimalesPiezasEmpresa})
            Assert.Equal({"F3", "F0"}, {.FdecimalesPesoEmpresa, .FdecimalesPiezasEmpresa})
            Assert.Equal(1L, .oid_divisa_emp)
            Assert.Equal("101", .aGetValueEmpr("CnfEmprPortes", "tipoivacli"))
            ' aGetValueEmpr gives the default when the option is missing.
            Assert.Equal("d", .aGetValueEmpr("CnfEmprPortes", "nada", "d"))
            Assert.False(.Decimal_Definido)
        End With
        ' The company's decimals reach the SQL literals.
        Assert.Equal({"'05.500'", "'1234.50'", "'02.0'"}, {cVt.ToDB(5.5, MyEnums.decimales.Peso), cVt.ToDB(1234.5, MyEnums.decimales.Empresa), cVt.ToDB(1.99, MyEnums.decimales.d1)})

        With o.aMyDAF.oUsuario
            ' The default indexer reads a column of the user row, here correo.
            Assert.Equal({"admin", "admin@localhost"}, {.Name, o.aMyDAF.oUsuario("correo")})
            Assert.Equal(1L, .oid_perfil)
            Assert.Equal("Administrador", o.cnx.aDatosSession.aNamePerfil)
            Assert.Equal("no", .aGetKeyPerfil("verbtn", "no"))
        End With
        ' A profile 1, user 1 row for cnfbtnperfil. A new cL_User sees it, while the one already
        ' loaded was built before it existed.
        o.ESql("INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor) VALUES (1, 1, 'cnfbtnperfil', 'verbtn', 'si')")
        Assert.Equal("si", New MyDAF.cL_User(o).aGetKeyPerfil("verbtn", "no"))
        o.ESql("DELETE FROM usuarios.syscnfuser WHERE clave = 'cnfbtnperfil'")

        ' Folder paths end with these names.
        Assert.EndsWith("\Reportes", o.aMyDAF.oFolders.Reportes)
        Assert.EndsWith("\ArchivosDRARITEC\Listados", o.aMyDAF.oFolders.Listados)
        Assert.EndsWith("\ArchivosDRARITEC\ConfDRARITEC", o.aMyDAF.oFolders.ConfDRARITEC)
    End Sub

    <Fact>
    Public Sub TheCompanyLogoIsReadFromTheStoredFiles()
        Dim o As MyDVR = AbrirSes(2, 1)
        o.aLoadObjDB()
        ' The logo is a stored file linked through svempr.oid_logo.
        Dim oid As Long = o.addFile(New IO.MemoryStream(Png(11, 6)), "logo.png")
        o.ESql("UPDATE usuarios.svempr SET oid_logo = " & oid & " WHERE oid_empr = 2")
        Try
            Dim e As New MyDAF.cL_Company(o)
            Assert.Equal(New Size(11, 6), e.logo_company.Size)
            ' Building cL_Company also puts the company name in the session.
            Assert.Equal("Empresa Demo Dos S.A.", o.cnx.aDatosSession.aNameEmpr)
        Finally
            o.ESql("UPDATE usuarios.svempr SET oid_logo = 0 WHERE oid_empr = 2")
            o.delFile(oid)
        End Try
    End Sub

    <Fact>
    Public Sub ModulesStayOffWithoutLicenceKeys()
        Dim o As MyDVR = AbrirSes(1, 1)
        Dim m As New MyDAF.cL_Modulos(o)
        ' Without licence keys, every module flag is off.
        Assert.Equal({False, False, False, False, False, False, False}, {m.Series, m.Stock, m.PDF, m.TPV, m.Agendas, m.Contable, m.TarifasParticulares})
        o.ESql("INSERT INTO usuarios.syscnfempresa (oid_empr, clave, opcion, valor) VALUES (1, 'ResPartes', 'value', '1'), (1, 'CnfEmprTarPar', 'ActivaTarPar', '1')")
        Try
            m = New MyDAF.cL_Modulos(o)
            ' ResPartes also needs the Series licence; TarifasParticulares is a company setting only.
            Assert.False(m.ResPartes)
            Assert.True(m.TarifasParticulares)
        Finally
            o.ESql("DELETE FROM usuarios.syscnfempresa WHERE clave IN ('ResPartes', 'CnfEmprTarPar')")
        End Try
    End Sub

    <Fact>
    Public Sub ShopSettingsAreSeededSavedAndDeleted()
        ' AbrirConLibs loads the company settings, which MyEcommVM relies on.
        Dim o As MyDVR = AbrirConLibs(2)
        Dim vm As New MyEcommVM
        ' Seeds the ec_tiendas settings for company 2 when they are missing (40 rows) and reads
        ' the defaults.
        vm.aLoadCnfToEmpr(2)
        Assert.Equal({"localhost", "3306", "618"}, {vm.aGetValue(MyEcommVM.eNVM.cnfDB_HostVM), vm.aGetValue(MyEcommVM.eNVM.cnfDB_PortVM), vm.aGetValue(MyEcommVM.eNVM.PS_OidCntPedCli)})
        Assert.Equal(40L, CLng(Uno(o, "SELECT COUNT(*) FROM usuarios.syscnfempresa WHERE oid_empr = 2 AND clave = 'ec_tiendas'")))
        vm.aPutValue(MyEcommVM.eNVM.cnfDB_PortVM, "3307")
        vm.aPutValue(MyEcommVM.eNVM.cnfFTP_FolderPS, "C:\tienda's")
        ' Saves the changed values. A second object reads back the apostrophe and backslash
        ' unchanged.
        vm.aUdpAllCnf()
        Dim vm2 As New MyEcommVM
        vm2.aLoadCnfToEmpr(2)
        Assert.Equal({"3307", "C:\tienda's"}, {vm2.aGetValue(MyEcommVM.eNVM.cnfDB_PortVM), vm2.aGetValue(MyEcommVM.eNVM.cnfFTP_FolderPS)})
        ' Removes every ec_tiendas row, not only company 2's.
        vm2.aDellAllCnf()
        Assert.Equal(0L, CLng(Uno(o, "SELECT COUNT(*) FROM usuarios.syscnfempresa WHERE clave = 'ec_tiendas'")))
    End Sub

End Class
