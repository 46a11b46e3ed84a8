' Exports a prepared DataTable to an RTF file and opens it in Word, or hands it to the OpenOffice
' routine. Each row is one laid-out line with Page, MaxCol, MaxHeight and, per column, Col, FontC,
' PorC and CXC values. Control follows a fixed order. The top margin is read from settings, then
' the RTF is streamed row by row while logo placements are collected in the module-level
' _aLogoTipi. The file is closed before the OpenOffice setting decides which program inserts those
' pictures. Text widths come from a hidden form's Graphics in millimetres.
Imports System.Text
Imports System.IO


Partial Module Exporti_KNJ

    '#######################################################################################################################
    '###
    '### Spremenljivke
    '###
    '#######################################################################################################################

    '#######################################################################################################################
    '###
    '### export v WORD-------------------------------------------------------------------------------------------------
    '###
    '#######################################################################################################################
    Sub _WordRTF_Table(ByVal _sIme_RTF As String, ByVal _objDT As DataTable, _
                       Optional ByVal _bLezeciList As Boolean = False)

        ' The form is never shown; it only supplies a Graphics object for MeasureString and is
        ' closed and disposed in the Finally block.
        Dim _objFrmVisualCheck As New Form
        Dim _G As Graphics
        Dim _sW As Decimal
        Dim _nLeft, _nX, _nY As Decimal
        Dim _CiFont As Font
        Dim _stil As FontStyle
        Dim _iRow As Integer
        Dim _iCol As Decimal
        Dim i As Integer
        Dim _aFont() As String
        ' Default top margin before scaling, used when the user has no ROB_ZGORAJ setting: 9 *
        ' 56.7 = 510.3, the same as the fixed bottom margin below.
        Dim _iIzpisiDoStrani As Decimal = 9
        Dim _iRobZnizaj As Decimal = 510.3
        Dim _streamW As StreamWriter

        Dim _iPage_Current As Integer
        Dim _iPageT As Long
        Dim __dataRow As DataRow
        Dim n2 As Long
        Dim _yCurrent As Decimal
        Dim _fLineSplit() As String
        Dim _sString As String
        Dim _process As System.Diagnostics.Process
        Dim _size As SizeF

        Dim _cBackgColor, _iFontColor As Color
        Dim _nCurrLeft, _nCurrRigth As Object

        Dim _bOpenOffice As Boolean

        Try

            ' _aLogoTipi is shared module state, so it is reset here to keep logos from an earlier
            ' export out of this one.
            If Not IsNothing(_aLogoTipi) Then
                _aLogoTipi = Nothing
            End If


            Dim _dataS As New HDABase("P", 120)
            Try

                ' Only the case-folding function differs between providers: UPPER for SQL, UCASE
                ' otherwise. The user name has quotes doubled before it is put into the literal.
                If AppVars._gsProvider = "SQL" Then
                    _dataS._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and UPPER(spremenljivka)='ROB_ZGORAJ'  "
                Else
                    _dataS._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and  ucase(spremenljivka)='ROB_ZGORAJ'  "
                End If
                _dataS._FillDataReader()
                If _dataS._objDataReader.HasRows Then
                    _dataS._objDataReader.Read()
                    ' Int drops any fraction of the stored value before scaling.
                    _iIzpisiDoStrani = Int(_dataS._objDataReader.Item("vrednost"))
                End If
            Finally
                _dataS.Dispose()
            End Try
            ' From here on vertical positions are in twips; for example, a setting of 10 gives
            ' 567.
            _iIzpisiDoStrani = _iIzpisiDoStrani * 56.7

            ' With PageUnit set to Millimeter, every MeasureString width below is in millimetres.
            _G = _objFrmVisualCheck.CreateGraphics
            _G.PageUnit = GraphicsUnit.Millimeter

            ' The path passed in is replaced: the file always lands in the current directory, with
            ' the user name in its name, and an older copy is deleted first.
            _sIme_RTF = CurDir.ToString & "\T_HRTF" & AppVars._gsUporabnik & ".rtf"
            Dim fi As New System.IO.FileInfo(_sIme_RTF)
            If fi.Exists Then
                fi.Delete()
            End If

            ' Append mode still yields a fresh file because any existing file was just deleted.
            _streamW = New StreamWriter(_sIme_RTF, True, System.Text.Encoding.Default)


            ' The page size, fonts and colour table are fixed. Only \margt and \margb come from
            ' variables, rounded to whole twips by _myRound.
            _streamW.WriteLine("{\rtf1\ansi\ansicpg1250\uc1\deff0\deflang1060\deflangfe1060\paperw11906\paperh16838\margt" & _myRound(_iIzpisiDoStrani, 0) & "\margb" & _myRound(_iRobZnizaj, 0) & "{\fonttbl{\f0\froman\fcharset238\fprq2 Times New Roman CE;}{\f1\fswiss\fcharset238\fprq2 Arial CE;}{\f2\fmodern\fcharset238\fprq1 Courier New CE;}}{\colortbl;\red0\green0\blue0;\red0\green0\blue255;\red0\green255\blue255;\red0\green255\blue0;\red255\green0\blue255;\red255\green0\blue0;\red255\green255\blue0;\red255\green255\blue255;\red0\green0\blue128;\red0\green128\blue128;\red0\green128\blue0;\red128\green0\blue128;\red128\green0\blue0;\red128\green128\blue0;\red128\green128\blue128;\red192\green192\blue192;}{\info{\title }{\author }{\keywords }{\doccomm Produced by: PsQRFilters V2.11 for QuickReport (www.pragnaan.com)}{\creatim\yr2004\mo3\dy29\hr10\min4}}\viewkind1\paperw11906\paperh16838\margl567\margr567\headery0\footery0")
            _streamW.WriteLine("{")

            _iPageT = 0
            ' The first row's Page is preloaded so no page break is written before the first row;
            ' an empty table writes only the header and the closing braces.
            If _objDT.Rows.Count > 0 Then
                n2 = _objDT.Rows(0)("Page")
            End If

            _iPage_Current = 0
            _yCurrent = _iIzpisiDoStrani


            ' _yCurrent tracks the vertical position of the current row in twips, starting at the
            ' top margin on each page.
            For Each __dataRow In _objDT.Rows

                _iPage_Current = _iPage_Current + 1
                ' A change in the Page column forces an RTF page break and resets the position to
                ' the top margin. Pages are not broken by height here.
                If __dataRow("Page") <> n2 Then
                    _streamW.WriteLine("\par\pard\page")
                    _yCurrent = _iIzpisiDoStrani
                    n2 = __dataRow("Page")
                End If

                ' The /LINE/ marker becomes a one-cell, full-width row with an exact height of 10
                ' twips (negative \trrh) and a single bottom border.
                If __dataRow("Col" & 1) = "/LINE/" Then
                    _streamW.WriteLine("\trowd\trrh-10 " & vbCr)
                    _streamW.WriteLine("\clbrdrb\brdrs" & vbCr)
                    _streamW.WriteLine("\cellx11000" & vbCr)
                    _streamW.WriteLine("\intbl\cell" & vbCr)
                    _streamW.WriteLine("\row " & vbCr)
                    _yCurrent = _yCurrent + 56.7
                    _iRow = _iRow + 1
                ElseIf __dataRow("Col" & 1) = "/DLINE/" Then
                    ' /DLINE/ is a 40-twip row with a double top border. Unlike /LINE/, its height
                    ' advance comes from MaxHeight at the end of the loop.
                    _streamW.WriteLine("\trowd\trrh-40 " & vbCr)
                    _streamW.WriteLine("\clbrdrt\brdrdb" & vbCr)
                    _streamW.WriteLine("\cellx" & 11000.ToString & vbCr)
                    _streamW.WriteLine("\intbl\cell" & vbCr)
                    _streamW.WriteLine("\row " & vbCr)
                    _iRow = _iRow + 1
                    _iRow = _iRow + 1

                ElseIf Left(__dataRow("Col" & 1), 7) = "/SLIKA/" Then

                    ' A /SLIKA/ row writes only empty paragraphs to leave room. The picture is
                    ' placed later, after the file is written, from the entry recorded below.
                    For K = 0 To 8
                        _streamW.WriteLine("\par " & vbCr)
                    Next
                    _fLineSplit = Split(__dataRow("Col" & 1), ";")

                    ' A zero position is raised to 56.7 so the recorded Top is not 0.
                    If _yCurrent = 0 Then
                        _yCurrent = 56.7
                    End If

                    ' The array grows by one entry per /SLIKA/ row, keeping them in row order.
                    If IsNothing(_aLogoTipi) Then
                        ReDim _aLogoTipi(0)
                    Else
                        ReDim Preserve _aLogoTipi(UBound(_aLogoTipi) + 1)
                    End If

                    _aLogoTipi(UBound(_aLogoTipi)) = New _cLogoTipi
                    With _aLogoTipi(UBound(_aLogoTipi))
                        ._sPotDoLogotipa = _fLineSplit(1)
                        ' Multiplying by 56.7 gives twips, and dividing by 20 gives points, which
                        ' AddPicture takes. The vertical position is already in twips, so it is
                        ' only divided by 20.
                        ._xCurrent = __dataRow("CXC1") * 56.7 / 20
                        ._yCurrent = _yCurrent / 20
                        ._nWidth = __dataRow("CurrentX2") * 56.7 / 20
                        ._nHeight = __dataRow("MaxHeight") * 56.7 / 20
                        ._nStran = __dataRow("Page")
                    End With


                Else
                    ' All visible cells are concatenated to detect a row that is blank or
                    ' whitespace only.
                    _sString = ""
                    For i = 1 To __dataRow("MaxCol")
                        _sString = _sString & __dataRow("Col" & i).ToString
                    Next

                    ' A blank row becomes one empty full-width cell with 8-point text (\fs16).
                    If _sString.Trim = "" Then
                        _streamW.WriteLine("\trowd " & vbCr)
                        _streamW.WriteLine("\cellx11000\plain\fs16 " & vbCr)
                        _streamW.WriteLine("\intbl\cell" & vbCr)
                        _streamW.WriteLine("\row " & vbCr)

                    Else

                        _streamW.WriteLine("\trowd\trgaph14 " & vbCr)

                        ' First pass over the columns: writes each cell's right boundary (\cellx).
                        ' RTF needs every boundary in the row definition before any cell content.
                        For i = 1 To __dataRow("MaxCol")
                            If __dataRow("FontC" & i).ToString <> "" Then
                                _aFont = Split(__dataRow("FontC" & i), ";")
                                ' FontC holds name;size;bold;italic;underline, with "True"
                                ' switching a style on. An empty FontC keeps the font from the
                                ' previous column or row.
                                _stil = Nothing
                                If _aFont(2) = "True" Then
                                    _stil = _stil Or FontStyle.Bold
                                End If
                                If _aFont(3) = "True" Then
                                    _stil = _stil Or FontStyle.Italic
                                End If
                                If _aFont(4) = "True" Then
                                    _stil = _stil Or FontStyle.Underline
                                End If
                                If Not IsNothing(_CiFont) Then
                                    _CiFont.Dispose()
                                End If
                                _CiFont = New Font(_aFont(0), CSng(_aFont(1)), _stil)
                            End If

                            ' 54 is the fixed factor that turns CXC positions and measured
                            ' millimetre widths into \cellx units.
                            _iCol = 54
                            _sString = __dataRow("Col" & i).ToString
                            _size = _G.MeasureString(_sString, _CiFont)
                            ' The measured width gets a 10% allowance. For example, 20 mm gives
                            ' 1.1 * 20 * 54 = 1188.
                            _sW = 1.1 * _size.Width * _iCol

                            _iFontColor = System.Drawing.Color.Black
                            _cBackgColor = System.Drawing.Color.White
                            _nLeft = _yCurrent

                            ' The position is lowered by 10 for each column set in 8-point Courier
                            ' New.
                            If _CiFont.Name = "Courier New" Then
                                If Int(_CiFont.Size) = 8 Then
                                    _yCurrent = _yCurrent - 10
                                End If
                            End If

                            ' For PorC "D", the boundary is the column's own CXC position.
                            If __dataRow("PorC" & i).ToString = "D" Then
                                _nY = __dataRow("CXC" & i) * _iCol
                            ElseIf __dataRow("PorC" & i).ToString = "L" Then
                                ' For PorC "L", the boundary depends on the next column. A nonzero
                                ' CXC there is needed; otherwise the cell runs to 11000, the
                                ' full-width edge used by the marker rows.
                                If __dataRow("CXC" & i + 1).ToString <> "" And __dataRow("CXC" & i + 1).ToString <> "0" Then
                                    If __dataRow("PorC" & i + 1).ToString = "L" Then
                                        _nY = __dataRow("CXC" & i + 1) * _iCol
                                    ElseIf __dataRow("PorC" & i + 1).ToString = "D" Then
                                        ' Field 7 of both FontC strings is parsed after replacing
                                        ' a comma with the current culture's decimal separator.
                                        _nCurrLeft = CDbl(Replace(Split(__dataRow("FontC" & i), ";")(7), ",", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator))
                                        _nCurrRigth = CDbl(Replace(Split(__dataRow("FontC" & i + 1), ";")(7), ",", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator))
                                        ' The gap between the two positions is split in proportion
                                        ' to those values. For example, CXC 10 and 50 (540 and
                                        ' 2700) with values 1 and 3 give 540 + 0.25 * 2160 = 1080.
                                        _nY = (__dataRow("CXC" & i) * _iCol) + (_nCurrLeft / (_nCurrLeft + _nCurrRigth)) * (__dataRow("CXC" & i + 1) * _iCol - __dataRow("CXC" & i) * _iCol)
                                    End If
                                Else
                                    _nY = 11000
                                End If
                            Else
                                ' Any other alignment centres the text on CXC, so the boundary
                                ' lies half the padded width to the right. For example, CXC 100
                                ' and width 1188 give 5400 + 594 = 5994.
                                _nY = (__dataRow("CXC" & i) * _iCol) + (_sW / 2)
                            End If

                            ' Convert.ToInt32 rounds the Decimal to a whole number, as \cellx
                            ' requires.
                            _streamW.WriteLine("\cellx" & Convert.ToInt32(_nY).ToString & vbCr)

                        Next


                        ' Second pass over the columns: writes each cell's text in the same order,
                        ' rebuilding the font so it matches the boundary pass.
                        For i = 1 To __dataRow("MaxCol")

                            If __dataRow("FontC" & i).ToString <> "" Then
                                _aFont = Split(__dataRow("FontC" & i), ";")
                                _stil = Nothing
                                If _aFont(2) = "True" Then
                                    _stil = _stil Or FontStyle.Bold
                                End If
                                If _aFont(3) = "True" Then
                                    _stil = _stil Or FontStyle.Italic
                                End If
                                If _aFont(4) = "True" Then
                                    _stil = _stil Or FontStyle.Underline
                                End If
                                If Not IsNothing(_CiFont) Then
                                    _CiFont.Dispose()
                                End If
                                _CiFont = New Font(_aFont(0), CSng(_aFont(1)), _stil)
                            End If

                            _iFontColor = System.Drawing.Color.Black
                            _cBackgColor = System.Drawing.Color.White
                            _nLeft = _yCurrent

                            _sString = __dataRow("Col" & i).ToString

                            _size = _G.MeasureString(_sString, _CiFont)
                            _nY = ((__dataRow("CXC" & i) - (1.1 * _size.Width)) * 56.7)

                            ' _TekstRtf_Table writes the formatted text. It gets the running
                            ' position, MaxHeight * 56.7 as height (through mDic.JeNul with 0),
                            ' and PorC as alignment. _sW still holds the width from the last
                            ' column of the boundary pass.
                            _TekstRtf_Table(_streamW, _sString, _nX, _yCurrent, _CiFont, mDic.JeNul(__dataRow("MaxHeight") * 56.7, 0), _sW, _cBackgColor, _iFontColor, __dataRow("PorC" & i).ToString, "")

                            _streamW.WriteLine(" \intbl\cell" & vbCr)
                        Next

                        _streamW.WriteLine("\row " & vbCr)

                    End If


                End If


                ' A /LINE/ row keeps its earlier fixed 56.7 advance. Every other row, including
                ' /SLIKA/ and /DLINE/, advances by MaxHeight * 56.7.
                If __dataRow("Col" & 1) = "/LINE/" Then
                    _yCurrent = _yCurrent
                Else
                    _yCurrent = _yCurrent + (__dataRow("MaxHeight") * 56.7)
                End If

            Next

            ' These two braces close the group opened after the header and the document itself.
            _streamW.Write("}")
            _streamW.Write("}")


            ' The stream has to be closed before Word or OpenOffice opens the file.
            _streamW.Close()

            ' Only a VREDNOST of 1 for this user selects OpenOffice; a missing row or any other
            ' value uses Word.
            Dim _objHDA As New HDABase("P", 120)
            Try
                _objHDA._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(AppVars._gsUporabnik, "'", "''") & "'"
                _objHDA._FillDataReader()
                If _objHDA._objDataReader.HasRows Then
                    _objHDA._objDataReader.Read()
                    If _objHDA._objDataReader.Item("VREDNOST") = 1 Then
                        _bOpenOffice = True
                    End If
                End If
            Finally
                _objHDA.Dispose()
            End Try

            ' The OpenOffice routine receives the file name and the collected logo list and does
            ' the picture insertion itself.
            If _bOpenOffice Then
                _InsertPicture_OpenOffice(_sIme_RTF, _aLogoTipi)
            Else

                Dim AppWord As Microsoft.Office.Interop.Word.Application

                ' Word is started late-bound through COM, and the RTF is opened as the template of
                ' a new document.
                AppWord = CreateObject("Word.Application")

                'dodajamo odprt dokument
                AppWord.Documents.Add(_sIme_RTF)

                ' For each recorded logo, any old image file in the current directory is replaced
                ' with a fresh copy from _VrniSlikoFromLogotipi before it is inserted.
                If Not IsNothing(_aLogoTipi) Then
                    For _iPage_Current = 0 To UBound(_aLogoTipi)

                        If (System.IO.File.Exists(CurDir.ToString & "\" & _aLogoTipi(_iPage_Current)._sPotDoLogotipa) = True) Then
                            System.IO.File.Delete(CurDir.ToString & "\" & _aLogoTipi(_iPage_Current)._sPotDoLogotipa)
                        End If

                        Dim _myImage As System.Drawing.Image
                        _myImage = _VrniSlikoFromLogotipi(_aLogoTipi(_iPage_Current)._sPotDoLogotipa, False)
                        _myImage.Save(CurDir.ToString & "\" & _aLogoTipi(_iPage_Current)._sPotDoLogotipa)
                        _myImage.Dispose()
                        _myImage = Nothing

                        ' The picture is linked and also saved with the document. Its anchor comes
                        ' from moving the selection to the page stored in _nStran, so Left and Top
                        ' are in points relative to that anchor.
                        AppWord.ActiveDocument.Shapes.AddPicture( _
                            FileName:=CurDir.ToString & "\" & _aLogoTipi(_iPage_Current)._sPotDoLogotipa, _
                            LinkToFile:=True, _
                            SaveWithDocument:=True, _
                            Left:=_aLogoTipi(_iPage_Current)._xCurrent, _
                            Top:=_aLogoTipi(_iPage_Current)._yCurrent, _
                            Width:=_aLogoTipi(_iPage_Current)._nWidth, _
                            Height:=_aLogoTipi(_iPage_Current)._nHeight, _
                            Anchor:=AppWord.Selection.GoTo(What:=Microsoft.Office.Interop.Word.WdGoToItem.wdGoToPage, Which:=Microsoft.Office.Interop.Word.WdGoToDirection.wdGoToAbsolute, Count:=_aLogoTipi(_iPage_Current)._nStran))
                    Next
                End If

                '### list v lezecem formatu
                If _bLezeciList Then
                    ' Landscape is applied only in the Word branch.
                    AppWord.ActiveDocument.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientLandscape
                End If

                'shranimo sprmenjeno datoteko
                AppWord.ActiveDocument.SaveAs(_sIme_RTF)

                AppWord.ScreenUpdating = True
                AppWord.ActiveDocument.Close()
                AppWord.Quit()

                ' The saved RTF is opened with the program Windows associates with the file type.
                _process = New System.Diagnostics.Process
                _process.StartInfo.FileName = _sIme_RTF
                _process.Start()
                _process.Dispose()
                _process = Nothing

            End If

        Catch ex As IO.IOException
            ' Any IOException is reported as the file being open elsewhere, and the export stops
            ' without logging.
            _MojMsg(Prevodi._Prevedi("Datoteko ") & _sIme_RTF & Prevodi._Prevedi(" imaš odprto! Zapri datoteko in ponovno exportiraj podatke v WORD!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
            Exit Sub
        Catch ex As Exception

            ' Other errors are only logged; the user sees no message and the file may be partly
            ' written.
            _HisLog(ex.Message & "/" & ex.ToString & " StackTrace " & ex.StackTrace.ToString, False)

        Finally
            ' Runs on every exit path, releasing the stream, font, Graphics and hidden form even
            ' when an exception was caught.
            If Not IsNothing(_streamW) Then
                _streamW.Dispose()
            End If
            If Not IsNothing(_CiFont) Then
                _CiFont.Dispose()
            End If
            _CiFont = Nothing
            If Not IsNothing(_G) Then
                _G.Dispose()
            End If
            _G = Nothing
            _stil = Nothing
            _size = Nothing
            _objFrmVisualCheck.Close()
            _objFrmVisualCheck.Dispose()
            _objFrmVisualCheck = Nothing

        End Try

    End Sub

End Module
