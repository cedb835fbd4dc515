' Builds PDF reports with PdfSharp by moving a drawing cursor down and across pages, next to the
' zVista and zConfigP option holders. zToPdf keeps its cursor (cx, cy) in the chosen unit and
' converts every coordinate to points through toPoint just before a PdfSharp call. When the next
' flowed item would cross the bottom margin and footer band, it opens a new page, and iniciaPag
' redraws the page header. Callers set the footer, title and filters, call InicializarDoc, then
' add text, images, rules and line breaks. They finish with guardarPdf, which stamps each page's
' footer and saves.
Imports System.Drawing.Printing
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Partial Public Module MyPrint
    Partial Public MustInherit Class zProp
        Partial Public Class zVista
            ''' <summary>
            ''' Sets the defaults for each export format: columns and filters hidden and an empty
            ''' file name. Spreadsheet output starts at row 1, column 1 of sheet 1. The PDF options
            ''' default to centimetres with company data and logo shown.
            ''' </summary>
            Public Sub New()
                _TXT.MostrarCol = False
                _TXT.MostrarFiltros = False
                _TXT.NombreArchivo = ""
                _TXT.SeparadorColumnas = False
                _TXT.Tabulador = 0

                _XLS.MostrarCol = False
                _XLS.MostrarFiltros = False
                _XLS.NombreArchivo = ""
                _XLS.ColInicial = 1
                _XLS.RowInicial = 1
                _XLS.NumeroHoja = 1

                _PDF.MostrarCol = False
                ' PDF filters use the tFiltro mode rather than a Boolean, so enPrimera limits them
                ' to the first page.
                _PDF.MostrarFiltros = MyEnums.tFiltro.enPrimera
                _PDF.NombreArchivo = ""
                _PDF.InterLineado = 0
                _PDF.MargenIzq = 0
                _PDF.MargenSup = 0
                _PDF.Unidad = MyEnums.Uni.cm
                _PDF.SeparadorColumnas = False
                _PDF.MostrarDatosEmpr = True
                _PDF.MostrarLogoEmpr = True

                _XML.MostrarCol = False
                _XML.MostrarFiltros = False
                _XML.NombreArchivo = ""

                _ALL.MostrarCol = False
                _ALL.MostrarFiltros = False
            End Sub
            ''' <summary>
            ''' Returns a shallow copy made by MemberwiseClone, so reference-typed fields are shared
            ''' with the original.
            ''' </summary>
            Public Function copyMe() As Object
                Return Me.MemberwiseClone
            End Function

            Public Structure zTexto
                Public MostrarCol As Boolean
                Public MostrarFiltros As Boolean
                Public NombreArchivo As String
                Public SeparadorColumnas As Boolean
                ''' <summary>
                ''' Byte, so only 0 to 255 fit.
                ''' </summary>
                Public Tabulador As Byte
            End Structure
            Public Structure zExcel
                Public MostrarCol As Boolean
                Public MostrarFiltros As Boolean
                Public NombreArchivo As String
                ''' <summary>
                ''' Byte fields hold 0 to 255; the constructor starts each of them at 1.
                ''' </summary>
                Public NumeroHoja As Byte
                Public ColInicial As Byte
                Public RowInicial As Byte
            End Structure
            Public Structure zPdf
                Public MostrarCol As Boolean
                Public MostrarFiltros As MyEnums.tFiltro
                Public NombreArchivo As String
                Public MargenIzq, MargenSup As Double
                Public InterLineado As Integer
                Public Unidad As MyEnums.Uni
                Public SeparadorColumnas As Boolean
                Public MostrarDatosEmpr As Boolean
                Public MostrarLogoEmpr As Boolean
            End Structure
            Public Structure zXML
                Public MostrarCol As Boolean
                Public MostrarFiltros As Boolean
                Public NombreArchivo As String
            End Structure

            Public Structure zAll
                Public MostrarCol As Boolean
                Public MostrarFiltros As Boolean
            End Structure
        End Class
        Public Class zConfigP
            ''' <summary>
            ''' Defaults: portrait A4 with the footer on, empty footer text and 2 on every margin.
            ''' </summary>
            Public Sub New()
                _ImpresionDirecta = False
                _Apaisado = False
                _Papel = MyEnums.PaginaPDF.A4
                _Pie = True
                _TextoPie = ""
                _Margenes.Izq = 2
                _Margenes.Der = 2
                _Margenes.Sup = 2
                _Margenes.Inf = 2
            End Sub
            Public _ImpresionDirecta As Boolean
            Public _Apaisado As Boolean
            Public _Papel As MyEnums.PaginaPDF
            Public _Pie As Boolean
            Public _TextoPie As String
            Public _Margenes As MyPrint.zToPdf.Margenes

            ''' <summary>
            ''' Shallow copy through MemberwiseClone, like zVista.copyMe.
            ''' </summary>
            Public Function copyMe() As Object
                Return Me.MemberwiseClone
            End Function
        End Class

    End Class

    <Serializable()>
    Partial Public Class zToPdf
        'Declaraciones privadas
        Private Filtro As MyEnums.tFiltro = MyEnums.tFiltro.enPrimera
        ''' <summary>
        ''' Starts with one empty slot; AddFiltro fills it from index 0 using IFil, so after n calls
        ''' it holds exactly n lines, and IFil = 0 means no filter was added.
        ''' </summary>
        Private Filtros(0) As String
        Private Pie As Boolean = True
        Private TextoPie As String = ""
        Public Apaisado As Boolean = False
        Private Size As MyEnums.PaginaPDF = MyEnums.PaginaPDF.A4
        Private Uni As MyEnums.Uni = MyEnums.Uni.cm
        ''' <summary>
        ''' Scratch XUnit reused by toSize and toPoint for every conversion; its value means nothing
        ''' between calls.
        ''' </summary>
        Private Unit As New XUnit
        '
        Private MyPdf As PdfDocument
        Private MyPag As PdfPage
        ''' <summary>
        ''' Stays Nothing until the first page is prepared, so measuring or drawing needs
        ''' InicializarDoc to have run first.
        ''' </summary>
        Private MyGfx As XGraphics = Nothing
        Private MyTxt As PdfSharp.Drawing.Layout.XTextFormatter
        Private MyFont As XFont
        ''' <summary>
        ''' Flow cursor in the current unit, measured from the page's top-left corner; addText and
        ''' addImg place items there and move cx right, addSalto moves cy down.
        ''' </summary>
        Private cx As Double = 0
        Private cy As Double = 0
        '
        Private Line(0) As Object
        Private IL As Integer = 0
        Private IFil As Integer = 0
        '
        Private cxNote As Double = 5
        Private xTitulo As String = ""
        Private xTituloEstilo As MyEnums.EstiloPDF
        ''' <summary>
        ''' Font size for the company name and the title; with 0 the company name is skipped.
        ''' </summary>
        Private xTituloTamano As Integer = 10
        Private LogoEmpresa As Boolean = False
        Private DatosEmpresa As Boolean = False
        '
        Private AnchosLin(0) As Double
        Public Margen As Margenes

        ''' <summary>
        ''' Footers need the final page count, so guardarPdf calls this after all content is in;
        ''' every page gets the same italic 9-point font.
        ''' </summary>
        Private Sub CargaPie()
            CargaFuente("Verdana", 9, MyEnums.EstiloPDF.Italic)
            For i As Integer = 0 To MyPdf.Pages.Count - 1
                PreparaPagImpPie(i)
            Next
        End Sub
        ''' <summary>
        ''' Page break from inside the flow. Unlike the public overload it keeps cx at ini, so an
        ''' item that spills over keeps its horizontal position. It assumes MyGfx already exists.
        ''' </summary>
        Private Sub PreparaNuevaPag(ByVal Size As MyEnums.PaginaPDF, ByVal ini As Double)
            MyPag.Close()

            MyPag = MyPdf.AddPage
            MyPag.Size = Size
            If Apaisado Then MyPag.Orientation = PdfSharp.PageOrientation.Landscape
            MyGfx.Dispose()

            MyGfx = XGraphics.FromPdfPage(MyPag)
            MyTxt = New PdfSharp.Drawing.Layout.XTextFormatter(MyGfx)
            cx = ini
            cy = Margen.Sup
            ' Saved because iniciaPag loads its own fonts for the header; restoring it lets the
            ' flowed text continue in the caller's font.
            Dim xFuente As XFont = MyFont
            iniciaPag()
            MyFont = xFuente
        End Sub
        ''' <summary>
        ''' Reopens page i and draws its footer band. The y position works out to page height minus
        ''' bottom margin minus half the footer height: A4 in cm with bottom margin 2 gives 29.7 − 2
        ''' − 0.5 = 27.2. The three texts share one spot and the full usable width and differ only
        ''' in alignment, so they land left, centre and right on one line.
        ''' </summary>
        Private Sub PreparaPagImpPie(ByVal i As Integer)
            MyPag.Close()
            MyPag = MyPdf.Pages(i)

            Dim AltoPag As Double
            ' Reads the page's own size, so landscape pages get their real width.
            Dim AnchoPag As Double = toSize(MyPag.Width.Point)
            AltoPag = toSize(MyPag.Height.Point)
            Dim AltoUtil As Double = AltoPag - Margen.Sup - Margen.Inf - calcPie()
            Dim AnchoUtil As Double = AnchoPag - Margen.Izq - Margen.Der

            MyGfx.Dispose()
            MyGfx = XGraphics.FromPdfPage(MyPag)
            MyTxt = New PdfSharp.Drawing.Layout.XTextFormatter(MyGfx)
            cx = Margen.Izq
            cy = AltoUtil + Margen.Sup + calcPie() / 2

            Dim xT As New MyPrint.zToPdf.WordsProp
            xT.Alin = MyEnums.alinParagrafo.izq
            ' Left part: the current user's name in brackets, then TextoPie.
            xT.Text = "[" & MdlMyDVR.xConeMyDvr.aMyDAF.oUsuario.Name & "] " & TextoPie
            xT.Ancho = AnchoUtil
            addTextTo(xT, cx, cy)

            xT.Alin = MyEnums.alinParagrafo.centro
            ' Page numbers are 1-based: i = 0 of 3 pages prints "Pag. 1 de 3".
            xT.Text = "Pag. " & CStr(i + 1) & " de " & CStr(MyPdf.Pages.Count)
            xT.Ancho = AnchoUtil
            addTextTo(xT, cx, cy)

            xT.Alin = MyEnums.alinParagrafo.der
            xT.Text = Format(Now, "dd/MM/yyyy HH:mm:ss")
            xT.Ancho = AnchoUtil
            addTextTo(xT, cx, cy)
        End Sub
        ''' <summary>
        ''' Estimates the width as the measured text width plus one space per word. "a b" splits
        ''' into 2 words and gets 2 spaces added; an empty string still gets one space.
        ''' </summary>
        Private Sub calcAnchoText(ByVal txt As String, ByRef ToW As Double)
            Dim nPalabras As Integer
            Dim Espacio As Double = SpcTxt()
            Dim AnchoTexto As Double = AnchoTxt(txt)
            nPalabras = txt.Split(" "c).Length
            ToW = nPalabras * Espacio + AnchoTexto
        End Sub
        ''' <summary>
        ''' Colours go to KnownColor by the enum's numeric value, so colorPDF values must line up
        ''' with KnownColor's. With both colours left Transparent nothing visible is drawn. grosor
        ''' is a pen width in points.
        ''' </summary>
        Private Sub ImpRect(ByVal xRec As XRect, ByRef grosor As Double,
                            Optional ByVal ColorBorde As MyEnums.colorPDF = MyEnums.colorPDF.Transparent,
                            Optional ByVal ColorInterior As MyEnums.colorPDF = MyEnums.colorPDF.Transparent)
            Dim kc As System.Drawing.KnownColor
            Dim mypen As XPen = New XPen(New XColor)
            mypen.Width = grosor
            kc = ColorBorde
            mypen.Color = XColor.FromKnownColor(kc)

            kc = ColorInterior
            Dim mibrush As XSolidBrush = New XSolidBrush(XColor.FromKnownColor(kc))
            MyGfx.DrawRectangle(mypen, mibrush, xRec)
        End Sub
        ''' <summary>
        ''' Starts a new page when an item of height H placed at cy would pass the limit. The limit
        ''' is the page height minus the bottom margin, less the footer band when Pie is on;
        ''' landscape uses the width, since the converter gives the portrait size. Example: A4 in
        ''' cm, bottom margin 2 and footer 1 give a limit of 26.7, so cy 26.5 with H 0.4 breaks.
        ''' </summary>
        Private Sub ComprobarPag(ByVal H As Double)
            Dim Limite As Double = 0
            If Apaisado Then
                Limite = toSize(PdfSharp.PageSizeConverter.ToSize(Size).Width)
            Else
                Limite = toSize(PdfSharp.PageSizeConverter.ToSize(Size).Height)
            End If
            Limite -= Margen.Inf
            If Pie Then Limite -= calcPie()

            If cy + H > Limite Then PreparaNuevaPag(Size, cx)
        End Sub
        ''' <summary>
        ''' Footer band height in the current unit; 1 cm, 0.4 inch, 10 mm and 28 points are each
        ''' about one centimetre.
        ''' </summary>
        Private Function calcPie() As Double
            Select Case Uni
                Case MyEnums.Uni.cm : Return 1
                Case MyEnums.Uni.inch : Return 0.4
                Case MyEnums.Uni.mm : Return 10
                Case Else : Return 28
            End Select
        End Function
        ''' <summary>
        ''' Tallest height recorded on the current line, returned boxed as Object; it is 0 when
        ''' nothing was flowed since the last addSalto.
        ''' </summary>
        Private Function MaxLin() As Object
            Dim xMax As Double = 0
            For i As Integer = 0 To AnchosLin.Length - 1
                xMax = Math.Max(AnchosLin(i), xMax)
            Next
            Return xMax
        End Function
        ''' <summary>
        ''' Writes a blank line, then one line per filter in 9-point Verdana through the flow, and
        ''' ends with an extra 0.2 gap. Does nothing when no filter was added. It loads its own
        ''' font, so callers must restore MyFont afterwards.
        ''' </summary>
        Private Sub cargarFiltros()
            Dim xT As New MyPrint.zToPdf.WordsProp
            If IFil > 0 Then
                xT.Text = " "
                xT.Ancho = 0
                xT.Alin = MyEnums.alinParagrafo.izq
                CargaFuente("Verdana", 9, MyEnums.EstiloPDF.Regular)
                addText(xT)
                addSalto()

                For i As Integer = 0 To Filtros.Length - 1
                    xT.Text = Filtros(i)
                    xT.Ancho = 0
                    xT.Alin = MyEnums.alinParagrafo.izq
                    addText(xT)
                    addSalto()
                Next
                addSalto(0.2)
            End If
        End Sub
        ''' <summary>
        ''' Draws a new page's header: company name, logo, the title on the first page only, then
        ''' filters according to Filtro. The positioned draws here record no line height, so the
        ''' addSalto calls after them only return cx to the left margin, and the flow still starts
        ''' at the top margin.
        ''' </summary>
        Private Sub iniciaPag()
            Dim xT As New MyPrint.zToPdf.WordsProp

            If DatosEmpresa Then
                xT.Text = MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.Name
                xT.Alin = MyEnums.alinParagrafo.izq
                If xTituloTamano > 0 Then
                    CargaFuente("Verdana", xTituloTamano, xTituloEstilo)
                    ' Company name at 5 units right of the left margin, at absolute y 0.
                    addText(xT, 5, 0)
                End If
            End If

            If LogoEmpresa Then
                ' The logo is skipped when the loaded image is Nothing. Otherwise it is drawn 2
                ' units wide at (0.5, 0.5), with its height following the image's aspect ratio.
                Dim Logo As System.Drawing.Image = MdlMyDVR.xConeMyDvr.getFile(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.oid_logo).ToImg()
                If Logo IsNot Nothing Then
                    addImg(Logo, 0.5, 0.5, 2)
                    addSalto()
                    Logo.Dispose()
                End If
            End If

            xT = New MyPrint.zToPdf.WordsProp
            ' PageCount is 1 only while the first page is being started, so the title appears on
            ' page one only, at x 5 and absolute y 1.
            If MyPdf.PageCount = 1 And xTitulo <> "" Then
                xT.Text = xTitulo
                xT.Ancho = 0
                xT.Alin = MyEnums.alinParagrafo.izq
                CargaFuente("Verdana", xTituloTamano, xTituloEstilo)
                addText(xT, 5, 1)
                addSalto()
            End If

            ' enPrimera prints the filters on the first page only and enTodas on every page; any
            ' other value prints none.
            If Filtro = MyEnums.tFiltro.enPrimera And MyPdf.PageCount = 1 Then
                cargarFiltros()
            ElseIf Filtro = MyEnums.tFiltro.enTodas Then
                cargarFiltros()
            End If
        End Sub

        ''' <summary>
        ''' PdfFontResolver.Usar runs before any XFont is created. The initial PdfPage is not part
        ''' of the document: the first PreparaNuevaPag closes it and adds a real page. Size is kept
        ''' for later page breaks.
        ''' </summary>
        Sub New(Optional ByVal xSize As MyEnums.PaginaPDF = MyEnums.PaginaPDF.A4)
            PdfFontResolver.Usar()
            MyPdf = New PdfDocument
            MyPag = New PdfPage
            MyPag.Size = xSize
            Size = xSize
        End Sub
        ''' <summary>
        ''' Replaces the current font; every later measure and draw uses it until the next call.
        ''' </summary>
        Public Sub CargaFuente(Optional ByVal fuente As String = "Verdana", Optional ByVal size As Double = 9, Optional estilo As MyEnums.EstiloPDF = MyEnums.EstiloPDF.Regular)
            MyFont = New XFont(fuente, size, estilo)
        End Sub
        ''' <summary>
        ''' Only stores the footer settings, which are drawn at save time. Pie also lowers the
        ''' page-break limit in ComprobarPag, so set it before adding content.
        ''' </summary>
        Public Sub CargaPie(ByVal xP As Boolean, ByVal xTP As String)
            Pie = xP
            TextoPie = xTP
        End Sub
        ''' <summary>
        ''' Margins must be set before the first page, because PreparaNuevaPag places the cursor
        ''' from them. The font is loaded after it, because iniciaPag changes the font. Call once,
        ''' after CargaPie, addTitulo and AddFiltro, since the first page's header is drawn here.
        ''' </summary>
        Public Sub InicializarDoc(Optional ByVal Izq As Double = 0, Optional ByVal Sup As Double = 0,
                          Optional ByVal Inf As Double = 0, Optional ByVal Der As Double = 0)

            PreparaMargenes(Izq, Sup, Inf, Der, Pie)
            PreparaNuevaPag(Size)
            CargaFuente("Verdana", 9, MyEnums.EstiloPDF.Regular)
        End Sub
        ''' <summary>
        ''' Puts the cursor at the top-left margin corner and redraws the header; it leaves whatever
        ''' font iniciaPag loaded last. It copes with MyGfx being Nothing on the first call.
        ''' </summary>
        Public Sub PreparaNuevaPag(Optional ByVal Size As MyEnums.PaginaPDF = MyEnums.PaginaPDF.A4)
            MyPag.Close()

            MyPag = MyPdf.AddPage
            MyPag.Size = Size
            If Apaisado Then MyPag.Orientation = PdfSharp.PageOrientation.Landscape
            If Not IsNothing(MyGfx) Then MyGfx.Dispose()

            MyGfx = XGraphics.FromPdfPage(MyPag)
            MyTxt = New PdfSharp.Drawing.Layout.XTextFormatter(MyGfx)
            cx = Margen.Izq
            cy = Margen.Sup
            iniciaPag()
        End Sub
        ''' <summary>
        ''' Margins are in the current unit and are read by the cursor, page-break, footer and
        ''' positioned-draw methods.
        ''' </summary>
        Public Sub PreparaMargenes(ByVal Izq As Double, ByVal Sup As Double, ByVal Inf As Double, ByVal Der As Double, ByVal Pie As Boolean)
            Margen.Izq = Izq
            Margen.Sup = Sup
            Margen.Inf = Inf
            Margen.Der = Der
        End Sub
        ''' <summary>
        ''' Footers are drawn here, so calling this twice draws them twice. PdfSharp exceptions are
        ''' rethrown unchanged; with Start, the saved path is handed to Process.Start.
        ''' </summary>
        Public Sub guardarPdf(ByVal Arch As String, Optional ByVal Start As Boolean = False)
            Try
                If Pie Then CargaPie()
                MyPdf.Save(Arch)
                If Start Then
                    Process.Start(Arch)
                End If
            Catch ex As PdfSharp.PdfSharpException
                Throw
            End Try

        End Sub
        ''' <summary>
        ''' Stores {WordsProp, x, font}, keeping the font that is current at call time; Line grows
        ''' by one slot per call.
        ''' </summary>
        Public Sub addToLine(ByVal xT As MyPrint.zToPdf.WordsProp, ByVal x As Double)
            ReDim Preserve Line(IL)
            Dim xDato(2) As Object
            xDato(0) = xT
            xDato(1) = x
            xDato(2) = MyFont
            Line(IL) = xDato

            IL = IL + 1
        End Sub
        ''' <summary>
        ''' Missing files are ignored; the entry is {path, x, width}, with -1 for any value not
        ''' given.
        ''' </summary>
        Public Sub addToLine(ByVal path As String, Optional ByVal x As Double = -1, Optional ByVal ancho As Double = -1)
            If Not System.IO.File.Exists(path) Then Exit Sub

            ReDim Preserve Line(IL)
            Dim xDato(2) As Object
            xDato(0) = path
            xDato(1) = x
            xDato(2) = ancho
            Line(IL) = xDato

            IL = IL + 1
        End Sub
        ''' <summary>
        ''' The entry is {colour, x, thickness, height}, four elements, unlike the three of the
        ''' other overloads.
        ''' </summary>
        Public Sub addToLine(ByVal xCol As MyEnums.colorPDF, ByVal grosorLinea As Double, Optional ByVal x As Double = -1, Optional ByVal Alto As Double = 0)
            ReDim Preserve Line(IL)
            Dim xDato(3) As Object
            xDato(0) = xCol
            xDato(1) = x
            xDato(2) = grosorLinea
            xDato(3) = Alto
            Line(IL) = xDato

            IL = IL + 1
        End Sub
        ''' <summary>
        ''' Draws at absolute x, y in the current unit. There is no margin offset, page check,
        ''' height record or cursor move. A width of 0 means calcAnchoText's estimate.
        ''' </summary>
        Public Sub addTextTo(ByVal xT As MyPrint.zToPdf.WordsProp, ByVal x As Double, ByVal y As Double)
            Dim xAncho As Double
            Dim xAlto As Double
            Dim xTxt As String
            Dim xAlin As MyEnums.alinParagrafo
            Dim xColor As MyEnums.colorPDF

            xTxt = xT.Text
            xAncho = xT.Ancho
            xAlin = xT.Alin
            xColor = xT.Color

            Dim AnchoCalc As Double = xAncho
            xAlto = AltoTxt(xTxt)
            If xAncho = 0 Then calcAnchoText(xTxt, AnchoCalc)

            MyTxt.Alignment = xAlin
            Dim xRec As New XRect(toPoint(x), toPoint(y), toPoint(AnchoCalc), toPoint(xAlto))
            If xT.MostrarRect Then ImpRect(xRec, xT.Rect.Grosor, xT.Rect.ColorBorde, xT.Rect.ColorInterior)
            MyTxt.DrawString(xTxt, MyFont, XBrushes.Black, xRec)
        End Sub
        ''' <summary>
        ''' Flow draw. It checks for a page break with the text's height first, so a new page resets
        ''' cy before the rectangle is built. It then records the height for addSalto and advances
        ''' cx by the width. Example: width 0, text measured 1.5 cm with 2 words and a 0.1 cm space
        ''' gives cx += 1.7.
        ''' </summary>
        Public Sub addText(ByVal xT As MyPrint.zToPdf.WordsProp)
            Dim xAncho As Double
            Dim xAlto As Double
            Dim xTxt As String
            Dim xAlin As MyEnums.alinParagrafo
            Dim xColor As MyEnums.colorPDF

            xTxt = xT.Text
            xAncho = xT.Ancho
            xAlin = xT.Alin
            xColor = xT.Color

            Dim AnchoCalc As Double = xAncho
            xAlto = AltoTxt(xTxt)
            ComprobarPag(xAlto)
            If xAncho = 0 Then calcAnchoText(xTxt, AnchoCalc)

            MyTxt.Alignment = xAlin
            Dim xRec As New XRect(toPoint(cx), toPoint(cy), toPoint(AnchoCalc), toPoint(xAlto))
            If xT.MostrarRect Then ImpRect(xRec, xT.Rect.Grosor, xT.Rect.ColorBorde, xT.Rect.ColorInterior)
            MyTxt.DrawString(xTxt, MyFont, XBrushes.Black, xRec)

            ReDim Preserve AnchosLin(UBound(AnchosLin) + 1)
            AnchosLin.SetValue(xAlto, UBound(AnchosLin))
            cx = cx + AnchoCalc
        End Sub
        ''' <summary>
        ''' x is relative to the left margin; y is absolute, with -1 meaning the current cy. xFuente
        ''' replaces MyFont for later calls too. The cursor, page and line heights are left
        ''' untouched, and a negative xT.Ancho draws nothing.
        ''' </summary>
        Public Sub addText(ByVal xT As MyPrint.zToPdf.WordsProp, ByVal x As Double, Optional ByVal y As Double = -1,
                           Optional ByVal xFuente As XFont = Nothing, Optional ByVal mizq As Double = 0, Optional ByVal mder As Double = 0)

            Dim xAncho As Double
            Dim xAlto As Double
            Dim xTxt As String
            Dim xAlin As MyEnums.alinParagrafo
            Dim xColor As MyEnums.colorPDF

            xTxt = xT.Text
            xAncho = xT.Ancho
            xAlin = xT.Alin
            xColor = xT.Color

            If Not IsNothing(xFuente) Then MyFont = xFuente

            Dim AnchoCalc As Double = xAncho
            xAlto = AltoTxt(xTxt)
            If xAncho = 0 Then calcAnchoText(xTxt, AnchoCalc)

            MyTxt.Alignment = xAlin

            '    aqui aplica margenes
            Dim nx = x + Margen.Izq
            Dim ny = IIf(y = -1, cy, y)

            If AnchoCalc > 0 Then
                Dim xRec As New XRect(toPoint(nx), toPoint(ny), toPoint(AnchoCalc), toPoint(xAlto))
                If xT.MostrarRect Then ImpRect(xRec, xT.Rect.Grosor, xT.Rect.ColorBorde, xT.Rect.ColorInterior)
                MyTxt.DrawString(xTxt, MyFont, XBrushes.Black, xRec)
            End If
        End Sub
        ''' <summary>
        ''' Flow image from a file; missing files are ignored. ancho, in the current unit, sets the
        ''' width and the height follows the aspect ratio; -1 keeps the natural size. It checks for
        ''' a page break, records the height and advances cx, like addText.
        ''' </summary>
        Public Sub addImg(ByVal path As String, Optional ByVal ancho As Integer = -1)
            If Not System.IO.File.Exists(path) Then Exit Sub

            Dim xAncho As Double
            Dim xAlto As Double
            Dim iI As XImage = XImage.FromFile(path)

            xAncho = AnchoImg(path, iI, ancho)
            xAlto = AltoImg(path, iI, ancho)

            ComprobarPag(xAlto)

            Dim xRec As New XRect(toPoint(cx), toPoint(cy), toPoint(xAncho), toPoint(xAlto))
            ImpRect(xRec, 1)

            MyGfx.DrawImage(iI, xRec)
            iI.Dispose()
            ReDim Preserve AnchosLin(UBound(AnchosLin) + 1)
            AnchosLin.SetValue(xAlto, UBound(AnchosLin))
            cx = cx + xAncho
        End Sub
        ''' <summary>
        ''' Positioned version: x gets the left margin added, and y -1 means cy. There is no page
        ''' check, cursor move or file-existence check.
        ''' </summary>
        Public Sub addImg(ByVal path As String, ByVal x As Double, Optional ByVal y As Double = -1, Optional ByVal ancho As Integer = -1)
            Dim xAncho As Double
            Dim xAlto As Double
            Dim iI As XImage = XImage.FromFile(path)

            xAncho = AnchoImg(path, iI, ancho)
            xAlto = AltoImg(path, iI, ancho)

            '    aqui aplica margenes
            Dim nx = x + Margen.Izq
            Dim ny = IIf(y = -1, cy, y)

            Dim xRec As New XRect(toPoint(nx), toPoint(ny), toPoint(xAncho), toPoint(xAlto))
            ImpRect(xRec, 1)

            MyGfx.DrawImage(iI, xRec)
            iI.Dispose()
        End Sub
        ''' <summary>
        ''' The image is encoded to PNG in memory so PdfSharp can load it. The PictureBox only holds
        ''' the size as whole points: ancho 2 cm becomes 56.69, rounded to 57 points. For a 300×150
        ''' image the height is 57·150/300 = 28.5, rounded to 28. The rectangle uses these sizes as
        ''' points directly.
        ''' </summary>
        Public Sub addImg(ByVal img As System.Drawing.Image, ByVal x As Double, Optional ByVal y As Double = -1, Optional ByVal ancho As Integer = -1)
            Dim xAncho As Double
            Dim xAlto As Double
            Dim iMs As New System.IO.MemoryStream : img.Save(iMs, System.Drawing.Imaging.ImageFormat.Png)
            Dim iI As XImage = XImage.FromStream(iMs)

            Dim aI As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
            aI.Image = img

            If ancho <> -1 Then
                Dim WidthI As Double
                Dim HeigthI As Double
                WidthI = img.Width
                HeigthI = img.Height
                aI.Width = toPoint(ancho)
                aI.Height = aI.Width * HeigthI / WidthI
            Else
                ' Without ancho, the image's natural size in points.
                aI.Width = iI.PointWidth
                aI.Height = iI.PointHeight
            End If

            xAncho = aI.Width
            xAlto = aI.Height
            aI.Dispose()

            '    aqui aplica margenes
            Dim nx = x + Margen.Izq
            Dim ny = IIf(y = -1, cy, y)

            Dim xRec As New XRect(toPoint(nx), toPoint(ny), xAncho, xAlto)
            ImpRect(xRec, 1)

            MyGfx.DrawImage(iI, xRec)
        End Sub
        ''' <summary>
        ''' Measured with the current MyFont on MyGfx, so a page must exist; the result is in the
        ''' current unit.
        ''' </summary>
        Public Function AnchoTxt(ByVal t As String) As Double
            Return toSize(MyGfx.MeasureString(t, MyFont).Width)
        End Function
        Public Function AltoTxt(ByVal t As String) As Double
            Return toSize(MyGfx.MeasureString(t, MyFont).Height)
        End Function
        ''' <summary>
        ''' An explicit width wins, including 0. Otherwise the image's width goes through toSize,
        ''' and the image is loaded from p only when no XImage is passed.
        ''' </summary>
        Public Function AnchoImg(ByVal p As String, Optional ByVal xI As XImage = Nothing, Optional ByVal xAnchoProp As Double = -1) As Double
            If xAnchoProp > -1 Then Return xAnchoProp
            If IsNothing(xI) Then
                Dim iI As XImage = XImage.FromFile(p)
                Return toSize(iI.Width)
            Else
                Return toSize(xI.Width)
            End If
        End Function
        ''' <summary>
        ''' With a width given, the height scales with it: a 400×200-point image at ancho 4 cm gives
        ''' 7.06 × 4 / 14.11 = 2 cm.
        ''' </summary>
        Public Function AltoImg(ByVal p As String, Optional ByVal xI As XImage = Nothing, Optional ByVal xAnchoProp As Double = -1) As Double
            Dim xAlto As Double
            Dim xAncho As Double

            If IsNothing(xI) Then
                Dim iI As XImage = XImage.FromFile(p)
                xAlto = toSize(iI.Height)
                xAncho = toSize(iI.Width)
            Else
                xAlto = toSize(xI.Height)
                xAncho = toSize(xI.Width)
            End If
            If xAnchoProp > -1 Then Return xAlto * xAnchoProp / xAncho
            Return xAlto
        End Function
        ''' <summary>
        ''' Converts points to the current unit through the scratch Unit, e.g. 842 points gives
        ''' 29.70 cm; punto and any other unit return points.
        ''' </summary>
        Public Function toSize(ByVal Cnt As Double) As Double
            Unit.Point = Cnt
            Select Case Uni
                Case MyEnums.Uni.cm : Return Unit.Centimeter
                Case MyEnums.Uni.inch : Return Unit.Inch
                Case MyEnums.Uni.mm : Return Unit.Millimeter
                Case Else : Return Unit.Point
            End Select
        End Function
        ''' <summary>
        ''' Inverse of toSize: 2 cm gives 56.69 points. Every coordinate passes through here before
        ''' a PdfSharp call, since those take points.
        ''' </summary>
        Public Function toPoint(ByVal Cnt As Double) As Double
            Select Case Uni
                Case MyEnums.Uni.cm : Unit.Centimeter = Cnt
                Case MyEnums.Uni.inch : Unit.Inch = Cnt
                Case MyEnums.Uni.mm : Unit.Millimeter = Cnt
                Case Else : Unit.Point = Cnt
            End Select
            Return Unit.Point
        End Function
        ''' <summary>
        ''' Space width, taken as the difference between "x x" and "xx" in the current font and
        ''' unit.
        ''' </summary>
        Public Function SpcTxt() As Double
            Return toSize(MyGfx.MeasureString("x x", MyFont).Width - MyGfx.MeasureString("xx", MyFont).Width)
        End Function
        ''' <summary>
        ''' Line break: cy grows by the tallest item on the line plus InterLin. Heights 0.4 and 0.5
        ''' with InterLin 0.2 give cy += 0.7. cx goes back to the left margin, and the height list
        ''' goes back to a single 0.
        ''' </summary>
        Public Sub addSalto(Optional ByVal InterLin As Double = 0)
            cy += MaxLin() + InterLin
            cx = Margen.Izq
            ReDim AnchosLin(0)
        End Sub
        ''' <summary>
        ''' Absolute coordinates in the current unit with no margin offset; note that alto comes
        ''' before ancho. Defaults: black border and fill with a 0.2-point pen.
        ''' </summary>
        Public Sub addRect(ByVal x As Double, ByVal y As Double, ByVal alto As Double, ByVal ancho As Double,
                           Optional ByVal colorBorde As MyEnums.colorPDF = MyEnums.colorPDF.Black,
                           Optional ByVal colorInterior As MyEnums.colorPDF = MyEnums.colorPDF.Black, Optional ByVal grosor As Double = 0.2)
            Dim mypen As XPen = New XPen(New XColor)
            Dim myrec As New XRect
            Dim kc As System.Drawing.KnownColor
            mypen.Width = grosor
            kc = colorBorde
            mypen.Color = XColor.FromKnownColor(kc)

            myrec.Width = toPoint(ancho)
            myrec.Height = toPoint(alto)
            myrec.X = toPoint(x)
            myrec.Y = toPoint(y)

            kc = colorInterior
            Dim mibrush As XSolidBrush = New XSolidBrush(XColor.FromKnownColor(kc))
            MyGfx.DrawRectangle(mypen, mibrush, myrec)
        End Sub
        ''' <summary>
        ''' Clears the annotations of the current page only; does nothing before the first page.
        ''' </summary>
        Public Sub preparaNotas()
            If MyPdf.PageCount < 1 Then Exit Sub
            MyPag.Annotations.Clear()
        End Sub
        ''' <summary>
        ''' Adds a note icon to the current page with a zero-size rectangle at cxNote and the page
        ''' height minus 5 points. cxNote grows by 30 per note and nothing here resets it, so notes
        ''' on later pages keep moving right.
        ''' </summary>
        Public Sub AddAnot(ByVal xTitulo As String, ByVal xSubject As String, ByVal xContenido As String)
            If MyPdf.PageCount < 1 Then Exit Sub

            Dim Texto = New PdfSharp.Pdf.Annotations.PdfTextAnnotation
            Dim rect As New PdfSharp.Drawing.XRect(cxNote, MyPag.Height.Point - 5, 0, 0)
            Texto.Title = xTitulo
            Texto.Subject = xSubject
            Texto.Contents = xContenido
            Texto.Icon = PdfSharp.Pdf.Annotations.PdfTextAnnotationIcon.Note
            Texto.Rectangle = New PdfSharp.Pdf.PdfRectangle(rect)
            MyPag.Annotations.Add(Texto)
            cxNote += 30
        End Sub
        ''' <summary>
        ''' Filters appear only on pages started after they are added, since iniciaPag draws them.
        ''' </summary>
        Public Sub AddFiltro(ByVal xF As String)
            ReDim Preserve Filtros(IFil)
            Filtros(IFil) = xF
            IFil = IFil + 1
        End Sub
        ''' <summary>
        ''' Builds a rule by repeating x until its measured width reaches Ancho, by default the
        ''' usable width between the margins. The result can overshoot by less than one piece. x
        ''' must not be empty, or the loop never ends. Example: "-" at 0.2 cm over 17 cm gives 85
        ''' pieces.
        ''' </summary>
        Public Sub Relleno(ByVal x As String, Optional ByVal Ancho As Double = 0)
            If Ancho = 0 Then
                Select Case Uni
                    Case MyEnums.Uni.cm : Ancho = MyPag.Width.Centimeter - (Margen.Der + Margen.Izq)
                    Case MyEnums.Uni.inch : Ancho = MyPag.Width.Inch - (Margen.Der + Margen.Izq)
                    Case MyEnums.Uni.mm : Ancho = MyPag.Width.Millimeter - (Margen.Der + Margen.Izq)
                    Case MyEnums.Uni.punto : Ancho = MyPag.Width.Point - (Margen.Der + Margen.Izq)
                End Select
            End If

            Dim NewTxt As String = ""

            While AnchoTxt(NewTxt) < Ancho
                NewTxt = NewTxt + x
            End While

            Dim xT As New MyPrint.zToPdf.WordsProp
            xT.Text = NewTxt
            xT.Alin = MyEnums.alinParagrafo.izq

            ' Moves down by the current line plus one text height, draws in the flow, then breaks
            ' again.
            addSalto(AltoTxt(NewTxt))
            addText(xT)
            addSalto()
        End Sub
        ''' <summary>
        ''' Stores the title for iniciaPag, which draws it only on page one, so call this before
        ''' InicializarDoc. xS is used as an index from 0 to 5; any other value throws.
        ''' </summary>
        Public Sub addTitulo(ByVal xT As String, ByVal xS As zProp.zCel.tStilo, ByVal xTam As Integer)
            xTitulo = xT
            ' tStilo and EstiloPDF number their styles differently, so the title's style is mapped by name.
            xTituloEstilo = {MyEnums.EstiloPDF.Bold, MyEnums.EstiloPDF.BoldItalic, MyEnums.EstiloPDF.Italic, MyEnums.EstiloPDF.Regular, MyEnums.EstiloPDF.Strikeout, MyEnums.EstiloPDF.Underline}(xS)
            xTituloTamano = xTam
        End Sub
        ''' <summary>
        ''' Draws a horizontal rule from the left margin. It ends at Ancho plus the right margin as
        ''' an absolute x, or, with 0, at the page width minus the right margin (A4 in cm with Der 2
        ''' ends at 19). grosorLinea serves both as the pen width in points and as the gap in the
        ''' current unit before the rule.
        ''' </summary>
        Public Sub DrawLineH(ByVal xCol As MyEnums.colorPDF, ByVal grosorLinea As Double, Optional ByVal Ancho As Double = 0)
            Dim mypen As XPen = New XPen(New XColor)
            Dim kc As System.Drawing.KnownColor
            mypen.Width = grosorLinea
            kc = xCol
            mypen.Color = XColor.FromKnownColor(kc)

            If Ancho = 0 Then
                Select Case Uni
                    Case MyEnums.Uni.cm : Ancho = MyPag.Width.Centimeter - Margen.Der
                    Case MyEnums.Uni.inch : Ancho = MyPag.Width.Inch - Margen.Der
                    Case MyEnums.Uni.mm : Ancho = MyPag.Width.Millimeter - Margen.Der
                    Case MyEnums.Uni.punto : Ancho = MyPag.Width.Point - Margen.Der
                End Select
            Else
                Ancho += Margen.Der
            End If

            ' addSalto returns cx to the left margin, so the rule starts there.
            addSalto(grosorLinea)
            MyGfx.DrawLine(mypen, toPoint(cx), toPoint(cy), toPoint(Ancho), toPoint(cy))
            addSalto()
        End Sub

    End Class
End Module
