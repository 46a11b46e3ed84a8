' Renders a prepared DataTable into a PDF file page by page, using cPDF for the drawing and a
' running vertical cursor in millimetres. Each row is one band of the layout. Its Page column
' drives page breaks, and its Col1 value can mark it as a single or double rule, a logo band, a
' goods-picture band or a row to skip; every other row is drawn column by column from the CXCn
' anchor, the PorCn alignment and the ";"-separated FontCn spec. The top margin comes from the
' current user's ROB_ZGORAJ setting in the nastavitve table, and the other margins stay at 9.
' Pictures are fetched from the database or from byte columns of the row, written as temporary
' JPEG files and placed into the PDF. Any exception ends the export with a message box rather than
' reaching the caller.
Imports System.IO
Imports System.Web
Imports System.Security.Cryptography

Partial Module Exporti_KNJ

#Region "PDF_ANSI - str'ervnik"
    ''' <summary>
    ''' Writes _objDT to _sIme_PDF; _bPrikazi sets PDFView and _bLezeciList switches to landscape.
    ''' Every row needs Page, MaxCol, MaxHeight, MAXHEIGHTCRLF, CurrentX2 and SLIKA, plus ColN,
    ''' CXCN, FontCN and PorCN for each column up to MaxCol; Col1 to Col4 must always exist.
    ''' </summary>
    Public Sub _izvozPDF_ANSI(ByVal _sIme_PDF As String, ByVal _objDT As DataTable,
                              Optional ByVal _bPrikazi As Boolean = True,
                              Optional ByVal _bLezeciList As Boolean = False)
        Dim _objPDF As New cPDF
        Dim aX As String
        Dim aF As Font
        Dim aF1 As cPDF.PDFFontNme
        Dim aF2 As cPDF.PDFFontStl
        ' True when any of Col1 to Col4 of the current text row holds a picture or EAN marker; it
        ' then stops text from being pushed to the bottom of its cell.
        Dim _bD As Boolean = False
        Dim aA() As String
        Dim aA1() As String
        Dim aA2() As String
        Dim aLogo As String
        Dim aBMP As Image
        Dim nST1 As Single
        ' Width of the current column, taken from field 7 of its FontCn spec, or 0 when that field
        ' is empty; it sizes the background rectangle.
        Dim _nRedKasiranja As Single = 0
        Dim _objDR_DVA As DataRow
        Dim aPage As Integer
        Dim aY As Single
        Dim aX2 As Single
        Dim Z1 As Long
        Dim _K As Integer
        ' Multiplies every font size read from FontCn; it stays 1 throughout this method.
        Dim _nFaktorVelikosti As Single = 1
        ' Vertical cursor in mm marking the top of the band being drawn. It starts at the top
        ' margin on each page and grows by each band's height; text lines and pictures are offset
        ' from it.
        Dim _nMAXVRSTICA As Single

        Try
            _HisLogiranjeSpremb("Kreiram PDF v mapo " & _sIme_PDF)
            Dim _objPDFInfo As New IO.FileInfo(_sIme_PDF)
            ' Any existing output file is removed first; if it is locked, Delete throws and the
            ' export ends in the Catch with a message.
            If _objPDFInfo.Exists Then _objPDFInfo.Delete()
            If Not _aLogoTipi Is Nothing Then _aLogoTipi = Nothing
            Dim nFB As Color = Color.Black
            Dim nFC As Color = Color.White
            ' Both margins default to 9 mm. Only the top one can be overridden from the settings
            ' table; the bottom value is also used for the left and right margins below.
            Dim _nZgornjiRobStr As Decimal = 9
            Dim _nSpodnjiRobStr As Decimal = 9
            Using _objHDA As New HDABase("P")
                ' The two queries differ only in the upper-case function of the SQL dialect; the
                ' user name has its single quotes doubled so it stays inside the string literal.
                If _gsProvider = "SQL" Then
                    _objHDA._sSQL = "select * from nastavitve where uporabnik='" & Replace(_gsUporabnik, "'", "''") & "' and UPPER(spremenljivka)='ROB_ZGORAJ'  "
                Else
                    _objHDA._sSQL = "select * from nastavitve where uporabnik='" + Replace(_gsUporabnik, "'", "''") + "' and  ucase(spremenljivka)='ROB_ZGORAJ'  "
                End If
                _objHDA._FillDataReader()
                If _objHDA._objDataReader.HasRows Then
                    _objHDA._objDataReader.Read()
                    ' Int truncates the stored value, so a setting of 12.7 gives a 12 mm top
                    ' margin; with no matching row the default of 9 remains.
                    _nZgornjiRobStr = Int(_objHDA._objDataReader("vrednost"))
                End If
            End Using

            _objPDF.PDFTitle = "IxdeRo PDF Dokument"
            _objPDF.PDFKeywords = "PDF dokument"
            _objPDF.PDFFileName = _sIme_PDF
            _objPDF.PDFLoadAFM()

            _objPDF.PDFLayoutMode = cPDF.PDFLayoutMd.LAYOUT_DEFAULT

            ' All layout properties are assigned before PDFInit and PDFBeginDoc. After that the
            ' method only draws, closing each page with PDFEndPage before PDFNewPage.
            _objPDF.PDFFormatPage = cPDF.PDFFormatPgStr.FORMAT_A4
            If _bLezeciList Then
                _objPDF.PDFOrientation = cPDF.PDFOrientationStr.ORIENT_PAYSAGE
            Else
                _objPDF.PDFOrientation = cPDF.PDFOrientationStr.ORIENT_PORTRAIT
            End If
            _objPDF.PDFUnit = cPDF.PDFUnitStr.UNIT_MM
            _objPDF.PDFBottomMargin = _nSpodnjiRobStr
            _objPDF.PDFTopMargin = _nZgornjiRobStr
            _objPDF.PDFLeftMargin = _nSpodnjiRobStr
            _objPDF.PDFRightMargin = _nSpodnjiRobStr
            If _bPrikazi Then _objPDF.PDFView = True
            _objPDF.PDFInit()
            _objPDF.PDFBeginDoc()
            ' aPage assumes the first row belongs to page 1; a first row with any other number
            ' takes the page-break branch before anything is drawn.
            _nMAXVRSTICA = _nZgornjiRobStr
            aY = 0 : aPage = 1

            For Each _objDR_DVA In _objDT.Rows
                ' Any change of the Page value, up or down, starts a new page, so the rows of one
                ' page must be contiguous. The comparison is late-bound on the row's object value.
                If _objDR_DVA("Page") <> aPage Then
                    _objPDF.PDFEndPage()
                    _nMAXVRSTICA = _nZgornjiRobStr
                    _objPDF.PDFNewPage()
                    aPage = _objDR_DVA("Page")
                End If

                ' Rule band: one solid line from CXC1 to CurrentX2, 0.45 mm below the cursor,
                ' after which the cursor moves down 1 mm.
                If _objDR_DVA("Col" & 1).ToString = "/LINE/" Then
                    _objPDF.PDFLineStyle = cPDF.PDFStyleLgn.pPDF_SOLID
                    _objPDF.PDFDrawLine(_objDR_DVA("CXC" & 1), _nMAXVRSTICA + 0.45, _objDR_DVA("CurrentX2"), _nMAXVRSTICA + 0.45)
                    _nMAXVRSTICA = _nMAXVRSTICA + 1
                ElseIf _objDR_DVA("Col" & 1).ToString = "/DLINE/" Then
                    _objPDF.PDFLineStyle = cPDF.PDFStyleLgn.pPDF_SOLID
                    _objPDF.PDFDrawLine(_objDR_DVA("CXC" & 1), _nMAXVRSTICA + 0.45, _objDR_DVA("CurrentX2"), _nMAXVRSTICA + 0.45)
                    _objPDF.PDFDrawLine(_objDR_DVA("CXC" & 1), _nMAXVRSTICA + 0.95, _objDR_DVA("CurrentX2"), _nMAXVRSTICA + 0.95)
                    _nMAXVRSTICA = _nMAXVRSTICA + 1.5
                ElseIf Left(_objDR_DVA("Col" & 1).ToString, 7) = "/SLIKA/" Then
                    aA = Split(_objDR_DVA("Col" & 1), ";")
                    ' Keeps the name up to and including its first dot and appends "jpg", so
                    ' "GLAVA.BMP" becomes "GLAVA.jpg". A name without a dot gives just "jpg",
                    ' because InStr returns 0.
                    aLogo = Left(aA(1), InStr(aA(1), ".")) & "jpg"
                    ' Either way, a stale file at the temporary path is removed before saving. If
                    ' the bare name exists in the working folder, it is deleted and the bare
                    ' relative name is kept; otherwise the name is prefixed with the current
                    ' directory.
                    If Not File.Exists(aLogo) Then
                        If File.Exists(CurDir.ToString & "\" & aLogo) Then File.Delete(CurDir.ToString & "\" & aLogo)
                        aLogo = CurDir.ToString & "\" & aLogo
                    Else
                        File.Delete(aLogo)
                    End If
                    ' With either global flag set, the three fixed names GLAVA, ZIG and NOGA are
                    ' read from LOGOTIPI under fixed ImeSlike keys. Any other name, or no flag,
                    ' goes through _VrniSlikoFromLogotipi with the name from field 1.
                    If _VARGLOB("MIT", "L") Or _VARGLOB("PDFDRUGLOGO", "L") Then
                        Dim _objDTSQL As New DataTable
                        ' The test compares the whole aLogo string, so it matches only when aLogo
                        ' kept the bare name in the step above.
                        If aLogo.ToUpper() = "GLAVA.JPG" Or
                            aLogo.ToUpper() = "ZIG.JPG" Or
                                aLogo.ToUpper() = "NOGA.JPG" Then
                            Using _objHDA As New HDABase("P")
                                If aLogo.ToUpper() = "GLAVA.JPG" Then
                                    _objHDA._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("GLAVAzlogo.BMP", "\", "") & "'"
                                ElseIf aLogo.ToUpper() = "ZIG.JPG" Then
                                    _objHDA._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("ZIGzlogo.BMP", "\", "") & "'"
                                ElseIf aLogo.ToUpper() = "NOGA.JPG" Then
                                    _objHDA._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace("NOGAzlogo.BMP", "\", "") & "'"
                                End If
                                _objHDA._FillDataTable(_objDTSQL)
                            End Using
                            ' With no matching LOGOTIPI row nothing is saved, so no picture is
                            ' drawn, but the cursor still moves down by MaxHeight.
                            If _objDTSQL.Rows.Count > 0 Then
                                aBMP = _GetImageFromByteArray(_objDTSQL.Rows(0)("Podatki"))
                                aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                            End If
                            _objDTSQL.Clear()
                            _objDTSQL = Nothing
                        Else
                            ' When _VrniSlikoFromLogotipi returns Nothing, no file is written and
                            ' the band stays empty.
                            aBMP = _VrniSlikoFromLogotipi(aA(1))
                            If Not aBMP Is Nothing Then aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                        End If
                    Else
                        aBMP = _VrniSlikoFromLogotipi(aA(1))
                        If Not aBMP Is Nothing Then aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                    End If
                    ' The bitmap has already been written to disk, so it is disposed before the
                    ' PDF is given the file.
                    If Not aBMP Is Nothing Then aBMP.Dispose()
                    aBMP = Nothing

                    My.Application.DoEvents()

                    ' Placed at CXC1 on the cursor, with CurrentX2 and MaxHeight as the remaining
                    ' size arguments. The temporary JPEG is deleted straight after, and the band
                    ' then takes MaxHeight.
                    If File.Exists(aLogo) Then
                        _objPDF.PDFImage(aLogo,
                                         _objDR_DVA("CXC1"),
                                         _nMAXVRSTICA, _objDR_DVA("CurrentX2"), _objDR_DVA("MaxHeight"))
                    End If
                    If File.Exists(aLogo) Then
                        File.Delete(aLogo)
                    End If
                    _nMAXVRSTICA = _nMAXVRSTICA + _objDR_DVA("MaxHeight")
                ElseIf Left(_objDR_DVA("Col1").ToString, 12) = "/SLIKABLAGO/" Then
                    aA = Split(_objDR_DVA("Col" & 1), ";")
                    aLogo = Left(aA(1), InStr(aA(1), ".")) & "jpg"
                    If Not File.Exists(aLogo) Then
                        If File.Exists(CurDir.ToString & "\" & aLogo) Then File.Delete(CurDir.ToString & "\" & aLogo)
                        aLogo = CurDir.ToString & "\" & aLogo
                    Else
                        File.Delete(aLogo)
                    End If
                    aBMP = _VrniSlikoFromBlago(aA(1))
                    If Not aBMP Is Nothing Then
                        aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                        aBMP.Dispose()
                        aBMP = Nothing

                        My.Application.DoEvents()

                        _objPDF.PDFImage(aLogo,
                                     _objDR_DVA("CXC1"),
                                     _nMAXVRSTICA, _objDR_DVA("CurrentX2"), _objDR_DVA("FontC1"))
                        If File.Exists(aLogo) Then
                            File.Delete(aLogo)
                        End If
                    End If

                    ' Col2 and Col3 are optional. An empty value skips that picture, and a picture
                    ' that cannot be fetched is skipped without an error.
                    If _objDR_DVA("Col2").ToString <> "" Then
                        aA = Split(_objDR_DVA("Col" & 2), ";")
                        aLogo = Left(aA(1), InStr(aA(1), ".")) & "jpg"
                        If Not File.Exists(aLogo) Then
                            If File.Exists(CurDir.ToString & "\" & aLogo) Then File.Delete(CurDir.ToString & "\" & aLogo)
                            aLogo = CurDir.ToString & "\" & aLogo
                        Else
                            File.Delete(aLogo)
                        End If
                        aBMP = _VrniSlikoFromBlago(aA(1))
                        If Not aBMP Is Nothing Then
                            aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                            aBMP.Dispose()
                            aBMP = Nothing

                            My.Application.DoEvents()

                            _objPDF.PDFImage(aLogo,
                                         _objDR_DVA("CXC2"),
                                         _nMAXVRSTICA, _objDR_DVA("CurrentX2"), _objDR_DVA("FontC2"))
                            If File.Exists(aLogo) Then
                                File.Delete(aLogo)
                            End If
                        End If
                    End If

                    If _objDR_DVA("Col3").ToString <> "" Then
                        aA = Split(_objDR_DVA("Col" & 3), ";")
                        aLogo = Left(aA(1), InStr(aA(1), ".")) & "jpg"
                        If Not File.Exists(aLogo) Then
                            If File.Exists(CurDir.ToString & "\" & aLogo) Then File.Delete(CurDir.ToString & "\" & aLogo)
                            aLogo = CurDir.ToString & "\" & aLogo
                        Else
                            File.Delete(aLogo)
                        End If
                        aBMP = _VrniSlikoFromBlago(aA(1))
                        If Not aBMP Is Nothing Then
                            aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                            aBMP.Dispose()
                            aBMP = Nothing

                            My.Application.DoEvents()
                            _objPDF.PDFImage(aLogo,
                                             _objDR_DVA("CXC" & 3), _nMAXVRSTICA, _objDR_DVA("CurrentX2"), _objDR_DVA("FontC3"))

                            If File.Exists(aLogo) Then
                                File.Delete(aLogo)
                            End If
                        End If
                    End If
                    ' All pictures of the band share one top edge, and the cursor then moves once
                    ' by MaxHeight.
                    _nMAXVRSTICA = _nMAXVRSTICA + _objDR_DVA("MaxHeight")
                    If Not aBMP Is Nothing Then
                        aBMP.Dispose()
                        aBMP = Nothing
                    End If
                ElseIf Left(_objDR_DVA("Col2").ToString, 7) = "/SLIKA/" Then
                    aA = Split(_objDR_DVA("Col" & 2), ";")
                    aLogo = Left(aA(1), InStr(aA(1), ".")) & "jpg"
                    If Not File.Exists(aLogo) Then
                        If File.Exists(CurDir.ToString & "\" & aLogo) Then File.Delete(CurDir.ToString & "\" & aLogo)
                        aLogo = CurDir.ToString & "\" & aLogo
                    Else
                        File.Delete(aLogo)
                    End If
                    aBMP = _VrniSlikoFromLogotipi(aA(1))
                    If Not aBMP Is Nothing Then
                        aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                        aBMP.Dispose()
                        aBMP = Nothing

                        My.Application.DoEvents()

                        _objPDF.PDFImage(aLogo,
                                         _objDR_DVA("CXC" & 2), _nMAXVRSTICA, _objDR_DVA("CurrentX2"), _objDR_DVA("maxheight"))
                        If File.Exists(aLogo) Then
                            File.Delete(aLogo)
                        End If
                    End If

                    _nMAXVRSTICA = _nMAXVRSTICA + _objDR_DVA("MaxHeight")
                    If Not aBMP Is Nothing Then
                        aBMP.Dispose()
                        aBMP = Nothing
                    End If
                ElseIf Mid(_objDR_DVA("Col1").ToString, 1, 18) = "/EANKODADOKUMENTA/" Then
                    Continue For
                Else

                    ' First pass over the columns paints cell backgrounds before any text, so the
                    ' text and borders drawn later lie on top.
                    For _K = 1 To _objDR_DVA("MaxCol")
                        If _objDR_DVA("FontC" & _K) <> "" Then
                            ' FontCn is a ";"-separated spec, optionally wrapped in "|". Field 0
                            ' is the font name and field 1 the size; fields 2 to 4 are bold,
                            ' italic and underline as "True"; fields 5 and 6 are the background
                            ' and text colours as Win32 values; field 7 is the column width and
                            ' field 8 holds the border digits.
                            aA = Split(Replace(_objDR_DVA("FontC" & _K), "|", ""), ";")
                            nFC = ColorTranslator.FromWin32(aA(5))
                            ' A colour equal to Color.Empty counts as white, and white means no
                            ' fill is drawn.
                            If nFC = Color.Empty Then nFC = Color.White

                            If aA(7) <> "" Then _nRedKasiranja = aA(7) Else _nRedKasiranja = 0
                        Else
                            nFC = Color.White
                            _nRedKasiranja = 0
                        End If

                        If nFC <> Color.White Then
                            _objPDF.PDFDrawColor = nFC
                            _objPDF.PDFDrawMode = cPDF.PDFDrawMd.DRAW_DRAW
                            Dim _nX As Single = _objDR_DVA("CXC" & _K), _sMaxCH As Decimal = JeNul(_objDR_DVA("MAXHEIGHTCRLF"), 0)
                            Dim _nY As Single = _nMAXVRSTICA
                            ' CXCn is the right edge for "D", the centre for "C" and the left edge
                            ' otherwise. With CXC 100 and width 30, the fill covers 70 to 100 for
                            ' "D", 85 to 115 for "C" and 100 to 130 for left. Its height is
                            ' MAXHEIGHTCRLF, or 0 when null.
                            If _objDR_DVA("PorC" & _K) = "D" Then   'Desno
                                _objPDF.PDFDrawRectangle(_nX - _nRedKasiranja,
                                                     _nY, _nRedKasiranja,
                                                     _sMaxCH)
                            ElseIf _objDR_DVA("PorC" & _K) = "C" Then   'Centralno
                                _objPDF.PDFDrawRectangle(_nX - _nRedKasiranja / 2,
                                                     _nY, _nRedKasiranja,
                                                     _sMaxCH)
                            Else
                                _objPDF.PDFDrawRectangle(_nX,
                                                     _nY, _nRedKasiranja,
                                                     _sMaxCH)
                            End If
                        End If
                    Next

                    _bD = False
                    ' Only Col1 to Col4 are checked, whatever MaxCol is; any picture or EAN marker
                    ' there sets _bD for the whole row.
                    For _K = 1 To 4
                        If _objDR_DVA("Col" & _K).ToString.Contains("/SLIKACOL/") Or _objDR_DVA("Col" & _K).ToString.Contains("$EANCOL$") Or _objDR_DVA("Col" & _K).ToString.Contains("/SLIKAHB/") Then
                            _bD = True : Exit For
                        End If
                    Next
                    For _K = 1 To _objDR_DVA("MaxCol")
                        If _objDR_DVA("FontC" & _K) <> "" Then
                            ' A leading "|" draws a vertical rule at this column's anchor over the
                            ' band height. A trailing "|" draws one at the next column's anchor
                            ' for left-aligned columns, or at the previous column's anchor
                            ' otherwise; no line is drawn when that neighbour does not exist.
                            If _Left(_objDR_DVA("FontC" & _K), 1) = "|" Then
                                _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K), _nMAXVRSTICA,
                                                            _objDR_DVA("CXC" & _K), _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                            End If

                            If _Right(_objDR_DVA("FontC" & _K), 1) = "|" Then
                                If _objDR_DVA("PorC" & _K).ToString.ToUpper = "L" Then
                                    If _K < _objDR_DVA("MaxCol") Then
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K + 1), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K + 1), _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    End If
                                Else
                                    If _K > 1 Then
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K - 1), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K - 1), _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    End If

                                End If
                            End If

                            aA = Split(Replace(_objDR_DVA("FontC" & _K), "|", ""), ";")
                            Dim _fskz1 As FontStyle = Nothing
                            _fskz1 = FontStyle.Regular
                            ' Fields 2 to 4 add a style only when they are exactly "True".
                            If aA(2) = "True" Then _fskz1 = _fskz1 Or FontStyle.Bold
                            If aA(3) = "True" Then _fskz1 = _fskz1 Or FontStyle.Italic
                            If aA(4) = "True" Then _fskz1 = _fskz1 Or FontStyle.Underline
                            nFB = ColorTranslator.FromWin32(aA(6))
                            ' Field 1 is converted late-bound and scaled by _nFaktorVelikosti.
                            ' This Font is used both to measure text and to choose the PDF font
                            ' and style.
                            aF = New Font(aA(0), CSng(aA(1) * _nFaktorVelikosti), _fskz1)
                        Else
                            ' A column without a font spec is skipped completely: no text, no
                            ' picture and no borders are drawn for it.
                            nFB = Color.Black
                            aF = Nothing
                            Continue For
                        End If

                        aX = _objDR_DVA("Col" & _K).ToString
                        ' Each CRLF-separated line of the cell is positioned and drawn separately.
                        aA1 = Split(aX, vbCrLf)
                        For Z1 = 0 To UBound(aA1)
                            aX2 = _objDR_DVA("CXC" & _K)
                            ' The x position is recomputed for every line from its measured width.
                            ' With CXC 100 and a 12 mm wide line, "D" starts at 88, "C" at 94 and
                            ' left at 100.
                            If _objDR_DVA("PorC" & _K) = "D" Then   'Desno
                                aX2 = (_objDR_DVA("CXC" & _K) - _TextWidth(_objPDF._objGPicture1, aA1(Z1), aF))
                            ElseIf _objDR_DVA("PorC" & _K) = "C" Then   'Centralno
                                aX2 = (_objDR_DVA("CXC" & _K) - (_TextWidth(_objPDF._objGPicture1, aA1(Z1), aF) / 2))
                            Else            'Levo
                                aX2 = (_objDR_DVA("CXC" & _K))
                            End If
                            ' aX holds the whole cell text for the first line, and after that the
                            ' previous line's text, because it is overwritten below. Contains is
                            ' case-sensitive, so "Začasna dob.:" does not match here. The SLIKA
                            ' picture is drawn 60 mm right of the text start and one band height
                            ' above the cursor.
                            If aX.Contains("Dob.:") And _objDR_DVA("SLIKA").ToString <> "" Then
                                aBMP = New Bitmap(New IO.MemoryStream(CType(_objDR_DVA("SLIKA"), Byte())))
                                Dim _AY As Single = aBMP.Height
                                Dim _AX As Single = aBMP.Width

                                ' The height is capped at four band heights, with the width scaled
                                ' to keep the ratio: a 200 by 100 picture in a 5 mm band becomes
                                ' 40 by 20.
                                If _AY > _objDR_DVA("MaxHeight") * 4 Then
                                    _AY = _objDR_DVA("MaxHeight") * 4
                                    _AX = aBMP.Width * _AY / aBMP.Height
                                End If

                                ' Each column writes its own sl{K}.jpg in the working folder,
                                ' replacing any earlier copy.
                                aLogo = CurDir.ToString & "\sl" & _K & ".jpg"
                                If File.Exists(aLogo) Then
                                    File.Delete(aLogo)
                                End If
                                aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                                aBMP.Dispose()
                                aBMP = Nothing
                                _objPDF.PDFImage(aLogo, aX2 + 60, _nMAXVRSTICA - _objDR_DVA("MaxHeight"), _AX, _AY)
                            End If
                            ' The same picture is drawn at the cursor itself. An oversized picture
                            ' gets a fixed height of 10, so the 200 by 100 picture in a 5 mm band
                            ' becomes 20 by 10.
                            If aX.Contains("Začasna dob.:") And _objDR_DVA("SLIKA").ToString <> "" Then
                                aBMP = New Bitmap(New IO.MemoryStream(CType(_objDR_DVA("SLIKA"), Byte())))
                                Dim _AY As Single = aBMP.Height
                                Dim _AX As Single = aBMP.Width

                                If _AY > _objDR_DVA("MaxHeight") * 4 Then
                                    _AY = 10
                                    _AX = aBMP.Width * _AY / aBMP.Height
                                End If

                                aLogo = CurDir.ToString & "\sl" & _K & ".jpg"
                                If File.Exists(aLogo) Then
                                    File.Delete(aLogo)
                                End If
                                aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                                aBMP.Dispose()
                                aBMP = Nothing
                                _objPDF.PDFImage(aLogo, aX2 + 60, _nMAXVRSTICA, _AX, _AY)
                            End If
                            ' A text colour equal to Color.Empty falls back to black.
                            If nFB = Color.Empty Then nFB = Color.Black

                            ' The cursor is saved because the offsets below move it for this one
                            ' line only; it is restored once the line is drawn.
                            nST1 = _nMAXVRSTICA
                            'Če ni slika potem
                            If _objDR_DVA("Col" & _K).ToString.Contains("/SLIKACOL/") = False And _objDR_DVA("Col" & _K).ToString.Contains("$EANCOL$") = False And _objDR_DVA("Col" & _K).ToString.Contains("/SLIKAHB/") = False Then
                                ' MAXHEIGHTCRLF is the height of the whole cell. When it is null
                                ' or 0, the first line's height is used instead, which makes the
                                ' bottom offset below 0.
                                Dim _sMaxCH As Decimal = JeNul(_objDR_DVA("MAXHEIGHTCRLF"), 0)
                                If _sMaxCH = 0 Then _sMaxCH = _TextHeight(_objPDF._objGPicture1, aA1(0), aF)
                                Dim _nY As Single = _nMAXVRSTICA
                                ' Without picture markers in the row, text is pushed to the bottom
                                ' of the cell: the first line starts MAXHEIGHTCRLF minus one line
                                ' height below the band top. Rows with pictures keep their text at
                                ' the top.
                                If _bD Then
                                Else
                                    _nMAXVRSTICA = _nMAXVRSTICA + _sMaxCH - _TextHeight(_objPDF._objGPicture1, aA1(0), aF)
                                End If
                                ' Line Z1 sits Z1 line heights lower. With MAXHEIGHTCRLF 12 and 4
                                ' mm lines, the third line (Z1 = 2) starts 8 + 8 = 16 mm below the
                                ' band top.
                                _nMAXVRSTICA = _nMAXVRSTICA + (_TextHeight(_objPDF._objGPicture1, aA1(Z1), aF) * Z1)
                            End If
                            aX = aA1(Z1)
                            ' The picture from SLIKA is fitted into the cell. A picture taller
                            ' than MaxHeight shrinks to MaxHeight minus 2, and one wider than
                            ' field 7 shrinks to that width, both keeping the ratio; it is then
                            ' centred. A 300 by 150 picture in a 20 mm band and 40 mm column
                            ' becomes 36 by 18, placed 2 mm right and 1 mm down.
                            If _objDR_DVA("Col" & _K).ToString.Contains("/SLIKACOL/") Then
                                If Not IsDBNull(_objDR_DVA("SLIKA")) Then
                                    aBMP = New Bitmap(New IO.MemoryStream(CType(_objDR_DVA("SLIKA"), Byte())))
                                    Dim _AY As Single = aBMP.Height
                                    Dim _AX As Single = aBMP.Width

                                    If _AY > _objDR_DVA("MaxHeight") Then
                                        _AY = _objDR_DVA("MaxHeight") - 2
                                        _AX = aBMP.Width * _AY / aBMP.Height
                                    End If
                                    If _AX > aA(7) Then
                                        _AY = _AY * aA(7) / _AX
                                        _AX = aA(7)
                                    End If
                                    aLogo = CurDir.ToString & "\sl" & _K & ".jpg"
                                    If File.Exists(aLogo) Then
                                        File.Delete(aLogo)
                                    End If
                                    aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                                    aBMP.Dispose()
                                    aBMP = Nothing
                                    _objPDF.PDFImage(aLogo, aX2 + aA(7) / 2 - _AX / 2,
                                                     _nMAXVRSTICA + _objDR_DVA("MaxHeight") / 2 - _AY / 2, _AX, _AY)
                                End If
                            ElseIf _objDR_DVA("Col" & _K).ToString.Contains("/SLIKAHB/") Then
                                Dim _sStolp As String = "SLIKA"
                                ' Field 1 of the marker selects the byte column: "1" reads SLIKA1
                                ' and anything else reads SLIKA. The marker needs at least one
                                ' ";".
                                If Split(_objDR_DVA("Col" & _K).ToString, ";")(1) = "1" Then
                                    _sStolp = "SLIKA1"
                                End If
                                If Not IsDBNull(_objDR_DVA(_sStolp)) Then
                                    aBMP = New Bitmap(New IO.MemoryStream(CType(_objDR_DVA(_sStolp), Byte())))
                                    ' This picture is stretched to exactly the column width by the
                                    ' band height, so the centring offsets come to 0 and it fills
                                    ' the cell.
                                    Dim _AY As Single = _objDR_DVA("MaxHeight")
                                    Dim _AX As Single = aA(7)

                                    aLogo = CurDir.ToString & "\sl" & _K & ".jpg"
                                    If File.Exists(aLogo) Then
                                        File.Delete(aLogo)
                                    End If
                                    aBMP.Save(aLogo, Imaging.ImageFormat.Jpeg)
                                    aBMP.Dispose()
                                    aBMP = Nothing
                                    _objPDF.PDFImage(aLogo, aX2 + aA(7) / 2 - _AX / 2,
                                                     _nMAXVRSTICA + _objDR_DVA("MaxHeight") / 2 - _AY / 2, _AX, _AY)
                                End If
                            ElseIf _objDR_DVA("Col" & _K).ToString.Contains("$EANCOL$") Then
                                aA2 = Split(aX, ";")
                                If aA2(1) <> "" Then
                                End If
                            Else
                                ' Blank lines draw no text, but the border lines below are still
                                ' drawn for them.
                                If Trim(aX.ToString) <> "" Then
                                    ' Only four font names map to a PDF font; any other name falls
                                    ' back to Times.
                                    If UCase(aF.Name) = "TIMES NEW ROMAN" Then
                                        aF1 = cPDF.PDFFontNme.FONT_TIMES
                                    ElseIf UCase(aF.Name) = "ARIAL" Then
                                        aF1 = cPDF.PDFFontNme.FONT_ARIAL
                                    ElseIf UCase(aF.Name) = "COURIER NEW" Then
                                        aF1 = cPDF.PDFFontNme.FONT_COURIER
                                    ElseIf UCase(aF.Name) = "SYMBOL" Then
                                        aF1 = cPDF.PDFFontNme.FONT_SYMBOL
                                    Else
                                        aF1 = cPDF.PDFFontNme.FONT_TIMES
                                    End If

                                    ' Č and Ć get two trailing spaces, and č, ć and đ get one; all
                                    ' other characters are unchanged.
                                    aX = Replace(aX, "Č", "Č  ")
                                    aX = Replace(aX, "č", "č ")
                                    aX = Replace(aX, "Ć", "Ć  ")
                                    aX = Replace(aX, "ć", "ć ")
                                    aX = Replace(aX, "đ", "đ ")

                                    ' The three style flags map onto one of eight cPDF styles, and
                                    ' each combination reaches exactly one of them.
                                    If aF.Bold Then
                                        If aF.Italic And aF.Underline Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_ITALIC_UNDERLINE
                                        ElseIf aF.Italic Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_ITALIC
                                        ElseIf aF.Underline Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_UNDERLINE
                                        Else
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD
                                        End If
                                    ElseIf aF.Italic Then
                                        If aF.Bold And aF.Underline Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_ITALIC_UNDERLINE
                                        ElseIf aF.Underline Then
                                            aF2 = cPDF.PDFFontStl.FONT_ITALIC_UNDERLINE
                                        ElseIf aF.Bold Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_ITALIC
                                        Else
                                            aF2 = cPDF.PDFFontStl.FONT_ITALIC
                                        End If
                                    ElseIf aF.Underline Then
                                        If aF.Bold And aF.Italic Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_ITALIC_UNDERLINE
                                        ElseIf aF.Bold Then
                                            aF2 = cPDF.PDFFontStl.FONT_BOLD_UNDERLINE
                                        ElseIf aF.Italic Then
                                            aF2 = cPDF.PDFFontStl.FONT_ITALIC_UNDERLINE
                                        Else
                                            aF2 = cPDF.PDFFontStl.FONT_UNDERLINE
                                        End If
                                    Else
                                        aF2 = cPDF.PDFFontStl.FONT_NORMAL
                                    End If
                                    _objPDF.PDFSetFont(aF1, aF.Size, aF2)

                                    _objPDF.PDFDrawColor = nFC
                                    _objPDF.PDFTextColor = nFB
                                    ' The alignment is already built into aX2, so the cell is
                                    ' always drawn left-aligned from there and without a border.
                                    _objPDF.PDFAlignement = cPDF.PDFAlignValue.ALIGN_LEFT
                                    _objPDF.PDFBorder = cPDF.PDFBorderValue.BORDER_NONE
                                    ' The cell is as wide as the whole page, and its height is
                                    ' MaxHeightCRLF.
                                    _objPDF.PDFCell2(aX, aX2,
                                        _nMAXVRSTICA, _objPDF.PDFPageWidth, _objDR_DVA("MaxHeightCRLF"), "")

                                    _objPDF.bPDFUnderline = False
                                End If
                            End If
                            aX2 = aX2 + _TextWidth(_objPDF._objGPicture1, aA1(Z1), aF)

                            ' Restoring the band top gives every line and the borders below the
                            ' same reference point.
                            _nMAXVRSTICA = nST1
                            If _objDR_DVA("FontC" & _K) <> "" Then
                                ' Field 8 lists border sides as digits: 1 left, 2 top, 3 right and
                                ' 4 bottom. Each spans the field-7 width and is placed by the same
                                ' alignment as the background. With CXC 100, width 30 and "C", the
                                ' left edge is at 85 and the right at 114.9, because right and
                                ' bottom lines sit 0.1 mm inside. Borders are redrawn at the same
                                ' place for every text line.
                                If InStr(aA(8), "1") > 0 Then
                                    If _objDR_DVA("PorC" & _K).ToString.ToUpper = "L" Then  ' Levo
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K), _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "D" Then '  Desno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) - aA(7), _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "C" Then '  Centralno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7) / 2, _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) - aA(7) / 2, _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    End If
                                End If
                                If InStr(aA(8), "2") > 0 Then
                                    If _objDR_DVA("PorC" & _K).ToString.ToUpper = "L" Then  ' Levo
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) + aA(7), _nMAXVRSTICA)
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "D" Then '  Desno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7), _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K), _nMAXVRSTICA)
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "C" Then  ' Centralno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7) / 2, _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) + aA(7) / 2, _nMAXVRSTICA)
                                    End If
                                End If
                                If InStr(aA(8), "3") > 0 Then
                                    If _objDR_DVA("PorC" & _K).ToString.ToUpper = "L" Then  ' Levo
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) + aA(7) - 0.1, _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) + aA(7) - 0.1, _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "D" Then '  Desno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - 0.1, _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) - 0.1, _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "C" Then  ' Centralno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) + aA(7) / 2 - 0.1, _nMAXVRSTICA,
                                                                _objDR_DVA("CXC" & _K) + aA(7) / 2 - 0.1, _nMAXVRSTICA + _objDR_DVA("MaxHeight"))
                                    End If
                                End If
                                If InStr(aA(8), "4") > 0 Then
                                    If _objDR_DVA("PorC" & _K).ToString.ToUpper = "L" Then  ' Levo
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K), _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1,
                                                                _objDR_DVA("CXC" & _K) + aA(7), _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1)
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "D" Then '  Desno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7), _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1,
                                                                _objDR_DVA("CXC" & _K), _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1)
                                    ElseIf _objDR_DVA("PorC" & _K).ToString.ToUpper = "C" Then  ' Centralno
                                        _objPDF.PDFDrawLine(_objDR_DVA("CXC" & _K) - aA(7) / 2, _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1,
                                                                _objDR_DVA("CXC" & _K) + aA(7) / 2, _nMAXVRSTICA + _objDR_DVA("MaxHeight") - 0.1)
                                    End If
                                End If
                            End If
                        Next
                        ' The font is disposed once per column, after all its lines.
                        If Not aF Is Nothing Then aF.Dispose()
                    Next
                    ' The band height is added once per text row, whatever number of lines or
                    ' pictures it holds.
                    _nMAXVRSTICA = _nMAXVRSTICA + _objDR_DVA("MaxHeight")
                End If
            Next
            _objPDF.PDFEndDoc()

        Catch exc As Exception
            ' The message box is the only report: the caller gets no exception, and PDFEndDoc is
            ' not called on this path.
            MessageBox.Show(exc.Message.ToString, "Error")
        Finally
            If aBMP Is Nothing = False Then
                aBMP = Nothing
            End If
        End Try
    End Sub
#End Region

End Module
