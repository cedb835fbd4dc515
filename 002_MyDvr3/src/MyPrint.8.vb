' Builds PDF output and loads a PDF layout description from XML. zToPdf prints a buffered row of
' text, image and vertical-rule entries: it first measures the tallest entry, then checks the
' page, draws every entry and records the row height. zToPDFCom, whose parameters are marshalled
' for COM callers, copies the pages of several PDFs into one document and stamps a template PDF
' beneath each page. zMascXml reads templates, formulas and nested views, sections, columns,
' fields, rects, fixed texts and images into the DataTable v, which is keyed by src. While each
' element is created and filled, the ids of the nodes being read sit on the stack e. Data is later
' attached to those elements, tagged with the current flow number.
#Region " Imports "

Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Collections
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices
Imports ParserTool
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

#End Region

Partial Public Module MyPrint


#Region "< TO PDF >"

    Partial Public Class zToPdf


        ''' <summary>
        ''' Draws a vertical rule from the current cy down to cy+Alto+0.1, with coordinates passed
        ''' through toPoint; an Alto of 0 draws nothing. An x of -1 uses the current cx; any other x
        ''' is measured from the left margin, so x=2 with Margen.Izq=1.5 draws at 3.5. The colorPDF
        ''' value is cast straight to KnownColor, so its numbers must match that enumeration.
        ''' </summary>
        Private Sub DrawLineVLin(ByVal xCol As MyEnums.colorPDF, ByVal grosorLinea As Double, Optional ByVal Alto As Double = 0, Optional ByVal x As Double = -1, Optional ByVal salto As Boolean = False)
            If Alto <> 0 Then
                Dim color As KnownColor
                Dim pen As New XPen(New XColor)
                pen.Width = grosorLinea
                color = CType(xCol, KnownColor)
                pen.Color = XColor.FromKnownColor(color)

                If salto Then
                    addSalto(grosorLinea)
                End If

                Dim xPos As Double = CDbl(IIf(x = -1, cx, x + Margen.Izq))
                MyGfx.DrawLine(pen, toPoint(xPos), toPoint(cy), toPoint(xPos), toPoint(cy + Alto + 0.1))

                If salto Then
                    addSalto(0)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Prints the line buffered by addToLine once the page has room for its tallest entry, records
        ''' that height for addSalto, then empties the buffer; salto moves down after it by InterLin.
        ''' </summary>
        Public Sub impLine(ByVal salto As Boolean, ByVal InterLin As Double)
            ' The first pass only measures. Text entries carry a WordsProp with their font in slot
            ' 2, image entries carry the file path as a String, and any other first slot is a rule
            ' colour with its height in slot 3. MyFont is set before AltoTxt so each text is
            ' measured in its own font. For example, text 12 high, an image 30 high and a rule 20
            ' high give an xAlto of 30.
            Dim xAlto As Double = 0
            For i As Integer = 0 To IL - 1
                Dim xDato As Object() = Line(i)
                If TypeOf xDato(0) Is WordsProp Then
                    MyFont = xDato(2)
                    xAlto = Math.Max(xAlto, AltoTxt(CType(xDato(0), WordsProp).Text))
                ElseIf TypeOf xDato(0) Is String Then
                    xAlto = Math.Max(xAlto, AltoImg(xDato(0), Nothing, xDato(2)))
                Else
                    xAlto = Math.Max(xAlto, CDbl(xDato(3)))
                End If
            Next
            ' The page check runs once, with the tallest height, before anything is drawn, so the
            ' whole row is placed on one page.
            ComprobarPag(xAlto)
            ' The second pass draws the entries in buffer order. Rule slots are colour (0), x (1),
            ' width (2) and height (3), reordered here to fit DrawLineVLin's parameters.
            For i As Integer = 0 To IL - 1
                Dim xDato As Object() = Line(i)
                If TypeOf xDato(0) Is WordsProp Then
                    addText(xDato(0), xDato(1), -1, xDato(2))
                ElseIf TypeOf xDato(0) Is String Then
                    addImg(CStr(xDato(0)), CDbl(xDato(1)), -1, CInt(xDato(2)))
                Else
                    DrawLineVLin(xDato(0), xDato(2), xDato(3), xDato(1))
                End If
            Next
            ' ReDim Line(0) still leaves one empty slot; IL is the count the loops rely on, so it
            ' must be reset together with the buffer.
            ReDim Line(0)
            IL = 0
            ' Each printed row appends its height to AnchosLin, so the array grows by one element
            ' per impLine call.
            ReDim Preserve AnchosLin(UBound(AnchosLin) + 1)
            AnchosLin.SetValue(xAlto, UBound(AnchosLin))
            If salto Then addSalto(InterLin)
        End Sub


        ''' <summary>
        ''' The properties below only store or return private settings such as unit, page size,
        ''' filter, title and the company-data and logo flags; setting them draws nothing.
        ''' </summary>
        Public WriteOnly Property unidad As MyEnums.Uni
            Set(ByVal value As MyEnums.Uni)
                Uni = value
            End Set
        End Property

        Public Property tamano As MyEnums.PaginaPDF
            Get
                Return Size
            End Get
            Set(ByVal value As MyEnums.PaginaPDF)
                Size = value
            End Set
        End Property

        Public Property mfiltro As MyEnums.tFiltro
            Get
                Return Filtro
            End Get
            Set(ByVal value As MyEnums.tFiltro)
                Filtro = value
            End Set
        End Property

        Default Public Property Titulo(ByVal t As String) As String
            Get
                Return xTitulo
            End Get
            Set(ByVal value As String)
                xTitulo = value
            End Set
        End Property

        Public Property DatEmpresa As Boolean
            Get
                Return DatosEmpresa
            End Get
            Set(ByVal value As Boolean)
                DatosEmpresa = value
            End Set
        End Property

        Public Property Logo As Boolean
            Get
                Return LogoEmpresa
            End Get
            Set(ByVal value As Boolean)
                LogoEmpresa = value
            End Set
        End Property


        ''' <summary>
        ''' Izq is added to explicit x positions, as DrawLineVLin does for rules.
        ''' </summary>
        Public Structure Margenes
            Public Izq As Double
            Public Der As Double
            Public Sup As Double
            Public Inf As Double
        End Structure

        Public Structure Rect
            Public ColorBorde As MyEnums.colorPDF
            Public ColorInterior As MyEnums.colorPDF
            Public Grosor As Double
            Public x As Double
            Public y As Double
            Public Ancho As Double
            Public Alto As Double
        End Structure

        ''' <summary>
        ''' A text entry of the line buffer; impLine tells text entries apart from image paths and
        ''' rules by this type, and measures Text.
        ''' </summary>
        Public Structure WordsProp
            Public Text As String
            Public Ancho As Double
            Public Alin As MyEnums.alinParagrafo
            Public Color As MyEnums.colorPDF
            Public MostrarRect As Boolean
            Public Rect As Rect
            Public Margen As Margenes
        End Structure

    End Class


    Public Class zToPDFCom

        ''' <summary>
        ''' Scratch XUnit reused by every Cm2Point call.
        ''' </summary>
        Dim u As XUnit


        ''' <summary>
        ''' Each input page is stamped with the first page-form of plantilla. pos is optional and
        ''' has the form "x:y:w:h" in centimetres.
        ''' </summary>
        Public Sub plantillaDocs(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef docs() As String, <MarshalAs(UnmanagedType.BStr)> plantilla As String, <MarshalAs(UnmanagedType.BStr)> ByRef PathSalida As String, Optional ByVal pos As String = "")

            Dim d As New PdfSharp.Pdf.PdfDocument
            Dim pagina As PdfPage
            Dim xGfx As XGraphics
            Dim Pd As PdfDocument
            Dim i As Double
            Dim j As Double
            Dim h As Boolean = False
            Dim x As Double
            Dim y As Double
            Dim w As Double
            Dim t As Double

            Dim aux() As String
            x = 0
            y = 0
            t = 0
            w = 0

            If pos <> "" Then
                aux = pos.Split(":")
                If aux.Length = 4 Then
                    x = Convert.ToDouble(aux(0))
                    y = Convert.ToDouble(aux(1))
                    w = Convert.ToDouble(aux(2))
                    t = Convert.ToDouble(aux(3))
                    h = (t > 0) Or (w > 0)
                End If
            End If

            ' Paths that do not exist are skipped without error. Each page of an existing file is
            ' imported, and its graphics are opened with Prepend so the template is drawn beneath
            ' the page's own content.
            For i = 0 To docs.Length - 1
                If System.IO.File.Exists(docs(i)) Then

                    Pd = PdfReader.Open(docs(i), PdfDocumentOpenMode.Import)

                    For j = 0 To Pd.PageCount - 1

                        pagina = d.AddPage(Pd.Pages(j))
                        xGfx = XGraphics.FromPdfPage(pagina, XGraphicsPdfPageOptions.Prepend)

                        If h = True Then

                            xGfx.DrawImage(PdfSharp.Drawing.XPdfForm.FromFile(plantilla), New XRect(Cm2Point(x), Cm2Point(y), Cm2Point(w), Cm2Point(t)))

                        Else
                            xGfx.DrawImage(PdfSharp.Drawing.XPdfForm.FromFile(plantilla), Cm2Point(x), Cm2Point(y))
                        End If


                    Next
                End If
            Next

            ' The merged document is written only when PathSalida does not already exist;
            ' otherwise nothing is saved and no error is raised.
            If Not System.IO.File.Exists(PathSalida) Then
                d.Save(PathSalida)
            End If

            d = Nothing
            Pd = Nothing

        End Sub


        ''' <summary>
        ''' Sets u in centimetres and reads it back in points (72/2.54 per cm), so 2 cm gives about
        ''' 56.69 points.
        ''' </summary>
        Private Function Cm2Point(ByVal val As Double) As Double
            u.Centimeter = val
            Return u.Point
        End Function


    End Class

