Imports System.IO
Imports System.Text

''' <summary>
''' A small PDF writer for Exporti_KNJ._izvozPDF_ANSI: pages in millimetres from the top-left corner,
''' the standard PDF fonts (Helvetica for Arial, Times, Courier, Symbol) with the Slovene letters of
''' code page 1250, lines, shaded rectangles, JPEG pictures and one-line text cells.
''' </summary>
Public Class cPDF

    ''' <summary>
    ''' The font family chosen here selects the standard PDF font in PDFSetFont: FONT_ARIAL, and any
    ''' value not matched there, gives Helvetica.
    ''' </summary>
    Public Enum PDFFontNme
        FONT_ARIAL
        FONT_TIMES
        FONT_COURIER
        FONT_SYMBOL
    End Enum
    ''' <summary>
    ''' Only the words BOLD, ITALIC and UNDERLINE in a member's name matter, because PDFSetFont
    ''' tests the enum's name text rather than its value.
    ''' </summary>
    Public Enum PDFFontStl
        FONT_NORMAL
        FONT_BOLD
        FONT_ITALIC
        FONT_UNDERLINE
        FONT_BOLD_ITALIC
        FONT_BOLD_UNDERLINE
        FONT_ITALIC_UNDERLINE
        FONT_BOLD_ITALIC_UNDERLINE
    End Enum
    Public Enum PDFLayoutMd
        LAYOUT_DEFAULT
    End Enum
    Public Enum PDFFormatPgStr
        FORMAT_A4
    End Enum
    ''' <summary>
    ''' ORIENT_PAYSAGE swaps the A4 sides, so the page is 297 mm wide and 210 mm high.
    ''' </summary>
    Public Enum PDFOrientationStr
        ORIENT_PORTRAIT
        ORIENT_PAYSAGE
    End Enum
    Public Enum PDFUnitStr
        UNIT_MM
    End Enum
    Public Enum PDFStyleLgn
        pPDF_SOLID
    End Enum
    Public Enum PDFDrawMd
        DRAW_DRAW
    End Enum
    Public Enum PDFAlignValue
        ALIGN_LEFT
    End Enum
    Public Enum PDFBorderValue
        BORDER_NONE
    End Enum

    Public PDFTitle As String = ""
    Public PDFKeywords As String = ""
    Public PDFFileName As String = ""
    Public PDFLayoutMode As PDFLayoutMd
    Public PDFFormatPage As PDFFormatPgStr
    Public PDFOrientation As PDFOrientationStr
    Public PDFUnit As PDFUnitStr
    Public PDFTopMargin, PDFBottomMargin, PDFLeftMargin, PDFRightMargin As Single
    Public PDFView As Boolean = False
    Public PDFLineStyle As PDFStyleLgn
    Public PDFDrawMode As PDFDrawMd
    Public PDFDrawColor As Color = Color.Black
    Public PDFTextColor As Color = Color.Black
    Public PDFAlignement As PDFAlignValue
    Public PDFBorder As PDFBorderValue
    Public bPDFUnderline As Boolean = False
    ''' <summary>Graphics in millimetres that callers measure text with.</summary>
    Public _objGPicture1 As Graphics

    ''' <summary>
    ''' Points per millimetre, about 2.8346, for converting the millimetre inputs into PDF user
    ''' space.
    ''' </summary>
    Private Const MM As Single = 72 / 25.4F
    Private _objSlikaMer As New Bitmap(1, 1)
    ''' <summary>
    ''' One content stream per page. Drawing always appends to the last page, so PDFBeginDoc must
    ''' run before any drawing call.
    ''' </summary>
    Private _objStrani As New List(Of StringBuilder)
    ''' <summary>
    ''' Base font names in first-use order; a font's index here is its resource name, /F0, /F1 and
    ''' so on.
    ''' </summary>
    Private _objPisave As New List(Of String)
    ''' <summary>
    ''' Each entry packs file, width, height, colour space and Base64 JPEG bytes, joined by "|".
    ''' PDFEndDoc splits them back apart.
    ''' </summary>
    Private _objSlike As New List(Of String)
    Private _sPisava As String = "/F0"
    Private _nVelikost As Single = 10
    Private _objGdiPisava As Font

    Public ReadOnly Property PDFPageWidth() As Single
        Get
            Return IIf(PDFOrientation = PDFOrientationStr.ORIENT_PAYSAGE, 297, 210)
        End Get
    End Property
    Private ReadOnly Property _nVisina() As Single
        Get
            Return IIf(PDFOrientation = PDFOrientationStr.ORIENT_PAYSAGE, 210, 297)
        End Get
    End Property

    ''' <summary>The standard fonts need no metrics file; text is measured with _objGPicture1.</summary>
    Public Sub PDFLoadAFM()
    End Sub

    ''' <summary>Text is measured in millimetres on a bitmap's Graphics.</summary>
    Public Sub PDFInit()
        ' PDFInit must come before PDFEndDoc, which disposes this Graphics. The underline in
        ' PDFCell2 also measures text with it.
        _objGPicture1 = Graphics.FromImage(_objSlikaMer)
        _objGPicture1.PageUnit = GraphicsUnit.Millimeter
    End Sub

    Public Sub PDFBeginDoc()
        _objStrani.Clear()
        PDFNewPage()
    End Sub

    Public Sub PDFNewPage()
        ' Each page starts with a line width of about 0.1 mm (0.1 × 2.835 pt).
        _objStrani.Add(New StringBuilder("0.2835 w" & vbLf))
    End Sub

    Public Sub PDFEndPage()
    End Sub

    Private Sub _Ukaz(ByVal s As String)
        _objStrani(_objStrani.Count - 1).Append(s).Append(vbLf)
    End Sub

    Private Shared Function N(ByVal v As Single) As String
        Return v.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
    End Function
    Private Function P(ByVal x As Single, ByVal y As Single) As String
        ' Converts millimetres from the top-left corner to points from the bottom-left corner. For
        ' example, (10, 20) on a portrait page gives "28.346 785.197", since (297 − 20) × 2.8346 ≈
        ' 785.197.
        Return N(x * MM) & " " & N((_nVisina - y) * MM)
    End Function
    Private Shared Function Barva(ByVal c As Color) As String
        ' PDF colour operands are 0–1 fractions, so red 255 becomes "1" and 128 becomes "0.502".
        Return N(c.R / 255) & " " & N(c.G / 255) & " " & N(c.B / 255)
    End Function

    Public Sub PDFDrawLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        ' The stroke colour is set to black on every call; PDFDrawColor is not used here.
        _Ukaz("0 0 0 RG " & P(x1, y1) & " m " & P(x2, y2) & " l S")
    End Sub

    Public Sub PDFDrawRectangle(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
        ' PDF "re" takes the lower-left corner, so y + h is converted. The rectangle is filled
        ' with PDFDrawColor and has no outline.
        _Ukaz(Barva(PDFDrawColor) & " rg " & P(x, y + h) & " " & N(w * MM) & " " & N(h * MM) & " re f")
    End Sub

    ''' <summary>Places a JPEG file into the box.</summary>
    Public Sub PDFImage(ByVal _sDatoteka As String, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
        If Not File.Exists(_sDatoteka) Then Exit Sub
        Dim img As Image = Image.FromFile(_sDatoteka)
        ' 8-bit indexed images are declared DeviceGray and all others DeviceRGB. The file bytes
        ' are embedded unchanged as DCTDecode data, so the file must be a JPEG.
        _objSlike.Add(_sDatoteka & "|" & img.Width & "|" & img.Height & "|" & IIf(CType(img.PixelFormat, Integer) = CType(Imaging.PixelFormat.Format8bppIndexed, Integer), "DeviceGray", "DeviceRGB") & "|" & Convert.ToBase64String(File.ReadAllBytes(_sDatoteka)))
        img.Dispose()
        ' The "cm" matrix scales the image's unit square to w × h points at the box's lower-left
        ' corner. /I plus the new index refers to the entry just added.
        _Ukaz("q " & N(w * MM) & " 0 0 " & N(h * MM) & " " & P(x, y + h) & " cm /I" & (_objSlike.Count - 1) & " Do Q")
    End Sub

    Public Sub PDFSetFont(ByVal _eIme As PDFFontNme, ByVal _nVel As Single, ByVal _eStil As PDFFontStl)
        Dim b As Boolean = _eStil.ToString.Contains("BOLD"), i As Boolean = _eStil.ToString.Contains("ITALIC")
        ' Underline is not a font variant in PDF. It is remembered here and drawn as a line by
        ' PDFCell2.
        bPDFUnderline = _eStil.ToString.Contains("UNDERLINE")
        Dim s As String
        Select Case _eIme
            Case PDFFontNme.FONT_TIMES : s = IIf(b And i, "Times-BoldItalic", IIf(b, "Times-Bold", IIf(i, "Times-Italic", "Times-Roman")))
            Case PDFFontNme.FONT_COURIER : s = "Courier" & IIf(b And i, "-BoldOblique", IIf(b, "-Bold", IIf(i, "-Oblique", "")))
            Case PDFFontNme.FONT_SYMBOL : s = "Symbol"
            Case Else : s = "Helvetica" & IIf(b And i, "-BoldOblique", IIf(b, "-Bold", IIf(i, "-Oblique", "")))
        End Select
        ' A font is registered only once, so repeated calls reuse its /F number.
        If Not _objPisave.Contains(s) Then _objPisave.Add(s)
        _sPisava = "/F" & _objPisave.IndexOf(s)
        _nVelikost = _nVel
        ' A matching GDI font is kept only for measuring the underline width.
        _objGdiPisava = New Font(CStr(IIf(_eIme = PDFFontNme.FONT_TIMES, "Times New Roman", IIf(_eIme = PDFFontNme.FONT_COURIER, "Courier New", "Arial"))), _nVel,
                                 CType(IIf(b, FontStyle.Bold, 0) Or IIf(i, FontStyle.Italic, 0), FontStyle))
    End Sub

    ''' <summary>Writes the text from (x, y), the top of the line, in the current font and colour.</summary>
    Public Sub PDFCell2(ByVal _sBesedilo As String, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Object, ByVal _sPovezava As String)
        ' The baseline lies 0.9 × size points below the top. For size 10 that is 9 pt, or about
        ' 3.175 mm.
        Dim _nOsnova As Single = y + _nVelikost * 0.9F / MM
        Dim t As New StringBuilder
        For Each c As Char In _sBesedilo
            ' Each of these ten letters maps by position to the byte that the /Differences array
            ' in PDFEndDoc names for it. For example, Č becomes 200.
            Dim k As Integer = "ŠŽšžĆČĐćčđ".IndexOf(c)
            Dim b As Integer = IIf(k >= 0, New Integer() {138, 142, 154, 158, 198, 200, 208, 230, 232, 240}(Math.Max(k, 0)), AscW(c))
            ' Characters outside a single byte are written as "?".
            If b > 255 Then b = AscW("?"c)
            ' Parentheses and backslashes are escaped, and bytes outside 32–126 become three-digit
            ' octal escapes. For example, byte 200 becomes \310.
            t.Append(IIf(c = "("c Or c = ")"c Or c = "\"c, "\" & c, IIf(b < 32 Or b > 126, "\" & Convert.ToString(b, 8).PadLeft(3, "0"c), ChrW(b))))
        Next
        _Ukaz("BT " & Barva(PDFTextColor) & " rg " & _sPisava & " " & N(_nVelikost) & " Tf " & P(x, _nOsnova) & " Td (" & t.ToString & ") Tj ET")
        If bPDFUnderline And _objGdiPisava IsNot Nothing Then
            ' The underline runs 0.4 mm below the baseline, for the width that
            ' HiBrowseModul._TextWidth returns for the text.
            _Ukaz(Barva(PDFTextColor) & " RG " & P(x, _nOsnova + 0.4F) & " m " & P(x + HiBrowseModul._TextWidth(_objGPicture1, _sBesedilo, _objGdiPisava), _nOsnova + 0.4F) & " l S")
        End If
    End Sub

    ''' <summary>Writes the file named PDFFileName and, with PDFView, opens it.</summary>
    Public Sub PDFEndDoc()
        Dim o As New List(Of Byte())
        ' ISO-8859-1 (code page 28591) turns each character 0–255 into exactly one byte, so the
        ' text length matches the byte count.
        Dim enc As Encoding = Encoding.GetEncoding(28591)
        ' Objects are numbered 1 Catalog, 2 Pages, 3 Info, then fonts, images and page pairs. With
        ' 2 fonts and 1 image, the fonts are 4–5, the image is 6, and page 0 is object 7 with its
        ' contents in 8.
        Dim nPisave As Integer = 3, nSlike As Integer = nPisave + _objPisave.Count, nStrani As Integer = nSlike + _objSlike.Count
        Dim kids As New StringBuilder, res As New StringBuilder("/Font <<")
        For i As Integer = 0 To _objPisave.Count - 1
            res.Append(" /F" & i & " " & (nPisave + i + 1) & " 0 R")
        Next
        res.Append(" >> /XObject <<")
        For i As Integer = 0 To _objSlike.Count - 1
            res.Append(" /I" & i & " " & (nSlike + i + 1) & " 0 R")
        Next
        res.Append(" >>")
        For i As Integer = 0 To _objStrani.Count - 1
            ' Each page takes two objects, the page dictionary followed by its contents, so the
            ' page objects go up in steps of two.
            kids.Append((nStrani + 2 * i + 1) & " 0 R ")
        Next
        o.Add(enc.GetBytes("<< /Type /Catalog /Pages 2 0 R >>"))
        o.Add(enc.GetBytes("<< /Type /Pages /Count " & _objStrani.Count & " /Kids [" & kids.ToString & "] >>"))
        o.Add(enc.GetBytes("<< /Title (" & PDFTitle & ") /Keywords (" & PDFKeywords & ") /Producer (cPDF) >>"))
        For Each s As String In _objPisave
            ' Symbol keeps its built-in encoding. The other fonts extend WinAnsi so that the
            ' remapped bytes show the Slovene letters.
            o.Add(enc.GetBytes("<< /Type /Font /Subtype /Type1 /BaseFont /" & s & IIf(s = "Symbol", "", " /Encoding << /Type /Encoding /BaseEncoding /WinAnsiEncoding /Differences [138 /Scaron 142 /Zcaron 154 /scaron 158 /zcaron 198 /Cacute 200 /Ccaron 208 /Dcroat 230 /cacute 232 /ccaron 240 /dcroat] >>") & " >>"))
        Next
        For Each s As String In _objSlike
            Dim a() As String = Split(s, "|"), b() As Byte = Convert.FromBase64String(a(4))
            o.Add(_Tok(enc, "<< /Type /XObject /Subtype /Image /Width " & a(1) & " /Height " & a(2) & " /ColorSpace /" & a(3) & " /BitsPerComponent 8 /Filter /DCTDecode", b))
        Next
        For i As Integer = 0 To _objStrani.Count - 1
            ' Every page shares the same resource dictionary listing all fonts and images, and
            ' uses the same MediaBox size.
            o.Add(enc.GetBytes("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & N(PDFPageWidth * MM) & " " & N(_nVisina * MM) & "] /Resources << " & res.ToString & " >> /Contents " & (nStrani + 2 * i + 2) & " 0 R >>"))
            o.Add(_Tok(enc, "<<", enc.GetBytes(_objStrani(i).ToString)))
        Next
        ' FileMode.Create overwrites any existing file.
        Using fs As New FileStream(PDFFileName, FileMode.Create)
            Dim _nOdmiki As New List(Of Long)
            Dim w = Sub(s As String)
                        Dim bb() As Byte = enc.GetBytes(s)
                        fs.Write(bb, 0, bb.Length)
                    End Sub
            w("%PDF-1.4" & vbLf)
            For i As Integer = 0 To o.Count - 1
                ' The byte offset of each object is recorded before it is written, for the xref
                ' table.
                _nOdmiki.Add(fs.Position)
                w((i + 1) & " 0 obj" & vbLf)
                fs.Write(o(i), 0, o(i).Length)
                w(vbLf & "endobj" & vbLf)
            Next
            Dim x As Long = fs.Position
            w("xref" & vbLf & "0 " & (o.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each n As Long In _nOdmiki
                ' Each xref entry must be exactly 20 bytes: a 10-digit offset, a 5-digit
                ' generation, "n", a space and a line feed.
                w(n.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            ' Size counts object 0 as well, and startxref gives the byte offset where the xref
            ' section begins.
            w("trailer" & vbLf & "<< /Size " & (o.Count + 1) & " /Root 1 0 R /Info 3 0 R >>" & vbLf & "startxref" & vbLf & x & vbLf & "%%EOF" & vbLf)
        End Using
        ' After this, the measuring bitmap and its Graphics are gone, so the instance cannot be
        ' initialised again.
        _objGPicture1.Dispose()
        _objSlikaMer.Dispose()
        If PDFView Then
            Try
                ' The file opens with the system's default handler, and any failure to open it is
                ' ignored.
                Process.Start(PDFFileName)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>A stream object: the dictionary begun in _sSlovar, its length and the bytes.</summary>
    Private Shared Function _Tok(ByVal enc As Encoding, ByVal _sSlovar As String, ByVal b() As Byte) As Byte()
        ' The dictionary arrives open and is closed here after /Length, which is the byte count of
        ' b.
        Dim z() As Byte = enc.GetBytes(_sSlovar & " /Length " & b.Length & " >>" & vbLf & "stream" & vbLf)
        Dim k() As Byte = enc.GetBytes(vbLf & "endstream")
        Return z.Concat(b).Concat(k).ToArray
    End Function
End Class
