' Holds a report view that collects column definitions, data rows, nested views, filters, a title
' and PDF notes, and sends them to PDF, TXT, XLS or XML output through ImpViewLanzar. Each
' collection is an Object array paired with a counter: the add methods grow the array with ReDim
' Preserve, write at the counter's index and then advance it. Columns are found by key through
' BuscKeyCol, and heredaCol, cambiarCol, Col and PrintDT all depend on it. Before an export,
' IniciaDatosProg walks the nested views to set the progress totals in ev, and the LanzarEvento
' methods report from that shared state.
Imports MyDvr3.MyEnums
Imports MyDvr3.Utiles
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.Mail
Imports System.Drawing
Imports System.IO.Compression
Imports System.Xml
Imports GoogleTranslateAPI.GoogleTranslateLibrary
Partial Public Module MyPrint
    Friend f As New cVt
    Partial Public Class zView

#Region "Variables PKE"
        ''' <summary>
        ''' Collection arrays start with one empty slot, and the counters below say how many slots
        ''' are filled. After the first add, the array length matches its counter. xCols holds zCol
        ''' and tSimbol entries, and xDatos holds zRow, zView and tSimbol entries.
        ''' </summary>
        Private xCols As Object() = New Object(0) {}
        Private xDatos As Object() = New Object(0) {}
        Private xFiltro As Object() = New Object(0) {}
        Private xFiltroOld As Object() = New Object(0) {}
        Private xNotas As Object() = New Object(0) {}
        Private xTitulo As String = ""
        Private xTituloEstilo As zProp.zCel.tStilo

        Private xTituloTamano As Integer

        Private xVistaP As New zProp.zVista
        Private xConfigP As New zProp.zConfigP
        Private xPropLis As Object() = New Object(0) {}
        ''' <summary>
        ''' These are the fill counters for xCols, xDatos, xFiltro and xFiltroOld, xNotas, plus
        ''' xContCol, which counts only the columns made through Col. Each also serves as the index
        ''' of the next write.
        ''' </summary>
        Private xIC As Integer = 0, xID As Integer = 0, xIF As Integer = 0, xIFO As Integer = 0, xN As Integer = 0, xIP As Integer = 0, xContCol As Integer = 0

        Public Event onProgress(ByVal progress As tEventoProgress)
        Public Event onIniProgress(ByVal progress As tEventoProgress)
        Public Event onFinProgress(ByVal progress As tEventoProgress)
        ''' <summary>
        ''' Progress state shared by all the LanzarEvento methods. IniciaDatosProg sets its totals,
        ''' and LanzarEvento advances ActReg.
        ''' </summary>
        Private ev As tEventoProgress
        Private templatesXML As XmlNodeList = Nothing
        Private vMXML As zView
        Private Xml As Boolean = False
        Public procesoXML As Boolean = False
        Public IDvista As String = "idvista"
#End Region


        ''' <summary>
        ''' Formats the value with formatTo, then cuts or pads it to exactly ancho characters. Align
        ''' 0 pads on the right, 2 pads on the left, and any other value centres the text with the
        ''' odd extra space on the right. For example, "ab" at width 7 centred gives v = (5-1)/2 =
        ''' 2, so the result is two spaces, "ab", then three spaces.
        ''' </summary>
        Public Function AlinearTexto(ByVal Texto As Object, ByVal ancho As Integer, Optional ByVal Align As Integer = 0, Optional ByVal Mascara As String = "", Optional ByVal Puntitos As Boolean = False, Optional ByVal FormatoF As decimales = decimales.Ninguno) As String
            Dim tmp As String = "", ret As String, v As Integer
            tmp = formatTo(Texto, Mascara, FormatoF)
            If Len(tmp) >= ancho Then
                ret = Left(tmp, ancho)
                ' The ellipsis replaces the last kept character only when text was really cut off.
                ' For example, "abcdef" at width 4 becomes "abc…". A width of 0 just yields an
                ' empty string.
                If ancho > 0 And Puntitos And Len(tmp) > ancho Then
                    Mid$(ret, ancho, 1) = "…"
                End If
            Else
                If Align = 0 Then
                    ret = tmp & Space(ancho - tmp.Length)
                ElseIf Align = 2 Then
                    ret = Space(ancho - tmp.Length) & tmp
                Else
                    If (ancho - tmp.Length) Mod 2 = 0 Then
                        v = (ancho - tmp.Length) / 2
                    Else
                        v = (ancho - tmp.Length - 1) / 2
                    End If
                    ret = Space(v) & tmp & Space(ancho - tmp.Length - v)
                End If
            End If
            Return ret
        End Function

