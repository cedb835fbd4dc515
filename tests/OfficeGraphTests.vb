Imports MyDvr3

' MyToOficce on the Excel, Outlook and OpenOffice stand-ins (stubs/OfficeStandIns), and the e-mail and mobile rules.
Public Class OfficeGraphOfficeTests

    ' Joined as MyDAF.aCreateLibs joins it: the database names first, then the office detection.
    Private Shared Function Cone() As MyDVR
        Dim oCone = Db.Abrir()
        oCone.aLoadObjDB()
        oCone.aBeginsToOficce()
        Return oCone
    End Function

    Private Shared Function Rejilla() As DataGridView
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        g.Columns.Add("cod", "Código")
        g.Columns.Add("oculta", "Oculta")
        g.Columns.Add("imp", "Importe")
        g.Columns(0).ValueType = GetType(String)
        g.Columns(1).Visible = False
        g.Columns(2).ValueType = GetType(Decimal)
        g.Rows.Add("A-1", "x", 12.5D)
        g.Rows.Add("B-2", "y", 3D)
        g.Rows(1).Cells(2).Style.BackColor = Color.FromArgb(255, 10, 20, 30)
        Return g
    End Function

    <Fact>
    Public Sub ConstructorFindsTheOfficeProgramsAndLeavesNoDocumentOpen()
        Dim oOff = Cone().aToOficce
        Assert.True(oOff.xExisteOutlook And oOff.xExisteExcel And oOff.xExisteCalc And oOff.xExisteWiter)
        Assert.Null(oOff.xDesk.getCurrentComponent())
    End Sub

    <Fact>
    Public Sub ExportarGridToExcelWritesTheVisibleColumnsBelowTheirHeaders()
        Dim oOff = Cone().aToOficce
        Dim aPath = oOff.ExportarGridToExcel(Rejilla(), "", True)
        Assert.EndsWith(".xls", aPath)
        Assert.Equal({"Código" & vbTab & "Importe", "A-1" & vbTab & "12.5", "B-2" & vbTab & "3"}, IO.File.ReadAllLines(aPath))
        IO.File.Delete(aPath)
    End Sub

    <Fact>
    Public Sub ExportarGridToCalcStoresTheSheetAsOds()
        Dim oOff = Cone().aToOficce
        Dim aPath = oOff.ExportarGridToCalc(Rejilla(), IO.Path.Combine(IO.Path.GetTempPath(), "i9calc"), False)
        Assert.Equal(IO.Path.Combine(IO.Path.GetTempPath(), "i9calc.ods"), aPath)
        Assert.Equal({"Código" & vbTab & "Importe", "A-1" & vbTab & "12.5", "B-2" & vbTab & "3"}, IO.File.ReadAllLines(aPath))
        Assert.Null(oOff.xDesk.getCurrentComponent())
        IO.File.Delete(aPath)
    End Sub

    <Fact>
    Public Sub AbrirWriterAndAbrirCalcOpenVisibleDocuments()
        Dim oOff = Cone().aToOficce
        oOff.AbrirWriter()
        Dim d = oOff.xDesk.getCurrentComponent()
        Assert.True(d.supportsService("com.sun.star.text.TextDocument"))
        Assert.False(d.getArgs()(0).Value)
        oOff.AbrirCalc()
        Assert.True(oOff.xDesk.getCurrentComponent().supportsService("com.sun.star.sheet.SpreadsheetDocument"))
    End Sub

    <Fact>
    Public Sub OutlookSendsLogsAndFindsTheMailsOfAnAddress()
        Dim oCone = Cone()
        Dim oOut = oCone.aToOficce.aGetNewObjOutlook()
        Assert.NotEmpty(oOut.VersionOutlook())
        Dim aMe As String = oOut.oOutlook.Session.CurrentUser.Address
        Dim aAdj = IO.Path.GetTempFileName()
        Dim aAsunto = "Prueba " & Guid.NewGuid.ToString
        oOut.OutLookSendMail(False, 1, aMe, "", "", aAsunto, "Hola", " ", {aAdj, " "})
        Assert.Equal(1L, oCone.LDT("SELECT COUNT(*) FROM agente.agentfs WHERE txtntfs = '" & aAsunto & "' AND rlts = 'procesado'").Rows(0)(0))

        Dim dt = oOut.OutlookMailsCtas(True, True, "otro@example.com;" & aMe, Today, Today.AddDays(-1))
        Dim aFilas = dt.Select("Asunto = '" & aAsunto & "'")
        Assert.Equal({"<<", ">"}, aFilas.Select(Function(r) CStr(r("es"))).OrderBy(Function(s) s.Length).Reverse())
        Assert.All(aFilas, Sub(r) Assert.Equal(aMe, r("cta")))
        Assert.Equal(1, aFilas(0)("ID").Attachments.Count)
        Assert.Empty(oOut.OutlookMailsCtas(True, True, aMe, Today.AddDays(-1), Today.AddDays(-2)).Select("Asunto = '" & aAsunto & "'"))
        IO.File.Delete(aAdj)
    End Sub

    <Fact>
    Public Sub OutlookShowsAnAgcTemplateWithItsPlaceholdersFilled()
        Dim oCone = Cone()
        Dim oOut = oCone.aToOficce.aGetNewObjOutlook()
        Dim aPlantilla = IO.Path.GetTempFileName() & ".agc"
        IO.File.WriteAllText(aPlantilla, "<p>[NNUser] de [NNEmpresa]</p>")
        Dim aAsunto = "Plantilla " & Guid.NewGuid.ToString
        oOut.OutLookSendMail(True, 1, "x@example.com", "", "", aAsunto, "", aPlantilla)
        Dim oBorr = oOut.oOutlook.Session.GetDefaultFolder(16).Items.Restrict("[Subject] = '" & aAsunto & "'")
        Assert.Equal(1, oBorr.Count)
        Assert.Equal("<p>" & oCone.cnx.aDatosSession.aNameUser & " de " & oCone.cnx.aDatosSession.aNameEmpr & "</p>", oBorr(1).HTMLBody)
        IO.File.Delete(aPlantilla)
    End Sub

    <Fact>
    Public Sub OutlookOpensTheInboxAndTheCalendar()
        Dim oOut = Cone().aToOficce.aGetNewObjOutlook()
        oOut.OutLookOpenCorreo()
        Assert.Equal("Inbox", oOut.oOutlook.ActiveExplorer().CurrentFolder.Name)
        oOut.OutLookOpenCalendario()
        Assert.Equal("Calendar", oOut.oOutlook.ActiveExplorer().CurrentFolder.Name)
    End Sub

    <Fact>
    Public Sub ObtenerCtasCorreosKeepsTheRowsWithAMailOrAMobile()
        Dim oOut As New MyToOficce.MyOutlookAg(Cone())
        Dim dt = oOut.ObtenerCtasCorreos(900, False, False)
        Assert.Equal({"ana@example.com|34600123456", "|34611222333"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("Cts") & "|" & r("Mbls")))
    End Sub

    <Fact>
    Public Sub ObtenerTelfsMobilCleansEveryRowFromTheFirst()
        Dim oTools As New MyToOficce.ClToolMyToOffice(Cone())
        Assert.Equal({"34600123456", "34611222333"}, oTools.ObtenerTelfsMobil(900).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Mbls"))))
    End Sub

    <Fact>
    Public Sub LimpiarEmailsmalKeepsTheAddressesWithAtAndDot()
        Dim oTools As New MyToOficce.ClToolMyToOffice(Nothing)
        Assert.Equal("ana@example.com;luis@x.es", oTools.LimpiarEmailsmal(" Ana ana@example.com ;sin-arroba.es; ;luis@x.es;nadie@localhost"))
        Assert.Equal("", oTools.LimpiarEmailsmal(""))
    End Sub

    <Fact>
    Public Sub LimpiarMobilesmalPrefixesNineDigitsAndDropsOtherLengths()
        Dim oTools As New MyToOficce.ClToolMyToOffice(Nothing)
        Assert.Equal("34600123456;34611222333;34699000111", oTools.LimpiarMobilesmal("600123456;34 611222333;12345;Luis 699000111;6001234567"))
    End Sub

End Class
