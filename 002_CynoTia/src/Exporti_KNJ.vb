' Exports a table to a file with the .xls extension that Excel or OpenOffice can open, and then
' opens it. The file's content is HTML with Office namespaces. One of two input shapes is
' rendered. A report-layout table becomes one small HTML table per row. A plain data table becomes
' a bold header row followed by one bordered table of values. Two per-user NASTAVITVE settings are
' read from the database: OFFICE2007 before rendering and OPENOFFICE afterwards, which picks the
' program that opens the file. Every text cell goes through _XlsFormulaTekst, so each value lands
' in the markup escaped.
Imports System.Data.OleDb
Imports BarcodeX
Imports System.Drawing.Image

Partial Module Exporti_KNJ

    Private _aLogoTipi() As _cLogoTipi
    Private _nFaktorHTML As Decimal = 1D

    ''' <summary>
    ''' Renders _objDataTable if it is not Nothing, otherwise _objPodatkiDT. _sPogojXls is inserted
    ''' as raw markup inside a TR, so callers must pass complete TD elements. With _bBrezHeaderja,
    ''' repeated header rows on pages after the first are dropped from the report layout. If both
    ''' tables are Nothing, the written file holds only the opening html tag.
    ''' </summary>
    Sub _CreateExcelFile(ByVal _sOutputFileName As String, ByVal _objDataTable As DataTable, _
            Optional ByVal _objPodatkiDT As DataTable = Nothing, _
            Optional ByVal _bBrezHeaderja As Boolean = False, _
            Optional ByVal _sPogojXls As String = "")

        Dim _nCol As Integer, _nVrsta As Integer, _nVrstaInt As Integer
        Dim _nOdmik As Double = 0
        Dim _sTmp As Object
        Dim _nFormatPos As Integer
        Dim _sFontColF() As String = Nothing
        Dim _objPocakaj As New Pocakaj

        Dim _nCols As Integer
        Dim _nRows As Integer

        Dim _sVals As String
        Dim _nPageFinal As Integer
        Dim _sItem As String()
        Dim _bOdpriOffice2007 As Boolean
        Dim _Word_Add_Lista As Boolean
        Dim _obDial As DialogResult = DialogResult.No
        Dim _sPrevQN As String
        Dim _sVal As String
        Dim _bSLISTA As Boolean
        Dim _bSPLUS As Boolean
        Dim _kSumaz_vse_tot As Decimal

        Dim _bDaj_Word_NaEkran As Boolean
        ' The whole document is collected here and written to disk once, after both rendering
        ' modes have finished.
        Dim _sHTML As New System.Text.StringBuilder

        Try
            ' A missing NASTAVITVE row leaves the flag False. The user name has its single quotes
            ' doubled because it is pasted into the SQL text.
            Using _objHDA As New HDABase("P", 120)
                _objHDA._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OFFICE2007' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                _objHDA._FillDataReader()
                If _objHDA._objDataReader.HasRows Then
                    _objHDA._objDataReader.Read()
                    If _objHDA._objDataReader("VREDNOST") = 1 Then _bOdpriOffice2007 = True
                End If
            End Using

' Retry checks again whether the file is still open. Abort or Ignore ends the export before
' anything is written, and the Finally block still runs.
PreveriXls:
            If _IsFileOpen(_sOutputFileName + ".xls") Then
                _obDial = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _obDial = Windows.Forms.DialogResult.Retry Then
                    GoTo PreveriXls
                Else
                    Exit Sub
                End If
            End If

            Dim _fiFile As New System.IO.FileInfo(_sOutputFileName + ".xls")
            ' The old file is deleted here because the StreamWriter below opens in append mode.
            ' Without the delete, a new export would be appended to the previous one.
            If _fiFile.Exists Then _fiFile.Delete()


