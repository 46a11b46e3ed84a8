' Renders a pre-laid-out DataTable into an A4 PDF file with PDFsharp, one DataRow per printed
' band. A vertical cursor in millimetres, dRowDelta, starts at the top margin read from the
' nastavitve table, moves down by each row's height, and resets whenever the row's Page value
' changes. Rows whose Col1 or Col2 holds a marker such as /LINE/, /DLINE/, /SLIKA/ or /SLIKABLAGO/
' draw rules or images. All other rows draw per-column backgrounds, text, separators, borders and
' embedded pictures. Text is measured with a hidden GDI+ Graphics set to millimetres, so
' measurements match the PDF coordinates.
Partial Module Exporti_KNJ


    ''' <summary>
    ''' Expects a DataTable with columns Page, MaxCol, MaxHeight, MAXHEIGHTCRLF, CurrentX2, SLIKA,
    ''' and Col/FontC/CXC/PorC columns numbered from 1 to at least 4. Writes the PDF to _sIme_PDF,
    ''' replacing any existing file, and opens it afterwards when _bPrikazi is True. Every exception
    ''' is caught and shown in a message box, so callers never see a failure.
    ''' </summary>
    Public Sub _izvozPDF(ByVal _sIme_PDF As String, _objDT As DataTable, Optional ByVal _bPrikazi As Boolean = True, Optional _bLezeciList As Boolean = False, Optional ByVal _sDoflikajPredracunStevilka As String = "", Optional ByVal _sOblikaIzpisa As String = "")
        Dim i, iCol As Integer
        Dim dRowDelta, dColDelta As Single
        Dim Arr() As String
        Dim objRow As DataRow
        Dim iPage As Integer
        Dim sTmp As String
        Dim objFont As PdfSharp.Drawing.XFont
        Dim iSizeTrenutniZgornji, iSizeRobDolej As Decimal
        Dim pdfDoc As New PdfSharp.Pdf.PdfDocument
        Dim pdfPage As PdfSharp.Pdf.PdfPage

        Dim pdfGraphics As PdfSharp.Drawing.XGraphics
        Dim objImg As Image = Nothing
        Dim clrFColor, clrBColor As Color

        Dim iSirina As Integer = 0, dSizeR As Single = 0
        Dim lIndex As Long
        Dim bSlika As Boolean = False
        Dim iColCXCRoba As Single
        Dim stestPDF As New System.Windows.Forms.PictureBox
        Dim xfont As System.Drawing.Font
        Dim sText As String


        Dim g As Graphics
        ' This Graphics comes from an off-screen PictureBox and uses millimetre units, so
        ' _TextWidth and _TextHeight return sizes in the same unit as the PDF XGraphics created
        ' below.
        g = stestPDF.CreateGraphics
        g.PageUnit = GraphicsUnit.Millimeter

        Try
            ' The font resolver is a process-wide PDFsharp setting, so it is assigned only once.
            ' Later exports reuse the resolver already in place.
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New PdfPisave

            _HisLogiranjeSpremb("Kreiram PDF v mapo " & _sIme_PDF)
            Dim fiDat As New IO.FileInfo(_sIme_PDF)
            ' Deletes an earlier file of the same name before rendering, so the Save at the end
            ' writes a fresh document.
            If fiDat.Exists Then fiDat.Delete()

            ' Resets the module-level _aLogoTipi to Nothing before any image lookup in this
            ' export.
            If _aLogoTipi IsNot Nothing Then
                _aLogoTipi = Nothing
            End If

            clrFColor = Color.Black
            clrBColor = Color.White

            ' Default top margin is 9 mm; it is kept when the current user has no ROB_ZGORAJ
            ' setting.
            iSizeTrenutniZgornji = 9
            iSizeRobDolej = 9
            Using loHDB As New HDABase("P", 120)
                ' The upper-case function differs by provider: UPPER for SQL, ucase otherwise. The
                ' user name has single quotes doubled before it is placed in the literal.
                If AppVars._gsProvider = "SQL" Then
                    loHDB._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and UPPER(spremenljivka)='ROB_ZGORAJ'  "
                Else
                    loHDB._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and  ucase(spremenljivka)='ROB_ZGORAJ'  "
                End If
                loHDB._FillDataReader()
                If loHDB._objDataReader.HasRows Then
                    loHDB._objDataReader.Read()
                    ' Only the first matching row is read, and Int drops any fraction, so a stored
                    ' 12.7 gives a 12 mm top margin.
                    iSizeTrenutniZgornji = Int(loHDB._objDataReader("vrednost"))
                End If
            End Using

            pdfDoc.Info.Title = "IxdeRo PDF Dokument"
            pdfDoc.Info.Keywords = "PDF dokument"
            pdfDoc.PageLayout = PdfSharp.Pdf.PdfPageLayout.OneColumn

            ' The first page is created before the loop as page 1. If the first row carries Page
            ' 2, page 1 stays blank and a second page is added at once.
            pdfPage = pdfDoc.AddPage
            pdfPage.Size = PdfSharp.PageSize.A4
            If _bLezeciList Then
                pdfPage.Orientation = PdfSharp.PageOrientation.Landscape
            Else
                pdfPage.Orientation = PdfSharp.PageOrientation.Portrait
            End If

            ' Millimetre units let the CXC, CurrentX2 and MaxHeight values from the table be used
            ' directly as PDF coordinates.
            pdfGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfPage, PdfSharp.Drawing.XGraphicsUnit.Millimeter)
            dRowDelta = iSizeTrenutniZgornji
            dColDelta = 0
            iPage = 1

            ' Rows are drawn strictly in table order. dRowDelta holds the top of the current band
            ' and only grows within a page.
            For Each objRow In _objDT.Rows
                ' A new page is started whenever Page differs from the last one seen, not only
                ' when it increases. Rows must therefore be grouped by page, or each change back
                ' and forth adds another page.
                If objRow("Page") <> iPage Then
                    pdfPage = pdfDoc.AddPage
                    pdfPage.Size = PdfSharp.PageSize.A4
                    If _bLezeciList Then
                        pdfPage.Orientation = PdfSharp.PageOrientation.Landscape
                    Else
                        pdfPage.Orientation = PdfSharp.PageOrientation.Portrait
                    End If
                    pdfGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfPage, PdfSharp.Drawing.XGraphicsUnit.Millimeter)
                    dRowDelta = iSizeTrenutniZgornji
                    dColDelta = 0
                    iPage = objRow("Page")
                End If

                ' A /LINE/ row draws a hairline from CXC1 to CurrentX2, 0.45 mm below the cursor,
                ' and advances 1 mm.
                If objRow("Col" & 1).ToString = "/LINE/" Then
                    Dim crayonT3 As New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.1)
                    pdfGraphics.DrawLine(crayonT3, objRow("CXC" & 1), dRowDelta + 0.45, objRow("CurrentX2"), dRowDelta + 0.45)
                    dRowDelta += 1
                ElseIf objRow("Col" & 1).ToString = "/DLINE/" Then
                    Dim crayonT3 As New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.1)
                    pdfGraphics.DrawLine(crayonT3, objRow("CXC" & 1), dRowDelta + 0.45, objRow("CurrentX2"), dRowDelta + 0.45)
                    pdfGraphics.DrawLine(crayonT3, objRow("CXC" & 1), dRowDelta + 0.95, objRow("CurrentX2"), dRowDelta + 0.95)
                    dRowDelta += 1.5
                ElseIf Left(objRow("Col" & 1).ToString, 7) = "/SLIKA/" Then
                    'ce je slika je poznano kako je vrisana 11.6.2010
                    Arr = Split(objRow("Col" & 1), ";")
                    'izlušči ime
                    sTmp = Left(Arr(1), InStr(Arr(1), ".")) & "jpg"

                    ' When either global flag is set, the three names GLAVA, ZIG and NOGA are
                    ' fetched by fixed ImeSlike values from LOGOTIPI. Every other name still goes
                    ' through _VrniSlikoFromLogotipi with the name as given.
                    If CBool(_VARGLOB("MIT", "L", Nothing, False)) Or CBool(_VARGLOB("PDFDRUGLOGO", "L", Nothing, False)) Then
                        Dim dT3 As New DataTable
                        If sTmp.ToUpper = "GLAVA.JPG" Or sTmp.ToUpper = "ZIG.JPG" Or sTmp.ToUpper = "NOGA.JPG" Then
                            Using loHDB As New HDABase("P", 120)
                                If sTmp.ToUpper = "GLAVA.JPG" Then
                                    loHDB._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("GLAVAzlogo.BMP", "\", "") & "'"
                                ElseIf sTmp.ToUpper = "ZIG.JPG" Then
                                    loHDB._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("ZIGzlogo.BMP", "\", "") & "'"
                                ElseIf sTmp.ToUpper = "NOGA.JPG" Then
                                    loHDB._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("NOGAzlogo.BMP", "\", "") & "'"
                                End If
                                loHDB._FillDataTable(dT3)
                            End Using
                            ' If no LOGOTIPI row matches, objImg stays Nothing and nothing is
                            ' drawn, but the band height below is still consumed.
                            If dT3.Rows.Count > 0 Then
                                objImg = _GetImageFromByteArray(dT3.Rows(0)("Podatki"))
                            End If
                            dT3.Clear()
                            dT3 = Nothing
                        Else
                            objImg = _VrniSlikoFromLogotipi(Arr(1), False)
                        End If
                    Else
                        objImg = _VrniSlikoFromLogotipi(Arr(1), False)
                    End If

                    If Not objImg Is Nothing Then
                        Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                        ' DrawImage takes x, y, width and height, so CurrentX2 is the image width
                        ' here, while rule rows use it as an end x. Height is MaxHeight.
                        pdfGraphics.DrawImage(XImage, objRow("CXC1"), dRowDelta, objRow("CurrentX2"), objRow("MaxHeight"))
                        XImage.Dispose()
                        XImage = Nothing
                        objImg.Dispose()
                        objImg = Nothing
                    End If

                    ' The cursor advances by MaxHeight whether or not an image was found, keeping
                    ' later rows in place.
                    dRowDelta += objRow("MaxHeight")
                ElseIf Left(objRow("Col1").ToString, 12) = "/SLIKABLAGO/" Then
                    ' Each image column must contain a semicolon, since the image key is taken
                    ' from the second part Arr(1).
                    Arr = Split(objRow("Col" & 1), ";")
                    objImg = _VrniSlikoFromBlago(Arr(1), False)
                    If Not objImg Is Nothing Then
                        Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                        pdfGraphics.DrawImage(XImage, objRow("CXC1"), dRowDelta, objRow("CurrentX2"), CSng(objRow("Fontc1")))
                        XImage.Dispose()
                        XImage = Nothing
                        objImg.Dispose()
                        objImg = Nothing
                    End If
                    If objRow("Col" & 2).ToString <> "" Then
                        Arr = Split(objRow("Col" & 2), ";")
                        objImg = _VrniSlikoFromBlago(Arr(1), False)
                        If Not objImg Is Nothing Then
                            Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                            pdfGraphics.DrawImage(XImage, objRow("CXC2"), dRowDelta, objRow("CurrentX2"), CSng(objRow("Fontc2")))
                            XImage.Dispose()
                            XImage = Nothing
                            objImg.Dispose()
                            objImg = Nothing
                        End If
                    End If
                    If objRow("Col" & 3).ToString <> "" Then
                        Arr = Split(objRow("Col" & 3), ";")
                        objImg = _VrniSlikoFromBlago(Arr(1), False)
                        If Not objImg Is Nothing Then
                            Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                            pdfGraphics.DrawImage(XImage, objRow("CXC3"), dRowDelta, objRow("CurrentX2"), CSng(objRow("Fontc3")))
                            XImage.Dispose()
                            XImage = Nothing
                            objImg.Dispose()
                            objImg = Nothing
                        End If
                    End If
                    dRowDelta += objRow("MaxHeight")
                    If Not objImg Is Nothing Then
                        objImg.Dispose()
                        objImg = Nothing
                    End If
                ElseIf (Mid(objRow("Col2").ToString, 1, 7) = "/SLIKA/") Then
                    Arr = Split(objRow("Col" & 2), ";")
                    objImg = _VrniSlikoFromLogotipi(Arr(1), False)
                    If Not objImg Is Nothing Then
                        Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                        pdfGraphics.DrawImage(XImage, objRow("CXC" & 2), dRowDelta, objRow("CurrentX2"), objRow("maxheight"))
                        XImage.Dispose()
                        XImage = Nothing
                        objImg.Dispose()
                        objImg = Nothing
                    End If
                    dRowDelta += objRow("MaxHeight")
                    If Not objImg Is Nothing Then
                        objImg.Dispose()
                        objImg = Nothing
                    End If
                ElseIf (Mid(objRow("Col1").ToString, 1, 18) = "/EANKODADOKUMENTA/") Then
                    Continue For
                Else
                    ' MaxCol sets how many Col/FontC/CXC/PorC groups this ordinary text row uses.
                    iCol = CInt(objRow("MaxCol"))
                    'najprej narišem okvir, da ne bleda slika čez
                    For i = 1 To iCol
                        ' After the pipe characters are removed, FontC splits on semicolons into:
                        ' font name, size in points, bold, italic, underline, background colour,
                        ' foreground colour, cell width in mm, and border digits.
                        If objRow("FontC" & i) <> "" Then
                            Arr = Split(Replace(objRow("FontC" & i), "|", ""), ";")
                            clrBColor = ColorTranslator.FromWin32(Arr(5))
                            If clrBColor = Color.Empty Then clrBColor = Color.White
                            If Arr(7) <> "" Then
                                ' Arr(7) is the cell width. It sizes the background box, the
                                ' border lines and the picture fitting further down.
                                dSizeR = Arr(7)
                            Else
                                dSizeR = 0
                            End If
                        Else
                            clrBColor = Color.White
                            dSizeR = 0
                        End If
                        'narišem okvir vijolica                       
                        If clrBColor <> Color.White Then
                            Dim rect1 As New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColor.FromArgb(clrBColor.R, clrBColor.G, clrBColor.B), 0.1)
                            Dim brush1 As New PdfSharp.Drawing.XSolidBrush
                            brush1.Color = PdfSharp.Drawing.XColor.FromArgb(clrBColor.R, clrBColor.G, clrBColor.B)
                            Dim x1 As Single
                            Dim y1 As Single
                            Dim bT3 As Decimal
                            x1 = objRow("CXC" & i)
                            ' The fill height comes from MAXHEIGHTCRLF, with 0 as the fallback
                            ' argument, rather than from MaxHeight.
                            bT3 = JeNul(objRow("MAXHEIGHTCRLF"), 0)
                            y1 = dRowDelta

                            ' PorC sets what CXC means: with D it is the right edge, with C the
                            ' centre, and otherwise the left edge. For CXC=100 and width 20, D
                            ' fills 80–100, C fills 90–110, and L fills 100–120.
                            If objRow("PorC" & i) = "D" Then
                                pdfGraphics.DrawRectangle(rect1, brush1, x1 - dSizeR, y1, dSizeR, bT3)
                            ElseIf objRow("PorC" & i) = "C" Then
                                pdfGraphics.DrawRectangle(rect1, brush1, x1 - dSizeR / 2, y1, dSizeR, bT3)
                            Else
                                pdfGraphics.DrawRectangle(rect1, brush1, x1, y1, dSizeR, bT3)
                            End If

                        End If
                    Next
                    bSlika = False
                    ' Only columns 1 to 4 are scanned for picture or code markers, whatever MaxCol
                    ' is. A hit anywhere disables the bottom-alignment offset for every text
                    ' column in the row.
                    For i = 1 To 4
                        If objRow("Col" & i).ToString.Contains("/SLIKACOL/") Or _
                            objRow("Col" & i).ToString.Contains("$EANCOL$") Or objRow("Col" & i).ToString.Contains("/SLIKAHB/") Or objRow("Col" & i).ToString.Contains("$QR_CODE$") Then
                            bSlika = True
                            Exit For
                        End If
                    Next
                    'zapišem vsebino
                    For i = 1 To iCol
                        If objRow("FontC" & i) <> "" Then
                            ' A leading pipe in FontC draws a full-height separator at this
                            ' column's own CXC.
                            If _Left(objRow("FontC" & i), 1) = "|" Then
                                Dim myPen As PdfSharp.Drawing.XPen = New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.1)
                                pdfGraphics.DrawLine(myPen, objRow("CXC" & i), dRowDelta, objRow("CXC" & i), dRowDelta + objRow("MaxHeight"))
                            End If
                            ' A trailing pipe draws the separator at the neighbouring column's
                            ' CXC: the next column for left-aligned cells, the previous one
                            ' otherwise. No line is drawn past the first or last column.
                            If _Right(objRow("FontC" & i), 1) = "|" Then
                                If objRow("PorC" & i).ToString.ToUpper = "L" Then
                                    If i < objRow("MaxCol") Then

                                        Dim myPen As PdfSharp.Drawing.XPen = New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.1)
                                        pdfGraphics.DrawLine(myPen, objRow("CXC" & i + 1), dRowDelta, objRow("CXC" & i + 1), dRowDelta + objRow("MaxHeight"))
                                    End If
                                Else
                                    If i > 1 Then
                                        Dim myPen As PdfSharp.Drawing.XPen = New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.1)
                                        pdfGraphics.DrawLine(myPen, objRow("CXC" & i - 1), dRowDelta, objRow("CXC" & i - 1), dRowDelta + objRow("MaxHeight"))
                                    End If
                                End If

                            End If
                            'zapišem tekst
                            Arr = Split(Replace(objRow("FontC" & i), "|", ""), ";")
                            ' The same bold, italic and underline flags are built twice: as an
                            ' XFont style for drawing in the PDF, and as a GDI+ style for the
                            ' measuring font.
                            Dim stl As PdfSharp.Drawing.XFontStyleEx = New PdfSharp.Drawing.XFontStyleEx()
                            stl = PdfSharp.Drawing.XFontStyleEx.Regular
                            If Arr(2) = "True" Then
                                stl = stl Or PdfSharp.Drawing.XFontStyleEx.Bold
                            End If
                            If Arr(3) = "True" Then
                                stl = stl Or PdfSharp.Drawing.XFontStyleEx.Italic
                            End If
                            If Arr(4) = "True" Then
                                stl = stl Or PdfSharp.Drawing.XFontStyleEx.Underline
                            End If
                            Dim xstl As FontStyle = New FontStyle()
                            xstl = FontStyle.Regular
                            If Arr(2) = "True" Then
                                xstl = xstl Or FontStyle.Bold
                            End If
                            If Arr(3) = "True" Then
                                xstl = xstl Or FontStyle.Italic
                            End If
                            If Arr(4) = "True" Then
                                xstl = xstl Or FontStyle.Underline
                            End If

                            clrFColor = ColorTranslator.FromWin32(Arr(6))
                            ' The PDF font is sized in world units (mm), so the point size is
                            ' divided by 2.8346457 points per millimetre. A 10 pt font becomes
                            ' about 3.53 mm. The GDI+ font keeps the point size because it is only
                            ' used for measuring.
                            objFont = New PdfSharp.Drawing.XFont(Arr(0), CSng(Arr(1)) / 2.8346457!, stl, New PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode, PdfSharp.Pdf.PdfFontEmbedding.Default))
                            xfont = New Drawing.Font(Arr(0), CSng(Arr(1)), xstl)
                        Else
                            ' A column without a font spec is skipped entirely: no text, no image
                            ' and no borders.
                            clrFColor = Color.Black
                            xfont = Nothing
                            Continue For
                        End If
                        sTmp = objRow("Col" & i).ToString
                        Dim MyChars2 As Object
                        ' Each CRLF-separated line of the cell is placed and drawn on its own,
                        ' stacked below the first.
                        MyChars2 = Split(sTmp, vbCrLf)

                        For lIndex = 0 To UBound(MyChars2)
                            iColCXCRoba = objRow("CXC" & i)
                            If objRow("PorC" & i) = "D" Then
                                ' For right alignment the line ends at CXC, and for centred
                                ' alignment it is centred on CXC. Each line is measured
                                ' separately, so lines of different lengths align independently.
                                dColDelta = objRow("CXC" & i) - _TextWidth(g, MyChars2(lIndex), xfont)
                            ElseIf objRow("PorC" & i) = "C" Then
                                dColDelta = objRow("CXC" & i) - _TextWidth(g, MyChars2(lIndex), xfont) / 2

                            Else
                                dColDelta = objRow("CXC" & i)
                            End If
                            ' When the cell text contains Dob.: and SLIKA holds bytes, the picture
                            ' is drawn 60 mm right of the line start and one band above it. Its
                            ' pixel size is used as millimetres, with the height capped at four
                            ' times MaxHeight. A 200×100 image with MaxHeight 5 is drawn at 40×20.
                            If sTmp.Contains("Dob.:") And objRow("SLIKA").ToString <> "" Then
                                objImg = New Bitmap((New IO.MemoryStream(CType(objRow("SLIKA"), Byte()))))
                                Dim curH As Single = objImg.Height
                                Dim curW As Single = objImg.Width
                                If curH > objRow("MaxHeight") * 4 Then
                                    curH = objRow("MaxHeight") * 4
                                    curW = objImg.Width * curH / objImg.Height
                                End If
                                If Not objImg Is Nothing Then
                                    Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                                    pdfGraphics.DrawImage(XImage, dColDelta + 60, dRowDelta - objRow("MaxHeight"), curW, curH)
                                    XImage.Dispose()
                                    XImage = Nothing
                                    objImg.Dispose()
                                    objImg = Nothing
                                End If
                            End If
                            ' Same idea for Začasna dob.:, but an image taller than four bands is
                            ' scaled to a fixed 10 mm height and drawn at the band top. Both
                            ' blocks run once per text line of the cell.
                            If sTmp.Contains("Začasna dob.:") And objRow("SLIKA").ToString <> "" Then
                                objImg = New Bitmap((New IO.MemoryStream(CType(objRow("SLIKA"), Byte()))))
                                Dim curH As Single = objImg.Height
                                Dim curW As Single = objImg.Width
                                If curH > objRow("MaxHeight") * 4 Then
                                    curH = 10
                                    curW = objImg.Width * curH / objImg.Height
                                End If
                                If Not objImg Is Nothing Then
                                    Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                                    pdfGraphics.DrawImage(XImage, dColDelta + 60, dRowDelta, curW, curH)
                                    XImage.Dispose()
                                    XImage = Nothing
                                    objImg.Dispose()
                                    objImg = Nothing
                                End If
                            End If

                            If clrFColor = Color.Empty Then clrFColor = Color.Black

                            ' The cursor is saved here so the per-line offsets below stay local to
                            ' this line and are undone after drawing.
                            Dim tmpRowDelta As Single = dRowDelta

                            If Not (objRow("Col" & i).ToString.Contains("/SLIKACOL/") Or objRow("Col" & i).ToString.Contains("$EANCOL$") _
                                Or objRow("Col" & i).ToString.Contains("/SLIKAHB/") Or objRow("Col" & i).ToString.Contains("$QR_CODE$")) Then
                                Dim iwT3 As Decimal
                                iwT3 = JeNul(objRow("MAXHEIGHTCRLF"), 0)
                                ' With no MAXHEIGHTCRLF value, the block height falls back to the
                                ' first line's height, which gives a zero offset.
                                If iwT3 = 0 Then iwT3 = _TextHeight(g, MyChars2(0), xfont)

                                Dim tmpRD As Single = dRowDelta
                                If bSlika = True Then
                                Else
                                    ' Pushes text down so its first line sits at the bottom of a
                                    ' MAXHEIGHTCRLF-tall block. Each further line then steps down
                                    ' by its own height. With a block of 8, line height 4 and line
                                    ' index 1, the line is drawn 4 + 4 = 8 mm below the band top.
                                    dRowDelta = dRowDelta + iwT3 - _TextHeight(g, MyChars2(0), xfont)
                                End If
                                dRowDelta += _TextHeight(g, MyChars2(lIndex), xfont) * lIndex
                            End If

                            sText = MyChars2(lIndex)
                            If sText <> Nothing Then
                                ' Removes every ß character from the line before drawing. The
                                ' picture and code tests below still use the raw column text.
                                sText = Replace(sText, "ß", "")
                            End If
                            If objRow("Col" & i).ToString.Contains("/SLIKACOL/") Then
                                If Not (objRow("Col" & i).ToString.Contains("SLIKAEMAIL") _
                                Or objRow("Col" & i).ToString.Contains("SLIKAPDF")) Then
                                    ' The SLIKA picture is first capped to MaxHeight minus 2 when
                                    ' taller than MaxHeight, then capped to the cell width,
                                    ' keeping its proportions. It is then centred in the cell. A
                                    ' 300×150 image with MaxHeight 10 and width 30 becomes 16×8,
                                    ' placed 7 mm right of the text x and 1 mm below the band top.
                                    If Not IsDBNull(objRow("SLIKA")) Then
                                        objImg = New Bitmap((New IO.MemoryStream(CType(objRow("SLIKA"), Byte()))))
                                        Dim aH As Single = objImg.Height
                                        Dim aW As Single = objImg.Width
                                        If aH > objRow("MaxHeight") Then
                                            aH = objRow("MaxHeight") - 2
                                            aW = objImg.Width * aH / objImg.Height
                                        End If
                                        If aW > Arr(7) Then
                                            aH = aH * Arr(7) / aW
                                            aW = Arr(7)
                                        End If
                                        If Not objImg Is Nothing Then
                                            Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                                            pdfGraphics.DrawImage(XImage, dColDelta + Arr(7) / 2 - aW / 2, dRowDelta + objRow("MaxHeight") / 2 - aH / 2, aW, aH)
                                            XImage.Dispose()
                                            XImage = Nothing
                                            objImg.Dispose()
                                            objImg = Nothing
                                        End If
                                    End If
                                End If
                            ElseIf objRow("Col" & i).ToString.Contains("/SLIKAHB/") Then
                                Dim sPoljeSlike As String = "SLIKA"
                                Dim aSlikaDeli() As String = Split(objRow("Col" & i).ToString, ";")
                                ' The second semicolon part picks the byte column: 1 selects
                                ' SLIKA1, anything else SLIKA. The picture is stretched to exactly
                                ' cell width by MaxHeight, so the centring terms cancel to the
                                ' text x.
                                If aSlikaDeli(1) = "1" Then
                                    sPoljeSlike = "SLIKA1"
                                End If
                                If Not IsDBNull(objRow(sPoljeSlike)) Then
                                    objImg = New Bitmap((New IO.MemoryStream(CType(objRow(sPoljeSlike), Byte()))))
                                    Dim aH As Single = objRow("MaxHeight")
                                    Dim aW As Single = Arr(7)
                                    If Not objImg Is Nothing Then
                                        Dim XImage As PdfSharp.Drawing.XImage = _XImageIzSlike(objImg)
                                        pdfGraphics.DrawImage(XImage, dColDelta + Arr(7) / 2 - aW / 2, dRowDelta + objRow("MaxHeight") / 2 - aH / 2, aW, aH)
                                        XImage.Dispose()
                                        XImage = Nothing
                                        objImg.Dispose()
                                        objImg = Nothing
                                    End If
                                End If
                            Else
                                ' Cells marked $EANCOL$ or $QR_CODE$ draw no text here. Blank
                                ' lines and missing fonts are also skipped.
                                If Not (objRow("Col" & i).ToString.Contains("$EANCOL$") Or objRow("Col" & i).ToString.Contains("$QR_CODE$")) Then
                                    If Trim(sText.ToString) <> "" AndAlso objFont IsNot Nothing Then
                                        Dim tttb As New PdfSharp.Drawing.XSolidBrush
                                        ' Only the RGB parts of the foreground colour are used, so
                                        ' text is always drawn opaque.
                                        tttb.Color = PdfSharp.Drawing.XColor.FromArgb(clrFColor.R, clrFColor.G, clrFColor.B)

                                        pdfGraphics.DrawString(sText, objFont, tttb, New PdfSharp.Drawing.XPoint(dColDelta, dRowDelta), PdfSharp.Drawing.XStringFormats.TopLeft)
                                    End If
                                End If
                            End If
                            dColDelta += _TextWidth(g, MyChars2(lIndex), xfont)
                            ' Restores the band top, so the borders below and the next column
                            ' start from the unshifted cursor.
                            dRowDelta = tmpRowDelta

                            If objRow("FontC" & i) <> "" Then
                                Dim myPen1 As PdfSharp.Drawing.XPen = New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColor.FromArgb(0, 0, 0), 0.1)
                                ' Border digits in Arr(8) each add one side of the cell: 1 left, 2
                                ' top, 3 right, 4 bottom. The right and bottom lines are pulled in
                                ' by 0.1 mm. Cell edges follow the same PorC rules as the
                                ' background fill.
                                If InStr(Arr(8), "1") > 0 Then
                                    If objRow("PorC" & i).ToString.ToUpper = "L" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i), dRowDelta, objRow("CXC" & i), dRowDelta + objRow("MaxHeight"))
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "D" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - Arr(7), dRowDelta, objRow("CXC" & i) - Arr(7), dRowDelta + objRow("MaxHeight"))
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "C" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - (Arr(7) / 2), dRowDelta, objRow("CXC" & i) - (Arr(7) / 2), dRowDelta + objRow("MaxHeight"))
                                    End If
                                End If
                                If InStr(Arr(8), "2") > 0 Then
                                    If objRow("PorC" & i).ToString.ToUpper = "L" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i), dRowDelta, objRow("CXC" & i) + Arr(7), dRowDelta)
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "D" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - Arr(7), dRowDelta, objRow("CXC" & i), dRowDelta)
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "C" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - Arr(7) / 2, dRowDelta, objRow("CXC" & i) + Arr(7) / 2, dRowDelta)
                                    End If
                                End If
                                If InStr(Arr(8), "3") > 0 Then
                                    If objRow("PorC" & i).ToString.ToUpper = "L" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) + Arr(7) - 0.1, dRowDelta, objRow("CXC" & i) + Arr(7) - 0.1, dRowDelta + objRow("MaxHeight"))
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "D" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - 0.1, dRowDelta, objRow("CXC" & i) - 0.1, dRowDelta + objRow("MaxHeight"))
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "C" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) + Arr(7) / 2 - 0.1, dRowDelta, objRow("CXC" & i) + Arr(7) / 2 - 0.1, dRowDelta + objRow("MaxHeight"))
                                    End If
                                End If
                                If InStr(Arr(8), "4") > 0 Then
                                    If objRow("PorC" & i).ToString.ToUpper = "L" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i), dRowDelta + objRow("MaxHeight") - 0.1, objRow("CXC" & i) + Arr(7), dRowDelta + objRow("MaxHeight") - 0.1)
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "D" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - Arr(7), dRowDelta + objRow("MaxHeight") - 0.1, objRow("CXC" & i), dRowDelta + objRow("MaxHeight") - 0.1)
                                    ElseIf objRow("PorC" & i).ToString.ToUpper = "C" Then
                                        pdfGraphics.DrawLine(myPen1, objRow("CXC" & i) - Arr(7) / 2, dRowDelta + objRow("MaxHeight") - 0.1, objRow("CXC" & i) + Arr(7) / 2, dRowDelta + objRow("MaxHeight") - 0.1)
                                    End If
                                End If
                            End If
                        Next
                        ' The measuring font is released after each column. The PDF font reference
                        ' is dropped so the next column builds its own.
                        If Not xfont Is Nothing Then
                            xfont.Dispose()
                        End If
                        If Not objFont Is Nothing Then
                            objFont = Nothing
                        End If
                    Next
                    ' Each ordinary row advances by MaxHeight, whatever the number of text lines
                    ' in its cells.
                    dRowDelta += objRow("MaxHeight")
                End If

            Next

            ' Setting g to Nothing here makes the cleanup in Finally skip a second dispose on the
            ' success path.
            g.Dispose()
            g = Nothing


            ' The file is written only after every row has been rendered. An exception during
            ' rendering leaves no PDF, since the old file was already deleted.
            pdfDoc.Save(_sIme_PDF)
            pdfDoc.Close()
            pdfDoc = Nothing

            If _sDoflikajPredracunStevilka <> "" Then
            End If

            ' Opens the saved file through the shell with whatever viewer is associated with PDF
            ' files.
            If _bPrikazi Then Process.Start(_sIme_PDF)


        Catch ex As Exception
            ' Only the exception message is shown; the caller gets no indication that the export
            ' failed.
            MessageBox.Show(ex.Message.ToString, "Error")
        Finally
            ' Runs on both success and failure, releasing the measuring surface and the hidden
            ' PictureBox it came from.
            objImg = Nothing
            If g IsNot Nothing Then
                g.Dispose()
                g = Nothing
            End If
            stestPDF.Dispose()
        End Try


    End Sub
End Module
