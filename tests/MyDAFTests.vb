Imports MyDvr3

' The suite's host as a program starts it: a MyDVR on the local MariaDB with the user and company chosen
' for this PC, and MyDAF loading the plug-in stand-ins beside the program. Modal windows (message boxes,
' the stand-ins' dialogs) are answered with Respuesta and their texts kept in Mensajes.
Public Module MyDAFHost
    ''' <summary>
    ''' Each modal form the timer finds adds one entry: its type name, caption, the msgbox_text
    ''' field when the type has one, then the texts of its top-level controls, all joined by "|".
    ''' Tests match entries with StartsWith or Contains.
    ''' </summary>
    Public Mensajes As New List(Of String)
    ''' <summary>
    ''' Given as DialogResult to every modal form the timer finds. Sesion puts it back to OK, so a
    ''' test's switch to Cancel affects only the dialogs that open after that switch.
    ''' </summary>
    Public Respuesta As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Every MyDVR opened through Sesion is kept here, so that MyDAFPrueba.Dispose can remove the
    ''' saved PC row and close each one.
    ''' </summary>
    Public Conexiones As New List(Of MyDVR)
    ''' <summary>
    ''' One timer per thread. A Windows Forms timer ticks on the thread that created it, and only
    ''' while that thread pumps messages, which a modal dialog's loop does.
    ''' </summary>
    <ThreadStatic> Private Cerrador As Timer

    ''' <summary>
    ''' Repeated calls on one thread reuse the running timer, so only one closer ever answers the
    ''' dialogs shown on that thread.
    ''' </summary>
    Public Sub ResponderDialogos()
        If Cerrador IsNot Nothing Then Return
        ' A 5 ms interval answers a dialog almost as soon as it is shown. The blocked ShowDialog
        ' call then returns with Respuesta.
        Cerrador = New Timer With {.Interval = 5}
        AddHandler Cerrador.Tick, Sub()
                                      ' OpenForms is copied first, because a modal form closes
                                      ' once its DialogResult is set and would otherwise change
                                      ' the collection while it is being walked.
                                      For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If f.Modal Then
                                              ' The non-public field is read only when the form's
                                              ' own type declares it. Otherwise nothing is written
                                              ' for it, not even the separator.
                                              Dim t = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                              ' For example, a modal TarifaF4 form captioned
                                              ' "TarifaF4" gives an entry starting
                                              ' "TarifaF4|TarifaF4", which the modal-form test
                                              ' looks for.
                                              Mensajes.Add(f.GetType.Name & "|" & f.Text & "|" & If(t Is Nothing, "", t.GetValue(f) & "|") & String.Join("|", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                              ' Setting DialogResult on a modal form ends its
                                              ' ShowDialog with that value, just as a button press
                                              ' would.
                                              f.DialogResult = Respuesta
                                          End If
                                      Next
                                  End Sub
        Cerrador.Start()
    End Sub

    ''' <summary>
    ''' Disposing stops the ticks. Clearing the slot lets the next ResponderDialogos on this thread
    ''' start a new timer instead of returning early.
    ''' </summary>
    Public Sub Parar()
        If Cerrador Is Nothing Then Return
        Cerrador.Dispose()
        Cerrador = Nothing
    End Sub

    ' The library's own connection (MdlMyDVR.xConeMyDvr), as the modules reach it.
    Public Property Cone As MyDVR
        Get
            ' The field is Shared, so reflection reads and writes it with no instance.
            Return Campo.GetValue(Nothing)
        End Get
        Set(value As MyDVR)
            Campo.SetValue(Nothing, value)
        End Set
    End Property
    ''' <summary>
    ''' Found once, when the module is first used: the non-public static field of MyDvr3.MdlMyDVR,
    ''' looked up in the assembly that defines MyDVR.
    ''' </summary>
    Private ReadOnly Campo As Reflection.FieldInfo = GetType(MyDVR).Assembly.GetType("MyDvr3.MdlMyDVR").GetField("xConeMyDvr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

    ''' <summary>
    ''' A full start: the session from Sesion, then every module loaded on it. Tests that need a
    ''' partial load call Sesion and the narrower loader themselves.
    ''' </summary>
    Public Function Abrir(Optional ByVal pEmpr As Long = 1) As MyDVR
        Dim c As MyDVR = Sesion(pEmpr)
        c.aMyDAF.aLoadAssemblys(c)
        Return c
    End Function
    ' A connection with the user and company saved for this PC, before any module is loaded.
    Public Function Sesion(Optional ByVal pEmpr As Long = 1) As MyDVR
        ' The closer must be running before anything can show a dialog, because even opening the
        ' session may raise one.
        ResponderDialogos()
        ' Each test starts with no recorded dialogs and with OK as the answer.
        Mensajes.Clear() : Respuesta = DialogResult.OK
        Dim c As MyDVR = Db.Abrir()
        ' Recorded before the calls below, so the connection is still closed by Dispose if one of
        ' them throws.
        Conexiones.Add(c)
        ' Saves company pEmpr and user 1 for this PC. The next line reads them back into this
        ' connection's session, as a program does at start.
        c.aSaveOidEmprUserForPC(pEmpr, 1)
        c.aGetOidEmprUserForPC()
        Return c
    End Function

    ''' <summary>
    ''' Finds the first open form by full type name, for example "Agente.AgendaTel". It gives
    ''' Nothing when none is open.
    ''' </summary>
    Public Function Abierta(ByVal pNombre As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.FullName = pNombre)
    End Function
End Module

' Ui's message closer (started by the form tests on this same thread) would answer these tests' dialogs
' with Cancel: it is paused while each of them runs. After each test the user and company saved for this PC
' are removed, its connections closed and the library's connection given back as it was.
Public MustInherit Class MyDAFPrueba
    Implements IDisposable
    ''' <summary>
    ''' Read when the test instance is built, before the test body changes Cone, so Dispose can put
    ''' the library's connection back as it found it.
    ''' </summary>
    Private ReadOnly Previa As MyDVR = MyDAFHost.Cone
    Public Sub New()
        Ui.Pausado = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped before the pause is lifted, so the two closers are never running on
        ' this thread together.
        MyDAFHost.Parar()
        Ui.Pausado = False
        ' The saved row belongs to the PC and not to a connection, so one delete through the first
        ' connection is enough. A test that opened nothing has nothing to remove.
        If MyDAFHost.Conexiones.Count > 0 Then MyDAFHost.Conexiones(0).aDelOidEmprUserForPC()
        MyDAFHost.Conexiones.ForEach(Sub(c) c.CerrarConexion())
        MyDAFHost.Conexiones.Clear()
        ' Put back only after the test's connections are closed.
        MyDAFHost.Cone = Previa
    End Sub
End Class

''' <summary>
''' Checks that a full load fills every module holder on the connection and points the library's
''' connection at it.
''' </summary>
Public Class MyDAFLoadTests
    Inherits MyDAFPrueba

    <Fact>
    Public Sub LoadAssemblysCreatesEveryModuleOnTheConnection()
        ' Cleared first, so that the Same check further down proves the load itself set the
        ' connection.
        MyDAFHost.Cone = Nothing
        Dim c = MyDAFHost.Abrir()
        Dim d = c.aMyDAF
        ' The nineteen holders are taken as Object, so oDLLfsc is late-bound. Each must have its
        ' plug-in loaded.
        For Each o As Object In {d.oAccount, d.oAgCmd, d.oAgUs, d.oAgBuilder, d.oArticulos, d.oCatalogos, d.oDocumentos, d.oFabricacion,
                                 d.oInformes, d.oMaestros, d.oPartes, d.oPDA, d.oSistema, d.oTPV, d.oHada, d.oAgDoc, d.oAgApp, d.oComp, d.oGoDAF}
            Assert.NotNull(o.oDLLfsc)
        Next
        ' oGetObj builds an object by class name from that module's own assembly.
        Assert.Equal("Daf.Fabricacion.ToFab", d.oFabricacion.oGetObj("ToFab").GetType.FullName)
        Assert.Equal("DRARITECCompNet.NewObjCompNet", d.oComp.oGetObj("NewObjCompNet").GetType.FullName)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        ' Company 1 and user 1, saved by Sesion, come back with their names from the demo data.
        Assert.Equal("Empresa Demo Uno S.L.", d.oEmpresa.Name)
        Assert.Equal("admin", d.oUsuario.Name)
    End Sub

    <Fact>
    Public Sub AgUsAndOnDemandLoadsSetTheLibraryConnection()
        MyDAFHost.Cone = Nothing
        Dim c = MyDAFHost.Sesion()
        ' The AgUs load also brings in the Documentos module.
        c.aMyDAF.aLoadAssemblysAgUs(c)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        Assert.NotNull(c.aMyDAF.oDocumentos.oDLLfsc)

        MyDAFHost.Cone = Nothing
        c = MyDAFHost.Sesion()
        ' With only the sms flag, Maestros is loaded and TPV is not. AgMsg is not found, because
        ' the module that holds it is absent.
        c.aMyDAF.aLoadAssemblysOnDemand(c, sms:=True)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        Assert.NotNull(c.aMyDAF.oMaestros.oDLLfsc)
        Assert.Null(c.aMyDAF.oTPV)
        Assert.Null(c.aMyDAF.aGetObjDlls("AgMsg"))
    End Sub

End Class

''' <summary>
''' Covers lookups by form or class name across the loaded modules.
''' </summary>
Public Class MyDAFLookupTests
    Inherits MyDAFPrueba

    <Fact>
    Public Sub GetObjDllsTakesTheFirstModuleThatHasTheName()
        Dim d = MyDAFHost.Abrir().aMyDAF
        ' The search takes the first loaded module that has the name.
        Assert.Equal("Agente.AgMsg", d.aGetObjDlls("AgMsg").GetType.FullName)
        ' IETpvFlash is in GoAgente (slot 2) and in AgDoc (slot 17).
        Assert.Equal("Agente.IETpvFlash", d.aGetFormDlls("IETpvFlash").GetType.FullName)
        Assert.Equal("Daf.Tpv.AuxTickets", d.aGetObjDlls("AuxTickets").GetType.FullName)
        ' An unknown name gives Nothing and does not throw.
        Assert.Null(d.aGetObjDlls("NoSuchForm"))
    End Sub

    <Fact>
    Public Sub FormFromMenuLineTakesConfigAndTitle()
        Dim c = MyDAFHost.Abrir()
        ' A menu line is "Class config%Title". Here AgendaTel is created, "cfg1" becomes its Tag
        ' and "Agenda de contactos" its Text.
        Dim f = c.aMyDAF.aGetFormDllsFromOPTmn("AgendaTel cfg1%Agenda de contactos")
        Assert.Equal("Agente.AgendaTel", f.GetType.FullName)
        Assert.Equal("Agenda de contactos", f.Text)
        Assert.Equal("cfg1", f.Tag)
        ' The opening is logged in sysloguser under the title. The newest row by id carries the
        ' action "Iniciar (Modal)".
        Assert.Equal("Iniciar (Modal)", Valor(c, "SELECT accion FROM usuarios.sysloguser WHERE frm = 'Agenda de contactos' ORDER BY id DESC"))
        ' An unknown class still gives a form: a plain Form, not Nothing.
        Assert.Equal(GetType(Form), c.aMyDAF.aGetFormDllsFromOPTmn("NoSuchForm x%y").GetType)
    End Sub

