Imports MyDvr3

' The AuditaIVA form's jobs, run on the real form under Xvfb against the local MariaDB (sample data of
' db/sample.sql): set the controls, call the handlers the controls raise, read the rows back. Every test
' puts back the rows it changed.
Public MustInherit Class AuditaIVABase

    ''' <summary>
    ''' Opened on first use by Leer or Ejecutar and kept for the run; being a Shared field of the
    ''' base class, it is one connection for every test class below.
    ''' </summary>
    Private Shared oDb As MyDVR

    Protected Shared Function Leer(sql As String) As String
        If oDb Is Nothing Then oDb = Db.Abrir()
        ' Flattens the result: the values of a row are joined by spaces and the rows by "|", so
        ' two rows give "21REP 21 0 603|21REP 5.2 -1 604". A NULL column becomes an empty word,
        ' and no rows give "", which the tests use to assert that nothing was written.
        Return String.Join("|", oDb.LDT(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    Protected Shared Sub Ejecutar(sql As String)
        If oDb Is Nothing Then oDb = Db.Abrir()
        oDb.ESql(sql)
    End Sub

    ' The next oid the program will hand out: rows from here on are the test's own.
    Protected Shared Function Marca() As Long
        ' CLng of the whole text only works while dticomun.oids holds a single row; with more rows
        ' Leer would join them with "|" and the conversion would fail.
        Return CLng(Leer("SELECT numero FROM dticomun.oids"))
    End Function

    Protected Shared Sub Limpiar(marca As Long)
        ' Each entry ends with its key column, so appending " >= marca" completes the WHERE; with
        ' marca 900 this runs "DELETE FROM emp1.svlicu WHERE oid_licu >= 900". Only these four
        ' tables are cleared, and only rows whose oid is at least the mark.
        For Each t As String In {"dticomun.svimp WHERE oid_imp", "dticomun.svlimp WHERE oid_limp", "emp1.svlicu WHERE oid_licu", "emp2.svlicu WHERE oid_licu"}
            Ejecutar("DELETE FROM " & t & " >= " & marca)
        Next
    End Sub

    Protected Shared ReadOnly Property Textos As List(Of String)
        Get
            Return Ui.Mensajes
        End Get
    End Property

    Protected Shared Function Formulario(Optional borrar As Boolean = True) As AuditoriaIVA.AuditaIVA
        Dim f As AuditoriaIVA.AuditaIVA = Ui.Abrir()
        ' Clearing after the form opens keeps its start-up messages from satisfying a later
        ' Assert.Contains; the start test passes False to check those messages itself.
        If borrar Then Textos.Clear()
        Return f
    End Function

    Protected Shared Sub Clic(f As Object, handler As String)
        ' The handler is called by name with no sender and EventArgs.Empty; DoEvents then
        ' processes the window messages the handler queued before the test reads the controls
        ' back.
        Ui.Llamar(f, handler, Nothing, EventArgs.Empty)
        Application.DoEvents()
    End Sub

    ' Selects a tab as the user does, with the Selected event the form listens to.
    Protected Shared Sub Pestana(f As Object, i As Integer)
        Dim tab As TabControl = Ui.Control(Of TabControl)(f, "tabIVA")
        tab.SelectedIndex = i
        Ui.Llamar(f, "tabIVA_Selected", tab, New TabControlEventArgs(tab.TabPages(i), i, TabControlAction.Selected))
    End Sub

    Protected Shared Sub Elegir(f As Object, combo As String, inicio As String)
        Dim c As ComboBox = Ui.Control(Of ComboBox)(f, combo)
        ' Picks the first item whose text starts with the prefix, so a test can give just an
        ' account number such as "472000000". FindIndex gives -1 when nothing matches, which
        ' clears the selection, and the assert then fails naming the combo and the prefix.
        c.SelectedIndex = c.Items.Cast(Of Object).ToList().FindIndex(Function(o) o.ToString().StartsWith(inicio))
        Assert.True(c.SelectedIndex >= 0, combo & ": " & inicio)
    End Sub

    Protected Shared Function Chk(f As Object, nombre As String) As CheckBox
        Return Ui.Control(Of CheckBox)(f, nombre)
    End Function

    Protected Shared Function Txt(f As Object, nombre As String) As Control
        Return Ui.Control(Of Control)(f, nombre)
    End Function

    Protected Shared Function Cbo(f As Object, nombre As String) As ComboBox
        Return Ui.Control(Of ComboBox)(f, nombre)
    End Function

    ' Each new tax of the type: code, factor, recargo and the account its line is linked to in the company.
    Protected Shared Function Impuestos(tipo As Integer, marca As Long, emp As Integer) As String
        ' The LEFT JOIN keeps a line that has no account in that company, with an empty last word.
        ' The emp argument picks the schema (1 gives emp1.svlicu), and "oid_imp >= marca" keeps
        ' only the taxes made during the test, ordered by tax and then by line.
        Return Leer("SELECT i.cod_imp, l.factor, l.recargo, c.oid_cue FROM dticomun.svimp i JOIN dticomun.svlimp l ON l.oid_imp = i.oid_imp " &
                    "LEFT JOIN emp" & emp & ".svlicu c ON c.oid_limp = l.oid_limp WHERE i.oid_timp = " & tipo & " AND i.oid_imp >= " & marca & " ORDER BY i.oid_imp, l.orden")
    End Function

End Class

Public Class AuditaIVAInicioTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub StartFillsTheCombosAndAnotherCompanyReloadsItsAccounts()
        ' False keeps the start-up messages, so the backup notice the form shows on opening can be
        ' asserted.
        Dim f = Formulario(False)
        Try
            Assert.Contains(Textos, Function(m) m.Contains("copia" & Environment.NewLine & "de seguridad"))
            Assert.Contains("4770000-H.P. IVA repercutido", Cbo(f, "cboCtaIVAGRepercutido").Items.Cast(Of String))
            Assert.Equal(4, Cbo(f, "cboIVARepercutidoEmp").Items.Count)
            Assert.Equal(4, Cbo(f, "cboCuentaRetencion").Items.Count)

            ' Index 1 is the second company; changing it must reload the account combos, which
            ' shows as the retention accounts going from 4 to 3.
            Cbo(f, "cboEmpImp").SelectedIndex = 1
            Assert.Contains("472000000-H.P. IVA soportado", Cbo(f, "cboCtaIVAGSoportado").Items.Cast(Of String))
            Assert.Equal(3, Cbo(f, "cboCuentaRetencion").Items.Count)
            Pestana(f, 3)
            Dim lst As ListView = Ui.Control(Of ListView)(f, "lstRetenciones")
            ' Subitems 1 and 4 hold the retention's code and its account.
            Assert.Equal("IRPF15|475100000-H.P. acreedora por retenciones practicadas", lst.Items(0).SubItems(1).Text & "|" & lst.Items(0).SubItems(4).Text)
            Pestana(f, 2)
            Assert.Equal({"IVA Soportado Exento", "IVA Soportado General 18%", "IVA Soportado Reducido 8%", "IVA Soportado Superreducido 4%"},
                         Cbo(f, "cboIVASRProDestino").Items.Cast(Of String).ToArray())
            Assert.Equal("IVA Repercutido Exento", Cbo(f, "cboIVAGCliOrigen").Text)

            Clic(f, "cmdSalir_Click")
            Assert.True(f.IsDisposed)
        Finally
            ' Clicking Salir disposes the form, so it is closed here only when an assert failed
            ' first and left the window open.
            If Not f.IsDisposed Then f.Close()
        End Try
    End Sub

    ' "Salir" and the window's close box both close the form's connection.
    <Fact>
    Public Sub BothWaysOutCloseTheConnection()
        ' True leaves through cmdSalir_Click and False through Close, and each pass opens a fresh
        ' form.
        For Each salir As Boolean In {True, False}
            Dim f = Formulario()
            ' oCone is a private field, so it is read by reflection to check the form's own
            ' connection before and after closing.
            Dim c = CType(f.GetType().GetField("oCone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), MyDVR)
            Assert.True(c.aIsConected())
            If salir Then Clic(f, "cmdSalir_Click") Else f.Close()
            Assert.False(c.aIsConected())
        Next
    End Sub

End Class

Public Class AuditaIVARepercutidoTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub DefaultsGenerateTheNewOutputRatesLinkedToTheOldAccounts()
        ' Taken before the form opens, so every row the form creates has an oid at or above this
        ' mark and Limpiar can remove it.
        Dim inicio As Long = Marca()
        Dim f = Formulario()
        Try
            Chk(f, "chkIVAGeneralCli").Checked = True
            Assert.True(Txt(f, "txtPorIVAGeneralCli").Enabled)
            Assert.StartsWith("477", Cbo(f, "cboCtaIVAGRepercutido").Text)
            ' With this box ticked the account combo is disabled, and the new lines get the
            ' accounts already in use (603 and 604 below).
            Chk(f, "chkCtaGRepercutido").Checked = True
            Assert.False(Cbo(f, "cboCtaIVAGRepercutido").Enabled)

            Clic(f, "cmdCargaDefectoRep_Click")
            Assert.Equal("5.2", Txt(f, "txtRecargoGralCli").Text)
            Clic(f, "cmdAplicarRep_Click")
            Assert.Contains(Textos, Function(m) m.Contains("(IVA REPERCUTIDO) generados"))
            ' Three rates (21, 10 and 4) of two lines each: the rate line is linked to account 603
            ' and the surcharge line (5.2, 1.4 or 0.5) to 604.
            Assert.Equal("21REP 21 0 603|21REP 5.2 -1 604|10REP 10 0 603|10REP 1.4 -1 604|4REP 4 0 603|4REP 0.5 -1 604", Impuestos(539, inicio, 1))
            Pestana(f, 1)
            Assert.Contains("21%   IVA Repercutido", Cbo(f, "cboIVARepercutidoEmp").Items.Cast(Of String))

            ' A second run finds the rate already there and writes nothing.
            Clic(f, "cmdAplicarRep_Click")
            Assert.Contains(Textos, Function(m) m.Contains("El IVA general repercutido ya esta dado de alta."))
            Assert.Equal(6, Impuestos(539, inicio, 1).Split("|"c).Length)
        Finally
            f.Close()
            ' Placed in Finally, after the form is closed, so the new taxes are removed even when
            ' an assert fails.
            Limpiar(inicio)
        End Try
    End Sub

    <Fact>
    Public Sub ARateLeftEmptyGivesTheFormsMessage()
        Dim inicio As Long = Marca()
        Dim f = Formulario()
        Try
            Chk(f, "chkIVAReducidoCli").Checked = True
            Txt(f, "txtIVAReducidoRep").Text = "10% IVA Repercutido"
            Txt(f, "txtRecargoReducidoCli").Text = "1.4"
            ' Runs the rate box's Validated handler while its text is still empty, as leaving the
            ' box would.
            Clic(f, "txtPorIVAReducidoCli_Validated")
            Clic(f, "cmdAplicarRep_Click")
            Assert.Contains(Textos, Function(m) m.Contains("El porcentaje de IVA reducido repercutido no puede ser menor o igual a cero."))
            ' The failed check must stop the save before any tax row is written.
            Assert.Equal("", Impuestos(539, inicio, 1))
        Finally
            f.Close()
        End Try
    End Sub

End Class

Public Class AuditaIVASoportadoTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub SecondCompanyGetsTheNewInputRatesWithThePickedAndTheOldAccounts()
        Dim inicio As Long = Marca()
        Dim f = Formulario()
        Try
            ' The second company; its lines are read back below with Impuestos(…, 2).
            Cbo(f, "cboEmpImp").SelectedIndex = 1
            Clic(f, "cmdCargaDefectoSop_Click")
            ' Unticking the same-account box enables the combo, so the accounts picked next are
            ' the ones used.
            Chk(f, "chkCtaGSoportado").Checked = False
            Assert.True(Cbo(f, "cboCtaIVAGSoportado").Enabled)
            Elegir(f, "cboCtaIVAGSoportado", "472000000")
            Elegir(f, "cboCtaIVAGRESoportado", "472000100")
            Clic(f, "cmdAplicarSoportado_Click")
            Assert.Contains(Textos, Function(m) m.Contains("(IVA SOPORTADO) generados"))
            Assert.Equal("21SOP 21 0 611|21SOP 5.2 -1 612|10SOP 10 0 611|10SOP 1.4 -1 612|4SOP 4 0 611|4SOP 0.5 -1 612", Impuestos(538, inicio, 2))
        Finally
            f.Close()
            Limpiar(inicio)
        End Try
    End Sub

End Class

Public Class AuditaIVAValidarTests
    Inherits AuditaIVABase

    <Theory>
    <InlineData("", "5.2", "21% IVA", True, "El porcentaje de IVA general repercutido no puede ser menor o igual a cero.")>
    <InlineData("21", "0", "21% IVA", True, "El porcentaje recargo de equivalencia del IVA general repercutido")>
    <InlineData("21", "5.2", "21% IVA", False, "Seleccione una cuenta a asignar al IVA General.")>
    <InlineData("21", "5.2", "", True, "Introduzca una descripcion para el nuevo IVA general repercutido.")>
    <InlineData("18", "4", "18% IVA", True, "El IVA general repercutido ya esta dado de alta.")>
    <InlineData("18", "1", "IVA Repercutido General 18%", True, "Ya existe un IVA repercutido con la misma descripción.")>
    <InlineData("21", "5.2", "21% IVA", True, "")>
    Public Sub OutputGeneralRateChecks(por As String, rec As String, desc As String, mismaCuenta As Boolean, esperado As String)
        ' Each row gives the rate, the surcharge, the description, whether the account box is
        ' ticked, and the start of the expected message; "" means the check passes.
        Dim f = Formulario()
        Try
            Chk(f, "chkIVAGeneralCli").Checked = True
            Chk(f, "chkCtaGRepercutido").Checked = mismaCuenta
            ' With the box unticked, clearing the selection leaves no account, which reaches the
            ' "Seleccione una cuenta" case.
            If Not mismaCuenta Then Cbo(f, "cboCtaIVAGRepercutido").SelectedIndex = -1
            Txt(f, "txtPorIVAGeneralCli").Text = por
            Txt(f, "txtRecargoGralCli").Text = rec
            Txt(f, "txtIVAGeneralRep").Text = desc
            Dim r As String = Ui.Llamar(f, "ValidarGrabacionIVA", False)
            ' StartsWith, because some messages go on past the part given (the surcharge row gives
            ' only their opening words).
            If esperado = "" Then Assert.Equal("", r) Else Assert.StartsWith(esperado, r)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub InputSideChecksItsOwnRows()
        Dim f = Formulario()
        Try
            Chk(f, "chkIVASReducidoPro").Checked = True
            Txt(f, "txtPorIVASReducidoPro").Text = "4"
            Txt(f, "txtRecargoSReducidoPro").Text = "0.5"
            Txt(f, "txtIVASReducidoSop").Text = "IVA Soportado Superreducido 4%"
            ' True checks the input side and finds the existing description; with False nothing is
            ' ticked on the output side, so it returns an empty text.
            Assert.Equal("Ya existe un IVA super reducido soportado con la misma descripción.", Ui.Llamar(f, "ValidarGrabacionIVA", True))
            Assert.Equal("", Ui.Llamar(f, "ValidarGrabacionIVA", False))
        Finally
            f.Close()
        End Try
    End Sub

End Class

Public Class AuditaIVAEmpresaTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub TabShowsTheCompanyTaxesAndSavesTheNewOnes()
        Dim f = Formulario()
        Try
            Pestana(f, 1)
            ' The six combos must show the first company's current taxes as soon as the tab opens.
            Assert.Equal("IVA Repercutido General 18%|IVA Soportado General 18%|IVA Repercutido Exento|IVA Soportado Exento|IVA Repercutido General 18%|IVA Soportado General 18%",
                         String.Join("|", New String() {"cboIVARepercutidoEmp", "cboIVASoportadoEmp", "cboIVARepercutidoE", "cboIVASoportadoE", "cboIVAPortesRep", "cboIVAPortesSop"}.Select(Function(c As String) Cbo(f, c).Text)))
            Elegir(f, "cboIVARepercutidoEmp", "IVA Repercutido Reducido 8%")
            Elegir(f, "cboIVAPortesSop", "IVA Soportado Reducido 8%")
            Clic(f, "btnCambioEmp_Click")
            Assert.Contains(Textos, Function(m) m.Contains("aplicados satisfactoriamente"))
            ' Only company 1's svcoem row is checked here; its shipping settings are checked in
            ' syscnfempresa on the next line.
            Assert.Equal("102 104 111 114", Leer("SELECT oid_imp_cli, oid_imp_cli_exp, oid_imp_pro, oid_imp_pro_exp FROM usuarios.svcoem WHERE oid_empr = 1"))
            Assert.Equal("tipoivacli 101|tipoivapro 112", Leer("SELECT opcion, valor FROM usuarios.syscnfempresa WHERE oid_empr = 1 AND opcion LIKE 'tipoiva%' ORDER BY opcion"))

            ' Company 2 has no shipping VAT (no aplicaiva row): only svcoem changes. The tab shows its
            ' taxes as soon as it is picked.
            Cbo(f, "cboEmpImp").SelectedIndex = 1
            ' The tab shows company 2's taxes right after the company is picked, before any click.
            Assert.Equal("IVA Repercutido General 18%", Cbo(f, "cboIVARepercutidoEmp").Text)
            Elegir(f, "cboIVASoportadoEmp", "IVA Soportado Reducido 8%")
            Clic(f, "btnCambioEmp_Click")
            Assert.Equal("101 112", Leer("SELECT oid_imp_cli, oid_imp_pro FROM usuarios.svcoem WHERE oid_empr = 2"))
            Assert.Equal("", Leer("SELECT valor FROM usuarios.syscnfempresa WHERE oid_empr = 2 AND clave = 'CnfEmprPortes'"))
        Finally
            f.Close()
            ' Puts back the sample values that the two saves changed, so a later run starts from
            ' the same data.
            Ejecutar("UPDATE usuarios.svcoem SET oid_imp_cli = 101 WHERE oid_empr = 1")
            Ejecutar("UPDATE usuarios.svcoem SET oid_imp_pro = 111 WHERE oid_empr = 2")
            Ejecutar("UPDATE usuarios.syscnfempresa SET valor = '111' WHERE oid_empr = 1 AND opcion = 'tipoivapro'")
        End Try
    End Sub

End Class

Public Class AuditaIVAArticulosTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub TickedTaxesAreReplacedOnceAndTheSalesPriceKeepsItsVat()
        Dim f = Formulario()
        Try
            Pestana(f, 2)
            Chk(f, "chkAplicaGCli").Checked = True
            Assert.True(Cbo(f, "cboIVAGCliDestino").Enabled)
            ' Origin and destination are picked by the start of their text, so the tax names must
            ' match the sample data.
            Elegir(f, "cboIVAGCliOrigen", "IVA Repercutido General 18%")
            Elegir(f, "cboIVAGCliDestino", "IVA Repercutido Reducido 8%")
            ' 8% -> 4% is ticked too: the article just moved to 8% is not moved again.
            Chk(f, "chkAplicaRCli").Checked = True
            Elegir(f, "cboIVARCliOrigen", "IVA Repercutido Reducido 8%")
            Elegir(f, "cboIVARCliDestino", "IVA Repercutido Superreducido 4%")
            Chk(f, "chkAplicaGPro").Checked = True
            Elegir(f, "cboIVAGProOrigen", "IVA Soportado General 18%")
            Elegir(f, "cboIVAGProDestino", "IVA Soportado Superreducido 4%")
            Chk(f, "chkPVP").Checked = True
            Clic(f, "cmdAplicaArticulos_Click")

            ' Article 801 was at price 10 and 802 at price 5 (the values the Finally puts back).
            ' 10 × 1.18 / 1.08 = 10.925926 and 5 × 1.08 / 1.04 = 5.192308, so the price including
            ' VAT stays at 11.8 and 5.4. Article 851, in company 2, keeps 101, 111 and 20.
            Assert.Equal("801 102 113 10.925926|802 103 112 5.192308|851 101 111 20",
                         Leer("SELECT oid_art, oid_imp_cli, oid_imp_pro, ROUND(precio, 6) FROM emp1.svart UNION ALL SELECT oid_art, oid_imp_cli, oid_imp_pro, ROUND(precio, 6) FROM emp2.svart ORDER BY 1"))
            Dim p As ProgressBar = Ui.Control(Of ProgressBar)(f, "Progreso")
            ' Three changes in all (801's client tax, 802's client tax and 801's supplier tax);
            ' the bar ends at that count and is hidden once the work is done.
            Assert.Equal(3, p.Value)
            Assert.False(p.Visible)
            Assert.Contains(Textos, Function(m) m.Contains("IVA general (clientes): IVA Repercutido General 18%  ->  IVA Repercutido Reducido 8%: 1 artículos, con el precio recalculado.") AndAlso m.Contains("Total: 3 artículos"))
        Finally
            f.Close()
            ' Restores the two company 1 articles to their sample taxes and prices.
            Ejecutar("UPDATE emp1.svart SET oid_imp_cli = 101, oid_imp_pro = 111, precio = 10 WHERE oid_art = 801")
            Ejecutar("UPDATE emp1.svart SET oid_imp_cli = 102, oid_imp_pro = 112, precio = 5 WHERE oid_art = 802")
        End Try
    End Sub

End Class

Public Class AuditaIVARetencionTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub NewRetentionIsCreatedLinkedAndListed()
        Dim inicio As Long = Marca()
        Dim f = Formulario()
        Try
            Pestana(f, 3)
            Txt(f, "txtCodRetencion").Text = "IRPF7"
            Txt(f, "txtDesRetencion").Text = "Retencion IRPF 7%"
            Clic(f, "cmdGeneraRet_Click")
            ' The first click, with no percentage yet, must only give the message; the click at
            ' the next step, with percentage and account, creates the retention.
            Assert.Contains(Textos, Function(m) m.Contains("Introduzca un porcentaje de retención."))
            Txt(f, "txtPorcentajeRetencion").Text = "7"
            Elegir(f, "cboCuentaRetencion", "4751100")
            Clic(f, "cmdGeneraRet_Click")
            ' A single line at rate 7, linked in company 1 to the account picked by its prefix.
            Assert.Equal("IRPF7 7 0 606", Impuestos(540, inicio, 1))
            Dim lst As ListView = Ui.Control(Of ListView)(f, "lstRetenciones")
            ' The existing IRPF15 retention plus the new one.
            Assert.Equal(2, lst.Items.Count)
            Assert.Contains(lst.Items.Cast(Of ListViewItem), Function(i) i.SubItems(4).Text = "4751100-H.P. acreedora por retenciones IRPF profesionales")
        Finally
            f.Close()
            Limpiar(inicio)
        End Try
    End Sub

    ' An account left from the previous company, or typed, is no picked account: nothing is written.
    <Fact>
    Public Sub WithoutAPickedAccountNothingIsLinked()
        Dim inicio As Long = Marca()
        Dim f = Formulario()
        Try
            Pestana(f, 3)
            Elegir(f, "cboCuentaRetencion", "4751100")
            ' Changing the company leaves the text picked for company 1 in the combo without it
            ' being a company 2 account.
            Cbo(f, "cboEmpImp").SelectedIndex = 1
            Txt(f, "txtCodRetencion").Text = "IRPF15"
            Txt(f, "txtDesRetencion").Text = "Retencion IRPF 15%"
            Txt(f, "txtPorcentajeRetencion").Text = "15"
            For Each texto As String In {Nothing, "999999999"}
                ' The first pass keeps the leftover text and the second types a number that is in
                ' no list.
                If texto IsNot Nothing Then Cbo(f, "cboCuentaRetencion").Text = texto
                Textos.Clear()
                Clic(f, "cmdGeneraRet_Click")
                Assert.Contains(Textos, Function(m) m.Contains("Introduzca na cuenta para asignar a la retencion."))
                Assert.Equal("615", Leer("SELECT oid_cue FROM emp2.svlicu WHERE oid_limp = 221"))
            Next
            Assert.Equal("", Impuestos(540, inicio, 2))
        Finally
            f.Close()
            Limpiar(inicio)
            ' Limpiar removes every emp2.svlicu row from the mark up, which can take the sample
            ' row 551 with it; INSERT IGNORE puts it back and does nothing when the row is still
            ' there.
            Ejecutar("INSERT IGNORE INTO emp2.svlicu (oid_licu, oid_cue, oid_cue_cplus, oid_limp) VALUES (551, 615, 615, 221)")
        End Try
    End Sub

End Class

Public Class AuditaIVAAyudaTests
    Inherits AuditaIVABase

    <Fact>
    Public Sub EachHelpButtonShowsTheStepsOfItsTab()
        Dim f = Formulario()
        Try
            ' Each name gets "_Click" appended to reach its handler.
            For Each b As String In {"btnInfoRepercutido", "btnInfoSoportado", "btnAyudaEmp", "btnAyudaArt", "btnAyudaRet"}
                Textos.Clear()
                Clic(f, b & "_Click")
                ' One click must give exactly one message, the steps of that tab.
                Assert.Single(Textos)
                Assert.StartsWith(" Autoayuda|Paso ", Textos(0))
            Next
        Finally
            f.Close()
        End Try
    End Sub

End Class
