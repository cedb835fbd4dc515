' Stands for Microsoft Excel's automation object (ProgId "Excel.Application"), which the code drives late-bound.
' No COM here: VB's CreateObject("Excel.Application") makes the class below. It keeps the workbooks, sheets,
' cells and cell formats it is given. Workbook.SaveAs writes the cells as plain text, one row per line from
' A1, cells separated by tabs (by "," for the CSV formats 6, 22, 23, 24, as a program's SaveAs writes them);
' a second and later sheet starts with a line holding Chr(12) and its name. Workbooks.Open reads such a file.
Imports System.Runtime.InteropServices

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        ' Closes every workbook without saving, as Excel does when told to quit.
        Public Sub Quit()
            For Each wb In Workbooks.oList.ToArray
                wb.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly oList As New List(Of Workbook)
        Friend Active As Workbook

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
            Get
                Return oList(Index - 1)
            End Get
        End Property

        Public Function Add() As Workbook
            Active = New Workbook(Me)
            oList.Add(Active)
            Return Active
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb = Add()
            wb.Load(Filename)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly oBooks As Workbooks
        Private aFormat As Integer = 0
        Public ReadOnly Property Worksheets As Sheets
        Public Property ActiveSheet As Worksheet
        Public ReadOnly Property FullName As String = ""

        Friend Sub New(ByVal pBooks As Workbooks)
            oBooks = pBooks
            Worksheets = New Sheets(Me)
            Worksheets.Add()
        End Sub

        ' A name without extension gets the format's one, as Excel adds it; FullName then holds the path.
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
            aFormat = If(FileFormat Is Nothing, 0, CInt(FileFormat))
            Dim aName = Filename.Substring(Math.Max(Filename.LastIndexOf("\"c), Filename.LastIndexOf("/"c)) + 1)
            If Not aName.Contains(".") Then Filename &= If(IsCsv(), ".csv", ".xls")
            _FullName = Filename
            Dim aSep = If(IsCsv(), ",", vbTab)
            Dim sb As New System.Text.StringBuilder
            ' Excel saves only the active sheet to a text or CSV file, but this stub writes every
            ' sheet, each one after the first behind its Chr(12) line.
            For Each sh As Worksheet In Worksheets.oList
                If sh.Index > 1 Then sb.Append(Chr(12) & sh.Name & vbCrLf)
                sh.AppendText(sb, aSep)
            Next
            IO.File.WriteAllText(Filename, sb.ToString)
        End Sub

        ' Close(True) writes the cells again to the file of the last SaveAs (or Open).
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso FullName <> "" Then SaveAs(FullName, aFormat)
            oBooks.oList.Remove(Me)
            If oBooks.Active Is Me Then oBooks.Active = If(oBooks.oList.Count > 0, oBooks.oList(oBooks.oList.Count - 1), Nothing)
        End Sub

        Private Function IsCsv() As Boolean
            Return aFormat = 6 OrElse (aFormat >= 22 AndAlso aFormat <= 24)
        End Function

        Friend Sub Load(ByVal pPath As String)
            Dim sh = Worksheets(1)
            Dim r = 0
            For Each aLine In IO.File.ReadAllLines(pPath)
                If aLine.StartsWith(Chr(12)) Then
                    sh = Worksheets.Add()
                    sh.Name = aLine.Substring(1)
                    r = 0
                    Continue For
                End If
                r += 1
                ' Lines are split on tabs only, so a CSV file saved here reopens with each line in
                ' one cell. Every value also comes back as a string, whereas Excel splits CSV on
                ' commas and turns numeric text into numbers.
                Dim aCells = aLine.Split(vbTab)
                For c = 0 To aCells.Length - 1
                    If aCells(c) <> "" Then sh.oValues(Worksheet.Key(r, c + 1)) = aCells(c)
                Next
            Next
            ActiveSheet = Worksheets(1)
            _FullName = pPath
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly oBook As Workbook
        Friend ReadOnly oList As New List(Of Worksheet)

        Friend Sub New(ByVal pBook As Workbook)
            oBook = pBook
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return oList(Index - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return oList.Count
            End Get
        End Property

        ' The new sheet goes last and becomes the active one.
        Public Function Add() As Worksheet
            ' Excel's Sheets.Add with no argument inserts the sheet before the active one, but
            ' here it always goes last. Its name also comes from the sheet count rather than from
            ' Excel's own running number.
            Dim sh As New Worksheet(oBook)
            oList.Add(sh)
            sh.Name = "Sheet" & oList.Count
            oBook.ActiveSheet = sh
            Return sh
        End Function
    End Class

    Public Class Worksheet
        Friend Const MaxRows As Integer = 1048576
        Private ReadOnly oBook As Workbook
        Friend ReadOnly oValues As New Dictionary(Of Long, Object)
        ' Formats as given: {row1, col1, row2, col2, name, value}; the last one covering a cell wins.
        Friend ReadOnly oFmts As New List(Of Object())
        Public Property Name As String

        Friend Sub New(ByVal pBook As Workbook)
            oBook = pBook
        End Sub

        Friend Shared Function Key(ByVal r As Integer, ByVal c As Integer) As Long
            Return CLng(r) * 100000L + c
        End Function

        Public ReadOnly Property Index As Integer
            Get
                Return oBook.Worksheets.oList.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Activate()
            oBook.ActiveSheet = Me
        End Sub

        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Excel.Range
            Get
                Return New Excel.Range(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
            End Get
        End Property

        ' An address such as "B3" or "A2:C10".
        Public ReadOnly Property Range(ByVal Cell1 As String) As Excel.Range
            Get
                Dim p = Cell1.Split(":"c)
                Dim a = ParseCell(p(0)), b = ParseCell(p(p.Length - 1))
                Return New Excel.Range(Me, a(0), a(1), b(0), b(1))
            End Get
        End Property

        Private Shared Function ParseCell(ByVal pAddr As String) As Integer()
            Dim c = 0, i = 0
            pAddr = pAddr.Replace("$", "").Trim.ToUpper
            While i < pAddr.Length AndAlso Char.IsLetter(pAddr(i))
                c = c * 26 + (AscW(pAddr(i)) - 64)
                i += 1
            End While
            ' A whole-column address such as "A:A" leaves no digits for CInt and throws here,
            ' whereas Excel accepts it.
            Return {CInt(pAddr.Substring(i)), c}
        End Function

        Friend Sub AppendText(ByVal sb As System.Text.StringBuilder, ByVal pSep As String)
            Dim maxR = 0, maxC = 0
            For Each k In oValues.Keys
                maxR = Math.Max(maxR, CInt(k \ 100000L))
                maxC = Math.Max(maxC, CInt(k Mod 100000L))
            Next
            For r = 1 To maxR
                For c = 1 To maxC
                    If c > 1 Then sb.Append(pSep)
                    sb.Append(CellText(r, c))
                Next
                sb.Append(vbCrLf)
            Next
        End Sub

        Friend Function CellText(ByVal r As Integer, ByVal c As Integer) As String
            Dim v As Object = Nothing
            If Not oValues.TryGetValue(Key(r, c), v) OrElse v Is Nothing Then Return ""
            ' Commas are not quoted, so in the CSV formats a value holding a comma spreads into
            ' the next column, whereas Excel wraps such a field in quotes.
            Return Convert.ToString(v).Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function
    End Class

    Public Class Range
        Private ReadOnly oSheet As Worksheet
        Private ReadOnly r1, c1, r2, c2 As Integer

        Friend Sub New(ByVal pSheet As Worksheet, ByVal pR1 As Integer, ByVal pC1 As Integer, ByVal pR2 As Integer, ByVal pC2 As Integer)
            oSheet = pSheet : r1 = pR1 : c1 = pC1 : r2 = pR2 : c2 = pC2
        End Sub

        ' Setting fills every cell of the range. A text with a leading apostrophe is kept as text without it,
        ' as Excel does.
        Public Property Value As Object
            Get
                ' Reading a multi-cell range gives only its top-left value here, whereas Excel
                ' returns a two-dimensional array.
                Dim v As Object = Nothing
                oSheet.oValues.TryGetValue(Worksheet.Key(r1, c1), v)
                Return v
            End Get
            Set(ByVal pValue As Object)
                If TypeOf pValue Is String AndAlso CStr(pValue).StartsWith("'") Then pValue = CStr(pValue).Substring(1)
                For r = r1 To r2
                    For c = c1 To c2
                        oSheet.oValues(Worksheet.Key(r, c)) = pValue
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' An unset format gives Nothing here, whereas Excel reports the default, for example False
        ''' for Font.Bold. A range is also judged by its top-left cell alone, whereas Excel gives
        ''' Null for mixed formats.
        ''' </summary>
        Friend Function GetFmt(ByVal pName As String) As Object
            For i = oSheet.oFmts.Count - 1 To 0 Step -1
                Dim f = oSheet.oFmts(i)
                If f(4) = pName AndAlso r1 >= f(0) AndAlso r1 <= f(2) AndAlso c1 >= f(1) AndAlso c1 <= f(3) Then Return f(5)
            Next
            Return Nothing
        End Function

        Friend Sub SetFmt(ByVal pName As String, ByVal pValue As Object)
            oSheet.oFmts.Add(New Object() {r1, c1, r2, c2, pName, pValue})
        End Sub

        Public ReadOnly Property Font As Excel.Font
            Get
                Return New Excel.Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Excel.Interior
            Get
                Return New Excel.Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Excel.Borders
            Get
                Return New Excel.Borders(Me)
            End Get
        End Property

        Public Property ColumnWidth As Object
            Get
                Return GetFmt("ColumnWidth")
            End Get
            Set(ByVal pValue As Object)
                SetFmt("ColumnWidth", pValue)
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return GetFmt("HorizontalAlignment")
            End Get
            Set(ByVal pValue As Object)
                SetFmt("HorizontalAlignment", pValue)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return GetFmt("NumberFormat")
            End Get
            Set(ByVal pValue As Object)
                SetFmt("NumberFormat", pValue)
            End Set
        End Property

        Public ReadOnly Property Columns As Excel.Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Excel.Range
            Get
                Return New Excel.Range(oSheet, 1, c1, Worksheet.MaxRows, c2)
            End Get
        End Property

        ' Each column's width becomes the length of its longest text.
        Public Sub AutoFit()
            For c = c1 To c2
                Dim w = 0
                For Each k In oSheet.oValues.Keys
                    If k Mod 100000L = c Then w = Math.Max(w, oSheet.CellText(CInt(k \ 100000L), c).Length)
                Next
                Call New Excel.Range(oSheet, 1, c, Worksheet.MaxRows, c).SetFmt("ColumnWidth", w)
            Next
        End Sub
    End Class

    Public Class Font
        Private ReadOnly oRange As Range
        Friend Sub New(ByVal pRange As Range)
            oRange = pRange
        End Sub
        Public Property Name As Object
            Get
                Return oRange.GetFmt("Font.Name")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Font.Name", v)
            End Set
        End Property
        Public Property Size As Object
            Get
                Return oRange.GetFmt("Font.Size")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Font.Size", v)
            End Set
        End Property
        Public Property Bold As Object
            Get
                Return oRange.GetFmt("Font.Bold")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Font.Bold", v)
            End Set
        End Property
        Public Property Italic As Object
            Get
                Return oRange.GetFmt("Font.Italic")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Font.Italic", v)
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly oRange As Range
        Friend Sub New(ByVal pRange As Range)
            oRange = pRange
        End Sub
        Public Property Color As Object
            Get
                Return oRange.GetFmt("Interior.Color")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Interior.Color", v)
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly oRange As Range
        Friend Sub New(ByVal pRange As Range)
            oRange = pRange
        End Sub
        Public Property LineStyle As Object
            Get
                Return oRange.GetFmt("Borders.LineStyle")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Borders.LineStyle", v)
            End Set
        End Property
        Public Property Color As Object
            Get
                Return oRange.GetFmt("Borders.Color")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Borders.Color", v)
            End Set
        End Property
        Public Property Weight As Object
            Get
                Return oRange.GetFmt("Borders.Weight")
            End Get
            Set(ByVal v As Object)
                oRange.SetFmt("Borders.Weight", v)
            End Set
        End Property
    End Class

End Namespace
