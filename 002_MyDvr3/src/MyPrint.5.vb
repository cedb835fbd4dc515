' Renders a view tree into an Excel workbook driven through late-bound COM objects, one view per
' call with nested views handled by recursion. Each view picks or creates its worksheet and
' reserves rows for its title and filter block. It then writes column headers and data cells, and
' only afterwards fills the reserved rows. The shared filas array holds the next free row per
' sheet index. A view reads it on entry and writes it back on exit, so nested views and later
' views continue below earlier output instead of overwriting it.
Imports MyDvr3.MyPrint.zProp

Partial Public Module MyPrint


    Partial Public Class zView


        ''' <summary>
        ''' Cells are addressed as (iDatos + xCol, col.xNum + 1 + xLin), so a column's xNum is an
        ''' offset from the configured origin. LanzarEvento is raised once per symbol, header or
        ''' cell to report progress.
        ''' </summary>
        Private Sub ProcesarVistaXLS(ByRef xVista As zView, ByRef xlsBook As Object, ByRef filas() As Object)
            Dim iCols As Integer
            Dim iDatos As Integer
            Dim iFiltro As Integer
            Dim xLin As Integer
            Dim xCol As Integer
            Dim xCel As New zCel
            Dim r As zRow
            Dim col As zCol
            Dim xProp As New zVista
            Dim xTipoCel As eCel
            Dim xSheet As Object 'eXcel.Worksheet
            Dim xLng As Integer
            Dim IndiceAcumFila As Integer

            iCols = 0
            xLng = 0
            Dim xIPropLIs(1) As Integer
            xProp = xVista.xVistaP
            ' xLin receives the column origin and xCol the row origin; every Cells call below
            ' relies on this crossed assignment.
            xLin = xProp._XLS.ColInicial
            ''Provamos a seleccionar la hoja primera hoja disponible
            xCol = xProp._XLS.RowInicial
            ' When NumeroHoja is not below the sheet count, sheets are added until the count
            ' equals NumeroHoja, so the requested index then exists.
            If xProp._XLS.NumeroHoja < xlsBook.Worksheets.Count Then
                xSheet = xlsBook.Worksheets(xProp._XLS.NumeroHoja)
            Else
                Do While xProp._XLS.NumeroHoja <> xlsBook.Worksheets.Count
                    xSheet = xlsBook.Worksheets.Add
                Loop
                xSheet = xlsBook.Worksheets(xProp._XLS.NumeroHoja)
            End If

            ' iDatos starts at this sheet's stored row offset. IndiceAcumFila keeps that start so
            ' the title and filters can be written into the rows reserved just below.
            iDatos = calcularIndexFilaSheet(filas, xSheet.Index)
            IndiceAcumFila = iDatos
            If xVista.xTitulo <> "" Then
                ' Excel limits sheet names to 31 characters, so the title is aligned to 30 and
                ' trimmed before use as the name.
                xSheet.Name = AlinearTexto(xVista.xTitulo, 30, 1, "", True, MyEnums.decimales.Ninguno).Trim
                iDatos += 1
            End If

            ''Revisar si tiene fitros
            If (xVista.xIF > 0) And (xProp._XLS.MostrarFiltros Or xProp._ALL.MostrarFiltros) Then
                iDatos += 1 ''Dejamos una linea en Blanco
                For iFiltro = 0 To xVista.xFiltro.Length - 1
                    iDatos += 1
                Next
                iDatos += 1 ''Dejamos una linea en Blanco
            End If

            ''Recorremos las columnas (añadiendolas a la tabla XLS)
            If (xProp._XLS.MostrarCol Or xProp._ALL.MostrarCol) Then
                ' All headers share row iDatos. Only a horizontal-line or line-break symbol moves
                ' output to the next row.
                For iCols = 0 To xVista.xCols.Length - 1
                    If TypeOf xVista.xCols(iCols) Is tSimbol Then
                        Select Case xVista.xCols(iCols)
                            Case tSimbol.sLineaHorizontal
                                iDatos += 1
                            Case tSimbol.sSaltoLinea
                                iDatos += 1
                            Case tSimbol.sImprimir
                                ''Do Nothing / Add nothing
                        End Select
                        LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo dato", True)
                    ElseIf TypeOf xVista.xCols(iCols) Is zCol Then
                        col = xVista.xCols(iCols)
                        ' Header formatting comes from xPropTit when present, otherwise from the
                        ' column's own properties.
                        If IsNothing(col.xPropTit) Then
                            xCel = col.xProp
                        Else
                            xCel = col.xPropTit
                        End If
                        If xCel._Mostrar Then
                            ''Escribimos el Xcol
                            xLng = col.xNum + 1 + xLin
                            xVista.ImpDatoColXLS(col.xTitulo, xSheet.Cells(iDatos + xCol, xLng), xCel)
                            LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo columna", True)
                        End If
                    End If

                Next
            End If ''Mostrar Columnas

            xIPropLIs(0) = Nothing
            xIPropLIs(1) = Nothing
            ' Data cells also stay on the current row until a line symbol advances it, so each row
            ' of the view is terminated by a symbol.
            For iCols = 0 To xVista.xDatos.Length - 1
                If TypeOf xVista.xDatos(iCols) Is tSimbol Then
                    Select Case xVista.xDatos(iCols)
                        Case tSimbol.sLineaHorizontal
                            iDatos += 1
                        Case tSimbol.sSaltoLinea
                            iDatos += 1
                        Case tSimbol.sImprimir
                            xIPropLIs(0) = iFiltro
                    End Select
                    LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo celda", True)
                ElseIf TypeOf xVista.xDatos(iCols) Is zRow Then
                    xTipoCel = eCel.Ninguno
                    xIPropLIs(1) = iFiltro
                    r = xVista.xDatos(iCols)
                    xCel = r.xProp

                    ' A row whose key matches no column is skipped even when visible, since the
                    ' target column comes from that column's xNum.
                    col = xVista.BuscKeyCol(r.xKey, xVista.xCols)
                    If Not IsNothing(col) Then
                        xTipoCel = col.op
                    End If
                    ' Cell formatting is resolved in order: the row's own properties, then the
                    ' property-list entry at index 2 when xIPropLis is set, then inheritance via
                    ' heredaCol if still Nothing.
                    If r.xIPropLis > -1 Then
                        xCel = xVista.xPropLis(r.xIPropLis)(2)
                    End If
                    'Si no tiene valor, se heradará de su fila/columna/Vista
                    If IsNothing(xCel) Then
                        xCel = xVista.heredaCol(r.xKey)
                    End If
                    If xCel._Mostrar AndAlso Not IsNothing(col) Then
                        ''Calculamos la siguiente xCol libre para escribir (mirando en esa fila y columna)
                        xLng = col.xNum + 1 + xLin
                        xVista.ImpDatoRowXLS(r.xDato, xSheet.Cells(iDatos + xCol, xLng), xCel)
                        LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo celda", True)

                    End If

                ElseIf TypeOf xVista.xDatos(iCols) Is zView Then
                    ' The current row is saved before recursing and re-read afterwards, because
                    ' the child view advances the shared counter for this sheet if it writes here.
                    guardarIndexFilaSheet(filas, xSheet.Index, iDatos)
                    ProcesarVistaXLS(xVista.xDatos(iCols), xlsBook, filas)
                    iDatos = calcularIndexFilaSheet(filas, xSheet.Index)

                    LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo celda", True)
                End If
            Next
            'Ajustar el ancho de las columnas
            For iCols = 0 To xVista.xCols.Length - 1
                If TypeOf xVista.xCols(iCols) Is zCol Then
                    col = xVista.xCols(iCols)
                    xCel = col.xProp
                    If xCel._Mostrar Then
                        xLng = col.xNum + 1 + xLin
                        ' Width is auto-fitted only for visible columns flagged Expandir. The
                        ' header's row is used, though AutoFit acts on the whole column.
                        If xCel._XLS.Expandir Then
                            xSheet.Cells(iDatos + xCol, xLng).Columns.EntireColumn.AutoFit()
                        ElseIf xCel._XLS.AnchoPixel > 0 Then
                        End If
                    End If
                End If
            Next

            ''Añadiendo información adicional (titulos)
            ''Añadiendo la info adicional de la Vista (titulos y características
            If xVista.xTitulo <> "" Then
                ' Title text, size and style go into the first reserved row, at the column origin
                ' itself rather than the shifted data columns.
                xSheet.Cells(xCol + IndiceAcumFila, xLin).Value = xVista.xTitulo
                xSheet.Cells(xCol + IndiceAcumFila, xLin).font.size = xVista.xTituloTamano
                Select Case xVista.xTituloEstilo
                    Case zCel.tStilo.Bold
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).font.Bold = True
                    Case zCel.tStilo.BoldItalic
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).font.Bold = True
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).font.Italic = True
                    Case zCel.tStilo.Italic
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).font.Italic = True
                    Case zCel.tStilo.Regular
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).Font.Bold = False
                        xSheet.Cells(xCol + IndiceAcumFila, xLin).font.Italic = False
                End Select
                IndiceAcumFila += 1
            End If

            If (xVista.xIF > 0) And (xProp._XLS.MostrarFiltros Or xProp._ALL.MostrarFiltros) Then
                xSheet.Cells(xCol + IndiceAcumFila, xLin).Value = "Filtro"
                IndiceAcumFila += 1
                'ponemos el filtro que se ha utilizado
                For iFiltro = 0 To xVista.xFiltro.Length - 1
                    ' Each filter occupies three adjacent cells. The leading apostrophe makes
                    ' Excel store the value as text instead of converting it.
                    xSheet.Cells(xCol + IndiceAcumFila, xLin + 0).Value = "'" & xVista.xFiltro(iFiltro)(0).ToString
                    xSheet.Cells(xCol + IndiceAcumFila, xLin + 1).Value = "'" & xVista.xFiltro(iFiltro)(1).ToString
                    xSheet.Cells(xCol + IndiceAcumFila, xLin + 2).Value = "'" & xVista.xFiltro(iFiltro)(2).ToString
                    IndiceAcumFila += 1
                    LanzarEvento(tEventDesc1.eImprimiendoXLS, "Añadiendo celda", True)
                Next
                IndiceAcumFila += 1 ''Dejamos una linea en Blanco
            End If

            'Actualizamos el IndicAcumFila.
            guardarIndexFilaSheet(filas, xSheet.Index, iDatos)
            xSheet = Nothing


        End Sub
    End Class
End Module
