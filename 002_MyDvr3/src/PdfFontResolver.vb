Imports PdfSharp.Fonts

''' <summary>
''' Serves PDFsharp the machine's TrueType fonts where there is no GDI to find them (Linux, Mono):
''' the fixed-pitch families (Courier..., ...Mono) are drawn with DejaVu Sans Mono and every other one
''' (Verdana, ...) with DejaVu Sans, in their bold and oblique faces when installed, else simulated. Usar sets it once, before the first
''' XFont; where the DejaVu folder is missing (Windows) PDFsharp keeps finding fonts itself.
''' </summary>
Public Class PdfFontResolver
    Implements IFontResolver

    Private Const Carpeta As String = "/usr/share/fonts/truetype/dejavu/"

    Public Shared Sub Usar()
        SyncLock GetType(PdfFontResolver)
            If GlobalFontSettings.FontResolver Is Nothing AndAlso IO.File.Exists(Carpeta & "DejaVuSans.ttf") Then
                GlobalFontSettings.FontResolver = New PdfFontResolver
            End If
        End SyncLock
    End Sub

    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim fam As String = If(familyName.ToLower.Contains("courier") OrElse familyName.ToLower.Contains("mono"), "DejaVuSansMono", "DejaVuSans")
        Dim cara As String = fam & If(isBold, "-Bold", "") & If(isItalic, If(isBold, "Oblique", "-Oblique"), "")
        If IO.File.Exists(Carpeta & cara & ".ttf") Then Return New FontResolverInfo(cara)
        cara = fam & If(isBold, "-Bold", "")
        Return New FontResolverInfo(cara, False, isItalic)
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Return IO.File.ReadAllBytes(Carpeta & faceName & ".ttf")
    End Function

End Class