#Region "Funciones INIT"
        Public Sub New(Optional ByVal xV As zProp.zVista = Nothing, _
                       Optional ByVal xP As zProp.zConfigP = Nothing, Optional ByVal xID As String = "")

            If IsNothing(xV) Then
                xVistaP = New zProp.zVista
            Else
                xVistaP = xV
            End If
            If IsNothing(xP) Then
                xConfigP = New zProp.zConfigP
            Else
                xConfigP = xP
            End If
            ' The parameter xID hides the counter field of the same name, which is why the counter
            ' reset below is written as Me.xID.
            If xID <> "" Then
                Me.IDvista = xID
            End If

            xIC = 0
            Me.xID = 0
            xIF = 0
            xN = 0
            xIFO = 0
        End Sub
        Public Sub addFiltro(ByVal xNombre As String, ByVal xDesde As String, ByVal xHasta As String, ByVal xLongitudTXT As Integer)
            ' Each filter is stored as a four-element array: name, from, to and text length.
            Dim ob(3) As Object, xObj As Object()
            ReDim Preserve xFiltro(xIF)
            ob(0) = xNombre
            ob(1) = xDesde
            ob(2) = xHasta
            ob(3) = xLongitudTXT

            xObj = ob
            xFiltro.SetValue(xObj, xIF)
            xIF = xIF + 1
        End Sub
        Public Sub clearFiltros()
            ' The current filters are saved as the old set only when some exist, so clearing twice
            ' in a row does not wipe out the snapshot that comparaFiltros compares against. Clone
            ' copies only the outer array, but addFiltro always builds new inner arrays, so the
            ' snapshot keeps its values.
            If xIF > 0 Then
                xIFO = xIF
                xFiltroOld = xFiltro.Clone
            End If
            xIF = 0
            ReDim Preserve xFiltro(xIF)
        End Sub
        ''' <summary>
        ''' Returns True when the filter count differs from the saved snapshot, or when any filter's
        ''' name, from or to value differs at the same position. The stored text length is not
        ''' compared. For example, two old and two new filters with a different "to" value in the
        ''' second one give True.
        ''' </summary>
        Public Function comparaFiltros() As Boolean
            Dim hayCambios As Boolean = False
            hayCambios = xIF <> xIFO
            If Not hayCambios Then
                For g = 0 To xIF - 1
                    For d = 0 To UBound(xFiltro)
                        hayCambios = xFiltroOld(g)(0) <> xFiltro(g)(0) Or xFiltroOld(g)(1) <> xFiltro(g)(1) Or xFiltroOld(g)(2) <> xFiltro(g)(2)
                        If hayCambios Then Exit For
                    Next
                    If hayCambios Then Exit For
                Next
            End If
            Return hayCambios
        End Function
        Public Sub addTitulo(ByVal xTitulo As String, Optional ByVal xTamano As Integer = 9, _
                        Optional ByVal xStilo As zProp.zCel.tStilo = zProp.zCel.tStilo.Regular)
            Me.xTitulo = xTitulo
            Me.xTituloEstilo = xStilo
            Me.xTituloTamano = xTamano
        End Sub
        Public Sub addCols(ByVal xC As zCol)
            ReDim Preserve xCols(xIC)

            xCols.SetValue(xC, xIC)
            xIC = xIC + 1
        End Sub
        Public Sub addSimbolCol(ByVal xS As tSimbol)
            ReDim Preserve xCols(xIC)
            xCols.SetValue(xS, xIC)
            xIC = xIC + 1
        End Sub
        ''' <summary>
        ''' Builds a column from the running column number and the current column count. The column
        ''' is registered only when no existing column has the same key, and xContCol advances only
        ''' then. The new object is returned in either case, so a duplicate key gives back a column
        ''' that is not in xCols.
        ''' </summary>
        Public Function Col() As zCol
            Dim xV As New zCol(xContCol, xIC)
            If IsNothing(buscKeyCol(xV.xKey, xCols)) Then
                addCols(xV)
                xContCol = xContCol + 1
            End If
            Return xV
        End Function
        Public Sub addView(ByVal xD As zView)
            ReDim Preserve xDatos(xID)

            xDatos.SetValue(xD, xID)
            xID = xID + 1
        End Sub
        ''' <summary>
        ''' Appends an empty row to xDatos and returns it so the caller can fill it in place.
        ''' </summary>
        Public Function Cel() As zRow
            Dim z As New zRow
            addDat(z)
            Return z
        End Function
        Public Sub addDat(ByVal xD As zRow)
            ReDim Preserve xDatos(xID)
            xDatos.SetValue(xD, xID)
            xID = xID + 1
        End Sub
        Public Sub addSimbolRow(ByVal xS As tSimbol)
            ReDim Preserve xDatos(xID)
            xDatos.SetValue(xS, xID)
            xID = xID + 1
        End Sub
        ''' <summary>
        ''' Returns the properties of the column with this key. If no column has the key, or its
        ''' properties are Nothing, a fresh zCel is returned instead, so callers never receive
        ''' Nothing.
        ''' </summary>
        Public Function heredaCol(ByVal xKey As String) As zProp.zCel
            Dim xObjC As Object, xC As zProp.zCel = Nothing
            xObjC = buscKeyCol(xKey, xCols)
            If Not IsNothing(xObjC) Then
                xC = CType(xObjC, zCol).xProp
            End If
            If IsNothing(xC) Then
                xC = New zProp.zCel
            End If
            Return xC
        End Function
        'Cambiar alguna propiedad de una columna en concreto
        Public Sub cambiarCol(ByVal xKey As String, ByVal xCol As zProp.zCel)
            Dim z As zCol

            For i = 0 To xCols.Length - 1
                If TypeOf xCols(i) Is zCol Then
                    z = CType(xCols(i), zCol)
                    If z.xKey = xKey Then
                        xCols(i).xProp = xCol
                        Exit Sub
                    End If
                End If
            Next

        End Sub
        Public Sub clearData()
            ' ReDim without Preserve throws away all rows, nested views and symbols.
            ReDim xDatos(0)
            xID = 0
        End Sub
        Public Sub clearCols()
            ReDim xCols(0)
            xIC = 0
            xContCol = 0
        End Sub
        Public Sub clearAll()
            clearCols()
            clearData()
        End Sub
        Public Function copyMe() As Object
            ' MemberwiseClone is a shallow copy. The copy and the original share the same array
            ' instances until one of them reallocates an array through ReDim.
            Return MemberwiseClone()
        End Function
        Public Sub addNotePDF(ByVal xTitulo As String, ByVal xSubject As String, ByVal xContenido As String)
            ' Each note is a three-element array: title, subject and content.
            ReDim Preserve xNotas(xN)
            Dim ob(2) As Object, xObj As Object()
            ob(0) = xTitulo
            ob(1) = xSubject
            ob(2) = xContenido

            xObj = ob
            xNotas(xN) = xObj
            xN = xN + 1
        End Sub
        Public Sub clearNotas()
            ReDim xNotas(0)
            xN = 0
        End Sub
        Public Sub PrintDT(ByRef xDT As DataTable)
            Dim i As Integer, j As Integer = 0
            i = 0
            Dim xColsDT As Object(), hayDatos As Boolean, xObjC As Object, n As Integer = 0
            hayDatos = False
            If IsNothing(xDT) Then
                Exit Sub
            End If
            If xDT.Rows.Count < 1 Then
                Exit Sub
            End If
            ReDim xColsDT(n)
            Dim xObj As Object()
            ' Keeps only the DataTable columns whose name matches a registered column key,
            ' recording each one's name and ordinal. For example, table columns A, B and C with B
            ' and C registered give {{"B",1},{"C",2}}.
            For j = 0 To xDT.Columns.Count - 1
                xObjC = buscKeyCol(xDT.Columns(j).ToString, xCols)
                If Not IsNothing(xObjC) Then
                    ReDim Preserve xColsDT(n)
                    xObj = New Object() {xDT.Columns(j).ToString, j}
                    xColsDT(n) = xObj
                    n = n + 1
                End If
            Next
            If n = 0 Then
                Exit Sub
            End If
            ' Each matched cell becomes its own zRow through Cel. Every table row is then closed
            ' with a print symbol and a line-break symbol, so two matched columns add four xDatos
            ' entries per table row.
            For j = 0 To xDT.Rows.Count - 1
                For i = 0 To xColsDT.Length - 1
                    Cel().Add(xColsDT(i)(0).ToString, xDT.Rows(j).Item(xColsDT(i)(1)), Nothing)
                    hayDatos = True
                Next
                If hayDatos Then
                    addSimbolRow(tSimbol.sImprimir)
                    addSimbolRow(tSimbol.sSaltoLinea)
                End If
                hayDatos = False
            Next
        End Sub
