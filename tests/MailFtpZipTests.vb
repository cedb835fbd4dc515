Imports System.IO
Imports MyDvr3

' MyEmail, MySMS, MyFTP and MyZipIonic against the local servers of scripts/servers.sh (SMTP sink on
' 127.0.0.1:2525 saving to maildir/new, vsftpd on 127.0.0.1:2121) and the SmsGateway stand-in.
Public Module MailFtpZipComun
    Public ReadOnly Srv As String = If(Environment.GetEnvironmentVariable("SRVDIR"), "/tmp/mydvr-srv")

    Public Function Carpeta(nombre As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), "mfz-" & nombre & "-" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' The message the SMTP sink saved with this subject (waits for it a few seconds).
    Public Function Recibido(asunto As String) As String
        For i = 1 To 50
            For Each f In Directory.GetFiles(Path.Combine(Srv, "maildir", "new"))
                Dim t = File.ReadAllText(f)
                If t.Contains(asunto) Then Return t
            Next
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ' Closes the message boxes the library shows on this thread, keeping their texts.
    Public Function CerrandoMensajes(accion As Action) As List(Of String)
        Dim textos As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       textos.Add(String.Join("|", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
        Return textos
    End Function
End Module

Public Class MailFtpZipEmail

    Private ReadOnly oCone As MyDVR = Db.Abrir()

    Private Function Filas(oid As String) As DataTable
        Return oCone.LDT("SELECT * FROM agente.hadamail WHERE oid_mail = '" & oid & "' ORDER BY mtype, mdest")
    End Function

    Private Sub NuevoDoc(oid As Integer)
        oCone.ESql("DELETE FROM emp1.svdoc WHERE oid_doc = " & oid)
        oCone.ESql("INSERT INTO emp1.svdoc (oid_doc, tipo_doc, num_doc, fecha_doc) VALUES (" & oid & ", 'F', 17, '2026-03-05')")
    End Sub

    <Fact>
    Public Sub EnviarMail_llega_al_servidor_con_adjuntos_y_plantilla()
        Dim m As New MyEmail(oCone)
        Dim d = Carpeta("mail")
        File.WriteAllText(Path.Combine(d, "nota.txt"), "Adjunto desde disco")
        File.WriteAllText(Path.Combine(d, "factura.txt"), "Factura guardada en la base")
        Dim oidFich = oCone.addFile(Path.Combine(d, "factura.txt"))
        File.WriteAllText(Path.Combine(d, "plantilla.html"), "<html><body><h1>Plantilla de prueba</h1></body></html>")
        Dim oidPlan = oCone.addFile(Path.Combine(d, "plantilla.html"))
        NuevoDoc(880001)
        Dim asunto = "Prueba " & Guid.NewGuid.ToString("N")
        Dim origen = m.DeterminarOrigenEnvio("F", "emp1.", "880001", "17")
        Dim oid = m.RegistrarEmail("auditoria@localhost", "uno@example.com,dos@example.com", asunto, "Texto plano", origen,
                                   xOid_serv:="1", xCC:="tres@example.com", xAdjunto:=oidFich & "," & Path.Combine(d, "nota.txt"),
                                   xPlantilla:=oidPlan.ToString)
        Assert.NotEqual("", oid)
        Assert.Equal(3, Filas(oid).Rows.Count)
        Assert.Equal("0", oCone.LDT("SELECT estado_mail FROM emp1.svdoc WHERE oid_doc = 880001").Rows(0)(0).ToString)

        Assert.Equal("", m.EnviarMail(oid))

        Dim t = Recibido(asunto)
        Assert.NotNull(t)
        Assert.Contains("uno@example.com", t) : Assert.Contains("dos@example.com", t) : Assert.Contains("tres@example.com", t)
        Assert.Contains("factura.txt", t) : Assert.Contains("nota.txt", t)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Factura guardada en la base")), t)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Adjunto desde disco")), t)
        Assert.Contains("Plantilla de prueba", t)
        Assert.All(Filas(oid).Rows.Cast(Of DataRow), Sub(r) Assert.Equal("1", r("mstatus").ToString))
        Dim doc = oCone.LDT("SELECT oid_mail, estado_mail FROM emp1.svdoc WHERE oid_doc = 880001").Rows(0)
        Assert.Equal(oid, doc("oid_mail").ToString) : Assert.Equal("1", doc("estado_mail").ToString)
    End Sub

End Class
