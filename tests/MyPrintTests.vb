Imports System.Text.RegularExpressions
Imports MyDvr3
Imports MyDvr3.MyPrint
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content.Objects
Imports PdfReader = PdfSharp.Pdf.IO.PdfReader
Imports PdfDocumentOpenMode = PdfSharp.Pdf.IO.PdfDocumentOpenMode

' Shared for the report tests: a session on the local server (company 1, user admin), a folder for the
' files, the report the tests print, and the text of a PDF read back with PDFsharp (through each font's
' ToUnicode map, as a PDF reader does).
Public Module MyPrintUso

    ''' <summary>
    ''' Tests that export a PDF through zView, zToPdf or zMascXml call this first, because the PDF
    ''' header reads the company and user from the session. The ids are set on the session before
    ''' the assembly loader runs, with all of the loader's flags off.
    ''' </summary>
    Public Function Sesion() As MyDVR
        Ui.CerrarMensajes()
        Dim c As MyDVR = Db.Abrir()
        c.cnx.aDatosSession.OidEmpr = 1
        c.cnx.aDatosSession.OidUser = 1
        c.aMyDAF.aLoadAssemblysOnDemand(c, False, False, False, False, False)
        Return c
    End Function

    Public Function Carpeta() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call returns a new, empty
        ' folder and no test reads another test's files.
        Dim d = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "myprint-" & Guid.NewGuid().ToString("N"))
        System.IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ' Title, one filter, columns cod / nom / imp (imp right-aligned with 2 decimals), two rows from a DataTable.
    Public Function Vista(Optional ByVal filas As Integer = 2) As zView
        Dim vp As New zProp.zVista
        ' These flags choose which outputs show the column header and the filter block: TXT both,
        ' PDF columns only, XLS both, XML filters only. The line indexes the export tests check
        ' depend on these choices.
        vp._TXT.MostrarCol = True : vp._TXT.MostrarFiltros = True
        vp._PDF.MostrarCol = True
        vp._XLS.MostrarCol = True : vp._XLS.MostrarFiltros = True
        vp._XML.MostrarFiltros = True
        Dim v As New zView(vp, Nothing, "v1")
        v.addTitulo("Ventas")
        ' The last argument is the width that the from and to values are padded to in TXT, so "A"
        ' becomes "A" plus six spaces.
        v.addFiltro("Cliente", "A", "F", 7)
        v.Col().Add("cod", "Codigo")
        v.Col().Add("nom", "Nombre")
        ' Two decimals apply to TXT and PDF, where 10.256 prints as 10.26. The XLS and XML tests
        ' expect the unrounded 10.256.
        Dim pImp As New zProp.zCel With {._Aling = zProp.zCel.tAlings.aDerecha, ._Decimales = MyEnums.decimales.d2}
        v.Col().Add("imp", "Importe", pImp)
        v.addSimbolCol(zView.tSimbol.sImprimir)
        v.addSimbolCol(zView.tSimbol.sSaltoLinea)
        Dim dt As New DataTable
        ' "otra" has no view column, so it reaches no export. "imp" is typed Double so that the
        ' decimals setting rounds a number.
        dt.Columns.Add("cod") : dt.Columns.Add("nom") : dt.Columns.Add("imp", GetType(Double)) : dt.Columns.Add("otra")
        For i = 1 To filas
            ' Row i gets cod i and imp i × 10.256. Row 2 is named "Dos" and every other row is
            ' "Fila" & i, so row 70 reads "70 Fila70 717.92" once rounded.
            dt.Rows.Add(CStr(i), If(i = 2, "Dos", "Fila" & i), i * 10.256, "x")
        Next
        v.PrintDT(dt)
        Return v
    End Function

    ' x (points) where each word was first drawn by the last TextoPdf.
    Public PosX As New Dictionary(Of String, Double)

    ' One string per page: the words drawn on it, joined by spaces.
    Public Function TextoPdf(ByVal pPath As String) As List(Of String)
        Dim r As New List(Of String)
        ' PosX is cleared on each call, so it only holds positions from the last file read. A word
        ' drawn on several pages keeps the x of its first drawing.
        PosX.Clear()
        For Each pg As PdfPage In PdfReader.Open(pPath, PdfDocumentOpenMode.Import).Pages
            ' Glyph codes can only be read through their font's map, so each page builds one map
            ' per font resource, keyed by the name that the Tf operator uses.
            Dim mapas As New Dictionary(Of String, Dictionary(Of Integer, Char))
            Dim fuentes = pg.Resources.Elements.GetDictionary("/Font")
            For Each k In fuentes.Elements.Keys
                Dim m As New Dictionary(Of Integer, Char)
                ' Each font's ToUnicode CMap is read as ASCII text after its stream filters are
                ' removed.
                Dim cmap = Text.Encoding.ASCII.GetString(fuentes.Elements.GetDictionary(k).Elements.GetDictionary("/ToUnicode").Stream.UnfilteredValue)
                ' Only entries with three hex groups are matched. For example, <0003><0005><0041>
                ' maps codes 3, 4 and 5 to A, B and C.
                For Each x As Match In Regex.Matches(cmap, "<(\w+)><(\w+)><(\w+)>")
                    Dim a = Convert.ToInt32(x.Groups(1).Value, 16), b = Convert.ToInt32(x.Groups(2).Value, 16), u = Convert.ToInt32(x.Groups(3).Value, 16)
                    ' Each code g in the range a..b gets the Unicode value u shifted by g - a.
                    For g = a To b : m(g) = ChrW(u + g - a) : Next
                Next
                mapas(k) = m
            Next
            Dim sb As New Text.StringBuilder
            Recorrer(PdfSharp.Pdf.Content.ContentReader.ReadContent(pg), mapas, Nothing, sb)
            ' Trim drops the space that was appended after the page's last drawn string.
            r.Add(sb.ToString.Trim)
        Next
        Return r
    End Function

    ''' <summary>
    ''' This is the running x, in points, of the current text object. BT resets it and each Td
    ''' advances it. It is module state, so it carries between Recorrer calls and between pages.
    ''' </summary>
    Private tx As Double

    ''' <summary>
    ''' The content tree is walked depth-first. m is ByRef, so a Tf met inside a sequence changes
    ''' the font for the operators after it in the same loop and for the caller.
    ''' </summary>
    Private Sub Recorrer(ByVal o As CObject, ByVal mapas As Dictionary(Of String, Dictionary(Of Integer, Char)), ByRef m As Dictionary(Of Integer, Char), ByVal sb As Text.StringBuilder)
        If TypeOf o Is CSequence Then
            For Each x In CType(o, CSequence) : Recorrer(x, mapas, m, sb) : Next
        ElseIf TypeOf o Is COperator Then
            Dim op = CType(o, COperator)
            ' Tf's first operand is the font resource name, which picks the map built in TextoPdf.
            If op.Name = "Tf" Then m = mapas(CType(op.Operands(0), CName).Name)
            If op.Name = "BT" Then tx = 0
            ' Only Td's x operand is summed and its y is ignored. PosX therefore holds x offsets
            ' from the start of the text object, whether the operand was written as a real or an
            ' integer.
            If op.Name = "Td" Then tx += If(TypeOf op.Operands(0) Is CReal, CType(op.Operands(0), CReal).Value, CType(op.Operands(0), CInteger).Value)
            If op.Name = "Tj" OrElse op.Name = "TJ" Then
                ' ini marks where this operator's text begins, so the word it drew can be cut out
                ' of sb afterwards.
                Dim ini = sb.Length
                ' A TJ operand is an array that goes through the CSequence branch, so its strings
                ' are decoded by the same recursion. Its spacing numbers match no branch and are
                ' skipped.
                For Each x In op.Operands : Recorrer(x, mapas, m, sb) : Next
                Dim w = sb.ToString(ini, sb.Length - ini)
                If Not PosX.ContainsKey(w) Then PosX(w) = tx
                sb.Append(" ")
            End If
        ElseIf TypeOf o Is CString Then
            Dim s = CType(o, CString).Value
            ' Each glyph takes two chars, high byte first, so chars &H00 and &H2A give code 42. A
            ' lone last char is skipped because the loop stops at Length - 2.
            For i = 0 To s.Length - 2 Step 2
                sb.Append(m((AscW(s(i)) << 8) Or AscW(s(i + 1))))
            Next
        End If
    End Sub

End Module

' One export per format through zView, each file read back.
Public Class MyPrintExportTests

    <Fact>
    Public Sub TxtWritesTitleFilterHeaderAndAlignedRows()
        Dim f = System.IO.Path.Combine(MyPrintUso.Carpeta(), "ventas.txt")
        ' ImpViewTXT returns the path it wrote, which must match the path given.
        Assert.Equal(f, Vista().ImpViewTXT(f))
        ' CR is removed before splitting on LF, so the indexes hold with either line ending.
        Dim l = System.IO.File.ReadAllText(f).Replace(vbCr, "").Split(vbLf)
        Assert.Equal("Ventas", l(0))
        Assert.Equal("Cliente:A      -F      ", l(3))
        ' Each column has one space of margin on each side. Importe is right-aligned, so 10.26
        ' ends under its title.
        Assert.Equal(" Codigo      Nombre         Importe ", l(5))
        Assert.Equal(" 1           Fila1            10.26 ", l(6))
        Assert.Equal(" 2           Dos              20.51 ", l(7))
    End Sub

    <Fact>
    Public Sub PdfWritesSessionHeaderRowsFooterAndNotes()
        ' The page header asserted below ("[admin]" and the company name) comes from this session.
        MyPrintUso.Sesion()
        Dim f = System.IO.Path.Combine(MyPrintUso.Carpeta(), "ventas.pdf")
        Dim v = Vista()
        v.addNotePDF("Revisar", "Ventas", "Importe sin IVA")
        Assert.Equal(f, v.ImpViewPDF(f))
        Dim t = TextoPdf(f)
        Assert.Single(t)
        ' Each string is searched for in the page's words joined by single spaces, so a multi-word
        ' entry needs those words drawn next to each other in that order.
        For Each s In {"Empresa Demo Uno S.L.", "Ventas", "Cliente: A - F", "Codigo Nombre Importe", "1 Fila1 10.26", "2 Dos 20.51", "[admin]", "Pag. 1 de 1"}
            Assert.Contains(s, t(0))
        Next
        ' The file is opened again because TextoPdf returns only text, not annotations or
        ' resources.
        Dim pg = PdfReader.Open(f, PdfDocumentOpenMode.Import).Pages.Cast(Of PdfPage).First
        Assert.Equal(1, pg.Annotations.Count)
        Assert.Equal(1, pg.Resources.Elements.GetDictionary("/XObject").Elements.Count) ' the company logo
    End Sub

    <Fact>
    Public Sub XlsWritesCellsThroughExcel()
        Dim f = System.IO.Path.Combine(MyPrintUso.Carpeta(), "ventas.xls")
        Assert.Equal(f, Vista().ImpViewXLS(f))
        ' The XLS is read as tab-separated text lines.
        Dim l = System.IO.File.ReadAllLines(f).Select(Function(x) x.Split(vbTab)).ToArray
        Assert.Equal("Ventas", l(1)(0))
        Assert.Equal("Filtro", l(2)(0))
        ' Take(3) leaves any cells after the filter's to-value unchecked.
        Assert.Equal({"Cliente", "A", "F"}, l(3).Take(3))
        ' Header and data lines start with an empty cell, and data cells carry the raw value
        ' rather than the rounded one.
        Assert.Equal({"", "Codigo", "Nombre", "Importe"}, l(5))
        Assert.Equal({"", "1", "Fila1", "10.256"}, l(6))
        Assert.Equal({"", "2", "Dos", "20.512"}, l(7))
    End Sub

    ' Masked columns: a date and a number take their masks, the titles stay as they are.
    <Fact>
    Public Sub XlsFormatsMaskedValuesAndKeepsTheirTitles()
        Dim vp As New zProp.zVista
        ' Only the column header is on for XLS; filters stay off.
        vp._XLS.MostrarCol = True
        Dim v As New zView(vp, Nothing, "v2")
        ' The masks are applied to the values: "0.00" turns 12.5 into "12.50" and the date is
        ' written day first.
        v.Col().Add("fec", "Fecha", New zProp.zCel With {._Formato = "dd/MM/yyyy"})
        v.Col().Add("imp", "Importe", New zProp.zCel With {._Formato = "0.00"})
        v.addSimbolCol(zView.tSimbol.sImprimir)
        v.addSimbolCol(zView.tSimbol.sSaltoLinea)
        Dim dt As New DataTable
        dt.Columns.Add("fec", GetType(Date)) : dt.Columns.Add("imp", GetType(Double))
        dt.Rows.Add(#3/5/2024#, 12.5)
        v.PrintDT(dt)
        Dim f = System.IO.Path.Combine(MyPrintUso.Carpeta(), "fechas.xls")
        Assert.Equal(f, v.ImpViewXLS(f))
        Dim l = System.IO.File.ReadAllLines(f)
        ' Contains on an array of lines compares whole lines, so each line must be exactly the
        ' leading tab plus those cells.
        Assert.Contains(vbTab & "Fecha" & vbTab & "Importe", l)
        Assert.Contains(vbTab & "05/03/2024" & vbTab & "12.50", l)
    End Sub

    <Fact>
    Public Sub XmlWritesTitleFiltersAndRowElements()
        Dim f = System.IO.Path.Combine(MyPrintUso.Carpeta(), "ventas.xml")
        Assert.Equal(f, Vista().ImpViewXML(f))
        Dim x = XDocument.Load(f).Root
        Assert.Equal("Ventas", x.Element("titulo").Value)
        ' XML keeps the filter unpadded, unlike TXT, which pads it to width 7.
        Assert.Equal("Cliente:A - F", x.Element("filtros").Element("filtro").Value)
        ' rows holds each cell as a flat list of elements named by the column titles, one row
        ' after another.
        Assert.Equal({"1", "Fila1", "10.256", "2", "Dos", "20.512"}, x.Element("rows").Elements.Select(Function(e) e.Value))
        Assert.Equal("Importe", x.Element("rows").Elements.Last.Name.LocalName)
    End Sub

    ' The dispatcher reads the column template and hands the file to the viewer given (any program).
    <Fact>
    Public Sub LanzarAppliesTheXmlTemplateAndOpensTheViewer()
        Dim d = MyPrintUso.Carpeta()
        ' Template 'corta' sets TXT width 5 with margins 0 and 1. v1 retitles imp as Euros,
        ' right-aligned, with one decimal and width 8. cod takes the template with no title, and
        ' the nested vistas shape det and det's own sub.
        System.IO.File.WriteAllText(System.IO.Path.Combine(d, "cols.xml"),
            "<vistas><templates><template id='corta'><txt><ancho>5</ancho><margenizq>0</margenizq><margender>1</margender></txt></template></templates>" &
            "<vista id='v1'><col id='imp' titulo='Euros' mostrar='true' alin='aDerecha' decimal='d1'><txt><ancho>8</ancho><margenizq>1</margenizq><margender>1</margender></txt></col>" &
            "<col id='cod' mostrar='true'><template id='corta'/></col><vista id='a'/>" &
            "<vista id='det'><col id='art' titulo='Art' mostrar='true'><template id='corta'/></col>" &
            "<vista id='sub'><col id='lot' titulo='Lt' mostrar='true'><template id='corta'/></col></vista></vista></vista></vistas>")
        Dim v = Vista()
        Dim det As New zView(Nothing, Nothing, "det")
        det.Col().Add("art", "Articulo")
        det.Cel().Add("art", "Tornillo")
        det.addSimbolRow(zView.tSimbol.sImprimir)
        v.addView(det)
        ' The layout's "sub" is at level 2 (v1 > det > sub): it shapes the report's sub under det, not one at level 1.
        For Each padre In {det, v}
            Dim lotes As New zView(Nothing, Nothing, "sub")
            lotes.Col().Add("lot", "Lote")
            lotes.Cel().Add("lot", "L123456789")
            lotes.addSimbolRow(zView.tSimbol.sImprimir)
            padre.addView(lotes)
        Next
        Dim f = System.IO.Path.Combine(d, "ventas.txt")
        ' The third argument is the layout file. The returned path must be the file written.
        Assert.Equal(f, v.ImpViewLanzar(zView.tArchivo.TXT, f, System.IO.Path.Combine(d, "cols.xml")))
        Dim l = System.IO.File.ReadAllText(f).Replace(vbCr, "").Split(vbLf)
        ' Columns the template lacks first, then the template's in its order, titles (none for cod), widths and decimals.
        Assert.Equal(" Nombre         Euros       ", l(5))
        ' 20.512 with one decimal is 20.5, right-aligned in 8. cod "2" is left-aligned in 5.
        Assert.Equal(" Dos             20.5 2     ", l(7))
        ' The template cuts "Tornillo" and the level-2 lot to 5 chars ("Torni", "L1234"). The
        ' level-1 sub under v keeps all of "L123456789".
        Assert.Equal("Torni L1234  L123456789 ", l(8))
        ' A layout with no templates, whose first column gives its xls and pdf parts no sizes, still titles the next.
        System.IO.File.WriteAllText(System.IO.Path.Combine(d, "cols2.xml"),
            "<vistas><vista id='v1'><col id='imp' titulo='Euros' mostrar='true'><xls><expandir>true</expandir></xls><pdf/></col>" &
            "<col id='nom' titulo='Cliente' mostrar='true'/></vista></vistas>")
        ' A fresh Vista() ensures nothing from the first layout is left on the view.
        f = Vista().ImpViewLanzar(zView.tArchivo.TXT, System.IO.Path.Combine(d, "ventas2.txt"), System.IO.Path.Combine(d, "cols2.xml"))
        Assert.Contains(" Cliente ", System.IO.File.ReadAllText(f))
        Assert.Contains(" Euros ", System.IO.File.ReadAllText(f))
    End Sub

    ' With Mail the dispatcher writes each format and hands it to the (empty) mail step instead of a viewer.
    <Fact>
    Public Sub LanzarDispatchesEachFormat()
        MyPrintUso.Sesion()
        Dim d = MyPrintUso.Carpeta()
        For Each t In {zView.tArchivo.PDF, zView.tArchivo.XLS, zView.tArchivo.XML}
            Dim f = System.IO.Path.Combine(d, "v." & t.ToString.ToLower)
            Assert.Equal(f, Vista().ImpViewLanzar(t, f, Mail:=True))
            ' PDF text is read through its fonts, while XLS and XML are read as plain text.
            Assert.Contains("Dos", If(t = zView.tArchivo.PDF, TextoPdf(f)(0), System.IO.File.ReadAllText(f)))
        Next
    End Sub

End Class

' The layout rules the exports rest on.
Public Class MyPrintLayoutTests

    <Fact>
    Public Sub ComparaFiltrosSeesChangedValuesAndCounts()
        ' comparaFiltros compares the current filters with those present before the last
        ' clearFiltros, as this sequence shows.
        Dim v As New zView
        v.addFiltro("Cliente", "A", "F", 7)
        v.addFiltro("Fecha", "2020", "", 7)
        v.clearFiltros()
        v.addFiltro("Cliente", "A", "F", 9)
        v.addFiltro("Fecha", "2020", "", 9)
        ' Same names and values with width 9 instead of 7 gives False, so the width takes no part
        ' in the comparison.
        Assert.False(v.comparaFiltros())
        v.clearFiltros()
        v.addFiltro("Cliente", "A", "G", 7)
        v.addFiltro("Fecha", "2020", "", 7)
        ' The baseline is now the width-9 set, and the first filter's to-value changes from F to
        ' G.
        Assert.True(v.comparaFiltros())
        v.clearFiltros()
        v.addFiltro("Cliente", "A", "G", 7)
        ' The first filter matches the baseline, but there is one filter fewer, and the count
        ' alone gives True.
        Assert.True(v.comparaFiltros())
        ' A view that never had filters compares False.
        Assert.False(New zView().comparaFiltros())
    End Sub

    <Fact>
    Public Sub AlinearTextoPadsCentersCutsAndRounds()
        Dim v As New zView
        ' The arguments are value, width, alignment, format, cut flag and decimals. With the
        ' default alignment, text is padded on the right.
        Assert.Equal("abc  ", v.AlinearTexto("abc", 5))
        Assert.Equal("  abc", v.AlinearTexto("abc", 5, 2))
        ' Centering "abc" in 8 leaves 5 spaces: 2 before and 3 after.
        Assert.Equal("  abc   ", v.AlinearTexto("abc", 8, 1))
        ' With the cut flag, 7 chars in width 5 keep the first 4 and add "…".
        Assert.Equal("abcd…", v.AlinearTexto("abcdefg", 5, 0, "", True))
        ' 3.14159 rounded to two decimals is "3.14", padded to 5.
        Assert.Equal("3.14 ", v.AlinearTexto(3.14159, 5, 0, "", False, MyEnums.decimales.d2))
        Assert.Equal(CStr(#3/5/2024#), v.AlinearTexto(#3/5/2024#, 10, 0, "", False, MyEnums.decimales.d2))   ' a date isn't rounded
        ' Format "000" pads 3 to three digits.
        Assert.Equal("003", v.AlinearTexto(3, 3, 0, "000"))
    End Sub

    ' An image column's header takes the title properties it was added with (here right-aligned, 12 wide).
    <Fact>
    Public Sub AnImageColumnHeaderTakesItsTitleProperties()
        Dim vp As New zProp.zVista
        vp._TXT.MostrarCol = True
        Dim v As New zView(vp, Nothing, "v3")
        Dim pt As New zProp.zCel With {._Aling = zProp.zCel.tAlings.aDerecha}
        pt._TXT.Ancho = 12
        ' This overload takes the image file, the title and then the title properties.
        v.Col().Add("foto", "logo.png", "Foto", Nothing, pt)
        v.addSimbolCol(zView.tSimbol.sImprimir)
        Dim l = System.IO.File.ReadAllText(v.ImpViewTXT(System.IO.Path.Combine(MyPrintUso.Carpeta(), "foto.txt"))).Replace(vbCr, "").Split(vbLf)
        ' Width 12 right-aligned puts 8 spaces before "Foto", and a margin space on each side
        ' makes 14. The header is l(0) because no title or filters are added.
        Assert.Equal("         Foto ", l(0))
    End Sub

    ' A hidden column leaves the export, and a nested view prints its rows after the parent's.
    <Fact>
    Public Sub CambiarColHidesAColumnAndNestedViewsFollow()
        Dim v = Vista()
        ' heredaCol gives the column's current properties and copyMe copies them, so the column
        ' only changes when cambiarCol is called.
        Dim p As zProp.zCel = v.heredaCol("nom").copyMe
        p._Mostrar = False
        v.cambiarCol("nom", p)
        Dim det As New zView(Nothing, Nothing, "det")
        det.Col().Add("art", "Articulo")
        det.Cel().Add("art", "Tornillo")
        det.addSimbolRow(zView.tSimbol.sImprimir)
        v.addView(det)
        Dim d = MyPrintUso.Carpeta()
        Dim l = System.IO.File.ReadAllText(v.ImpViewTXT(System.IO.Path.Combine(d, "v.txt"))).Replace(vbCr, "").Split(vbLf)
        ' Nombre is gone and Importe moves up next to Codigo.
        Assert.Equal(" Codigo         Importe ", l(5))
        Assert.Equal(" 2                20.51 ", l(7))
        Assert.Equal(" Tornillo   ", l(8))
        Dim x = XDocument.Load(v.ImpViewXML(System.IO.Path.Combine(d, "v.xml"))).Root.Element("rows")
        ' The parent's cells come first, flat, followed by one nested rows element for det whose
        ' cells are named by their title (Articulo).
        Assert.Equal({"Codigo", "Importe", "Codigo", "Importe", "rows"}, x.Elements.Select(Function(e) e.Name.LocalName))
        Assert.Equal("Tornillo", x.Element("rows").Element("Articulo").Value)

        ' A row whose key has no column, after a row of a column never shown: its new column shows.
        Dim h As New zView(Nothing, Nothing, "h")
        ' eCel.nomostrar hides column "a" from the moment it is added.
        h.Col().Add("a", "A", Nothing, Nothing, zView.eCel.nomostrar)
        h.Cel().Add("a", "oculto")
        ' "b" has no column, so this cell creates one, which shows even though the row's other
        ' column is hidden.
        h.Cel().Add("b", "visible")
        h.addSimbolRow(zView.tSimbol.sImprimir)
        Dim ht = System.IO.File.ReadAllText(h.ImpViewTXT(System.IO.Path.Combine(d, "h.txt")))
        Assert.DoesNotContain("oculto", ht)
        Assert.Contains("visible", ht)
    End Sub

    ' A long report breaks pages: title and filters on page 1 only, the footer counts every page, and the
    ' progress events count up to the total they announced.
    <Fact>
    Public Sub PdfBreaksPagesAndReportsProgress()
        MyPrintUso.Sesion()
        Dim v = Vista(70)
        ' total starts at -1, so the equality below fails if the start event never fires. ultimo
        ' keeps the last ActReg reported.
        Dim total As Integer = -1, ultimo As Integer = 0, fin As Boolean = False
        AddHandler v.onIniProgress, Sub(e) total = e.TotalRegs
        AddHandler v.onProgress, Sub(e) ultimo = e.ActReg
        AddHandler v.onFinProgress, Sub(e) fin = e.descripcion2 = "Finalizando"
        Dim t = TextoPdf(v.ImpViewPDF(System.IO.Path.Combine(MyPrintUso.Carpeta(), "largo.pdf")))
        Assert.True(t.Count >= 2)
        Assert.Contains("Cliente: A - F", t(0))
        Assert.DoesNotContain("Cliente: A - F", t(1))
        ' N is the page count read back, so the footer's total must match the real number of
        ' pages.
        Assert.Contains("Pag. 2 de " & t.Count, t(1))
        ' The last row, 70 × 10.256 = 717.92 rounded, ends up on the last page.
        Assert.Contains("70 Fila70 717.92", t.Last)
        Assert.Equal(total, ultimo)
        Assert.True(fin)
    End Sub

    ' A cell with its own properties sits at its column and takes its own width; the cells after it move.
    <Fact>
    Public Sub PdfCellWithOwnPropsTakesItsOwnWidth()
        MyPrintUso.Sesion()
        ' One row comes from the table, then a second row is built cell by cell.
        Dim v = Vista(1)
        Dim p As New zProp.zCel : p._PDF.Ancho = 6
        v.Cel().Add("cod", "Propia", p) : v.Cel().Add("nom", "Sigue") : v.Cel().Add("imp", 5.0)
        v.addSimbolRow(zView.tSimbol.sImprimir)
        TextoPdf(v.ImpViewPDF(System.IO.Path.Combine(MyPrintUso.Carpeta(), "propia.pdf")))
        ' 72 points per inch divided by 2.54 cm per inch gives about 28.35 points per cm.
        Dim cm = 72 / 2.54
        ' Fila1, row 1's nom, starts 3 cm right of cod's x, so cod's column is 3 cm wide. The cell
        ' with its own properties starts at that same x.
        Assert.Equal(PosX("Fila1"), PosX("Propia") + 3 * cm, 1)
        ' Sigue moves 6 cm past Propia, the cell's own width, rather than the column's 3.
        Assert.Equal(PosX("Propia") + 6 * cm, PosX("Sigue"), 1)
    End Sub

End Class

' zToPdf driven directly, as the reports and masks do.
Public Class MyPrintWriterTests

    <Fact>
    Public Sub WriterPlacesTextImagesLinesAndPages()
        MyPrintUso.Sesion()
        Dim d = MyPrintUso.Carpeta(), img = System.IO.Path.Combine(d, "rojo.png"), f = System.IO.Path.Combine(d, "w.pdf")
        ' A 200 × 100 red PNG is written to disk; it is placed twice below.
        Using b As New Bitmap(200, 100)
            Using g = Graphics.FromImage(b) : g.Clear(Color.Red) : End Using
            b.Save(img, Imaging.ImageFormat.Png)
        End Using
        Dim p As New zToPdf()
        p.unidad = MyEnums.Uni.cm
        ' In cm, toPoint(1) is 72 / 2.54 ≈ 28.346 points and toSize(72) turns 72 points back into
        ' 2.54 cm.
        Assert.Equal(72 / 2.54, p.toPoint(1), 6)
        Assert.Equal(2.54, p.toSize(72), 6)
        ' The filter and title are queued before InicializarDoc, which sets 2 cm margins; they
        ' appear only on page 1.
        p.AddFiltro("Filtro uno")
        p.addTitulo("Titulo", zProp.zCel.tStilo.Bold, 14)
        p.InicializarDoc(2, 2, 2, 2)
        ' preparaNotas comes before AddAnot. The single annotation is counted at the end.
        p.preparaNotas()
        p.AddAnot("Nota", "Asunto", "Contenido")
        Assert.True(p.AnchoTxt("Hola mundo") > p.AnchoTxt("Hola"))
        ' AltoTxt gives, in cm, the height of one line of text in the current font.
        Assert.True(p.AltoTxt("X") > 0.2 AndAlso p.AltoTxt("X") < 0.6)
        ' Flow items follow one another: 3 cm of text, then the 2 cm image, so "Tras" starts 5 cm
        ' after "Flujo".
        p.addText(New zToPdf.WordsProp With {.Text = "Flujo", .Ancho = 3, .Alin = MyEnums.alinParagrafo.izq})
        p.addImg(img, 2)
        p.addText(New zToPdf.WordsProp With {.Text = "Tras", .Ancho = 2, .Alin = MyEnums.alinParagrafo.izq})
        p.addSalto()
        p.addToLine(New zToPdf.WordsProp With {.Text = "En linea", .Ancho = 4, .Alin = MyEnums.alinParagrafo.izq}, 0)
        p.addToLine(img, 5, 1)
        p.addToLine(MyEnums.colorPDF.Black, 0.5, 7, 1)
        p.impLine(True, 0.5)
        p.DrawLineH(MyEnums.colorPDF.Black, 0.5)
        ' Ten units of "-" must show up as a run of at least 20 dashes in the page text.
        p.Relleno("-", 10)
        p.addRect(2, 10, 2, 5, MyEnums.colorPDF.Black, MyEnums.colorPDF.Transparent, 1)
        ' addTextTo draws at absolute coordinates, here inside the rectangle added just before.
        p.addTextTo(New zToPdf.WordsProp With {.Text = "En el marco"}, 2.2, 10.2)
        p.PreparaNuevaPag()
        p.addText(New zToPdf.WordsProp With {.Text = "Segunda"}, 1, 5)
        ' The footer "Pag. 1 de 2" needs the page total, which is known once both pages exist at
        ' save.
        p.guardarPdf(f)
        Dim t = TextoPdf(f)
        Assert.Equal(2, t.Count)
        For Each s In {"Titulo", "Filtro uno", "Flujo", "En linea", "En el marco", "Pag. 1 de 2"}
            Assert.Contains(s, t(0))
        Next
        Assert.Equal(PosX("Flujo") + p.toPoint(5), PosX("Tras"), 1) ' after the text's 3 cm and the image's 2 cm
        Assert.Matches("-{20,}", t(0))
        Assert.DoesNotContain("Titulo", t(1))
        Assert.Contains("Segunda", t(1))
        Dim pgs = PdfReader.Open(f, PdfDocumentOpenMode.Import).Pages.Cast(Of PdfPage).ToList
        Assert.Equal(1, pgs(0).Annotations.Count)
        ' The same file drawn twice is stored as one image resource.
        Assert.Equal(1, pgs(0).Resources.Elements.GetDictionary("/XObject").Elements.Count) ' one image, drawn twice
    End Sub

    ' The template goes under every page of the documents that exist, merged into one new file.
    <Fact>
    Public Sub PlantillaDocsStampsAndMerges()
        MyPrintUso.Sesion()
        Dim d = MyPrintUso.Carpeta()
        Dim a = Vista().ImpViewPDF(System.IO.Path.Combine(d, "a.pdf"))
        Dim b = Vista(70).ImpViewPDF(System.IO.Path.Combine(d, "b.pdf"))
        ' CargaPie(False, "") is called before InicializarDoc. The template holds one text at the
        ' origin with 1 cm margins.
        Dim pl As New zToPdf() : pl.CargaPie(False, "") : pl.InicializarDoc(1, 1, 1, 1)
        pl.addText(New zToPdf.WordsProp With {.Text = "MEMBRETE"}, 0, 0)
        pl.guardarPdf(System.IO.Path.Combine(d, "plantilla.pdf"))
        ' The missing file in the middle is skipped and adds no pages.
        Dim docs = {a, System.IO.Path.Combine(d, "no-existe.pdf"), b}
        Dim o = System.IO.Path.Combine(d, "salida.pdf")
        ' The placement string is x:y:w:h in cm, here at 1,1 with a size of 10 by 5.
        Call New zToPDFCom().plantillaDocs(docs, System.IO.Path.Combine(d, "plantilla.pdf"), o, "1:1:10:5")
        Dim t = TextoPdf(o)
        ' The output has a's one page plus each page of b.
        Assert.Equal(1 + TextoPdf(b).Count, t.Count)
        For Each pg As PdfPage In PdfReader.Open(o, PdfDocumentOpenMode.Import).Pages
            Dim xo = pg.Resources.Elements.GetDictionary("/XObject")
            ' Each page carries a Form XObject, which is the template page drawn onto it.
            Assert.Contains(xo.Elements.Keys, Function(k) xo.Elements.GetDictionary(k).Elements.GetName("/Subtype") = "/Form")
        Next
        ' t(2) is b's second page, with its own footer kept.
        Assert.Contains("Pag. 2 de", t(2))
        ' An existing output file is left as it was.
        Call New zToPDFCom().plantillaDocs({a}, System.IO.Path.Combine(d, "plantilla.pdf"), o)
        Assert.Equal(t.Count, TextoPdf(o).Count)
        ' Without a width and height the template keeps its size, and is still placed in centimetres.
        Dim o2 = System.IO.Path.Combine(d, "salida2.pdf")
        ' A width and height of 0 keep the template's own size.
        Call New zToPDFCom().plantillaDocs({a}, System.IO.Path.Combine(d, "plantilla.pdf"), o2, "2:3:0:0")
        Dim c0 = PdfReader.Open(o2, PdfDocumentOpenMode.Import).Pages(0).Contents.Elements.GetDictionary(0)
        ' 2 cm is 56.6929 pt and 3 cm is 85.0394 pt. The y shift is negative, and it sits in the
        ' page's first content stream, so it is drawn before the page's own content.
        Assert.Contains(" 1 0 0 1 56.6929 -85.0394 cm ", Text.Encoding.ASCII.GetString(c0.Stream.UnfilteredValue))
    End Sub

End Class

' zMascXml: a mask with a template, a view with a framed section of two fields, a box and a fixed text, and a
' second view with a column and an image.
Public Class MyPrintMascTests

    ''' <summary>
    ''' Template 'letra' gives fields Verdana 9. Section lin is framed and takes up to 10 rows.
    ''' Section cab takes one row, with column col1 titled Precio and a hidden image at x 10.
    ''' </summary>
    Private Const Mascara As String =
        "<vistas><templates><template id='letra'><texto><tamano>9</tamano><font>Verdana</font></texto></template></templates>" &
        "<formulas><formula>total=cant*precio</formula></formulas>" &
        "<vista id='fac' titulo='Factura' x='0' y='1' h='10' w='17'>" &
        "<seccion id='lin' x='2' y='3' h='5' w='17' min='0' max='10' rect='true'>" &
        "<campo id='a_cod' x='0' y='0' h='1' w='3'><template id='letra'/></campo>" &
        "<campo id='b_des' x='0' y='0' h='1' w='6'><template id='letra'/></campo>" &
        "<rect id='c_marco' c_b='Black' g='0.2' x='0' y='0' h='1' w='2'><mostrar>true</mostrar></rect>" &
        "<fijo id='d_fijo' x='0' y='0' h='1' w='2'><mostrar>true</mostrar><txt>Nota</txt></fijo>" &
        "</seccion></vista>" &
        "<vista id='otra' x='0' y='0' h='5' w='17'><seccion id='cab' x='0' y='0' h='2' w='17' min='0' max='1'>" &
        "<columna id='col1' titulo='Precio' x='0' y='0' h='1' w='3'><mostrar>true</mostrar><textotitulo><tamano>11</tamano><font>Verdana</font></textotitulo></columna>" &
        "<img id='logo' x='10' y='0' h='2' w='3'><mostrar>false</mostrar></img></seccion></vista></vistas>"

    ' Imprimir writes the fixed c:\pepe1.pdf (here "c:/pepe1.pdf" under the current folder) and opens it;
    ' on this machine there is no viewer, so only the file is checked.
    <Fact>
    Public Sub ImprimirWritesEveryRowOfTheSection()
        MyPrintUso.Sesion()
        Dim d = MyPrintUso.Carpeta(), antes = Environment.CurrentDirectory
        System.IO.File.WriteAllText(System.IO.Path.Combine(d, "masc.xml"), Mascara)
        Dim m As New zMascXml
        m.CargaXml(System.IO.Path.Combine(d, "masc.xml"))
        ' Each pair of aDat calls on a_cod and b_des fills one row, so three rows are added in the
        ' order given.
        For Each x In {"A1|Tornillo", "A2|Tuerca", "A3|Arandela"}
            m.aDat("fac.lin.a_cod", x.Split("|"c)(0))
            m.aDat("fac.lin.b_des", x.Split("|"c)(1))
        Next
        ' fdf closes the first flow, and the data given after it goes to the next one.
        m.fdf()
        m.aDat("otra.cab.col1", "9,95")   ' a second flow prints the second view: a column, and an image with no data
        m.fdf()
        System.IO.Directory.CreateDirectory(System.IO.Path.Combine(d, "c:"))
        ' The current folder is process-wide, so Finally puts it back even when Imprimir throws.
        Environment.CurrentDirectory = d
        Try
            Dim ex = Record.Exception(Sub() m.Imprimir())
            Assert.True(ex Is Nothing OrElse TypeOf ex Is ComponentModel.Win32Exception)
        Finally
            Environment.CurrentDirectory = antes
        End Try
        Dim t = TextoPdf(System.IO.Path.Combine(d, "c:", "pepe1.pdf"))
        Assert.Single(t)
        ' The rows print in entry order, and the second flow's column value follows the last row
        ' on the same page.
        Assert.StartsWith("A1 Tornillo A2 Tuerca A3 Arandela", t(0))
        Assert.Contains("Arandela 9,95 ", t(0))
    End Sub

    ' Ids that begin with another's ("v" and "v2", "s" and "s2") keep their own elements, and a section 100 cm
    ' down lands on the fourth page.
    <Fact>
    Public Sub ImprimirKeepsPrefixedIdsApartAndPagesByHeight()
        MyPrintUso.Sesion()
        Dim d = MyPrintUso.Carpeta(), antes = Environment.CurrentDirectory
        ' Ids v and v2, and s and s2, share prefixes. s2 sits at y 100 cm.
        System.IO.File.WriteAllText(System.IO.Path.Combine(d, "masc.xml"),
            "<vistas><vista id='v' x='0' y='0' h='1' w='17'>" &
            "<seccion id='s' x='0' y='0' h='1' w='17' min='0' max='5'><campo id='a' x='0' y='0' h='1' w='3'/></seccion>" &
            "<seccion id='s2' x='0' y='100' h='1' w='17' min='0' max='5'><campo id='b' x='0' y='0' h='1' w='3'/></seccion></vista>" &
            "<vista id='v2' x='0' y='0' h='1' w='17'><seccion id='t' x='0' y='0' h='1' w='17' min='0' max='5'><campo id='c' x='0' y='0' h='1' w='3'/></seccion></vista></vistas>")
        Dim m As New zMascXml
        m.CargaXml(System.IO.Path.Combine(d, "masc.xml"))
        ' Only v's sections get data; v2 gets none.
        m.aDat("v.s.a", "Cerca") : m.aDat("v.s2.b", "Lejos")
        m.fdf()
        System.IO.Directory.CreateDirectory(System.IO.Path.Combine(d, "c:"))
        Environment.CurrentDirectory = d
        Try
            Dim ex = Record.Exception(Sub() m.Imprimir())
            ' ex?.ToString puts the exception text in the failure message.
            Assert.True(ex Is Nothing OrElse TypeOf ex Is ComponentModel.Win32Exception, ex?.ToString)
        Finally
            Environment.CurrentDirectory = antes
        End Try
        Dim t = TextoPdf(System.IO.Path.Combine(d, "c:", "pepe1.pdf"))
        ' Each page's text is cut after its first "[". Pages 2 and 3 carry nothing before it, and
        ' "Lejos" is on page four. A page without "[" would yield "" and fail the match.
        Assert.Equal({"Cerca [", "[", "[", "Lejos ["}, t.Select(Function(x) x.Substring(0, x.IndexOf("[") + 1)))
    End Sub

    <Fact>
    Public Sub MaskPathsAreCheckedWhenDataIsGiven()
        Dim d = MyPrintUso.Carpeta()
        System.IO.File.WriteAllText(System.IO.Path.Combine(d, "masc.xml"), Mascara)
        Dim m As New zMascXml
        m.CargaXml(System.IO.Path.Combine(d, "masc.xml"))
        ' Paths read view.section.element, and lookups work right after loading, before any data
        ' is given.
        Assert.Equal("a_cod", m.aCampo("fac.lin.a_cod").Id)
        ' Repeated lookups return the same section object.
        Assert.Same(m.aSeccion("fac.lin"), m.aSeccion("fac.lin"))
        Assert.Equal(1, m.aSeccion("fac.lin")._level)
        Assert.Equal("Precio", m.aCols("otra.cab.col1")._Titulo)
        ' The title's text size comes from textotitulo, not from the column's text properties.
        Assert.Equal(11.0, m.aCols("otra.cab.col1")._TextoTitulo._Tamano)
        Assert.False(m.aImg("otra.cab.logo")._Mostrar)
        Assert.Equal(10.0, m.aImg("otra.cab.logo")._Pos._x)
        Assert.Equal("Nota", m.aFijo("fac.lin.d_fijo")._Txt)
        Assert.Equal(0.2, m.aRect("fac.lin.c_marco")._Grosor)
        ' Assert.Throws requires exactly Exception, not a subclass. A section path is not a view.
        Assert.Throws(Of Exception)(Sub() m.aVista("fac.lin"))
        ' A rect takes no data, so giving it a value throws.
        Assert.Throws(Of Exception)(Sub() m.aDat("fac.lin.c_marco", "x"))
        Assert.Throws(Of Exception)(Sub() m.CargaXml(System.IO.Path.Combine(d, "no-existe.xml")))
    End Sub

End Class

' MyPDF and MyPDFAgTools hand their work to the AgPrt plug-in (its stand-in writes through PDFsharp).
Public Class MyPrintAgPrtTests

    <Fact>
    Public Sub TextGoesIntoAPdfAndPdfsAreJoined()
        Ui.CerrarMensajes()
        Dim d = MyPrintUso.Carpeta(), txt = System.IO.Path.Combine(d, "listado.txt")
        ' The text file holds 130 lines, "Linea 1" through "Linea 130".
        System.IO.File.WriteAllLines(txt, Enumerable.Range(1, 130).Select(Function(i) "Linea " & i))
        Dim p As New MyPDF
        p.aInsTXTIntoPDF(txt)
        ' The PDF is named after the text file, in the same folder.
        Assert.Equal(System.IO.Path.Combine(d, "listado.pdf"), p.aNamePDF)
        Dim t = TextoPdf(p.aNamePDF)
        ' 130 lines fill three pages. The file name heads only the first page, and the last page
        ' ends with its number, 3.
        Assert.Equal(3, t.Count)
        Assert.StartsWith("listado Linea 1 Linea 2", t(0))
        Assert.DoesNotContain("listado", t(1))
        Assert.EndsWith("Linea 130 3", t(2))

        ' The plug-in asks for the two PDFs and the result with the file dialogs.
        Ui.Pausado = True
        ' The answers follow the order the dialogs ask in: the first PDF, the second PDF, then the
        ' output file.
        Dim dialogos = Ui.ElegirArchivos(p.aNamePDF, p.aNamePDF, System.IO.Path.Combine(d, "union.pdf"))
        Try
            Call New MyPDFAgTools().aAddPdfToPdf()
        Finally
            ' The queued answers are released and Pausado is reset even if the join throws.
            dialogos.Dispose()
            Ui.Pausado = False
        End Try
        ' Joining the 3-page file to itself gives 6 pages.
        Assert.Equal(6, TextoPdf(System.IO.Path.Combine(d, "union.pdf")).Count)
    End Sub

End Class
