' Provides GDI+ helpers that draw lines, filled rectangles and text on a Graphics supplied by the
' caller, measure text, and load pictures stored as byte arrays in database tables. Each measuring
' function passes its GDI+ result through _VEnotahStrani, so under Mono with a millimetre page
' unit the sizes come back in millimetres. _Print uses _TextWidth, _TextHeight and _Line to draw
' its own underline. The three cached picture loaders keep raw bytes in their own Static slots,
' which live as long as the process, and decode a fresh Image through _GetImageFromByteArray on
' every call; only a call with _bReset set to True empties those slots. Each drawing and measuring
' call leaves TextRenderingHint set to AntiAlias on the Graphics it was given.
Imports CynoTia.mDic
Imports System.IO
Module HiBrowseModul


#Region "vezano na HiBrowse zapis v tabeli BARVE_POZ_STR, ko brez sifre predmeta poljemo referenco ali pa vnesemo kaj drugega"
    Function _VrniBarvoPoZeljiStranke(ByVal _sF_Param As String) As Long
        Dim objParam() As String

        objParam = Split(_sF_Param, "_")

        ' Whatever string is passed, the result is the Win32 colour value of white; ToWin32 puts
        ' red in the low byte, so white gives 16777215 (hex FFFFFF).
        Return ColorTranslator.ToWin32(Color.White)

    End Function
#End Region

#Region "Metode za risanje grafike na ekran"

    ''' <summary>
    ''' Draws a line with a 0.1-wide pen in the given color. Coordinates are in the Graphics' current units.
    ''' </summary>
    Sub _Line(ByRef _objFormGraphics As Graphics, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal color As Color)
        ' The 0.1 width is in the page units of the Graphics, so when the page unit is millimetres
        ' the stroke is a tenth of a millimetre wide.
        Dim _objPen As New Pen(color, 0.1)
        ' The hint affects only text, but it is stored on the caller's Graphics and stays in force
        ' for whatever that Graphics draws next.
        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        _objFormGraphics.DrawLine(_objPen, x1, y1, x2, y2)
        ' The pen holds a GDI+ handle, so it is released here rather than left for the finalizer.
        _objPen.Dispose() : _objPen = Nothing
    End Sub

    Sub _Rectangle(ByRef _objFormGraphics As Graphics, ByVal x As Single, ByVal y As Single, _
                          ByVal _nWidth As Single, ByVal _nHeight As Single, ByVal color As Color)
        Dim objColor As New SolidBrush(color)

        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        ' Only the interior is painted and no outline is drawn, so a visible border needs separate
        ' _Line calls.
        _objFormGraphics.FillRectangle(objColor, x, y, _nWidth, _nHeight)
        objColor.Dispose() : objColor = Nothing

    End Sub
#End Region

#Region "Metode POMOZNE (TEXT DOLZINA SIRINA IN VISINA)"

    ''' <summary>
    ''' Measures one line at the origin with the typographic format, which leaves out GDI+'s extra
    ''' padding and by default does not count trailing spaces. "AB  " and "AB" therefore get the
    ''' same width; use _TextWidthRTF when trailing spaces matter. An empty string measures 0 wide.
    ''' </summary>
    Function _TextWidth(ByRef _objFormGraphics As Graphics, ByVal _sNiz As String, ByVal _objDrawFont As Font) As Single
        Dim _objStrSiz As SizeF
        Dim _objPoint As New PointF(0, 0)
        Dim objFormat As StringFormat = StringFormat.GenericTypographic

        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        ' The PointF overload gives no layout width, so nothing wraps and the string is measured
        ' as a single line unless it contains line breaks itself.
        _objStrSiz = _objFormGraphics.MeasureString(_sNiz, _objDrawFont, _objPoint, objFormat)
        objFormat.Dispose() : objFormat = Nothing : _objPoint = Nothing
        ' Converts Mono's pixel result to millimetres where needed, so callers get a width in the
        ' same units they draw with.
        _objStrSiz = _VEnotahStrani(_objFormGraphics, _objStrSiz)
        Return _objStrSiz.Width
    End Function

    Function _TextHeight(ByRef _objFormGraphics As Graphics, ByVal _sNiz As String, ByVal _objDrawFont As Font) As Single
        Dim _objStrSiz As SizeF
        Dim _objPoint As New PointF(0, 0)
        Dim objFormat As StringFormat = StringFormat.GenericTypographic

        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        ' An empty string is measured as a single space, so the result is the height of one line
        ' of this font instead of 0. This keeps empty rows, and the underline position in _Print,
        ' from collapsing.
        _objStrSiz = _objFormGraphics.MeasureString(IIf(_sNiz = "", " ", _sNiz), _objDrawFont, _objPoint, objFormat)
        objFormat.Dispose() : objFormat = Nothing : _objPoint = Nothing
        _objStrSiz = _VEnotahStrani(_objFormGraphics, _objStrSiz)
        Return _objStrSiz.Height
    End Function
   
    ' Mono measures text in pixels of 96 to the inch (on a printer too) even when the page unit
    ' is millimetres; this turns such a size into millimetres, as the layout expects.
    Friend Function _VEnotahStrani(ByVal _objFormGraphics As Graphics, ByVal _objStrSiz As SizeF) As SizeF
        ' Type.GetType("Mono.Runtime") finds the type only when running on Mono. Example: under
        ' Mono with millimetres, a measured width of 96 becomes 96 × 25.4 / 96 = 25.4 and a height
        ' of 12 becomes 3.175. On the .NET Framework, or with any other page unit, the size is
        ' returned unchanged.
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso _objFormGraphics.PageUnit = GraphicsUnit.Millimeter Then
            Return New SizeF(_objStrSiz.Width * 25.4F / 96, _objStrSiz.Height * 25.4F / 96)
        End If
        Return _objStrSiz
    End Function

