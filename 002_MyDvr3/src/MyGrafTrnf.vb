Imports System.Drawing.Drawing2D

Public Class MyGrafTrnf

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stretches to exactly pSize and ignores the aspect ratio.
    ''' </summary>
    Function aChnSixeImg(ByVal pBitmap As Bitmap, ByVal pSize As Size) As Bitmap
        Dim tmpRetBitmap As Bitmap = New Bitmap(pSize.Width, pSize.Height)
        Dim Canvas As Graphics = Graphics.FromImage(tmpRetBitmap)
        Canvas.SmoothingMode = SmoothingMode.HighQuality
        Canvas.DrawImage(pBitmap, 0, 0, pSize.Width, pSize.Height)
        Return tmpRetBitmap
    End Function
    Function aChnPropImg(ByVal pBitmap As Bitmap, ByVal pSize As Size, ByVal pColor As Color) As Bitmap
        Dim tmpRetBitmap As Bitmap = New Bitmap(pSize.Width, pSize.Height)
        Dim Canvas As Graphics = Graphics.FromImage(tmpRetBitmap)
        Dim strSizeTMX As Size = pBitmap.Size
        Dim LK As Long = 0, LH As Long = 0
        Canvas.SmoothingMode = SmoothingMode.HighQuality
      

        Canvas.Clear(pColor)
        ' Both sides take the same factor until both fit: a 100x60 picture in a 50x50 frame ends at
        ' 50x30. A picture that fits keeps its size.
        Dim f As Double = Math.Min(1, Math.Min(pSize.Width / strSizeTMX.Width, pSize.Height / strSizeTMX.Height))
        strSizeTMX = New Size(CInt(strSizeTMX.Width * f), CInt(strSizeTMX.Height * f))
        ' The offsets center the picture. For the 50x30 case they give 0 and 10.
        LK = Math.Abs((pSize.Width - strSizeTMX.Width) / 2)
        LH = Math.Abs((pSize.Height - strSizeTMX.Height) / 2)
        Canvas.DrawImage(pBitmap, LK, LH, strSizeTMX.Width, strSizeTMX.Height)
        Return tmpRetBitmap
    End Function
End Class
