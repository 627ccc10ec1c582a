Imports System.IO
Imports PdfSharp.Fonts

''' <summary>
''' Under Mono PDFsharp cannot read the fonts through Windows GDI (GetDC is missing), so the
''' reports take the TrueType file that fontconfig gives for the asked family and style (Verdana
''' is DejaVu Sans on a Debian machine). On Windows the platform lookup stays in use.
''' </summary>
Friend Class PdfFonts
    Implements IFontResolver

    ''' <summary>Call before the first XFont of a report; the resolver can only be set once.</summary>
    Friend Shared Sub Install()
        If RunsOnMono AndAlso GlobalFontSettings.FontResolver Is Nothing Then
            GlobalFontSettings.FontResolver = New PdfFonts()
        End If
    End Sub

    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim pattern = familyName & If(isBold, ":bold", "") & If(isItalic, ":italic", "") & ":fontformat=TrueType"
        Using fcMatch = Process.Start(New ProcessStartInfo("fc-match", "-f ""%{file}"" """ & pattern & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim file = fcMatch.StandardOutput.ReadToEnd()
            fcMatch.WaitForExit()
            Return New FontResolverInfo(file)
        End Using
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Return File.ReadAllBytes(faceName)
    End Function
End Class