#End Region

#Region "Metode FOR RICH TEXT BOX"

    ''' <summary>
    ''' Unlike _TextWidth, this sets MeasureTrailingSpaces, so trailing blanks count and "AB  "
    ''' measures wider than "AB". That matters when rich-text runs are placed one after another.
    ''' </summary>
    Function _TextWidthRTF(ByRef _objFormGraphics As Graphics, ByVal _sNiz As String, ByVal _objDrawFont As Font) As Single
        Dim _objStrSiz As SizeF
        Dim _objPoint As New PointF(0, 0)
        Dim objFormat As StringFormat = StringFormat.GenericTypographic
        ' The assignment replaces whatever flags the typographic format already carried rather
        ' than adding to them.
        objFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        _objStrSiz = _objFormGraphics.MeasureString(_sNiz, _objDrawFont, _objPoint, objFormat)
        objFormat.Dispose() : objFormat = Nothing : _objPoint = Nothing
        _objStrSiz = _VEnotahStrani(_objFormGraphics, _objStrSiz)
        Return _objStrSiz.Width
    End Function

    ''' <summary>
    ''' Same measurement as _TextWidthRTF but returns the height. Unlike _TextHeight, an empty
    ''' string is not swapped for a space, so an empty run measures 0 high.
    ''' </summary>
    Function _TextHeightRTF(ByRef _objFormGraphics As Graphics, ByVal _sNiz As String, ByVal _objDrawFont As Font) As Single
        Dim _objStrSiz As SizeF
        Dim _objPoint As New PointF(0, 0)
        Dim objFormat As StringFormat = StringFormat.GenericTypographic
        objFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        _objStrSiz = _objFormGraphics.MeasureString(_sNiz, _objDrawFont, _objPoint, objFormat)
        objFormat.Dispose() : objFormat = Nothing : _objPoint = Nothing
        _objStrSiz = _VEnotahStrani(_objFormGraphics, _objStrSiz)
        Return _objStrSiz.Height
    End Function

#End Region

