Imports PdfSharp.Fonts
Imports System.IO

''' <summary>
''' PDFsharp 6 finds no fonts of its own off Windows. Each face _izvozPDF asks for is the TrueType
''' file that fontconfig (fc-match) picks for the family, weight and slant: the same choice GDI+
''' (libgdiplus) makes when the report is measured.
''' </summary>
Public Class PdfPisave
    Implements IFontResolver

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Return New FontResolverInfo(familyName & If(bold, ":bold", "") & If(italic, ":italic", ""))
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Dim objZagon As New ProcessStartInfo("fc-match", "-f %{file} """ & faceName & ":fontformat=TrueType""")
        objZagon.UseShellExecute = False
        objZagon.RedirectStandardOutput = True
        Using objFc As Process = Process.Start(objZagon)
            Dim sDatoteka As String = objFc.StandardOutput.ReadToEnd()
            objFc.WaitForExit()
            Return File.ReadAllBytes(sDatoteka)
        End Using
    End Function
End Class

Partial Module Exporti_KNJ

    ''' <summary>
    ''' PDFsharp 6 has no XImage.FromGdiPlusImage: the picture goes to PDFsharp as a PNG stream.
    ''' </summary>
    Friend Function _XImageIzSlike(ByVal objImg As Image) As PdfSharp.Drawing.XImage
        Dim objTok As New MemoryStream
        objImg.Save(objTok, Imaging.ImageFormat.Png)
        objTok.Position = 0
        Return PdfSharp.Drawing.XImage.FromStream(objTok)
    End Function

End Module
