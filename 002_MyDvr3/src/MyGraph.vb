' Builds GDI+ bitmaps for custom-drawn controls: gradient rectangles, rounded-outline button bases
' with an optional drop shadow, ruled scales with numbered rows, and two-line header images. It
' can also draw text or another picture onto an existing bitmap. The builders layer on each other:
' BseRnd calls Bse, which calls RecDeg; CabBU calls BTColorDeg, which calls RecColorDeg and, for
' its shadow, calls itself; RecColorDegBor calls RecColorDeg twice. Each builder returns a new
' bitmap that the caller owns and disposes its own intermediate bitmaps. The Paint methods instead
' draw into a bitmap the caller passes in.
Imports System.Drawing.Drawing2D
''' <summary>
''' Holds no fields, so every method depends only on its arguments and can be called in any order.
''' </summary>
Public Class MyGraph

    '---------------------------------------
    Public Function BseRnd(pSze As Size, pWBrd As Byte, pCBrd As Color, pCD1 As Color, _
                           pCD2 As Color, pWSw As Byte, xCSw As Color, pMg As Padding) As Bitmap
        '---------------------------------------
        If pSze.Width = 0 Then pSze.Width = 1
        If pSze.Height = 0 Then pSze.Height = 1
        Dim kSzP As New Size(pSze.Width * 2, pSze.Height * 2) ' aumento tamaño para evitar borde en imagen paint
        ' The base is rendered at twice the size with twice the border width and then scaled down
        ' onto xBseF, so a border width of 3 becomes a 6-pixel pen on the large image and about 3
        ' pixels after scaling.
        Dim xBseR As Bitmap = Bse(kSzP, pCBrd, pCD1, pCD2, pWBrd * 2)
        Dim xBseF As New Bitmap(pSze.Width, pSze.Height)

        Dim gr As Drawing.Graphics = Drawing.Graphics.FromImage(xBseF)
        gr.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        ' pWSw only switches the shadow on and sets how far the base shrinks; the shadow itself is
        ' a solid xCSw Bse with a fixed 4-pixel pen.
        If pWSw > 0 Then
            Dim xBseRSw As Bitmap = Bse(kSzP, xCSw, xCSw, xCSw, 4)
            ' The shadow is drawn first, offset by twice the left and top margins, so it shows to
            ' the lower right of the base. Example: size 100x40 with all margins 5 puts it at
            ' (10,10), sized 85x25.
            gr.DrawImage(xBseRSw, pMg.Left * 2, pMg.Top * 2, Math.Abs(pSze.Width - (pMg.Right + (pMg.Left * 2))), _
                         Math.Abs(pSze.Height - (pMg.Bottom + (pMg.Top * 2))))
            xBseRSw.Dispose()
        End If
        ' The base is shrunk by the shadow width so the shadow's edge stays visible; with the
        ' numbers above and pWSw 3 it lands at (5,5), sized 87x27. Math.Abs turns a negative size
        ' from oversized margins into a positive one.
        gr.DrawImage(xBseR, pMg.Left, pMg.Top, Math.Abs(pSze.Width - (pMg.Right + pMg.Left + pWSw)), _
                     Math.Abs(pSze.Height - (pMg.Bottom + pMg.Top + pWSw)))
        xBseR.Dispose()
        gr.Dispose()
        Return xBseF
    End Function
    '---------------------------------------
    Public Function Bse(pSze As Size, xCB As Color, xC1 As Color, xC2 As Color, _
                        Optional xWPen As Byte = 3) As Bitmap
        '---------------------------------------
        Try
            Dim xW As Integer = pSze.Width
            Dim xH As Integer = pSze.Height

            Dim xBmp As New Bitmap(xW, xH)
            Dim gr As Drawing.Graphics = Drawing.Graphics.FromImage(xBmp)
            Dim xBseditor As Bitmap = Nothing
            Dim xMg As Byte = xWPen
            ' The pen width doubles as the margin: the gradient fills the area inset by xWPen on
            ' every side, e.g. 200x80 with pen 6 gives a 188x68 fill at (6,6).
            Dim xRCenter As New Rectangle(0, 0, xW - (xMg * 2), xH - (xMg * 2))
            Dim xRBrd As New Rectangle(0, 0, xW - xMg, xH - xMg)
            ' The gradient is rendered at full size and then scaled into the inset rectangle, not
            ' built at the inset size.
            xBseditor = RecDeg(pSze, xC1, xC2, True)
            gr.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
            gr.DrawImage(xBseditor, xMg, xMg, Math.Abs(xRCenter.Width), Math.Abs(xRCenter.Height))
            Dim xPenR As New Pen(xCB, xWPen)
            ' Half the pen width plus one keeps the stroke inside the bitmap; the Double result is
            ' rounded when stored in a Byte, so pen 3 gives 2.5, which rounds to 2, pen 4 gives 3
            ' and pen 6 gives 4.
            Dim xPMg As Byte = xWPen / 2 + 1
            ' The outline uses fixed 10x10 corner arcs at every size, with straight edges starting
            ' 4 pixels past each corner inset; this is the top edge, followed by the top-left and
            ' top-right arcs.
            gr.DrawLine(xPenR, xPMg + 4, xPMg, xW - (xPMg + 4), xPMg)
            gr.DrawArc(xPenR, New Rectangle(xPMg, xPMg, 10, 10), 180, 90)
            gr.DrawArc(xPenR, New Rectangle(xW - (xPMg + 10), xPMg, 10, 10), 270, 90)

            ' Left and right edges, each stopping 4 pixels short of the corner insets.
            gr.DrawLine(xPenR, xPMg, xPMg + 4, xPMg, xH - (xPMg + 4))
            gr.DrawLine(xPenR, xW - xPMg, xPMg + 4, xW - xPMg, xH - (xPMg + 4))

            ' Bottom edge and bottom corners; a sweep from 360 to 450 degrees is the same as 0 to
            ' 90.
            gr.DrawLine(xPenR, xPMg + 4, xH - xPMg, xW - (xPMg + 4), xH - xPMg)
            gr.DrawArc(xPenR, New Rectangle(xPMg, xH - (xPMg + 10), 10, 10), 90, 90)
            gr.DrawArc(xPenR, New Rectangle(xW - (xPMg + 10), xH - (xPMg + 10), 10, 10), 360, 90)
            gr.Flush()
            xPenR.Dispose()
            xBseditor.Dispose()
            gr.Dispose()
            Return xBmp
        Catch ex As Exception
            Return New Bitmap(1, 1)
        End Try
    End Function
    '---------------------------------------------------------------------
    Public Function RecDeg(pSze As Size, xC1 As Color, xC2 As Color, _
                           xVertical As Boolean) As System.Drawing.Bitmap
        '--------------------------------------------------------
        Dim xBmp As Bitmap = Nothing
        xBmp = New Bitmap(pSze.Width, pSze.Height)
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim br As Brush = Nothing
        Dim r As New Rectangle(0, 0, pSze.Width, pSze.Height)
        ' BLENDED BRUSH / / / 
        Dim bb As Drawing2D.LinearGradientBrush = Nothing
        ' xVertical chooses whether the blend runs top to bottom or left to right.
        If xVertical Then
            bb = New Drawing2D.LinearGradientBrush(r, xC1, xC2, Drawing2D.LinearGradientMode.Vertical)
        Else
            bb = New Drawing2D.LinearGradientBrush(r, xC1, xC2, Drawing2D.LinearGradientMode.Horizontal)
        End If
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        bb.RotateTransform(0)
        ' With the triangular focus at 0, the brush places the ending colour xC2 at the start edge
        ' and falls off to xC1 at the far edge. The gradient therefore runs opposite to the
        ' constructor arguments: vertical puts xC2 at the top.
        bb.SetBlendTriangularShape(0.0F)
        br = bb
        g.Clear(Color.Transparent)
        g.FillRectangle(br, 0, 0, xBmp.Width, xBmp.Height)
        bb.Dispose()
        br.Dispose()
        g.Dispose()
        Return xBmp
    End Function
    '-----------------------------------------------------------------
    Public Function GetScale(xCare As Integer, xHeightMin As Integer, _
                             xSize As Size, xColorB As Color, xColorF As Color, xHs As Boolean, _
                             xHini As Integer, xFirstLine As Boolean) As Bitmap
        '-----------------------------------------------------------------
        Dim xPtFknl As Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Canonical
        ' Draws horizontal rules every xHeightMin pixels from y = xCare. When xHs is set, it
        ' labels each row with a two-digit number counting up from xHini and adds a thick grey
        ' stroke halfway down the row. Example: height 200, xCare 0, step 40, xHini 8 gives rules
        ' at 0, 40, 80, 120 and 160, labelled 08 to 12, with strokes at y 20 to 180.
        Dim xBmp As Bitmap = Nothing
        xBmp = New Bitmap(xSize.Width, xSize.Height)
        xBmp.MakeTransparent()
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim xPtoScale As New Point(0, 0)
        Dim xPtoScaleTo As New Point(0, 0)
        Dim xPtoNmb As New Point(0, 0)
        Dim xPtoNmbTo As New Point(0, 0)
        Dim pLc As New Pen(xColorB, 1)
        Dim pLs As New Pen(Color.Gainsboro, 3)
        Dim fn As New Font("Times New Roman", 14, FontStyle.Regular)
        Dim sbShdTF As New SolidBrush(xColorF)
        Dim sbShdTB As New SolidBrush(Color.Gainsboro)

        Try
            g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
            xPtoScale.X = 0
            xPtoScaleTo.X = xSize.Width
            xPtoScale.Y = xCare
            xPtoScaleTo.Y = xPtoScale.Y
            pLs.StartCap = LineCap.Round
            pLs.EndCap = LineCap.Round
            ' xHeightMin must be greater than zero; with zero or a negative step and xCare below
            ' the height, the loop never ends.
            While xPtoScale.Y < xSize.Height
                ' When xFirstLine is False, only the first rule is skipped; the flag is then set
                ' so every later row draws its line. That first row still gets its label and
                ' stroke.
                If xFirstLine Then
                    g.DrawLine(pLc, xPtoScale, xPtoScaleTo)
                Else
                    xFirstLine = True
                End If
                xPtoNmb = xPtoScale
                ' The stroke starts at the width divided by 1.2, rounded to an integer, and ends
                ' at the right edge; for example, width 300 gives x 250.
                xPtoNmb.X = xPtoNmb.X + (xBmp.Width / 1.2)
                xPtoNmb.Y = xPtoNmb.Y + (xHeightMin / 2)
                xPtoNmbTo = xPtoScaleTo
                xPtoNmbTo.Y = xPtoNmbTo.Y + (xHeightMin / 2)
                If xHs Then
                    g.DrawLine(pLs, xPtoNmb, xPtoNmbTo)
                    ' The Gainsboro copy is drawn first, one pixel down and to the right, so it
                    ' shows as a shadow behind the xColorF label.
                    g.DrawString(xHini.ToString("00"), fn, sbShdTB, xPtoScale.X + 1, xPtoScale.Y + 1)
                    g.DrawString(xHini.ToString("00"), fn, sbShdTF, xPtoScale.X, xPtoScale.Y)
                    xHini += 1
                End If
                xPtoScale.Y = xPtoScale.Y + xHeightMin
                xPtoScaleTo.Y = xPtoScale.Y
            End While
        Catch ex As Exception
            MessageBox.Show("err: " & ex.Message)
        End Try
        pLc.Dispose()
        pLs.Dispose()
        fn.Dispose()
        sbShdTF.Dispose()
        sbShdTB.Dispose()
        g.Dispose()
        Return xBmp
    End Function
    '-------------------------------------------------------------------------------------
    Public Function CabBU(xSize As Size, xCB As Color, xC1 As Color, xC2 As Color, _
                  xVertical As Boolean, xTxt As String, xTxtDate As String) As Bitmap
        '-------------------------------------------------------------------------------------
        Dim xBmpCabBU As Bitmap = Nothing
        ' Builds a header image from a bordered gradient drawn twice, with xTxt centred in the
        ' upper half and xTxtDate in the lower half, each drawn as an offset pair.
        Dim xBmp As Bitmap = New Bitmap(xSize.Width, xSize.Height)
        xBmp.MakeTransparent()
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim xFont As Font = Nothing

        Dim xBshadowT As Brush = New SolidBrush(xCB)
        Dim xBMark As Brush = New SolidBrush(Color.Gray)
        Dim xRectF As New RectangleF(4, 4, xSize.Width - 8, xSize.Height / 2)
        Dim xStFormat As New StringFormat
        xStFormat.Alignment = StringAlignment.Center
        xStFormat.Trimming = StringTrimming.EllipsisWord
        xFont = New Font("Arial", 11, FontStyle.Bold)

        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        ' The source is built at twice the width and three times the height, with no margin and a
        ' 4-pixel pen, so scaling it down thins the border and flattens the corners.
        xBmpCabBU = BTColorDeg(xSize.Width * 2, xSize.Height * 3, xCB, xC1, xC2, True, 0, 4, False, False, 0)
        ' This copy is 30 pixels taller than the bitmap, so its bottom border is clipped and only
        ' the top edge and sides remain.
        g.DrawImage(xBmpCabBU, 4, 0, xBmp.Width - 8, xBmp.Height + 30)
        ' The second copy starts 3 pixels above the bottom and is wider than the bitmap, so only
        ' its top border shows, as a line along the bottom edge.
        g.DrawImage(xBmpCabBU, -2, xBmp.Height - 3, xBmp.Width + 2, xBmp.Height + 50)
        ' The grey copy goes first and the xCB copy is drawn one pixel up and to the left over it,
        ' so the grey reads as a lower-right shadow; xCB is also the border colour.
        g.DrawString(xTxt, xFont, xBMark, xRectF, xStFormat)

        xRectF.X = xRectF.X - 1
        xRectF.Y = xRectF.Y - 1
        g.DrawString(xTxt, xFont, xBshadowT, xRectF, xStFormat)
        xFont.Dispose()
        xBMark.Dispose()
        xBshadowT.Dispose()
        xFont = New Font("Arial", 11, FontStyle.Bold)
        ' The date rectangle starts 2 pixels below the midpoint and is half the height tall; for
        ' example, height 60 gives y 32 and a height of 30.
        xRectF = New RectangleF(3, xSize.Height / 2 + 2, xSize.Width - 8, xSize.Height / 2)
        xBMark = New SolidBrush(Color.DimGray)
        xBshadowT = New SolidBrush(xCB)
        g.DrawString(xTxtDate, xFont, xBMark, xRectF, xStFormat)
        xRectF.X = xRectF.X - 1
        xRectF.Y = xRectF.Y - 1
        g.DrawString(xTxtDate, xFont, xBshadowT, xRectF, xStFormat)
        g.Flush()
        xBmpCabBU.Dispose()
        xFont.Dispose()
        xBMark.Dispose()
        xBshadowT.Dispose()
        xStFormat.Dispose()
        g.Dispose()
        Return xBmp
    End Function
    '-------------------------------------------------------------------------------------
    Public Sub PaintTxtRec(ByRef xPic As Bitmap, xTxt As String, ByRef xFnt As Font, _
                       xColor As Color, ByVal xRecF As RectangleF, xColorSombra As Color, _
                       ByVal xLH As StringAlignment, ByVal xLV As StringAlignment)
        '-------------------------------------------------------------------------------------
        Dim g As Graphics = Graphics.FromImage(xPic)
        Dim xBtxt As Brush = New SolidBrush(xColor)
        Dim sf As New StringFormat()
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit

        sf.Trimming = StringTrimming.EllipsisWord
        sf.Alignment = xLH
        sf.LineAlignment = xLV
        ' A shadow one pixel down and to the right is drawn first only when its colour differs
        ' from the text colour, so passing the same colour turns the shadow off.
        If xColor <> xColorSombra Then
            Dim xRecSh As New RectangleF
            Dim xBshadowT As Brush = New SolidBrush(xColorSombra)
            xRecSh = xRecF
            xRecSh.X = xRecSh.X + 1
            xRecSh.Y = xRecSh.Y + 1
            g.DrawString(xTxt, xFnt, xBshadowT, xRecSh, sf)
            xBshadowT.Dispose()
        End If
        g.DrawString(xTxt, xFnt, xBtxt, xRecF, sf)
        sf.Dispose()
        xBtxt.Dispose()
        g.Dispose()
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub PaintTxt(ByRef xPic As Bitmap, xTxt As String, ByRef xFnt As Font, xColor As Color, xPto As Point)
        '-------------------------------------------------------------------------------------
        Dim g As Graphics = Graphics.FromImage(xPic)
        Dim xSzeTxt As SizeF = g.MeasureString(xTxt, xFnt)
        Dim xBtxt As Brush = New SolidBrush(xColor)
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        g.DrawString(xTxt, xFnt, xBtxt, xPto.X, xPto.Y)
        xBtxt.Dispose()
        g.Dispose()
    End Sub
    '----------------------------------------------------------------
    Public Function RecColorLiso(xW As Integer, xH As Integer, xC As Color) As Bitmap
        '------------------------------------------------------------
        Dim xBmp As Bitmap = Nothing
        ' Returns a new bitmap filled with the single colour xC.
        xBmp = New Bitmap(xW, xH)
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim xBr As Brush = New SolidBrush(xC)
        g.Clear(Color.Transparent)
        g.FillRectangle(xBr, 0, 0, xBmp.Width, xBmp.Height)
        xBr.Dispose()
        g.Dispose()
        Return xBmp
    End Function
    '----------------------------------------------------------------------------
    Public Function RecColorDeg(xW As Integer, xH As Integer, xC1 As Color, _
                                xC2 As Color, xVertical As Boolean) As Bitmap
        '----------------------------------------------------------------------------
        Dim xBmp As Bitmap = Nothing
        ' Uses the same gradient as RecDeg but is sized by width and height and drawn with
        ' anti-aliasing; again the focus of 0 puts xC2 at the start edge.
        xBmp = New Bitmap(xW, xH)
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim br As Brush = Nothing
        Dim r As New Rectangle(0, 0, xW, xH)
        Dim bb As Drawing2D.LinearGradientBrush = Nothing
        If xVertical Then
            bb = New Drawing2D.LinearGradientBrush(r, xC1, xC2, Drawing2D.LinearGradientMode.Vertical)
        Else
            bb = New Drawing2D.LinearGradientBrush(r, xC1, xC2, Drawing2D.LinearGradientMode.Horizontal)
        End If
        bb.RotateTransform(0)
        bb.SetBlendTriangularShape(0.0F)
        br = bb
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.Clear(Color.Transparent)
        g.FillRectangle(br, 0, 0, xBmp.Width, xBmp.Height)
        bb.Dispose()
        br.Dispose()
        g.Dispose()
        Return xBmp
    End Function
    '---------------------------------------------------------------------------------------------------------------
    Public Function BTColorDeg(xW As Integer, xH As Integer, xCB As Color, xC1 As Color, xC2 As Color, Optional xVertical As Boolean = True, _
                               Optional xMg As Byte = 2, Optional xWPen As Byte = 3, Optional xConSombra As Boolean = False, _
                               Optional ByVal xColorSombraBorde As Boolean = False, Optional ByRef xWSombra As Byte = 4) As Bitmap
        '------------------------------------------------------------------------------------------------------
        Try
            ' Builds a button face from a gradient inset by margin plus pen width, a rounded
            ' outline in xCB and an optional drop shadow; any exception yields a 1x1 bitmap.
            Dim xBmpDest As New Bitmap(xW, xH)
            Dim g As Graphics = Graphics.FromImage(xBmpDest)
            Dim xBaseBtn As Bitmap = Nothing
            ' With the defaults (margin 2, pen 3) the inset is 5 pixels, so a 120x40 button gets a
            ' 110x30 gradient at (5,5).
            Dim xMgPen As Byte = xMg + xWPen
            Dim xRCenter As New Rectangle(0, 0, xW - (xMgPen * 2), xH - (xMgPen * 2))
            Dim xRBrd As New Rectangle(0, 0, xW - xMgPen, xH - xMgPen)
            g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
            xBaseBtn = RecColorDeg(Math.Abs(xRCenter.Width), Math.Abs(xRCenter.Height), xC1, xC2, xVertical)
            g.DrawImage(xBaseBtn, xMgPen, xMgPen, Math.Abs(xRCenter.Width), Math.Abs(xRCenter.Height))
            Dim xPenR As New Pen(xCB, xWPen)
            ' The outline sits inside the margin: the defaults give 2 + 1.5 + 1 = 4.5, which
            ' rounds to 4 in the Byte conversion, and CabBU's margin 0 with pen 4 gives 3.
            Dim xPMg As Byte = xMg + xWPen / 2 + 1
            g.DrawLine(xPenR, xPMg + 4, xPMg, xW - (xPMg + 4), xPMg)
            g.DrawArc(xPenR, New Rectangle(xPMg, xPMg, 10, 10), 180, 90)
            g.DrawArc(xPenR, New Rectangle(xW - (xPMg + 10), xPMg, 10, 10), 270, 90)

            g.DrawLine(xPenR, xPMg, xPMg + 4, xPMg, xH - (xPMg + 4))
            g.DrawLine(xPenR, xW - xPMg, xPMg + 4, xW - xPMg, xH - (xPMg + 4))

            g.DrawLine(xPenR, xPMg + 4, xH - xPMg, xW - (xPMg + 4), xH - xPMg)
            g.DrawArc(xPenR, New Rectangle(xPMg, xH - (xPMg + 10), 10, 10), 90, 90)
            g.DrawArc(xPenR, New Rectangle(xW - (xPMg + 10), xH - (xPMg + 10), 10, 10), 360, 90)
            g.Flush()
            xPenR.Dispose()
            xBaseBtn.Dispose()
            g.Dispose()

            ' The shadow is an outline-only copy of the shape (transparent fill, margin 0, 6-pixel
            ' pen) shifted 8 pixels down and to the right, with the button drawn over it shrunk by
            ' xWSombra. The recursive call leaves xConSombra at False, so recursion goes only one
            ' level deep.
            If xConSombra Then
                Dim xBmpDShadow As New Bitmap(xW, xH)
                Dim xCol As Color = Nothing
                Dim xBmpDShadowBrd As New Bitmap(xW, xH)
                Dim gSh As Graphics = Graphics.FromImage(xBmpDShadow)
                xCol = xCB
                ' The shadow takes the border colour only when xColorSombraBorde is set; otherwise
                ' it is Gainsboro.
                If Not xColorSombraBorde Then
                    xCol = Color.Gainsboro
                End If
                xBmpDShadowBrd.Dispose()
                xBmpDShadowBrd = BTColorDeg(xW, xH, xCol, Color.Transparent, Color.Transparent, True, 0, 6)
                gSh.Clear(Color.Transparent)
                gSh.DrawImage(xBmpDShadowBrd, 8, 8, xBmpDest.Width - 8, xBmpDest.Height - 8)
                gSh.Flush()
                gSh.DrawImage(xBmpDest, 0, 0, xBmpDest.Width - xWSombra, xBmpDest.Height - xWSombra)
                gSh.Flush()
                xBmpDShadowBrd.Dispose()
                gSh.Dispose()
                ' The unshadowed bitmap is disposed after being copied into the composite, so only
                ' the composite is returned.
                xBmpDest.Dispose()
                Return xBmpDShadow
            Else
                Return xBmpDest
            End If
        Catch ex As Exception
            Return New Bitmap(1, 1)
        End Try
    End Function
    '--------------------------
    Public Sub PaintHoverPic(ByRef pBase As Bitmap, ByRef pToPaint As Bitmap, ByRef pLocation As Point, pWidth As Integer, pHeight As Integer)
        '-------------------------------------------------------------------
        Dim g As Graphics = Graphics.FromImage(pBase)
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        g.DrawImage(pToPaint, pLocation.X, pLocation.Y, pWidth, pHeight)
        g.Flush()
        g.Dispose()
    End Sub
    '----------------------------------------------------------------
    Public Function RecColorDegBor(xW As Integer, xH As Integer, xC1 As Color, _
                                   xC2 As Color, xVertical As Boolean, xWB As Integer, xHB As Integer, xCB1 As Color, _
                                   xCB2 As Color, xVerticalB As Boolean) As Bitmap
        '----------------------------------------------------------------
        Dim xBmp As Bitmap = Nothing
        ' Builds a framed gradient: the full-size border gradient goes first, then the inner
        ' gradient is drawn over it, inset by xWB left and right and xHB top and bottom.
        xBmp = New Bitmap(xW, xH)
        Dim g As Graphics = Graphics.FromImage(xBmp)
        Dim xiW As Integer = 0
        Dim xiH As Integer = 0
        Dim xBmpBrd As Bitmap = Nothing
        Dim xBmpInside As Bitmap = Nothing

        ' Example: 100x50 with xWB 3 and xHB 2 gives a 94x46 inner area at (3,2); Math.Abs turns a
        ' negative size from oversized borders positive.
        xiW = Math.Abs(xW - (xWB * 2))
        xiH = Math.Abs(xH - (xHB * 2))

        xBmpBrd = RecColorDeg(xW, xH, xCB1, xCB2, xVerticalB)
        xBmpInside = RecColorDeg(xiW, xiH, xC1, xC2, xVertical)
        g.Clear(Color.Transparent)
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        g.DrawImage(xBmpBrd, 0, 0, xW, xH)
        g.DrawImage(xBmpInside, xWB, xHB, xiW, xiH)

        xBmpBrd.Dispose()
        xBmpInside.Dispose()
        g.Dispose()
        Return xBmp
    End Function


End Class