#Region "Metoda PRINT (tiskanje slike na ekran)"

    ''' <summary>
    ''' Draws one string with its top-left corner at (x, y) in page units, taking one of three paths
    ''' checked in this order. An underlined font gets a drawn underline and a copy of the font
    ''' without underline. Otherwise, when HiBrowsePrint._TiskalnikNaMm() is non-zero and the page
    ''' unit is millimetres, drawing is handed to HiBrowsePrint._Besedilo. In every other case
    ''' DrawString is used. Because the underline test comes first, underlined text never takes the
    ''' HiBrowsePrint path.
    ''' </summary>
    Sub _Print(ByRef _objFormGraphics As Graphics, ByVal _sNiz As String, ByVal _objDrawFont As Font, ByVal _objColor As Color, _
                      ByVal x As Single, ByVal y As Single)
        Dim _objDrawBrush As New SolidBrush(_objColor)
        Dim objFormat As StringFormat
        Dim _objUnderlineFont As Font = Nothing

        objFormat = StringFormat.GenericTypographic
        _objFormGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        'ce izpisujem tekst ki ima ure, podcrto ali pa bold italic in podobno
        If _objDrawFont.Underline Then
            ' The underline lies 0.2 units above the bottom of the measured text and is shifted
            ' 0.1 to the right. Example: at x=10, y=20, with a text width of 30 and a height of 4,
            ' it runs from (10.1, 23.8) to (40.1, 23.8). For an empty string the width is 0, so
            ' the line shrinks to a point.
            _Line(_objFormGraphics, x + 0.1, y + _TextHeight(_objFormGraphics, _sNiz, _objDrawFont) - 0.2, x + _TextWidth(_objFormGraphics, _sNiz, _objDrawFont) + 0.1, y + _TextHeight(_objFormGraphics, _sNiz, _objDrawFont) - 0.2, _objColor)


            '1* Define the new font style bold by in the same as the _objDrawFont but underline the font style bold
            Dim _objFontStyle As FontStyle = FontStyle.Regular

            '2* Add a value to the enumarator of bold if needed
            If _objDrawFont.Bold Then _objFontStyle = _objFontStyle Or FontStyle.Bold

            '3* Add a value to the enumarator of italic if needed
            If _objDrawFont.Italic Then _objFontStyle = _objFontStyle Or FontStyle.Italic

            '4* Create the new font by using the _objDrawFont 
            _objUnderlineFont = New Font(_objDrawFont, _objFontStyle)

            ' The font copy keeps only bold and italic, so the font's own underline and any
            ' strikeout are dropped and the line drawn above is the only underline. The
            ' typographic format matches the one _TextWidth measures with, so the line length fits
            ' the drawn text.
            _objFormGraphics.DrawString(_sNiz, _objUnderlineFont, _objDrawBrush, x, y, objFormat)
        ElseIf HiBrowsePrint._TiskalnikNaMm() <> 0 AndAlso _objFormGraphics.PageUnit = GraphicsUnit.Millimeter Then
            ' Mono's printer surface places text in points, whatever the page unit (the envelopes print here).
            HiBrowsePrint._Besedilo(_objFormGraphics, {_sNiz}, _objDrawFont, _objColor, x, y, 0, "L", HiBrowsePrint._TiskalnikNaMm())
        Else
            ' Drawn with the same typographic format that _TextWidth measures with, so measured
            ' widths and drawn text line up.
            _objFormGraphics.DrawString(_sNiz, _objDrawFont, _objDrawBrush, x, y, objFormat)
        End If


        'unload
        objFormat.Dispose() : objFormat = Nothing

        ' Only the underline path creates a font here; the caller's font stays with the caller to
        ' dispose.
        If _objUnderlineFont Is Nothing = False Then
            _objUnderlineFont.Dispose() : _objUnderlineFont = Nothing
        End If

        _objDrawBrush.Dispose() : _objDrawBrush = Nothing

    End Sub
#End Region