#End Region


#Region "< MASC XML >"

    Partial Public Class zMascXml

#Region "TYPE"

        ''' <summary>
        ''' Template maps template ids to their stored inner XML; Formulas holds the formula texts,
        ''' and xNumForm is their count.
        ''' </summary>
        Private Template As IdXml
        Private Formulas() As String

#End Region

#Region "< VARS >"

        ''' <summary>
        ''' xNumFlujo is the flow number stamped on each data item by aDatTo; fdf advances it.
        ''' </summary>
        Private xNumForm As Int16 = 0
        Private xNumFlujo As Int16 = 0


#End Region


        ''' <summary>
        ''' m holds the loaded XML document, v the element table, and e the ids of the nodes
        ''' currently being loaded.
        ''' </summary>
        Dim m As Xml.XmlDocument
        Dim v As DataTable
        Private e As New Stack(Of String)

        ''' <summary>
        ''' Rows have x, y, src and dat; PreparaEMI must run before newEmi adds to it.
        ''' </summary>
        Dim emi As DataTable

        Public Sub New()
            PreraraVistas()
        End Sub

#Region "< PREPARITOS >"
        ''' <summary>
        ''' src is the primary key, so each src value holds one element, and id numbers the rows in
        ''' insertion order. CargaXml calls this again so that a reload starts from an empty table.
        ''' </summary>
        Private Sub PreraraVistas()
            v = New DataTable

            Dim col As DataColumn

            col = newCol("src", "System.String")
            v.Columns.Add(col)
            v.PrimaryKey = {col}

            col = newCol("obj", "System.Object")
            v.Columns.Add(col)

            col = newCol("tipo", "System.String")
            v.Columns.Add(col)

            col = newCol("level", "System.Int16")
            v.Columns.Add(col)

            col = newCol("id", "System.Int32")
            v.Columns.Add(col)
            col.AutoIncrement = True
        End Sub

        Private Sub PreparaEMI()

            emi = New DataTable

            Dim col As DataColumn

            col = newCol("x", "System.Double")
            emi.Columns.Add(col)

            col = newCol("y", "System.Double")
            emi.Columns.Add(col)

            col = newCol("src", "System.String")
            emi.Columns.Add(col)

            col = newCol("dat", "System.String")
            emi.Columns.Add(col)

        End Sub

        ''' <summary>
        ''' tipo must be a full type name such as "System.Double" for Type.GetType to resolve it.
        ''' </summary>
        Private Function newCol(name As String, tipo As String) As DataColumn
            Dim c As New DataColumn
            c.ColumnName = name
            c.DataType = Type.GetType(tipo)
            Return c
        End Function


        Private Sub newEmi(x As Double, y As Double, src As String, dat As String)
            Dim r As DataRow

            ' Rows.Add() with no values appends a row of defaults, and the cells are filled after
            ' it is already in the table.
            r = emi.Rows.Add()
            r.Item("x") = x
            r.Item("y") = y
            r.Item("src") = src
            r.Item("dat") = dat

        End Sub

#End Region

#Region "< CARGA XML >"
        ''' <summary>
        ''' Order matters: templates must be stored before views are read, because each element
        ''' splices template XML into itself by id. Formulas are read next and views last; a missing
        ''' file raises the exception instead of loading.
        ''' </summary>
        Public Sub CargaXml(path As String)
            If System.IO.File.Exists(path) Then
                m = New Xml.XmlDocument
                PreraraVistas()

                m.Load(path)

                CargaTemplate()
                CargaFormulas()
                CargaVistas()

            Else
                Throw LanzarExcepcion("EL FICHERO NO EXISTE")
            End If

        End Sub

        ''' <summary>
        ''' Clears earlier templates, then stores each /vistas/templates/template under its id
        ''' attribute with its inner XML as the text.
        ''' </summary>
        Private Sub CargaTemplate()
            Dim nodes As Xml.XmlNodeList
            Dim n As Xml.XmlNode
            nodes = m.SelectNodes("/vistas/templates/template")

            Template.cleartags()
            For Each n In nodes
                Template.addid(latt(n, "id"), n.InnerXml)
            Next

        End Sub

        ''' <summary>
        ''' If there are no formula nodes, xNumForm stays 0 and Formulas keeps whatever it held
        ''' before.
        ''' </summary>
        Private Sub CargaFormulas()
            Dim nodes As Xml.XmlNodeList
            Dim n As Xml.XmlNode
            nodes = m.SelectNodes("/vistas/formulas/formula")
            xNumForm = 0

            For Each n In nodes
                ReDim Preserve Formulas(xNumForm)

                Formulas(xNumForm) = n.InnerText.ToString

                xNumForm = xNumForm + 1
            Next
        End Sub

        ''' <summary>
        ''' Each view id stays on e while the view and everything inside it are loaded, so the stack
        ''' mirrors the path of the node being read. An id containing a dot makes aVista throw.
        ''' </summary>
        Private Sub CargaVistas()
            Dim nodes As Xml.XmlNodeList
            Dim n As Xml.XmlNode
            Dim vis As eVista
            nodes = m.SelectNodes("/vistas/vista")

            e.Clear()

            For Each n In nodes

                e.Push(latt(n, "id"))

                vis = aVista(latt(n, "id"))

                CargaVista(n, vis)
                e.Pop()
            Next

            e.Clear()
        End Sub

        ''' <summary>
        ''' The view's sections are loaded first, then its title, rect flag and position.
        ''' </summary>
        Private Sub CargaVista(ByRef n As Xml.XmlNode, ByVal vis As eVista)
            Dim nodes As Xml.XmlNodeList
            Dim n2 As Xml.XmlNode

            Dim xseccion As eSecc

            nodes = n.SelectNodes("seccion")


            For Each n2 In nodes
                e.Push(latt(n2, "id"))
                xseccion = aSeccion("")
                CargaSeccion(n2, xseccion)
                e.Pop()
            Next

            vis.Titulo = latt(n, "titulo")
            vis._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)

            CargaPos(n, vis._Pos)

        End Sub

        ''' <summary>
        ''' Template children are spliced in first so that the elements they add are found by the
        ''' SelectNodes calls below. Children then load in a fixed order: nested sections
        ''' recursively, columns, fields, rects, fixed texts and images. The loader creates each one
        ''' with an empty space while its id is on e.
        ''' </summary>
        Private Sub CargaSeccion(ByRef n As Xml.XmlNode, ByRef s As eSecc)
            Dim nodes As Xml.XmlNodeList
            Dim n2 As Xml.XmlNode
            Dim xsecc As eSecc
            Dim xcampo As eCampo
            Dim xColumn As eColumna

            CargaTemplate(n)


            nodes = n.SelectNodes("seccion")

            For Each n2 In nodes

                e.Push(latt(n2, "id"))
                xsecc = aSeccion("")
                CargaSeccion(n2, xsecc)
                e.Pop()
            Next

            nodes = n.SelectNodes("columna")

            For Each n2 In nodes
                e.Push(latt(n2, "id"))
                xColumn = aCols("")
                CargaCol(n2, xColumn)
                e.Pop()
            Next

            nodes = n.SelectNodes("campo")

            For Each n2 In nodes

                e.Push(latt(n2, "id"))
                xcampo = aCampo("")
                CargaCampo(n2, xcampo)
                e.Pop()
            Next

            Dim xRect As eRect
            nodes = n.SelectNodes("rect")
            For Each n2 In nodes

                e.Push(latt(n2, "id"))
                xRect = aRect("")
                CargaRect(n2, xRect)
                e.Pop()
            Next

            Dim xFijo As eFijo
            nodes = n.SelectNodes("fijo")
            For Each n2 In nodes
                e.Push(latt(n2, "id"))
                xFijo = aFijo("")
                CargaFijo(n2, xFijo)
                e.Pop()
            Next

            Dim xImg As eImg
            nodes = n.SelectNodes("img")

            For Each n2 In nodes
                e.Push(latt(n2, "id"))
                xImg = aImg("")
                CargaImg(n2, xImg)
                e.Pop()
            Next


            CargaPos(n, s._Pos)

            s._Min = Convert.ToDouble(latt(n, "min"))
            s._Max = Convert.ToDouble(latt(n, "max"))
            ' A section is shown unless it has a mostrar child element with text; orden, agrup and
            ' formula are read from child element texts.
            s._Mostrar = (ldat(n, "mostrar") = "")
            s._Orden = ldat(n, "orden")
            s._Agrup = ldat(n, "agrup")
            s._Formula = ldat(n, "formula")
            s._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)

        End Sub

        Private Sub CargaCol(ByRef n As Xml.XmlNode, ByRef c As eColumna)

            CargaTemplate(n)
            CargaPos(n, c._Pos)

            CargaTexto(n, c._TextoDato, "textodato")
            CargaTexto(n, c._TextoTitulo, "textotitulo")

            c._Titulo = latt(n, "titulo")
            ' Unlike sections and fields, columns (and likewise rects, fixed texts and images)
            ' need a mostrar child whose text CBool accepts, such as "True" or "1"; an absent
            ' child gives "" and CBool throws.
            c._Mostrar = CBool(ldat(n, "mostrar"))

            c._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)


        End Sub

        ''' <summary>
        ''' Appends the stored XML of each referenced template to n. For example,
        ''' &lt;campo&gt;&lt;template id="t1"/&gt;&lt;/campo&gt;, with t1 stored as a texto element,
        ''' gains a texto child that CargaTexto then reads. Setting InnerXml reparses all of n's
        ''' content, replacing its children with fresh copies.
        ''' </summary>
        Private Sub CargaTemplate(ByRef n As Xml.XmlNode)
            Dim nodes As Xml.XmlNodeList
            Dim n2 As Xml.XmlNode

            nodes = n.SelectNodes("template")
            Dim s As String

            For Each n2 In nodes
                s = Template.id(latt(n2, "id"))
                n.InnerXml += s
            Next

        End Sub

        Private Sub CargaCampo(ByRef n As Xml.XmlNode, ByRef c As eCampo)
            CargaTemplate(n)
            c._TextoAnterior = ldat(n, "txtant")
            c._TextoPosterior = ldat(n, "txtpos")
            c._Template = ldat(n, "template")
            c._Mostrar = ldat(n, "mostrar") = ""
            c._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)
            CargaTexto(n, c._Texto)
            CargaPos(n, c._Pos)

        End Sub

        ''' <summary>
        ''' When several nodes match, the last one wins; when none match, t is left unchanged.
        ''' tamano must be numeric.
        ''' </summary>
        Private Sub CargaTexto(ByRef n As Xml.XmlNode, ByRef t As FormatTexto, Optional ByVal NombreNodo As String = "texto")
            Dim nodes As Xml.XmlNodeList
            Dim n2 As Xml.XmlNode

            nodes = n.SelectNodes(NombreNodo)

            For Each n2 In nodes
                t._Tamano = Convert.ToDouble(ldat(n2, "tamano"))
                t._Fuente = ldat(n2, "font")
            Next

        End Sub

        ''' <summary>
        ''' Border colour and width come from the attributes c_b and g; the other values come from
        ''' child elements.
        ''' </summary>
        Private Sub CargaRect(ByRef n As Xml.XmlNode, ByRef r As eRect)
            CargaTemplate(n)
            CargaPos(n, r._Pos)

            r._ColorBorde = latt(n, "c_b")
            r._ColorInterior = ldat(n, "txtpos")
            r._Estilo = ldat(n, "template")
            r._Grosor = Convert.ToDouble(latt(n, "g"))
            r._Mostrar = CBool(ldat(n, "mostrar"))
        End Sub

        Private Sub CargaPos(ByRef n As Xml.XmlNode, ByRef p As Pos)

            p._x = Convert.ToDouble(latt(n, "x"))
            p._y = Convert.ToDouble(latt(n, "y"))
            p._h = Convert.ToDouble(latt(n, "h"))
            p._w = Convert.ToDouble(latt(n, "w"))

        End Sub

        Private Sub CargaFijo(ByRef n As Xml.XmlNode, ByRef fi As eFijo)
            CargaTemplate(n)
            fi._Mostrar = CBool(ldat(n, "mostrar"))
            fi._Txt = ldat(n, "txt")
            fi._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)

            CargaTexto(n, fi._Texto)
            CargaPos(n, fi._Pos)
        End Sub


        Private Sub CargaImg(ByRef n As Xml.XmlNode, ByRef i As eImg)

            CargaPos(n, i._Pos)
            CargaTexto(n, i._Texto)

            i._TextoAnterior = ldat(n, "txtant")
            i._TextoPosterior = ldat(n, "txtpos")
            i._Mostrar = CBool(ldat(n, "mostrar"))
            i._MostrarRect = cVt.ToBool(latt(n, "rect").ToString)

        End Sub
#End Region

#Region "< UTILIDADES XML >"


        ''' <summary>
        ''' Returns the text of the first child element with that name; any failure, such as the
        ''' child being absent, returns "" instead of throwing.
        ''' </summary>
        Private Function ldat(ByRef n As Xml.XmlNode, ByRef text As String) As String
            Try
                Return n.Item(text).InnerText
            Catch ex As Exception
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' Returns an attribute's value, or "" when the attribute is absent or the node has no
        ''' attribute collection.
        ''' </summary>
        Private Function latt(ByRef n As Xml.XmlNode, ByRef text As String) As String
            Try
                Return n.Attributes.GetNamedItem(text).Value
            Catch ex As Exception
                Return ""
            End Try

        End Function


        ''' <summary>
        ''' The public overloads take the space first; aDatTo takes the data first and the space
        ''' second.
        ''' </summary>
        Public Sub aDat(ByVal src As String, ByVal dat As String)
            aDatTo(dat, src)
        End Sub


        Public Sub aDat(ByVal src As String, dataTable As DataTable)
            aDatTo(dataTable, src)
        End Sub


        ''' <summary>
        ''' Without a space, the target is whatever EspacioActual resolves for "".
        ''' </summary>
        Public Sub aDat(dataTable As DataTable)
            aDatTo(dataTable)
        End Sub


        ''' <summary>
        ''' The space is resolved by EspacioActual and looked up by key in v; if no element has that
        ''' key, the data is dropped silently. A failed cast, an element that is not a data entry,
        ''' or a failure in _dats.Add all surface as the same exception, because the Catch rethrows
        ''' with that message. Each item is stored with the current xNumFlujo.
        ''' </summary>
        Private Sub aDatTo(dat As Object, Optional Espacio As String = "")
            Dim r As DataRow
            Dim xEspacio As String = EspacioActual(Espacio)

            r = v.Rows.Find(xEspacio)

            If Not IsNothing(r) Then
                Try
                    Dim d As eBase = DirectCast(r("obj"), eBase)
                    If Not d.EntradaDatos Then
                        Throw LanzarExcepcion("EL ESPACIO [" & xEspacio & "] NO ES ENTRADA DE DATOS")
                    End If
                    d._dats.Add(dat, xNumFlujo)
                Catch ex As Exception
                    Throw LanzarExcepcion("EL ESPACIO [" & xEspacio & "] NO ES ENTRADA DE DATOS")
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Starts a new data flow, so data added after this call carries the next number; going
        ''' past 32767 overflows the Int16.
        ''' </summary>
        Public Sub fdf()
            xNumFlujo = xNumFlujo + 1
        End Sub

