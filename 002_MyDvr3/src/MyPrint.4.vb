' Renders a view, which is a list of header columns and a list of data entries, into a PDF
' document, and separately saves a view as an Excel workbook. iniciaPDF builds the zToPdf with
' paper, orientation, filters, title, margins and notes. ProcesarVistaPDF then walks the columns
' and the data. Symbol entries act as layout commands, while zCol and zRow entries become cells
' queued on the current line at an x offset computed by CalculaXcol. impLine flushes the queued
' cells, and nested zView entries recurse into the same PDF object. The XLS path drives Excel
' through late-bound COM, saves the file, fills it via ProcesarVistaXLS and closes Excel on both
' success and failure.
Imports System.Drawing.Printing
Imports System.IO

Partial Public Module MyPrint
    Partial Public Class zView

        'crea el documento PDF con sus filtros, título y notas
        Private Function iniciaPDF() As zToPdf
            Dim i As Integer = 0
            Dim xPDF As New zToPdf(xConfigP._Papel)
            xPDF.Apaisado = xConfigP._Apaisado
            xPDF.mfiltro = xVistaP._PDF.MostrarFiltros
            xPDF.DatEmpresa = xVistaP._PDF.MostrarDatosEmpr
            xPDF.Logo = xVistaP._PDF.MostrarLogoEmpr
            Dim xTxt As String
            ' Filters are added only when xIF is positive and either the PDF or the ALL settings
            ' ask for them. Each filter is an array of label, value and optional extra, so
            ' {"A","B","C"} becomes "A: B - C" and {"A","B",""} becomes "A: B".
            If xIF > 0 And (xVistaP._PDF.MostrarFiltros <> tFiltro.sinFiltro Or xVistaP._ALL.MostrarFiltros) Then
                For i = 0 To xFiltro.Length - 1
                    xTxt = xFiltro(i)(0) & ": " & xFiltro(i)(1)
                    If xFiltro(i)(2) <> "" Then xTxt &= " - " & xFiltro(i)(2)
                    xPDF.AddFiltro(xTxt)
                    LanzarEvento(tEventDesc1.eImprimiendoPDF, "Iniciando filtros", True)
                Next i
            End If
            ' The title is added before InicializarDoc sets the margins in left, top, bottom,
            ' right order; notes are added only after that, with preparaNotas called first.
            xPDF.addTitulo(xTitulo, xTituloEstilo, xTituloTamano)
            xPDF.InicializarDoc(xConfigP._Margenes.Izq, xConfigP._Margenes.Sup, xConfigP._Margenes.Inf, xConfigP._Margenes.Der)
            If xN > 0 Then
                xPDF.preparaNotas()
                ' The loop is bounded by xN rather than by the length of xNotas, so xNotas must
                ' hold at least xN entries.
                For i = 0 To xN - 1
                    xPDF.AddAnot(xNotas(i)(0), xNotas(i)(1), xNotas(i)(2))
                Next i
            End If
            Return xPDF
        End Function
        ''' <summary>
        ''' Runs two passes on one shared PDF. The first queues header cells from xCols, and the
        ''' second queues data cells from xDatos; nested views recurse with the same xPDF.
        ''' </summary>
        Private Sub ProcesarVistaPDF(ByRef xVista As zView, ByRef xPDF As zToPdf)
            Dim i As Integer
            Dim xCol As zCol
            Dim y As Double = 0

            Dim x As Double = 0
            Dim xUltPagImpreso() As Integer = {0, 0}
            'Para Columnas  cada vez que imprimo un dato, se ajuste a la posición de la celda en cuestión
            Dim xCelda As zProp.zCel
            Dim xDatCol As zCol
            Dim xR As zRow
            Dim xAl As eCel
            With xVista.xVistaP
                xPDF.unidad = ._PDF.Unidad
                y = ._PDF.MargenSup
                x = ._PDF.MargenIzq
                ' Column headers are emitted only if the PDF or the ALL settings enable them.
                If ._PDF.MostrarCol Or ._ALL.MostrarCol Then
                    For i = 0 To xVista.xCols.Length - 1
                        If TypeOf xVista.xCols(i) Is tSimbol Then
                            Select Case xVista.xCols(i)
                                Case tSimbol.sLineaHorizontal
                                    ' The line length is the summed width of all visible columns,
                                    ' so it spans the whole table.
                                    Call xPDF.DrawLineH(colorPDF.Black, 0.5, CalculaMaxCols(xVista.xCols))
                                Case tSimbol.sSaltoLinea
                                    ' An InterLineado of 0 means the gap is the height of "X" in
                                    ' the font currently loaded.
                                    If ._PDF.InterLineado = 0 Then
                                        Call xPDF.addSalto(xPDF.AltoTxt("X"))
                                    Else
                                        Call xPDF.addSalto(._PDF.InterLineado)
                                    End If
                                Case tSimbol.sImprimir
                                    ' Cells are only queued by addToLine; this call prints the
                                    ' accumulated line.
                                    Call xPDF.impLine(False, 0)
                            End Select
                            LanzarEvento(tEventDesc1.eImprimiendoPDF, "Imprimiendo columna", True)
                        ElseIf TypeOf xVista.xCols(i) Is zCol Then
                            'datos
                            xCol = xVista.xCols(i)
                            'cojo propiedades
                            If IsNothing(xCol.xPropTit) Then
                                ' A header uses its title properties when present, falling back to
                                ' the column's own properties.
                                xCelda = xCol.xProp
                            Else
                                xCelda = xCol.xPropTit
                            End If
                            If Not xCelda._Mostrar Then Continue For
                            'busco posición x de la columna, la 'y' la obtiene por filas el PDF
                            x = CalculaXcol(xCol.xKey, xVista.xCols)
                            Call ImpDatoColPDF(xCol, xCelda, xPDF, x)
                            LanzarEvento(tEventDesc1.eImprimiendoPDF, "Imprimiendo columna", True)
                        End If

                    Next i
                End If
                'Para datos
                xUltPagImpreso(0) = 0 ' columna
                ' The pair marks the current output line: index 0 is the data index of the last
                ' sImprimir, and index 1 is the index of the latest row; CalculaXcol uses it to
                ' find rows sharing the line.
                xUltPagImpreso(1) = 0 ' fila
                For i = 0 To xVista.xDatos.Length - 1
                    'datos
                    If TypeOf xVista.xDatos(i) Is tSimbol Then
                        Select Case xVista.xDatos(i)
                            Case tSimbol.sLineaHorizontal
                                Call xPDF.DrawLineH(colorPDF.Black, 0.5, CalculaMaxCols(xVista.xCols))
                            Case tSimbol.sSaltoLinea
                                If ._PDF.InterLineado = 0 Then
                                    Call xPDF.addSalto(xPDF.AltoTxt("X"))
                                Else
                                    Call xPDF.addSalto(._PDF.InterLineado)
                                End If
                            Case tSimbol.sImprimir
                                Call xPDF.impLine(False, 0)
                                ' After a line is printed, the range start moves here, so later
                                ' rows form the next line.
                                xUltPagImpreso(0) = i
                            Case tSimbol.sSaltoPagina
                                'Realizar NuevaPagina (MargenSup)
                                xPDF.PreparaNuevaPag(xConfigP._Papel)
                        End Select
                        LanzarEvento(tEventDesc1.eImprimiendoPDF, "Imprimiendo dato", True)
                    ElseIf TypeOf xVista.xDatos(i) Is zRow Then
                        'miro si tiene que tener unos aliniamientos para todos los que sean igual a ella
                        xAl = eCel.Ninguno
                        ' This is set before the visibility check, so a hidden row still widens
                        ' the range of the current line.
                        xUltPagImpreso(1) = i
                        'Extraigo propiedades
                        xR = xVista.xDatos(i)
                        xCelda = xR.xProp
                        xDatCol = xVista.BuscKeyCol(xR.xKey, xVista.xCols)
                        If Not IsNothing(xDatCol) Then xAl = xDatCol.op
                        ' Property precedence: the row's own properties are replaced by element 2
                        ' of its xPropLis entry when it has one, and heredaCol is used only when
                        ' the result is still Nothing.
                        If xR.xIPropLis > -1 Then xCelda = xVista.xPropLis(xR.xIPropLis)(2)
                        'cojo propiedades
                        If IsNothing(xCelda) Then xCelda = xVista.heredaCol(xR.xKey)
                        If Not xCelda._Mostrar Then Continue For
                        'busco posición x de la columna, la 'y' la obtiene por filas el PDF
                        x = CalculaXcol(xR.xKey, xVista.xCols, xUltPagImpreso)
                        Call ImpDatoRowPDF(xR, xCelda, xPDF, x)
                        LanzarEvento(tEventDesc1.eImprimiendoPDF, "Imprimiendo dato", True)
                    ElseIf TypeOf xVista.xDatos(i) Is zView Then
                        ' The nested view uses its own xVistaP settings but writes into the same
                        ' document and page flow.
                        Call ProcesarVistaPDF(xVista.xDatos(i), xPDF)
                        LanzarEvento(tEventDesc1.eImprimiendoPDF, "Imprimiendo dato", True)
                    End If
                Next i

            End With
        End Sub

        Private Sub ImpDatoColPDF(xDat As zCol, xCelda As zProp.zCel, ByRef xPDF As zToPdf, x As Double)

            ' The font is loaded before prepararDat measures text, so truncation and padding use
            ' this cell's font.
            xPDF.CargaFuente(xCelda._PDF.texto.fuente, xCelda._PDF.texto.tamano, toPDFStilo(xCelda._PDF.texto.estilo))
            'Preparar

            If xDat.isImg Then
                xPDF.addToLine(xDat.xPath, x, xCelda._PDF.Ancho)
            Else
                Dim xT As zToPdf.WordsProp = prepararDat(xDat.xTitulo, xCelda, xPDF)
                xPDF.addToLine(xT, x)
            End If
        End Sub
        Private Sub ImpDatoRowPDF(xDat As zRow, xCelda As zProp.zCel, ByRef xPDF As zToPdf, ByRef x As Double)

            xPDF.CargaFuente(xCelda._PDF.texto.fuente, xCelda._PDF.texto.tamano, toPDFStilo(xCelda._PDF.texto.estilo))
            'Preparar

            If xDat.isImg Then
                xPDF.addToLine(xDat.xPath, x, xCelda._PDF.Ancho)
            Else
                Dim xT As New zToPdf.WordsProp

                ' Non-string values are formatted first; the formatted string is written back into
                ' the row's xDato, so the row keeps the text afterwards.
                If Not TypeOf xDat.xDato Is String And xCelda._Formato <> "" Then
                    xDat.xDato = Format(xDat.xDato, xCelda._Formato)
                End If
                xT = prepararDat(xDat.xDato, xCelda, xPDF)
                xPDF.addToLine(xT, x)
                ' Vertical rules are drawn at the left edge x and at the right edge, x plus width
                ' plus both margins, with the height of "X".
                If xCelda._PDF.LinHIzq Then
                    xPDF.addToLine(colorPDF.Black, 0.5, x, xPDF.AltoTxt("X"))
                End If
                If xCelda._PDF.LinHDer Then
                    xPDF.addToLine(colorPDF.Black, 0.5, x + xCelda._PDF.Ancho + xCelda._PDF.MargenDer + xCelda._PDF.MargenIzq, xPDF.AltoTxt("X"))
                End If

            End If
        End Sub

        'prepara el dato para ver
        Private Function prepararDat(xDat As Object, ByRef xC As zProp.zCel, ByRef xPDF As zToPdf) As zToPdf.WordsProp
            Dim a As String
            prepararDat = New zToPdf.WordsProp

            ' The value is formatted with the cell's format and decimals before any fitting is
            ' done.
            a = formatTo(xDat, xC._Formato, xC._Decimales)

            If xC._PDF.PuntosSuspensivos Or xC._PDF.Relleno <> "" Then
                Dim AuxTxt As String = a
                Dim i As Integer = 0
                Try
                    ' Each pass keeps three fewer characters plus one more, then appends "...".
                    ' "ABCDEFGH" gives "ABCDE..." and then "ABCD..." until it fits. When the text
                    ' runs out, Substring throws and the last candidate is kept by the Catch.
                    If xPDF.AnchoTxt(a) > xC._PDF.Ancho And xC._PDF.PuntosSuspensivos Then
                        'Al final pongo el puntosuspensivos
                        While (xPDF.AnchoTxt(AuxTxt) > xC._PDF.Ancho And i < 500)
                            '3 para cortar también el propio String del puntos suspensivos
                            AuxTxt = a.Substring(0, a.Length - (3 + i)) & "..."
                            i += 1
                        End While
                    ElseIf xPDF.AnchoTxt(a) < xC._PDF.Ancho And xC._PDF.Relleno <> "" Then
                        'A partir del primer espacio comienzo a rellenar
                        While xPDF.AnchoTxt(AuxTxt) < xC._PDF.Ancho And i < 500
                            ' Right alignment pads on the left and left alignment pads on the
                            ' right. A centred cell never changes AuxTxt, so the loop runs all 500
                            ' times and the text is left unpadded. The loop stops at the first
                            ' width not below Ancho, so the result can overshoot by one fill
                            ' piece.
                            If xC._Aling = zProp.zCel.tAlings.aDerecha Then
                                AuxTxt = xC._PDF.Relleno & AuxTxt
                            ElseIf xC._Aling = zProp.zCel.tAlings.aIzquierda Then
                                AuxTxt = AuxTxt & xC._PDF.Relleno
                            End If
                            i += 1
                        End While
                    End If
                Catch ex As Exception
                    'Si no puede pasa lo que venga
                    a = AuxTxt
                End Try
                ' The fitted text is used only if the loop ended before the 500-pass cap;
                ' otherwise the plain formatted text stays.
                If i < 500 Then a = AuxTxt
            End If

            ' The returned words carry the cell's width, alignment, colour, margins and rectangle
            ' settings for addToLine.
            prepararDat.Text = a
            prepararDat.Ancho = xC._PDF.Ancho
            prepararDat.Alin = ToPDFAling(xC._Aling)
            prepararDat.Color = xC._PDF.texto.colorPDF
            prepararDat.Margen.Der = xC._PDF.MargenDer
            prepararDat.Margen.Izq = xC._PDF.MargenIzq
            prepararDat.MostrarRect = xC._PDF.MostrarRect
            prepararDat.Rect = xC._PDF.Rect
        End Function
        Private Function ToPDFAling(xAl As zProp.zCel.tAlings) As alinParagrafo
            ' Any alignment not listed falls through and returns the enum's default value.
            Select Case xAl
                Case zProp.zCel.tAlings.aCentro : Return alinParagrafo.centro
                Case zProp.zCel.tAlings.aDerecha : Return alinParagrafo.der
                Case zProp.zCel.tAlings.aIzquierda : Return alinParagrafo.izq
            End Select
        End Function
        'Devuelve el estilo del PDF
        Private Function toPDFStilo(xS As zProp.zCel.tStilo) As EstiloPDF
            ' Unlisted styles fall through to the default value of EstiloPDF.
            Select Case xS
                Case zProp.zCel.tStilo.Bold : Return EstiloPDF.Bold
                Case zProp.zCel.tStilo.BoldItalic : Return EstiloPDF.BoldItalic
                Case zProp.zCel.tStilo.Italic : Return EstiloPDF.Italic
                Case zProp.zCel.tStilo.Regular : Return EstiloPDF.Regular
                Case zProp.zCel.tStilo.Strikeout : Return EstiloPDF.Strikeout
                Case zProp.zCel.tStilo.Underline : Return EstiloPDF.Underline
            End Select

        End Function
        'Calcula la posición x en función de cada columna, si es dato va calculando su anchura de columna para calcular
        'RangoAct es el intervalo del dato activo para las filas si se solapan
        Private Function CalculaXcol(xK As String, ByRef xColsBusc() As Object, Optional RangoAct() As Integer = Nothing) As Double
            ' x is the sum of the printed widths of the zCol entries at positions 0 to xNum-1;
            ' symbol entries add nothing. For widths 2+30+2 and 1+20+1 before a column with xNum
            ' 2, x is 34+22=56.
            Dim MiCol As zCol = BuscKeyCol(xK, xColsBusc)
            Dim xCol As zCol
            Dim MiProp As zProp.zCel
            Dim i As Integer
            Dim R As Integer
            CalculaXcol = 0

            If MiCol.xNum - 1 >= 0 Then
                For i = 0 To MiCol.xNum - 1
                    If TypeOf xColsBusc(i) Is zCol Then
                        xCol = xColsBusc(i)
                        MiProp = xCol.xProp
                        'contar sólo si no hay uno propio
                        If Not tieneNPropLis(RangoAct, xCol.xKey) Then
                            CalculaXcol += ContarXPDF(MiProp)
                        End If
                    End If
                Next i
            End If
            ' si hay un dato activo, entonces vamos a las proipedades de la vista para buscar
            If Not IsNothing(RangoAct) Then
                ' The current cell (the range's last index) is not counted: only the cells before it move it.
                For R = RangoAct(0) To RangoAct(1) - 1
                    ' y buscar las columnas y si tienen NPropLis, pues buscamos en la vista.xPropLis y sumamos
                    MiProp = buscarNPropLis(R)
                    If Not IsNothing(MiProp) Then CalculaXcol += ContarXPDF(MiProp)
                Next
            End If
        End Function
        Private Function ContarXPDF(xP As zProp.zCel) As Double
            ' Hidden cells take no horizontal space, so the columns after them move left.
            If xP._Mostrar Then
                'Anchura del Rectangulo de impresión
                ContarXPDF = xP._PDF.MargenIzq + xP._PDF.Ancho + xP._PDF.MargenDer
            Else
                ContarXPDF = 0
            End If
        End Function
        Private Function CalculaMaxCols(ByRef xColsBusc() As Object)
            Dim Dato As zCol
            Dim xCol As zCol = BuscKeyCol(xColsBusc.Length, xColsBusc)

            Dim Ancho As Double = 0

            ' Only the visible zCol entries are summed. For example, visible widths 34 and 22 plus
            ' one hidden column give 56.
            For i = 0 To xColsBusc.Length - 1
                If TypeOf xColsBusc(i) Is zCol Then
                    Dato = xColsBusc(i)
                    If Dato.xProp._Mostrar Then
                        'Anchura del Rectangulo de impresión
                        Ancho += Dato.xProp._PDF.MargenIzq + Dato.xProp._PDF.Ancho + Dato.xProp._PDF.MargenDer
                    End If
                End If
            Next i
            Return Ancho
        End Function
        ''' <summary>
        ''' Graba un archivo XLS, lo abre en el excel X y lo puede enviar <paramref name="mail"/> via mail 
        ''' </summary>
        Public Function ImpViewXLSLanzar(Optional xFile As String = "", Optional mail As Boolean = False) As String
            ' Returns the path from ImpViewXLS; if generation failed and returned "", File.Exists
            ' is false and nothing is sent or opened.
            xFile = ImpViewXLS(xFile)
            If IO.File.Exists(xFile) Then
                If mail Then
                    Call enviarMail(xFile)
                Else
                    ' Without mail, the file is opened with the application associated with its
                    ' extension.
                    Call Process.Start(xFile)
                End If
            End If
            Return xFile
        End Function
        ''' <summary>
        ''' Graba un archivo XLS
        ''' </summary>
        Public Function ImpViewXLS(Optional xFile As String = "") As String

            'Genera los datos a imprimir
            xFile = ComprobarPath(xFile, tArchivo.XLS)
            ' An empty path from ComprobarPath aborts before Excel is started.
            If xFile = "" Then Return ""

            IniciaDatosProg(tArchivo.XLS)
            'crear doc
            Dim excel = Nothing
            ' Excel is created outside the Try block, so a failure to start it propagates to the
            ' caller.
            excel = CreateObject("Excel.Application")
            Dim libro = excel.Workbooks.Add
            ' The start row and column are 1, 1 because Excel cells are 1-based; the pair is
            ' wrapped in an Object array for ProcesarVistaXLS.
            Dim PosDatos() As Integer = {1, 1}
            Dim xVistaInd() As Object = {PosDatos}

            Try

                LanzarEventoIni(tEventDesc1.eImprimiendoXLS, "Iniciando")
                ' Format 56 is Excel's 97-2003 .xls format. The file is saved before it is filled,
                ' and Close(True) saves the filled contents at the end.
                libro.SaveAs(xFile, FileFormat:=56)
                ProcesarVistaXLS(Me, libro, xVistaInd)
                LanzarEventoFin(tEventDesc1.eImprimiendoXLS, "Finalizando")
                libro.Close(True)
                excel.Quit()
                Return xFile
            Catch ex As Exception
                'ver el Err
                libro.Close(False)
                excel.Quit()
                MsgBox(ex.ToString)
                LanzarEventoFin(tEventDesc1.eImprimiendoXLS, "No ha finalizado correctamente")
                Return ""
            Finally
                ' The COM references are dropped and a collection is forced so that the Excel
                ' process can be released after Quit.
                libro = Nothing
                excel = Nothing
                GC.Collect()
            End Try
        End Function
    End Class
   
End Module
