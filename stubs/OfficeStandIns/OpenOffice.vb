' Stands for OpenOffice/LibreOffice's automation service manager (ProgId "com.sun.star.ServiceManager"), which
' MyToOficce drives late-bound through the UNO bridge. No COM and no office suite here: VB's
' CreateObject("com.sun.star.ServiceManager") makes the class below. Its Desktop opens new Writer and Calc documents
' from "private:factory/swriter" and "private:factory/scalc" and keeps them until closed; Calc cells keep their text,
' value (a number, as in Calc: a text that is no number fails) and formats. storeAsURL (a file:/// URL of a Windows
' or Unix path) writes the first sheet's texts as plain text, not ODF: one row per line, cells separated by tabs.
Imports System.Runtime.InteropServices

Namespace OpenOffice

    <ProgId("com.sun.star.ServiceManager")>
    Public Class ServiceManager
        Public Function createInstance(ByVal ServiceSpecifier As String) As Object
            If ServiceSpecifier = "com.sun.star.frame.Desktop" Then Return New Desktop
            Return Nothing
        End Function

        Public Function Bridge_GetStruct(ByVal StructName As String) As Object
            If StructName = "com.sun.star.beans.PropertyValue" Then Return New PropertyValue
            Throw New COMException("Unknown struct: " & StructName)
        End Function
    End Class

    Public Class PropertyValue
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class Desktop
        Friend ReadOnly oDocs As New List(Of Document)

        ' The document last opened and not yet closed.
        Public Function getCurrentComponent() As Document
            Return If(oDocs.Count > 0, oDocs(oDocs.Count - 1), Nothing)
        End Function

        Public Function loadComponentFromURL(ByVal URL As String, ByVal TargetFrameName As String, ByVal SearchFlags As Integer, ByVal Arguments As Object()) As Document
            Dim d As Document
            Select Case URL
                Case "private:factory/swriter" : d = New Document(Me, "com.sun.star.text.TextDocument")
                Case "private:factory/scalc" : d = New SpreadsheetDocument(Me)
                Case Else : Throw New COMException("URL seems to be an unsupported one: " & URL)
            End Select
            d.oArgs = Arguments
            oDocs.Add(d)
            Return d
        End Function
    End Class

    Public Class Document
        Private ReadOnly oDesk As Desktop
        Private ReadOnly aService As String
        Friend oArgs As Object()

        Friend Sub New(ByVal pDesk As Desktop, ByVal pService As String)
            oDesk = pDesk : aService = pService
        End Sub

        Public Function supportsService(ByVal ServiceName As String) As Boolean
            Return ServiceName = aService
        End Function

        ' The arguments it was loaded with (Hidden and the like).
        Public Function getArgs() As Object()
            Return oArgs
        End Function

        Public Sub close(ByVal DeliverOwnership As Boolean)
            oDesk.oDocs.Remove(Me)
        End Sub
    End Class

    Public Class SpreadsheetDocument
        Inherits Document
        Private ReadOnly oSheets As New Sheets

        Friend Sub New(ByVal pDesk As Desktop)
            MyBase.New(pDesk, "com.sun.star.sheet.SpreadsheetDocument")
        End Sub

        Public Function getSheets() As Sheets
            Return oSheets
        End Function

        ' Without Overwrite set to True an existing file is kept and the call fails, as in the suite.
        Public Sub storeAsURL(ByVal URL As String, ByVal Arguments As Object())
            Dim aPath = Uri.UnescapeDataString(URL.Substring("file://".Length)).TrimStart("/"c)
            If aPath.IndexOf(":"c) <> 1 Then aPath = "/" & aPath
            Dim aOver = Arguments IsNot Nothing AndAlso Arguments.Any(Function(a) a IsNot Nothing AndAlso a.Name = "Overwrite" AndAlso CBool(a.Value))
            If IO.File.Exists(aPath) AndAlso Not aOver Then Throw New COMException("File exists: " & URL)
            Dim sb As New System.Text.StringBuilder
            Dim sh = oSheets.getByIndex(0)
            Dim maxR = -1, maxC = -1
            For Each k In sh.oCells.Keys
                maxR = Math.Max(maxR, k.Item2) : maxC = Math.Max(maxC, k.Item1)
            Next
            For r = 0 To maxR
                For c = 0 To maxC
                    If c > 0 Then sb.Append(vbTab)
                    Dim oCell As Cell = Nothing
                    If sh.oCells.TryGetValue(Tuple.Create(c, r), oCell) Then sb.Append(oCell.String)
                Next
                sb.Append(vbLf)
            Next
            IO.File.WriteAllText(aPath, sb.ToString)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly oList As New List(Of Sheet) From {New Sheet}

        Public Function getByIndex(ByVal Index As Integer) As Sheet
            Return oList(Index)
        End Function
    End Class

    Public Class Sheet
        Friend ReadOnly oCells As New Dictionary(Of Tuple(Of Integer, Integer), Cell)
        Private ReadOnly oCols As New Dictionary(Of Integer, Column)

        Public Function getCellByPosition(ByVal Column As Integer, ByVal Row As Integer) As Cell
            Dim k = Tuple.Create(Column, Row)
            If Not oCells.ContainsKey(k) Then oCells(k) = New Cell
            Return oCells(k)
        End Function

        Public ReadOnly Property Columns(ByVal Index As Integer) As Column
            Get
                If Not oCols.ContainsKey(Index) Then oCols(Index) = New Column
                Return oCols(Index)
            End Get
        End Property
    End Class

    Public Class Column
        Public Property OptimalWidth As Boolean
    End Class

    ' String and Value are one content, as in a cell: a number set shows as its text; a text cell's value is 0.
    Public Class Cell
        Private aString As String = ""
        Private aValue As Double
        Public Property CellBackColor As Integer = -1
        Public Property CharFontName As String = ""
        Public Property CharHeight As Single
        Public Property CharColor As Integer
        Public Property CharUnderline As Short
        Public Property CharWeight As Single
        Public Property HoriJustify As Integer
        Public Property VertJustify As Integer

        Public Property [String] As String
            Get
                Return aString
            End Get
            Set(ByVal v As String)
                aString = If(v, "") : aValue = 0
            End Set
        End Property

        Public Property Value As Double
            Get
                Return aValue
            End Get
            Set(ByVal v As Double)
                aValue = v
                aString = v.ToString
            End Set
        End Property
    End Class

End Namespace