#End Region

#Region "< ADD ELEMENTO >"
        ''' <summary>
        ''' A view id must be a single segment, because dots separate the levels of a space path.
        ''' </summary>
        Public Function aVista(EspacioVista As String) As eVista
            If EspacioVista.Contains(".") Then
                Throw LanzarExcepcion("LA VISTA TIENE QUE SER EL ESPACIO INICIAL. EL ID DE LA VISTA NO PUEDE ESTAR FORMADO DE PUNTOS")
            End If


            Return addIfNotExists(EspacioVista, 0, GetType(eVista))
        End Function


        ''' <summary>
        ''' The loader always calls these element builders with an empty space while the element's
        ''' id is on e.
        ''' </summary>
        Public Function aSeccion(EspacioSeccion As String) As eSecc
            Return addElement(EspacioSeccion, GetType(eSecc))
        End Function


        Public Function aRect(EspacioRect As String) As eRect
            Return addElement(EspacioRect, GetType(eRect))
        End Function

        Public Function aCampo(EspacioCampo As String) As eCampo
            Return addElement(EspacioCampo, GetType(eCampo))
        End Function

        Public Function aImg(ByVal EspacioCampo As String) As eImg
            Return addElement(EspacioCampo, GetType(eImg))
        End Function

#End Region


    End Class


#End Region


End Module
