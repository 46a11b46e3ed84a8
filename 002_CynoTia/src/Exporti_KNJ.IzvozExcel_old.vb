' Exports rows of a prepared DataTable to a new Excel workbook through COM automation, or, when
' only a table or query name is given, runs a SELECT INTO against the database. The table's "ColN"
' columns give the text for Excel column N, and each is followed by companion columns, including
' "Font" columns, that format the cell just written. "page", "MAXHEIGHT", "MAXHEIGHTCRLF" and
' "fontc1" columns control page breaks, row heights and row fonts. The thread culture is switched
' to en-us while Excel is driven and restored in Finally, so date and decimal text is rewritten to
' suit that culture. The finished file is saved, Excel is closed, and the file is opened.
Imports System.IO
Imports vb = Microsoft.VisualBasic
Imports System.Threading
Imports System.Globalization


Imports Microsoft.Office.Interop.Excel
Imports JPD = JPackage.Document
Imports System.Data.OleDb
Imports BarcodeWriterX
Imports System.Drawing.Printing

Partial Module Exporti_KNJ


#Region "Izvozi"

    ''' <summary>
    ''' Only _sOutputFileName is required; if both _objDataTable and _sImeTabQery are empty, an
    ''' empty sheet named TABELA is still saved and opened. _nFontFaktor, _sImeDICa and _objPogForm
    ''' are not read in the body.
    ''' </summary>
    Public Sub _IzvozExcel_old(ByVal _sOutputFileName As String, Optional ByVal _objDataTable As System.Data.DataTable = Nothing, Optional ByVal _sImeTabQery As String = "", Optional ByVal _nFontFaktor As Single = 0.76, Optional ByVal _sImeDICa As String = "", Optional ByVal _objPogForm As Form = Nothing)

        Dim xlRange As Microsoft.Office.Interop.Excel.Range
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objExcel As Microsoft.Office.Interop.Excel.Application
        Dim xlRow As Integer
        Dim xlCol As Integer
        Dim stCol As Integer
        Dim sStr As String
        Dim _MojPoz As Decimal = 0
        Dim stevec As Integer
        Dim Rez() As String
        Dim _objPogOkno As New Pocakaj
        Dim nFontWidth As Single
        ' The caller's culture is captured here so it can be briefly restored for date checks and
        ' always restored in Finally.
        Dim oCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim _odgovor As DialogResult = System.Windows.Forms.DialogResult.No
        Dim _sDIC As String
        Dim _BolecDat As Boolean
        Dim cas1 As TimeSpan = System.DateTime.Now.TimeOfDay
        Dim cas2 As TimeSpan


        Try

            ' Any existing .xls or .xlsx output must be closed before it is deleted. Retry checks
            ' again and any other answer leaves the Sub without exporting.
            Do While _IsFileOpen(_sOutputFileName & ".xls") = True
                _odgovor = mDic._MojMsg("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!", "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _odgovor = System.Windows.Forms.DialogResult.Retry Then Continue Do
                Exit Sub
            Loop
            Dim ff As New System.IO.FileInfo(_sOutputFileName & ".xls")
            If ff.Exists Then ff.Delete()

            Do While _IsFileOpen(_sOutputFileName & ".xlsx") = True
                _odgovor = mDic._MojMsg("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!", "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _odgovor = System.Windows.Forms.DialogResult.Retry Then Continue Do
                Exit Sub
            Loop
            Dim ffx As New System.IO.FileInfo(_sOutputFileName & ".xlsx")
            If ffx.Exists Then ffx.Delete()

            ' The wait window is shown before Excel starts, and its caption text is then updated
            ' with each row's page value.
            _objPogOkno.Show()
            _objPogOkno._sNaslov = "IZVOZ V EXCEL"
            _objPogOkno._Spremeni("1")
            ' Only a Yes here lets the "fontc1" and "Font" columns change fonts; otherwise the
            ' cells keep Excel's default font.
            _odgovor = mDic._MojMsg("Želiš oblikovati izvoz v excel?", "Opozorilo!", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
            ' Late-bound creation starts a hidden Excel instance, which the Finally block quits
            ' even when an error occurs.
            objExcel = CreateObject("Excel.Application")
            objExcel.Visible = False
            xlWorkBook = objExcel.Workbooks.Add
            xlWorkSheet = xlWorkBook.ActiveSheet


            'naredi nastavitve printerja
            With xlWorkSheet.PageSetup
                'leftMargin
                .LeftMargin = objExcel.InchesToPoints(0.2)
                'rightMargin
                .RightMargin = objExcel.InchesToPoints(0.2)
                'topMargin
                .TopMargin = objExcel.InchesToPoints(0.3)
                'bottomMargin
                .BottomMargin = objExcel.InchesToPoints(0.3)
                'headerMargin
                .HeaderMargin = objExcel.InchesToPoints(0.0)
                'footerMargin
                .FooterMargin = objExcel.InchesToPoints(0.0)
                'Tip orientacije inizvoza: ležeča/pokončna
                .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlPortrait
                .Draft = False

                'Den pasors kojega se izvaža
                .PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperA4
            End With

            nFontWidth = 0.9 ' Font 10
            nFontWidth = 1 ' Font 10
            stCol = 0
            If Not _objDataTable Is Nothing Then

                ' xlRow is still 0 here, so this range is sheet row 1, and its column width is
                ' scaled by nFontWidth before the row loop.
                xlRange = xlWorkSheet.Range(xlRow + 1 & ":" & xlRow + 1, System.Reflection.Missing.Value)

                xlRange.ColumnWidth = nFontWidth * xlRange.ColumnWidth
                ' DataTable row i goes to sheet row i+1.
                For xlRow = 0 To _objDataTable.Rows.Count - 1

                    xlRange = xlWorkSheet.Range(xlRow + 1 & ":" & xlRow + 1, System.Reflection.Missing.Value)

                    If xlRow - 1 >= 0 Then
                        ' A horizontal page break is inserted above the row whenever its "page"
                        ' value differs from the previous row's.
                        If _objDataTable.Rows(xlRow).Item("page") <> _objDataTable.Rows(xlRow - 1).Item("page") Then
                            xlWorkSheet.HPageBreaks.Add(Before:=xlRange)
                        End If
                    End If
                    ' A nonzero MAXHEIGHTCRLF takes precedence over MAXHEIGHT; the value is scaled
                    ' by 2.835, so 10 gives a row height of 28.35.
                    If mDic.JeNul(_objDataTable.Rows(xlRow).Item("MAXHEIGHTCRLF"), 0) = 0 Then
                        xlRange.RowHeight = _objDataTable.Rows(xlRow).Item("MAXHEIGHT") * 2.835
                    Else
                        xlRange.RowHeight = _objDataTable.Rows(xlRow).Item("MAXHEIGHTCRLF") * 2.835
                    End If
                    If _odgovor = System.Windows.Forms.DialogResult.Yes Then
                        ' "fontc1" is read as "name;size" and applies to the whole row before any
                        ' cell-level font column.
                        If _objDataTable.Rows(xlRow).Item("fontc1").ToString <> "" Then
                            Rez = Split(_objDataTable.Rows(xlRow).Item("fontc1").ToString, ";")
                            xlRange.Font.Name = Rez(0)
                            xlRange.Font.Size = CSng(Rez(1))
                        End If
                    End If
                    _objPogOkno._Spremeni(_objDataTable.Rows(xlRow).Item("PAGE").ToString)
                    xlCol = 0
                    ' A Do loop is used instead of For so an empty text column can jump ahead by 4
                    ' without the usual increment at the end.
                    Do While xlCol <= _objDataTable.Columns.Count - 1

                        ' "MaxCol" also contains "Col" and is excluded; every other "Col" column
                        ' holds cell text or a /LINE/ or /DLINE/ marker.
                        If _objDataTable.Columns(xlCol).ColumnName.Contains("Col") And _objDataTable.Columns(xlCol).ColumnName <> "MaxCol" Then
                            ' An empty cell skips this column and the next three, so its companion
                            ' columns are not processed.
                            If _objDataTable.Rows(xlRow).Item(xlCol).ToString = "" Then
                                xlCol += 4
                                Continue Do
                            End If

                            ' The number after "Col" is the Excel column; stCol stays set so the
                            ' following "Font" column formats the same cell.
                            stCol = Replace(_objDataTable.Columns(xlCol).ColumnName, "Col", "")
                            If _objDataTable.Rows(xlRow).Item(xlCol).ToString <> "/LINE/" And _objDataTable.Rows(xlRow).Item(xlCol).ToString <> "/DLINE/" Then
                                xlWorkSheet.Cells(xlRow + 1, stCol).WrapText = False
                                _sDIC = Replace(_objDataTable.Rows(xlRow).Item(xlCol).ToString, vbCrLf, " ")
                                _sDIC = Trim(_sDIC)
                                _sDIC = Replace(_sDIC, "ß", "")
                                ' IsDate is evaluated under the caller's culture, and the culture
                                ' is switched back to en-us afterwards.
                                System.Threading.Thread.CurrentThread.CurrentCulture = oCultureInfo
                                _BolecDat = False
                                ' Text counts as a date only when positions 3 and 6 are both "."
                                ' or both "/" and it parses as a date, e.g. "31.12.23".
                                If ((Mid(_sDIC, 3, 1) = "." And Mid(_sDIC, 6, 1) = ".") Or (Mid(_sDIC, 3, 1) = "/" And Mid(_sDIC, 6, 1) = "/")) And IsDate(_sDIC) Then
                                    _BolecDat = True
                                End If
                                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
                                ' With a caller culture that uses a comma decimal, separators are
                                ' swapped through a temporary marker character: "1.234,56" becomes
                                ' "1,234.56".
                                If System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "." And oCultureInfo.NumberFormat.CurrencyDecimalSeparator = "," And _BolecDat = False Then
                                    If IsNumeric(Replace(_sDIC, ".", "")) Then
                                        _sDIC = Replace(_sDIC, ",", "Ł")
                                        _sDIC = Replace(_sDIC, ".", ",")
                                        _sDIC = Replace(_sDIC, "Ł", ".")
                                    End If
                                End If

                                xlWorkSheet.Cells(xlRow + 1, stCol).Value = _sDIC
                                ' Day and month are swapped for the en-us culture: "31.12.23"
                                ' becomes "12.31.23", is written as "12/31/23", and is shown as
                                ' 31/12/23 through the dd/mm/yy format.
                                If ((Mid(_sDIC, 3, 1) = "." And Mid(_sDIC, 6, 1) = ".") Or (Mid(_sDIC, 3, 1) = "/" And Mid(_sDIC, 6, 1) = "/")) And _BolecDat = True Then
                                    xlWorkSheet.Cells(xlRow + 1, stCol).Value = Trim(xlWorkSheet.Cells(xlRow + 1, stCol).Value)
                                    sStr = Mid(xlWorkSheet.Cells(xlRow + 1, stCol).Value, 4, 2) & "." & Mid(xlWorkSheet.Cells(xlRow + 1, stCol).Value, 1, 2) & "." & Mid(xlWorkSheet.Cells(xlRow + 1, stCol).Value, 7)
                                    xlWorkSheet.Cells(xlRow + 1, stCol).Value = sStr
                                    xlWorkSheet.Cells(xlRow + 1, stCol).NumberFormat = "dd/mm/yy;@"
                                    xlWorkSheet.Cells(xlRow + 1, stCol).FormulaR1C1 = Replace(sStr, ".", "/")
                                Else
                                    ' The decimal count is taken from the original table text, not
                                    ' from the rewritten cell value.
                                    If IsNumeric(Replace(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ".", "")) And (InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ".") > 0 Or InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ",") > 0) Then
                                        ' If the dot comes after the comma, or there is no comma,
                                        ' the dot is the decimal mark. For "12.5", the digits
                                        ' after it give stevec = 1.
                                        If InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ",") < InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ".") Then
                                            xlWorkSheet.Cells(xlRow + 1, stCol).Value = Replace(xlWorkSheet.Cells(xlRow + 1, stCol).Value, ".", ",")
                                            ' For "1.234,56", the comma is the decimal mark and
                                            ' stevec = 8 - 6 = 2, which gives the format
                                            ' "###,###,##0.00"; Right caps the zeros at nine.
                                            stevec = Len(_objDataTable.Rows(xlRow).Item(xlCol).ToString) - InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ".")
                                        Else
                                            stevec = Len(_objDataTable.Rows(xlRow).Item(xlCol).ToString) - InStr(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ",")
                                        End If
                                        If Not (stevec = Len(_objDataTable.Rows(xlRow).Item(xlCol).ToString)) Then xlWorkSheet.Cells(xlRow + 1, stCol).NumberFormat = "###,###,##0." & Right("000000000", stevec)
                                    End If
                                End If
                            Else
                                ' A line marker shrinks the row to 0.25 in height and draws only
                                ' its bottom border: double and thick for /DLINE/, continuous and
                                ' thin for /LINE/.
                                If _objDataTable.Rows(xlRow).Item(xlCol).ToString = "/LINE/" Or _objDataTable.Rows(xlRow).Item(xlCol).ToString = "/DLINE/" Then
                                    xlRange = xlWorkSheet.Range(xlRow + 1 & ":" & xlRow + 1, System.Reflection.Missing.Value)
                                    xlRange.RowHeight = 0.25
                                    With xlRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                                        If _objDataTable.Rows(xlRow).Item(xlCol).ToString = "/DLINE/" Then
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
                            ' A "Font" column is read as "name;size;bold;italic;underline" and
                            ' applies its fields at indices 1 to 4 to the cell last written at
                            ' stCol. Each property is set only when it differs from the current
                            ' value.
                            If _objDataTable.Columns(xlCol).ColumnName.Contains("Font") Then
                                If _objDataTable.Rows(xlRow).Item(xlCol).ToString <> "" And _odgovor = System.Windows.Forms.DialogResult.Yes Then
                                    Rez = Split(_objDataTable.Rows(xlRow).Item(xlCol).ToString, ";")
                                    If xlWorkSheet.Cells(xlRow + 1, stCol).Font.Size <> CSng(Rez(1)) Then xlWorkSheet.Cells(xlRow + 1, stCol).Font.Size = CSng(Rez(1))
                                    If xlWorkSheet.Cells(xlRow + 1, stCol).Font.Bold <> CBool(Rez(2)) Then xlWorkSheet.Cells(xlRow + 1, stCol).Font.Bold = CBool(Rez(2))
                                    If xlWorkSheet.Cells(xlRow + 1, stCol).Font.Italic <> CBool(Rez(3)) Then xlWorkSheet.Cells(xlRow + 1, stCol).Font.Italic = CBool(Rez(3))
                                    If xlWorkSheet.Cells(xlRow + 1, stCol).Font.Underline <> CBool(Rez(4)) Then xlWorkSheet.Cells(xlRow + 1, stCol).Font.Underline = CBool(Rez(4))
                                End If
                            End If
                        End If
                        xlCol += 1
                    Loop
                Next
            ElseIf _sImeTabQery <> "" Then
                ' AppVars._gsXLS is set to the output path only around this statement, and the SQL
                ' uses the bare output name as the SELECT INTO target.
                AppVars._gsXLS = AppVars._gsPotDoIzpisov & "\" & _sOutputFileName
                Using dbkKnjnZap As New HDABase("E", 120)
                    dbkKnjnZap._sSQL = "select * into " & _sOutputFileName & " from " & _sImeTabQery
                    dbkKnjnZap._ExecuteStoredProcedure()
                End Using
                AppVars._gsXLS = Nothing

            End If
            ' The active sheet is always renamed TABELA, even when no rows were written into it.
            xlWorkBook.ActiveSheet.name = "TABELA"
            xlWorkBook.Sheets("TABELA").select()

            ' SaveAs is given the name without an extension; FullName gives back the path Excel
            ' actually used, and that path is opened at the end.
            xlWorkBook.SaveAs(_sOutputFileName)
            _sOutputFileName = xlWorkBook.FullName
            xlWorkBook.Close()

            xlWorkBook = Nothing
            xlWorkSheet = Nothing
            objExcel.Quit()
            objExcel = Nothing
            ' The culture is restored here before the message and process start, and again in
            ' Finally in case an exception skipped this line.
            System.Threading.Thread.CurrentThread.CurrentCulture = oCultureInfo


            cas2 = System.DateTime.Now.TimeOfDay
            ' Shows the end time, start time and elapsed time of the export in a message box.
            mDic._MojMsg(cas2.ToString & "- " & cas1.ToString & " = " & (cas2 - cas1).ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")

            ' A process is started with the saved workbook path, so the file opens in whatever
            ' program is registered for it.
            Dim p = New System.Diagnostics.Process()
            p.StartInfo.FileName = _sOutputFileName
            p.Start()
            p.Dispose()
            p = Nothing
        Catch ex As Exception
            ' An exception is only logged; the user sees no error message, and cleanup still runs.
            HLovilecNapak._HisLog(ex.Message & " / " & ex.ToString, False)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = oCultureInfo
            If objExcel IsNot Nothing Then
                Try
                    ' DisplayAlerts is turned off so Quit cannot hang on a save prompt; a failure
                    ' in Quit is swallowed, for instance when Excel has already quit.
                    objExcel.DisplayAlerts = False
                    objExcel.Quit()
                Catch
                End Try
            End If
            objExcel = Nothing
            xlWorkBook = Nothing
            xlRange = Nothing
            xlWorkSheet = Nothing

            ' The wait window is closed and disposed on every path that reaches the Try, including
            ' the early Exit Sub taken when a file is left open.
            _objPogOkno.Close()
            _objPogOkno.Dispose()
            _objPogOkno = Nothing

        End Try
        Exit Sub

    End Sub

#End Region
End Module
