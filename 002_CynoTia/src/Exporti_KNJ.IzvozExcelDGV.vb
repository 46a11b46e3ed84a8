' Exports the rows of a DataGridView into a new Excel workbook through COM interop, saves it under
' the given name and then opens the saved file. The sub first deletes any old .xls or .xlsx file
' with that name, starts a hidden Excel, records its process id and switches the thread culture to
' en-us so that values written with ToString use period decimals. It writes a header row and then
' either the selected rows or all rows, moving between the blocks with GoTo to VseVrstice or
' Shrani depending on the selection and the user's answer. After saving, it releases Excel and
' kills the recorded process, while the Finally block restores the culture and quits Excel if an
' error left it running.
Partial Module Exporti_KNJ

    '28.11.2016
    Sub _IzvozExcelDGV(_sOutputFileName As String, Optional _objDGV As DataGridView = Nothing, Optional _sImeTabQery As String = "", Optional ByVal _nFontFaktor As Decimal = 0.76D,
                       Optional _nStCols As Integer = 0, Optional _jeHIGRID As Boolean = False)
        Dim appe As Microsoft.Office.Interop.Excel.Application = New Microsoft.Office.Interop.Excel.ApplicationClass()
        Dim _wwe As Microsoft.Office.Interop.Excel.Workbook
        Dim worke As Object
        Dim objProces As System.Diagnostics.Process
        Dim objRow As System.Windows.Forms.DataGridViewRow
        Dim objCol As System.Windows.Forms.DataGridViewColumn
        Dim _nRow As Long, _nCol As Integer, js As Integer
        Dim Pocakaj As New Pocakaj
        Dim culture = System.Threading.Thread.CurrentThread.CurrentCulture

        Try

            Pocakaj.Show()
            Pocakaj._sNaslov = "IZVOZ V EXCEL"
            ' The wait form shows a running counter as its progress text, starting at "1".
            Pocakaj._Spremeni("1")

            ' Both extensions are removed so that a stale export in either format does not remain
            ' under this name.
            Dim fi As New IO.FileInfo(_sOutputFileName + ".xls")
            If fi.Exists Then fi.Delete()
            Dim fix As New IO.FileInfo(_sOutputFileName + ".xlsx")
            If fix.Exists Then fix.Delete()

            appe.Visible = False
            ' The id is captured right after start-up so that only this Excel instance is killed
            ' after saving.
            Dim _nExcelPid As Integer = _ExcelPid(appe)
            ' The original culture is held in culture and restored both after saving and in
            ' Finally.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
            _wwe = appe.Workbooks.Add
            worke = _wwe.Worksheets(1)

            ' A positive _nStCols limits the export to the first N grid columns, so 3 writes the
            ' DataPropertyName of columns 0 to 2 into A1 to C1.
            If _nStCols > 0 Then
                For _nCol = 0 To _nStCols - 1
                    objCol = _objDGV.Columns(_nCol)
                    worke.Cells(1, _nCol + 1).Value = objCol.DataPropertyName
                Next
            Else
                js = 1
                For Each objCol In _objDGV.Columns
                    worke.Cells(1, js).Value = objCol.DataPropertyName
                    js += 1
                Next
            End If
            ' Row 1 holds the header, and each data row increments _nRow before writing, so data
            ' starts at row 2.
            _nRow = 1
            If _objDGV.SelectedRows.Count > 0 Then
                If _objDGV.SelectedRows.Count = 1 Then
                    ' Yes jumps to VseVrstice with _nRow still 1, so all rows are written from row
                    ' 2. No exports only the one selected row.
                    If _MojMsg("Označena je samo ena vrstica! Ali prenesem vse vrstice?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "") = DialogResult.Yes Then GoTo VseVrstice
                Else
                    _MojMsg("Prenesel bom samo označene vrstice!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                End If
                Dim st As Integer = 0
                ' SelectedRows is walked from the last index down to 0, so with three selected
                ' rows, indices 2, 1 and 0 land in Excel rows 2, 3 and 4.
                For st = _objDGV.SelectedRows.Count - 1 To 0 Step -1
                    Pocakaj._Spremeni(st.ToString)
                    objRow = _objDGV.SelectedRows(st)
                    _nRow += 1
                    _nCol = 0
                    If _nStCols > 0 Then
                        For js = 0 To _nStCols - 1
                            objCol = _objDGV.Columns(js)
                            _nCol += 1
                            Dim intj As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            Dim strz As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            ' Strings get text format and a leading apostrophe so that Excel keeps
                            ' them as typed, for example "0012" stays 0012 rather than becoming
                            ' 12.
                            If strz = "System.String" Then
                                worke.Cells(_nRow, _nCol).NumberFormat = "@"
                                worke.Cells(_nRow, _nCol).value = "'" & objRow.DataBoundItem(objCol.Name).ToString
                            Else
                                ' Non-string values are written as their ToString text under en-us
                                ' and are left for Excel to parse.
                                worke.Cells(_nRow, _nCol).Value = objRow.DataBoundItem(objCol.Name).ToString
                            End If
                        Next
                    Else
                        For Each objCol In _objDGV.Columns
                            _nCol = _nCol + 1
                            Dim intj As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            Dim strz As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            If strz = "System.String" Then
                                worke.Cells(_nRow, _nCol).NumberFormat = "@"
                                worke.Cells(_nRow, _nCol).value = "'" & objRow.DataBoundItem(objCol.Name).ToString
                            Else
                                worke.Cells(_nRow, _nCol).Value = objRow.DataBoundItem(objCol.Name).ToString
                            End If
                        Next
                    End If
                Next
                ' The selected rows are done, so the all-rows block is skipped.
                GoTo Shrani
            Else
                ' With no selection the code falls through to VseVrstice and exports every row.
                _MojMsg("Prenesel bom vse vrstice, če želite lahko prenašate samo obarvane vrstice!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
VseVrstice:
            For Each objRow In _objDGV.Rows
                _nRow += 1
                Pocakaj._Spremeni(_nRow.ToString)
                _nCol = 0
                If _nStCols > 0 Then
                    For js = 0 To _nStCols - 1
                        objCol = _objDGV.Columns(js)
                        _nCol += 1
                        Dim intj As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                        Dim strz As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                        If strz = "System.String" Then
                            worke.Cells(_nRow, _nCol).NumberFormat = "@"
                            worke.Cells(_nRow, _nCol).value = "'" & objRow.DataBoundItem(objCol.Name).ToString
                        Else
                            worke.Cells(_nRow, _nCol).Value = objRow.DataBoundItem(objCol.Name).ToString
                        End If
                    Next
                Else
                    For Each objCol In _objDGV.Columns
                        _nCol = _nCol + 1
                        ' HIGRID mode applies only here (all rows, no column limit) and reads grid
                        ' cells by position instead of the bound item.
                        If Not _jeHIGRID Then
                            Dim intj As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            Dim strz As String = objRow.DataBoundItem(objCol.Name).GetType.ToString
                            If strz = "System.String" Then
                                worke.Cells(_nRow, _nCol).NumberFormat = "@"
                                worke.Cells(_nRow, _nCol).value = "'" & objRow.DataBoundItem(objCol.Name).ToString
                            Else
                                worke.Cells(_nRow, _nCol).Value = objRow.DataBoundItem(objCol.Name).ToString
                            End If
                        Else
                            'HIGRID
                            Dim strb As String = Convert.ToString(objRow.Cells(_nCol - 1).Value).Trim
                            ' Convert.ToString turns Nothing into an empty string, and the trimmed
                            ' text is written without text formatting.
                            worke.Cells(_nRow, _nCol).Value = strb
                        End If
                    Next
                End If
            Next
Shrani:
            ' FullName reads back the full path Excel actually saved to, which is the file opened
            ' afterwards.
            _wwe.SaveAs(_sOutputFileName)
            _sOutputFileName = _wwe.FullName

            _wwe.Close()
            If System.Runtime.InteropServices.Marshal.IsComObject(appe) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(appe)
            System.Threading.Thread.CurrentThread.CurrentCulture = culture
            ' Clearing appe here makes Finally skip its quit-and-release branch after a successful
            ' save.
            appe = Nothing
            ' Only the Excel process whose id matches the recorded one is killed, and a recorded
            ' id of 0 kills nothing.
            For Each objProces In System.Diagnostics.Process.GetProcessesByName("EXCEL")
                If _nExcelPid <> 0 AndAlso objProces.Id = _nExcelPid Then objProces.Kill()
            Next
            Dim _objProcess As New System.Diagnostics.Process
            _objProcess.StartInfo.FileName = _sOutputFileName
            ' The saved workbook is launched by file name, so the program registered for its
            ' extension opens it.
            _objProcess.Start()
            _objProcess.Dispose()
            _objProcess = Nothing
        Catch ex As System.IO.IOException
            ' Deleting the old file or saving can raise an IOException when the file is open
            ' elsewhere, and the user is told to close it.
            _MojMsg("Datoteko " & _sOutputFileName & " imaš odprto! Zapri datoteko in ponovno exportiraj podatke v EXCEL!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        Catch ex As System.Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = culture
            If appe IsNot Nothing Then
                Try
                    If _wwe IsNot Nothing Then _wwe.Close(False)
                    appe.Quit()
                    If System.Runtime.InteropServices.Marshal.IsComObject(appe) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(appe)
                Catch exq As System.Exception
                    _HisLog(exq.Message & "/" & exq.ToString, False)
                End Try
            End If
            appe = Nothing
            _wwe = Nothing
            worke = Nothing
            Pocakaj.Close()
            Pocakaj.Dispose()
            Pocakaj = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Holds one string and five Decimal public fields and has no behaviour of its own.
    ''' </summary>
    Public Class _cLogoTipi
        Public _sPotDoLogotipa As String
        Public _xCurrent As Decimal
        Public _yCurrent As Decimal
        Public _nHeight As Decimal
        Public _nWidth As Decimal
        Public _nStran As Decimal
    End Class

End Module
