Imports System.IO
Imports MyDvr3

' MyEmail, MySMS, MyFTP and MyZipIonic against the local servers of scripts/servers.sh (SMTP sink on
' 127.0.0.1:2525 saving to maildir/new, vsftpd on 127.0.0.1:2121) and the SmsGateway stand-in.
Public Module MailFtpZipComun
    ''' <summary>
    ''' Root folder of the local servers' files, where the SMTP sink's maildir and the FTP tree
    ''' live. The SRVDIR environment variable overrides the default.
    ''' </summary>
    Public ReadOnly Srv As String = If(Environment.GetEnvironmentVariable("SRVDIR"), "/tmp/mydvr-srv")

    ''' <summary>
    ''' Each call makes a new folder under the system temp path, named from the label and the first
    ''' eight hex digits of a new GUID. Repeated calls with one label therefore still get separate
    ''' folders.
    ''' </summary>
    Public Function Carpeta(nombre As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), "mfz-" & nombre & "-" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' The message the SMTP sink saved with this subject (waits for it a few seconds).
    Public Function Recibido(asunto As String) As String
        ' Polls up to 50 times at 100 ms apart, about five seconds in all, so a message written
        ' shortly after the send is still found.
        For i = 1 To 50
            For Each f In Directory.GetFiles(Path.Combine(Srv, "maildir", "new"))
                Dim t = File.ReadAllText(f)
                ' Matches a substring of the whole raw file. Callers therefore build subjects with
                ' a GUID, so an older message in the same maildir is not picked up.
                If t.Contains(asunto) Then Return t
            Next
            Threading.Thread.Sleep(100)
        Next
        ' Returned only after every poll has missed; callers turn this into a failure with
        ' Assert.NotNull.
        Return Nothing
    End Function

    ' Closes the message boxes the library shows on this thread, keeping their texts.
    Public Function CerrandoMensajes(accion As Action) As List(Of String)
        Ui.CerrarMensajes()
        ' The list is emptied before the action runs, so the copy returned below holds only what
        ' was added during it.
        Ui.Mensajes.Clear()
        accion()
        ' A copy is returned, so later clears of the shared list do not change what the caller is
        ' asserting on.
        Return New List(Of String)(Ui.Mensajes)
    End Function
End Module

''' <summary>
''' Each test builds its own MyEmail on the connection held by this instance. Documents 880001 to
''' 880005 in emp1.svdoc are recreated through NuevoDoc, so the tests can run again.
''' </summary>
Public Class MailFtpZipEmail

    ''' <summary>
    ''' Opened again for each test, since xUnit constructs a new instance of the class per test
    ''' method.
    ''' </summary>
    Private ReadOnly oCone As MyDVR = Db.Abrir()

    ''' <summary>
    ''' Sorted by mtype then mdest, so tests can compare rows as a fixed sequence. The oid is put
    ''' inside quotes as the string RegistrarEmail returns.
    ''' </summary>
    Private Function Filas(oid As String) As DataTable
        Return oCone.LDT("SELECT * FROM agente.hadamail WHERE oid_mail = '" & oid & "' ORDER BY mtype, mdest")
    End Function

    ''' <summary>
    ''' Deleting first lets a fixed oid be reused on every run without a duplicate-key failure.
    ''' Every recreated document gets type F and number 17.
    ''' </summary>
    Private Sub NuevoDoc(oid As Integer)
        oCone.ESql("DELETE FROM emp1.svdoc WHERE oid_doc = " & oid)
        oCone.ESql("INSERT INTO emp1.svdoc (oid_doc, tipo_doc, num_doc, fecha_doc) VALUES (" & oid & ", 'F', 17, '2026-03-05')")
    End Sub

    <Fact>
    Public Sub EnviarMail_llega_al_servidor_con_adjuntos_y_plantilla()
        Dim m As New MyEmail(oCone)
        Dim d = MailFtpZipComun.Carpeta("mail")
        File.WriteAllText(Path.Combine(d, "nota.txt"), "Adjunto desde disco")
        File.WriteAllText(Path.Combine(d, "factura.txt"), "Factura guardada en la base")
        ' addFile stores factura.txt in the database and returns its oid. That oid is passed as an
        ' attachment, whereas nota.txt is passed by its disk path.
        Dim oidFich = oCone.addFile(Path.Combine(d, "factura.txt"))
        File.WriteAllText(Path.Combine(d, "plantilla.html"), "<html><body><h1>Plantilla de prueba</h1></body></html>")
        Dim oidPlan = oCone.addFile(Path.Combine(d, "plantilla.html"))
        NuevoDoc(880001)
        Dim asunto = "Prueba " & Guid.NewGuid.ToString("N")
        ' Yields "F,emp1.,880001,17", which ties the registered mail to that svdoc row.
        Dim origen = m.DeterminarOrigenEnvio("F", "emp1.", "880001", "17")
        ' xAdjunto mixes a stored-file oid and a disk path in one comma list.
        ' xBorrarAdjuntos:=True is what leads to the stored file being removed after the send.
        Dim oid = m.RegistrarEmail("auditoria@localhost", "uno@example.com,dos@example.com", asunto, "Texto plano", origen,
                                   xOid_serv:="1", xCC:="tres@example.com", xAdjunto:=oidFich & "," & Path.Combine(d, "nota.txt"),
                                   xPlantilla:=oidPlan.ToString, xBorrarAdjuntos:=True)
        Assert.NotEqual("", oid)
        ' One row per recipient: two To addresses split from the comma list plus one CC, giving 3.
        Assert.Equal(3, Filas(oid).Rows.Count)
        ' Registering alone leaves the linked document at estado_mail 0; it turns to 1 only after
        ' a successful send.
        Assert.Equal("0", oCone.LDT("SELECT * FROM emp1.svdoc WHERE oid_doc = 880001").Rows(0)("estado_mail").ToString)

        ' An empty string means the send succeeded; failures return a non-empty message, as the
        ' no-server test shows.
        Assert.Equal("", m.EnviarMail(oid))
        ' Opening with FileShare.None throws if the mail code still holds nota.txt open, so a
        ' leaked handle fails the test here.
        Using New FileStream(Path.Combine(d, "nota.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None) : End Using   ' no longer held open

        Dim t = Recibido(asunto)
        Assert.NotNull(t)
        Assert.Contains("uno@example.com", t) : Assert.Contains("dos@example.com", t) : Assert.Contains("tres@example.com", t)
        Assert.Contains("factura.txt", t) : Assert.Contains("nota.txt", t)
        ' Attachments travel base64-encoded in the MIME body, so the test looks for the encoded
        ' bytes of each file's text rather than the plain text.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Factura guardada en la base")), t)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Adjunto desde disco")), t)
        ' The template file's heading must appear in the message that reached the sink.
        Assert.Contains("Plantilla de prueba", t)
        ' mstatus 1 marks every recipient row as sent.
        Assert.All(Filas(oid).Rows.Cast(Of DataRow), Sub(r) Assert.Equal("1", r("mstatus").ToString))
        ' After the send, the document holds this mail's oid and estado_mail goes from 0 to 1.
        Dim doc = oCone.LDT("SELECT oid_mail, estado_mail FROM emp1.svdoc WHERE oid_doc = 880001").Rows(0)
        Assert.Equal(oid, doc("oid_mail").ToString) : Assert.Equal("1", doc("estado_mail").ToString)
        ' del_attach 1: the stored attachment is deleted, the one on disk is left.
        Assert.Equal(0, oCone.LDT("SELECT * FROM agente.archivosdb WHERE oid_file = " & oidFich).Rows.Count)
        Assert.True(File.Exists(Path.Combine(d, "nota.txt")))
    End Sub

    <Fact>
    Public Sub CargarSMTP_y_GuardarSMTP_guardan_la_clave_con_Encripta()
        Dim m As New MyEmail(oCone)
        ' Server 1 is the seeded account pointing at the local sink. CargarSMTP returns True when
        ' the row exists and gives back the password in clear in _Pass.
        Assert.True(m.CargarSMTP("1"))
        Assert.Equal("127.0.0.1", m._Host) : Assert.Equal("2525", m._Port) : Assert.Equal("secret", m._Pass)
        ' Clears any row left from an earlier run, so the "A" save below inserts server 7 afresh.
        oCone.ESql("DELETE FROM agente.hadacom WHERE oid_serv = 7")
        m._Alias = "Otro" : m._User = "otro@localhost" : m._Pass = "clave" : m._Host = "localhost" : m._Port = "25" : m._SSL = True : m._TimeOut = 30
        ' With "A" a new row is written. The pass column must then equal oCone.Encripta of the
        ' clear password, not the clear text.
        m.GuardarSMTP("A", "7")
        Assert.Equal(oCone.Encripta("clave"), oCone.LDT("SELECT pass FROM agente.hadacom WHERE oid_serv = 7").Rows(0)(0).ToString)
        m._Host = "smtp.local" : m._SSL = False
        ' With "M" the same row is updated; the changed host and SSL flag must come back on the
        ' next load.
        m.GuardarSMTP("M", "7")
        ' A new MyEmail shows that the values come from the table, not from fields left set on m.
        Dim l As New MyEmail(oCone)
        l.CargarSMTP("7")
        Assert.Equal({"Otro", "otro@localhost", "clave", "smtp.local", "25"}, {l._Alias, l._User, l._Pass, l._Host, l._Port})
        Assert.False(l._SSL) : Assert.Equal(30, l._TimeOut)
        ' An id with no row resets the fields: the host becomes empty and _TimeOut falls back to
        ' 10.
        l.CargarSMTP("99")
        Assert.Equal("", l._Host) : Assert.Equal(10, l._TimeOut)
    End Sub

    <Fact>
    Public Sub RegistrarEmail_una_fila_por_destinatario_valido()
        Dim m As New MyEmail(oCone)
        ' Semicolons separate recipients too. The invalid CC is dropped, and the backslash path is
        ' stored with forward slashes.
        Dim oid = m.RegistrarEmail("auditoria@localhost", "uno@example.com;dos@example.com", "Asunto", "Texto", "",
                                   xCC:="no valido", xCCO:="oculto@example.com", xAdjunto:="\tmp\a.pdf")
        Dim t = Filas(oid)
        ' The order follows Filas' ORDER BY mtype, mdest: cco sorts before to, and dos before uno.
        ' No cc row appears, because its address was invalid.
        Assert.Equal({"cco:oculto@example.com", "to:dos@example.com", "to:uno@example.com"},
                     t.Rows.Cast(Of DataRow).Select(Function(r) r("mtype") & ":" & r("mdest")).ToArray())
        ' Every recipient row of one mail carries the same attachment value.
        Assert.All(t.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("/tmp/a.pdf", r("oid_attach").ToString))
        Assert.All(t.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("0", r("mstatus").ToString))
        Assert.Equal("", m.ValidarEmail("uno@example.com"))
        ' ValidarEmail checks a single address, so a comma list is rejected with a non-empty
        ' message.
        Assert.NotEqual("", m.ValidarEmail("uno@example.com,dos@example.com"))
    End Sub

    <Fact>
    Public Sub EnviarMail_sin_servidor_marca_error_y_DelEmail_suelta_el_documento()
        Dim m As New MyEmail(oCone)
        NuevoDoc(880002)
        ' Server 99 has no row, as the CargarSMTP test shows, so this send must fail. The explicit
        ' date argument becomes the document's fecha_mail.
        Dim oid = m.RegistrarEmail("auditoria@localhost", "uno@example.com", "Sin servidor", "Texto",
                                   m.DeterminarOrigenEnvio("F", "emp1.", "880002", "18"), "2026-03-06 09:15:00", xOid_serv:="99")
        Assert.Equal(New Date(2026, 3, 6, 9, 15, 0), oCone.LDT("SELECT fecha_mail FROM emp1.svdoc WHERE oid_doc = 880002").Rows(0)(0))
        Assert.NotEqual("", m.EnviarMail(oid))
        Dim r = Filas(oid).Rows(0)
        ' mstatus 2 with a non-empty minci is the failed state; the document still stays linked to
        ' the mail.
        Assert.Equal("2", r("mstatus").ToString) : Assert.NotEqual("", r("minci").ToString)
        Assert.Equal(oid, oCone.LDT("SELECT oid_mail FROM emp1.svdoc WHERE oid_doc = 880002").Rows(0)(0).ToString)
        ' DelEmail removes the recipient rows and unlinks the document, resetting oid_mail,
        ' estado_mail and fecha_mail to the values checked next.
        m.DelEmail(oid)
        Assert.Equal(0, Filas(oid).Rows.Count)
        Dim doc = oCone.LDT("SELECT oid_mail, estado_mail, fecha_mail FROM emp1.svdoc WHERE oid_doc = 880002").Rows(0)
        Assert.Equal({"0", "-1", "1980"}, {doc(0).ToString, doc(1).ToString, CDate(doc(2)).Year.ToString})
        ' A mail without an origin, or a mailing's ("tipo,tabla"), is deleted all the same.
        For Each origen In {"", m.DeterminarOrigenEnvio("M", "emp1.tmpmailing")}
            ' No svdoc row is linked here, so only the hadamail rows are at stake.
            Dim otro = m.RegistrarEmail("auditoria@localhost", "uno@example.com", "Sin enlace", "Texto", origen)
            m.DelEmail(otro)
            Assert.Equal(0, Filas(otro).Rows.Count)
        Next
    End Sub

    <Fact>
    Public Sub EnviaMailing_escribe_el_log_y_avisa_de_los_no_enviados()
        Dim m As New MyEmail(oCone)
        Dim carpetaLog = Path.GetFullPath("C:/ArchivosDRARITEC")   ' where Mono puts C:\ArchivosDRARITEC
        Directory.CreateDirectory(carpetaLog)
        ' The logs already present are recorded, so the one this mailing writes can be singled out
        ' afterwards by set difference.
        Dim antes = Directory.GetFiles(carpetaLog, "EnvioMailing*.log")
        NuevoDoc(880003) : NuevoDoc(880004)
        ' IF NOT EXISTS plus the DELETE give an empty mailing table on every run. Its rows map
        ' each mail to a document number and a document oid.
        oCone.ESql("CREATE TABLE IF NOT EXISTS emp1.tmpmailing (oid_cue INT, oid_mail INT, num_doc VARCHAR(20), oid_empresa INT, oid_doc INT)")
        oCone.ESql("DELETE FROM emp1.tmpmailing")
        Dim origen = m.DeterminarOrigenEnvio("M", "emp1.tmpmailing")
        Dim asunto = "Mailing " & Guid.NewGuid.ToString("N")
        ' Both mails share one subject. Only the one on server 1 can leave; the one on server 99
        ' must fail.
        Dim bueno = m.RegistrarEmail("auditoria@localhost", "cliente@example.com", asunto, "Texto", origen, xOid_serv:="1")
        Dim malo = m.RegistrarEmail("auditoria@localhost", "otro@example.com", asunto, "Texto", origen, xOid_serv:="99")
        ' Row 607 links the good mail to document 880003. Row 608 links the failing mail to 880004
        ' with number A-4, which the warning must name.
        oCone.ESql("INSERT INTO emp1.tmpmailing VALUES (607, " & bueno & ", 'A-3', 1, 880003), (608, " & malo & ", 'A-4', 1, 880004)")
        ' EnviaMailing reports problems in a message box; CerrandoMensajes closes it and keeps its
        ' text for the checks below.
        Dim avisos = CerrandoMensajes(Sub() m.EnviaMailing("emp1.tmpmailing"))
        Assert.NotNull(Recibido(asunto))
        ' Exactly one notice is expected, even though one mail was sent and one was not.
        Assert.Contains("Información mailing|Han habido problemas", Assert.Single(avisos))
        Assert.Contains("A-4", avisos(0))
        ' Except(antes) leaves only the log this run created; Single fails if none or several
        ' appeared.
        Dim log = File.ReadAllText(Directory.GetFiles(carpetaLog, "EnvioMailing*.log").Except(antes).Single())
        ' Each log line pads the status to a fixed width before the mail oid, hence the runs of
        ' spaces.
        Assert.Contains("OK       " & bueno, log) : Assert.Contains("ERROR    " & malo, log)
        Assert.Contains("TOTAL MAILS ENVIADOS: 1", log) : Assert.Contains("DOCUMENTOS NO ENVIADOS: A-4", log)
        ' Each document is linked to its own mail; the one whose mail never left is not marked as sent.
        Assert.Equal(bueno & " 1|0 -1", String.Join("|", oCone.LDT("SELECT oid_mail, estado_mail FROM emp1.svdoc WHERE oid_doc IN (880003, 880004) ORDER BY oid_doc").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1))))
        ' EnviaMailing drops the mailing table when it finishes, so SHOW TABLES finds nothing.
        Assert.Equal(0, oCone.LDT("SHOW TABLES FROM emp1 LIKE 'tmpmailing'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Determinar_origen_texto_asunto_y_fecha()
        Dim m As New MyEmail(oCone)
        NuevoDoc(880005)
        ' The origin is the four parts joined by commas. An empty type gives an empty origin, and
        ' type M takes only the table.
        Assert.Equal("F,emp1.,880005,17", m.DeterminarOrigenEnvio("F", "emp1.", "880005", "17"))
        Assert.Equal("", m.DeterminarOrigenEnvio("", "emp1.", "880005", "17"))
        Assert.Equal("M,emp1.lista", m.DeterminarOrigenEnvio("M", "emp1.lista"))
        Assert.Equal("DAFWin: Envio de la factura 17", m.DeterminarAsuntoMail("F", "17"))
        ' The body is built from the type and number and ends with the company's name. Type A,
        ' unlike F, gives an empty body.
        Dim texto = m.DeterminarTextoMail("F", "emp1.", "880005", "17")
        Assert.Contains("Factura número: 17", texto) : Assert.EndsWith("Empresa Demo Uno S.L.", texto)
        Assert.Equal("", m.DeterminarTextoMail("A", "emp1.", "880005", "17"))
        ' The days are read as dd/MM/yyyy, as on the Spanish machines the program runs on.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            ' For "20,5" the next listed day on or after today is chosen. On the 12th that is the
            ' 20th of this month; on the 25th it is the 5th of next month. The added 86399 seconds
            ' put the result at 23:59:59.
            Dim hoy = Date.Today
            Dim esperado = If(hoy.Day <= 20, New Date(hoy.Year, hoy.Month, 20), New Date(hoy.Year, hoy.Month, 5).AddMonths(1))
            Assert.Equal(esperado.AddSeconds(86399), m.DeterminarFechaEnvio("20,5"))
            ' With no days given, the result is the end of today.
            Assert.Equal(hoy.AddSeconds(86399), m.DeterminarFechaEnvio())
        Finally
            ' Restored in Finally, so a failed assertion does not leave es-ES on the thread for
            ' later tests.
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

End Class

Public Class MailFtpZipSms

    Private ReadOnly oCone As MyDVR = Db.Abrir()

    Public Sub New()
        ' The company is set before aLoadObjDB, so the load uses oid_empr 1, the same company the
        ' SMS options are read under below.
        oCone.cnx.aDatosSession.OidEmpr = 1
        oCone.aLoadObjDB()
        ' No request may reach the public gateway: the tests' config points MySMS at the stand-in.
        Assert.Equal("http://127.0.0.1:2580/api/http", Configuration.ConfigurationManager.AppSettings("SmsGatewayUrl"))
    End Sub

    ''' <summary>
    ''' Saves the account settings, the credit and one stored message through one MySMS, then
    ''' returns a second one. The tests therefore read what was persisted, not the fields just set.
    ''' </summary>
    Private Function Guardada() As MySMS
        Dim s As New MySMS(oCone, 1)
        s._dominio = "dom1" : s._login = "usuario" : s._password = "clave" : s._remitente = "Demo"
        s._creditoEmpresa = 50
        ' The cast lets a row be added to the stored-messages table before SaveDatSMS writes it.
        CType(s._dtMensajesGuardados, DataTable).Rows.Add("Su cita es mañana")
        s.SaveDatSMS()
        Return New MySMS(oCone, 1)
    End Function

    <Fact>
    Public Sub SendSMS_llega_a_la_pasarela_y_queda_el_historico()
        Dim s = Guardada()
        Assert.Equal({"dom1", "usuario", "clave", "Demo"}, {s._dominio, s._login, s._password, s._remitente})
        Assert.Equal(50, s._creditoEmpresa)
        Assert.Equal("Su cita es mañana", CType(s._dtMensajesGuardados, DataTable).Rows(0)("mensaje"))
        ' The SMS password is kept encrypted with Encripta under option AgUsSMSPwrd.
        Assert.Equal(oCone.Encripta("clave"), oCone.LDT("SELECT valor FROM usuarios.syscnfempresa WHERE oid_empr = 1 AND opcion = 'AgUsSMSPwrd'").Rows(0)(0))
        ' The gateway is built with the same account values as the saved ones and a credit of 10,
        ' as the rejected-account test confirms through g.Credito.
        Using g As New SmsGateway(2580, "dom1", "usuario", "clave", 10)
            Assert.True(s.SendSMS("34600111222", "Cita mañana a las 10:00 & gracias"))
            Dim p = g.Peticiones(0)
            ' The text arrives unchanged, ampersand and accented letters included, so the request
            ' parameters must be encoded correctly.
            Assert.Equal({"sendsms", "34600111222", "Cita mañana a las 10:00 & gracias", "Demo"}, {p("cmd"), p("dest"), p("msg"), p("senderId")})
            ' A credit query follows the send; one message spent leaves 9 of the gateway's 10.
            Assert.Equal("getcredit", g.Peticiones(1)("cmd"))
            Assert.Equal(9, s._creditoPdteConsumo)
        End Using
        ' Clears rows from earlier runs, so Rows(0) below is the entry just written.
        oCone.ESql("DELETE FROM agente.agentfs WHERE idperuser = 77")
        s.registrarHistorico(77, "34600111222", "Cita mañana")
        Dim h = oCone.LDT("SELECT std, medio, txtntfs, rlts, fhntfs FROM agente.agentfs WHERE idperuser = 77").Rows(0)
        ' std 1 and rlts "procesado" mark a processed notification, and fhntfs is stamped with
        ' today.
        Assert.Equal({"1", "34600111222", "Cita mañana", "procesado"}, {h(0).ToString, h(1), h(2), h(3)})
        Assert.Equal(Date.Today, CDate(h(4)).Date)
    End Sub

    <Fact>
    Public Sub SendSMS_con_cuenta_rechazada_da_False_y_credito_0()
        Dim s = Guardada()
        ' This password differs from the saved one, so the gateway rejects the account and its
        ' credit stays at 10.
        Using g As New SmsGateway(2580, "dom1", "usuario", "otra", 10)
            Assert.False(s.SendSMS("34600111222", "Hola"))
            Assert.StartsWith("ERROR", s._respuestaSMS)
            Assert.Equal(0, s._creditoPdteConsumo)
            Assert.Equal(10, g.Credito)
        End Using
    End Sub

End Class

Public Class MailFtpZipFtp

    ''' <summary>
    ''' Raiz is the server folder behind Url, so uploads can be checked on disk without going
    ''' through FTP.
    ''' </summary>
    Private Const Url As String = "ftp://127.0.0.1:2121/pub/"
    Private ReadOnly Raiz As String = Path.Combine(Srv, "ftp", "pub")

    Private Function Nuevo(Optional activa As Boolean = False) As MyFTP
        Dim d = "t" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim f As New MyFTP("127.0.0.1:2121/pub/" & d & "/", "anonymous", "test@localhost", activa, "2121")
        Assert.Equal("", New MyFTP(Url, "anonymous", "x", False).CreateFTPDirectory(d))
        Return f
    End Function

    <Fact>
    Public Sub Subir_listar_bajar_renombrar_y_borrar()
        Dim f = Nuevo()
        Dim local = MailFtpZipComun.Carpeta("ftp")
        ' 512 bytes run through 0 to 255 twice, so any byte dropped or altered in transfer shows
        ' in the comparison.
        Dim bytes = Enumerable.Range(0, 512).Select(Function(i) CByte(i Mod 256)).ToArray()
        File.WriteAllBytes(Path.Combine(local, "datos.bin"), bytes)
        Assert.Equal("", f.UploadFile(Path.Combine(local, "datos.bin"), "datos.bin"))
        Assert.Equal("", f.CreateFTPDirectory("sub"))
        Assert.Equal("", f.UploadFile(Path.Combine(local, "datos.bin"), "copia.bin", f.xUrlOrIP & "sub/"))
        ' Cutting Url's length from xUrlOrIP leaves the test folder's name, which maps the upload
        ' to its file under Raiz.
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(Raiz, f.xUrlOrIP.Substring(Url.Length), "sub", "copia.bin")))

        Dim arbol = f.ReadFolders("")
        Assert.Equal("datos.bin", Assert.Single(arbol.Files).NameFile)
        ' SizeKb is the byte count over 1024: 512 gives 0.5.
        Assert.Equal(512, arbol.Files(0).SizeBytes) : Assert.Equal(0.5, arbol.Files(0).SizeKb)
        Assert.Equal("sub", Assert.Single(arbol.Folders).NameFolder)
        Assert.Equal("copia.bin", Assert.Single(arbol.Folders(0).Files).NameFile)
        Dim ficheros() As MyFTP.MyFTPFiles = Nothing
        f.TakeFiles("sub/", ficheros)
        ' PathFile is the folder as given plus "/" and the name, so passing "sub/" yields a double
        ' slash.
        Assert.Equal(f.xUrlOrIP & "sub/" & "/copia.bin", Assert.Single(ficheros).PathFile)
        Dim tv As New TreeView
        f.LoadTreeView("", tv)
        Assert.Equal("Root", tv.Nodes(0).Text)
        ' Under the Root node, folders come before files.
        Assert.Equal({"sub", "datos.bin"}, tv.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        Assert.True(f.CompruebaConexionFTP()) : Assert.True(f.CompruebaUserFTP())

        Assert.Equal("", f.DownloadFile(local, "copia.bin", f.xUrlOrIP & "sub"))
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(local, "copia.bin")))

        ' The folder is renamed, then emptied before it is deleted. NroFileds 0 afterwards shows
        ' the test folder holds nothing again.
        Assert.Equal("", f.RenameFTPDirectory(f.xUrlOrIP & "sub", "otro"))
        Assert.Equal("", f.DeleteFileFTP(f.xUrlOrIP & "otro/copia.bin"))
        Assert.Equal("", f.DeleteFTPDirectory(f.xUrlOrIP & "otro"))
        Assert.Equal("", f.DeleteFileFTP(f.xUrlOrIP & "datos.bin"))
        Assert.Equal(0L, f.ReadFolders("").NroFileds)
    End Sub

    <Fact>
    Public Sub Modo_activo_y_errores()
        Dim f = Nuevo(True)
        Dim local = MailFtpZipComun.Carpeta("ftpa")
        File.WriteAllText(Path.Combine(local, "a.txt"), "activo")
        Assert.Equal("", f.UploadFile(Path.Combine(local, "a.txt"), "a.txt"))
        Assert.Equal("a.txt", Assert.Single(f.ReadFolders("").Files).NameFile)
        ' A missing local file gives back a message instead of throwing.
        Assert.Equal("El fichero no existe", f.UploadFile(Path.Combine(local, "no.txt"), "no.txt"))
        ' A missing local folder and a missing remote file both return text starting "Err,". Only
        ' the remote case also shows a message box, counted below.
        Assert.Equal("Err, El directorio local no existe", f.DownloadFile(Path.Combine(local, "no"), "a.txt"))
        Dim avisos = CerrandoMensajes(Sub() Assert.Equal("Err, No existe el fichero en el servidor FTP", f.DownloadFile(local, "no.txt")))
        Assert.Single(avisos)
        ' A blank path is taken as the root and refused.
        Assert.Equal("No es posible borrar el Root", f.DeleteFTPDirectory(" "))
        Assert.NotEqual("", f.DeleteFTPDirectory(f.xUrlOrIP & "no"))
        ' This port is expected to be closed. Both checks then give False, and ReadFolders returns
        ' Nothing with the error kept in xLastErr.
        Dim cerrado As New MyFTP("ftp://127.0.0.1:2199/", "anonymous", "x", False, "2199")
        Assert.False(cerrado.CompruebaConexionFTP()) : Assert.False(cerrado.CompruebaUserFTP())
        Assert.Null(cerrado.ReadFolders("")) : Assert.NotEqual("", cerrado.xLastErr)
    End Sub

End Class

Public Class MailFtpZipZip

    ''' <summary>
    ''' Each test instance has its own folder and event list, so the event checks see only the
    ''' current test's events.
    ''' </summary>
    Private ReadOnly d As String = MailFtpZipComun.Carpeta("zip")
    Private ReadOnly eventos As New List(Of String)

    Private Function Fich(nombre As String, texto As String) As String
        Dim p = Path.Combine(d, nombre)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, texto)
        Return p
    End Function

    ''' <summary>
    ''' Every handler adds one line per raised event, so a test can compare the exact order and
    ''' arguments of the events.
    ''' </summary>
    Private Function Zip(nombre As String) As MyZipIonic
        Dim z As New MyZipIonic(Path.Combine(d, nombre))
        AddHandler z.Comprimiendo, Sub(n) eventos.Add("Comprimiendo " & n)
        AddHandler z.InicioGuardado, Sub(f, n) eventos.Add("InicioGuardado " & Path.GetFileName(f) & " " & n)
        AddHandler z.FinalGuardado, Sub(f, n) eventos.Add("FinalGuardado " & Path.GetFileName(f) & " " & n)
        AddHandler z.Descomprimiendo, Sub() eventos.Add("Descomprimiendo")
        Return z
    End Function

    ''' <summary>
    ''' Reads the entry names with the library directly and sorts them, so the checks depend neither
    ''' on MyZipIonic nor on entry order.
    ''' </summary>
    Private Function Entradas(nombre As String) As String()
        Using z = Ionic.Zip.ZipFile.Read(Path.Combine(d, nombre))
            Return z.EntryFileNames.OrderBy(Function(x) x).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Comprimir_eliminar_y_extraer()
        Dim z = Zip("a.zip")
        Assert.Equal("", z.añadeEnZip(New List(Of String) From {Fich("a.txt", "uno"), Fich("b.txt", "dos"), Fich("c.txt", "tres")}))
        z.salvarFile()
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, Entradas("a.zip"))
        ' Adding raises one Comprimiendo with 0; the save then raises its start and end events
        ' with the entry count 3.
        Assert.Equal({"Comprimiendo 0", "InicioGuardado a.zip 3", "FinalGuardado a.zip 3"}, eventos)
        Dim z0 = Zip("sin/a.zip")   ' a folder that does not exist, then a file for a folder: the save fails and says so
        Assert.Equal("", z0.añadeEnZip(New List(Of String) From {Fich("a.txt", "uno")}))
        Assert.ThrowsAny(Of Exception)(Sub() z0.salvarFile())
        ' A self-extractor path that runs through an existing file as if it were a folder also
        ' makes the save throw.
        Assert.ThrowsAny(Of Exception)(Sub() Zip("a.zip").salvarFile(Path.Combine(d, "a.zip", "a.exe"), True))

        Dim z2 = Zip("a.zip")
        ' Opening an existing archive loads its entry count into _NumFiles.
        Assert.Equal(3, z2._NumFiles)
        Assert.Equal("", z2.eliminadeFichero(New List(Of String) From {"b.txt"}))
        z2.salvarFile()   ' like every change, the removal is kept by salvarFile
        Assert.Equal({"a.txt", "c.txt"}, Entradas("a.zip"))

        Dim sal = Path.Combine(d, "sal")
        eventos.Clear()
        ' Extracting a single entry raises two events in all.
        Assert.Equal("", Zip("a.zip").extraeFile(New List(Of String) From {"c.txt"}, MyZipIonic.TExtratZip.Sobreescribe, sal))
        Assert.Equal({"c.txt"}, Directory.GetFiles(sal).Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.Equal(2, eventos.Count)

        File.WriteAllText(Path.Combine(sal, "c.txt"), "cambiado")
        Dim z3 = Zip("a.zip")
        ' NOSobreescribe extracts a.txt but leaves the changed c.txt alone; Sobreescribe then
        ' restores the archived text.
        Assert.Equal("", z3.descomprimir(MyZipIonic.TExtratZip.NOSobreescribe, sal))
        Assert.Equal({"uno", "cambiado"}, {File.ReadAllText(Path.Combine(sal, "a.txt")), File.ReadAllText(Path.Combine(sal, "c.txt"))})
        Assert.Equal("", z3.descomprimir(MyZipIonic.TExtratZip.Sobreescribe, sal))
        Assert.Equal("tres", File.ReadAllText(Path.Combine(sal, "c.txt")))
    End Sub

    <Fact>
    Public Sub Carpetas_clave_nivel_actualizar_y_autoextraible()
        Fich("docs/x.txt", "equis") : Fich("docs/sub/y.txt", "ye")
        Dim z = Zip("c.zip")
        ' Level 0 stores the data uncompressed, so with a password the stored size is the plain
        ' size plus the 12-byte encryption header checked below.
        z._PasswordFile = "clave" : z._NivelCompresion = 0
        Assert.Equal("", z.añadeEnZip(Path.Combine(d, "docs"), "carpeta"))
        z.salvarFile()
        ' Adding a folder under "carpeta" keeps its subfolders, and each directory becomes an
        ' entry of its own.
        Assert.Equal({"carpeta/", "carpeta/sub/", "carpeta/sub/y.txt", "carpeta/x.txt"}, Entradas("c.zip"))
        Using l = Ionic.Zip.ZipFile.Read(Path.Combine(d, "c.zip"))
            Dim e = l("carpeta/sub/y.txt")
            Assert.True(e.UsesEncryption) : Assert.Equal(e.UncompressedSize, e.CompressedSize - 12)
        End Using
        Dim sal = Path.Combine(d, "sal")
        Dim z1 = Zip("c.zip") : z1._PasswordFile = "clave"
        Assert.Equal("", z1.descomprimir(MyZipIonic.TExtratZip.Sobreescribe, sal))
        Assert.Equal("ye", File.ReadAllText(Path.Combine(sal, "carpeta", "sub", "y.txt")))
        Assert.Equal("", z1.descomprimir(MyZipIonic.TExtratZip.Sobreescribe, sal))   ' the encrypted entries overwrite too
        Assert.Equal("", z1.extraeFile(New List(Of String) From {"carpeta/x.txt"}, MyZipIonic.TExtratZip.Sobreescribe, sal))
        ' Adding to the existing c.zip returns a message starting "Ya existe el fichero" rather
        ' than an empty string.
        Assert.StartsWith("Ya existe el fichero", Zip("c.zip").añadeEnZip(New List(Of String) From {Fich("z.txt", "zeta")}, "otra"))

        Dim z2 = Zip("d.zip")
        Assert.Equal("", z2.añadeEnZip(New List(Of String) From {Fich("z.txt", "zeta")}, "otra"))
        z2.salvarFile()
        Assert.Equal({"otra/z.txt"}, Entradas("d.zip"))
        ' actualizadeFichero resolves "otra/z.txt" against the current directory, so the directory
        ' is switched to d and restored in Finally.
        Dim cwd = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = d
            Fich("otra/z.txt", "zeta nueva")
            Dim z3 = Zip("d.zip")
            Assert.Equal("", z3.actualizadeFichero(New List(Of String) From {"otra/z.txt"}))
            z3.salvarFile()
        Finally
            Environment.CurrentDirectory = cwd
        End Try
        Zip("d.zip").descomprimir(MyZipIonic.TExtratZip.Sobreescribe, sal)
        Assert.Equal("zeta nueva", File.ReadAllText(Path.Combine(sal, "otra", "z.txt")))

        ' bytes(150000) holds 150001 elements. Seeded random data barely compresses, so a
        ' 65536-byte split size gives three segments: g.z01, g.z02 and the final g.zip.
        Dim bytes(150000) As Byte : Call New Random(1).NextBytes(bytes)
        File.WriteAllBytes(Path.Combine(d, "g.bin"), bytes)
        Dim z4 = Zip("g.zip")
        z4._SizeFile = 65536
        Assert.Equal("", z4.añadeEnZip(New List(Of String) From {Path.Combine(d, "g.bin")}))
        z4.salvarFile()
        Assert.Equal({"g.z01", "g.z02", "g.zip"}, Directory.GetFiles(d, "g.z*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())

        ' Passing an .exe path and True writes a self-extracting copy that holds the same entries.
        Zip("d.zip").salvarFile(Path.Combine(d, "d.exe"), True)
        Assert.Equal({"otra/z.txt"}, Entradas("d.exe"))
        Assert.True(New FileInfo(Path.Combine(d, "d.zip")).Length < 1000)   ' the zip itself stays a plain zip
        ' The save events name the .exe target with its one entry.
        Assert.Contains("FinalGuardado d.exe 1", eventos)
    End Sub

End Class
