' Stand-in for the suite's AgPrt plug-in (AgPrt.dll beside the program, the print and PDF module), not in this repo.
' MyDAF.oAgPrtDev creates AgPrtObj (aBegins); MyPDF creates clPdfAg to put a text file into a PDF, and
' MyPDFAgTools / oAgPrtDev.aPegarPdf create clPDFAgTools to join two PDFs. The PDF work is handed to PDFsharp.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Public Class AgPrtObj
    ' The connection handed to aBegins: clPdfAg reads the company logo from its session.
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Writes the lines of a text file into a PDF of the same name (.pdf), in a fixed-pitch font, with the page
' format given: size, orientation, margins, header band (title = file name, company logo when pImpLogo = 1)
' and footer band (page number), on the pages the format asks for. Lengths are in inches. Returns the PDF path.
Public Class clPdfAg
    Public Function aInsTxtIntoPDF(ByVal pFto As MyDvr3.clFtoPgToPDFAg, ByVal pPathTxt As String, ByVal pImpLogo As Byte) As String
        Dim aPdf As String = System.IO.Path.ChangeExtension(pPathTxt, ".pdf")
        Dim aLines As String() = System.IO.File.ReadAllLines(pPathTxt, System.Text.Encoding.Default)
        Dim oDoc As New PdfDocument
        Dim oFont As New XFont("Courier New", 9)
        Dim aLogo As System.Drawing.Image = Nothing
        If pImpLogo = 1 AndAlso AgPrtObj.oCnx IsNot Nothing AndAlso AgPrtObj.oCnx.aMyDAF.oEmpresa IsNot Nothing Then aLogo = AgPrtObj.oCnx.aMyDAF.oEmpresa.logo_company
        Dim i As Integer = 0
        Do
            Dim oPag As PdfPage = oDoc.AddPage()
            oPag.Size = If(pFto.aSzePg = MyDvr3.enSizePgPDFAG.A5, PdfSharp.PageSize.A5, If(pFto.aSzePg = MyDvr3.enSizePgPDFAG.Carta, PdfSharp.PageSize.Letter, PdfSharp.PageSize.A4))
            If pFto.aHorizontal Then oPag.Orientation = PdfSharp.PageOrientation.Landscape
            Dim aFirst As Boolean = oDoc.PageCount = 1
            Using g As XGraphics = XGraphics.FromPdfPage(oPag)
                Dim x As Double = pFto.aMgI * 72, y As Double = pFto.aMgT * 72
                Dim aBottom As Double = oPag.Height.Point - pFto.aMgB * 72
                With pFto.aHeapPg
                    If .aShowHeap = MyDvr3.enViewHeapPDFAG.AllPg OrElse (.aShowHeap = MyDvr3.enViewHeapPDFAG.FirstPg AndAlso aFirst) Then
                        If .aShowLogoEmpr AndAlso aLogo IsNot Nothing Then
                            Dim ms As New System.IO.MemoryStream : aLogo.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                            g.DrawImage(XImage.FromStream(ms), x, y, .aHeightCn * 72 * aLogo.Width / aLogo.Height, .aHeightCn * 72)
                        End If
                        g.DrawString(System.IO.Path.GetFileNameWithoutExtension(pPathTxt), New XFont(.aFntTitol.Name, .aFntTitol.Size, CType(.aFntTitol.Style, XFontStyle)), XBrushes.Black, oPag.Width.Point / 2, y + .aHeightCn * 36, XStringFormats.Center)
                        y += .aHeightCn * 72
                    End If
                End With
                Dim aFeet As Boolean = pFto.aFeetPg.aShowFeet <> MyDvr3.enViewFeetPDFAG.No
                If aFeet Then aBottom -= pFto.aFeetPg.aHeightCn * 72
                Dim aAlto As Double = oFont.GetHeight()
                While i < aLines.Length AndAlso y + aAlto <= aBottom
                    g.DrawString(aLines(i).TrimEnd(), oFont, XBrushes.Black, x, y, XStringFormats.TopLeft)
                    y += aAlto
                    i += 1
                End While
                If aFeet AndAlso (pFto.aFeetPg.aShowFeet = MyDvr3.enViewFeetPDFAG.AllPg OrElse i >= aLines.Length) Then
                    With pFto.aFeetPg
                        g.DrawString(CStr(oDoc.PageCount), New XFont(.aFntNroPg.Name, .aFntNroPg.Size, CType(.aFntNroPg.Style, XFontStyle)), XBrushes.Black, .aLeftPosNroPg * 72, aBottom + .aHeightCn * 36, XStringFormats.CenterLeft)
                    End With
                End If
            End Using
        Loop While i < aLines.Length
        oDoc.Save(aPdf)
        Return aPdf
    End Function
End Class

' Joins two PDFs: the pages of _xDocA, then those of _xDocB, saved as _PdfResult. A path not given is
' asked of the user with the standard open and save dialogs; Cancel joins nothing.
Public Class clPDFAgTools
    Public _PdfResult As String = ""
    Public _xDocA As String = ""
    Public _xDocB As String = ""

    Public Sub aUnionDocsPDF()
        If _xDocA = "" Then _xDocA = Elegir(New System.Windows.Forms.OpenFileDialog With {.Title = "Primer documento PDF"})
        If _xDocA <> "" AndAlso _xDocB = "" Then _xDocB = Elegir(New System.Windows.Forms.OpenFileDialog With {.Title = "Segundo documento PDF"})
        If _xDocB <> "" AndAlso _PdfResult = "" Then _PdfResult = Elegir(New System.Windows.Forms.SaveFileDialog With {.Title = "Documento PDF unido"})
        If _xDocA = "" OrElse _xDocB = "" OrElse _PdfResult = "" Then Return
        Dim oDoc As New PdfDocument
        For Each aPath In {_xDocA, _xDocB}
            Dim oSrc As PdfDocument = PdfReader.Open(aPath, PdfDocumentOpenMode.Import)
            For Each oPag As PdfPage In oSrc.Pages
                oDoc.AddPage(oPag)
            Next
        Next
        oDoc.Save(_PdfResult)
    End Sub

    Private Function Elegir(ByVal oDlg As System.Windows.Forms.FileDialog) As String
        oDlg.Filter = "Documentos PDF (*.pdf)|*.pdf"
        Return If(oDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK, oDlg.FileName, "")
    End Function
End Class
