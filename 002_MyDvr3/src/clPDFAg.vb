Imports System.Drawing
Imports System.Reflection
Imports System.IO

Public Class clFtoPgHeapToPDFAg
    Public aHeightCn As Double = 2 'Height of line in inches
    Public aShowLogoEmpr As Boolean = True 'Display or not to show our logo empresse.
    Public aFntTitol As Font = New Font("verdana", 10, FontStyle.Bold) ' Font for Title of Document.
    Public aShowHeap As enViewHeapPDFAG = enViewHeapPDFAG.FirstPg 'Display heap who's page:fist,last or All PDF's pages.
End Class

Public Class clFtoPgFeetToPDFAg
    Public aHeightCn As Double = 1 'Height of line in inches
    Public aFntNroPg As Font = New Font("verdana", 10, FontStyle.Bold) ' Font for Nro. page.
    Public aLeftPosNroPg As Double = 1 ' in inches
    Public aShowFeet As enViewFeetPDFAG = enViewFeetPDFAG.AllPg 'Display Feet who's page:fist,last or All PDF's pages.
End Class

Public Class clFtoPgToPDFAg
    Public aSzePg As enSizePgPDFAG = enSizePgPDFAG.A4 ' Size Page.
    Public aHorizontal As Boolean = False
    Public aMgI As Double = 1, aMgR As Double = 1 'Margin Left,Rigth.
    Public aMgT As Double = 1, aMgB As Double = 1 'Margin Top,Bottom.
    Public aHeapPg As New clFtoPgHeapToPDFAg 'Heap definition of PDF's page.
    Public aFeetPg As New clFtoPgFeetToPDFAg 'Feet definition of PDF's page.
End Class

Public Class MyPDF

    Public aNamePDF As String = "" 'Name-path of PDF file.
    Public aFtoPg As New clFtoPgToPDFAg 'Representa Format to page PDF.
    'This is configuration default for be used.
    Dim oDLLfsc As Reflection.Assembly 'Object to instance DLL.
    Dim oSpaceName As String = "" 'Name space's Class of DLL.
    Dim oPDFAG As Object = Nothing 'Object of class definire into DLL.
    '---------------------------------------------

    Public Sub New()
        ' The plug-in writes its PDFs with PDFsharp in this process, so it gets the fonts served here.
        PdfFontResolver.Usar()
        ' LoadFrom runs outside any Try, so if AgPrt.dll is not beside the executable, New itself
        ' throws.
        oDLLfsc = Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgPrt.dll")
        oSpaceName = "AgPrt"
        ' CreateInstance returns Nothing when the type name is not found. The later late-bound
        ' call then fails inside its Try and only shows a message.
        oPDFAG = oDLLfsc.CreateInstance(oSpaceName & ".clPdfAg")
    End Sub

    'Insert text pPhatTxtToPDF in aPhatPDF, into PDF File related with Text.
    Public Sub aInsTXTIntoPDF(ByVal pPhatTxtToPDF As String, Optional ByVal pImpLogo As Byte = 1)
        Try
            ' The call is resolved by name at run time. On any failure aNamePDF is cleared.
            aNamePDF = oPDFAG.aInsTxtIntoPDF(aFtoPg, pPhatTxtToPDF, pImpLogo)
        Catch ex As Exception
            ' Errors are shown but not rethrown, so a caller can only detect failure through
            ' aNamePDF.
            aNamePDF = ""
            MessageBox.Show(ex.Message, "Err.", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class

Public Class MyPDFAgTools
    'This is configuration default for be used.
    Dim oDLLfsc As Reflection.Assembly 'Object to instance DLL.
    Dim oSpaceName As String = "" 'Name space's Class of DLL.
    Dim oPDFAGTools As Object = Nothing 'Object of class definire into DLL.
    '---------------------------------------------

    Public Sub New()
        oDLLfsc = Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgPrt.dll")
        oSpaceName = "AgPrt"
        ' The type name must match exactly, or aAddPdfToPdf fails on Nothing.
        oPDFAGTools = oDLLfsc.CreateInstance(oSpaceName & ".clPDFAgTools")
    End Sub

    'Procedimiento y funcion para unir archivos PDF
    Public Sub aAddPdfToPdf()
        Try
            oPDFAGTools.aUnionDocsPDF()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Err.", MessageBoxButtons.OK)
        End Try
    End Sub

End Class