PreveriXlsx:
            If _IsFileOpen(_sOutputFileName + ".xlsx") Then
                _obDial = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _obDial = Windows.Forms.DialogResult.Retry Then
                    GoTo PreveriXlsx
                Else
                    Exit Sub
                End If
            End If

            ' A leftover .xlsx with the same base name is also removed, so only the new .xls
            ' remains.
            Dim _fiFilex As New System.IO.FileInfo(_sOutputFileName + ".xlsx")
            If _fiFilex.Exists Then _fiFilex.Delete()

            ' The wait dialog is closed and disposed in Finally, on every exit path.
            _objPocakaj.Show()
            _objPocakaj._sNaslov = "IZVOZ V EXCEL"
            _objPocakaj._Spremeni("1")

            ' The Office namespaces on the root element make Excel read the HTML as a worksheet.
            _sHTML.Append("<html xmlns:v='urn:schemas-microsoft-com:vml' " & _
                        "xmlns:o='urn:schemas-microsoft-com:office:office' " & _
                        "xmlns:x='urn:schemas-microsoft-com:office:excel' " & _
                        "xmlns=' http://www.w3.org/TR/REC-html40 - http://www.w3.org/TR/REC-html40'>")

            If Not _objDataTable Is Nothing Then
                _nCols = _objDataTable.Columns.Count

                If Not _sPogojXls = "" Then
                    _sHTML.Append("<TABLE>")
                    _sHTML.Append("<TR>")
                    _sHTML.Append(_sPogojXls)
                    _sHTML.Append("</TR>")

                    _sHTML.Append("</TABLE>")
                End If
                'priprava na kolone
                For _nVrsta = 0 To _objDataTable.Rows.Count - 1
                    'če je header (ponavljajoči se) preskoči v vrsto dol
                    If _nCols > 112 Then
                        ' Column 112 carries a row-type marker when the table is wide enough. A
                        ' HEADER row whose Page is above 1 is skipped entirely when _bBrezHeaderja
                        ' is set. The skip happens before any TABLE tag is opened for the row.
                        If (_objDataTable.Rows(_nVrsta).Item(112).ToString.ToUpper = "HEADER1" _
                            Or _objDataTable.Rows(_nVrsta).Item(112).ToString.ToUpper = "HEADERN" _
                            Or _Left(_objDataTable.Rows(_nVrsta).Item(112).ToString.ToUpper, 6) = "HEADER") _
                            And _objDataTable.Rows(_nVrsta).Item("Page").ToString > 1 Then
                            If _bBrezHeaderja Then
                                GoTo _vrni
                            End If
                        End If
                    End If
                    If _objDataTable.Columns.Count >= 117 Then
                        ' Layouts with 117 or more columns keep the marker in column 116. Any
                        ' value containing HEADER counts as a marker here. In this layout, /LINE/
                        ' and /DLINE/ rows are dropped as well when _bBrezHeaderja is set.
                        If (_objDataTable.Rows(_nVrsta).Item(116).ToString.ToUpper = "HEADER1" _
                            Or _objDataTable.Rows(_nVrsta).Item(116).ToString.ToUpper = "HEADERN" _
                            Or _Left(_objDataTable.Rows(_nVrsta).Item(116).ToString.ToUpper, 6) = "HEADER") _
                            And _objDataTable.Rows(_nVrsta).Item("page").ToString > 1 Then
                            If _bBrezHeaderja Then
                                GoTo _vrni
                            End If
                        ElseIf InStr(_objDataTable.Rows(_nVrsta).Item(116).ToString.ToUpper, "HEADER") <> 0 _
                           And _objDataTable.Rows(_nVrsta).Item("page").ToString > 1 Then
                            If _bBrezHeaderja Then
                                GoTo _vrni
                            End If
                        ElseIf _objDataTable.Rows(_nVrsta).Item(0).ToString = "/LINE/" _
                            Or _objDataTable.Rows(_nVrsta).Item(0).ToString = "/DLINE/" Then
                            If _bBrezHeaderja Then
                                GoTo _vrni
                            End If
                        End If
                    End If
                    ' A line row becomes a bordered table with a single 1pt-high row of empty
                    ' cells, one for each column of the source table. This draws a rule across the
                    ' sheet.
                    If _objDataTable.Rows(_nVrsta).Item(0).ToString = "/LINE/" _
                        Or _objDataTable.Rows(_nVrsta).Item(0).ToString = "/DLINE/" Then
                        _sHTML.Append("<TABLE  Border=1>")
                        _sHTML.Append("<TR height=1  style='height:1pt'>")
                        For _nvrs As Integer = 1 To _nCols
                            _sHTML.Append("<TD></TD>")
                        Next
                    ElseIf Left(_objDataTable.Rows(_nVrsta).Item(0).ToString.ToUpper, 7) = "/SLIKA/" Then
                        _sHTML.Append("<TABLE Border=0>")
                    Else
                        _sHTML.Append("<TABLE Border=0>")
                        ' The row height is MAXHEIGHTCRLF scaled by 5.91, with a missing value
                        ' treated as 0. For example, 10 becomes CInt(59.1) = 59.
                        _sHTML.Append("<TR height=" & CInt(JeNul(_objDataTable.Rows(_nVrsta).Item("MAXHEIGHTCRLF"), 0) * 5.91) & ">")
                    End If
                    ' The wait dialog shows the page number of the row being rendered.
                    _objPocakaj._Spremeni(_objDataTable.Rows(_nVrsta).Item("PAGE").ToString)

                    _nCol = 0