End Class

''' <summary>
''' Covers the window manager that tracks the forms loaded from menu lines.
''' </summary>
Public Class MyDAFWindowTests
    Inherits MyDAFPrueba

    <Fact>
    Public Sub WindowManagerCountsShowsHidesAndCloses()
        Dim d = MyDAFHost.Abrir().aMyDAF
        Dim cerradas As New List(Of String)
        ' Collects the name carried by each close event the manager raises.
        AddHandler d.onCloseWinGODAF, Sub(e) cerradas.Add(e.Nombre)
        ' SetParent (user32) is not on Mono: the form is tracked and shown, then CargaFRM reports it and answers 0.
        Assert.Equal(0L, d.CargaFRM("AgIntroPrev A1%Previsiones"))
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.Contains("CargaFRM"))
        ' An unknown form answers 0 and is not tracked, so only one form is counted below.
        Assert.Equal(0L, d.CargaFRM("NoSuchForm"))
        Assert.Equal(1, d.xFrms.NroFrms)
        Dim f = d.xFrms.FRM(0)
        ' CargaFRM puts the config in Tag, like aGetFormDllsFromOPTmn, but puts the title in
        ' AccessibleDescription rather than Text.
        Assert.Equal("A1", f.Tag)
        Assert.Equal("Previsiones", f.AccessibleDescription)
        Assert.Equal(1, d.NroFrmVisibles)
        Assert.True(d.FrmActivo(f.Handle))
        ' Action 3 with handle 0 leaves no tracked form visible. Action 2 with the form's handle
        ' makes that one visible again.
        d.AccionFrms(3, 0)
        Assert.Equal(0, d.NroFrmVisibles)
        d.AccionFrms(2, f.Handle)
        Assert.Equal(1, d.NroFrmVisibles)
        d.CerrarFrm(f)
        ' The close event names the form by class and config joined with a space, not by its
        ' title.
        Assert.Equal({"AgIntroPrev A1"}, cerradas)
        Assert.Equal(0, d.xFrms.NroFrms)
        Assert.Equal(0, d.NroFrmVisibles)
    End Sub

    <Fact>
    Public Sub ModalFormIsLoggedAndOpenEventCarriesTheWindow()
        Dim c = MyDAFHost.Abrir()
        Dim d = c.aMyDAF
        Dim abiertas As New List(Of MyDAF.IeGoDAF.eWinGoDaf)
        AddHandler d.onOpenWinGoDAF, Sub(e) abiertas.Add(e)
        ' The open event carries the name, handle and modal flag exactly as they were passed.
        d.openWinGODAF("Stock", 77, True)
        Assert.Equal("Stock", abiertas(0).Nombre)
        Assert.Equal(77, abiertas(0).Handle)
        Assert.True(abiertas(0).esModal)
        ' The modal form is answered by the closer, so its trace is its entry in Mensajes. The
        ' title is what gets logged.
        d.CargaFRMModal("TarifaF4 T1%Tarifas")
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.StartsWith("TarifaF4|TarifaF4"))
        Assert.Equal("Iniciar (Modal)", Valor(c, "SELECT accion FROM usuarios.sysloguser WHERE frm = 'Tarifas' ORDER BY id DESC"))
    End Sub

End Class

''' <summary>
''' Covers the agent helpers that ask the user through dialogs.
''' </summary>
Public Class MyDAFAgentTests
    Inherits MyDAFPrueba

    <Fact>
    Public Sub AgCmdFindsTheRowTheUserAccepts()
        Dim c = MyDAFHost.Abrir()
        Dim txt As New TextBox
        ' The picker filters svempr by "dos" on razon_social. The closer accepts it with OK, and
        ' the row handed back is company 2.
        Dim r = c.aMyDAF.oAgCmd.aFndQry(txt, "SELECT oid_empr, razon_social FROM usuarios.svempr", "dos", "razon_social", "Empresa")
        Assert.Equal(2, CInt(r("oid_empr")))
        MyDAFHost.Respuesta = DialogResult.Cancel
        ' When the picker is cancelled, no row comes back.
        Assert.Null(c.aMyDAF.oAgCmd.aFndQry(txt, "SELECT oid_empr, razon_social FROM usuarios.svempr", "dos", "razon_social", "Empresa"))
        ' aNtfBasic hands back the dialog's result as an integer, here Cancel.
        Assert.Equal(CInt(DialogResult.Cancel), c.aMyDAF.oAgCmd.aNtfBasic(New Form, MyNtfsBasic.eN_NtfsBsc.Desk_NoIsUserSys, MyNtfsBasic.eN_NtfsAsk.Ask_YES_NOT, "", "Desk"))
    End Sub

    <Fact>
    Public Sub AgUsAsksThePasswordOnlyWhileTheDeskIsClosed()
        Dim c = MyDAFHost.Abrir()
        Dim us = c.aMyDAF.oAgUs
        ' Without the desk setting, the check passes and no password is asked.
        Assert.True(us.aCtrlUsoUser())
        ' A profile 0, user 0 row for cnfdeskagus turns on the desk check. The Finally block
        ' removes it, so the other tests run without it.
        c.ESql("INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor) VALUES (0, 0, 'cnfdeskagus', 'vldaescritorio', '1')")
        Try
            ' The setting is read here, so this call must follow the insert.
            c.aBeginsGblAgUs()
            ' A cancelled password dialog fails the check and leaves the desk closed. An accepted
            ' one passes and opens it.
            MyDAFHost.Respuesta = DialogResult.Cancel
            Assert.False(us.aCtrlUsoUser())
            Assert.False(c.cnx.aDatosSession.aDeskOpen)
            MyDAFHost.Respuesta = DialogResult.OK
            Assert.True(us.aCtrlUsoUser())
            Assert.True(c.cnx.aDatosSession.aDeskOpen)
            ' Once the desk is open, a further check asks nothing, so the count of recorded
            ' dialogs does not change.
            Dim n = MyDAFHost.Mensajes.Count
            Assert.True(us.aCtrlUsoUser())
            Assert.Equal(n, MyDAFHost.Mensajes.Count)
            ' Only the two answered password prompts were AgChkPass dialogs.
            Assert.Equal(2, MyDAFHost.Mensajes.Where(Function(m) m.StartsWith("AgChkPass")).Count)
        Finally
            c.ESql("DELETE FROM usuarios.syscnfuser WHERE clave = 'cnfdeskagus'")
        End Try
        ' FlashWindowEx (user32) is not on Mono: the call answers -1.
        Assert.Equal(-1, us.FlashWindowAgUs(New Form, True, True, 1))
    End Sub

    <Fact>
    Public Sub AgUsShowsPendingMessagesAndMarksOrDeletesThem()
        Dim c = MyDAFHost.Abrir()
        ' User 5, with ident "ana", is the sender of the test messages.
        c.ESql("INSERT INTO usuarios.svusers (oid_user, oid_empr, oid_perfil, ident) VALUES (5, 1, 1, 'ana')")
        Try
            ' Three messages from user 5 to user 1, with Status 2, 4 and 1.
            c.ESql("INSERT INTO agente.msgs (Oid_UOrg, Oid_UDes, Status, FH_Send, Msg) VALUES (5, 1, 2, '2024-01-01 10:00:00', 'hola'), (5, 1, 4, '2024-01-01 11:00:00', 'adios'), (5, 1, 1, '2024-01-01 12:00:00', 'leido')")
            c.aMyDAF.oAgUs.aCtrlMsgsInmeditoPendientes()
            ' The shown text names the sender by ident after ">>".
            Assert.Contains(MyDAFHost.Mensajes, Function(m) m.Contains(">> ana") AndAlso m.Contains("hola"))
            Assert.Contains(MyDAFHost.Mensajes, Function(m) m.Contains("adios"))
            ' The message with Status 2 is marked 1 once shown. The count dropping from three to
            ' two shows one row removed.
            Assert.Equal(CLng(1), CLng(Valor(c, "SELECT Status FROM agente.msgs WHERE Msg = 'hola'")))
            Assert.Equal(CLng(2), CLng(Valor(c, "SELECT count(*) FROM agente.msgs WHERE Oid_UOrg = 5")))
        Finally
            c.ESql("DELETE FROM agente.msgs WHERE Oid_UOrg = 5")
            c.ESql("DELETE FROM usuarios.svusers WHERE oid_user = 5")
        End Try
    End Sub

    <Fact>
    Public Sub AgUsTaskDocRemindsTheSellerAndRecordsTheConnection()
        Dim c = MyDAFHost.Abrir()
        ' User 6 is linked to seller 31, and ntfsdocsag is on for that seller, so document 1901 of
        ' seller 31 reminds that user.
        c.ESql("INSERT INTO usuarios.svusers (oid_user, oid_empr, oid_perfil, oid_ven, ident, correo) VALUES (6, 1, 1, 31, 'vendedor', 'ven@localhost')")
        c.ESql("INSERT INTO emp1.svven (oid_ven, vendedor, ntfsdocsag, ntfsdocsem) VALUES (31, 'Vendedor', 1, 0)")
        c.ESql("INSERT INTO emp1.svdoc (oid_doc, tipo_doc, num_doc, oid_ven, fecha_pre) VALUES (1901, 'P', 7, 31, '2024-03-05 17:30:00')")
        Try
            Dim us = c.aMyDAF.oAgUs
            ' The command is ";"-separated: task, action, company, document oid and a flag. It is
            ' sent twice, in two letter cases, and only one task row results.
            us.aMsgComDoc("TaskDoc;AddUdpNtfs;1;1901;0")
            us.aMsgComDoc("taskdoc;addudpntfs;1;1901;0")
            Dim t = c.LDT("SELECT oid_taskdoc, oid_ven, fecha_planning FROM agente.taskdoc WHERE oid_doc = 1901")
            Assert.Equal(1, t.Rows.Count)
            ' The planning date is the date of fecha_pre with its time dropped.
            Assert.Equal(#3/5/2024#, CDate(t.Rows(0)("fecha_planning")))
            ' One notification for user 6. Its text shows the date as dd-MM-yyyy.
            Dim n = c.LDT("SELECT idperuser, typentfs, txtntfs FROM agente.agentfs WHERE idcita = " & t.Rows(0)("oid_taskdoc"))
            Assert.Equal(1, n.Rows.Count)
            Assert.Equal(6, CInt(n.Rows(0)("idperuser")))
            Assert.Contains("05-03-2024", n.Rows(0)("txtntfs").ToString)
            ' DelNtfs removes both the task row and its notifications.
            us.aMsgComDoc("TaskDoc;DelNtfs;1;1901;0")
            Assert.Equal(CLng(0), CLng(Valor(c, "SELECT count(*) FROM agente.taskdoc WHERE oid_doc = 1901")))
            Assert.Equal(CLng(0), CLng(Valor(c, "SELECT count(*) FROM agente.agentfs WHERE idcita = " & t.Rows(0)("oid_taskdoc"))))
            ' A command that is not recognised is shown to the user with its own text.
            us.aMsgComDoc("otra;cosa")
            Assert.Contains(MyDAFHost.Mensajes, Function(m) m.Contains("otra;cosa"))

            ' The connection row is keyed by the server connection id and stores this PC's name.
            us.RecordUserConect()
            Assert.Equal(c.ObteneNNPCandTS(), Valor(c, "SELECT PC FROM agente.sysconeagus WHERE idConeUser = " & c.aGetIdConextion()))
        Finally
            c.ESql("DELETE FROM usuarios.svusers WHERE oid_user = 6")
            c.ESql("DELETE FROM emp1.svven WHERE oid_ven = 31")
            c.ESql("DELETE FROM emp1.svdoc WHERE oid_doc = 1901")
        End Try
    End Sub

    ''' <summary>
    ''' Covers the company mail account and the users' calendar feeds.
    ''' </summary>
    <Fact>
    Public Sub AgAppKeepsTheCompanyAccountAndItsUsersCalendars()
        Dim c = MyDAFHost.Abrir()
        Dim app = c.aMyDAF.oAgApp
        ' An empty account gives an error text, not an exception.
        Assert.Equal("Bad config account!...", app.aTestCnxCta("", "k"))
        app.aUdpCnxCta("empresa@example.org", "clave")
        Assert.True(app.aHaveCtaGMEmpr And app.aHaveConeCtaGMEmpr)
        Dim cal = app.aAddFeedUser("admin")
        ' The feed table is reloaded first, because aGetCalOfUser reads aTblFeeds and the new
        ' calendar is not in it yet.
        app.aTblFeeds = app.aGetFeedsUsers()
        Assert.Equal(cal, app.aGetCalOfUser(1))
        Assert.Equal("", app.aGetCalOfUser(99))
        app.aAddEventToFeed(cal, #1/10/2024 9:00:00 AM#, #1/10/2024 10:00:00 AM#, "Visita")
        app.aAddEventToFeed(cal, #2/10/2024 9:00:00 AM#, #2/10/2024 10:00:00 AM#, "Otra")
        ' Only the first event lies inside the asked range, so Single finds exactly one row.
        Dim citas = app.aGetCitasToFeed(cal, #1/1/2024#, #1/31/2024#, 10)
        Assert.Equal("Visita", citas.Rows.Cast(Of DataRow).Single()("texto"))
        ' Deleting the company account also drops the users' calendars, so user 1 then has none.
        app.aDElCtaEmpr()
        Assert.False(app.aHaveCtaGMEmpr)
        Assert.Equal("", app.aGetCalOfUser(1))
    End Sub

End Class

''' <summary>
''' Covers the module calls that work on documents, work orders, masters, stock traces and forms.
''' </summary>
Public Class MyDAFModuleTests
    Inherits MyDAFPrueba

    <Fact>
    Public Sub DocumentosPostsRecalculatesAndExports()
        Dim c = MyDAFHost.Abrir()
        Dim doc = c.aMyDAF.oDocumentos
        ' Clears the TST journal first, so entry numbers from earlier runs do not interfere.
        c.ESql("DELETE FROM emp1.account_entry WHERE cod_journal = 'TST'")
        Try
            Dim n1 = doc.GeneraApunteContable("1001", "emp1", 0, "TST")
            ' Consecutive postings to one journal take consecutive numbers.
            Assert.Equal(n1 + 1, doc.GeneraApunteContable("1002", "emp1", 0, "TST"))
            Assert.Equal(#1/10/2024#, CDate(Valor(c, "SELECT entry_date FROM emp1.account_entry WHERE cod_journal = 'TST' AND note_num = " & n1)))
            ' With 7 in place of 0, nothing is posted and 0 is answered.
            Assert.Equal(0, doc.GeneraApunteContable("1001", "emp1", 7, "TST"))
            Dim dt = doc.GetDTApunteContable("1002", "emp1", 0)
            Assert.Equal(607, CInt(dt.Rows(0)("oid_cue")))
            Assert.Equal(30.0, CDbl(dt.Rows(0)("importe")))
            ' With 5 in place of 0, no table comes back.
            Assert.Null(doc.GetDTApunteContable("1002", "emp1", 5))

            ' Six flags recalculate and save the lines; any other count does nothing.
            c.ESql("UPDATE emp1.svldoc SET importe = 0 WHERE oid_doc = 1002")
            ' "10110" has five flags, so the zeroed amount stays 0. "101100" has six, and the line
            ' is recalculated to 30.
            doc.RecalculoyGrabacionDocumento("1002", "emp1", "T"c, "10110", "0")
            Assert.Equal(0.0, CDbl(Valor(c, "SELECT importe FROM emp1.svldoc WHERE oid_doc = 1002")))
            doc.RecalculoyGrabacionDocumento("1002", "emp1", "T"c, "101100", "0")
            Assert.Equal(30.0, CDbl(Valor(c, "SELECT importe FROM emp1.svldoc WHERE oid_doc = 1002")))

            Dim f = IO.Path.Combine(IO.Path.GetTempPath(), "LineasDoc_emp1_1001.xls")
            IO.File.Delete(f)
            doc.ExportarLineasDocExcel("1001", "emp1")
            Assert.Contains("801" & vbTab & "10" & vbTab & "5" & vbTab & "50", IO.File.ReadAllText(f))
            IO.File.Delete(f)
        Finally
            c.ESql("DELETE FROM emp1.account_entry WHERE cod_journal = 'TST'")
            ' Puts back the amount this test zeroed, for the other tests.
            c.ESql("UPDATE emp1.svldoc SET importe = 30 WHERE oid_doc = 1002")
        End Try
    End Sub

    <Fact>
    Public Sub PartesDeletesTheWorkOrderAndWritesItsLongText()
        Dim c = MyDAFHost.Abrir()
        ' Orders 77 and 78, each with one process row (oid 770 or 780) and one observations row.
        For Each p In {77, 78}
            c.ESql("INSERT INTO emp1.svpartes (oid_parte, numpar) VALUES (" & p & ", " & p & ")")
            c.ESql("INSERT INTO emp1.svpartepro (oid_partepro, oid_parte) VALUES (" & p & "0, " & p & ")")
            c.ESql("INSERT INTO emp1.svparteobs (oid_parte, observaciones) VALUES (" & p & ", 'obs')")
        Next
        Try
            ' Deleting 77 removes its rows from all three tables and leaves 78's rows alone.
            c.aMyDAF.oPartes.aDeleteParteFromOid(77)
            Assert.Equal(CLng(1), CLng(Valor(c, "SELECT count(*) FROM emp1.svpartes WHERE oid_parte IN (77, 78)")))
            Assert.Equal(CLng(1), CLng(Valor(c, "SELECT count(*) FROM emp1.svpartepro WHERE oid_parte = 78")))
            Assert.Equal(CLng(0), CLng(Valor(c, "SELECT count(*) FROM emp1.svparteobs WHERE oid_parte = 77")))

            ' The long text is written to the named table, which is read back with an empty text
            ' for these arguments.
            c.aMyDAF.oPartes.aTextoLargoPlano(1, 78, 780, 0, "mantener._txtlargo_tst")
            Assert.Equal("", Valor(c, "SELECT textolargo FROM mantener._txtlargo_tst"))
        Finally
            ' Order 78 is removed through the same call, which clears its child rows too.
            c.aMyDAF.oPartes.aDeleteParteFromOid(78)
            c.ESql("DROP TABLE IF EXISTS mantener._txtlargo_tst")
        End Try
    End Sub

    <Fact>
    Public Sub MastersCreatePeopleAndTownsWhenTheUserAccepts()
        Dim c = MyDAFHost.Abrir()
        Dim nombre = "  Cliente Nuevo "
        ' The name is passed by reference and trimmed in place.
        Dim oid = c.aMyDAF.oMaestros.aNewPerson(nombre)
        Assert.True(oid > 0)
        Assert.Equal("Cliente Nuevo", nombre)
        Assert.True(c.aMyDAF.oMaestros.aUDPPerson(oid))
        ' An unknown oid makes aUDPPerson answer False.
        Assert.False(c.aMyDAF.oMaestros.aUDPPerson(oid + 100000))
        Dim cod = "28001"
        Assert.True(c.aMyDAF.oCatalogos.aNewPobl(cod, New Form) > 0)
        ' The postal code comes back unchanged.
        Assert.Equal("28001", cod)
        ' Both creations wait on a dialog, so a cancelled dialog makes each answer 0.
        MyDAFHost.Respuesta = DialogResult.Cancel
        Assert.Equal(0L, c.aMyDAF.oMaestros.aNewPerson(nombre))
        Assert.Equal(0L, c.aMyDAF.oCatalogos.aNewPobl(cod, New Form))
        Assert.Equal("admin", c.aMyDAF.oSistema.CargaUsuario(1).Text)
        ' An unknown user gives Nothing.
        Assert.Null(c.aMyDAF.oSistema.CargaUsuario(99))
    End Sub

    <Fact>
    Public Sub ArticlesTraceAndPdaTransfersWorkOnTheTablesGiven()
        ' The current folder is saved so the Finally block can restore it.
        Dim c = MyDAFHost.Abrir(), antes = Environment.CurrentDirectory
        ' CREATE TABLE ... SELECT copies the stock keys into a scratch table that drives the
        ' trace.
        c.ESql("CREATE TABLE mantener._art_tst SELECT oid_art, oid_formafac, oid_concefac, oid_almacen FROM emp1.hsffcfstock")
        ' The trace writes marker files at c:\ (a Windows path): here "c:/" under the current folder.
        Environment.CurrentDirectory = IO.Path.GetTempPath()
        IO.Directory.CreateDirectory("c:")
        Dim t As String = Nothing
        Try
            ' The plain trace and the trace by lot must both give the same three rows.
            For Each lotes As Boolean In {False, True}
                t = If(lotes, c.aMyDAF.oArticulos.ObtenerTrazabilidadLotesArticulos("mantener._art_tst", "2024-01-01 00:00:00", "2024-01-31 00:00:00", 1),
                              c.aMyDAF.oArticulos.ObtenerTrazabilidadArticulos("mantener._art_tst", "2024-01-01 00:00:00", "2024-01-31 00:00:00", 1))
                Dim dt = c.LDT("SELECT oid_art, tipo_doc, stock_afecha, precio_m_coste FROM " & t & " ORDER BY fecha")
                ' Each row is shown as article, document type, stock at date, "@", cost. An
                ' opening row (#) has stock 0 and cost 0, then type R has stock 10 and type A
                ' stock 7, both at cost 5.
                Assert.Equal({"801#0@0", "801R10@5", "801A7@5"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0) & r(1) & r(2) & "@" & r(3)))
                ' The result table is dropped on each pass. t keeps its name so the Finally block
                ' can drop it if an assertion fails.
                c.ESql("DROP TABLE " & t)
            Next
            ' The PDA calls record their operations in the given table. The download row keeps
            ' sellers "3,4" and the folder; the backup row leaves both empty.
            c.aMyDAF.oPDA.aDownloadFilesFTP("3,4", "1", "/tmp/pda", "mantener._ftp_tst", "PRE")
            c.aMyDAF.oPDA.aBackupCarpetaFTP("1", "mantener._ftp_tst", "PRE")
            Dim f = c.LDT("SELECT operacion, vendedores, carpeta FROM mantener._ftp_tst")
            Assert.Equal({"download|3,4|/tmp/pda", "backup||"}, f.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Finally
            Environment.CurrentDirectory = antes
            c.ESql("DROP TABLE IF EXISTS mantener._art_tst") : c.ESql("DROP TABLE IF EXISTS mantener._ftp_tst")
            If t IsNot Nothing Then c.ESql("DROP TABLE IF EXISTS " & t)
        End Try
    End Sub

    <Fact>
    Public Sub OpenersShowTheModulesFormsWithTheValuesGiven()
        ' The openers show forms that are not modal, so they are found among the open forms rather
        ' than in Mensajes.
        Dim c = MyDAFHost.Abrir()
        Dim d = c.aMyDAF
        d.oAccount.aOpenDiario()
        d.oAgDoc.aOpenExImpFlash()
        d.oHada.aCallUpdateHada(Nothing)
        d.oAgUs.aOpenAgendaContact(42)
        Dim abiertas As Object() = {Abierta("AgAcc.AggDiario"), Abierta("AgDoc.IETpvFlash"), Abierta("hADA_Lib.ControlGeneral"), Abierta("Agente.AgendaTel")}
        Assert.DoesNotContain(Nothing, abiertas)
        ' The properties are read late-bound: the update form opens in add mode, and the contact
        ' agenda holds the contact oid it was given.
        Assert.Equal(1, CInt(abiertas(2).xAddNew))
        Assert.Equal(42L, CLng(abiertas(3).xOidAgePass))
        ' Closed here, so later tests do not find them open.
        For Each f In abiertas : f.Close() : Next
        Assert.Equal("Daf.SearchF4", d.oGoDAF.aGetSearchF4Form().GetType.FullName)
        ' These two open modal forms. The closer answers them and records them by type name.
        d.oTPV.VerHistoricoTPV("emp1.tpvdoc")
        d.oMaestros.CargaFrmModalCtasF9(607)
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.StartsWith("AuxTickets|"))
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.StartsWith("CtasF9|"))
    End Sub

End Class