#Region "Metode za vraeanje in sestavo slike"

    '######################################################################################################################
    'VRACANJE BYTE ARRAY - convert byte array back to Image in Visual Basic: 
    '######################################################################################################################

    Function _GetImageFromByteArray(ByVal picData As Byte()) As Image
        ' A null array returns Nothing at once, before any stream is built.
        If picData Is Nothing Then Return Nothing
        ' When the first two bytes are 21 and 28, the first 78 bytes are skipped before decoding;
        ' any other array is decoded from byte 0. An empty or one-byte array fails to decode in
        ' the Try below and Nothing is returned.
        Dim offset As Integer = IIf(picData.Length > 1 AndAlso picData(0) = 21 AndAlso picData(1) = 28, 78, 0) 'always needs to be 78 (198) offset.
        'In VB6, that was the offset of the ilImage portion of a 4.2 compiled form & wasn't something I needed to worry about it.
        Dim newImage As Image = Nothing
        Try
            ' Example: a 1,000-byte array starting with 21, 28 is read from byte 78 for 922 bytes,
            ' while a plain 1,000-byte PNG or JPEG is read whole. The stream is not disposed,
            ' because GDI+ needs the stream behind an Image made by Image.FromStream to stay open
            ' while that image is used.
            Dim ms As New MemoryStream(picData, offset, picData.Length - offset)
            ' Any decode failure, including an unsupported format, lands in the empty Catch, so
            ' the caller sees Nothing instead of an exception.
            newImage = Image.FromStream(ms)
        Catch ex As Exception
        End Try

        Return newImage
    End Function

    ''' <summary>
    ''' Looks a picture up by ImeSlike in LOGOTIPI and remembers the raw bytes of up to six names
    ''' between calls. Called with _bReset True, it empties all six slots and returns Nothing
    ''' without reading the table or using the name.
    ''' </summary>
    Function _VrniSlikoFromLogotipi(ByVal _sImeSlike As String, Optional ByVal _bReset As Boolean = False) As Image

        ' Slot i of objImefileSlike names the picture whose bytes are held in picDatai; the two
        ' are filled together and cleared together. Because they are Static, these values survive
        ' across calls and belong to this function alone, apart from the other loaders' caches.
        Static objImefileSlike(5) As String
        Static picData0(), picData1(), picData2(), picData3(), picData4(), picData5() As Byte
        Dim i, i_Najden As Integer
        Dim objTmpSlika As Image = Nothing

        If _bReset Then
            For i = 0 To 5
                objImefileSlike(i) = Nothing
            Next i
            picData0 = Nothing : picData1 = Nothing : picData2 = Nothing
            picData3 = Nothing : picData4 = Nothing : picData5 = Nothing
        Else

            i_Najden = -1
            ' A linear search over the six names, comparing the string exactly as passed in,
            ' before any backslashes are removed.
            For i = 0 To 5
                If objImefileSlike(i) Is Nothing = False Then
                    If objImefileSlike(i) = _sImeSlike Then
                        i_Najden = i
                        Exit For
                    End If
                End If
            Next i

            'prvic najdena slika se nahaja v spremenljivki globali
            If i_Najden >= 0 Then
                ' A hit decodes the cached bytes again, so every call gets its own Image object
                ' and disposing it does not touch the cache.
                Select Case i_Najden
                    Case 0 : Return _GetImageFromByteArray(picData0)
                    Case 1 : Return _GetImageFromByteArray(picData1)
                    Case 2 : Return _GetImageFromByteArray(picData2)
                    Case 3 : Return _GetImageFromByteArray(picData3)
                    Case 4 : Return _GetImageFromByteArray(picData4)
                    Case 5 : Return _GetImageFromByteArray(picData5)
                End Select
            End If

            'ce ni bila slika najdena in prebrana se prvic, jo je potrebno prebrati iz baze
            Dim objDSslika As New DataTable
            Using objHDA As New HDABase("P", 120)
                ' Backslashes are stripped and single quotes doubled inside the literal, so a name
                ' such as A'B is sent as A''B. The cache key keeps any backslashes the query
                ' removed.
                objHDA._sSQL = "SELECT * FROM LOGOTIPI WHERE ImeSlike='" & Replace(Replace(_sImeSlike, "\", ""), "'", "''") & "'"
                ' Fill happens inside Using, so the HDABase object is disposed even if the fill
                ' throws.
                objHDA._FillDataTable(objDSslika)
            End Using
            If objDSslika.Rows.Count > 0 Then
                ' Only the first returned row is used. "Podatki" finds the column regardless of
                ' its case.
                objTmpSlika = _GetImageFromByteArray(objDSslika.Rows(0).Item("Podatki"))
                ' The bytes go into the first empty slot. When all six are taken, the picture is
                ' still returned but not cached, so every later call for it queries the table
                ' again. Slots are never evicted, only cleared by a reset.
                For i = 0 To 5
                    If objImefileSlike(i) Is Nothing = True Then
                        objImefileSlike(i) = _sImeSlike
                        Select Case i
                            Case 0 : picData0 = objDSslika.Rows(0).Item("Podatki")
                            Case 1 : picData1 = objDSslika.Rows(0).Item("Podatki")
                            Case 2 : picData2 = objDSslika.Rows(0).Item("Podatki")
                            Case 3 : picData3 = objDSslika.Rows(0).Item("Podatki")
                            Case 4 : picData4 = objDSslika.Rows(0).Item("Podatki")
                            Case 5 : picData5 = objDSslika.Rows(0).Item("Podatki")
                        End Select
                        Exit For
                    End If
                Next i
            Else
                objTmpSlika = Nothing
                ' A missing name shows an error message box and returns Nothing. Nothing is
                ' cached, so the next call for the same name queries again.
                _MojMsg(_Prevedi("SLIKA Z IMENOM: ") & _sImeSlike & _Prevedi(" NE OBSTAJA!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
            End If

            objDSslika.Dispose() : objDSslika = Nothing
        End If 'preverba reset

        Return objTmpSlika

    End Function

    ''' <summary>
    ''' Uses the same slot cache as _VrniSlikoFromLogotipi, but reads the bytes from the BINARY
    ''' column of Datoteke_Binary, matched on [file]. Its six slots are independent of the logo
    ''' cache, so a reset here leaves that cache untouched.
    ''' </summary>
    Function _VrniSlikoFromDatoteke_Binary(ByVal _sImeSlike As String, Optional ByVal _bReset As Boolean = False) As Image

        Static objImefileSlike(5) As String
        Static picData0(), picData1(), picData2(), picData3(), picData4(), picData5() As Byte
        Dim i, i_Najden As Integer
        Dim objTmpSlika As Image = Nothing

        If _bReset Then
            For i = 0 To 5
                objImefileSlike(i) = Nothing
            Next i
            picData0 = Nothing : picData1 = Nothing : picData2 = Nothing
            picData3 = Nothing : picData4 = Nothing : picData5 = Nothing
        Else

            i_Najden = -1
            For i = 0 To 5
                If objImefileSlike(i) Is Nothing = False Then
                    If objImefileSlike(i) = _sImeSlike Then
                        i_Najden = i
                        Exit For
                    End If
                End If
            Next i

            'prvic najdena slika se nahaja v spremenljivki globali
            If i_Najden >= 0 Then
                Select Case i_Najden
                    Case 0 : Return _GetImageFromByteArray(picData0)
                    Case 1 : Return _GetImageFromByteArray(picData1)
                    Case 2 : Return _GetImageFromByteArray(picData2)
                    Case 3 : Return _GetImageFromByteArray(picData3)
                    Case 4 : Return _GetImageFromByteArray(picData4)
                    Case 5 : Return _GetImageFromByteArray(picData5)
                End Select
            End If

            'ce ni bila slika najdena in prebrana se prvic, jo je potrebno prebrati iz baze
            Dim objDSslika As New DataTable
            Using objHDA As New HDABase("P", 120)
                ' BINARY is aliased PODATKI, and DataRow lookups by column name ignore case, which
                ' is why Item("Podatki") below finds it.
                objHDA._sSQL = "SELECT [BINARY] AS PODATKI FROM Datoteke_Binary " & _
                                " WHERE [file]='" & Replace(Replace(_sImeSlike, "\", ""), "'", "''") & "'"
                objHDA._FillDataTable(objDSslika)
            End Using
            If objDSslika.Rows.Count > 0 Then
                objTmpSlika = _GetImageFromByteArray(objDSslika.Rows(0).Item("Podatki"))
                ' The same first-empty-slot rule applies: with six names already held, the picture
                ' is returned but read from the table again on every later request.
                For i = 0 To 5
                    If objImefileSlike(i) Is Nothing = True Then
                        objImefileSlike(i) = _sImeSlike
                        Select Case i
                            Case 0 : picData0 = objDSslika.Rows(0).Item("Podatki")
                            Case 1 : picData1 = objDSslika.Rows(0).Item("Podatki")
                            Case 2 : picData2 = objDSslika.Rows(0).Item("Podatki")
                            Case 3 : picData3 = objDSslika.Rows(0).Item("Podatki")
                            Case 4 : picData4 = objDSslika.Rows(0).Item("Podatki")
                            Case 5 : picData5 = objDSslika.Rows(0).Item("Podatki")
                        End Select
                        Exit For
                    End If
                Next i
            Else
                objTmpSlika = Nothing
                ' As with logos, a missing file name shows a message box, returns Nothing and
                ' leaves the cache unchanged.
                _MojMsg(_Prevedi("SLIKA Z IMENOM: ") & _sImeSlike & _Prevedi(" NE OBSTAJA!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
            End If

            objDSslika.Dispose() : objDSslika = Nothing
        End If 'preverba reset

        Return objTmpSlika

    End Function

    ''' <summary>
    ''' Returns the first picture linked to a goods code in DATOTEKE_BINARY. It caches up to three
    ''' pictures per code in sixteen Static slots keyed by upper-case names.
    ''' </summary>
    Function _VrniSlikoFromBlago(ByVal _sSifrablaga As String, Optional ByVal _bReset As Boolean = False) As Image

        Static objImefileSlike(15) As String
        Static picData0(), picData1(), picData2(), picData3(), picData4(), picData5() As Byte
        Static picData6(), picData7(), picData8(), picData9(), picData10(), picData11() As Byte
        Static picData12(), picData13(), picData14(), picData15() As Byte
        Dim objImegat As String
        Dim i, i_Najden As Integer
        Dim objTmpSlika As Image = Nothing

        ' Builds the cache key. Example: "ab12" becomes "AB12.JPG" and "ab12.jpg" also becomes
        ' "AB12.JPG", so both hit the same slot; a code containing ".jpg" anywhere is not
        ' extended. The key affects only the cache, while the query uses the code as passed.
        If InStr(_sSifrablaga.ToUpper, ".JPG") Then
            objImegat = _sSifrablaga
        Else
            objImegat = _sSifrablaga & ".JPG"
        End If

        objImegat = objImegat.ToUpper
        ' A reset clears all sixteen names and byte arrays and returns Nothing without querying.
        If _bReset Then
            For i = 0 To 15
                objImefileSlike(i) = Nothing
            Next i
            picData0 = Nothing : picData1 = Nothing : picData2 = Nothing
            picData3 = Nothing : picData4 = Nothing : picData5 = Nothing
            picData6 = Nothing : picData7 = Nothing : picData8 = Nothing
            picData9 = Nothing : picData10 = Nothing : picData11 = Nothing
            picData12 = Nothing : picData13 = Nothing : picData14 = Nothing
            picData15 = Nothing
        Else

            i_Najden = -1
            ' The search compares against the normalised upper-case key, so differences in letter
            ' case between calls still find the same slot.
            For i = 0 To 15
                If objImefileSlike(i) Is Nothing = False Then
                    If objImefileSlike(i) = objImegat Then
                        i_Najden = i
                        Exit For
                    End If
                End If
            Next i

            'prvic najdena slika se nahaja v spremenljivki globali
            If i_Najden >= 0 Then
                ' Each hit decodes a fresh Image from the cached bytes.
                Select Case i_Najden
                    Case 0 : Return _GetImageFromByteArray(picData0)
                    Case 1 : Return _GetImageFromByteArray(picData1)
                    Case 2 : Return _GetImageFromByteArray(picData2)
                    Case 3 : Return _GetImageFromByteArray(picData3)
                    Case 4 : Return _GetImageFromByteArray(picData4)
                    Case 5 : Return _GetImageFromByteArray(picData5)
                    Case 6 : Return _GetImageFromByteArray(picData6)
                    Case 7 : Return _GetImageFromByteArray(picData7)
                    Case 8 : Return _GetImageFromByteArray(picData8)
                    Case 9 : Return _GetImageFromByteArray(picData9)
                    Case 10 : Return _GetImageFromByteArray(picData10)
                    Case 11 : Return _GetImageFromByteArray(picData11)
                    Case 12 : Return _GetImageFromByteArray(picData12)
                    Case 13 : Return _GetImageFromByteArray(picData13)
                    Case 14 : Return _GetImageFromByteArray(picData14)
                    Case 15 : Return _GetImageFromByteArray(picData15)
                End Select
            End If

            'ce ni bila slika najdena in prebrana, se slika bere iz tabele DATOTEKE_BINARY
            Dim objDS_Image As New DataTable
            Using objHDA As New HDABase("P", 120)
                '1. iskanje slike vezane na sifro materiala iz tabele DATOTEKE_BINARY> PRVI slika
                objHDA._sSQL = "SELECT [BINARY] AS PODATKI, [file] as imedat  FROM DATOTEKE_BINARY WHERE sifrablaga='" & Replace(_sSifrablaga, "'", "''") & "' order by sifrablaga, [file]"
                objHDA._FillDataTable(objDS_Image)
            End Using
            If objDS_Image.Rows.Count > 0 Then
                objTmpSlika = _GetImageFromByteArray(objDS_Image.Rows(0).Item("Podatki"))

                ' When the first picture does not decode, a message names its file. Its bytes are
                ' still cached below, so later calls for the same code return Nothing from the
                ' cache without a message.
                If objTmpSlika Is Nothing Then
                    _MojMsg("SLIKA: " & objDS_Image.Rows(0).Item("imedat") & " NI V PRAVILNEM SLIKOVNEM FORMATU (jpg,...)", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
                End If

                ' The first row takes the first empty slot. If all sixteen are full, none of this
                ' code's pictures is cached.
                For i = 0 To 15
                    If objImefileSlike(i) Is Nothing = True Then
                        objImefileSlike(i) = objImegat
                        Select Case i
                            Case 0 : picData0 = objDS_Image.Rows(0).Item("Podatki")
                            Case 1 : picData1 = objDS_Image.Rows(0).Item("Podatki")
                            Case 2 : picData2 = objDS_Image.Rows(0).Item("Podatki")
                            Case 3 : picData3 = objDS_Image.Rows(0).Item("Podatki")
                            Case 4 : picData4 = objDS_Image.Rows(0).Item("Podatki")
                            Case 5 : picData5 = objDS_Image.Rows(0).Item("Podatki")
                            Case 6 : picData6 = objDS_Image.Rows(0).Item("Podatki")
                            Case 7 : picData7 = objDS_Image.Rows(0).Item("Podatki")
                            Case 8 : picData8 = objDS_Image.Rows(0).Item("Podatki")
                            Case 9 : picData9 = objDS_Image.Rows(0).Item("Podatki")
                            Case 10 : picData10 = objDS_Image.Rows(0).Item("Podatki")
                            Case 11 : picData11 = objDS_Image.Rows(0).Item("Podatki")
                            Case 12 : picData12 = objDS_Image.Rows(0).Item("Podatki")
                            Case 13 : picData13 = objDS_Image.Rows(0).Item("Podatki")
                            Case 14 : picData14 = objDS_Image.Rows(0).Item("Podatki")
                            Case 15 : picData15 = objDS_Image.Rows(0).Item("Podatki")
                        End Select
                        Exit For
                    End If
                Next i


                'tudi drugo sliko dodamo v assoc-tabelo
                '2.> DRUGI slika
                If objDS_Image.Rows.Count > 1 Then
                    ' The second row is stored under the key that _Replace builds from the main
                    ' key with "_2.JPG" in place of ".JPG". A later request whose normalised key
                    ' equals it is then served from this slot without a query. This call still
                    ' returns only the first picture.
                    For i = 0 To 15
                        If objImefileSlike(i) Is Nothing = True Then
                            objImefileSlike(i) = _Replace(objImegat, ".JPG", "_2.JPG")
                            Select Case i
                                Case 0 : picData0 = objDS_Image.Rows(1).Item("Podatki")
                                Case 1 : picData1 = objDS_Image.Rows(1).Item("Podatki")
                                Case 2 : picData2 = objDS_Image.Rows(1).Item("Podatki")
                                Case 3 : picData3 = objDS_Image.Rows(1).Item("Podatki")
                                Case 4 : picData4 = objDS_Image.Rows(1).Item("Podatki")
                                Case 5 : picData5 = objDS_Image.Rows(1).Item("Podatki")
                                Case 6 : picData6 = objDS_Image.Rows(1).Item("Podatki")
                                Case 7 : picData7 = objDS_Image.Rows(1).Item("Podatki")
                                Case 8 : picData8 = objDS_Image.Rows(1).Item("Podatki")
                                Case 9 : picData9 = objDS_Image.Rows(1).Item("Podatki")
                                Case 10 : picData10 = objDS_Image.Rows(1).Item("Podatki")
                                Case 11 : picData11 = objDS_Image.Rows(1).Item("Podatki")
                                Case 12 : picData12 = objDS_Image.Rows(1).Item("Podatki")
                                Case 13 : picData13 = objDS_Image.Rows(1).Item("Podatki")
                                Case 14 : picData14 = objDS_Image.Rows(1).Item("Podatki")
                                Case 15 : picData15 = objDS_Image.Rows(1).Item("Podatki")
                            End Select
                            Exit For
                        End If
                    Next i
                End If


                '3.> TRETJI slika
                If objDS_Image.Rows.Count > 2 Then
                    ' The third row is stored the same way with "_3.JPG". Rows beyond the third
                    ' are never cached, and a row finding no empty slot is simply skipped.
                    For i = 0 To 15
                        If objImefileSlike(i) Is Nothing = True Then
                            objImefileSlike(i) = _Replace(objImegat, ".JPG", "_3.JPG")
                            Select Case i
                                Case 0 : picData0 = objDS_Image.Rows(2).Item("Podatki")
                                Case 1 : picData1 = objDS_Image.Rows(2).Item("Podatki")
                                Case 2 : picData2 = objDS_Image.Rows(2).Item("Podatki")
                                Case 3 : picData3 = objDS_Image.Rows(2).Item("Podatki")
                                Case 4 : picData4 = objDS_Image.Rows(2).Item("Podatki")
                                Case 5 : picData5 = objDS_Image.Rows(2).Item("Podatki")
                                Case 6 : picData6 = objDS_Image.Rows(2).Item("Podatki")
                                Case 7 : picData7 = objDS_Image.Rows(2).Item("Podatki")
                                Case 8 : picData8 = objDS_Image.Rows(2).Item("Podatki")
                                Case 9 : picData9 = objDS_Image.Rows(2).Item("Podatki")
                                Case 10 : picData10 = objDS_Image.Rows(2).Item("Podatki")
                                Case 11 : picData11 = objDS_Image.Rows(2).Item("Podatki")
                                Case 12 : picData12 = objDS_Image.Rows(2).Item("Podatki")
                                Case 13 : picData13 = objDS_Image.Rows(2).Item("Podatki")
                                Case 14 : picData14 = objDS_Image.Rows(2).Item("Podatki")
                                Case 15 : picData15 = objDS_Image.Rows(2).Item("Podatki")
                            End Select
                            Exit For
                        End If
                    Next i
                End If


            Else
                ' A code with no rows returns Nothing without a message, unlike the two loaders
                ' above.
                objTmpSlika = Nothing
            End If

            If objDS_Image Is Nothing = False Then
                objDS_Image.Dispose() : objDS_Image = Nothing
            End If
        End If


        Return objTmpSlika

    End Function

    'zaradi pretvorbe Privatno v Javno
    Function _VrniSlikoFromStevilkaPodpis(ByVal _sStevilka As String, Optional ByVal _bReset As Boolean = False, Optional ByRef _objSlikaByteArray() As SByte = Nothing) As Image

        ' No cache is used here. Every call queries DATOTEKE_BINARY and takes the SLIKA column of
        ' the first row matching STEVILKA, ordered by [file].
        Dim _objSlika As Image = Nothing
        Dim objImegat As String

        objImegat = _sStevilka & ".PNG"

        objImegat = objImegat.ToUpper

        Dim objDS_Image As New DataTable
        Using objHDA As New HDABase("P", 120)
            objHDA._sSQL = "SELECT [SLIKA] AS PODATKI, [file] as imedat  FROM DATOTEKE_BINARY WHERE STEVILKA='" & Replace(_sStevilka, "'", "''") & "' order by STEVILKA, [file]"
            objHDA._FillDataTable(objDS_Image)
        End Using
        If objDS_Image.Rows.Count > 0 Then
            ' The ByRef parameter receives the row's raw Podatki value before decoding, so the
            ' caller gets the stored bytes even when they do not decode. With no row it is set to
            ' Nothing.
            _objSlikaByteArray = objDS_Image.Rows(0).Item("Podatki")
            _objSlika = _GetImageFromByteArray(objDS_Image.Rows(0).Item("Podatki"))

            ' An undecodable picture shows a message naming its file and returns Nothing.
            If _objSlika Is Nothing Then
                _MojMsg("SLIKA: " & objDS_Image.Rows(0).Item("imedat") & " NI V PRAVILNEM SLIKOVNEM FORMATU (jpg,...)", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
            End If
        Else
            _objSlikaByteArray = Nothing
        End If

        If objDS_Image Is Nothing = False Then
            objDS_Image.Dispose() : objDS_Image = Nothing
        End If

        ' Returns Nothing without a message when no row matches the number.
        Return _objSlika
    End Function

#End Region

End Module
