Imports System
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc
Imports System.Diagnostics
Imports System.Xml

Partial Public Module MyPrint

    Partial Public Class zView

        'Variables

        ''' <summary>
        ''' Overwrites the row of every entry whose key matches. A key not yet in f is not added
        ''' here, so calcularIndexFilaSheet must have seen it first.
        ''' </summary>
        Private Sub guardarIndexFilaSheet(ByRef f() As Object, ByRef xIndexSheet As Integer, ByRef fila As Integer) 'Array con key y index
            For l As Integer = 0 To UBound(f)
                If xIndexSheet = f(l)(0) Then
                    f(l)(1) = fila
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the sheet row stored for xIndexSheet, where each entry of f is a pair {key,
        ''' row}. An unknown key is appended as {key, 1} and gets 1, so with f = {{3, 7}} key 3
        ''' gives 7 and key 5 grows f to {{3, 7}, {5, 1}} and gives 1.
        ''' </summary>
        Private Function calcularIndexFilaSheet(ByRef f() As Object, ByRef xIndexSheet As Integer) As Integer   'Array con key y index
            'Buscamos si ya lo hemos asociado
            For l As Integer = 0 To UBound(f)
                If xIndexSheet = f(l)(0) Then
                    Return f(l)(1)
                End If
            Next
            'Pero si aun no lo hemos asociado a ninguna fila del sheet, lo hacemos ahora
            Dim xNewFila() As Integer = {xIndexSheet, 1}
            ' f is ByRef, so the caller's array grows by one entry for each new key and a second
            ' call with the same key finds it.
            ReDim Preserve f(UBound(f) + 1)
            f(UBound(f)) = xNewFila
            Return 1
        End Function

        'TIPOS ENUMERADOS PARA IMPRESION XLS
        Private Sub ImpDatoColXLS(ByVal xVal As String, ByRef xRange As Object, ByVal xCelda As zProp.zCel)

            'FORMATO DE ESPACIO
            ImpFormatearCelda(xRange, xCelda)

            'Imprimimos el valor en la celda
            ImpDato(xVal, xRange, xCelda)
        End Sub
        Private Sub ImpDatoRowXLS(ByVal xVal As Object, ByRef xRange As Object, ByRef xCelda As zProp.zCel)

            'FORMATO DE ESPACIO
            ImpFormatearCelda(xRange, xCelda)

            'Imprimimos el valor en la celda
            ImpDato(xVal, xRange, xCelda)

        End Sub
        Private Sub ImpFormatearCelda(ByRef xRange As Object, ByRef xCelda As zProp.zCel)
            '=============================
            'ESPACIO ENTRE CELDAS:Bordes
            '=============================
            xRange.Borders.LineStyle = xCelda._XLS.EstiloLinea
            xRange.Borders.Color = -1
            xRange.Borders.Weight = xCelda._XLS.GrosorLinea


            '=============================
            'DE LA CELDA: Interior
            '=============================
            If xCelda._XLS.ColorInterior <> MyEnums.tXLSColor.Ninguno Then
                xRange.Interior.Color = xCelda._XLS.ColorInterior
            End If


            '=============================
            'ALINEACION
            '=============================
            If xCelda._Aling = zProp.zCel.tAlings.aIzquierda Then
                xRange.HorizontalAlignment = -4131  'xlHAlignLeft

            ElseIf xCelda._Aling = zProp.zCel.tAlings.aCentro Then
                xRange.HorizontalAlignment = -4108  'xlHAlignCenter
            Else
                ' Any alignment other than left or centre, including aDerecha, ends up
                ' right-aligned.
                xRange.HorizontalAlignment = -4152  'xlHAlignRight
            End If


            '=============================
            'ESTILO
            '=============================
            Select Case xCelda._XLS.texto.estilo
                ' Bold sets only Bold and Italic sets only Italic, so the other attribute keeps
                ' its previous state on the range. Strikeout and Underline match no case and
                ' change nothing.
                Case zProp.zCel.tStilo.Bold
                    xRange.Font.Bold = True
                Case zProp.zCel.tStilo.BoldItalic
                    xRange.Font.Bold = True
                    xRange.Font.Italic = True
                Case zProp.zCel.tStilo.Italic
                    xRange.Font.Italic = True
                Case zProp.zCel.tStilo.Regular
                    xRange.Font.Bold = False
                    xRange.Font.Italic = False
            End Select
        End Sub

        Private Sub ImpDato(ByVal xVal As Object, ByRef xRange As Object, ByRef xCelda As zProp.zCel)
            ' A date takes the mask on the value itself, before the text rules below put an
            ' apostrophe ahead of it.
            If TypeOf xVal Is Date And xCelda._Formato <> "" Then xVal = Format(xVal, xCelda._Formato)
            'Estudio del tipo de columna
            If xCelda._XLS.TipoCol = zProp.zCel.tCelXls.Numerico Then
                'Columna numérica
                Dim EsNumerico As Boolean = False
                Dim xDbl As Double
                ' Parsing follows the current culture, so the decimal separator expected in xVal
                ' depends on the machine running the export.
                EsNumerico = Double.TryParse(xVal, xDbl)
                If EsNumerico = True Then
                    'Es un valor número
                    'Formatear el numero de decimales.
                    FormatearNumeroDecimales(xRange, xCelda)
                    xVal = xDbl
                Else
                    ' TryParse leaves xDbl at 0 when it fails, so a non-numeric value in a numeric
                    ' column is written as "0", and no decimal format is applied.
                    xVal = xDbl.ToString
                End If
            ElseIf xCelda._XLS.TipoCol = zProp.zCel.tCelXls.Texto Then
                'Quitamos la exponenciacion a los numeros con ceros delante
                xVal = ("'" & xVal).ToString
            ElseIf xCelda._XLS.TipoCol = zProp.zCel.tCelXls.Auto Then

                'Si es numerico o no, formateamos los puntos decimales
                Dim EsNumerico As Boolean = False
                Dim xVal_str As String
                ' Convert.ToString turns Nothing into an empty string, which does not parse, so it
                ' takes the text branch.
                xVal_str = Convert.ToString(xVal)
                Dim xDbl As Double = 0
                EsNumerico = Double.TryParse(xVal_str, xDbl)
                If EsNumerico = True Then
                    'Es un valor número
                    xVal = Convert.ToDouble(xVal)
                Else
                    'No es un valor numerico, quitamos la exponenciacion a los numeros con ceros delante
                    xVal = ("'" & xVal).ToString
                End If
            End If

            'Imprimimos el valor en la celda
            If xCelda._Formato <> "" And Not Convert.ToString(xVal).StartsWith("'") Then
                ' Format returns a string, so with a format set a number cell receives text. A
                ' text kept as such (a title, or a date already formatted) is left as it is.
                xRange.Value = Format(xVal, xCelda._Formato).ToString
            Else
                xRange.Value = xVal
            End If
        End Sub

        ''' <summary>
        ''' The format goes on the entire column, so the last numeric cell written decides it for
        ''' the whole column. Only 2 to 8 decimals are handled, one trailing zero per decimal; any
        ''' other value leaves the column format as it was.
        ''' </summary>
        Private Sub FormatearNumeroDecimales(ByVal xRange As Object, ByVal xCelda As zProp.zCel)
            'Comprobamos si hay que formatear decimales
            If xCelda._XLS.NumDecimales = 2 Then
                'FORMATEAMOS A DOS DECIMALES EL NUMERO QUE HEMOS IMPRIMIDO
                xRange.EntireColumn.NumberFormat = "###.##0,00"

            ElseIf xCelda._XLS.NumDecimales = 3 Then
                xRange.EntireColumn.NumberFormat = "###.##0,000"

            ElseIf xCelda._XLS.NumDecimales = 4 Then
                xRange.EntireColumn.NumberFormat = "###.##0,0000"

            ElseIf xCelda._XLS.NumDecimales = 5 Then
                xRange.EntireColumn.NumberFormat = "###.##0,00000"

            ElseIf xCelda._XLS.NumDecimales = 6 Then
                xRange.EntireColumn.NumberFormat = "###.##0,000000"

            ElseIf xCelda._XLS.NumDecimales = 7 Then
                xRange.EntireColumn.NumberFormat = "###.##0,0000000"

            ElseIf xCelda._XLS.NumDecimales = 8 Then
                xRange.EntireColumn.NumberFormat = "###.##0,00000000"
            End If
        End Sub

        ''' <summary>
        ''' xFile is ByRef, so the caller gets back the resolved path, or "" when the export failed.
        ''' The file is mailed or opened with its associated program, never both.
        ''' </summary>
        Public Function ImpViewXMLLanzar(Optional ByRef xFile As String = "", Optional ByVal mail As Boolean = False) As String
            'Esta funcion lanza
            xFile = ImpViewXML(xFile)

            If System.IO.File.Exists(xFile) Then
                If mail Then
                    enviarMail(xFile)           'Enviar fichero por mail
                Else
                    System.Diagnostics.Process.Start(xFile)     'Abre el archivo ya generado
                End If
            End If

            Return xFile
        End Function


        Public Function ImpViewXML(Optional ByRef xFile As String = "") As String
            'Definir path
            xFile = ComprobarPath(xFile, zView.tArchivo.XML)  'Pongo archivo xml para q no de error el path al verificar que es archivo td ya que path es un archivo no un directorio
            ' An empty path from ComprobarPath ends the export before any file is created.
            If xFile = "" Then Return ""

            'Inicialiar Datos
            With Me
                .IniciaDatosProg(zView.tArchivo.XML)
            End With

            'Para generar el documento xml
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings()
            xmlSettings.Indent = True
            xmlSettings.NewLineOnAttributes = False

            'Creamos el objeto xmlDocm y su inicializador xmlStartElement
            Dim toXml As XmlWriter = XmlWriter.Create(xFile, xmlSettings)

            '-----------------------------------------------------------------------------------
            'INICIO DEL DOCUMENTO XML
            '-----------------------------------------------------------------------------------
            Try
                'Lanzamos el evento incial
                LanzarEventoIni(zView.tEventDesc1.eImprimiendoXML, "Iniciando")
                'Empezamos con el elemento raiz
                toXml.WriteStartElement("ls")
                toXml.WriteComment("ARCHIVO XML GENERADO POR SYMERIO")

                'Procesamos los elementos de tipo vista y los va añadiendo al Nodo final
                Call ProcesarVistaXML(Me, toXml)

                'Añadimos final de documento XML
                toXml.WriteEndElement()

                'Lanzamos evento final
                LanzarEventoFin(zView.tEventDesc1.eImprimiendoXML, "Finalizando")

                toXml.Flush()
                toXml.Close()

                'Retornamos el nombre del archivo xml
                Return xFile
            Catch ex As Exception
                ' The writer is closed here too, so the file handle is released after a failure.
                toXml.Flush()
                toXml.Close()
                LanzarEventoFin(zView.tEventDesc1.eImprimiendoXML, "No ha finalizado correctamente")
                MsgBox(ex.ToString)
                ' Returning "" makes ImpViewXMLLanzar skip the open or mail step, because
                ' File.Exists("") is false, even though a partial file may be left on disk.
                Return ""
            Finally
                toXml = Nothing
                xmlSettings = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Recursive: a nested view writes its own titulo, filtros and rows elements inside the
        ''' rows element of its parent, so the XML nests as deeply as the views do.
        ''' </summary>
        Private Sub ProcesarVistaXML(ByRef xVista As zView, ByRef toXML As XmlWriter)
            'DEFINICION DE ETIQUETAS
            '-------------------------------------
            'titulo SYMERIO
            'filtros
            '```filtro   Título:Columnas funcionamiento
            'grupo   
            '   -------------
            '  cabeceras
            '```key titulo
            '```key-hija titulo-hija
            '```key-hija-hija titulo-hija-hija
            '------------
            '   filas
            '      fila
            '------------

            'Ponemos el titulo
            If xVista.xTitulo <> "" Then toXML.WriteElementString("titulo", xVista.xTitulo)

            Dim cad As String
            Dim i As Integer

            'Ponemos los filtros
            If xVista.xIF > 0 And (xVista.xVistaP._XML.MostrarFiltros Or xVista.xVistaP._ALL.MostrarFiltros) Then
                toXML.WriteStartElement("filtros")

                For i = 0 To xVista.xFiltro.Length - 1
                    ' Each filter entry is expected to hold three parts, written as "part0:part1 -
                    ' part2".
                    toXML.WriteElementString("filtro", xVista.xFiltro(i)(0) & ":" & xVista.xFiltro(i)(1) & " - " & xVista.xFiltro(i)(2))
                    Call LanzarEvento(zView.tEventDesc1.eImprimiendoXML, "Iniciando filtros", True)
                Next
                toXML.WriteEndElement()
            End If

            'Ponemos las columnas
            If xVista.xIC > 0 Then
                toXML.WriteStartElement("rows")
                For i = 0 To xVista.xDatos.Length - 1
                    'Estudiaos el tipo de dato de cada columna
                    If TypeOf xVista.xDatos(i) Is zView.tSimbol Then
                        'Agregado 13-05-2013, llevar evento de impresion
                        Call LanzarEvento(zView.tEventDesc1.eImprimiendoXML, "Imprimiendo dato", True)
                    ElseIf TypeOf xVista.xDatos(i) Is zView.zRow Then
                        'Es un objeto de tipo clsColumna
                        Dim xDato As zView.zRow = xVista.xDatos(i)
                        Dim xCol As zView.zCol = xVista.BuscKeyCol(xDato.xKey, xVista.xCols)
                        Dim Prop As zProp.zCel = xDato.xProp
                        ' A row without its own properties takes those of its column, so column
                        ' settings such as _Mostrar apply unless the row overrides them.
                        If IsNothing(Prop) = True Then Prop = xVista.heredaCol(xDato.xKey)    'Asignamos propiedades de columna
                        cad = xDato.xDato.ToString
                        If Prop._Mostrar Then
                            ' A column with no title or a row with an empty value writes no
                            ' element, so a row may have fewer elements than the view has columns.
                            If xCol.xTitulo <> "" And cad <> "" Then
                                ' Spaces become hyphens because element names cannot contain them.
                                ' Any other character not allowed in an XML name makes the writer
                                ' throw, which ImpViewXML catches and reports.
                                toXML.WriteElementString(xCol.xTitulo.Replace(" ", "-"), cad)
                            End If
                            'Agregado 13-05-2013, llevar evento de impresion
                            Call LanzarEvento(zView.tEventDesc1.eImprimiendoXML, "Imprimiendo dato", True)
                        End If
                    ElseIf TypeOf xVista.xDatos(i) Is zView Then
                        'Es una vista
                        ProcesarVistaXML(xVista.xDatos(i), toXML)
                        'Agregado 13-05-2013, llevar evento de impresion
                        Call LanzarEvento(zView.tEventDesc1.eImprimiendoXML, "Imprimiendo dato", True)
                    End If

                Next
                toXML.WriteEndElement()
            End If

        End Sub


        'TIPOS DE ENUMERADOS DEL PROGRESSBAR==========================================================
        Public Enum tEventDesc1
            eImprimiendoTXT
            eImprimiendoXLS
            eImprimiendoPDF
            eImprimiendoXML
        End Enum
        'Tipo de evento del ProgressBar
        Public Structure tEventoProgress
            Dim descripcion1 As String
            Dim descripcion2 As String
            Dim TotalRegs As Integer
            Dim ActReg As Integer
        End Structure

        Public Enum eCel
            Ninguno     'No mostrar Opcionable
            opcionable
            nomostrar
        End Enum

        Public Enum tSimbol
            sSaltoLinea
            sImprimir
            sSaltoPagina
            sLineaHorizontal
        End Enum


        Public Enum tArchivo
            PDF
            TXT
            XLS
            XML
        End Enum



        'PROPIEDADES PARA ACCEDER A LAS PROPIEDADES DEL OBJETO
        '==========================================================
        Public ReadOnly Property xVistaPropiedades() As Object
            Get
                Return xVistaP
            End Get
        End Property
        Public ReadOnly Property xVistaConfiguracion() As Object
            Get
                Return xConfigP
            End Get
        End Property

        'Definicion de una columna de la vista
        Public Class zCol
            Private esImg As Boolean = False
            Public xKey As String = ""
            Public xTitulo As String = ""
            Public xPath As String = ""
            Public xProp As zProp.zCel = Nothing
            Public xPropTit As zProp.zCel = Nothing
            Public xNum As Integer = 0
            Public xICol As Integer = 0
            Public op As eCel = eCel.Ninguno

            Public Sub New(ByVal xN As Integer, ByVal Ic As Integer)
                xNum = xN
                xICol = Ic
            End Sub

            Public Sub Add(ByVal xKey As String, ByVal xTitulo As String, Optional ByVal xPropiedades As zProp.zCel = Nothing, Optional ByVal xPropTitulo As zProp.zCel = Nothing, Optional ByVal Mostrar As eCel = eCel.Ninguno)
                Me.xKey = xKey
                Me.xTitulo = xTitulo
                ' Without properties the column gets a new zCel with default values, so xProp is
                ' never Nothing after Add.
                If IsNothing(xPropiedades) Then
                    xProp = New zProp.zCel
                Else
                    xProp = xPropiedades
                End If
                ' A missing title property keeps any xPropTit already set, rather than clearing
                ' it.
                If Not IsNothing(xPropTitulo) Then
                    xPropTit = xPropTitulo
                End If
                op = Mostrar
                esImg = False
            End Sub

            ''' <summary>
            ''' This overload marks the column as an image.
            ''' </summary>
            Public Sub Add(ByVal xKey As String, ByVal xPath As String, ByVal xTitulo As String, Optional ByVal xPropiedades As zProp.zCel = Nothing, Optional ByVal xPropTitulo As zProp.zCel = Nothing, Optional ByVal Mostrar As eCel = eCel.Ninguno)
                Me.xKey = xKey
                Me.xPath = xPath
                Me.xTitulo = xTitulo
                If IsNothing(xPropiedades) Then
                    xProp = New zProp.zCel
                Else
                    xProp = xPropiedades
                End If
                If Not IsNothing(xPropTitulo) Then
                    xPropTit = xPropTitulo
                End If
                op = Mostrar
                esImg = True
            End Sub

            Public Function copyMe() As zCol
                ' MemberwiseClone is shallow: the copy shares the same xProp and xPropTit objects
                ' as the original.
                Return CType(Me.MemberwiseClone, zCol)
            End Function

            Public ReadOnly Property isImg() As Boolean
                Get
                    Return esImg
                End Get
            End Property
        End Class

        'Definicion de un dato (fila) de la vista
        Public Class zRow
            Private esImg As Boolean = False
            Public xDato As Object = New Object
            Public xKey As String = ""
            Public xProp As zProp.zCel
            Public xTitulo As String = ""
            Public xPath As String = ""
            Public xIPropLis As Integer = -1

            Public Sub Add(ByVal xKeyRow As String, ByVal xValue As Object, Optional ByVal xPropiedades As zProp.zCel = Nothing)
                xDato = xValue
                xKey = xKeyRow
                ' xProp may stay Nothing here; the XML export then falls back to the column's
                ' properties.
                xProp = xPropiedades
                esImg = False
            End Sub

            Public Sub Add(ByVal xKeyRow As String, ByVal xPathImg As String, ByVal xTitulo As String, Optional ByVal xPropiedades As zProp.zCel = Nothing)
                xPath = xPathImg
                xKey = xKeyRow
                xProp = xPropiedades
                Me.xTitulo = xTitulo
                esImg = True
            End Sub

            Public ReadOnly Property isImg() As Boolean
                Get
                    Return esImg
                End Get
            End Property
        End Class
    End Class

    'COMANDOS COMMON
    '********************************************************************************************************************
    'Esta clase define las propiedades que pueden tener las vistas impresas: Ancho, sustituir caracteres, ect
    Partial Public MustInherit Class zProp
        Public Class zCel
            'Campos
            Public _Mostrar As Boolean
            Public _Aling As tAlings
            Public _Formato As String
            Public _Decimales As MyEnums.decimales

            'Propiedades variables para distinto tipo de documento
            Public _TXT As zTexto
            Public _XLS As zExcel
            Public _PDF As zPdf

            Public Sub valoresXDef()
                'Inicializacion con los valores por defecto
                _Mostrar = True
                _Aling = tAlings.aIzquierda
                _Formato = ""
                _Decimales = MyEnums.decimales.Ninguno

                ' _TXT, _XLS and _PDF are structure fields, not properties, so their members can
                ' be assigned in place like this.
                _TXT.Ancho = 10
                _TXT.Margender = 1
                _TXT.Margenizq = 1
                _TXT.Puntossus = True
                _TXT.SeparadorColumna = False

                _XLS.AnchoPixel = 0
                _XLS.GrosorLinea = 1
                _XLS.ColorLinea = MyEnums.tXLSColor.Ninguno
                _XLS.EstiloLinea = MyEnums.EstiloLineaExcel.xlContinuous
                _XLS.ColorInterior = MyEnums.tXLSColor.Ninguno
                _XLS.Expandir = True
                _XLS.texto.colorXLS = MyEnums.tXLSColor.Ninguno
                _XLS.texto.estilo = tStilo.Regular
                _XLS.texto.tamano = 10
                ' Auto writes parseable values as numbers and everything else as text with a
                ' leading apostrophe.
                _XLS.TipoCol = tCelXls.Auto
                ' With this default, numeric cells get a two-decimal column format unless
                ' NumDecimales is changed.
                _XLS.NumDecimales = 2

                _PDF.Ancho = 3
                _PDF.texto.fuente = "Verdana"
                _PDF.MargenDer = 0
                _PDF.MargenIzq = 0
                _PDF.texto.tamano = 9
                _PDF.texto.colorPDF = MyEnums.colorPDF.Black
                _PDF.texto.estilo = tStilo.Regular
                _PDF.MostrarRect = False
                _PDF.PuntosSuspensivos = True
                _PDF.LinHDer = False
                _PDF.LinHIzq = False
                _PDF.Relleno = ""
            End Sub

            'Constructor de la clase
            Public Sub New()
                'Inicializacion con los valores por defecto
                Call valoresXDef()
            End Sub

            'Definimos la función publica para copiar una clase zCel
            Public Function copyMe() As Object
                ' Structure fields such as _TXT, _XLS and _PDF are copied by value, so changing
                ' them on the copy does not touch the original.
                Return Me.MemberwiseClone
            End Function

            ''' <summary>
            ''' Clearing restores the defaults from valoresXDef, not blank values, so _Mostrar ends
            ''' up True again.
            ''' </summary>
            Public Sub clearProp()
                'Limpiamos las propiedades de la celda para dejarlas como vacias
                Call valoresXDef()
            End Sub

            'Tipó de datos que son enumerados
            Public Structure XLSBordeConf
                Dim color As MyEnums.tXLSColor
                Dim estilo As MyEnums.EstiloLineaExcel
                Dim grosor As Integer
            End Structure

            Public Enum tAlings
                aIzquierda
                aCentro
                aDerecha
            End Enum

            Public Enum tCelXls
                Auto
                Texto
                Numerico
            End Enum

            Public Enum tStilo
                Bold
                BoldItalic
                Italic
                Regular
                Strikeout
                Underline
            End Enum

            'Tipo de datos que son Estructuras
            'Exportar a XLS
            Public Structure zExcel
                Dim NumDecimales As Short
                Dim AnchoPixel As Integer
                Dim GrosorLinea As Integer
                Dim BordeSup As XLSBordeConf
                Dim BordeInf As XLSBordeConf
                Dim BordeIzq As XLSBordeConf
                Dim BordeDer As XLSBordeConf
                Dim texto As zFormatoTexto
                Dim ColorInterior As MyEnums.tXLSColor
                Dim EstiloLinea As MyEnums.EstiloLineaExcel
                Dim ColorLinea As MyEnums.tXLSColor
                Dim Expandir As Boolean
                Dim TipoCol As tCelXls
            End Structure
            'Formato de texto
            Public Structure zFormatoTexto
                Dim fuente As String
                Dim alineacion As tAlings
                Dim tamano As Double
                Dim estilo As tStilo
                Dim colorXLS As MyEnums.tXLSColor
                Dim colorPDF As MyEnums.colorPDF
            End Structure
            'Exportar a PDF
            Public Structure zPdf
                Dim texto As zFormatoTexto
                Dim Ancho As Double
                Dim MargenIzq As Double
                Dim MargenDer As Double
                Dim MostrarRect As Boolean
                Dim Rect As zToPdf.Rect
                Dim PuntosSuspensivos As Boolean
                Dim LinHIzq As Boolean
                Dim LinHDer As Boolean
                Dim Relleno As String
            End Structure
            'Exportar a TXT
            Public Structure zTexto
                Dim Ancho As Integer
                Dim Puntossus As Boolean
                Dim SeparadorColumna As Boolean
                Dim Margenizq As Integer
                Dim Margender As Integer
            End Structure

        End Class
        Partial Public Class zVista
            'Propiedades variables para distinto tipo de documento
            Public _TXT As zTexto
            Public _XLS As zExcel
            Public _PDF As zPdf
            Public _XML As zXML
            Public _ALL As zAll
        End Class
    End Class

End Module
