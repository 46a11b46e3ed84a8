Option Strict Off

Imports System.Drawing.Printing

''' <summary>
''' The drawing half of HiBrowsePrint: puts the rows of a laid-out table (HiBrowseIzpisPoDICu) on a
''' page, in millimetres. The preview draws its pages with the same _NarisiStran.
''' </summary>
Partial Public Class HiBrowsePrint

    ''' <summary>
    ''' Prints the page _nCurrentPage and moves on until _nToPage. With _bTopMargine the layout is
    ''' placed from the printable area's corner (the printer's own margin stays); without it the
    ''' positions are taken from the paper's edge.
    ''' </summary>
    Public Sub _PrintDokument_IzpisiTiskalnik(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim _nDX As Single = 0, _nDY As Single = 0
        If Not _bTopMargine Then
            _nDX = -e.PageSettings.HardMarginX * 0.254
            _nDY = -e.PageSettings.HardMarginY * 0.254
        End If
        e.Graphics.PageUnit = GraphicsUnit.Millimeter
        ' Mono's printer surface places text in points, whatever the page unit, and takes font
        ' sizes as pixels of 96 to the inch.
        _NarisiStran(e.Graphics, _objMojDT, _nCurrentPage, _nFontFaktor, _nDX, _nDY, _TiskalnikNaMm())
        _nCurrentPage += 1
        e.HasMorePages = _nCurrentPage <= _nToPage
    End Sub

    ''' <summary>
    ''' Draws every row of _objDT whose Page is _nStran. Graphics must be in millimetres; _nDX/_nDY
    ''' shift the whole page. Markers in Col1: /LINE/, /DLINE/, /SLIKA/;name, /SLIKABLAGO/;name (Col1
    ''' to Col3), /EANKODADOKUMENTA/;code. In any column: /SLIKACOL/ (picture from the row's slika),
    ''' $EANCOL$;code and $QR_CODE$;text. Other cells are text with the FontC string
    ''' "[|]font;size;bold;italic;underline;background;foreground[|];width;borders".
    ''' </summary>
    Public Shared Sub _NarisiStran(ByVal g As Graphics, ByVal _objDT As DataTable, ByVal _nStran As Integer,
                                   Optional ByVal _nFontFaktor As Single = 1, Optional ByVal _nDX As Single = 0, Optional ByVal _nDY As Single = 0,
                                   Optional ByVal _nEnotNaMm As Single = 0)
        If _objDT Is Nothing Then Exit Sub
        Dim _objPen As New Pen(Color.Black, 0.1)
        ' Text (_Besedilo) is placed in pixels with the shift added; the rest is moved here.
        g.TranslateTransform(_nDX, _nDY)
        For Each dr As DataRow In _objDT.Select("Page=" & _nStran)
            Dim y As Single = JeNul(dr("CurrentY"), 0), h As Single = JeNul(dr("MaxHeight"), 0)
            Dim s1 As String = dr("Col1").ToString
            If s1 = "/LINE/" Or s1 = "/DLINE/" Then
                g.DrawLine(_objPen, CSng(dr("CXC1")), y + 0.45F, CSng(dr("CurrentX2")), y + 0.45F)
                If s1 = "/DLINE/" Then g.DrawLine(_objPen, CSng(dr("CXC1")), y + 0.95F, CSng(dr("CurrentX2")), y + 0.95F)
            ElseIf s1.StartsWith("/SLIKA/;") Then
                _Slika(g, _VrniSlikoFromLogotipi(Split(s1, ";")(1)), dr("CXC1"), y, dr("CurrentX2"), h)
            ElseIf s1.StartsWith("/SLIKABLAGO/;") Then
                For k As Integer = 1 To 3
                    If dr("Col" & k).ToString.StartsWith("/SLIKABLAGO/;") And Val(dr("FontC" & k).ToString) > 0 Then
                        _Slika(g, _VrniSlikoFromBlago(Split(dr("Col" & k).ToString, ";")(1)), dr("CXC" & k), y, dr("CurrentX2"), Val(dr("FontC" & k).ToString))
                    End If
                Next
            ElseIf s1.StartsWith("/EANKODADOKUMENTA/;") Then
                _Slika(g, _CrtnaKoda(Split(s1, ";")(1), False), dr("CXC1"), y, dr("CurrentX2"), h)
            Else
                Dim _nMaxCol As Integer = JeNul(dr("MaxCol"), 0)
                Dim _nCRLF As Single = JeNul(dr("MaxHEightCRLF"), 0)
                ' Every other printed line is shaded across the row.
                If JeNul(dr("Oznaci"), False) = True AndAlso _nMaxCol > 0 Then
                    Dim x1 As Single = Single.MaxValue, x2 As Single = 0
                    For k As Integer = 1 To _nMaxCol
                        Dim a() As String = _FontPolja(dr("FontC" & k).ToString)
                        If IsDBNull(dr("CXC" & k)) Then Continue For
                        x1 = Math.Min(x1, _ZacetekCelice(dr, k, Val(a(7))))
                        x2 = Math.Max(x2, _ZacetekCelice(dr, k, Val(a(7))) + Val(a(7)))
                    Next
                    If x2 > x1 Then g.FillRectangle(New SolidBrush(Color.FromArgb(242, 242, 242)), x1, y, x2 - x1, h)
                End If
                For k As Integer = 1 To _nMaxCol
                    If IsDBNull(dr("CXC" & k)) Then Continue For
                    Dim _sFontC As String = dr("FontC" & k).ToString
                    Dim a() As String = _FontPolja(_sFontC)
                    Dim _nSir As Single = Val(a(7)), cx As Single = dr("CXC" & k)
                    Dim x0 As Single = _ZacetekCelice(dr, k, _nSir)
                    Dim _sCol As String = dr("Col" & k).ToString
                    Dim bg As Color = ColorTranslator.FromWin32(CInt(Val(a(5))))
                    If a(5) <> "" AndAlso bg.ToArgb <> Color.White.ToArgb Then g.FillRectangle(New SolidBrush(bg), x0, y, _nSir, h)
                    If _sCol.Contains("/SLIKACOL/") Then
                        If Not IsDBNull(dr("slika")) Then _Slika(g, _GetImageFromByteArray(dr("slika")), x0, y, _nSir, h, True)
                    ElseIf _sCol.StartsWith("$EANCOL$;") Or _sCol.StartsWith("$QR_CODE$;") Then
                        Dim bQR As Boolean = _sCol.StartsWith("$QR_CODE$;")
                        _Slika(g, _CrtnaKoda(Mid(_sCol, InStr(_sCol, ";") + 1), bQR), x0, y, IIf(bQR, Math.Min(_nSir, h), _nSir), h, bQR)
                    ElseIf _sCol <> "" And a(0) <> "" Then
                        Dim st As FontStyle = FontStyle.Regular
                        If a(2) = "True" Then st = st Or FontStyle.Bold
                        If a(3) = "True" Then st = st Or FontStyle.Italic
                        If a(4) = "True" Then st = st Or FontStyle.Underline
                        Dim f As New Font(a(0), CSng(Math.Max(Val(Replace(a(1), ",", ".")), 1) * _nFontFaktor), st)
                        Dim fc As Color = IIf(a(6) = "", Color.Black, ColorTranslator.FromWin32(CInt(Val(a(6)))))
                        _Besedilo(g, Split(_sCol, vbCrLf), f, fc, cx + _nDX, y + _nDY, _nCRLF, dr("PorC" & k).ToString, _nEnotNaMm)
                        f.Dispose()
                    End If
                    ' Bars: a leading "|" at the cell's own anchor, a trailing one at the neighbour's.
                    If _sFontC.StartsWith("|") Then g.DrawLine(_objPen, cx, y, cx, y + h)
                    If _sFontC.Contains("|;") Or _sFontC.EndsWith("|") Then
                        Dim kk As Integer = IIf(dr("PorC" & k).ToString = "L", k + 1, k - 1)
                        If kk >= 1 And kk <= _nMaxCol AndAlso Not IsDBNull(dr("CXC" & kk)) Then g.DrawLine(_objPen, CSng(dr("CXC" & kk)), y, CSng(dr("CXC" & kk)), y + h)
                    End If
                    ' Border digits: 1 left, 2 top, 3 right, 4 bottom.
                    If _nSir > 0 Then
                        If a(8).Contains("1") Then g.DrawLine(_objPen, x0, y, x0, y + h)
                        If a(8).Contains("2") Then g.DrawLine(_objPen, x0, y, x0 + _nSir, y)
                        If a(8).Contains("3") Then g.DrawLine(_objPen, x0 + _nSir - 0.1F, y, x0 + _nSir - 0.1F, y + h)
                        If a(8).Contains("4") Then g.DrawLine(_objPen, x0, y + h - 0.1F, x0 + _nSir, y + h - 0.1F)
                    End If
                Next
            End If
        Next
        g.TranslateTransform(-_nDX, -_nDY)
        _objPen.Dispose()
    End Sub

    ''' <summary>
    ''' The k of _Besedilo on a printer page: 0 (the page's own units), but on Mono, whose printer
    ''' surface places text in points whatever the page unit, points to the millimetre.
    ''' </summary>
    Friend Shared Function _TiskalnikNaMm() As Single
        Return IIf(Type.GetType("Mono.Runtime") Is Nothing, 0, 72 / 25.4F)
    End Function

    ''' <summary>
    ''' Writes the lines of a cell from its anchor x (mm, by the alignment L, D or R, or C), the first one
    ''' on the row's tallest first line. Text is measured and drawn in device pixels, which GDI+ and
    ''' Mono's libgdiplus place alike (the latter ignores the page unit for text).
    ''' </summary>
    Friend Shared Sub _Besedilo(ByVal g As Graphics, ByVal v() As String, ByVal f As Font, ByVal fc As Color, ByVal x As Single, ByVal y As Single, ByVal _nCRLF As Single, ByVal _sPor As String, ByVal k As Single)
        Dim _eEnota As GraphicsUnit = g.PageUnit, _nMerilo As Single = g.PageScale
        ' Text goes in device pixels (k to the millimetre), which GDI+ and libgdiplus place alike.
        Dim kf As Single = IIf(k = 0, _nMerilo, 0.75F)
        If k = 0 Then k = g.DpiX / 25.4F * IIf(_eEnota = GraphicsUnit.Millimeter, _nMerilo, 1)
        Dim fz As Font = If(kf <> 1, New Font(f.FontFamily, f.Size * kf, f.Style), f)
        Dim m As Drawing2D.Matrix = g.Transform
        g.ResetTransform()
        g.PageUnit = GraphicsUnit.Pixel
        g.PageScale = 1
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Dim sf As StringFormat = StringFormat.GenericTypographic
        Dim b As New SolidBrush(fc)
        Dim _nH0 As Single = _Mera(IIf(v(0) = "", " ", v(0)), f).Height
        Dim y0 As Single = y + IIf(_nCRLF > _nH0, _nCRLF - _nH0, 0)
        For z As Integer = 0 To UBound(v)
            Dim w As Single = _Mera(v(z), f).Width
            Dim tx As Single = _Zacetek(_sPor, x, w)
            g.DrawString(v(z), fz, b, tx * k, (y0 + z * _nH0) * k, sf)
        Next
        b.Dispose()
        If fz IsNot f Then fz.Dispose()
        g.PageUnit = _eEnota
        g.PageScale = _nMerilo
        g.Transform = m
    End Sub

    Private Shared _objMerilo As Graphics = Graphics.FromImage(New Bitmap(1, 1))

    ''' <summary>Size of the text in millimetres, measured in pixels of 96 to the inch.</summary>
    Private Shared Function _Mera(ByVal s As String, ByVal f As Font) As SizeF
        Dim z As SizeF = _objMerilo.MeasureString(s, f, New PointF(0, 0), StringFormat.GenericTypographic)
        Return New SizeF(z.Width * 25.4F / _objMerilo.DpiX, z.Height * 25.4F / _objMerilo.DpiY)
    End Function

    ''' <summary>The FontC fields without the bars, always at least nine.</summary>
    Private Shared Function _FontPolja(ByVal _sFontC As String) As String()
        Dim a() As String = Split(Replace(_sFontC, "|", ""), ";")
        If UBound(a) < 8 Then ReDim Preserve a(8)
        For i As Integer = 0 To 8
            If a(i) Is Nothing Then a(i) = ""
        Next
        Return a
    End Function

    ''' <summary>Left edge of cell k, from its anchor CXC and alignment PorC (_Zacetek).</summary>
    Friend Shared Function _ZacetekCelice(ByVal dr As DataRow, ByVal k As Integer, ByVal _nSir As Single) As Single
        Return _Zacetek(dr("PorC" & k).ToString, dr("CXC" & k), _nSir)
    End Function

    ''' <summary>Left edge of a text _nSir wide: the anchor x is the left edge for L, the right for D or R (the code-list print), the centre for C.</summary>
    Private Shared Function _Zacetek(ByVal _sPor As String, ByVal x As Single, ByVal _nSir As Single) As Single
        Select Case _sPor
            Case "D", "R" : Return x - _nSir
            Case "C" : Return x - _nSir / 2
            Case Else : Return x
        End Select
    End Function

    ''' <summary>Draws a picture into the box, stretched or (with _bRazmerje) fitted and centred.</summary>
    Private Shared Sub _Slika(ByVal g As Graphics, ByVal img As Image, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, Optional ByVal _bRazmerje As Boolean = False)
        If img Is Nothing Or w <= 0 Or h <= 0 Then Exit Sub
        If _bRazmerje Then
            Dim r As Single = Math.Min(w / img.Width, h / img.Height)
            g.DrawImage(img, x + (w - img.Width * r) / 2, y + (h - img.Height * r) / 2, img.Width * r, img.Height * r)
        Else
            g.DrawImage(img, x, y, w, h)
        End If
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Bar code picture of the text: a QR code, EAN-13 for 12 or 13 digits, otherwise Code 128.
    ''' Nothing when the text can't be encoded.
    ''' </summary>
    Public Shared Function _CrtnaKoda(ByVal _sNiz As String, ByVal _bQR As Boolean) As Image
        _sNiz = Trim(_sNiz)
        If _sNiz = "" Then Return Nothing
        Dim bw As New ZXing.BarcodeWriter
        bw.Options = New ZXing.Common.EncodingOptions With {.Width = IIf(_bQR, 200, 400), .Height = IIf(_bQR, 200, 100), .Margin = 1}
        If _bQR Then
            bw.Format = ZXing.BarcodeFormat.QR_CODE
        ElseIf _sNiz Like New String("#", Len(_sNiz)) And (Len(_sNiz) = 12 Or Len(_sNiz) = 13) Then
            bw.Format = ZXing.BarcodeFormat.EAN_13
        Else
            bw.Format = ZXing.BarcodeFormat.CODE_128
        End If
        Try
            Return bw.Write(_sNiz)
        Catch ex As Exception
            ' A number whose check digit is wrong for EAN-13 is written in Code 128.
            If bw.Format <> ZXing.BarcodeFormat.EAN_13 Then Return Nothing
            bw.Format = ZXing.BarcodeFormat.CODE_128
            Return bw.Write(_sNiz)
        End Try
    End Function
End Class
