' Builds zView trees from nested "vista" XML nodes, merges a view's columns with a matching view
' found at a given depth under vMXML, and writes a view to a text or PDF file. Template references
' inside a node are expanded into its XML before the node is read, so nested views see the
' expanded content. Text output goes from ImpViewTXT to ProcesarVistaTXT, which writes the headers
' and then the data rows. Each row is spliced into a fixed-width line buffer sized by AnchoColTXT,
' and nested views are written through the same writer. The column array xCols and its counters
' xIC and xContCol are shared state that modCol and the width and print code all depend on.
Imports System.Xml
Partial Public Module MyPrint
    
    Partial Public Class zView

        
        ''' <summary>
        ''' Only the top call reads into oView itself, so each top-level "vista" overwrites its id.
        ''' Deeper levels create a new zView per node and add it to oView; its own nested views go
        ''' into it.
        ''' </summary>
        Private Sub leerVistaAnidada(ByRef vista As XmlNode, ByRef oView As zView, Optional InsertView As Boolean = False)
            Dim ListaNodos As XmlNodeList = vista.SelectNodes("vista")
            Dim xNuevaVista As zView
            For Each Nodo As XmlNode In ListaNodos
                ' Template elements are replaced inside Nodo before leerVistaXML reads it, and
                ' before the recursive call selects its nested "vista" children, so both see the
                ' expanded content.
                buscarTemplate(Nodo)
                If InsertView = True Then
                    xNuevaVista = New zView(Nothing, Nothing, "")
                    xNuevaVista.IDvista = latt(Nodo, "id")
                    leerVistaXML(Nodo, xNuevaVista)
                    oView.addView(xNuevaVista)
                Else
                    oView.IDvista = latt(Nodo, "id")
                    leerVistaXML(Nodo, oView)
                End If
                ' Every deeper call passes True. The next level's children therefore become new
                ' views under the zView just created, and only the top level reads into oView
                ' itself.
                Me.leerVistaAnidada(Nodo, If(InsertView, xNuevaVista, oView), True)
            Next Nodo
        End Sub
        
        ''' <summary>
        ''' Gets a converter from the type of an uninitialized t and asks it whether s can be
        ''' converted; if not, def is returned. For example, with t = Integer, "12" gives 12 and
        ''' "abc" gives def.
        ''' </summary>
        Private Function ToType(Of t)(ByVal s As String, def As t) As t
            Dim x As t
            If System.ComponentModel.TypeDescriptor.GetConverter(x).IsValid(s) = True Then
                Return System.ComponentModel.TypeDescriptor.GetConverter(x).ConvertFrom(s)
            End If
            Return def
        End Function
        
        ''' <summary>
        ''' Rebuilds xV's columns from the view with the same IDvista n levels below vMXML, and does
        ''' nothing if there is none. The result holds xV's own columns that the found view lacks,
        ''' then the shared columns in the found view's order, then xV's symbols. For example, xV
        ''' {A, B, symbol} with found view {B, C} gives A, B, symbol; C is dropped because xV never
        ''' had it.
        ''' </summary>
        Private Sub heredaXML(ByRef xV As zView, n As Integer)
            Dim i As Integer
            Dim xDCol As zView.zCol, xCol As zView.zCol
            ' Taken before clearCols; all three passes below read xV's original entries from it.
            Dim xDCols() As Object = xV.xCols
            Dim xView As zView
            xView = BuscarIDVista(xV.IDvista, vMXML, n)
            If IsNothing(xView) = False Then
                xV.clearCols()
                For i = 0 To UBound(xDCols, 1)
                    If TypeOf (xDCols(i)) Is zView.zCol Then
                        xDCol = xDCols(i)
                        xCol = BuscKeyCol(xDCol.xKey, xView.xCols)
                        If IsNothing(xCol) = True Then
                            ' Columns that only xV has keep their own title, properties, PropTit
                            ' and op.
                            xV.Col.add(xDCol.xKey, xDCol.xTitulo, xDCol.xProp, xDCol.xPropTit, xDCol.op)
                        End If
                    End If
                Next i
                For i = 0 To xView.xIC - 1
                    If TypeOf (xView.xCols(i)) Is zView.zCol Then
                        xDCol = xView.xCols(i)
                        xCol = BuscKeyCol(xDCol.xKey, xDCols)
                        If IsNothing(xCol) = False Then
                            ' For shared keys, the key, title and properties come from the found
                            ' view, but the title cell PropTit comes from xV's own column and op
                            ' is reset to Ninguno.
                            xV.Col.add(xDCol.xKey, xDCol.xTitulo, xDCol.xProp, xCol.xPropTit, zView.eCel.Ninguno)
                        End If
                    End If
                Next i
                ' Symbols are re-added after all columns, so their original positions among the
                ' columns are not kept.
                For i = 0 To UBound(xDCols, 1)
                    If TypeOf (xDCols(i)) Is zView.tSimbol Then
                        xV.addSimbolCol(xDCols(i))
                    End If
                Next i
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the first zCol whose key equals xKey in the view with the same IDvista n levels
        ''' below vMXML. It returns Nothing when that view or that key is not found.
        ''' </summary>
        Private Function obtenerColXML(ByRef xV As zView, n As Integer, xKey As String) As zView.zCol
            Dim i As Integer
            Dim xView As zView = BuscarIDVista(xV.IDvista, vMXML, n)
            If IsNothing(xView) = False Then
                For i = 0 To xView.xIC - 1
                    If TypeOf (xView.xCols(i)) Is zView.zCol Then
                        If xView.xCols(i).xKey = xKey Then
                            Return xView.xCols(i)
                        End If
                    End If
                Next i
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Replaces this view's column that has xDesCol's key. The first match is removed from
        ''' xCols and xDesCol is appended at the end, so a replaced column moves to the last
        ''' position. Its title cell comes from xOriCol, or is a new zCel when xOriCol is Nothing.
        ''' </summary>
        Private Sub modCol(ByRef xOriCol As zView.zCol, ByRef xDesCol As zView.zCol)
            Dim i As Integer
            Dim xPropTit As zProp.zCel
            If IsNothing(xOriCol) = True Then
                xPropTit = New zProp.zCel()
            Else
                xPropTit = xOriCol.xPropTit
            End If
            For i = 0 To xIC - 1
                If TypeOf (xCols(i)) Is zView.zCol AndAlso xCols(i).xKey = xDesCol.xKey Then
                    Dim xNuevasCols() As Object
                    Dim j As Integer
                    Dim xCol As zView.zCol
                    Dim xPos As Integer
                    xCol = xCols(i)
                    xPos = 0
                    ' The new array has one slot fewer. With 4 slots and i = 1, slot 0 goes to 0
                    ' and slots 2 and 3 go to 1 and 2.
                    ReDim xNuevasCols(UBound(xCols, 1) - 1)
                    If i > 0 Then
                        For j = 0 To i - 1
                            xNuevasCols.SetValue(xCols(j), xPos)
                            xPos += 1
                        Next j
                    End If
                    ' Here xPos equals i, so the tail copy is skipped when the removed column was
                    ' the last slot.
                    If xPos < xCols.Length - 1 Then
                        For j = i + 1 To xCols.Length - 1
                            xNuevasCols.SetValue(xCols(j), xPos)
                            xPos += 1
                        Next j
                    End If
                    ReDim xCols(UBound(xCols, 1))
                    xCols = xNuevasCols
                    ' Both counters drop by one so they match the shortened array, and the loop
                    ' stops after the first match.
                    xContCol -= 1
                    xIC -= 1
                    Exit For
                End If
            Next i
            ' An empty xPath selects the Add overload that takes no path argument.
            If xDesCol.xPath = "" Then
                Col.Add(xDesCol.xKey, xDesCol.xTitulo, xDesCol.xProp, xPropTit, zView.eCel.Ninguno)
            Else
                Col.Add(xDesCol.xKey, xDesCol.xPath, xDesCol.xTitulo, xDesCol.xProp, xPropTit, zView.eCel.Ninguno)
            End If
        End Sub
        
        ''' <summary>
        ''' Matches only views exactly n levels below xV. With n = 0 only xV itself is compared, and
        ''' with n = 1 only the views held directly in its xDatos.
        ''' </summary>
        Private Function BuscarIDVista(ByRef xIDVista As String, ByRef xV As zView, ByVal n As Integer) As zView
            If n = 0 Then
                If xV.IDvista = xIDVista Then
                    Return xV
                Else
                    Return Nothing
                End If
            Else
                ' n drops by one per level. Only xDatos entries that are zView are descended,
                ' depth first, and the first match found is returned.
                n -= 1
                Dim i As Integer
                For i = 0 To xV.xID - 1
                    If TypeOf (xV.xDatos(i)) Is zView Then
                        Dim r As zView = BuscarIDVista(xIDVista, xV.xDatos(i), n)
                        If IsNothing(r) = False Then Return r
                    End If
                Next i
                Return Nothing
            End If
        End Function
        
        ''' <summary>
        ''' Scans templatesXML in order and returns the first node whose "id" attribute equals idT,
        ''' or Nothing.
        ''' </summary>
        Private Function buscarIdTemplate(idT As String) As XmlNode
            Dim Nodo As XmlNode
            For Each Nodo In templatesXML
                If Me.latt(Nodo, "id") = idT Then
                    Return Nodo
                End If
            Next
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Each "template" child of nodo is replaced by the inner XML of the template with the same
        ''' id. Children whose id has no template are left as they are.
        ''' </summary>
        Private Sub buscarTemplate(ByRef nodo As XmlNode)
            Dim ListaNodos As XmlNodeList = nodo.SelectNodes("template")
            For Each n As XmlNode In ListaNodos
                Dim t As XmlNode = Me.buscarIdTemplate(Me.latt(n, "id"))
                If IsNothing(t) = False Then
                    ' The replace works on serialized text, so every identical occurrence of this
                    ' template element inside nodo is replaced, and nodo's children are re-parsed
                    ' from the new string.
                    nodo.InnerXml = nodo.InnerXml.Replace(n.OuterXml, t.InnerXml)
                End If
            Next
        End Sub
        
        ''' <summary>
        ''' Writes the text file, then mails it or opens it. "notepad" in any letter case launches
        ''' Notepad, and any other xOpen must be an existing program path. The returned path is ""
        ''' when writing was cancelled or failed.
        ''' </summary>
        Public Function ImpViewTXTLanzar(Optional ByVal xFile As String = "", Optional ByVal xOpen As String = "notepad", Optional mail As Boolean = False)
            xFile = ImpViewTXT(xFile)
            If System.IO.File.Exists(xFile) = True Then
                If mail = True Then
                    enviarMail(xFile)
                Else
                    If xOpen.ToLower = "notepad" Then
                        Shell("""notepad"" """ & xFile & """", vbMaximizedFocus)
                    ElseIf System.IO.File.Exists(xOpen) = True Then
                        Shell("""" & xOpen & """ """ & xFile & """", vbMaximizedFocus)
                    ElseIf System.IO.File.Exists(xOpen) = False Then
                        MsgBox("El programa que abre el archivo de text no existe")
                    End If
                End If
            End If
            Return xFile
        End Function
        
        Public Function ImpViewTXT(Optional ByRef xFile As String = "") As String
            ' ComprobarPath gives the target path. An empty result aborts the export before any
            ' file is created.
            xFile = ComprobarPath(xFile, tArchivo.TXT)
            If xFile = "" Then Return ""
            IniciaDatosProg(tArchivo.TXT)
            ' FileMode.Create truncates an existing file, so the export always starts from an
            ' empty file.
            Dim Stream As System.IO.FileStream = New System.IO.FileStream(xFile, IO.FileMode.Create, System.IO.FileAccess.Write, IO.FileShare.Inheritable)
            Dim strArch As System.IO.StreamWriter = New System.IO.StreamWriter(Stream, System.Text.Encoding.Default)
            Try
                strArch.Flush()
                strArch.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                LanzarEventoIni(tEventDesc1.eImprimiendoTXT, "Iniciando")
                ProcesarVistaTXT(Me, strArch)
                LanzarEventoFin(tEventDesc1.eImprimiendoTXT, "Finalizando")
                strArch.Flush()
                strArch.Close()
                Return xFile
            Catch ex As Exception
                strArch.Flush()
                strArch.Close()
                LanzarEventoFin(tEventDesc1.eImprimiendoTXT, "No ha finalizado correctamente")
                MsgBox(ex.ToString)
                Return ""
            Finally
                Stream = Nothing
                strArch = Nothing
            End Try
        End Function
        
        ''' <summary>
        ''' Writes the title, the optional filter block, the column headers and then the data
        ''' entries in xDatos order. Nested zView entries are written recursively into the same
        ''' writer, each using its own column layout and width.
        ''' </summary>
        Private Sub ProcesarVistaTXT(ByRef xVista As zView, ByRef xStrArch As System.IO.StreamWriter)
            Dim xA As Integer
            Dim xA2 As Integer
            Dim xC As zView.zCol
            Dim xP As zProp.zCel
            Dim xDato As zView.zRow
            Dim xAnchoFil As Integer = 0
            Dim xConten As String = New String("")
            Dim xStr As String = New String("")
            Dim xStMargen As String = New String("")
            Dim xMargen As String = New String("")
            Dim xLinea As String = New String("")
            Dim xVistaPTxt As zProp.zVista = xVista.xVistaP
            xAnchoFil = xVista.AnchoColTXT(xVistaPTxt)
            If xVista.xTitulo <> "" Then xStrArch.WriteLine(xVista.xTitulo) : xStrArch.Write(vbNewLine)
            ' The filter block is written only when there are filters and either the TXT or the
            ' ALL view setting asks for it.
            If xVista.xIF > 0 And (xVistaPTxt._TXT.MostrarFiltros Or xVistaPTxt._ALL.MostrarFiltros) Then
                xStrArch.WriteLine("Filtro")
                For xA = 0 To xVista.xFiltro.Length - 1
                    ' Each filter line is element 0, ":", element 1 and, when it is not empty, "-"
                    ' with element 2. Element 3 is passed to AlinearTexto for each part.
                    xConten = AlinearTexto(xVista.xFiltro(xA)(0), xVista.xFiltro(xA)(3))
                    xConten += ":"
                    xConten += AlinearTexto(xVista.xFiltro(xA)(1), xVista.xFiltro(xA)(3))
                    If xVista.xFiltro(xA)(2).ToString <> "" Then
                        xConten += "-"
                        xConten += AlinearTexto(xVista.xFiltro(xA)(2), xVista.xFiltro(xA)(3))
                    End If
                    xStrArch.WriteLine(xConten)
                    LanzarEvento(tEventDesc1.eImprimiendoTXT, "Iniciando filtros")
                Next xA
                xStrArch.Write(vbNewLine)
                xConten = ""
            End If
            If xVistaPTxt._TXT.MostrarCol Or xVistaPTxt._ALL.MostrarCol Then
                For xA = 0 To xVista.xCols.Length - 1
                    If TypeOf xVista.xCols(xA) Is zView.tSimbol Then
                        Select Case xVista.xCols(xA)
                            Case Is = zView.tSimbol.sLineaHorizontal
                                ' A dashed line as wide as the row (xAnchoFil), indented by
                                ' Tabulador spaces.
                                xStrArch.WriteLine(vbNewLine & Space(xVistaPTxt._TXT.Tabulador) & xLinea.PadLeft(xAnchoFil, "-"))
                            Case Is = zView.tSimbol.sSaltoLinea
                                xStrArch.Write(vbNewLine)
                            Case Is = zView.tSimbol.sImprimir
                                ' Header text builds up in xConten and reaches the file only when
                                ' an sImprimir symbol appears among the columns.
                                xStrArch.Write(Space(xVistaPTxt._TXT.Tabulador) & xConten)
                                xConten = ""
                        End Select
                        LanzarEvento(tEventDesc1.eImprimiendoTXT, "Imprimiendo columna")
                    Else
                        If TypeOf xVista.xCols(xA) Is zView.zCol Then
                            xC = xVista.xCols(xA)
                            ' The title cell properties are used when present; otherwise the
                            ' column's data properties are used.
                            If IsNothing(xC.xPropTit) = True Then
                                xP = xC.xProp
                            Else
                                xP = xC.xPropTit
                            End If
                            If xP._Mostrar = True Then
                                xConten &= ImpDatoColTXT(xC.xTitulo, xC.xKey, xP, xVistaPTxt, xC.xNum = 0)
                                LanzarEvento(tEventDesc1.eImprimiendoTXT, "Imprimiendo columna")
                            End If
                        End If
                    End If
                Next xA
            End If
            ' The buffer becomes a blank line of full row width. Header text not yet written by
            ' sImprimir is dropped here.
            xConten = Space(xAnchoFil)
            For xA = 0 To xVista.xDatos.Length - 1
                If TypeOf xVista.xDatos(xA) Is zView.tSimbol Then
                    Select Case xVista.xDatos(xA)
                        Case Is = zView.tSimbol.sLineaHorizontal
                            xStrArch.WriteLine(vbNewLine & Space(xVistaPTxt._TXT.Tabulador) & xLinea.PadLeft(xAnchoFil, "-"))
                        Case Is = zView.tSimbol.sSaltoLinea
                            xStrArch.Write(vbNewLine)
                            xConten = Space(xAnchoFil)
                        Case Is = zView.tSimbol.sImprimir
                            xStrArch.Write(Space(xVistaPTxt._TXT.Tabulador) & xConten)
                            xConten = Space(xAnchoFil)
                    End Select
                    LanzarEvento(tEventDesc1.eImprimiendoTXT, "Imprimiendo dato")
                ElseIf TypeOf xVista.xDatos(xA) Is zView.zRow Then
                    xMargen = ""
                    xDato = xVista.xDatos(xA)
                    xC = xVista.BuscKeyCol(xDato.xKey, xVista.xCols)
                    xP = xDato.xProp
                    ' A row without its own properties uses a copy of its column's inherited
                    ' properties.
                    If IsNothing(xP) = True Then xP = xVista.heredaCol(xDato.xKey).copyMe()
                    If xP._Mostrar = True Then
                        xMargen = ImpDatoRowTXT(xDato.xDato, xDato.xKey, xP, xVistaPTxt, xC.xNum = 0)
                        ' xA2 is the total width of the zCol entries before this one. With widths
                        ' 10 and 8 and no separators, the column with xNum 1 starts at 10, and its
                        ' text replaces buffer characters 10 onward.
                        xA2 = xVista.AnchoColTXT(xVistaPTxt, xC.xNum)
                        xStr = xConten.Substring(0, xA2)
                        xStMargen = xConten.Substring(xA2 + Len(xMargen))
                        ' Splices the cell text over the blank span, so the buffer keeps its
                        ' length. Cells of one line fill in before sImprimir writes it.
                        xConten = xStr & xMargen & xStMargen
                        LanzarEvento(tEventDesc1.eImprimiendoTXT, "Imprimiendo dato")
                    End If
                ElseIf TypeOf xVista.xDatos(xA) Is zView Then
                    ProcesarVistaTXT(xVista.xDatos(xA), xStrArch)
                    LanzarEvento(tEventDesc1.eImprimiendoTXT, "Imprimiendo dato")
                End If
            Next xA
        End Sub

        ''' <summary>
        ''' Formats one header cell. The text is aligned to Ancho with no format, then padded with
        ''' Margenizq and Margender spaces. With Ancho 5, margins 1 and 2 and separators on, the
        ''' first column gives "|" + 8 characters + "|", which is 10, matching AnchoColTXT.
        ''' </summary>
        Private Function ImpDatoColTXT(xDat As Object, xK As String, xCelda As zProp.zCel, ByRef xVistaP As zProp.zVista, xEsPrimeraCol As Boolean) As Object
            Dim xStrCol As String = New String("")
            Dim xStrDato As String = New String("")
            ' A zero width returns nothing, so the column takes no space on the line.
            If xCelda._TXT.Ancho = 0 Then Return ""
            If (xEsPrimeraCol = True AndAlso (xVistaP._TXT.SeparadorColumnas = True Or xCelda._TXT.SeparadorColumna = True)) Then
                xStrCol &= "|"
            End If
            xStrDato = AlinearTexto(xDat, xCelda._TXT.Ancho, xCelda._Aling, "", xCelda._TXT.Puntossus)
            xStrDato = xStrDato.PadLeft(Len(xStrDato) + xCelda._TXT.Margenizq, " ")
            xStrDato = xStrDato.PadRight(Len(xStrDato) + xCelda._TXT.Margender, " ")
            xStrCol &= xStrDato
            If (xVistaP._TXT.SeparadorColumnas = True Or xCelda._TXT.SeparadorColumna = True) Then
                xStrCol &= "|"
            End If
            Return xStrCol
        End Function

        ''' <summary>
        ''' Same layout as ImpDatoColTXT, but the value is passed to AlinearTexto with the cell's
        ''' _Formato and _Decimales.
        ''' </summary>
        Private Function ImpDatoRowTXT(xDat As Object, xK As String, xCelda As zProp.zCel, ByRef xVistaP As zProp.zVista, xEsPrimeraCol As Boolean) As Object
            Dim xStrCol As String = New String("")
            Dim xStrDato As String = New String("")
            If xCelda._TXT.Ancho = 0 Then Return ""
            If (xEsPrimeraCol = True AndAlso (xVistaP._TXT.SeparadorColumnas = True Or xCelda._TXT.SeparadorColumna = True)) Then
                xStrCol &= "|"
            End If
            xStrDato = AlinearTexto(xDat, xCelda._TXT.Ancho, xCelda._Aling, xCelda._Formato, xCelda._TXT.Puntossus, xCelda._Decimales)
            xStrDato = xStrDato.PadLeft(Len(xStrDato) + xCelda._TXT.Margenizq, " ")
            xStrDato = xStrDato.PadRight(Len(xStrDato) + xCelda._TXT.Margender, " ")
            xStrCol &= xStrDato
            If (xVistaP._TXT.SeparadorColumnas = True Or xCelda._TXT.SeparadorColumna = True) Then
                xStrCol &= "|"
            End If
            Return xStrCol
        End Function

        ''' <summary>
        ''' Adds width plus both margins for each visible zCol, plus 1 when separators are on and 1
        ''' more for the column whose xNum is 0. Only the first xColHasta zCol entries are counted,
        ''' and the default counts them all. Widths come from xProp, not xPropTit.
        ''' </summary>
        Private Function AnchoColTXT(xVistaP As zProp.zVista, Optional xColHasta As Integer = 99999) As Integer
            Dim xA As Integer
            Dim xC As Integer = 0
            Dim xAncho As Integer = 0
            Dim xCol As zView.zCol
            Dim xProp As zProp.zCel
            For xA = 0 To xCols.Length - 1
                If TypeOf xCols(xA) Is zView.zCol Then
                    ' The check comes before the increment, so xColHasta = 0 gives 0, the start
                    ' offset of the first column.
                    If xC = xColHasta Then Exit For
                    xC += 1
                    xCol = xCols(xA)
                    xProp = xCol.xProp
                    If xProp._Mostrar = True Then
                        xAncho += xProp._TXT.Ancho
                        xAncho += xProp._TXT.Margenizq
                        xAncho += xProp._TXT.Margender
                        If xProp._TXT.SeparadorColumna = True Or xVistaP._TXT.SeparadorColumnas = True Then
                            xAncho += 1
                            If xCols(xA).xNum = 0 Then xAncho += 1
                        End If
                    End If
                End If
            Next xA
            Return xAncho
        End Function

        ''' <summary>
        ''' Writes the PDF, then mails it or opens it with Process.Start. Returns the path, or ""
        ''' when the export was cancelled or failed.
        ''' </summary>
        Public Function ImpViewPDFLanzar(Optional ByRef xFile As String = "", Optional mail As Boolean = False) As String
            xFile = ImpViewPDF(xFile)
            If System.IO.File.Exists(xFile) = True Then
                If mail = True Then
                    enviarMail(xFile)
                Else
                    Process.Start(xFile)
                End If
            End If
            Return xFile
        End Function

        Public Function ImpViewPDF(Optional ByRef xFile As String = "") As String
            Dim xPDF As zToPdf
            Dim xPieRep As Integer = 0
            xFile = ComprobarPath(xFile, tArchivo.PDF)
            If xFile = "" Then Return ""
            IniciaDatosProg(tArchivo.PDF)
            Try
                LanzarEventoIni(tEventDesc1.eImprimiendoPDF, "Iniciando")
                xPDF = iniciaPDF()
                ' The content is built first, then finalizaPDF adds the footer, and only then is
                ' the file saved.
                ProcesarVistaPDF(Me, xPDF)
                finalizaPDF(xPDF)
                LanzarEventoFin(tEventDesc1.eImprimiendoPDF, "Finalizando")
                xPDF.guardarPdf(xFile, False)
                Return xFile
            Catch ex As Exception
                LanzarEventoFin(tEventDesc1.eImprimiendoPDF, "No ha finalizado correctamente")
                MsgBox(ex.ToString)
            Finally
                ' Runs on success and on failure. On failure the function falls through to return
                ' "".
                xPDF = Nothing
                GC.Collect()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Loads the footer from xConfigP's _Pie and _TextoPie. ImpViewPDF calls it after the view
        ''' content and before guardarPdf.
        ''' </summary>
        Private Sub finalizaPDF(ByRef xPDF As zToPdf)
            xPDF.CargaPie(xConfigP._Pie, xConfigP._TextoPie)
        End Sub

    End Class
End Module
    
