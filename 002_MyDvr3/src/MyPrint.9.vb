' Builds a tree of print elements addressed by dotted paths and turns it into a PDF. addElement
' and addIfNotExists register vistas, sections and leaf elements in the table v under their full
' path. A stack e of path parts, handled by iniEspacio, finEspacio and EspacioActual, prefixes
' every path. Imprimir runs a fixed order: PreparaEMI, PreparaVistas, ProcesaVistas, ImprimirEmi.
' Preparation fills each section's DataTable from its children's values and totals CountReg;
' processing walks the same tree placing values at x/y positions through newEmi; ImprimirEmi draws
' the emitted rows page by page. ProArg carries the shared counters and position through these
' passes.
Imports MyDvr3.MyEnums
Partial Public Module MyPrint
    Partial Public Class zMascXml

        ''' <summary>
        ''' Type tags written to eBase.Tipo and to the tipo column of v; the Select filters in the
        ''' Prepara and Procesa methods match on these strings, so changing one changes which rows
        ''' they find.
        ''' </summary>
        Private Class ele
            Public Shared Col As String = "col"
            Public Shared Campo As String = "camp"
            Public Shared Rect As String = "rect"
            Public Shared Fijo As String = "fij"
            Public Shared Img As String = "img"

            Public Shared Secc As String = "secc"
            Public Shared Vista As String = "vis"
        End Class

        ''' <summary>
        ''' Counters and cursor shared by reference across the Prepara and Procesa passes; CountReg
        ''' is totalled during preparation and caps ActualReg during processing.
        ''' </summary>
        Public Class ProArg
            Public CountReg As Integer = 0
            Public ActualReg As Integer = 0
            Public ActualVista As Int16 = 0
            Public ActualSecc As Int16 = 0
            ''' <summary>
            ''' ActualX and ActualY are Int16, so the Double positions assigned to them are rounded
            ''' to whole numbers.
            ''' </summary>
            Public ActualX As Int16 = 0
            Public ActualY As Int16 = 0
            Public ActualNumFlujo = 0
        End Class

        ''' <summary>
        ''' Position and size of an element; addPos and subPos shift only _x and _y, leaving _h and
        ''' _w unchanged.
        ''' </summary>
        Public Class Pos
            Public _x As Double = 0
            Public _y As Double = 0
            Public _h As Double = 0
            Public _w As Double = 0
            Public _rep As Char = "1"

            Public Sub addPos(ByVal add As Pos)
                _x += add._x
                _y += add._y
            End Sub
            Public Sub subPos(ByVal [sub] As Pos)
                _x -= [sub]._x
                _y -= [sub]._y
            End Sub
        End Class

        Public Class FormatTexto
            Public _Fuente As String
            Public _Aling As alin
            Public _Tamano As Double
            Public _Color As colorPDF
            Public _Estilo As EstiloPDF
        End Class


        ''' <summary>
        ''' Common state of every element kind; each subclass constructor sets Tipo from ele and
        ''' whether the element takes data (EntradaDatos).
        ''' </summary>
        Public Class eBase
            Public Id As String
            Public EntradaDatos As Boolean = False
            Public Tipo As String = ""
            Public _Mostrar As Boolean

            ''' <summary>
            ''' Values fed to this element; PreparaSecc reads them by row index to build the
            ''' section's table.
            ''' </summary>
            Public _dats As New ListaDat

            Public _Pos As New Pos
            Public _level As Short = 0 '0=vista, 1=secc, 2=secc de la secc
            Public _MostrarRect As Boolean = False

            ''' <summary>
            ''' MemberwiseClone gives a shallow copy: value fields such as eSecc._iDt become
            ''' independent, while reference fields like _dats, _Pos and _Dt stay shared with the
            ''' original.
            ''' </summary>
            Public Function copyMe() As Object
                Return Me.MemberwiseClone()
            End Function
        End Class

        Public Class eColumna
            Inherits eBase

            Public _Titulo As String
            Public _TextoTitulo As New FormatTexto
            Public _TextoDato As New FormatTexto

            Sub New()
                EntradaDatos = True
                Tipo = ele.Col
            End Sub
        End Class

        Public Class eCampo
            Inherits eBase

            Public _TextoAnterior As String
            Public _TextoPosterior As String
            Public _Texto As New FormatTexto
            Public _Template As String

            Public _Dec As decimales
            Public _FormatString As String
            Public _Condicion As String

            Sub New()
                EntradaDatos = True
                Tipo = ele.Campo
            End Sub
        End Class

        Public Class eRect
            Inherits eBase

            Public _ColorBorde As String
            Public _ColorInterior As String
            Public _Grosor As Double
            Public _Estilo As String

            Sub New()
                EntradaDatos = False
                Tipo = ele.Rect
            End Sub
        End Class

        Public Class eFijo
            Inherits eBase
            Public _Texto As New FormatTexto
            Public _Txt As String

            Sub New()
                EntradaDatos = False
                Tipo = ele.Fijo
            End Sub
        End Class

        Public Class eImg
            Inherits eBase

            Public _Src As String
            Public _TextoAnterior As String
            Public _TextoPosterior As String
            Public _Texto As New FormatTexto

            Sub New()
                Tipo = ele.Img
                EntradaDatos = True
            End Sub
        End Class

        Public Class eSecc
            Inherits eBase

            Public _Titulo As String = ""    'Nombre secc
            Public _Tipo As tipoSec
            Public _Orden As String = ""
            Public _Agrup As String = ""
            Public _Formula As String = ""
            Public _Templates As String = ""
            ''' <summary>
            ''' _Min and _Max bound the row counter of one ProcesaSecc call: rows are emitted while
            ''' the counter, starting at 0, is at least _Min and below _Max, so with the defaults of
            ''' 0 and 0 none are emitted.
            ''' </summary>
            Public _Min As Short = 0
            Public _Max As Short = 0

            ''' <summary>
            ''' Filled by PreparaSecc with one column per data-taking child, named by its full
            ''' dotted path, plus num_flujo.
            ''' </summary>
            Public _Dt As DataTable
            ''' <summary>
            ''' 1-based cursor into _Dt; ProcesaSecc reads row _iDt - 1 and stops once the cursor
            ''' passes Rows.Count.
            ''' </summary>
            Public _iDt As Integer = 1

            Sub New()
                EntradaDatos = True
                Tipo = ele.Secc
                _Dt = New DataTable
            End Sub
        End Class

        Public Class eVista
            Inherits eBase

            Public _Min As Short = 0
            Public _Max As Short = 0
            Public _Dt As DataTable
            Public Titulo As String

            Sub New()
                EntradaDatos = True
                Tipo = ele.Vista
            End Sub
        End Class

        ''' <summary>
        ''' Stores an element's values in a DataTable, together with the stream number (num_flujo)
        ''' of each value.
        ''' </summary>
        Public Class ListaDat
            Public d As New DataTable
            Public Count As Integer = 0

            Sub New()
                Dim colDat As DataColumn = newCol("dat", "System.Object")
                d.Columns.Add(colDat)
                Dim colFlujo As DataColumn = newCol("num_flujo", "System.Int16")
                d.Columns.Add(colFlujo)
            End Sub

            Public Sub Add(ByRef dat As Object, Optional ByVal NumFlujo As Int16 = 0)
                d.Rows.Add(dat, NumFlujo)
            End Sub

            ''' <summary>
            ''' Any failure, such as an index past the last row, yields an empty string instead of
            ''' an error.
            ''' </summary>
            Default Public ReadOnly Property Items(ByVal Index As Integer) As Object
                Get
                    Try
                        Return d.Rows(Index)("dat")
                    Catch ex As Exception
                        Return ""
                    End Try
                End Get
            End Property

            ''' <summary>
            ''' Returns the rows whose num_flujo equals the given number; an error is rethrown
            ''' carrying only its message.
            ''' </summary>
            Public Function SelNumFlu(ByVal NumFlujo As Int16) As DataRow()
                Try
                    Return d.Select("num_flujo=" & cVt.ToDB(NumFlujo), "num_flujo")
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            End Function

            Private Function newCol(ByVal name As String, ByVal tipo As String) As DataColumn
                Dim col As New DataColumn
                col.ColumnName = name
                col.DataType = System.Type.GetType(tipo)
                Return col
            End Function
        End Class

        ''' <summary>
        ''' aFijo and aCols register a fixed text or a column under the current space plus the given
        ''' path and return it; an element already stored at that path is returned as is.
        ''' </summary>
        Public Function aFijo(ByVal EspacioCampo As String) As eFijo
            Return addElement(EspacioCampo, GetType(eFijo))
        End Function
        Public Function aCols(ByVal EspacioSeccion As String) As eColumna
            Return addElement(EspacioSeccion, GetType(eColumna))
        End Function

        ''' <summary>
        ''' Looks up an element by full path through the primary key of v; returns Nothing when no
        ''' row matches.
        ''' </summary>
        Private Function oBase(ByVal src As String) As eBase
            Dim fila = v.Rows.Find(src)
            If Not IsNothing(fila) Then
                Return fila("obj")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Walks the path part by part, creating missing nodes: the first part becomes a vista
        ''' (level 0), the last becomes the requested type, and those in between become sections.
        ''' With an empty current space and path v1.s1.c1, this creates v1 as eVista at level 0,
        ''' v1.s1 as eSecc at level 1, and v1.s1.c1 as tipo at level 2. A one-part path takes the i
        ''' = 0 branch, so it yields a vista.
        ''' </summary>
        Private Function addElement(ByVal EspacioSeccion As String, ByRef tipo As Type) As Object
            Dim esp As String = EspacioActual(EspacioSeccion)
            Dim ar As String() = esp.Split(".")
            Dim o As Object
            If ar.Length > 0 Then
                Dim src As String = ""
                Dim i As Int16
                o = Nothing
                For i = 0 To ar.Length - 1
                    src &= ar(i) & "."
                    If i = 0 Then
                        o = addIfNotExists(src.TrimEnd("."), i, GetType(eVista))
                    ElseIf i = ar.Length - 1 Then
                        o = addIfNotExists(src.TrimEnd("."), i, tipo)
                    Else
                        o = addIfNotExists(src.TrimEnd("."), i, GetType(eSecc))
                    End If
                Next i
                Return o
            End If
            LanzarExcepcion("SRC NO ENCONTRADO [" & EspacioSeccion & "]")
            Return New Object
        End Function
        ''' <summary>
        ''' Maps a Type to a new instance by comparing type names; only the seven element classes
        ''' are recognized.
        ''' </summary>
        Private Function addElementTo(ByVal t As Type) As Object
            Select Case t.ToString
                Case GetType(eVista).ToString : Return New eVista
                Case GetType(eSecc).ToString : Return New eSecc
                Case GetType(eCampo).ToString : Return New eCampo
                Case GetType(eRect).ToString : Return New eRect
                Case GetType(eColumna).ToString : Return New eColumna
                Case GetType(eFijo).ToString : Return New eFijo
                Case GetType(eImg).ToString : Return New eImg
            End Select
            Return New Object
        End Function

        ''' <summary>
        ''' An existing row wins regardless of its type. A new object gets its Id from the last path
        ''' part and is stored with src, object, tag and level, the columns the Select filters use.
        ''' </summary>
        Private Function addIfNotExists(ByVal src As String, ByVal level As Int16, ByVal t As Type) As Object
            Dim fila = v.Rows.Find(src)
            If Not IsNothing(fila) Then Return fila("obj")
            Dim obj As eBase = addElementTo(t)
            obj.Id = Extremo(src)
            obj._level = level
            v.Rows.Add(src, obj, obj.Tipo, level)
            Return obj
        End Function

        ''' <summary>
        ''' Returns the last segment of a dotted path; for example, v1.s1.c1 gives c1.
        ''' </summary>
        Private Function Extremo(ByVal src As String) As String
            Dim ar As String() = src.Split(".")
            If ar.Length = 0 Then Throw LanzarExcepcion("SRC NO ENCONTRADO [" & src & "]")
            Return ar(ar.Length - 1)
        End Function
        ''' <summary>
        ''' Returns the second-to-last segment; for example, v1.s1.c1 gives s1, and a one-segment
        ''' path gives an empty string.
        ''' </summary>
        Private Function Parent(ByVal src As String) As String
            Dim ar As String() = src.Split(".")
            If ar.Length = 0 Then Throw LanzarExcepcion("SRC NO ENCONTRADO [" & src & "]")
            If (ar.Length - 2) >= 0 Then Return ar(ar.Length - 2)
            Return ""
        End Function

        ''' <summary>
        ''' Pushes each vista's Id so that EspacioActual inside PreparaVista returns that vista's
        ''' path, then pops it afterwards to keep the stack balanced.
        ''' </summary>
        Private Sub PreparaVistas(ByRef pa As ProArg)
            Dim filas() As DataRow = v.Select("tipo=" & cVt.ToDB(ele.Vista))
            Dim vista As eVista
            For i As Int16 = 0 To filas.Length - 1
                vista = filas(i)("obj")
                e.Push(vista.Id)
                PreparaVista(vista, pa)
                e.Pop()
            Next
        End Sub
        Private Sub PreparaVista(ByRef v As eVista, ByRef pa As ProArg)
            Dim vEsp As String = EspacioActual()
            ' LIKE 'path.%' combined with level = parent level + 1 keeps only direct child
            ' sections, not deeper descendants.
            Dim sql As String = "tipo=" & cVt.ToDB(ele.Secc) & " AND src LIKE " & cVt.ToDB(vEsp & ".%") & " AND NOT src = " & cVt.ToDB(vEsp) & " AND level=" & cVt.ToDB(v._level + 1)
            Dim filas() As DataRow = Me.v.Select(sql)
            Dim s As eSecc
            For i As Int16 = 0 To filas.Length - 1
                s = filas(i)("obj")
                e.Push(s.Id) 'ESPACIO
                PreparaSecc(s, pa)
                e.Pop()
            Next
        End Sub

        ''' <summary>
        ''' Prepares subsections first, depth first with each Id pushed, then builds this section's
        ''' table from its own fields, columns and images only; rects and fixed texts carry no
        ''' values and get no column.
        ''' </summary>
        Private Sub PreparaSecc(ByRef s As eSecc, ByRef pa As ProArg)
            Dim sEsp As String = EspacioActual()
            Dim sql_base As String = "src LIKE " & cVt.ToDB(sEsp & ".%") & " AND NOT src = " & cVt.ToDB(sEsp) & " AND level=" & cVt.ToDB(s._level + 1)
            Dim sql As String = sql_base & " AND tipo=" & cVt.ToDB(ele.Secc) 'Subsecc
            Dim filas() As DataRow = Me.v.Select(sql)
            For iSub As Int16 = 0 To filas.Length - 1
                Dim o As eSecc = filas(iSub)("obj")
                e.Push(o.Id)
                PreparaSecc(o, pa) 'DtCampos
                e.Pop()
            Next
            Dim ca As eBase
            sql = sql_base & " AND tipo IN (" & cVt.ToDB(ele.Campo) & "," & cVt.ToDB(ele.Col) & "," & cVt.ToDB(ele.Img) & ")" 'Campos, columnas e imagenes
            filas = Me.v.Select(sql, "id")
            Dim it As Int16
            For it = 0 To filas.Length - 1
                ca = filas(it)("obj")
                s._Dt.Columns.Add(newCol(EspacioActual(ca.Id), "System.Object"))
            Next
            s._Dt.Columns.Add(newCol("num_flujo", "System.Int16"))
            Dim temp As Boolean = True
            Dim i As Int16 = 0
            Dim fila As DataRow
            ' Adds rows until an index is reached where no field has a value. That last, empty row
            ' is removed. A field with fewer values than the others gets empty texts in its cells.
            While temp
                ' temp becomes True again only if some field has a value at index i. For example,
                ' with one field holding two values and another three, rows 0 to 2 are kept and
                ' row 3 is dropped, and the first field's cell in row 2 is an empty string.
                temp = False
                fila = s._Dt.Rows.Add()
                For xi As Int16 = 0 To filas.Length - 1
                    ca = filas(xi)("obj")
                    If ca._dats.d.Rows.Count > i Then
                        ' The row's num_flujo ends up taken from the last field that still has a
                        ' value at index i.
                        fila(EspacioActual(ca.Id)) = ca._dats.d.Rows(i)("dat")
                        fila("num_flujo") = ca._dats.d.Rows(i)("num_flujo")
                        temp = True
                    Else
                        fila(EspacioActual(ca.Id)) = ""
                    End If
                Next
                i += 1
                If Not temp Then fila.Delete()
            End While
            ' Adds Rows.Count, the number of rows ProcesaSecc's _iDt <= Rows.Count limit lets it print.
            pa.CountReg += s._Dt.Rows.Count
        End Sub
        ''' <summary>
        ''' Runs once per stream number, from 0 to xNumFlujo - 1, using the i-th vista row for
        ''' stream i. ActualVista counts vistas from 1 and drives the vertical offset in
        ''' ProcesaVista. The stack is cleared before and after, so paths start at the vista.
        ''' </summary>
        Private Sub ProcesaVistas(ByRef pa As ProArg)
            e.Clear()
            Dim filas() As DataRow = v.Select("tipo=" & cVt.ToDB(ele.Vista))
            Dim vista As eVista
            For i As Int16 = 0 To xNumFlujo - 1
                vista = filas(i)("obj")
                pa.ActualNumFlujo = i
                pa.ActualVista += 1
                e.Push(vista.Id)
                ProcesaVista(vista, pa)
                e.Pop()
            Next
            e.Clear()
        End Sub

        Private Sub ProcesaVista(ByRef v As eVista, ByRef pa As ProArg)
            Dim vEsp As String = EspacioActual()
            Dim sql As String = "tipo=" & cVt.ToDB(ele.Secc) & " AND src LIKE " & cVt.ToDB(vEsp & ".%") & " AND NOT src = " & cVt.ToDB(vEsp) & " AND level=" & cVt.ToDB(v._level + 1)
            Dim filas() As DataRow = Me.v.Select(sql)
            ' Vistas stack vertically: each earlier vista adds its height, and every vista, this
            ' one included, adds its y offset. With _h 10 and _y 2, the first vista sits at 2 and
            ' the second at 10 + 4 = 14.
            pa.ActualY = (v._Pos._h * (pa.ActualVista - 1)) + (v._Pos._y * pa.ActualVista)
            pa.ActualX = v._Pos._x
            Dim s As eSecc
            For i As Int16 = 0 To filas.Length - 1
                s = filas(i)("obj")
                e.Push(s.Id) 'ESPACIO
                pa.ActualSecc += 1
                ProcesaSecc(s, pa)
                e.Pop()
            Next
        End Sub

        ''' <summary>
        ''' Emits one section: an optional rect marker, then its subsections, then data rows up to
        ''' its limits. ActualY is raised by the section's y on entry and lowered by the same amount
        ''' on exit, so subsections are offset relative to their parent while siblings start from
        ''' the same base; ActualX is simply overwritten.
        ''' </summary>
        Private Sub ProcesaSecc(ByRef s As eSecc, ByRef pa As ProArg)
            Dim sEsp As String = EspacioActual()
            Dim sql_base As String = "src LIKE " & cVt.ToDB(sEsp & ".%") & " AND NOT src = " & cVt.ToDB(sEsp) & " AND level=" & cVt.ToDB(s._level + 1)
            Dim sql As String
            pa.ActualY += s._Pos._y
            pa.ActualX = s._Pos._x
            If s._MostrarRect Then
                ' The marker text rect makes ImprimirEmi draw a rectangle sized from this
                ' section's Pos instead of text.
                newEmi(pa.ActualX, pa.ActualY, sEsp, "rect")
            End If
            sql = sql_base & " AND tipo=" & cVt.ToDB(ele.Secc) 'Subsecc
            Dim filas() As DataRow = v.Select(sql)
            For i As Int16 = 0 To filas.Length - 1
                Dim o = CType(filas(i)("obj"), eSecc)
                e.Push(o.Id)
                pa.ActualSecc += 1
                ' A copy is passed, so the copy's own _iDt advances while the stored subsection's
                ' cursor stays put; its _Dt is still shared with the stored one.
                ProcesaSecc(o.copyMe, pa)
                e.Pop()
            Next
            Dim posY As Double = pa.ActualY
            Dim altoMax As Double = 0
            Dim esp As String = ""
            Dim iReg As Int16 = 0
            sql = sql_base & " AND tipo<>" & cVt.ToDB(ele.Secc) 'Campos
            filas = Me.v.Select(sql, "id")
            Dim posX As Double
            ' And evaluates every condition. The loop ends at the _Max limit, when the record
            ' total from PreparaVistas is reached, or when the section's table runs out.
            While iReg >= s._Min And iReg < s._Max And pa.ActualReg < pa.CountReg And s._iDt <= s._Dt.Rows.Count
                posX = pa.ActualX
                ' Children are laid out left to right: each adds its width to posX, and only
                ' data-taking ones emit their value from the current row, looked up by full path.
                For i As Int16 = 0 To filas.Length - 1
                    Dim o As eBase = CType(filas(i)("obj"), eBase)
                    esp = EspacioActual(o.Id)
                    If o.EntradaDatos Then 'ProcesaDato
                        newEmi(posX, posY, esp, s._Dt.Rows(s._iDt - 1)(esp))
                    End If
                    posX += o._Pos._w
                    ' altoMax is not reset between rows, so each row advances posY by the largest
                    ' height seen so far in this call.
                    altoMax = Math.Max(altoMax, o._Pos._h)
                Next
                s._iDt += 1
                pa.ActualReg += 1
                iReg += 1
                posY += altoMax
            End While
            pa.ActualY -= s._Pos._y
        End Sub
        Private Sub ProcesaPos(ByVal _pos As Pos, ByRef pa As ProArg)
        End Sub

        ''' <summary>
        ''' Emitted rows are drawn in stored order and pages are never revisited, so a row whose
        ''' band is lower than pag lands on the current page. For example, a row at y 31 falls in
        ''' band 1, so one page is added and the row is drawn at about 1.3.
        ''' </summary>
        Private Sub ImprimirEmi()
            System.IO.File.Delete("c:\pepe1.pdf")
            Dim pdf As New zToPdf(PaginaPDF.A4)
            pdf.unidad = Uni.cm
            pdf.InicializarDoc(2, 2, 2, 2)
            ' Pages are started until the page band of the item, Int(y / 29.7), is reached.
            Dim pag As Integer = 0
            For i As Int16 = 0 To emi.Rows.Count - 1
                While Int(emi.Rows(i)("y") / 29.7) > pag
                    pdf.InicializarDoc(2, 2, 2, 2)
                    pag += 1
                End While
                If emi.Rows(i)("dat").ToString = "rect" Then
                    ' The rectangle's size comes from the element registered at the emitted src.
                    Dim base = oBase(emi.Rows(i)("src"))
                    pdf.addRect(emi.Rows(i)("x"), emi.Rows(i)("y") Mod 29.7, base._Pos._h, base._Pos._w, colorPDF.Black, colorPDF.Transparent, 0.2)
                Else
                    Dim w As New zToPdf.WordsProp With {
                        .Text = emi.Rows(i)("dat")
                    }
                    pdf.addTextTo(w, emi.Rows(i)("x"), (emi.Rows(i)("y")) Mod 29.7)
                End If
            Next
            pdf.guardarPdf("c:\pepe1.pdf", True)
        End Sub

        ''' <summary>
        ''' iniEspacio and finEspacio push and pop one path part; calls must be paired so that later
        ''' addElement calls resolve under the intended prefix. finEspacio on an empty stack does
        ''' nothing.
        ''' </summary>
        Public Sub iniEspacio(ByVal Espacio As String)
            e.Push(Espacio)
        End Sub
        Public Sub finEspacio()
            If e.Count > 0 Then e.Pop()
        End Sub
        ''' <summary>
        ''' The stacked parts are reversed and joined with dots, then the trimmed Esp is appended if
        ''' given. For example, with v1 then s1 pushed and Esp c1, the result is v1.s1.c1; with an
        ''' empty stack, the result is just the trimmed Esp.
        ''' </summary>
        Private Function EspacioActual(Optional ByVal Esp As String = "") As String
            If e.Count > 0 Then
                Dim partes As String() = e.ToArray
                Array.Reverse(partes)
                If Esp <> "" Then
                    Return String.Join(".", partes) & "." & FormatEspacio(Esp)
                Else
                    Return String.Join(".", partes)
                End If
            End If
            Return FormatEspacio(Esp)
        End Function

        ''' <summary>
        ''' Strips leading and trailing dots only when the text contains a dot; for example, .v1.s1.
        ''' becomes v1.s1.
        ''' </summary>
        Private Function FormatEspacio(ByVal src As String) As String
            If src.Contains(".") Then
                src = src.TrimStart(".")
                src = src.TrimEnd(".")
            End If
            Return src
        End Function

        ''' <summary>
        ''' Only builds the exception; raising it is left to the caller's Throw.
        ''' </summary>
        Private Function LanzarExcepcion(ByVal msn As String) As Exception
            Return New Exception(msn)
        End Function

        ''' <summary>
        ''' Sorts the filtered source by FieldNames, which may carry Asc or Desc, so that equal
        ''' combinations sit together. It then keeps the first row of each run of equal values in a
        ''' new table holding just those fields.
        ''' </summary>
        Private Function SelectDistinct(ByRef SourceTable As DataTable,
              ByVal Filter() As String,
              ByVal FieldNames() As String) As DataTable
            Dim sFilter As String
            Dim lastValues() As Object
            Dim fields() As String = FieldNames.Clone
            If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then
                Throw New ArgumentNullException("FieldNames")
            End If
            ReDim lastValues(FieldNames.Length - 1)

            Dim newTable As New DataTable

            Dim i As Integer
            For i = 0 To fields.Length - 1
                ' Sort suffixes are removed for column lookup but kept in FieldNames for the
                ' Select sort.
                fields(i) = fields(i).Replace(" Asc", "") 'ordering removed
                fields(i) = fields(i).Replace(" Desc", "")
            Next
            For Each field As String In fields
                newTable.Columns.Add(field, SourceTable.Columns(field).DataType)
            Next
            sFilter = ""
            If Filter IsNot Nothing Then
                sFilter = String.Join(" AND ", Filter)
            End If

            For Each row As DataRow In SourceTable.Select(sFilter, String.Join(", ", FieldNames))
                If Not fieldValuesAreEqual(lastValues, row, fields) Then
                    newTable.Rows.Add(createRowClone(row, newTable.NewRow, fields))
                    setLastValues(lastValues, row, fields)
                End If
            Next
            Return newTable
        End Function

        Private Function fieldValuesAreEqual(ByVal lastValues As Object(), ByVal currentRow As DataRow, ByVal fieldNames() As String) As Boolean
            Dim areEqual As Boolean = True
            For i As Integer = 0 To fieldNames.Length - 1
                ' An unset slot counts as different, so the first row is always kept.
                If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                    areEqual = False
                    Exit For
                End If
            Next
            Return areEqual
        End Function

        Private Function createRowClone(ByVal sourceRow As DataRow, ByVal newRow As DataRow, ByVal fieldNames() As String) As DataRow
            Dim field As String
            For Each field In fieldNames
                newRow(field) = sourceRow(field)
            Next
            Return newRow
        End Function
        Private Sub setLastValues(ByVal lastValues As Object(), ByVal sourceRow As DataRow, ByVal fieldNames() As String)
            For i As Integer = 0 To fieldNames.Length - 1
                lastValues(i) = sourceRow(fieldNames(i))
            Next
        End Sub

        ''' <summary>
        ''' A new ProArg per call resets the counters, so each print starts from record 0 and vista
        ''' 1.
        ''' </summary>
        Public Sub Imprimir()
            Dim pa As New ProArg
            PreparaEMI()
            PreparaVistas(pa)
            ProcesaVistas(pa)
            ImprimirEmi()
        End Sub
    End Class
End Module
