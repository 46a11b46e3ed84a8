' Exports a prepared DataTable, or the result of a named table or query, to an Excel workbook
' through COM automation, then opens the saved file. Each DataTable row becomes the worksheet row
' with the same index. ColN columns give the text for Excel column N, and the Font columns after
' them style that cell. The page, MAXHEIGHT and column-112 marker values drive page breaks, row
' heights and header skipping. Thread culture switches between the user's culture and en-us around
' cell writes and is restored in Finally. Per-user NASTAVITVE rows and OFFICE2007 flags choose the
' page setup, the saved format and which program opens the result.
Imports System.Globalization
Imports System.Threading

Partial Module Exporti_KNJ

    ''' <summary>
    ''' _sOutputFileName is a path without an extension; ".xls" or ".xlsx" is appended. Any
    ''' exception is logged through _HisLog and not rethrown, so the caller gets no signal that the
    ''' export failed.
    ''' </summary>
    Public Sub _IzvozExcel(ByVal _sOutputFileName As String,
                           Optional ByVal _objDataTable As System.Data.DataTable = Nothing,
                           Optional ByVal _sImeTabQery As String = "",
                           Optional ByVal _nFontFaktor As Single = 0.76,
                           Optional ByVal _sImeDICa As String = "",
                           Optional ByVal _objPogForm As Form = Nothing,
                           Optional ByVal _bLezeciList As Boolean = False,
                           Optional ByVal _bBrezHeaderja As Boolean = False)

        Dim nRow As Integer

        Dim objExcelApp As Microsoft.Office.Interop.Excel.Application
        Dim objExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Dim objExcelWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim objExcelRange As Microsoft.Office.Interop.Excel.Range
        Dim nCol, nCol3, nColRep As Integer
        Dim sBBB As String
        Dim dKol1 As Decimal = 0

        Dim Ar() As String

        Dim objPocakaj As New Pocakaj
        Dim sngFaktor As Single
        Dim oCultureInfo As System.Globalization.CultureInfo =
                System.Threading.Thread.CurrentThread.CurrentCulture
        Dim nVOPEN As DialogResult = DialogResult.No
        Dim s1 As String
        Dim b1 As Boolean

        Dim nCasZ As TimeSpan
        Dim nCasK As TimeSpan
        Dim bOffice97 As Boolean = True

        nCasZ = Date.Now.TimeOfDay

        Try
            ' Reads this user's OFFICE97 row from NASTAVITVE. Single quotes in _gsUporabnik are
            ' doubled so the SQL literal stays closed.
            Using objBase As New HDABase("P", 120)
                objBase._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OFFICE97' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                objBase._FillDataReader()
                If objBase._objDataReader.HasRows Then
                    objBase._objDataReader.Read()
                    If objBase._objDataReader.Item("VREDNOST") = 1 Then
                        bOffice97 = True
                    End If
                End If
            End Using
            ' Repeats until _IsFileOpen no longer reports the .xls path as open. The user can only
            ' continue by choosing Retry.
            Do While True
                If _IsFileOpen(_sOutputFileName & ".xls") Then
                    nVOPEN = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"),
                                         "Opozorilo",
                                         MessageBoxButtons.AbortRetryIgnore,
                                         MessageBoxIcon.Question,
                                         MessageBoxDefaultButton.Button2, "", "")
                    If nVOPEN = DialogResult.Retry Then
                    Else
                        ' Abort and Ignore both leave before Excel is started. The Finally block
                        ' still closes the wait form.
                        Exit Sub
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' The old file is deleted so the later save writes a fresh file. Both extensions are
            ' cleared whichever format ends up being saved.
            Dim fiddd97 As System.IO.FileInfo = New System.IO.FileInfo(_sOutputFileName & ".xls")
            If fiddd97.Exists Then
                fiddd97.Delete()
            End If
            Do While True
                If _IsFileOpen(_sOutputFileName & ".xlsx") Then
                    nVOPEN = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"),
                                         "Opozorilo",
                                         MessageBoxButtons.AbortRetryIgnore,
                                         MessageBoxIcon.Question,
                                         MessageBoxDefaultButton.Button2, "", "")
                    If nVOPEN = DialogResult.Retry Then
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Do
                End If
            Loop

            Dim fiddd As System.IO.FileInfo = New System.IO.FileInfo(_sOutputFileName & ".xlsx")
            If fiddd.Exists Then
                fiddd.Delete()
            End If


            ' objPocakaj is shown for the whole export and is later fed each row's page value.
            ' Finally closes it on every path.
            objPocakaj.Show()
            objPocakaj._sNaslov = "IZVOZ V EXCEL"
            objPocakaj._Spremeni("1")

            ' nVOPEN is reused here. Yes makes the row loop apply fontc1 and Font column styling;
            ' No, the default button, writes plain values only.
            nVOPEN = _MojMsg(_Prevedi("Želiš oblikovati izvoz v excel?"),
                             "Opozorilo!",
                             MessageBoxButtons.YesNo,
                             MessageBoxIcon.Question,
                             MessageBoxDefaultButton.Button2, "", "")

            ' Excel automation runs under en-us. Calls into Excel under another thread culture can
            ' fail or misread values. oCultureInfo keeps the user's culture so it can be restored.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-us")

            ' Starts a new hidden Excel instance, late bound. With DisplayAlerts off, Excel's
            ' prompts are suppressed during the save.
            objExcelApp = CreateObject("Excel.Application")
            objExcelApp.Visible = False
            objExcelApp.ScreenUpdating = False
            objExcelApp.DisplayAlerts = False
            objExcelWorkbook = objExcelApp.Workbooks.Add()
            objExcelWorksheet = objExcelWorkbook.ActiveSheet


            ' Page setup runs only when the global OFFICE2007 flag is false. It sets 0.2 inch side
            ' margins, 0.3 inch top and bottom margins, and zero header and footer margins.
            If Not _VARGLOB("OFFICE2007", "L", Nothing, False) Then
                With objExcelWorksheet.PageSetup
                    .LeftMargin = objExcelApp.InchesToPoints(0.2)
                    .RightMargin = objExcelApp.InchesToPoints(0.2)
                    .TopMargin = objExcelApp.InchesToPoints(0.3)
                    .BottomMargin = objExcelApp.InchesToPoints(0.3)

                    .HeaderMargin = objExcelApp.InchesToPoints(0.0)
                    .FooterMargin = objExcelApp.InchesToPoints(0.0)
                    If _bLezeciList Then
                        .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
                    Else
                        .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlPortrait
                    End If

                    .Draft = False
                    ' A4 is forced only when the user-level OFFICE2007 setting is false as well.
                    If Not _VARGLOB("OFFICE2007", "L", Nothing, False) And Not CBool(_VARUserNast("OFFICE2007", "L")) Then
                        .PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperA4
                    End If

                End With
            End If


            sngFaktor = 0.9
            sngFaktor = 1

            nColRep = 0
            If Not _objDataTable Is Nothing Then
                ' nRow has not been assigned yet, so it is 0 and the range is row "1:1".
                objExcelRange = objExcelWorksheet.Range(nRow + 1 & ":" & nRow + 1)
                objExcelRange.ColumnWidth = sngFaktor * objExcelRange.ColumnWidth

                ' A DataTable row always lands on worksheet row nRow + 1. A skipped header row
                ' therefore leaves an empty worksheet row rather than shifting later rows up.
                For nRow = 0 To _objDataTable.Rows.Count - 1
                    ' The marker sits in column index 112. "HEADER1" and "HEADERN" are skipped on
                    ' any page; another "HEADER..." value is skipped only when page is greater
                    ' than 1, so "HEADER2" on page 1 is kept. Skipping happens only when
                    ' _bBrezHeaderja is set.
                    If _objDataTable.Rows(nRow).Item(112).ToString.ToUpper = "HEADER1" Or _objDataTable.Rows(nRow).Item(112).ToString.ToUpper = "HEADERN" Or (_Left(_objDataTable.Rows(nRow).Item(112).ToString.ToUpper, 6) = "HEADER" And _objDataTable.Rows(nRow).Item("page").ToString > 1) Then
                        If _bBrezHeaderja Then
                            Continue For
                        End If
                    End If
                    objExcelRange = objExcelWorksheet.Range(nRow + 1 & ":" & nRow + 1)
                    If nRow - 1 >= 0 Then
                        ' A page change between consecutive DataTable rows puts a horizontal page
                        ' break above the current worksheet row.
                        If _objDataTable.Rows(nRow)("page") <> _objDataTable.Rows(nRow - 1)("page") Then
                            objExcelWorksheet.HPageBreaks.Add(objExcelRange)
                        End If
                    End If
                    ' MAXHEIGHTCRLF, when present and non-zero, takes precedence over MAXHEIGHT.
                    ' For example, a MAXHEIGHT of 10 gives a RowHeight of 28.35.
                    If JeNul(_objDataTable.Rows(nRow)("MAXHEIGHTCRLF"), 0) = 0 Then
                        objExcelRange.RowHeight = _objDataTable.Rows(nRow)("MAXHEIGHT") * 2.835
                    Else
                        objExcelRange.RowHeight = _objDataTable.Rows(nRow)("MAXHEIGHTCRLF") * 2.835
                    End If


                    If nVOPEN = Windows.Forms.DialogResult.Yes Then
                        ' fontc1 holds "name;size" and sets the font of the whole worksheet row
                        ' before individual cells are styled.
                        If _objDataTable.Rows(nRow).Item("fontc1").ToString <> "" Then
                            Ar = Split(_objDataTable.Rows(nRow).Item("fontc1").ToString, ";")
                            objExcelRange.Font.Name = Ar(0)
                            objExcelRange.Font.Size = CSng(Ar(1))
                        End If
                    End If

                    objPocakaj._Spremeni(_objDataTable.Rows(nRow).Item("PAGE").ToString)

                    nCol = 0
                    ' The index is advanced by hand rather than with For, so that an empty ColN
                    ' cell can jump ahead past its companion columns.
                    Do Until nCol > _objDataTable.Columns.Count - 1

                        ' Any column name containing "Col" is a text column, except "MaxCol". Font
                        ' columns go to the Else branch further down.
                        If _objDataTable.Columns.Item(nCol).ColumnName.Contains("Col") And _objDataTable.Columns.Item(nCol).ColumnName <> "MaxCol" Then
                            If _objDataTable.Rows(nRow).Item(nCol).ToString = "" Then
                                ' An empty ColN skips the next three columns too: nCol moves from
                                ' k to k + 4, and GoTo A1 bypasses the normal +1. The layout must
                                ' therefore keep each ColN and its three companions in consecutive
                                ' positions.
                                nCol = nCol + 4
                                GoTo A1
                            End If

                            ' "Col7" becomes 7, the Excel column number. nColRep keeps this value
                            ' while the Font columns after it are processed.
                            nColRep = Replace(_objDataTable.Columns.Item(nCol).ColumnName, "Col", "")
                            ' An image cell reads "/SLIKA/;filename", and the second field is the
                            ' file name used under the current directory.
                            If Left(_objDataTable.Rows(nRow).Item(nCol).ToString.ToUpper, 7) = "/SLIKA/" Then
                                ' Any file already at that path is removed before the image from
                                ' _VrniSlikoFromLogotipi is saved there and read back.
                                If System.IO.File.Exists(FileSystem.CurDir.ToString & "\" & Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")(1)) Then
                                    System.IO.File.Delete(FileSystem.CurDir.ToString & "\" & Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")(1))
                                End If
                                Dim objImage As System.Drawing.Image = _VrniSlikoFromLogotipi(Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")(1), False)
                                objImage.Save(FileSystem.CurDir.ToString & "\" & Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")(1))
                                Dim objBMP As Bitmap = CType(System.Drawing.Image.FromFile(FileSystem.CurDir.ToString & "\" & Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")(1)), Bitmap)

                                objExcelWorksheet.Cells(nRow + 1, nColRep).select()

                                ' The image is shrunk by a factor of 3.3, so a 330 x 165 image is
                                ' pasted at 100 x 50.
                                Dim objBMAsXLS As New Bitmap(CInt(objImage.Width / 3.3), CInt(objImage.Height / 3.3))

                                Using g As Graphics = Graphics.FromImage(objBMAsXLS)
                                    g.DrawImage(objBMP, New Rectangle(0, 0, objBMAsXLS.Width, objBMAsXLS.Height), 0, 0, objBMP.Width, objBMP.Height, GraphicsUnit.Pixel)

                                End Using
                                objBMP.Dispose()

                                ' The scaled bitmap replaces the clipboard contents. Paste drops
                                ' it at the cell selected above.
                                Clipboard.SetDataObject(objBMAsXLS)

                                objExcelWorksheet.Paste()


                                objImage.Dispose()
                                objImage = Nothing
                            ElseIf _objDataTable.Rows(nRow).Item(nCol).ToString <> "/LINE/" And _objDataTable.Rows(nRow).Item(nCol).ToString <> "/DLINE/" Then

                                ' Text cells: line breaks are flattened to spaces, and wrapping is
                                ' turned off so the row keeps the height set from MAXHEIGHT.
                                objExcelWorksheet.Cells(nRow + 1, nColRep).WrapText = False
                                sBBB = Replace(_objDataTable.Rows(nRow).Item(nCol).ToString, vbCrLf, " ")
                                sBBB = Trim(sBBB)
                                '16/05/2013 file conversion error statistika
                                sBBB = Replace(sBBB, "ß", "")

                                ' IsDate has to run under the user's culture, so a date written in
                                ' their format is recognised. en-us is set again straight after.
                                Thread.CurrentThread.CurrentCulture = oCultureInfo
                                b1 = False
                                ' Only text with separators at positions 3 and 6 counts as a date
                                ' candidate, such as "05.11.2023" or "05/11/23".
                                If (Mid(sBBB, 3, 1) = "." And Mid(sBBB, 6, 1) = ".") Or (Mid(sBBB, 3, 1) = "/" And Mid(sBBB, 6, 1) = "/") Then
                                    If IsDate(sBBB) Then
                                        b1 = True
                                    End If
                                End If
                                Thread.CurrentThread.CurrentCulture = New CultureInfo("en-us")

                                ' This applies only when the user's culture uses a decimal comma
                                ' and the text is not a date. Dots and commas are swapped, so
                                ' "1.234,56" becomes "1,234.56" and Excel reads it as an en-us
                                ' number.
                                If Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "." And oCultureInfo.NumberFormat.CurrencyDecimalSeparator = "," And b1 = False Then
                                    If IsNumeric(Replace(sBBB, ".", "")) Then
                                        ' "Ł" is a temporary placeholder, so the comma and dot
                                        ' swap does not merge the two characters.
                                        sBBB = Replace(sBBB, ",", "Ł")
                                        sBBB = Replace(sBBB, ".", ",")
                                        sBBB = Replace(sBBB, "Ł", ".")
                                    End If
                                End If
                                objExcelWorksheet.Cells(nRow + 1, nColRep).Value = sBBB

                                ' For a date, day and month are exchanged: "05.11.2023" becomes
                                ' "11.05.2023". The formula then receives "11/05/2023", which
                                ' en-us reads as month/day, and the dd/mm/yy format displays it as
                                ' 05/11/23.
                                If ((Mid(sBBB, 3, 1) = "." And Mid(sBBB, 6, 1) = ".") Or (Mid(sBBB, 3, 1) = "/" And Mid(sBBB, 6, 1) = "/")) And b1 Then
                                    objExcelWorksheet.Cells(nRow + 1, nColRep).Value = Trim(objExcelWorksheet.Cells(nRow + 1, nColRep).Value)
                                    s1 = Mid(objExcelWorksheet.Cells(nRow + 1, nColRep).Value, 4, 2) _
                                         & "." & Mid(objExcelWorksheet.Cells(nRow + 1, nColRep).Value, 1, 2) _
                                         & "." & Mid(objExcelWorksheet.Cells(nRow + 1, nColRep).Value, 7)

                                    objExcelWorksheet.Cells(nRow + 1, nColRep).Value = s1
                                    objExcelWorksheet.Cells(nRow + 1, nColRep).NumberFormat = "dd/mm/yy;@"

                                    objExcelWorksheet.Cells(nRow + 1, nColRep).FormulaR1C1 = Replace(s1, ".", "/")

                                ElseIf IsNumeric(Replace(_objDataTable.Rows(nRow).Item(nCol).ToString, ".", "")) And (InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ".") > 0 Or InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ",") > 0) Then
                                    ' InStr returns 0 when the character is absent. For "1234.5",
                                    ' comma 0 < dot 5, so this branch counts 1 decimal place. For
                                    ' "1234,56", the Else branch counts 7 - 5 = 2.
                                    If InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ",") < InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ".") Then
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).Value = Replace(objExcelWorksheet.Cells(nRow + 1, nColRep).Value, ".", ",")

                                        nCol3 = Len(_objDataTable.Rows(nRow).Item(nCol).ToString) - InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ".")
                                    Else
                                        nCol3 = Len(_objDataTable.Rows(nRow).Item(nCol).ToString) - InStr(_objDataTable.Rows(nRow).Item(nCol).ToString, ",")
                                    End If

                                    If nCol3 <> Len(_objDataTable.Rows(nRow).Item(nCol).ToString) Then
                                        ' Two decimals give "###,###,##0.00". The zero string caps
                                        ' the decimals at nine.
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).NumberFormat = "###,###,##0." & Right("000000000", nCol3)
                                    End If

                                End If
                            Else
                                If Mid(_objDataTable.Rows(nRow).Item(nCol).ToString.ToUpper, 1, 18) = "/EANKODADOKUMENTA/" Then
                                ElseIf _objDataTable.Rows(nRow).Item(nCol).ToString = "/LINE/" Or _objDataTable.Rows(nRow).Item(nCol).ToString = "/DLINE/" Then
                                    ' A /LINE/ or /DLINE/ cell turns the whole row into a
                                    ' 0.25-high rule. /LINE/ gives a thin continuous bottom
                                    ' border, and /DLINE/ gives a thick double one.
                                    objExcelRange = objExcelWorksheet.Range(nRow + 1 & ":" & nRow + 1)
                                    objExcelRange.RowHeight = 0.25
                                    With objExcelRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                                        If _objDataTable.Rows(nRow).Item(nCol).ToString = "/DLINE/" Then
                                            .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble
                                            .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick
                                        Else
                                            .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                                            .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
                                        End If
                                    End With
                                End If
                            End If

                        Else
                            ' A Font cell holds "name;size;bold;italic;underline[;back;fore]" and
                            ' styles the cell of the most recently processed ColN. Each property
                            ' is written only when it differs from the cell's current value.
                            If _objDataTable.Columns.Item(nCol).ColumnName.Contains("Font") Then
                                If _objDataTable.Rows(nRow).Item(nCol).ToString <> "" And nVOPEN = Windows.Forms.DialogResult.Yes Then
                                    Ar = Split(_objDataTable.Rows(nRow).Item(nCol).ToString, ";")
                                    If objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Size <> CSng(Ar(1)) Then
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Size = CSng(Ar(1))
                                    End If

                                    If objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Bold <> CBool(Ar(2)) Then
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Bold = CBool(Ar(2))
                                    End If

                                    If objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Italic <> CBool(Ar(3)) Then
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Italic = CBool(Ar(3))
                                    End If

                                    If objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Underline <> CBool(Ar(4)) Then
                                        objExcelWorksheet.Cells(nRow + 1, nColRep).Font.Underline = CBool(Ar(4))
                                    End If
                                    Dim BgColor As System.Drawing.Color = System.Drawing.Color.White
                                    Dim ForColor As System.Drawing.Color = System.Drawing.Color.Black


                                    If UBound(Ar) > 4 Then
                                        BgColor = System.Drawing.ColorTranslator.FromWin32(CInt(Ar(5)))
                                    End If
                                    If UBound(Ar) > 5 Then
                                        ForColor = System.Drawing.ColorTranslator.FromWin32(CInt(Ar(6)))
                                    End If
                                End If
                            End If
                        End If
                        nCol = nCol + 1
' A1 sits after the +1 increment, so the jump from an empty ColN lands exactly on nCol + 4.
A1:
                    Loop
                Next nRow
            Else
                ' Without a DataTable, a non-empty _sImeTabQery is copied with SELECT INTO, using
                ' _sOutputFileName as the target table name. _gsXLS holds
                ' _gsPotDoIzpisov\_sOutputFileName only while that statement runs.
                If _sImeTabQery <> "" Then
                    _gsXLS = _gsPotDoIzpisov & "\" & _sOutputFileName

                    Using objBase As New HDABase("E", 120)
                        objBase._sSQL = "select * into " & _sOutputFileName & " from " & _sImeTabQery
                        objBase._ExecuteStoredProcedure()
                    End Using

                    _gsXLS = Nothing
                End If
            End If
            If _bLezeciList Then
            End If

            ' Either OFFICE2007 flag saves as .xlsx. Otherwise, bOffice97 saves as .xls in Excel 8
            ' format, and the remaining case closes the workbook with its changes saved.
            If _VARGLOB("OFFICE2007", "L", Nothing, False) Or _VARUserNast("OFFICE2007", "L") Then
                objExcelWorkbook.SaveAs(_sOutputFileName & ".xlsx")
            Else
                If bOffice97 Then
                    objExcelApp.ActiveWorkbook.SaveAs(_sOutputFileName & ".xls", Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                Else
                    objExcelWorkbook.Close(True)
                End If
            End If
            ' _sOutputFileName is replaced with the workbook's full path, and that is the file
            ' opened below.
            _sOutputFileName = objExcelWorkbook.FullName

            objExcelWorkbook = Nothing
            objExcelWorksheet = Nothing
            Thread.CurrentThread.CurrentCulture = oCultureInfo
            objExcelApp = Nothing
            Dim bOpenOffice As Boolean = False
            ' A NASTAVITVE row OPENOFFICE = 1 for this user hands the file to _OdpriOpenOffice
            ' instead of starting it directly.
            Using objBase As New HDABase("P", 120)
                objBase._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                objBase._FillDataReader()
                If objBase._objDataReader.HasRows Then
                    objBase._objDataReader.Read()
                    If objBase._objDataReader.Item("VREDNOST") = 1 Then
                        bOpenOffice = True
                    End If
                End If
            End Using
            ' Exit Sub inside Try still runs the Finally block, so culture and the wait form are
            ' restored on this path too.
            If bOpenOffice Then
                _OdpriOpenOffice(_sOutputFileName)
                Exit Sub

            End If

            Dim p As System.Diagnostics.Process
            ' Every EXCEL process without a main window title is killed. This includes the hidden
            ' instance started above and any other windowless Excel process on the machine.
            For Each p In System.Diagnostics.Process.GetProcessesByName("EXCEL")
                If p.MainWindowTitle = "" Then
                    p.Kill()
                End If
            Next
            objExcelApp = Nothing

            nCasK = Date.Now.TimeOfDay
            Dim MyProc As System.Diagnostics.Process =
                           New System.Diagnostics.Process()

            ' The saved file is started by its path, so the program associated with its extension
            ' opens it.
            MyProc.StartInfo.FileName = _sOutputFileName
            MyProc.Start()


            MyProc.Dispose()
            MyProc = Nothing

        Catch ex As Exception
            ' The full exception text and stack trace go to _HisLog. Execution then continues into
            ' Finally with no rethrow.
            _HisLog(ex.Message & " / " & ex.ToString() & " StackTrace: " & ex.StackTrace.ToString, False)
        Finally
            ' Restoring the culture here covers every exit, including early Exit Sub and
            ' exceptions raised while en-us was active.
            Thread.CurrentThread.CurrentCulture = oCultureInfo
            If objExcelApp IsNot Nothing Then
                Try
                    ' Quit may fail if the instance has already been killed above, so any error
                    ' from it is swallowed.
                    objExcelApp.Quit()
                Catch
                End Try
            End If
            objExcelApp = Nothing
            objExcelWorkbook = Nothing
            objExcelRange = Nothing
            objExcelWorksheet = Nothing
            objPocakaj.Close()
            objPocakaj.Dispose()
            objPocakaj = Nothing
        End Try
    End Sub


End Module