#End Region

#Region "Funciones EXE"
        Public Function ImpViewLanzar(ByVal Tipo As tArchivo, Optional ByVal xFile As String = "", Optional ByVal xColsXML As String = "", Optional ByVal xOpen As String = "notepad", Optional ByVal Mail As Boolean = False) As String
            Dim Ok As Boolean, z As String = ""

            ' The column template XML is read only when a path is given and the file exists. Only
            ' in that case is the Xml flag cleared once the export has run.
            Ok = (xColsXML <> "") And (File.Exists(xColsXML))
            If Ok Then
                leerXML(xColsXML)
            End If

            Select Case Tipo
                Case tArchivo.PDF
                    z = ImpViewPDFLanzar(xFile, Mail)
                Case tArchivo.TXT
                    z = ImpViewTXTLanzar(xFile, xOpen, Mail)
                Case tArchivo.XLS
                    z = ImpViewXLSLanzar(xFile, Mail)
                Case tArchivo.XML
                    z = ImpViewXMLLanzar(xFile, Mail)
                ' An unsupported type returns an empty string straight away, without reaching the
                ' Xml reset below.
                Case Else
                    Return ""
            End Select

            If Ok Then
                Xml = False
            End If
            Return z
        End Function
        ''' <summary>
        ''' Returns a usable output path, or an empty string when the user cancels, the path is
        ''' rejected or an exception occurs. The value is always a string even though the return
        ''' type is Object.
        ''' </summary>
        Public Function ComprobarPath(ByVal xF As String, ByVal Type As tArchivo) As Object
            Dim ret As Object, xHoy As DateTime, xDir As String, xNombre As String, xUnidad As String
            Try
                ' With no path given, the name is built under the drive letter of the application
                ' folder from the time and date parts without zero padding. For example,
                ' 9:05:03.007 gives "9537" before the date part. That folder is neither checked
                ' nor created here.
                If xF = "" Then
                    xUnidad = My.Application.Info.DirectoryPath
                    xUnidad = xUnidad.Substring(0, 2)
                    xDir = xUnidad & "\ArchivosDRARITEC\Listados\"
                    xHoy = DateTime.Now
                    xNombre = xHoy.Hour.ToString & xHoy.Minute.ToString & xHoy.Second.ToString & xHoy.Millisecond.ToString
                    xNombre = xNombre & "-" & xHoy.Day.ToString & xHoy.Month.ToString & xHoy.Year.ToString
                    xF = xDir & xNombre & Ext(Type)
                Else
                    ' A given path must be rooted. A missing extension is appended and confirmed
                    ' with the user, and a different extension rejects the path.
                    If Path.GetPathRoot(xF) <> "" Then
                        If Path.GetExtension(xF) = "" Then
                            xF = xF.Trim("."c) & Ext(Type)
                            If MsgBox("Se ha añadido el formato a " & xF & ", ¿Desea continuar?", MsgBoxStyle.YesNo, "Archivo existente " & Ext(Type).Trim("."c).ToUpper) = MsgBoxResult.No Then
                                xF = ""
                            End If
                        ElseIf Ext(Type) <> Path.GetExtension(xF) Then
                            MsgBox("El formato no corresponde al mismo tipo de archivo de salida", MsgBoxStyle.OkOnly, Ext(Type).Trim("."c).ToUpper)
                            xF = ""
                        End If
                        If xF <> "" Then
                            ' The folder is taken from the path by removing the file name text and
                            ' the trailing backslash. It must already exist.
                            If Not Directory.Exists(xF.Replace(Path.GetFileName(xF), "").TrimEnd("\"c)) Then
                                MsgBox("Alguna de las carpetas indicada en la ruta no existe", MsgBoxStyle.OkOnly, Ext(Type).Trim("."c).ToUpper)
                                xF = ""
                            End If
                        End If
                        ' If the user agrees, an existing file is deleted at once, before anything
                        ' new is written. Deleting an open file throws, which leads to the generic
                        ' error message below.
                        If File.Exists(xF) Then
                            If MsgBox("El archivo " & xF & " ya existe, si continua el proceso borrará el archivo", MsgBoxStyle.YesNo, "Archivo existente " & Ext(Type).Trim("."c).ToUpper) = MsgBoxResult.Yes Then
                                File.Delete(xF)
                            Else
                                xF = ""
                            End If
                        End If
                    Else
                        MsgBox("Tiene que indicar la ruta completa", MsgBoxStyle.OkOnly, Ext(Type).Trim("."c).ToUpper)
                        xF = ""
                    End If
                End If
                ret = xF
            Catch ex As Exception
                MsgBox("Se ha producido un error, es posible que el archivo esté abierto")
                ret = ""
            End Try
            Return ret
        End Function
#End Region

#Region "Funciones privadas"
        Private Sub enviarMail(Optional ByVal xFile As String = "")
        End Sub
        ''' <summary>
        ''' Linear search that returns the first zCol with the key. Symbols and the empty starting
        ''' slot are skipped by the type test, and Nothing is returned when there is no match.
        ''' </summary>
        Private Function BuscKeyCol(ByVal xK As String, ByRef xColsBusc As Object()) As zCol
            Dim z As zCol
            For i = 0 To xColsBusc.Length - 1
                If TypeOf xColsBusc(i) Is zCol Then
                    z = CType(xColsBusc(i), zCol)
                    If z.xKey = xK Then
                        Return z
                    End If
                End If
            Next
            Return Nothing
        End Function
        Private Function Ext(ByVal Type As tArchivo) As String
            Select Case Type
                Case tArchivo.PDF
                    Return ".pdf"
                Case tArchivo.TXT
                    Return ".txt"
                Case tArchivo.XLS
                    Return ".xls"
                Case tArchivo.XML
                    Return ".xml"
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' When SumarUno is set, the shared counter is advanced before a snapshot of the progress
        ''' is raised, so listeners see the updated position.
        ''' </summary>
        Private Sub LanzarEvento(ByVal desc1 As tEventDesc1, ByVal desc2 As String, Optional ByVal SumarUno As Boolean = False)
            If SumarUno Then
                ev.ActReg = ev.ActReg + 1
            End If
            Dim e As tEventoProgress
            e.TotalRegs = ev.TotalRegs
            e.ActReg = ev.ActReg
            e.descripcion1 = ImpDescp(desc1)
            e.descripcion2 = desc2
            RaiseEvent onProgress(e)
        End Sub
        ''' <summary>
        ''' The start and end events both report position 0 without changing the shared counter.
        ''' </summary>
        Private Sub LanzarEventoIni(ByVal desc1 As tEventDesc1, ByVal desc2 As String)
            Dim e As tEventoProgress
            e.TotalRegs = ev.TotalRegs
            e.ActReg = 0
            e.descripcion1 = ImpDescp(desc1)
            e.descripcion2 = desc2
            RaiseEvent onIniProgress(e)
        End Sub
        Private Sub LanzarEventoFin(ByVal desc1 As tEventDesc1, ByVal desc2 As String)
            Dim e As tEventoProgress
            e.TotalRegs = ev.TotalRegs
            e.ActReg = 0
            e.descripcion1 = ImpDescp(desc1)
            e.descripcion2 = desc2
            RaiseEvent onFinProgress(e)
        End Sub
        ''' <summary>
        ''' Any description not listed here produces an empty string.
        ''' </summary>
        Private Function ImpDescp(ByVal t As tEventDesc1) As String
            Dim z As String = ""
            Select Case t
                Case tEventDesc1.eImprimiendoPDF
                    z = "Imprimiendo PDF"
                Case tEventDesc1.eImprimiendoTXT
                    z = "Imprimiendo TXT"
                Case tEventDesc1.eImprimiendoXLS
                    z = "Imprimiendo XLS"
                Case tEventDesc1.eImprimiendoXML
                    z = "Imprimiendo XML"
            End Select
            Return z
        End Function
        ''' <summary>
        ''' Counting starts at level -1 so that the root view is counted at level 0. CInt throws if
        ''' the total goes beyond the Integer range.
        ''' </summary>
        Private Sub IniciaDatosProg(ByRef T As tArchivo)
            Dim xCont As Long = 0
            ContarVistas(Me, xCont, T, -1)
            ev.ActReg = 0
            ev.TotalRegs = CInt(xCont)
        End Sub
        ''' <summary>
        ''' Adds CntVst's figure for this view, plus one for each nested view, and then recurses
        ''' into it. Nivel is passed by reference and is restored before returning. For example, a
        ''' root with two child views totals CntVst(root,0) + 1 + CntVst(child1,1) + 1 +
        ''' CntVst(child2,1).
        ''' </summary>
        Private Sub ContarVistas(ByRef xV As zView, ByRef Cont As Long, ByRef T As tArchivo, ByRef Nivel As Integer)
            Nivel = Nivel + 1
            Cont = Cont + CntVst(xV, T, Nivel)
            For i = 0 To xV.xDatos.Length - 1
                If TypeOf xV.xDatos(i) Is zView Then
                    Cont = Cont + 1
                    ContarVistas(xV.xDatos(i), Cont, T, Nivel)
                End If
            Next
            Nivel = Nivel - 1
        End Sub
#End Region

    End Class
End Module
