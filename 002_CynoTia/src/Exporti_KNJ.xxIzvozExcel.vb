' Exports the rows of a prepared DataTable into a new Excel workbook through COM automation, saves
' it as an .xls file under the given base name and then opens it with the shell. The main routine
' first clears any old .xls and .xlsx of that name and asks whether to apply formatting. It then
' walks each table row, turning columns whose names contain Col into cell values, pictures or
' border lines, and columns whose names contain Font into font settings. Row height, page breaks
' and row font come from the MAXHEIGHT, MAXHEIGHTCRLF, page and fontc1 columns. The thread culture
' is switched to en-us around the Excel work and restored in Finally, and the process id read from
' Excel's window lets the routine end just that Excel instance after saving.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.VisualBasic
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports Microsoft.Office.Interop.Excel
Imports PdfSharp.Fonts
Imports CynoTia.HDataGridViewDoubleBuffer


Partial Module Exporti_KNJ

    ''' <summary>
    ''' Win32 call that writes the id of the process owning a window into lpdwProcessId; here it
    ''' ties the COM Excel instance to its EXCEL process.
    ''' </summary>
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>The process id behind Excel's window; 0 where user32 is missing (Mono), so no process matches it.</summary>
    Private Function _ExcelPid(ByVal objExcelApp As Object) As Integer
        Dim nPid As Integer = 0
        Try
            ' Excel's late-bound Hwnd property is its main window handle; any failure, including a
            ' handle that cannot convert to Integer, is swallowed so the caller still gets a
            ' number.
            GetWindowThreadProcessId(New IntPtr(CInt(objExcelApp.Hwnd)), nPid)
        Catch
        End Try
        Return nPid
    End Function

    ''' <summary>
    ''' _sOutputFileName is a path without extension, and both .xls and .xlsx are appended to it.
    ''' With a DataTable the sheet is built cell by cell; without one but with _sImeTabQery, a
    ''' select into statement runs instead. _bLezeciList picks landscape over portrait.
    ''' </summary>
    Public Sub _xxIzvozExcel(ByVal _sOutputFileName As String, _
                           Optional ByVal _objDataTable As System.Data.DataTable = Nothing, _
                           Optional ByVal _sImeTabQery As String = "", _
                           Optional ByVal _nFontFaktor As Single = 0.76, _
                           Optional ByVal _sImeDICa As String = "", _
                           Optional ByVal _objPogForm As Form = Nothing, _
                           Optional ByVal _bLezeciList As Boolean = False)

        Dim nRows As Integer, nCols As Integer, i As Integer, j As Integer, k As Integer, n As Integer, nCol As Integer, Row As Integer, Col As Integer, sFileName As String, nVrstic As Integer, nStrani As Integer, aIzvorna As String()
        Dim nStg1 As Integer, nStg2 As Integer, nStg3 As Integer, nStg4 As Integer, nStg5 As Integer, nStg6 As Integer, nVsot As Integer, nSirina As Integer, sBesedilo As String, sBesedilo1 As String, sBesedilo2 As String, ExcelBorder As Microsoft.Office.Interop.Excel.Border, sBack As String
        Dim drZaGlavo As DataRow
        Dim aZnaki As String(), nIndex As Integer, nZac() As Integer, sWork As String, nMaks As Integer, nDel As Integer
        Dim nOb As Object
        Dim aStolpci() As String, aFonti() As String
        Dim sDat As Decimal, aZnaki1 As String(), sDatum As String
        Dim nFaktorD, nFaktorS As Single, sProc As String
        Dim nCas1 As TimeSpan = DateTime.Now.TimeOfDay, nCas2 As TimeSpan, sApp As String
        ' The wait window is shown during the export, its text is set to each row's page value,
        ' and it is closed in Finally.
        Dim objPoc As New Pocakaj
        Dim nFaktor0 As Single
        ' ci keeps the caller's culture; every switch to en-us below is undone from this value,
        ' including in Finally.
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim npaper As Integer = 0
        Dim mCmb As DialogResult = DialogResult.No
        Dim bIsDate As Boolean
        Dim sCell As String
        Dim objExcelApp As Microsoft.Office.Interop.Excel.Application
        Dim mObjectBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim oRange As Microsoft.Office.Interop.Excel.Range
        ' The kill loop compares against this id, and while it is 0 no EXCEL process matches.
        Dim nExcelPid As Integer = 0

        Try
            ' Loops while the target file is locked: Retry checks again, and any other answer
            ' leaves the Try so nothing is exported, though Finally still runs.
            While _IsFileOpen(_sOutputFileName & ".xls")
                mCmb = _MojMsg("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!", "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If mCmb = DialogResult.Retry Then
                Else
                    Exit Try
                End If
            End While
            ' Old output is deleted so SaveAs never meets an existing file; both extensions are
            ' cleared even though only .xls is written.
            Dim fi As New FileInfo(_sOutputFileName & ".xls")
            If fi.Exists Then
                fi.Delete()
            End If
            While _IsFileOpen(_sOutputFileName & ".xlsx")
                mCmb = _MojMsg("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!", "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If mCmb = DialogResult.Retry Then
                Else
                    Exit Try
                End If
            End While
            Dim fi1 As New FileInfo(_sOutputFileName & ".xlsx")
            If fi1.Exists Then
                fi1.Delete()
            End If
            objPoc.Show()
            objPoc._sNaslov = "IZVOZ V EXCEL"
            objPoc._Spremeni("1")

            ' The answer stays in mCmb; only Yes applies the fontc1 and Font column settings, and
            ' all content is written either way.
            mCmb = _MojMsg("Želiš oblikovati izvoz v excel?", "Opozorilo!", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")

            ' Excel is driven under en-us, so strings passed to it are read with a dot as decimal
            ' separator and month-first dates.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
            objExcelApp = CreateObject("Excel.Application")
            ' The pid is taken right after creation so the final cleanup can end this instance and
            ' leave other Excel windows alone.
            nExcelPid = _ExcelPid(objExcelApp)
            objExcelApp.Visible = False
            objExcelApp.ScreenUpdating = False
            ' Hidden, without redraw and without prompts, so SaveAs proceeds without asking the
            ' user.
            objExcelApp.DisplayAlerts = False
            mObjectBook = objExcelApp.Workbooks.Add
            objSheet = CType(mObjectBook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            With objSheet.PageSetup
                ' Margins are given in inches and converted to points by Excel; header and footer
                ' margins are zero.
                .LeftMargin = objExcelApp.InchesToPoints(0.2)
                .RightMargin = objExcelApp.InchesToPoints(0.2)
                .TopMargin = objExcelApp.InchesToPoints(0.3)
                .BottomMargin = objExcelApp.InchesToPoints(0.3)
                .HeaderMargin = objExcelApp.InchesToPoints(0)
                .FooterMargin = objExcelApp.InchesToPoints(0)
                If _bLezeciList Then
                    .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
                Else
                    .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlPortrait
                End If
                .Draft = False
                .PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperA4
            End With

            nFaktor0 = 1.0
            Dim nFaktor As Single = 0.9
            nFaktor = 1.0
            k = 0

            If Not _objDataTable Is Nothing Then

                ' poraèunaj širino stolpca 
                oRange = objSheet.Range(j + 1 & ":" & j + 1)

                oRange.ColumnWidth = nFaktor * oRange.ColumnWidth

                ' ******************************************************************************************
                ' **** KONÈA PRIPRAVA VSAKEGA STOLPCA
                ' ******************************************************************************************
                For j = 0 To _objDataTable.Rows.Count - 1

                    oRange = objSheet.Range(j + 1 & ":" & j + 1)

                    ' A page break goes above row j + 1 whenever its page value differs from the
                    ' previous row's, so the first row never gets one.
                    If (j - 1 >= 0) Then
                        If (_objDataTable.Rows(j).Item("page") <> _objDataTable.Rows(j - 1).Item("page")) Then
                            objSheet.HPageBreaks.Add(oRange)
                        End If
                    End If

                    ' 2.835 is points per millimetre, so the heights are taken as millimetres: a
                    ' MAXHEIGHT of 10 gives a row 28.35 points high. A MAXHEIGHTCRLF other than 0
                    ' takes precedence over MAXHEIGHT.
                    If mDic.JeNul(_objDataTable.Rows(j).Item("MAXHEIGHTCRLF"), 0) = 0 Then
                        oRange.RowHeight = _objDataTable.Rows(j).Item("MAXHEIGHT") * 2.835
                    Else
                        oRange.RowHeight = _objDataTable.Rows(j).Item("MAXHEIGHTCRLF") * 2.835
                    End If
                    If mCmb = DialogResult.Yes Then
                        ' fontc1 holds semicolon-separated values; only the first (font name) and
                        ' second (size) are applied, to the whole row.
                        If _objDataTable.Rows(j).Item("fontc1").ToString <> "" Then
                            aIzvorna = Split(_objDataTable.Rows(j).Item("fontc1").ToString, ";")
                            oRange.Font.Name = aIzvorna(0)
                            oRange.Font.Size = CSng(aIzvorna(1))
                        End If
                    End If

                    objPoc._Spremeni(_objDataTable.Rows(j).Item("PAGE").ToString)
                    ' ZA POSAMEZEN STOLPEC
                    i = 0
' Jumping here re-tests the loop with the current i, so the skip below advances i without the
' usual + 1.
nekrucek:
                    While i <= _objDataTable.Columns.Count - 1
                        ' PREVERI AKO STOLPEC IMA IME 'COL'
                        If _objDataTable.Columns(i).ColumnName.Contains("Col") = True And _objDataTable.Columns(i).ColumnName <> "MaxCol" Then
                            ' PREVERI AKO JE NOTRI KAJ
                            If _objDataTable.Rows(j).Item(i).ToString = "" Then
                                ' An empty content value advances i by four, so the three columns
                                ' after it are skipped as well; an empty column at index 10
                                ' continues at index 14.
                                i = i + 4
                                GoTo nekrucek
                            End If

                            ' DOLOÈI INDEX KOLONE
                            k = Replace(_objDataTable.Columns(i).ColumnName, "Col", "")


                            ' preveri èe je v kolonu slika
                            If Left(_objDataTable.Rows(j).Item(i).ToString.ToUpper, 7) = "/SLIKA/" Then
                                ' A previous temporary file of that name is removed so Save writes
                                ' a fresh copy.
                                If File.Exists(_gsPotDoIzpisov & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1)) Then
                                    File.Delete(_gsPotDoIzpisov & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                End If
                                Dim bms As System.Drawing.Image
                                bms = _VrniSlikoFromLogotipi(Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1), False)
                                bms.Save(_gsPotDoIzpisov & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                ' The saved file is reloaded and redrawn onto a new bitmap of the
                                ' source size; that copy goes to the clipboard and is pasted at
                                ' the selected cell, so the picture's top-left corner sits on
                                ' column k of this row.
                                Dim bm As Bitmap = Bitmap.FromFile(_gsPotDoIzpisov & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                objSheet.Cells(j + 1, k).select()
                                Dim img As Bitmap = New Bitmap(bms.Width, bms.Height)
                                Using g As Graphics = Graphics.FromImage(img)
                                    g.DrawImage(bm, New System.Drawing.Rectangle(0, 0, img.Width, img.Height), _
                                    0, 0, bm.Width, bm.Height, System.Drawing.GraphicsUnit.Pixel)
                                End Using
                                bm.Dispose()
                                Clipboard.SetDataObject(img)
                                objSheet.Paste()
                                bms.Dispose()
                                bms = Nothing
                            Else
                                ' NI SLIKA
                                If _objDataTable.Rows(j).Item(i).ToString = "/LINE/" Or _objDataTable.Rows(j).Item(i).ToString = "/DLINE/" Then
                                    oRange = objSheet.Range(j + 1 & ":" & j + 1)
                                    oRange.RowHeight = 0.25
                                    ExcelBorder = oRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                                    If _objDataTable.Rows(j).Item(i).ToString = "/DLINE/" Then
                                        ExcelBorder.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble
                                        ExcelBorder.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick
                                    Else
                                        ExcelBorder.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                                        ExcelBorder.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
                                    End If
                                    ExcelBorder = Nothing
                                Else
                                    ' For text, line breaks become spaces, and the value is
                                    ' trimmed and ß is removed before its type is detected.
                                    objSheet.Cells(j + 1, k).WrapText = False
                                    sBesedilo = Replace(_objDataTable.Rows(j).Item(i).ToString, vbCrLf, " ")
                                    sBesedilo = Trim(sBesedilo)
                                    sBesedilo = Replace(sBesedilo, "ß", "")
                                    ' Dates are detected under the caller's culture: the text
                                    ' needs separators at positions 3 and 6, as in dd.mm.yy or
                                    ' dd/mm/yyyy, and IsDate must accept it there.
                                    System.Threading.Thread.CurrentThread.CurrentCulture = ci
                                    bIsDate = False
                                    If (Mid(sBesedilo, 3, 1) = "." And Mid(sBesedilo, 6, 1) = ".") Or _
                                        (Mid(sBesedilo, 3, 1) = "/" And Mid(sBesedilo, 6, 1) = "/") Then
                                        If IsDate(sBesedilo) Then
                                            bIsDate = True
                                        End If
                                    End If
                                    System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
                                    ' Only when the caller's culture uses a comma decimal are
                                    ' non-date numbers rewritten, swapping commas and dots through
                                    ' the placeholder Ł: 1.234,56 becomes 1,234.56, which en-us
                                    ' reads as 1234.56.
                                    If System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "." And ci.NumberFormat.CurrencyDecimalSeparator = "," Then
                                        If Not bIsDate Then
                                            If IsNumeric(Replace(sBesedilo, ".", "")) Then
                                                sBesedilo = Replace(sBesedilo, ",", "Ł")
                                                sBesedilo = Replace(sBesedilo, ".", ",")
                                                sBesedilo = Replace(sBesedilo, "Ł", ".")
                                            End If
                                        End If
                                    End If
                                    ' The text is written first; the date and number branches
                                    ' below then adjust the same cell.
                                    objSheet.Cells(j + 1, k).Value = sBesedilo
                                    If ((Mid(sBesedilo, 3, 1) = "." And Mid(sBesedilo, 6, 1) = ".") Or _
                                        (Mid(sBesedilo, 3, 1) = "/" And Mid(sBesedilo, 6, 1) = "/")) And bIsDate Then

                                        objSheet.Cells(j + 1, k).Value = Trim(objSheet.Cells(j + 1, k).Value)
                                        ' This swaps the first two fields so en-us reads them as
                                        ' month/day. For example "05.03.24" becomes "03.05.24",
                                        ' written as 03/05/24, which is 5 March. Everything after
                                        ' the second separator is kept as the year.
                                        sDatum = Mid(objSheet.Cells(j + 1, k).Value, 4, 2) & "." & Mid(objSheet.Cells(j + 1, k).Value, 1, 2) & "." & Mid(objSheet.Cells(j + 1, k).Value, 7)
                                        objSheet.Cells(j + 1, k).Value = sDatum
                                        ' dd/mm/yy shows the day first again, and FormulaR1C1 with
                                        ' slashes lets Excel store a date: from 03.05.24 it writes
                                        ' 03/05/24, which displays as 05/03/24.
                                        objSheet.Cells(j + 1, k).NumberFormat = "dd/mm/yy;@"
                                        objSheet.Cells(j + 1, k).FormulaR1C1 = Replace(sDatum, ".", "/")
                                    Else
                                        ' Numbers containing a dot or comma get a fixed-decimals
                                        ' format, counted from the original table value rather
                                        ' than the rewritten text. The decimals follow whichever
                                        ' separator comes later: for 1.234,56 the comma is at 6
                                        ' and the dot at 2, so nDel = 8 - 6 = 2. When the comma
                                        ' comes first, dots in the cell value are turned into
                                        ' commas and the digits after the dot are counted.
                                        If IsNumeric(Replace(_objDataTable.Rows(j).Item(i).ToString, ".", "")) And (InStr(_objDataTable.Rows(j).Item(i).ToString, ".") > 0 Or InStr(_objDataTable.Rows(j).Item(i).ToString, ",") > 0) Then
                                            If InStr(_objDataTable.Rows(j).Item(i).ToString, ",") < InStr(_objDataTable.Rows(j).Item(i).ToString, ".") Then
                                                objSheet.Cells(j + 1, k).Value = Replace(objSheet.Cells(j + 1, k).Value, ".", ",")
                                                nDel = Len(_objDataTable.Rows(j).Item(i).ToString) - InStr(_objDataTable.Rows(j).Item(i).ToString, ".")
                                            Else
                                                nDel = Len(_objDataTable.Rows(j).Item(i).ToString) - InStr(_objDataTable.Rows(j).Item(i).ToString, ",")
                                            End If
                                            If nDel <> Len(_objDataTable.Rows(j).Item(i).ToString) Then
                                                ' Right of nine zeros gives nDel zeros, so two
                                                ' decimals yield ###,###,##0.00, and more than nine
                                                ' decimals still yield nine.
                                                objSheet.Cells(j + 1, k).NumberFormat = "###,###,##0." & Right("000000000", nDel)
                                            End If
                                        End If

                                    End If


                                End If
                            End If
                        Else
                            ' A Font column styles column k as left by the last Col column that
                            ' set it in this row, and only when formatting was chosen. Its value
                            ' reads name;size;bold;italic;underline, the name part is not used
                            ' here, and each property is written only when it differs.
                            If _objDataTable.Columns(i).ColumnName.Contains("Font") Then
                                If _objDataTable.Rows(j).Item(i).ToString <> "" And mCmb = DialogResult.Yes Then
                                    aIzvorna = Split(_objDataTable.Rows(j).Item(i).ToString, ";")
                                    If objSheet.Cells(j + 1, k).Font.Size <> CSng(aIzvorna(1)) Then
                                        objSheet.Cells(j + 1, k).Font.Size = CSng(aIzvorna(1))
                                    End If
                                    If objSheet.Cells(j + 1, k).Font.Bold <> CBool(aIzvorna(2)) Then
                                        objSheet.Cells(j + 1, k).Font.Bold = CBool(aIzvorna(2))
                                    End If
                                    If objSheet.Cells(j + 1, k).Font.Italic <> CBool(aIzvorna(3)) Then
                                        objSheet.Cells(j + 1, k).Font.Italic = CBool(aIzvorna(3))
                                    End If
                                    If objSheet.Cells(j + 1, k).Font.Underline <> CBool(aIzvorna(4)) Then
                                        objSheet.Cells(j + 1, k).Font.Underline = CBool(aIzvorna(4))
                                    End If
                                End If
                            End If
                        End If

                        i = i + 1
                    End While


                Next


            Else
                ' Without a table, a select into statement copies the named table or query into a
                ' new object named after the output file, and the workbook itself stays empty.
                ' _gsXLS holds the full target path only while that statement runs.
                If _sImeTabQery <> "" Then
                    _gsXLS = _gsPotDoIzpisov & "\" & _sOutputFileName
                    Using objHDA As New HDABase("E", 120)
                        objHDA._sSQL = "select * into " & _sOutputFileName & " from " & _sImeTabQery
                        objHDA._ExecuteStoredProcedure()
                    End Using
                    _gsXLS = Nothing
                End If
            End If


            If _bLezeciList Then

            End If

            ' The active sheet is renamed TABELA and the workbook is saved in the Excel 97-2003
            ' format as .xls.
            mObjectBook.ActiveSheet.name = "TABELA"
            mObjectBook.Sheets("TABELA").select()
            mObjectBook.SaveAs(_sOutputFileName & ".xls", Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)

            ' FullName gives the path Excel actually saved to, and that path is what gets opened
            ' at the end.
            _sOutputFileName = mObjectBook.FullName

            mObjectBook.Close()
            mObjectBook = Nothing
            objSheet = Nothing
            objExcelApp = Nothing

            System.Threading.Thread.CurrentThread.CurrentCulture = ci


            Dim myProcess As Process
            ' This ends only the EXCEL process started above.
            For Each myProcess In Process.GetProcessesByName("EXCEL")
                If myProcess.Id = nExcelPid Then
                    myProcess.Kill()
                End If
            Next

            nCas2 = DateTime.Now.TimeOfDay


            ' run the prog. and NOT wait (for it to exit before carrying on)
            Dim mP As New Process
            ' Starting the workbook path lets the shell open it with its associated program, and
            ' the Process object is disposed at once without waiting.
            mP.StartInfo.FileName = _sOutputFileName
            mP.Start()
            mP.Dispose()
            mP = Nothing


        Catch ex As Exception
            ' Any failure is logged rather than shown, and the export stops at that point.
            _HisLog(ex.Message & " / " & ex.ToString, False)
        Finally
            ' On every path, including Exit Try and exceptions, the culture is restored. Quit runs
            ' only when the normal path has not already released objExcelApp, and its errors are
            ' ignored.
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
            If Not objExcelApp Is Nothing Then
                Try
                    objExcelApp.Quit()
                Catch
                End Try
            End If
            objExcelApp = Nothing
            mObjectBook = Nothing
            oRange = Nothing
            objSheet = Nothing
            objPoc.Close()
            objPoc.Dispose()
            objPoc = Nothing
        End Try

    End Sub



End Module
