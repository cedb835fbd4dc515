' Part of the zView class that sizes and renders listing views and loads their layout from an XML
' file. CntVst walks a view's data and columns, creating missing columns and recording per-row
' formats through addPropLis, and returns how many output entries the view will produce.
' buscarNPropLis and tieneNPropLis read back that row-format list by data index and key. leerXML
' sets the shared Xml flag and root view vMXML, and leerVistaXML with the ldat, latt and leer*Xml
' helpers turns col nodes into cell properties per output type.
Imports System.IO
Imports MyDvr3.MyEnums
Imports iTextSharp.text.pdf
Imports iTextSharp.text

Imports System.Drawing.Printing

Partial Public Module MyPrint

    Partial Public Class zView

        ''' <summary>
        ''' Counts the entries a view will emit for file type T: the filter lines (xIF) if filters
        ''' are shown, one per tSimbol in the data, one per visible row, and one per visible header
        ''' column or tSimbol in xCols when column titles are on. Example: PDF with filters shown,
        ''' xIF = 2, one tSimbol, three rows of which two are visible, and three visible headers
        ''' gives 2 + 1 + 2 + 3 = 8. Missing columns are created in xV.Col as a side effect.
        ''' </summary>
        Private Function CntVst(ByRef xV As MyPrint.zView, ByRef T As tArchivo, ByRef Nivel As Integer) As Long
            Dim n As Long = 0
            Dim vC As Boolean = False
            Dim i As Integer
            Dim OpCol As eCel = eCel.Ninguno
            Dim Col As zView.zCol
            Dim xCol As MyPrint.zView.zCol
            Dim sP As MyPrint.zProp.zCel
            Dim R As MyPrint.zView.zRow
            Dim P As zProp.zVista = xV.xVistaP
            Select Case T
                Case tArchivo.PDF
                    ' PDF tests MostrarFiltros against a tFiltro value, while the other types use
                    ' it as a plain flag.
                    If P._PDF.MostrarFiltros <> tFiltro.sinFiltro Then n += xV.xIF
                    ' Column titles count if either the type's own setting or the shared _ALL
                    ' setting asks for them.
                    vC = P._PDF.MostrarCol Or P._ALL.MostrarCol
                Case tArchivo.TXT
                    If P._TXT.MostrarFiltros Then n += xV.xIF
                    vC = P._TXT.MostrarCol Or P._ALL.MostrarCol

                Case tArchivo.XML
                    If P._XML.MostrarFiltros Then n += xV.xIF
                    vC = P._XML.MostrarCol Or P._ALL.MostrarCol

                Case tArchivo.XLS
                    If P._XLS.MostrarFiltros Then n += xV.xIF
                    vC = P._XLS.MostrarCol Or P._ALL.MostrarCol
            End Select

            For i = 0 To xV.xDatos.Length - 1
                If TypeOf xV.xDatos(i) Is tSimbol Then
                    n += 1
                ElseIf TypeOf xV.xDatos(i) Is zView.zRow Then
                    R = xV.xDatos(i)
                    ' A row with its own format is copied, so visibility changes made below don't
                    ' touch the row's original object.
                    If Not IsNothing(R.xProp) Then sP = R.xProp.copyMe Else sP = Nothing
                    xCol = Nothing
                    OpCol = eCel.Ninguno
                    ' OpCol comes from a column that already exists under this key; a column
                    ' created further down gets Ninguno.
                    xCol = xV.BuscKeyCol(R.xKey, xV.xCols)
                    If Not IsNothing(xCol) Then
                        OpCol = xCol.op
                    End If

                    If Xml Then
                        ' In XML mode the column layout comes from the XML view for this nesting
                        ' level, with the view's own columns as fallback.
                        xCol = obtenerColXML(xV, Nivel, R.xKey)
                        If IsNothing(xCol) Then
                            xCol = xV.BuscKeyCol(R.xKey, xV.xCols)
                            If IsNothing(xCol) Then
                                xV.Col.Add(R.xKey, "", sP, Nothing, OpCol)
                                xCol = xV.BuscKeyCol(R.xKey, xV.xCols)
                            End If


                            ' Here both nomostrar and opcionable hide the column.
                            Select Case OpCol
                                Case eCel.nomostrar
                                    xCol.xProp._Mostrar = False
                                Case eCel.opcionable
                                    xCol.xProp._Mostrar = False
                            End Select

                        Else
                            Col = xV.BuscKeyCol(R.xKey, xV.xCols)
                            If IsNothing(Col) Then
                                xV.Col.Add(R.xKey, xCol.xTitulo, xCol.xProp, xCol.xPropTit, OpCol)
                                xCol.xProp._Mostrar = IIf(OpCol = eCel.nomostrar, False, True)
                            End If
                        End If
                    Else

                        xCol = xV.BuscKeyCol(R.xKey, xV.xCols)
                        If IsNothing(xCol) Then
                            xV.Col.Add(R.xKey, "", sP, Nothing, OpCol)
                            xCol = xV.BuscKeyCol(R.xKey, xV.xCols)
                        End If
                        ' Outside XML mode only nomostrar hides; opcionable makes the column
                        ' visible.
                        If OpCol <> eCel.Ninguno Then xCol.xProp._Mostrar = IIf(OpCol = eCel.nomostrar, False, True)
                    End If
                    ' Without its own format the row follows its column's visibility; otherwise
                    ' the copy is stored under data index i so it can be found again by index.
                    If IsNothing(sP) Then sP = xCol.xProp Else xV.addPropLis(sP, R, i, R.xKey)
                    If sP._Mostrar Then n += 1
                End If
            Next

            ' Applied after every row has been matched to a column.
            If Xml Then heredaXML(xV, Nivel)

            If vC Then
                For i = 0 To xV.xCols.Length - 1

                    If TypeOf xV.xCols(i) Is tSimbol Then
                        n += 1
                    ElseIf TypeOf xV.xCols(i) Is zView.zCol Then
                        xCol = xV.xCols(i)
                        OpCol = xCol.op
                        If IsNothing(xCol.xPropTit) Then
                            sP = xCol.xProp
                        Else
                            sP = xCol.xPropTit
                        End If
                        ' The column's op overrides the visibility of the header format if one is
                        ' set, otherwise of the cell format.
                        If OpCol <> eCel.Ninguno Then sP._Mostrar = IIf(OpCol = eCel.nomostrar, False, True)
                        If sP._Mostrar Then n += 1
                    End If

                Next
            End If

            Return n
        End Function

        'VISUALIZAR LISTADO
        'VISUALIZAR LISTADO
        'VISUALIZAR LISTADO
        Private Sub ExecuteFile(ByVal FileName As String)


            ' UseShellExecute hands the path to the shell, so a document opens in whatever program
            ' is registered for its extension.
            Dim P As New Process
            P.StartInfo.FileName = FileName
            P.StartInfo.UseShellExecute = True
            P.StartInfo.RedirectStandardOutput = False
            P.Start()
            ' Dispose only frees this Process object; the program it started keeps running.
            P.Dispose()
        End Sub
        ''' <summary>
        ''' Matches this view first, then only the direct child views among the first xID data
        ''' entries; deeper views aren't searched.
        ''' </summary>
        Private Function BuscarVistaID(ByVal id As String) As zView

            If IDvista = id Then Return Me
            Dim i As Integer

            For i = 0 To xID - 1
                If TypeOf xDatos(i) Is MyPrint.zView Then
                    If xDatos(i).IDVista = id Then Return xDatos(i)
                End If
            Next


            Return Nothing

        End Function

        ''' <summary>
        ''' Appends the triple {data index, key, format}, growing the array by one slot per call,
        ''' and records the slot in the row so the row can reach its format.
        ''' </summary>
        Private Sub addPropLis(ByVal xP As MyPrint.zProp.zCel, ByVal xR As zView.zRow, ByVal n As Integer, ByVal xKey As String)
            ReDim Preserve xPropLis(xIP)

            Dim xP2() As Object = {n, xKey, xP}

            xPropLis(xIP) = xP2
            xR.xIPropLis = xIP

            xIP = xIP + 1
        End Sub
        ''' <summary>
        ''' Returns the format of the first entry with data index n, or Nothing if no entry has one.
        ''' </summary>
        Private Function buscarNPropLis(ByVal n As Integer) As zProp.zCel
            Dim i As Integer
            For i = 0 To xIP - 1
                If xPropLis(i)(0) = n Then
                    Return xPropLis(i)(2)
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' True if an entry with this key has a data index inside the inclusive range xRange(0) to
        ''' xRange(1); for example, range {3, 7} matches an entry {5, "A"} when xKey is "A".
        ''' </summary>
        Private Function tieneNPropLis(ByVal xRange() As Integer, ByVal xKey As String) As Boolean
            If IsNothing(xRange) Then Return False
            Dim i As Integer
            For i = 0 To xIP - 1
                If xPropLis(i)(0) >= xRange(0) And xPropLis(i)(0) <= xRange(1) And xPropLis(i)(1) = xKey Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Turns a cell value into display text: a mask is used if given, else numbers may be
        ''' rounded to FormatoF digits, and other values use their default text.
        ''' </summary>
        Private Function formatTo(ByVal texto As Object, ByVal Mascara As String, ByVal FormatoF As decimales) As String
            If IsNothing(texto) Then Return ""
            Dim Tipo As Type = texto.GetType
            formatTo = ""
            ' A Date value reports its type as DateTime, so both names are listed.
            Select Case Tipo.ToString.Replace("System.", "")
                Case "Int32", "Double", "Int64", "Date", "DateTime"
                    If Mascara <> "" Then
                        formatTo = Format(texto, Mascara)
                    Else
                        ' With decimales.Empresa the value is returned unrounded.
                        If FormatoF = decimales.Empresa Then
                            formatTo = texto
                        Else
                            If FormatoF <> decimales.Ninguno And Not TypeOf texto Is Date Then
                                ' FormatoF is used as the digit count, so 2 turns 3.14159 into
                                ' "3.14". A date is never rounded.
                                formatTo = Math.Round(texto, FormatoF)
                            Else
                                formatTo = texto
                            End If
                        End If
                    End If

                Case "Boolean"
                    formatTo = IIf(texto = True, "Verdadero", "False")
                Case Else
                    formatTo = texto

            End Select

            ' Only CR-LF pairs are removed, so a lone line feed stays in the text.
            Return formatTo.Replace(vbNewLine, "")
        End Function
        ''' <summary>
        ''' Builds one cell format per col node from its attributes and from its txt, xls and pdf
        ''' children, then adds a copy under the node's id and titulo.
        ''' </summary>
        Private Sub leerVistaXML(ByRef vista As System.Xml.XmlNode, ByRef v As zView)
            Dim col As System.Xml.XmlNode
            Dim txt As System.Xml.XmlNode

            Dim colNodes As System.Xml.XmlNodeList
            Dim xID As String = ""
            Dim xKey As String = ""

            Dim Prop As zProp.zCel

            ' Any exception ends the read silently; columns added before the failure stay in v.
            Try
                colNodes = vista.SelectNodes("col")
                For Each col In colNodes
                    buscarTemplate(col)
                    xID = latt(col, "id")
                    Prop = New zProp.zCel
                    xKey = latt(col, "titulo")
                    Prop._Mostrar = ToBool(latt(col, "mostrar"))
                    Prop._Formato = latt(col, "formato")

                    Prop._Aling = ToType(latt(col, "alin"), Prop._Aling)
                    Prop._Decimales = ToType(latt(col, "decimal"), Prop._Decimales)


                    ' Reusing colNodes here doesn't disturb the outer loop, since For Each kept
                    ' the list it started with.
                    colNodes = col.SelectNodes("txt")
                    For Each txt In colNodes
                        buscarTemplate(txt)

                        Prop._TXT.Ancho = ToType(ldat(txt, "ancho"), Prop._TXT.Ancho)
                        Prop._TXT.Margender = ToType(ldat(txt, "margender"), Prop._TXT.Margender)
                        Prop._TXT.Margenizq = ToType(ldat(txt, "margenizq"), Prop._TXT.Margenizq)
                        Prop._TXT.Puntossus = ToBool(ldat(txt, "puntossus"))
                        Prop._TXT.SeparadorColumna = ToBool(ldat(txt, "separadorcol"))

                    Next
                    colNodes = col.SelectNodes("xls")
                    For Each txt In colNodes
                        buscarTemplate(txt)

                        ' Numeric settings are assigned only when present, so an absent element
                        ' keeps the existing value.
                        If ldat(txt, "ancho") <> "" Then Prop._XLS.AnchoPixel = Convert.ToDouble(ldat(txt, "ancho"))
                        If ldat(txt, "grosorlinea") <> "" Then Prop._XLS.GrosorLinea = Convert.ToDouble(ldat(txt, "grosorlinea"))
                        Prop._XLS.Expandir = ToBool(ldat(txt, "expandir"))
                        Prop._XLS.ColorInterior = ToType(ldat(txt, "colorinterior"), Prop._XLS.ColorInterior)
                        Prop._XLS.EstiloLinea = ToType(ldat(txt, "estilolinea"), Prop._XLS.EstiloLinea)
                        Prop._XLS.ColorLinea = ToType(ldat(txt, "colorlinea"), Prop._XLS.ColorLinea)

                        leerFormatoLinXml(txt, "bordesup", Prop)
                        leerFormatoLinXml(txt, "bordeinf", Prop)
                        leerFormatoLinXml(txt, "bordeizq", Prop)
                        leerFormatoLinXml(txt, "bordeder", Prop)

                        leerFormatoTextoXml(txt, "texto", Prop._XLS.texto)
                    Next
                    colNodes = col.SelectNodes("pdf")
                    For Each txt In colNodes
                        buscarTemplate(txt)
                        If ldat(txt, "ancho") <> "" Then Prop._PDF.Ancho = Convert.ToDouble(ldat(txt, "ancho"))
                        If ldat(txt, "margender") <> "" Then Prop._PDF.MargenDer = Convert.ToDouble(ldat(txt, "margender"))
                        If ldat(txt, "margenizq") <> "" Then Prop._PDF.MargenIzq = Convert.ToDouble(ldat(txt, "margenizq"))
                        Prop._PDF.PuntosSuspensivos = ToBool(ldat(txt, "puntossuspensivos"))
                        Prop._PDF.LinHIzq = ToBool(ldat(txt, "linhizq"))
                        Prop._PDF.LinHDer = ToBool(ldat(txt, "linhder"))

                        leerFormatoTextoXml(txt, "texto", Prop._PDF.texto)
                        leerRectXml(txt, "rect", Prop._PDF.Rect)


                    Next


                    ' A copy is stored, so the added column has its own format object.
                    v.Col.Add(xID, xKey, Prop.copyMe)

                Next

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Text of the child element named text; a missing child raises an exception that is
        ''' caught, giving "".
        ''' </summary>
        Private Function ldat(ByRef n As System.Xml.XmlNode, ByRef text As String) As String
            Try
                Return n.Item(text).InnerText

            Catch ex As Exception
                Return ""

            End Try

        End Function
        ''' <summary>
        ''' Value of the attribute named text, or "" when the attribute is missing.
        ''' </summary>
        Private Function latt(ByRef n As System.Xml.XmlNode, ByRef text As String) As String
            Try
                Return n.Attributes.GetNamedItem(text).Value

            Catch ex As Exception
                Return ""

            End Try

        End Function
        Private Sub leerFormatoLinXml(ByRef n As System.Xml.XmlNode, ByRef nodo As String, ByRef xC As zProp.zCel)

            Dim n2 As System.Xml.XmlNode = n.SelectNodes(nodo).Item(0)

            If Not IsNothing(n2) Then

                xC._XLS.BordeSup.color = ToType(ldat(n2, "color"), xC._XLS.BordeSup.color)
                xC._XLS.BordeSup.estilo = ToType(ldat(n2, "estilo"), xC._XLS.BordeSup.estilo)
                xC._XLS.BordeSup.grosor = ToType(ldat(n2, "grosor"), xC._XLS.BordeSup.grosor)

            End If

        End Sub
        ''' <summary>
        ''' Every matching node is applied in order, so a later node overrides earlier values; one
        ''' color value feeds both the XLS and PDF colors.
        ''' </summary>
        Private Sub leerFormatoTextoXml(ByRef n As System.Xml.XmlNode, ByRef nodo As String, ByRef xF As zProp.zCel.zFormatoTexto)
            Dim col As System.Xml.XmlNode
            Dim colNodes As System.Xml.XmlNodeList
            colNodes = n.SelectNodes(nodo)
            For Each col In colNodes

                If ldat(col, "fuente") <> "" Then xF.fuente = ldat(col, "fuente")
                If ldat(col, "tamano") <> "" Then xF.tamano = Convert.ToDouble(ldat(col, "tamano"))
                xF.alineacion = ToType(ldat(col, "alin"), xF.alineacion)
                xF.estilo = ToType(ldat(col, "estilo"), xF.estilo)
                xF.colorXLS = ToType(ldat(col, "color"), xF.colorXLS)
                xF.colorPDF = ToType(ldat(col, "color"), xF.colorPDF)
            Next
        End Sub
        ''' <summary>
        ''' Only the first matching node is read; each absent value leaves the rectangle's field
        ''' unchanged.
        ''' </summary>
        Private Sub leerRectXml(ByRef n As System.Xml.XmlNode, ByRef nodo As String, ByRef xR As zToPdf.Rect)

            Dim n2 As System.Xml.XmlNode = n.SelectNodes(nodo).Item(0)

            If Not IsNothing(n2) Then
                xR.ColorBorde = ToType(ldat(n2, "colorborde"), xR.ColorBorde)
                xR.ColorInterior = ToType(ldat(n2, "colorinterior"), xR.ColorInterior)
                If ldat(n2, "grosor") <> "" Then xR.Grosor = Convert.ToDouble(ldat(n2, "grosor"))
                If ldat(n2, "x") <> "" Then xR.x = Convert.ToDouble(ldat(n2, "x"))
                If ldat(n2, "y") <> "" Then xR.y = Convert.ToDouble(ldat(n2, "y"))
                If ldat(n2, "ancho") <> "" Then xR.Ancho = Convert.ToDouble(ldat(n2, "ancho"))
                If ldat(n2, "alto") <> "" Then xR.Alto = Convert.ToDouble(ldat(n2, "alto"))
            End If

        End Sub
        ''' <summary>
        ''' If the file is missing, nothing is read and Xml keeps its current value.
        ''' </summary>
        Private Sub leerXML(ByVal xPath As String)
            Try
                If File.Exists(xPath) Then
                    ' Set before loading; the Catch puts it back to False if loading or parsing
                    ' fails.
                    Me.Xml = True
                    Dim myDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
                    myDoc.Load(xPath)

                    ' "/vistas" matches only the root element, so this list holds at most one
                    ' node.
                    Dim vistas As System.Xml.XmlNodeList = myDoc.SelectNodes("/vistas")
                    Dim elem As System.Xml.XmlNode

                    ' Fresh root that receives all views read from this file, replacing any
                    ' earlier one.
                    vMXML = New zView(Nothing, Nothing, "")

                    For Each elem In vistas
                        If elem.SelectNodes("templates").Count > 0 Then
                            ' Templates are taken once, from the first match, before the views are
                            ' read.
                            templatesXML = elem.SelectNodes("templates").Item(0).SelectNodes("template")
                            Exit For
                        End If
                    Next

                    For Each elem In vistas
                        leerVistaAnidada(elem, vMXML, False)
                    Next
                End If

            Catch ex As Exception
                Xml = False
            End Try


        End Sub

    End Class

End Module