_1naprej:
                    ' The _1naprej jump re-enters this loop without the +1 at the bottom, so the
                    ' +4 skip below is the whole advance. The Exit Do guards the case where that
                    ' skip lands exactly on the column count.
                    Do Until _nCol > _objDataTable.Columns.Count - 1  'izpis stolpci ne rabi prvo vrstico
                        If _nCol = _objDataTable.Columns.Count Then Exit Do
                        ' Only ColN columns produce cells; MaxCol is excluded. Font columns fall
                        ' through to the ElseIf branch, which writes nothing.
                        If _objDataTable.Columns(_nCol).ColumnName.Contains("Col") And Not _
                                _objDataTable.Columns(_nCol).ColumnName = "MaxCol" Then
                            If _objDataTable.Rows(_nVrsta).Item(_nCol).ToString = "" Then
                                If _objDataTable.Rows(_nVrsta).Item(0).ToString = "/LINE/" Or _objDataTable.Rows(_nVrsta).Item(0).ToString = "/DLINE/" Then
                                Else
                                    _sHTML.Append("<TD></TD>")
                                End If
                                ' An empty ColN cell writes one empty TD, or nothing on a line
                                ' row. It then jumps four columns ahead, skipping the columns that
                                ' follow it in the layout.
                                _nCol = _nCol + 4
                                GoTo _1naprej
                            End If

                            ' Column names here must be Col followed by digits. Otherwise CInt
                            ' throws, and the Catch below logs the error and ends the export.
                            _nVrstaInt = CInt(Replace(_objDataTable.Columns(_nCol).ColumnName, "Col", ""))

                            If Left(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString.ToUpper, 7) = "/SLIKA/" Then
                                ' The value is a ;-separated list whose second field names the
                                ' logo. Any old copy in the current directory is replaced before
                                ' the new one is saved.
                                If System.IO.File.Exists(CurDir().ToString & "\" & Split(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, ";")(1)) Then
                                    System.IO.File.Delete(CurDir().ToString & "\" & Split(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, ";")(1))
                                End If
                                Dim _sLogoSlika As Image = HiBrowseModul._VrniSlikoFromLogotipi(Split(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, ";")(1), False)
                                _sLogoSlika.Save(CurDir().ToString & "\" & Split(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, ";")(1))

                                ' The pixel size is divided by 3.3 for both the row height and the
                                ' IMG size. For example, a 330-pixel-high logo gets height 100.
                                ' The IMG tag points at the saved file by its absolute path, so
                                ' the file must stay there for the sheet to show it.
                                _sHTML.Append("<TR height=" & CInt(_sLogoSlika.Height / 3.3) & ">")
                                _sHTML.Append("<IMG SRC='" & CurDir().ToString & "\" & Split(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, ";")(1) & "' width=" & CInt(_sLogoSlika.Width / 3.3) & " height=" & CInt(_sLogoSlika.Height / 3.3) & "/>")
                                _sLogoSlika.Dispose()
                            ElseIf Mid(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString.ToUpper, 1, 18) = "/EANKODADOKUMENTA/" Then
                                ' The document barcode marker writes no cell at all: _nextcol sits
                                ' at the end of this branch.
                                GoTo _nextcol

                            ElseIf (_objDataTable.Rows(_nVrsta).Item(_nCol).ToString <> "/LINE/") And (_objDataTable.Rows(_nVrsta).Item(_nCol).ToString <> "/DLINE/") Then

                                If LTrim(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString) <> "" Then
                                    ' Line breaks are flattened to spaces, so each value stays on
                                    ' one line of its cell.
                                    _sVal = Replace(_objDataTable.Rows(_nVrsta).Item(_nCol).ToString, vbCrLf, " ")
                                Else
                                    _sVal = ""
                                End If

                                _sVal = Trim(_sVal)
                                Dim _bDaj_String_NaEkran As Boolean = False

                                ' Values shaped like dd.mm.yyyy or dd/mm/yyyy that IsDate accepts
                                ' are forced to text. This stops Excel from reinterpreting them.
                                If ((Mid(_sVal, 3, 1) = "." And Mid(_sVal, 6, 1) = ".") _
                                    Or (Mid(_sVal, 3, 1) = "/" And Mid(_sVal, 6, 1) = "/")) _
                                    And (IsDate(_sVal)) Then
                                    _bDaj_String_NaEkran = True
                                End If

                                Dim _nCol_Font As Integer
                                Dim _bDecimal_List As Boolean = False

                                ' The digits after the first three characters of the column name
                                ' select the matching FontC column. For example, Col7 pairs with
                                ' FontC7.
                                _nCol_Font = CInt(Right(_objDataTable.Columns(_nCol).ColumnName, Len(_objDataTable.Columns(_nCol).ColumnName) - 3))
                                ' _sFontColF is cleared for each cell whose FontC column is empty,
                                ' so such a cell gets no styling. A
                                ' value of "True" in the third field makes the cell bold, so every
                                ' non-empty FontC value needs at least three fields.
                                If (_objDataTable.Rows(_nVrsta).Item("FontC" & Trim(Str(_nCol_Font))).ToString <> "") Then
                                    _sFontColF = Split(_objDataTable.Rows(_nVrsta).Item("FontC" & Trim(Str(_nCol_Font))).ToString, ";")
                                Else
                                    _sFontColF = Nothing
                                End If
                                ' A value is a number candidate if it is numeric and either does
                                ' not start with 0 or has a separator. For example, 1234,50 and
                                ' 0,5 qualify, while 00123 and a lone 0 stay text.
                                If _bDaj_String_NaEkran Then
                                    'pusti pač skočaj v next
                                ElseIf IsNumeric(_sVal) And (Left(_sVal, 1) <> "0" _
                                    Or (Left(_sVal, 1) = "0" And (InStr(_sVal.ToString, ".") <> 0 _
                                    Or InStr(_sVal.ToString, ",") <> 0))) Then

                                    _bDecimal_List = True

                                    'če je biti decimalna - vendar je veliko celo st. zapiši kot string 16 znakov
                                    If CDbl(_sVal) > 1000000000000 Or (InStr(_sVal, ".") <> 0 And InStr(_sVal, ",") = 0) Then
                                        _bDecimal_List = False
                                    End If
                                    'če je na desni vrednosti njen znak -, pe obravnavaj kot besedilo in pustiv v next
                                    If _Right(_sVal, 1) = "-" Then
                                        _bDecimal_List = False
                                    End If
                                End If

                                If Not _sFontColF Is Nothing Then
                                    If _sFontColF(2) = "True" Then
                                        If _bDecimal_List Then
                                            _sHTML.Append("<TD align='right'><B>" & _sVal.ToString & "</B></TD>")
                                        Else
                                            ' Text is written as the formula ="value" so Excel
                                            ' shows it literally and keeps leading zeros and
                                            ' separators. Quotes and markup characters in the
                                            ' value are escaped first.
                                            _sHTML.Append("<TD align='left' NOWRAP><B>=""" & _XlsFormulaTekst(_sVal.ToString) & """</B></TD>")
                                        End If
                                    Else
                                        If _bDecimal_List Then
                                            _sHTML.Append("<TD  align='right'>" & _sVal.ToString & "</TD>")
                                        Else
                                            _sHTML.Append("<TD align='left' NOWRAP>=""" & _XlsFormulaTekst(_sVal.ToString) & """</TD>")
                                        End If

                                    End If
                                Else
                                    If _bDecimal_List Then
                                        _sHTML.Append("<TD  align='right'>" & _sVal.ToString & "</TD>")
                                    Else
                                        _sHTML.Append("<TD align='left' NOWRAP>=""" & _XlsFormulaTekst(_sVal.ToString) & """</TD>")
                                    End If

                                End If

                            ElseIf _objDataTable.Rows(_nVrsta).Item(_nCol).ToString = "/LINE/" Or _objDataTable.Rows(_nVrsta).Item(_nCol).ToString = "/DLINE/" Then

                            End If
' _nextcol is where the barcode case jumps to. It leaves the ColN branch, and the column index
' then advances by one.
_nextcol:
                        ElseIf _objDataTable.Columns(_nCol).ColumnName.Contains("Font") Then
                            If _objDataTable.Rows(_nVrsta).Item(_nCol).ToString <> "" And _obDial = DialogResult.Yes Then
                            Else
                            End If

                        End If

                        _nCol = _nCol + 1
                    Loop
                    _sHTML.Append("</TR>")
                    _sHTML.Append("</TABLE>")

' Skipped header and line rows jump here. Their TABLE was never opened, so no closing tags are
' needed.
_vrni:
                Next
                _sHTML.Append("</html>")

            ElseIf Not _objPodatkiDT Is Nothing Then

                ' In the plain-data mode, the condition row and the bold column names share the
                ' first bordered table.
                _sHTML.Append("<TABLE Border=1>")
                If Not _sPogojXls = "" Then
                    _sHTML.Append("<TR>")
                    _sHTML.Append(_sPogojXls)
                    _sHTML.Append("</TR>")

                End If

                _sHTML.Append("<TR>")
                For _nCol = 0 To _objPodatkiDT.Columns.Count - 1
                    _sHTML.Append("<TD><B>" & _objPodatkiDT.Columns.Item(_nCol).ColumnName & "</B></TD>")
                Next
                _sHTML.Append("</TR>")

                _sHTML.Append("</TABLE>")

                ' All data rows go into one second bordered table, one TR per source row.
                _sHTML.Append("<TABLE Border=1>")

                'priprava na kolone
                For _nVrsta = 0 To _objPodatkiDT.Rows.Count - 1
                    _sHTML.Append("<TR>")
                    ' Here the wait dialog shows the row index instead of a page number.
                    _objPocakaj._Spremeni(_nVrsta)

                    For _nCol = 0 To _objPodatkiDT.Columns.Count - 1  'izpis stolpci ne rabi prvo vrstico

                        If LTrim(_objPodatkiDT.Rows(_nVrsta).Item(_nCol).ToString) <> "" Then
                            _sVal = Replace(_objPodatkiDT.Rows(_nVrsta).Item(_nCol).ToString, vbCrLf, " ")
                        Else
                            _sVal = ""
                        End If

                        _sVal = Trim(_sVal)
                        Dim _bDaj_String_NaEkran As Boolean = False

                        ' The same date-shape test as in the report mode. The result stops a date
                        ' from being written as a number.
                        If (Mid(_sVal, 3, 1) = "." And Mid(_sVal, 6, 1) = ".") _
                            Or (Mid(_sVal, 3, 1) = "/" And Mid(_sVal, 6, 1) = "/") Then
                            If IsDate(_sVal) Then
                                _bDaj_String_NaEkran = True
                            End If
                        End If

                        Dim _bDecimal_List As Boolean = False

                        If ((Mid(_sVal, 3, 1) = "." And Mid(_sVal, 6, 1) = ".") _
                            Or (Mid(_sVal, 3, 1) = "/" And Mid(_sVal, 6, 1) = "/")) _
                            And _bDaj_String_NaEkran Then
                            'pusti pač skočaj v next
                        ElseIf IsNumeric(_sVal) And InStr(_sVal.ToString, "E") = 0 _
                            And (Left(_sVal, 1) <> "0" Or (Left(_sVal, 1) = "0" And (InStr(_sVal.ToString, ".") <> 0 _
                            Or InStr(_sVal.ToString, ",") <> 0 Or Len(_sVal.ToString) = 1))) Then

                            ' Numbers in a KODA column, and numbers of 10^12 or more, are never
                            ' written as numbers.
                            If CDbl(_sVal) < 1000000000000 And _objPodatkiDT.Columns.Item(_nCol).ColumnName.ToUpper <> "KODA" Then
                                _bDecimal_List = True
                            End If

                        End If

                        Dim _bDaj_Datum_NaEkran As Boolean = False

                        If (Mid(_sVal, 3, 1) = "." And Mid(_sVal, 6, 1) = ".") Or _
                            (Mid(_sVal, 3, 1) = "/" And Mid(_sVal, 6, 1) = "/") Then
                            If IsDate(_sVal) Then

                                _bDaj_Datum_NaEkran = True
                            End If
                        End If

                        If _bDecimal_List Then

                            'če v dočljevem delu obstajajo čisto enke, naredim iz števila alfanumerično
                            If _myRound(CDec(_sVal.ToString), 0) / 1 = CDbl(_sVal.ToString) Then
                                _sHTML.Append("<TD  align='char'>" & _sVal & "</TD>")

                            Else
                                _sHTML.Append("<TD  align='right'>" & _sVal.ToString & "</TD>")
                            End If
                        Else

                            If IsNumeric(_sVal.ToString) Then
                                ' A numeric KODA value or a very large number gets a leading
                                ' apostrophe, so Excel keeps it as text.
                                If _objPodatkiDT.Columns.Item(_nCol).ColumnName.ToUpper = "KODA" Then
                                    _sHTML.Append("<TD  align='left' NOWRAP>'" & _sVal.ToString & "</TD>")
                                ElseIf _sVal > 1000000000000 Then
                                    _sHTML.Append("<TD align='left' NOWRAP>'" & _sVal.ToString & "</TD>")
                                Else

                                    'preštevilčimo in izpišimo kot formulo
                                    Dim _sPrefix As String = ""
                                    ' A numeric value with leading zeros and no separator, such as
                                    ' 007, is wrapped as ="007" so the zeros survive. Other
                                    ' numeric values, such as 1.5E3, are written raw.
                                    If IsNumeric(_sVal.ToString) And Left(_sVal.ToString, 1) = "0" And InStr(_sVal.ToString, ".") = 0 And InStr(_sVal.ToString, ",") = 0 Then
                                        _sPrefix = """"
                                    Else
                                    End If

                                    _sHTML.Append("<TD align='left' NOWRAP>" & IIf(_sPrefix = "", "", "=" & _sPrefix) & _sVal.ToString & _sPrefix & "</TD>")
                                End If
                            ElseIf _bDaj_Datum_NaEkran Then
                                ' A recognised date is rewritten in the short date format of the
                                ' current culture.
                                _sHTML.Append("<TD align='left' NOWRAP>" & FormatDateTime(CDate(_sVal.ToString), DateFormat.ShortDate) & "</TD>")
                            Else
                                Dim _sPrefix As String = ""
                                _sPrefix = """"
                                ' All remaining text is written as an escaped ="..." formula, the
                                ' same form the report mode uses.
                                _sHTML.Append("<TD align='left' NOWRAP>" & IIf(_sPrefix = "", "", "=" & _sPrefix) & _XlsFormulaTekst(_sVal.ToString) & _sPrefix & "</TD>")

                            End If
                        End If
                    Next
                    _sHTML.Append("</TR>")
                Next
                _sHTML.Append("</TABLE>")

                _sHTML.Append("</html>")
            End If
            Dim _bOpenOffice As Boolean = False

            ' This setting decides only which program opens the finished file.
            Using _objHDA As New HDABase("P", 120)
                _objHDA._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                _objHDA._FillDataReader()
                If _objHDA._objDataReader.HasRows Then
                    _objHDA._objDataReader.Read()
                    If _objHDA._objDataReader("VREDNOST") = 1 Then _bOpenOffice = True
                End If
            End Using

            If _bOdpriOffice2007 Then
                ' Unicode encoding lets Excel detect the character set of the HTML. Append mode
                ' starts from an empty file because of the delete done earlier.
                Dim Writer As New System.IO.StreamWriter(_Replace(_sOutputFileName, ".xls", "") + ".xls", True, System.Text.Encoding.Unicode)
                'Write the content of the html Page.
                Writer.Write(_sHTML.ToString)
                Writer.Close()
            Else
                Dim Writer As New System.IO.StreamWriter(_Replace(_sOutputFileName, ".xls", "") + ".xls", True, System.Text.Encoding.Unicode)
                'Write the content of the html Page.
                Writer.Write(_sHTML.ToString)
                Writer.Close()
            End If

            If _bOpenOffice Then
                _OdpriOpenOffice(_sOutputFileName + ".xls")
            Else
                ' Excel processes without a main window title are killed before the new file is
                ' launched.
                For Each xlprocess As Process In Process.GetProcessesByName("EXCEL")
                    If xlprocess.MainWindowTitle = "" Then

                        'Then kill it
                        xlprocess.Kill()
                    End If
                Next

                Dim oApp As Object
                Dim oBook As Object
                Dim myFile As String

                ' An Excel Object is started
                Dim explorer As New System.Diagnostics.Process()
                If _bOdpriOffice2007 Then
                    explorer.StartInfo.FileName = _Replace(_sOutputFileName, ".xls", "") + ".xls"
                Else
                    explorer.StartInfo.FileName = _Replace(_sOutputFileName, ".xls", "") + ".xls"
                End If

                explorer.Start()

                explorer.Dispose()
                explorer = Nothing
            End If
        Catch ex As Exception
            ' Any failure, including a non-numeric ColN name or a missing image field, is only
            ' logged; the caller sees no exception.
            _HisLog(ex.Message + " / " + ex.ToString + " StackTrace: " + ex.StackTrace.ToString, False)

        Finally

            ' This runs on every path, including the early Exit Sub after the file-open prompt.
            _objPocakaj.Close()
            _objPocakaj.Dispose()
            _objPocakaj = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text ready to sit inside the quotes of an ="..." cell formula.
    ''' </summary>
    Private Function _XlsFormulaTekst(ByVal _sTekst As String) As String
        ' Double quotes are doubled first, so the value cannot end the formula's string literal.
        ' For example, a"b becomes a""b.
        Dim _sRez As String = _sTekst.Replace("""", """""")
        ' & is escaped before < and >, so the &lt; and &gt; produced below are not escaped a
        ' second time. For example, a<b&c becomes a&lt;b&amp;c.
        _sRez = _sRez.Replace("&", "&amp;")
        _sRez = _sRez.Replace("<", "&lt;")
        _sRez = _sRez.Replace(">", "&gt;")
        Return _sRez
    End Function

End Module
