' Exports a DataTable to a new Excel workbook through COM interop. Hidden Excel processes are
' ended, old outputs are deleted, and a header row plus one worksheet row per data row are written
' as text before the workbook is saved. If the saved file name contains "GRAF", a chart is also
' built from the second sheet and titled from the form. The culture is set to en-US while writing
' and is restored on every path. Finally also closes the wait window, and it quits Excel only if a
' failure happened before the reference was cleared.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Partial Module Exporti_KNJ

    Public Sub _IzvozExcelDT(ByVal _sOutputFileName As String, Optional ByVal _objDataTable As System.Data.DataTable = Nothing, Optional ByVal _sImeTabQery As String = "", Optional ByVal _nFontFaktor As Decimal = 0.76, Optional ByVal _objPogForma As PreglediPogoji = Nothing)
        '_nFontFaktor=0.76 je td pri default pisavi pdf 4.5 ravno tako kot pdf.fakotor
        '_nFontFaktor=1.1 je td pri default pisavi pdf 4.5 ravno tako kot excel.fakotor
        'Ubijemo process da ne ostanejo neubiti processi-opticajenje senamena!
        Dim _objAplikacij As Microsoft.Office.Interop.Excel.Application
        Dim _objWB As Microsoft.Office.Interop.Excel.Workbook
        Dim _objWorksheet As Object
        ' Only EXCEL processes without a main window are killed, so Excel windows the user can see
        ' keep running.
        For Each _objProces As Process In Process.GetProcessesByName("EXCEL")
            If _objProces.MainWindowHandle = IntPtr.Zero Then
                _objProces.Kill()
            End If
        Next

        _objAplikacij = New Microsoft.Office.Interop.Excel.Application
        Dim _Poc As New Pocakaj
        Dim _objOldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            _Poc.Show()
            _Poc._sNaslov = "IZVOZ V EXCEL"
            _Poc._Spremeni("1")
            ' SaveAs gets the name without an extension and Excel chooses it, so an existing file
            ' of either extension is removed first.
            Dim _fiDatoteka As New FileInfo(_sOutputFileName & ".xls")
            If _fiDatoteka.Exists Then
                _fiDatoteka.Delete()
            End If

            Dim _fiDatoteka2 As New FileInfo(_sOutputFileName & ".xlsx")
            If _fiDatoteka2.Exists Then
                _fiDatoteka2.Delete()
            End If


            _objAplikacij.Visible = False
            'uvedel default CultureInfo za EN language/US location, da se lahko izvozijo vrstice v mesecih, ki niso GB uvezeni mesci v bazi!
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
            _objWB = _objAplikacij.Workbooks.Add
            _objWorksheet = _objWB.Worksheets(1)

            Dim _objColumn As System.Data.DataColumn
            Dim _nVrstica As Long = 0
            Dim _nStolpec As Long = 0
            Dim _objRow As System.Data.DataRow

            'zapisi header row
            For Each _objColumn In _objDataTable.Columns
                ' Excel cells are 1-based, so the column counter starts at 1 and the header takes
                ' row 1.
                _nStolpec += 1
                _objWorksheet.Cells(1, _nStolpec).Value = _objColumn.ColumnName
            Next

            ' Each data row is incremented before it is written, so the first row lands on row 2.
            _nVrstica = 1
            For Each _objRow In _objDataTable.Rows
                _nVrstica += 1
                _nStolpec = 0
                For Each _objColumn In _objDataTable.Columns
                    _nStolpec += 1
                    ' A DBNull value converts to an empty string, so empty dates take the Else
                    ' branch and are written as empty text. Other dates are reformatted as short
                    ' dates under the en-US culture set above.
                    If _objColumn.DataType.Name = "DateTime" And Not (_objRow.Item(_objColumn.ColumnName).ToString = "") Then
                        _objWorksheet.Cells(_nVrstica, _nStolpec).Value = FormatDateTime(_objRow.Item(_objColumn.ColumnName).ToString, DateFormat.ShortDate)
                    Else
                        _objWorksheet.Cells(_nVrstica, _nStolpec).Value = _objRow.Item(_objColumn.ColumnName).ToString
                    End If
                Next
            Next

            _objWB.SaveAs(_sOutputFileName)
            ' FullName holds the path with the extension Excel chose. Both the GRAF check and the
            ' IOException message use this name.
            _sOutputFileName = _objWB.FullName

            'v primeru da je v tabeli spremenljivka "graf" kreiraj tudi graf, ki ne bo nikoli v workbooku knj!
            If Replace(Path.GetFileName(_sOutputFileName).ToUpper, "GRAF", "") <> Path.GetFileName(_sOutputFileName).ToUpper Then
                'kreiramo grafi
                Dim _nIzpisnaStVrstica As Integer
                ' This gives the last chart column, meaning column 1 for labels plus one column
                ' per period. For example, ZObdobje 1 and KObdobje 12 give 2 + 12 - 1 = 13.
                _nIzpisnaStVrstica = 2 + CInt(mDic._VAR("KObdobje", _objPogForma, Nothing)) - CInt(mDic._VAR("ZObdobje", _objPogForma, Nothing))

                _objAplikacij.Charts.Add()
                ' The code picks the lowest of rows 6, 5 and 4 whose column-1 cell has a value, or
                ' falls back to row 3. For example, with row 5 filled and row 6 empty, the source
                ' is row 1 to row 5 across 13 columns.
                If IsNothing(_objAplikacij.Sheets(2).cellS(6, 1).VALUE) = False Then
                    With _objAplikacij.ActiveChart
                        .SetSourceData(Source:=_objAplikacij.Range(_objAplikacij.Sheets(2).cellS(1, 1), _objAplikacij.Sheets(2).cells(6, _nIzpisnaStVrstica)))
                    End With
                ElseIf IsNothing(_objAplikacij.Sheets(2).cellS(5, 1).VALUE) = False Then
                    With _objAplikacij.ActiveChart
                        .SetSourceData(Source:=_objAplikacij.Range(_objAplikacij.Sheets(2).cellS(1, 1), _objAplikacij.Sheets(2).cells(5, _nIzpisnaStVrstica)))
                    End With
                ElseIf IsNothing(_objAplikacij.Sheets(2).cellS(4, 1).VALUE) = False Then
                    With _objAplikacij.ActiveChart
                        .SetSourceData(Source:=_objAplikacij.Range(_objAplikacij.Sheets(2).cellS(1, 1), _objAplikacij.Sheets(2).cells(4, _nIzpisnaStVrstica)))
                    End With
                Else

                    With _objAplikacij.ActiveChart
                        .SetSourceData(Source:=_objAplikacij.Range(_objAplikacij.Sheets(2).cellS(1, 1), _objAplikacij.Sheets(2).cells(3, _nIzpisnaStVrstica)))
                    End With
                End If

                _objAplikacij.ActiveChart.ChartType = 4
                _objAplikacij.ActiveChart.PlotArea.Select()
                _objAplikacij.ActiveChart.HasDataTable = True
                _objAplikacij.ActiveChart.DataTable.ShowLegendKey = True

                ' The data table shows legend keys, so the separate legend is removed.
                _objAplikacij.ActiveChart.Legend.Delete()

                _objAplikacij.ActiveChart.PlotArea.Select()
                _objAplikacij.ActiveChart.HasTitle = True
                ' For P_IZPBILANCE the title uses the description of the looked-up Sifra. Other
                ' forms use the form's Text.
                If _objPogForma._sTabelaDic.ToUpper = "P_IZPBILANCE" Then
                    _objAplikacij.ActiveChart.ChartTitle.Text = AppVars._gsOpisNaziva & " - " & mDic._VrniHitext("Sifra=<<Sifra>>", _objPogForma, "HiText")._OpisSifre.ToString
                Else
                    _objAplikacij.ActiveChart.ChartTitle.Text = AppVars._gsOpisNaziva & " - " & _objPogForma.Text
                End If
            End If
            ' The reference is released and cleared before Finally, so on success the visible
            ' Excel instance stays open for the user.
            _objAplikacij.Visible = True
            If Marshal.IsComObject(_objAplikacij) Then Marshal.ReleaseComObject(_objAplikacij)
            System.Threading.Thread.CurrentThread.CurrentCulture = _objOldCI

            _objAplikacij = Nothing
        Catch ex As IOException
            ' IOException comes from the file deletes or the save, for example when the file is
            ' open elsewhere. Any other exception is only logged.
            mDic._MojMsg("Datoteko " & _sOutputFileName & " imaš odprto! Zapri datoteko in ponovno exportiraj podatke v EXCEL!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = _objOldCI
            ' The reference is non-Nothing here only after an exception before it was cleared.
            ' Alerts are then turned off so Quit does not wait on a save prompt.
            If _objAplikacij IsNot Nothing Then
                Try
                    _objAplikacij.DisplayAlerts = False
                    _objAplikacij.Quit()
                    If Marshal.IsComObject(_objAplikacij) Then Marshal.ReleaseComObject(_objAplikacij)
                Catch exq As Exception
                    HLovilecNapak._HisLog(exq.Message & "/" & exq.ToString, False)
                End Try
            End If
            _objAplikacij = Nothing
            _objWB = Nothing
            _objWorksheet = Nothing
            ' The wait window is closed and disposed whether the export succeeded or failed.
            _Poc.Close()
            _Poc.Dispose()
            _Poc = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' _sNiz is not read, and _siri is never assigned. The result is always the Width of a default
    ''' SizeF, which is 0.
    ''' </summary>
    Public Function _SirinaTexta(ByVal _sNiz As String) As Decimal


        Dim _siri As SizeF

        Return _siri.Width

    End Function

End Module
