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

    ' A grid bound to a table, as the program fills its grids; the second column hidden, one cell coloured.
    Private Shared Function Rejilla() As DataGridView
        ' Four typed columns show how strings, decimals and dates come out as text; 12.5D and 3D
        ' check a fractional and a whole decimal.
        Dim dt As New DataTable
        dt.Columns.Add("cod", GetType(String))
        dt.Columns.Add("oculta", GetType(String))
        dt.Columns.Add("imp", GetType(Decimal))
        dt.Columns.Add("fec", GetType(Date))
        dt.Rows.Add("A-1", "x", 12.5D, #3/5/2024#)
        dt.Rows.Add("B-2", "y", 3D, #12/31/2024#)
        ' Setting BindingContext makes the grid build its columns from the DataTable without being
        ' on a form, so Columns(0 to 3) exist on the next line. With AllowUserToAddRows off, there
        ' is no empty new row for an export to write.
        Dim g As New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext, .DataSource = dt}
        g.Columns(0).HeaderText = "Código" : g.Columns(2).HeaderText = "Importe" : g.Columns(3).HeaderText = "Fecha"
        ' The export tests check that this hidden column, with its values x and y, never appears.
        g.Columns(1).Visible = False
        ' Only one cell is coloured. The exported text carries values only, so the colour does not
        ' alter the expected lines.
        g.Rows(1).Cells(2).Style.BackColor = Color.FromArgb(255, 10, 20, 30)
        Return g
    End Function

    <Fact>
    Public Sub ConstructorFindsTheOfficeProgramsAndLeavesNoDocumentOpen()
        Dim oOff = Cone().aToOficce
        ' The flags are joined with And, so the test fails if any one program is reported missing.
        Assert.True(oOff.xExisteOutlook And oOff.xExisteExcel And oOff.xExisteCalc And oOff.xExisteWiter)
        ' Detection alone must leave the desktop with no current component: no document is opened
        ' or left open.
        Assert.Null(oOff.xDesk.getCurrentComponent())
    End Sub

    <Fact>
    Public Sub ExportarGridToExcelWritesTheVisibleColumnsBelowTheirHeaders()
        Dim oOff = Cone().aToOficce
        ' An empty name with True as the third argument yields a generated path ending in .xls,
        ' which is read back and deleted.
        Dim aPath = oOff.ExportarGridToExcel(Rejilla(), "", True)
        Assert.EndsWith(".xls", aPath)
        ' Expected format: one tab-separated line of the visible HeaderTexts, then one line per
        ' row. 12.5D and 3D print as 12.5 and 3, and dates use Date.ToString in the current
        ' culture.
        Assert.Equal({"Código" & vbTab & "Importe" & vbTab & "Fecha", "A-1" & vbTab & "12.5" & vbTab & #3/5/2024#.ToString, "B-2" & vbTab & "3" & vbTab & #12/31/2024#.ToString}, IO.File.ReadAllLines(aPath))
        IO.File.Delete(aPath)
        ' A name asked for, in a folder with a dot in its name: only the file name loses its dots.
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "i9.v" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(d)
        ' Ui.Pausado is put back to False in Finally, even when an assertion fails.
        Ui.Pausado = True
        Try
            ' The paths are queued in the order the exports run: .xls first, then .ods. Using
            ' disposes what ElegirArchivos returns once both exports are done.
            Using Ui.ElegirArchivos(IO.Path.Combine(d, "hoja.xls"), IO.Path.Combine(d, "calc.ods"))
                ' Worked case: hoja.xls loses its dot to become hojaxls, and .xls is appended
                ' again, while the folder i9.v… keeps its dot. In the same way, calc.ods becomes
                ' calcods.ods.
                Assert.Equal(IO.Path.Combine(d, "hojaxls.xls"), oOff.ExportarGridToExcel(Rejilla(), "", False))
                Assert.Equal(IO.Path.Combine(d, "calcods.ods"), oOff.ExportarGridToCalc(Rejilla(), "", False))
            End Using
        Finally
            Ui.Pausado = False
        End Try
    End Sub

    ' Opens documents on the stand-in's desktop and keeps the last one, so its cells can be read once closed.
    Public Class EscritorioQueGuarda
        Public Desk As Object, Ultimo As Object
        Public Function loadComponentFromURL(ByVal URL As String, ByVal Marco As String, ByVal Flags As Integer, ByVal Args As Object()) As Object
            ' Keeping the returned document lets the test read its sheet after the export has
            ' closed it on the real desktop.
            Ultimo = Desk.loadComponentFromURL(URL, Marco, Flags, Args)
            Return Ultimo
        End Function
    End Class

    <Fact>
    Public Sub ExportarGridToCalcStoresTheSheetAsOds()
        Dim oOff = Cone().aToOficce
        Dim desk As New EscritorioQueGuarda With {.Desk = oOff.xDesk}
        ' xDesk is swapped for the wrapper so ExportarGridToCalc loads its document through it;
        ' the real desktop stays reachable as desk.Desk.
        oOff.xDesk = desk
        Dim g = Rejilla()
        ' Only the first data cell gets BottomRight, so the sheet shows whether cell alignment is
        ' carried over.
        g.Rows(0).Cells(0).Style.Alignment = DataGridViewContentAlignment.BottomRight
        ' The name has no extension; the export appends .ods, as the next assertion shows.
        Dim aPath = oOff.ExportarGridToCalc(g, IO.Path.Combine(IO.Path.GetTempPath(), "i9calc"), False)
        Assert.Equal(IO.Path.Combine(IO.Path.GetTempPath(), "i9calc.ods"), aPath)
        Assert.Equal({"Código" & vbTab & "Importe" & vbTab & "Fecha", "A-1" & vbTab & "12.5" & vbTab & #3/5/2024#.ToString, "B-2" & vbTab & "3" & vbTab & #12/31/2024#.ToString}, IO.File.ReadAllLines(aPath))
        ' The real desktop has no current component afterwards, so the document was closed.
        Assert.Null(desk.Desk.getCurrentComponent())
        ' Position (0, 1) is column 0, row 1. Row 0 holds the headers, so the first grid row lands
        ' one row down.
        Dim celda = desk.Ultimo.getSheets().getByIndex(0).getCellByPosition(0, 1)
        Assert.Equal({3, 3}, {celda.HoriJustify, celda.VertJustify})
        IO.File.Delete(aPath)
    End Sub

    <Fact>
    Public Sub AbrirWriterAndAbrirCalcOpenVisibleDocuments()
        Dim oOff = Cone().aToOficce
        oOff.AbrirWriter()
        Dim d = oOff.xDesk.getCurrentComponent()
        Assert.True(d.supportsService("com.sun.star.text.TextDocument"))
        ' The first argument the document was loaded with must be False for it to count as
        ' visible.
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
        ' A GUID in the subject makes this test's mail findable among any others in the session.
        Dim aAsunto = "Prueba " & Guid.NewGuid.ToString
        ' The attachment array holds the temp file and a blank entry. The Attachments.Count check
        ' below expects only the file to be attached.
        oOut.OutLookSendMail(False, 1, aMe, "", "", aAsunto, "Hola", " ", {aAdj, " "})
        ' Each send is logged in agente.agentfs with the subject in txtntfs, and exactly one row
        ' must be marked procesado. COUNT(*) comes back as a Long, hence 1L.
        Assert.Equal(1L, oCone.LDT("SELECT COUNT(*) FROM agente.agentfs WHERE txtntfs = '" & aAsunto & "' AND rlts = 'procesado'").Rows(0)(0))

        ' The list holds an unknown address and the user's own. Today and yesterday cover a mail
        ' sent today; yesterday and the day before, used further down, do not.
        Dim dt = oOut.OutlookMailsCtas(True, True, "otro@example.com;" & aMe, Today, Today.AddDays(-1))
        Dim aFilas = dt.Select("Asunto = '" & aAsunto & "'")
        ' A mail sent to oneself shows up twice, marked << and >. Ordering by length and reversing
        ' makes the comparison independent of row order.
        Assert.Equal({"<<", ">"}, aFilas.Select(Function(r) CStr(r("es"))).OrderBy(Function(s) s.Length).Reverse())
        Assert.All(aFilas, Sub(r) Assert.Equal(aMe, r("cta")))
        ' The ID column holds the mail item itself, so its Attachments can be counted; the blank
        ' entry was skipped.
        Assert.Equal(1, aFilas(0)("ID").Attachments.Count)
        Assert.Empty(oOut.OutlookMailsCtas(True, True, aMe, Today.AddDays(-1), Today.AddDays(-2)).Select("Asunto = '" & aAsunto & "'"))
        IO.File.Delete(aAdj)
    End Sub

    <Fact>
    Public Sub OutlookShowsAnAgcTemplateWithItsPlaceholdersFilled()
        Dim oCone = Cone()
        Dim oOut = oCone.aToOficce.aGetNewObjOutlook()
        ' Appending .agc to the temp name gives a new path, which WriteAllText then creates with
        ' the template.
        Dim aPlantilla = IO.Path.GetTempFileName() & ".agc"
        IO.File.WriteAllText(aPlantilla, "<p>[NNUser] de [NNEmpresa]</p>")
        Dim aAsunto = "Plantilla " & Guid.NewGuid.ToString
        ' True as the first argument shows the mail instead of sending it. The body is empty, so
        ' the HTML comes from the .agc template.
        oOut.OutLookSendMail(True, 1, "x@example.com", "", "", aAsunto, "", aPlantilla)
        Dim oBorr = oOut.oOutlook.Session.GetDefaultFolder(16).Items.Restrict("[Subject] = '" & aAsunto & "'")
        Assert.Equal(1, oBorr.Count)
        ' [NNUser] and [NNEmpresa] are replaced by the session's user and company names; the rest
        ' of the template is kept as is.
        Assert.Equal("<p>" & oCone.cnx.aDatosSession.aNameUser & " de " & oCone.cnx.aDatosSession.aNameEmpr & "</p>", oBorr(1).HTMLBody)
        IO.File.Delete(aPlantilla)
    End Sub

    <Fact>
    Public Sub OutlookOpensTheInboxAndTheCalendar()
        Dim oOut = Cone().aToOficce.aGetNewObjOutlook()
        oOut.OutLookOpenCorreo()
        ' Each open call switches the active explorer's folder: inbox first, then calendar.
        Assert.Equal("Inbox", oOut.oOutlook.ActiveExplorer().CurrentFolder.Name)
        oOut.OutLookOpenCalendario()
        Assert.Equal("Calendar", oOut.oOutlook.ActiveExplorer().CurrentFolder.Name)
    End Sub

    <Fact>
    Public Sub ObtenerCtasCorreosKeepsTheRowsWithAMailOrAMobile()
        Dim oOut As New MyToOficce.MyOutlookAg(Cone())
        Dim dt = oOut.ObtenerCtasCorreos(900, False, False)
        ' A row with only a mobile is kept, with an empty Cts, as "|34611222333" shows; rows must
        ' come in this order.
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
        ' Worked case: words around an address are dropped, and so is the blank entry.
        ' sin-arroba.es goes for lacking @, and nadie@localhost for lacking a dot. The rest is
        ' joined with ;.
        Assert.Equal("ana@example.com;luis@x.es", oTools.LimpiarEmailsmal(" Ana Pérez ana@example.com ;sin-arroba.es; ;luis@x.es;nadie@localhost"))
        Assert.Equal("", oTools.LimpiarEmailsmal(""))
    End Sub

    <Fact>
    Public Sub LimpiarMobilesmalPrefixesNineDigitsAndDropsOtherLengths()
        Dim oTools As New MyToOficce.ClToolMyToOffice(Nothing)
        ' Worked case: 600123456 gains 34, and "34 611222333" loses its space. Letters in "Luis
        ' 699000111" are dropped before 34 is added. 12345 and the ten-digit 6001234567 are
        ' removed.
        Assert.Equal("34600123456;34611222333;34699000111", oTools.LimpiarMobilesmal("600123456;34 611222333;12345;Luis 699000111;6001234567"))
    End Sub

End Class

' MyGraph's drawn skins, MyGrafBin's images by name (res\GBagusMDI.bgb: blank16/24/32), MyGrafTrnf's resizing.
Public Class OfficeGraphDrawingTests

    Private ReadOnly g As New MyGraph

    Private Shared Function Argb(b As Bitmap, x As Integer, y As Integer) As Integer
        ' Comparing ARGB integers makes 0 mean a fully transparent pixel.
        Return b.GetPixel(x, y).ToArgb
    End Function

    <Fact>
    Public Sub PlainAndGradientFillsRunFromTheSecondColourToTheFirst()
        Dim b = g.RecColorLiso(4, 3, Color.Green)
        Assert.Equal(New Size(4, 3), b.Size)
        Assert.Equal(Color.Green.ToArgb, Argb(b, 3, 2))
        b = g.RecColorDeg(10, 20, Color.Red, Color.Blue, True)
        ' With True the gradient runs top to bottom, from blue (the second colour) at the top to
        ' red at the bottom.
        Assert.True(b.GetPixel(5, 0).B > 200 And b.GetPixel(5, 19).R > 200)
        b = g.RecDeg(New Size(20, 10), Color.Red, Color.Blue, False)
        ' With False it runs left to right, again from the second colour to the first.
        Assert.True(b.GetPixel(0, 5).B > 200 And b.GetPixel(19, 5).R > 200)
        b = g.RecColorDegBor(100, 40, Color.White, Color.White, True, 3, 2, Color.Black, Color.Black, True)
        ' With a black border of 3 around a white fill, (1, 20) on the left edge and (50, 1) on
        ' the top edge are border, and (50, 20) is fill.
        Assert.Equal({Color.Black.ToArgb, Color.Black.ToArgb, Color.White.ToArgb}, {Argb(b, 1, 20), Argb(b, 50, 1), Argb(b, 50, 20)})
    End Sub

    <Fact>
    Public Sub ButtonsHaveABorderAFillAndRoundedCorners()
        Dim b = g.Bse(New Size(100, 40), Color.Black, Color.White, Color.White, 3)
        ' (50, 2) lies in the border, (50, 20) in the white body, and corner (0, 0) is left
        ' transparent.
        Assert.Equal({Color.Black.ToArgb, Color.White.ToArgb, 0}, {Argb(b, 50, 2), Argb(b, 50, 20), Argb(b, 0, 0)})
        b = g.BseRnd(New Size(100, 40), 2, Color.Black, Color.White, Color.White, 3, Color.Gray, New Padding(2))
        Assert.Equal(New Size(100, 40), b.Size)
        Assert.Equal({Color.White.ToArgb, 0}, {Argb(b, 50, 20), Argb(b, 0, 0)})
        b = g.BTColorDeg(100, 40, Color.Black, Color.White, Color.White)
        ' The black border is checked at y 4 here, deeper than for Bse.
        Assert.Equal({Color.Black.ToArgb, Color.White.ToArgb, 0}, {Argb(b, 50, 4), Argb(b, 50, 20), Argb(b, 0, 0)})
        b = g.BTColorDeg(100, 40, Color.Black, Color.White, Color.White, True, 2, 3, True)
        Dim p = b.GetPixel(97, 37)
        ' With the extra arguments, (97, 37) near the lower-right corner is not transparent, is
        ' light, and has equal red and blue.
        Assert.True(p.A > 0 And p.R > 200 And p.R = p.B)
    End Sub

    <Fact>
    Public Sub ScaleHeaderAndTextArePaintedOntoTheBitmap()
        Dim b = g.GetScale(0, 40, New Size(120, 200), Color.Black, Color.Blue, True, 8, True)
        ' At 120x200 with 40 as the second argument, rows y 0 and y 40 are black, y 30 between
        ' them is transparent, and (110, 20) near the right edge is Gainsboro.
        Assert.Equal({Color.Black.ToArgb, Color.Black.ToArgb, 0, Color.Gainsboro.ToArgb}, {Argb(b, 50, 0), Argb(b, 50, 40), Argb(b, 50, 30), Argb(b, 110, 20)})
        b = g.CabBU(New Size(200, 60), Color.Navy, Color.White, Color.LightBlue, True, "Lunes", "01/02/2026")
        Assert.Equal(New Size(200, 60), b.Size)
        ' Navy must appear somewhere on row 10 between x 60 and 139.
        Assert.Contains(Enumerable.Range(60, 80), Function(x) Argb(b, x, 10) = Color.Navy.ToArgb)
        b = g.RecColorLiso(50, 20, Color.White)
        g.PaintTxtRec(b, "MMMM", New Font("Arial", 12), Color.Black, New RectangleF(0, 0, 50, 20), Color.Black, StringAlignment.Center, StringAlignment.Center)
        ' The text is centred in the 50x20 rectangle, so row 10 crosses it and at least one pixel
        ' turns dark.
        Assert.Contains(Enumerable.Range(0, 50), Function(x) b.GetPixel(x, 10).R < 128)
        g.PaintHoverPic(b, g.RecColorLiso(5, 5, Color.Red), New Point(10, 5), 20, 10)
        ' With the 5x5 red image at (10, 5) and 20, 10, pixel (20, 10) turns red while (40, 18)
        ' keeps the white background.
        Assert.Equal({Color.Red.ToArgb, Color.White.ToArgb}, {Argb(b, 20, 10), Argb(b, 40, 18)})
    End Sub

    <Fact>
    Public Sub MyGrafBinServesTheArchiveImagesByName()
        Dim oBin As MyGrafBin = Db.Abrir().oGDesk
        Assert.Equal(3L, oBin.aNroImgs)
        ' Lookups ignore case: Blank24, blank16 and BLANK32 each find their image.
        Assert.Equal(New Size(24, 24), oBin.aGetBitMap("Blank24").Size)
        ' An unknown name gives a 1x1 bitmap instead of an error.
        Assert.Equal(New Size(1, 1), oBin.aGetBitMap("ninguna").Size)
        Assert.Equal(New Size(40, 10), oBin.aGetBitMapSize("blank16", New Size(40, 10)).Size)
        Assert.Equal(New Size(32, 32), oBin.aGetImage("BLANK32").Size)
        Assert.Equal(New Size(8, 8), oBin.aGetImageSize("blank32", New Size(8, 8)).Size)
        Assert.Equal(New Size(32, 32), oBin.aGetIcon("blank32").Size)
        Assert.Equal(New Size(16, 16), oBin.aGetIconSize("blank32", New Size(16, 16)).Size)
        Dim il As New ImageList
        oBin.aGetImageList(il, New Size(20, 20))
        ' The list gets every image at the size asked for, keyed by lower-case name.
        Assert.Equal({"blank16", "blank24", "blank32"}, il.Images.Keys.Cast(Of String).OrderBy(Function(k) k))
        Assert.Equal(New Size(20, 20), il.Images(0).Size)
    End Sub

    <Fact>
    Public Sub ClSptRebuildsTheBuilderTablesAndGivesTheFocusBack()
        Dim oCone = Db.Abrir()
        Dim f As New Form
        Dim t As New TextBox
        f.Controls.Add(t)
        ' The form is shown so the text box can hold focus; CtrlSpt must hand it back.
        f.Show()
        ' Dropping builders.dicsys makes CtrlSpt build it again, as SHOW TABLES then confirms.
        oCone.ESql("DROP TABLE builders.dicsys")
        Call New MyGrafBin.ClSpt().CtrlSpt(t, False)
        Assert.Equal(1, oCone.LDT("SHOW TABLES FROM builders LIKE 'dicsys'").Rows.Count)
        Assert.True(t.Focused)
        f.Close()
    End Sub

    <Fact>
    Public Sub MyGrafTrnfStretchesOrFitsIntoTheFrame()
        Dim t As New MyGrafTrnf
        ' aChnSixeImg stretches to exactly 30x20, ignoring the 100x60 proportions.
        Assert.Equal(New Size(30, 20), t.aChnSixeImg(g.RecColorLiso(100, 60, Color.Red), New Size(30, 20)).Size)
        ' 100x60 keeps its proportions at 50x30, centred in the 50x50 frame on its colour.
        Dim b = t.aChnPropImg(g.RecColorLiso(100, 60, Color.Red), New Size(50, 50), Color.Blue)
        ' Worked case: the scale is 50/100 = 0.5, giving 50x30. The margin is (50 - 30) / 2 = 10,
        ' so rows 10 to 39 are red, and rows 9 and 40 are blue.
        Assert.Equal({Color.Blue.ToArgb, Color.Red.ToArgb, Color.Red.ToArgb, Color.Blue.ToArgb}, {Argb(b, 25, 9), Argb(b, 25, 10), Argb(b, 0, 39), Argb(b, 25, 40)})
    End Sub

End Class
