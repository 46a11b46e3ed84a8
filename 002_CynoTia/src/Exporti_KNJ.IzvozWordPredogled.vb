' Writes a DataTable to a Word .doc file with one paragraph per row, lines up the columns by
' padding them with spaces, and then opens the saved file. Each row carries its own layout:
' maxcol, and for each column N the text colN, a font description fontcN, an alignment code PORCN
' and a position cxcN, plus currentx2 for rule lines. Text widths are measured with GDI+ through
' _VEnotahStrani and divided by the width of one space to get a space count. A single Word range
' acts as a cursor that moves forward after each insert, so the pieces land in order and each one
' gets its own font.
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing
Imports System.IO

Partial Module Exporti_KNJ

    Public Sub _IzvozWordPredogled(ByVal _sOutputFileName As String, ByVal _objDT As DataTable)
        Dim _objWordDokumenat As Word.Document = New Word.Document
        Dim _Col As Integer
        Dim _Col2 As Integer
        Dim _objPocakaj As New Pocakaj
        Dim objRange As Word.Range

        Dim _objDR As DataRow
        Dim _sBesednaMIN As String
        Dim _sDodatniStolpci As String

        Dim _oldaSpremenljivkaDodatniStolpci As String
        Dim _aDescription As String()

        Dim _ObjG As Graphics
        Dim _objDummyForm As New Form

        Dim _objFont As Font
        Dim _oFontStyle As FontStyle
        Dim _nVelBesedila As Decimal
        Dim OriginalSize As SizeF
        Dim _oMinLenght As SizeF
        Dim _oSizeFDodatniStolpci As SizeF

        Dim _objPrintDoc As New PrintDocument
        Dim _bPrvic As Boolean

        Dim _nfact As Decimal
        ' This value is overwritten below, so only 2.1546 reaches the margins: 9 × 2.1546 ≈ 19.39
        ' points on each side.
        _nfact = 76 / 100
        ' The form is never shown; its Graphics exists only for MeasureString, and millimetre page
        ' units set the scale of every measured width.
        _ObjG = _objDummyForm.CreateGraphics()
        _ObjG.PageUnit = GraphicsUnit.Millimeter

        _nfact = 2.1546
        ' The space count left by a row's last column is still in _Spc when the next row starts,
        ' and the top of the row loop reads it.
        Dim _Spc As Integer

        Try
            _objPocakaj.Show()
            _objPocakaj._sNaslov = "IZVOZ V WORD"
            _objPocakaj._Spremeni("1")

            ' The extension is always appended. A locked existing file makes Delete throw, which
            ' the IOException handler reports.
            _sOutputFileName = _sOutputFileName + ".doc"
            Dim _objFI As New FileInfo(_sOutputFileName)
            If _objFI.Exists Then _objFI.Delete()

            _objWordDokumenat.PageSetup.RightMargin = 9 * _nfact
            _objWordDokumenat.PageSetup.LeftMargin = 9 * _nfact
            _objWordDokumenat.PageSetup.TopMargin = 9 * _nfact
            _objWordDokumenat.PageSetup.BottomMargin = 9 * _nfact

            ' objRange starts collapsed at 0 and is the insertion cursor for the whole document.
            objRange = _objWordDokumenat.Range(0, 0)
            _objWordDokumenat.Range().Delete()

            Dim _nKoliko As Integer

            For Each _objDR In _objDT.Rows
                ' This string holds as many spaces as the previous row's final padding. Its
                ' measured width is subtracted only when a D column follows an L column.
                _oldaSpremenljivkaDodatniStolpci = Microsoft.VisualBasic.Space(_Spc)
                _Spc = 0
                _sBesednaMIN = ""
                _sDodatniStolpci = ""
                _nKoliko = _objDR("maxcol")
                For _Col = 1 To _nKoliko
                    _Spc = 0
                    ' fontcN is split on ";" as name;size;bold;italic;underline. With fewer than
                    ' three parts, no font is applied and no padding is computed; a missing italic
                    ' or underline part counts as not set.
                    _aDescription = Split(_objDR("fontc" & _Col).ToString, ";")
                    ' This takes the previous column's text, which is empty for column 1.
                    _sBesednaMIN = _sDodatniStolpci
                    _sDodatniStolpci = _objDR("col" & _Col).ToString
                    _bPrvic = False
                    _Spc = 0
                    If _sDodatniStolpci <> "/LINE/" Then
                        If UBound(_aDescription) > 1 Then
                            _oFontStyle = Drawing.FontStyle.Regular
                            ' The measuring font converts the parts to Boolean, but Word bold is
                            ' set only when part 2 is exactly "True". Italic and underline affect
                            ' measuring only.
                            If _aDescription(2) Then _oFontStyle = _oFontStyle Or FontStyle.Bold
                            If UBound(_aDescription) > 2 AndAlso _aDescription(3) Then _oFontStyle = _oFontStyle Or FontStyle.Italic
                            If UBound(_aDescription) > 3 AndAlso _aDescription(4) Then _oFontStyle = _oFontStyle Or FontStyle.Underline
                            _objFont = New Font(_aDescription(0), CSng(_aDescription(1)), _oFontStyle)

                            ' For a D column, spaces go before the text so that its right end
                            ' reaches cxcN. All widths are compared directly against cxc
                            ' differences.
                            If _objDR("PORC" & _Col).ToString = "D" Then
                                OriginalSize = _VEnotahStrani(_ObjG, _ObjG.MeasureString(" ", _objFont))
                                _nVelBesedila = OriginalSize.Width
                                OriginalSize = _VEnotahStrani(_ObjG, _ObjG.MeasureString(_sDodatniStolpci, _objFont))
                                _oMinLenght = _VEnotahStrani(_ObjG, _ObjG.MeasureString(_sBesednaMIN, _objFont))
                                _oSizeFDodatniStolpci = _VEnotahStrani(_ObjG, _ObjG.MeasureString(_oldaSpremenljivkaDodatniStolpci, _objFont))
                                If _Col > 1 Then
                                    If _objDR("PORC" & _Col - 1).ToString = "L" Then
                                        ' After an L column, the gap runs from the L text's start
                                        ' to this column's end. Example: cxc 60 and 20, texts 15
                                        ' and 10, no old spaces, space width 2 gives
                                        ' (60-20-15-10)/2+0.5 = 8.
                                        If OriginalSize.Width < _objDR("cxc" & _Col) - _objDR("cxc" & _Col - 1) - _oMinLenght.Width - _oSizeFDodatniStolpci.Width Then
                                            _Spc = (_objDR("cxc" & _Col) - _objDR("cxc" & _Col - 1) - OriginalSize.Width - _oMinLenght.Width - _oSizeFDodatniStolpci.Width) / _nVelBesedila + 0.5
                                        End If
                                    ElseIf _objDR("PORC" & _Col - 1).ToString = "D" Then
                                        ' A preceding D column already ends at its own cxc, so
                                        ' only this text's width is taken off the gap.
                                        If _objDR("cxc" & _Col) - _objDR("cxc" & _Col - 1) > OriginalSize.Width Then
                                            _Spc = (_objDR("cxc" & _Col) - _objDR("cxc" & _Col - 1) - OriginalSize.Width) / _nVelBesedila + 0.5
                                        End If
                                    End If
                                Else
                                    ' A first column pads from zero. There is no +0.5 here, so the
                                    ' count is simply rounded to the nearest whole number.
                                    If OriginalSize.Width < _objDR("cxc" & _Col) Then
                                        _Spc = (_objDR("cxc" & _Col) - OriginalSize.Width) / _nVelBesedila
                                    End If
                                End If
                            ElseIf _objDR("PORC" & _Col).ToString = "L" Then
                                ' An L column pads after its text only when the next column is
                                ' also L. Example: cxc 10 and 40, text 12, space 2 gives
                                ' (40-10-12)/2+0.5 = 9.5, which becomes 10 on Integer conversion.
                                ' An L followed by a D gets its gap from the D column instead.
                                If _Col + 1 <= _objDR("maxcol") Then
                                    If _objDR("PORC" & _Col + 1).ToString = "L" Then
                                        OriginalSize = _VEnotahStrani(_ObjG, _ObjG.MeasureString(" ", _objFont))
                                        _nVelBesedila = OriginalSize.Width
                                        OriginalSize = _VEnotahStrani(_ObjG, _ObjG.MeasureString(_sDodatniStolpci, _objFont))
                                        If _objDR("cxc" & _Col + 1) - _objDR("cxc" & _Col) > OriginalSize.Width Then
                                            _Spc = (_objDR("cxc" & _Col + 1) - _objDR("cxc" & _Col) - OriginalSize.Width) / _nVelBesedila + 0.5
                                        End If
                                        If _Spc < 0 Then _Spc = 0
                                    End If
                                End If
                            End If
                            _objFont = Nothing
                        End If
                    Else
                        ' "/LINE/" becomes a row of underscores from cxcN to currentx2. Example:
                        ' span 30 with an underscore width of 0.6 gives 50 characters. The
                        ' underscores are measured at Arial 3 but written at Arial 5.
                        _bPrvic = True
                        _oFontStyle = Drawing.FontStyle.Regular
                        _objFont = New Font("Arial", 3, _oFontStyle)
                        OriginalSize = _VEnotahStrani(_ObjG, _ObjG.MeasureString("_", _objFont))
                        _nVelBesedila = OriginalSize.Width
                        _sDodatniStolpci = ""
                        Dim _Koliko As Integer
                        _Koliko = (_objDR("currentx2") - _objDR("cxc" & _Col)) / _nVelBesedila
                        For _Col2 = 1 To _Koliko
                            _sDodatniStolpci += "_"
                        Next

                    End If

                    ' _Spc is zero for "/LINE/" and for fontc descriptions with fewer than three
                    ' parts, so neither gets padding.
                    If _Spc <> 0 And _objDR("PORC" & _Col).ToString = "D" Then
                        objRange.InsertBefore(Microsoft.VisualBasic.Space(_Spc))
                        If UBound(_aDescription) > 1 Then
                            objRange.Font.Name = _aDescription(0)
                            objRange.Font.Size = _aDescription(1)
                            If _aDescription(2) = "True" Then
                                objRange.Font.Bold = True
                            Else
                                objRange.Font.Bold = False
                            End If
                        End If
                        ' Collapsing to the range end makes the next insert follow this one.
                        ' Without it, the next text would go in front and take on this font.
                        objRange.SetRange(objRange.End, objRange.End)
                    End If
                    ' Column text is written between the leading D padding and the trailing L
                    ' padding.
                    If _sDodatniStolpci <> "" Then
                        objRange.InsertBefore(_sDodatniStolpci)
                        If Not _bPrvic Then

                            If UBound(_aDescription) > 1 Then
                                objRange.Font.Name = _aDescription(0)
                                objRange.Font.Size = _aDescription(1)
                                If _aDescription(2) = "True" Then
                                    objRange.Font.Bold = True
                                Else
                                    objRange.Font.Bold = False
                                End If
                            End If
                        Else
                            objRange.Font.Name = "Arial"
                            objRange.Font.Size = 5
                            objRange.Font.Bold = 0
                        End If
                        objRange.SetRange(objRange.End, objRange.End)
                    End If

                    ' Trailing spaces for an L column carry the column's font, so their width
                    ' matches the measurement.
                    If _Spc <> 0 And _objDR("PORC" & _Col).ToString = "L" Then

                        objRange.InsertBefore(Microsoft.VisualBasic.Space(_Spc))
                        If UBound(_aDescription) > 1 Then
                            objRange.Font.Name = _aDescription(0)
                            objRange.Font.Size = _aDescription(1)
                            If _aDescription(2) = "True" Then
                                objRange.Font.Bold = True
                            Else
                                objRange.Font.Bold = False
                            End If
                        End If

                        objRange.SetRange(objRange.End, objRange.End)
                    End If
                Next

                ' Every row, even one with maxcol 0, ends with its own paragraph mark.
                objRange.InsertParagraphAfter()
                objRange.SetRange(objRange.End, objRange.End)

            Next

            ' The document is saved before the COM reference is released. Release happens only on
            ' the success path.
            _objWordDokumenat.SaveAs(_sOutputFileName)
            If System.Runtime.InteropServices.Marshal.IsComObject(_objWordDokumenat) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_objWordDokumenat)

            ' The file is opened through the shell with whichever program is associated with .doc.
            Dim _objProcess As New System.Diagnostics.Process
            _objProcess.StartInfo.FileName = _sOutputFileName
            _objProcess.Start()
            _objProcess.Dispose()
            _objProcess = Nothing

        Catch objIOEx As IO.IOException
            ' Any IOException gets this message naming the file, whichever step raised it.
            _MojMsg("Datoteko " & _sOutputFileName & " imaš odprto! Zapri datoteko in ponovno exportiraj podatke v EXCEL!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        Catch objEx As Exception
            ' Other errors are logged and not rethrown, so the caller cannot tell that the export
            ' failed.
            _HisLog(objEx.Message & "/" & objEx.ToString, False)
        Finally
            ' The wait form is closed on every path, including both error paths.
            _objWordDokumenat = Nothing
            _objPocakaj.Close()
            _objPocakaj.Dispose()
            _objPocakaj = Nothing
        End Try
    End Sub

    Sub _IzvozExcelxx(ByVal _sOutputFileName As String, Optional ByVal _objDataTable As DataTable = Nothing, Optional ByVal _sImeTabQery As String = "",
                       Optional ByVal _nFontFaktor As Single = 0.76, Optional ByVal _sImeDICa As String = "", Optional ByVal _objPogForm As Form = Nothing)
        Exit Sub
    End Sub

End Module
