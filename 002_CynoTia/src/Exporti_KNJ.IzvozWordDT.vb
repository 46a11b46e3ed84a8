' Writes output documents in two ways. The RTF helpers append absolutely positioned text frames
' and horizontal line drawing objects to a StreamWriter, which the caller owns and keeps open.
' They turn fonts and colors into \fN and \cfN or \cbpatN indices, which refer to font and color
' table entries the RTF header must define. _IzvozWordDT builds a landscape Word document through
' Office interop, with a bold title and a table filled from a bound DataGridView, then saves it
' and opens it in a WebBrowser. Failures are logged through _HisLog; the Word export also shows a
' message and always closes its wait form.
Imports System.IO
Partial Module Exporti_KNJ
    '------------------------------------------------------------------------
    ' [REV11] DODAL _TekstRtf - pomocni podprogram za risanje teksta
    '------------------------------------------------------------------------
    Private Sub _TekstRtf(ByRef _objFileStrem As StreamWriter, _
                           ByVal _sRtext As String, _
                           ByVal _nRcurrentx As Decimal, _
                           ByVal _nRcurrenty As Decimal, _
                           ByVal _objFont As Font, _
                           ByVal _nRheight As Decimal, _
                           ByVal _nRwidth As Decimal, _
                           ByVal Rbackcolor As Color, _
                           ByVal Rforecolor As Color, _
                           ByVal Ralignment As String, _
                           ByVal xokvir As String)
        Try
            ' Text that trims to empty writes nothing at all, not even an empty frame.
            If Trim(JeNul(_sRtext, "")) <> "" Then
                Dim RTFfontname As String
                Dim RTFbold As String
                Dim RTFitalic As String
                Dim RTFunderline As String
                Dim RTFforeground As String
                Dim RTFbackground As String
                Dim RTFfontsize As String
                Dim RTFposy As String
                Dim RTFalignment As String
                Dim niz() As String

                ' The font name is compared case-insensitively: Arial gives f1, Courier New gives
                ' f2, and Times New Roman and every other font fall back to f0.
                If UCase(_objFont.Name) = "TIMES NEW ROMAN" Then
                    RTFfontname = "f0"
                ElseIf UCase(_objFont.Name) = "ARIAL" Then
                    RTFfontname = "f1"
                ElseIf UCase(_objFont.Name) = "COURIER NEW" Then
                    RTFfontname = "f2"
                Else
                    RTFfontname = "f0"
                End If

                ' Each style control word is added only when the font has that style; otherwise an
                ' empty string keeps the run plain after \plain resets character formatting.
                RTFbold = IIf(_objFont.Bold = True, "\b", "")
                RTFitalic = IIf(_objFont.Italic = True, "\i", "")
                RTFunderline = IIf(_objFont.Underline = True, "\ul", "")

                ' Unlisted colors fall back to index 1 for the text and index 8 for the
                ' background, as decided in _VrniBarvoRTF.
                RTFforeground = "\cf" & _VrniBarvoRTF(Rforecolor, "F")
                RTFbackground = "\cbpat" & _VrniBarvoRTF(Rbackcolor, "B")

                ' RTF font sizes are in half-points, and Int truncates, so 10.5 pt gives \fs21 and
                ' 10.3 pt gives \fs20; the trailing space ends the control word.
                RTFfontsize = "\fs" & Int(_objFont.Size * 2) & " "

                ' [REV34][ROMANIJA] Popravil RTFposy in posx
                '-------------------------------------------------
                RTFposy = "\posy" & _myRound(_nRcurrenty, 0)

                ' [REV11] Dodal za RTF alignment
                '------------------------------------------------------------------------------------
                If UCase(Ralignment) = "D" Then
                    ' "D" gives right justification and "C" gives centered; any other value,
                    ' including empty, gives left.
                    RTFalignment = "\qr"
                ElseIf UCase(Ralignment) = "C" Then
                    RTFalignment = "\qc"
                Else
                    RTFalignment = "\ql"
                End If

                ' [REV12]
                niz = Split(_RtfTekst(_sRtext), vbCr)
                ' Each piece of the converted text split on vbCr becomes one paragraph, with ß
                ' turned into a space in every piece.
                niz(0) = Replace(niz(0), "ß", " ")
                ' Only the first paragraph opens the frame with \pard, page-relative \pvpg\phpg
                ' and the width, height, y and x rounded to whole units, so a width of 2000.4
                ' becomes \absw2000.
                _objFileStrem.WriteLine("\par\pard\pvpg\phpg\nowrap" & "\absw" & _myRound(_nRwidth, 0) & "\absh" & _myRound(_nRheight, 0) & RTFposy & "\posx" & _myRound(_nRcurrentx, 0) & _
                                        "\plain\" & RTFfontname & RTFfontsize & RTFforeground & RTFbackground & RTFbold & RTFitalic & RTFunderline & RTFalignment & " " & niz(0))
                ' Later paragraphs use \par without \pard, so they keep the frame properties and
                ' only repeat the character formatting that \plain clears.
                For n = 1 To UBound(niz)
                    niz(n) = Replace(niz(n), "ß", " ")
                    _objFileStrem.WriteLine("\par" & "\plain\" & RTFfontname & RTFfontsize & RTFforeground & RTFbackground & RTFbold & RTFitalic & RTFunderline & RTFalignment & " " & niz(n))
                Next
            End If

        Catch ex As Exception
            ' Errors are only logged and not rethrown, so the caller keeps writing to the stream.
            _HisLog(ex.Message & "/" & ex.ToString, False)

        Finally

        End Try
    End Sub
    '------------------------------------------------------------------------
    ' [REV11] DODAL _CrtaRtf - pomocni podprogram za risanje vodoravne črte od cx1,cy1 do cx2
    '------------------------------------------------------------------------
    Private Sub _CrtaRtf(ByRef _objFileStrem As StreamWriter, _
                           ByVal cx1 As Decimal, _
                           ByVal cy1 As Decimal, _
                           ByVal cx2 As Decimal, _
                           ByVal cy2 As Decimal, _
                           ByVal stcrte As Decimal)
        ' The line is drawn from (0,0) to (Int(cx2)-Int(cx1), 0), placed at x Int(cx1) and y cy1
        ' rounded. Subtraction binds tighter than &, so cx1=100.7 and cx2=500.2 give \dpptx400 and
        ' \dpxsize401. The line is solid black with width 15.
        _objFileStrem.WriteLine("{\lang1024 {\*\do\dobxpage\dobypage\dpline\dpptx0\dppty0" _
                              & "\dpptx" & (Int(cx2)) - Int(cx1) _
                              & "\dppty0" _
                              & "\dpx" & Int(cx1) _
                              & "\dpy" & _myRound(cy1, 0) _
                              & "\dpxsize" & (Int(cx2) - Int(cx1)) + 1 _
                              & "\dpysize0" _
            & "\dplinesolid\dplinecor0\dplinecog0\dplinecob0\dplinew15}}")
    End Sub
    '------------------------------------------------------------------------
    ' [REV12] Za RTF export - vrne barvo
    '------------------------------------------------------------------------
    Public Function _VrniBarvoRTF(ByVal _objBarva As Color, ByVal FORB As String)
        ' Only the eight named colors map to indices 1 to 8. Color equality also compares
        ' known-color state, so Color.FromArgb(255,0,0) does not match Color.Red and takes the
        ' fallback.
        If _objBarva = Color.Black Then
            _VrniBarvoRTF = 1
        ElseIf _objBarva = Color.Red Then
            _VrniBarvoRTF = 6
        ElseIf _objBarva = Color.Green Then
            _VrniBarvoRTF = 4
        ElseIf _objBarva = Color.Yellow Then
            _VrniBarvoRTF = 7
        ElseIf _objBarva = Color.Blue Then
            _VrniBarvoRTF = 2
        ElseIf _objBarva = Color.Magenta Then
            _VrniBarvoRTF = 5
        ElseIf _objBarva = Color.Cyan Then
            _VrniBarvoRTF = 3
        ElseIf _objBarva = Color.White Then
            _VrniBarvoRTF = 8
        Else
            ' FORB "B", in any case, gives white 8 for backgrounds; anything else gives black 1.
            If UCase(FORB) = "B" Then
                _VrniBarvoRTF = 8 ' Bela barva ozadja je defaultna
            Else
                _VrniBarvoRTF = 1 ' Črna defaultna
            End If
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    ' Sub: _IzvozWordDT 
    '----------------------------------------------------------------------------------------------------
    ' 
    ' Description: 
    '   Prenese vsebino DataGridView v WORD dokument (landscape)
    ' Parameters: 
    '   _sOutputFileName - naziv dokumenta
    '   _sOpis           - opis ki se zapiše v header 
    '   _objDGV          - data grid view
    Public Sub _IzvozWordDT(ByVal _sOutputFileName As String, _
                            ByVal _sOpis As String, _
                            Optional ByVal _objDGV As DataGridView = Nothing)

        Dim _objDOC As Microsoft.Office.Interop.Word.Document = New Microsoft.Office.Interop.Word.DocumentClass
        Dim i As Integer
        Dim j As Integer
        Dim objRange As Microsoft.Office.Interop.Word.Range
        Dim objPocakaj As Pocakaj = New Pocakaj

        Try
            ' The wait form is shown before any work, and Finally closes it on every path.
            objPocakaj.Show()
            objPocakaj._sNaslov = "IZVOZ V WORD"
            objPocakaj._Spremeni("1")

            'obrišem datoteko
            '----------------
            Dim file As FileInfo
            ' An existing output file is deleted first; if it is locked, the IOException reaches
            ' the first Catch and the user is told to close the file.
            file = New FileInfo(_sOutputFileName)
            If file.Exists Then
                file.Delete()
            End If

            ' Landscape
            '------------------------
            _objDOC.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientLandscape


            Dim objRangeopis As Microsoft.Office.Interop.Word.Range
            With _objDOC
                ' The range is taken collapsed at the start before the whole content is deleted,
                ' so the title is inserted into an empty document.
                objRangeopis = .Range(0, 0)
                With .Range()
                    .Delete()
                End With
            End With

            ' Vrinem samo vsebino data grid view-ja:
            objRangeopis.InsertBefore(_sOpis)
            ' InsertBefore has widened the range to hold the title, so the Arial 16 bold applies
            ' to the title only; -1 is True for Word.
            objRangeopis.Font.Name = "Arial"
            objRangeopis.Font.Size = 16
            objRangeopis.Font.Bold = -1

            ' Two paragraphs follow the title, and the range is then collapsed to its end so the
            ' table goes after them.
            objRangeopis.InsertParagraphAfter()
            objRangeopis.InsertParagraphAfter()
            objRangeopis.SetRange(objRangeopis.End, objRangeopis.End)

            ' _objDGV is required even though it is Optional; Nothing ends in the logged
            ' exception. The header takes table row 1 and grid row i goes to table row i+1, so
            ' one extra row is added when the grid has no skipped new-row placeholder.
            _objDOC.Tables.Add(objRangeopis, _objDGV.RowCount + If(_objDGV.NewRowIndex < 0, 1, 0), _objDGV.ColumnCount)

            'define the table object
            Dim objTable As Microsoft.Office.Interop.Word.Table
            ' Tables(1) is the table just added, because the document was emptied first.
            objTable = _objDOC.Tables(1)

            'define font characteristics of the table
            '-------------
            objTable.Range.Font.Size = 9
            objTable.Range.Font.Name = "Arial"

            ' misli se premaknem na začetek tabele
            objRangeopis.SetRange(objTable.Range.Start, objTable.Range.Start)

            ' Izvoz headra
            '-------------
            For j = 1 To _objDGV.ColumnCount
                ' The header row shows each column's Name, not its HeaderText, in bold.
                objRange = objTable.Cell(1, j).Range
                objRange.Font.Bold = -1
                objRange.Text = _objDGV.Columns(j - 1).Name
                objRangeopis.SetRange(objTable.Range.Start, objTable.Range.Start)
            Next


            'Loop for inserting the data
            '--------------
            For i = 1 To _objDGV.RowCount
                ' The new-row placeholder is skipped; as the grid's last row, it leaves every
                ' earlier grid row i in table row i+1.
                If Not _objDGV.Rows(i - 1).IsNewRow Then
                    For j = 1 To _objDGV.ColumnCount
                        ' The bound item is indexed late-bound by column position, so the grid's
                        ' column order must match the fields of each bound item.
                        objRange = objTable.Cell(i + 1, j).Range
                        ' Prenesem samo tekst v celice
                        '-----------
                        objRange.Text = _objDGV.Rows(i - 1).DataBoundItem(j - 1).ToString()
                        ' Formatiranje celice
                        '-------------------
                        If _objDGV.Rows(i - 1).DataBoundItem(j - 1).GetType().Name <> "String" Then
                            ' Format cells
                            objRange.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            If _objDGV.Columns(j - 1).DefaultCellStyle.Format <> "" Then
                                ' Non-string values are right-aligned. When the column format
                                ' contains "#" and the value is not empty, the value is
                                ' reformatted with as many decimals as the format has characters
                                ' after its first ".": "#,##0.00" has length 8 and "." at 6,
                                ' giving 2 decimals, and "#,##0" gives 0.
                                If (InStr(_objDGV.Columns(j - 1).DefaultCellStyle.Format, "#") <> 0 And _objDGV.Rows(i - 1).DataBoundItem(j - 1).ToString <> "") Then
                                    ' Če je na celici nastavljen format za število, vrednost zapišem formatirano
                                    '--------------------------------------------------------------------------------------------
                                    objRange.Text = FormatNumber(_objDGV.Rows(i - 1).DataBoundItem(j - 1).ToString, If(InStr(_objDGV.Columns(j - 1).DefaultCellStyle.Format.ToString, ".") = 0, 0, Len(_objDGV.Columns(j - 1).DefaultCellStyle.Format.ToString) - InStr(_objDGV.Columns(j - 1).DefaultCellStyle.Format.ToString, ".")))
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' SaveAs gets no format argument, and the saved file is then opened through a new
            ' WebBrowser control.
            _objDOC.SaveAs(_sOutputFileName)
            Dim myWebBrowser = New WebBrowser()
            myWebBrowser.Navigate(_sOutputFileName)


        Catch ex As IOException
            ' An IOException, such as a locked file at delete or save, only shows a message and is
            ' not logged.
            _MojMsg("Datoteko " & _sOutputFileName & " imaš odprto! Zapri datoteko in ponovno exportiraj podatke v EXCEL!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        Catch ex As Exception
            ' Every other failure, including a missing grid or a value FormatNumber can't convert,
            ' is logged and then shown to the user.
            _HisLog(ex.Message & "/" & ex.ToString, False)
            _MojMsg("Napaka pri izvozu v WORD: " & ex.Message, "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        Finally

            ' Finally runs on success and on every failure, so the wait form is always closed and
            ' disposed.
            _objDOC = Nothing

            objPocakaj.Close()
            objPocakaj.Dispose()
            objPocakaj = Nothing

        End Try

    End Sub

End Module
