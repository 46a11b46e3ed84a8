' Exports a DataTable to a spreadsheet by writing HTML that carries Office namespaces into a file
' named .xls, then opening that file. xxx_CreateExcelFile first asks the user to close any open
' .xls or .xlsx of the same name and deletes both files. It then shows a Pocakaj wait dialog and
' builds the HTML in one of two ways: from a layout table, as one small table per source row built
' from its ColN text and FontCN formatting columns, or, when that table is Nothing, from a plain
' data table with a header row. A per-user NASTAVITVE setting then chooses the viewer. The file
' either goes to OpenOffice through _OdpriOpenOffice, which builds its URL with _ConvertToUrl, or
' is started as a new process after windowless EXCEL processes are killed.
Imports System.Text
Imports System.IO


Partial Module Exporti_KNJ

    ''' <summary>
    ''' _objDataTable takes priority, and _objPodatkiDT is read only when it is Nothing. If both are
    ''' Nothing, only the opening html tag is written. Exceptions are logged, not raised to the
    ''' caller.
    ''' </summary>
    Public Sub xxx_CreateExcelFile(_sOutputFileName As String, _objDataTable As DataTable, Optional _objPodatkiDT As DataTable = Nothing)


        ' Holds the FontCn value split on ';'. Field 2 equal to "True" makes the cell bold, field
        ' 5 is the Win32 background colour and field 6 the Win32 text colour.
        Dim _arFontCharacteristic() As String
        Dim _x As Integer, _y As Integer
        Dim _nCol As Integer
        Dim _bnumber As Boolean
        Dim _sPage As String

        Dim fi As FileInfo
        Dim fi2 As FileInfo
        Dim _Pocakaj As Pocakaj
        Dim _nStep As Single

        ' Holds the button chosen in the "file already open" prompt. Only Retry checks again; any
        ' other answer leaves the sub, and Finally still runs.
        Dim _IsOpenPodatkiWorkBook As DialogResult = vbNo
        Dim _sHTMLRow As String
        Dim _bnumberISDATE As Boolean


        'html
        Dim _sBuilder_HTML As StringBuilder
        Dim sr As StreamWriter

        _nCol = 0
        ' The wait dialog is created before the Try so that Finally can always close and dispose
        ' it, even when a prompt exits before it is shown.
        _Pocakaj = New Pocakaj


        Try

PreveriXls:
            If _IsFileOpen(_sOutputFileName & ".xls") Then
                _IsOpenPodatkiWorkBook = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"),
                 "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _IsOpenPodatkiWorkBook = Windows.Forms.DialogResult.Retry Then
                    GoTo PreveriXls
                Else
                    Exit Sub
                End If

            End If
            ' Both .xls and .xlsx are deleted before writing because the StreamWriter for a name
            ' without extension opens in append mode, and a leftover file would get the new HTML
            ' added after its old content.
            fi = New FileInfo(_sOutputFileName & ".xls")

            If fi.Exists Then
                fi.Delete()
            End If

PreveriXlsx:
            If _IsFileOpen(_sOutputFileName & ".xlsx") Then
                _IsOpenPodatkiWorkBook = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"),
                "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")
                If _IsOpenPodatkiWorkBook = Windows.Forms.DialogResult.Retry Then
                    GoTo PreveriXlsx
                Else
                    Exit Sub
                End If

            End If
            fi2 = New FileInfo(_sOutputFileName & ".xlsx")

            If fi2.Exists Then
                fi2.Delete()
            End If

            ' Progress steps start at 1 and are then driven by each row's PAGE value in the layout
            ' path, or by the row index in the plain path.
            _Pocakaj.Show()
            _Pocakaj._sNaslov = "IZVOZ V EXCEL"
            _Pocakaj._Spremeni(1)

            _sBuilder_HTML = New StringBuilder
            _sBuilder_HTML.Append("<html xmlns:v='urn:schemas-microsoft-com:vml'" & _
                                      " xmlns:o='urn:schemas-microsoft-com:office:office'" & _
                                      " xmlns:x='urn:schemas-microsoft-com:office:excel'" & _
                                      " xmlns=' http://www.w3.org/TR/REC-html40 - http://www.w3.org/TR/REC-html40" & Chr(39) & ">")


            If Not _objDataTable Is Nothing Then
                Dim _nStevecStrani As Integer

                ' Largest maxcol over all rows. Every /LINE/ or /DLINE/ separator row gets this
                ' many empty cells, so its border spans the widest row.
                _nStevecStrani = _objDataTable.Compute("max(maxcol)", "")

                For _y = 0 To _objDataTable.Rows.Count - 1

                    ' Every source row opens its own table. A separator row gets a bordered table
                    ' with a 1pt row; other rows get a borderless table.
                    If _objDataTable.Rows(_y)(0).ToString = "/LINE/" Or _objDataTable.Rows(_y)(0).ToString = "/DLINE/" Then
                        _sBuilder_HTML.Append("<TABLE  Border=1>")

                        ' TRAČNICA 
                        _sBuilder_HTML.Append("<TR height=1 " & " style='height:1pt'>")

                        For idx = 1 To _nStevecStrani
                            _sBuilder_HTML.Append("<TD></TD>")
                        Next

                    ElseIf Left(_objDataTable.Rows(_y)(0).ToString.ToUpper, 7) = "/SLIKA/" Then
                        _sBuilder_HTML.Append("<TABLE Border=0>")

                    Else
                        _sBuilder_HTML.Append("<TABLE Border=0>")
                        ' Row height is MAXHEIGHTCRLF scaled by 5.91 and rounded. A value of 10
                        ' gives CInt(59.1) = 59.
                        _sBuilder_HTML.Append("<TR height=" & CInt(_objDataTable.Rows(_y)("MAXHEIGHTCRLF") * 5.91) & ">")
                    End If




                    _Pocakaj._Spremeni(_objDataTable.Rows(_y)("PAGE").ToString)

                    _x = 0
NaslednjaKolona:
                    ' _x advances by 1 at the bottom of the loop, or by 4 through the GoTo for an
                    ' empty text column.
                    While _x <= _objDataTable.Columns.Count - 1
                        If _x = _objDataTable.Columns.Count Then
                            Exit While
                        End If

                        ' Only columns whose name contains "Col" (a case-sensitive test) and is
                        ' not exactly "MaxCol" hold cell text. FontC and other columns are stepped
                        ' over one at a time.
                        If _objDataTable.Columns(_x).ColumnName.Contains("Col") And _objDataTable.Columns(_x).ColumnName <> "MaxCol" Then

                            If _objDataTable.Rows(_y)(_x).ToString = "" Then

                                ' DA IZPUSTIM PRAZNE STOLPCE, DA LAHKO IZVOZ IZVEDEM ČIM MANJ STOLPCEV
                                If _objDataTable.Rows(_y)(0).ToString = "/LINE/" Or _objDataTable.Rows(_y)(0).ToString = "/DLINE/" Then
                                Else
                                    ' An empty cell still emits an empty TD in ordinary rows, so
                                    ' later cells keep their column positions. Separator rows
                                    ' already have their full set of cells.
                                    _sBuilder_HTML.Append("<TD></TD>")
                                End If

                                ' Skips ColN and the three columns after it. The GoTo bypasses the
                                ' +1 at the end of the loop, so the next column tested is four
                                ' further on.
                                _x = _x + 4
                                GoTo NaslednjaKolona
                            Else
                                ' naredim vpise v izvozno datoteko   
                                _nCol = Replace(_objDataTable.Columns(_x).ColumnName, "Col", "")

                                ' In an image cell, the text after the first ';' is the image file
                                ' name. The image is saved into the current directory and
                                ' referenced by that absolute path.
                                If Left(_objDataTable.Rows(_y)(_x).ToString.ToUpper, 7) = "/SLIKA/" Then

                                    '          æ23792;/SLIKA/587_Logotip.bmpá  ->   Split on two parts, one for width and one for path 
                                    Dim _imDetalis As String = Split(_objDataTable.Rows(_y)(_x).ToString, ";")(1)

                                    ' Any file already at that path is removed so that Save writes
                                    ' a fresh copy of the image returned by
                                    ' _VrniSlikoFromLogotipi.
                                    If IO.File.Exists(CurDir.ToString & "\" & _imDetalis) Then
                                        IO.File.Delete(CurDir.ToString & "\" & _imDetalis)
                                    End If

                                    Dim _sImageLogoFullFileName As String = CurDir.ToString & "\" & _imDetalis

                                    Dim _im As Image = _VrniSlikoFromLogotipi(_imDetalis, False) ' Vrne Image type

                                    _im.Save(_sImageLogoFullFileName)  'save the image full path

                                    ' Both the row height and the shown image size are the pixel
                                    ' size divided by 3.3. A 330-pixel-high image gives a height
                                    ' of 100.
                                    _sBuilder_HTML.Append("<TR height=" & CInt(_im.Height / 3.3) & ">")

                                    _sBuilder_HTML.Append("<IMG SRC=""" & CurDir.ToString & "\" & Split(_objDataTable.Rows(_y)(_x).ToString, ";")(1) & """ width=" &
                                    CInt(_im.Width / 3.3) & " height=" & CInt(_im.Height / 3.3) & "/>")
                                    _im.Dispose()

                                ElseIf _objDataTable.Rows(_y)(_x).ToString <> "/LINE/" And _objDataTable.Rows(_y)(_x).ToString <> "/DLINE/" Then


                                    ' Whitespace-only values become empty, and line breaks become
                                    ' spaces so each cell stays on one line. The "ß" character is
                                    ' removed afterwards.
                                    If LTrim(_objDataTable.Rows(_y)(_x).ToString) <> "" Then
                                        _sHTMLRow = Replace(_objDataTable.Rows(_y)(_x).ToString, vbCrLf, " ")
                                    Else
                                        _sHTMLRow = ""
                                    End If

                                    _sHTMLRow = Trim(_sHTMLRow)
                                    If _sHTMLRow <> "" Then _sHTMLRow = Replace(_sHTMLRow, "ß", "")


                                    '-----------------DATE-----------------------------------------------------------------------------
                                    _bnumberISDATE = False
                                    ' A value counts as a date when characters 3 and 6 are both
                                    ' '.' or both '/' (a dd.mm.yyyy or dd/mm/yyyy layout) and
                                    ' IsDate accepts it. And binds tighter than Or, so the two
                                    ' separator pairs are alternatives.
                                    If ((Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And IsDate(_sHTMLRow)) Then
                                        _bnumberISDATE = True
                                    End If
                                    '------------------------------------------------------------------------------------------------------------------

                                    Dim _buNumber As Boolean = False
                                    ' Drops the first three characters of the column name to get
                                    ' its number, so "Col12" gives 12. Trim removes the leading
                                    ' space Str adds, so the lookup uses "FontC12".
                                    Dim _nX = CInt(Right(_objDataTable.Columns(_x).ColumnName, Len(_objDataTable.Columns(_x).ColumnName) - 3))

                                    ' When FontCn is empty the array is cleared, so colours and
                                    ' bold do not carry over from the previous cell.
                                    If _objDataTable.Rows(_y)("FontC" & Trim(Str(_nX))).ToString <> "" Then
                                        _arFontCharacteristic = Split(_objDataTable.Rows(_y)("FontC" & Trim(Str(_nX))).ToString, ";")
                                    Else
                                        _arFontCharacteristic = Nothing
                                    End If

                                    '------------------ LAST CELL ------------------------------------------------------------------------
                                    '====================================================================================================
                                    ' glej opombo zgoraj
                                    If (Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And _bnumberISDATE Then
                                    ElseIf (IsNumeric(_sHTMLRow) And (Left(_sHTMLRow, 1) <> "0" Or (Left(_sHTMLRow, 1) = "0" And (InStr(_sHTMLRow.ToString, ".") <> 0 Or InStr(_sHTMLRow.ToString, ",") <> 0)))) Then
                                        ' A value counts as a number, and is right-aligned, when
                                        ' it is not a date and IsNumeric accepts it, unless it
                                        ' starts with '0' and has no '.' or ','. So "12" and "0,5"
                                        ' are numbers, while "0123" and "0" stay text.
                                        _buNumber = True
                                    End If
                                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                                    Dim _ColorBack As Color, _ColorFore As Color
                                    _ColorBack = Color.White : _ColorFore = Color.Black
                                    ' The colour fields are optional. Field 5 is read only when
                                    ' the array has at least six entries and field 6 only with
                                    ' seven; otherwise white and black remain.
                                    If _arFontCharacteristic IsNot Nothing AndAlso UBound(_arFontCharacteristic) > 4 Then _ColorBack = Drawing.ColorTranslator.FromWin32(_arFontCharacteristic(5))
                                    If _arFontCharacteristic IsNot Nothing AndAlso UBound(_arFontCharacteristic) > 5 Then _ColorFore = Drawing.ColorTranslator.FromWin32(_arFontCharacteristic(6))

                                    _bnumberISDATE = False
                                    If ((Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And IsDate(_sHTMLRow)) Then
                                        _bnumberISDATE = True
                                    End If


                                    ' Encoding stops characters such as < and & from breaking the
                                    ' markup. The leading-zero checks further on still see the
                                    ' same digits.
                                    _sHTMLRow = System.Net.WebUtility.HtmlEncode(_sHTMLRow)
                                    Dim _sHTMLCell As String = "<TD"


                                    Dim _sBgcolor As String = ""
                                    Dim _sCOLOR1 As String = ""
                                    Dim _sCOLOR2 As String = ""
                                    Dim _sCOLOR3 As String = ""

                                    _sBgcolor = ""
                                    ' Barva ozadja
                                    If _ColorBack <> Color.White Then _sBgcolor = " bgcolor='" & ColorTranslator.ToHtml(_ColorBack) & "'"
                                    ' Barva znakov
                                    If _ColorFore <> Color.Black Then
                                        _sCOLOR1 = " style='color:" & ColorTranslator.ToHtml(_ColorFore) & "'"
                                        _sCOLOR2 = ""
                                    End If

                                    ' Only non-default colours produce attributes: bgcolor for a
                                    ' background other than white, and an inline style for text
                                    ' other than black. With both defaults, only a space is added.
                                    _sCOLOR3 = _sBgcolor + " " + _sCOLOR1

                                    If _arFontCharacteristic IsNot Nothing Then
                                        ' With FontC data, field 2 set to "True" wraps the value
                                        ' in B tags. Numbers align right, and text aligns left
                                        ' with NOWRAP.
                                        If _arFontCharacteristic(2) = "True" Then
                                            If _buNumber Then
                                                _sHTMLCell = _sHTMLCell & _sCOLOR3 + " align='right'><B>" + _sHTMLRow.ToString + "</B>" + _sCOLOR2
                                            Else
                                                _sHTMLCell = _sHTMLCell & _sCOLOR3 + " align='left' NOWRAP><B>" + _sHTMLRow.ToString + "</B>" + _sCOLOR2
                                            End If
                                        Else

                                            If _buNumber Then
                                                _sHTMLCell = _sHTMLCell & _sCOLOR3 + "  align='right'>" + _sHTMLRow.ToString + _sCOLOR2
                                            Else
                                                ' Digit-only text with a leading zero and no
                                                ' separator, such as 0123, is written with an
                                                ' apostrophe in front. A lone "0" gets one too,
                                                ' because the number rule rejects it.
                                                _sHTMLCell = _sHTMLCell & _sCOLOR3 & " align='left' NOWRAP>" & IIf(IsNumeric(_sHTMLRow.ToString) And Left(_sHTMLRow.ToString, 1) = "0" And InStr(_sHTMLRow.ToString, ".") = 0 And InStr(_sHTMLRow.ToString, ",") = 0, "'", "") & _sHTMLRow.ToString & _sCOLOR2
                                            End If
                                        End If
                                    Else
                                        If _buNumber Then
                                            _sHTMLCell = _sHTMLCell & _sCOLOR3 + " align='right'>" + _sHTMLRow.ToString + _sCOLOR2
                                        Else
                                            ' Without FontC data, a text cell uses align='char'
                                            ' instead of left.
                                            _sHTMLCell = _sHTMLCell & _sCOLOR3 & " align='char' NOWRAP>" & IIf(IsNumeric(_sHTMLRow.ToString) And Left(_sHTMLRow.ToString, 1) = "0" And InStr(_sHTMLRow.ToString, ".") = 0 And InStr(_sHTMLRow.ToString, ",") = 0, "'", "") & _sHTMLRow.ToString & "" & _sCOLOR2
                                        End If
                                    End If

                                    _sHTMLCell &= "</TD>"


                                    _sBuilder_HTML.Append(_sHTMLCell)

                                End If
                            End If

                        End If
                        _x = _x + 1
                    End While

                    ' Closes the row and its table. An image row's TR exists only if one of its
                    ' cells produced an image.
                    _sBuilder_HTML.Append("</TR>")
                    _sBuilder_HTML.Append("</TABLE>")

                Next
                _sBuilder_HTML.Append("</html>")

            Else

                ' Plain-table export: a bordered table with one row of bold column names, then a
                ' single bordered table holding all data rows.
                If Not _objPodatkiDT Is Nothing Then

                    _sBuilder_HTML.Append("<TABLE Border=1>")

                    _sBuilder_HTML.Append("<TR>")

                    For _y = 0 To _objPodatkiDT.Columns.Count - 1
                        _sBuilder_HTML.Append("<TD><B>" + _objPodatkiDT.Columns(_y).ColumnName + "</B></TD>")
                    Next

                    _sBuilder_HTML.Append("</TR>")
                    _sBuilder_HTML.Append("</TABLE>")

                    _sBuilder_HTML.Append("<TABLE Border=1>")

                    ' Here _x is the row index and _y the column index, the reverse of the layout
                    ' path.
                    For _x = 0 To _objPodatkiDT.Rows.Count - 1

                        _sBuilder_HTML.Append("<TR>")

                        _Pocakaj._Spremeni(_x)

                        For _y = 0 To _objPodatkiDT.Columns.Count - 1

                            If LTrim(_objPodatkiDT.Rows(_x)(_y).ToString) <> "" Then
                                _sHTMLRow = Replace(_objPodatkiDT.Rows(_x)(_y).ToString, vbCrLf, " ")
                            Else
                                _sHTMLRow = ""
                            End If

                            _sHTMLRow = Trim(_sHTMLRow)
                            If _sHTMLRow <> "" Then _sHTMLRow = Replace(_sHTMLRow, "ß", "")

                            '-----------------DATE-----------------------------------------------------------------------------
                            _bnumberISDATE = False
                            If ((Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And IsDate(_sHTMLRow)) Then
                                _bnumberISDATE = True
                            End If
                            '------------------------------------------------------------------------------------------------------------------

                            '------------------ LAST CELL ------------------------------------------------------------------------
                            _bnumber = False
                            '====================================================================================================
                            ' glej opombo zgoraj
                            If (Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And _bnumberISDATE Then
                            ElseIf (IsNumeric(_sHTMLRow) And (Left(_sHTMLRow, 1) <> "0" Or (Left(_sHTMLRow, 1) = "0" And (InStr(_sHTMLRow.ToString, ".") <> 0 Or InStr(_sHTMLRow.ToString, ",") <> 0 Or Len(_sHTMLRow.ToString) = 1)))) Then
                                ' Unlike the layout path, a single "0" counts as a number here
                                ' because of the Len = 1 clause, so it is right-aligned with no
                                ' apostrophe.
                                _bnumber = True
                            End If
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                            _bnumberISDATE = False
                            If ((Mid(_sHTMLRow, 3, 1) = "." And Mid(_sHTMLRow, 6, 1) = "." Or Mid(_sHTMLRow, 3, 1) = "/" And Mid(_sHTMLRow, 6, 1) = "/") And IsDate(_sHTMLRow)) Then
                                _bnumberISDATE = True
                            End If

                            If _bnumber Then
                                _sBuilder_HTML.Append("<TD  align='right'>" + _sHTMLRow.ToString + "</TD>")
                            Else
                                ' Only text cells are HTML-encoded here. Number cells are appended
                                ' as they stand.
                                _sBuilder_HTML.Append("<TD align='left' NOWRAP>" & IIf(IsNumeric(_sHTMLRow.ToString) And Left(_sHTMLRow.ToString, 1) = "0" And InStr(_sHTMLRow.ToString, ".") = 0 And InStr(_sHTMLRow.ToString, ",") = 0, "'", "") & System.Net.WebUtility.HtmlEncode(_sHTMLRow) & "</TD>")
                            End If

                        Next

                        _sBuilder_HTML.Append("</TR>")
                    Next

                    _sBuilder_HTML.Append("</TABLE>")

                    _sBuilder_HTML.Append("</html>")
                End If
            End If

            ' ----------------------------
            Dim _bOdpriOO As Boolean = False


            ' Using disposes the HDABase once the setting has been read.
            Using _oDABase As New HDABase("P", 120)
                ' Single quotes in the user name are doubled so the SQL literal stays intact. The
                ' first row must have VREDNOST equal to 1 to choose OpenOffice; no row leaves the
                ' default.
                _oDABase._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                _oDABase._FillDataReader()

                If _oDABase._objDataReader.HasRows Then
                    _oDABase._objDataReader.Read()
                    If _oDABase._objDataReader("VREDNOST") = 1 Then
                        _bOdpriOO = True
                    End If
                End If
            End Using

            ' A name that already ends in .xls or .xlsx is written as given; otherwise it gets
            ' .xls whatever the OFFICE2007 setting, as a spreadsheet program refuses HTML named
            ' .xlsx. The content is HTML either way.
            If _Right(_sOutputFileName, 4).ToUpper = ".XLS" Or _Right(_sOutputFileName, 5).ToUpper = ".XLSX" Then
                ' A name that already has an extension is overwritten. The content is UTF-16, as
                ' Encoding.Unicode gives.
                sr = New StreamWriter(_sOutputFileName, False, System.Text.Encoding.Unicode)
            Else
                ' Append mode here starts from an empty file only because name.xls was deleted at
                ' the top.
                sr = New StreamWriter(_sOutputFileName & ".xls", True, System.Text.Encoding.Unicode)
            End If
            sr.Write(_sBuilder_HTML.ToString)
            ' Close flushes the writer, so the file is complete before either viewer opens it.
            sr.Close()

            If _bOdpriOO Then
                ' Uses the same extension rule as the writer, so OpenOffice receives the path that
                ' was actually written.
                If _Right(_sOutputFileName, 4).ToUpper <> ".XLS" And _Right(_sOutputFileName, 5).ToUpper <> ".XLSX" Then
                    _sOutputFileName = _sOutputFileName & ".xls"
                End If

                _OdpriOpenOffice(_sOutputFileName)
            Else
                'odpret excel, ki ga naredi iz html
                ' zato sem naredil in tako vedno odpre nov EXCEL

                Dim p As System.Diagnostics.Process

                ' Kills every EXCEL process whose main window title is empty before the new one
                ' starts. Processes showing a titled window are left running.
                For Each p In System.Diagnostics.Process.GetProcessesByName("EXCEL")
                    If p.MainWindowTitle = "" Then
                        p.Kill()
                    End If

                Next

                Dim newProcess As New System.Diagnostics.Process()
                ' The process FileName follows the same extension rule as the writer, so it names
                ' the file on disk.
                If _Right(_sOutputFileName, 4).ToUpper = ".XLS" Or _Right(_sOutputFileName, 5).ToUpper = ".XLSX" Then
                    newProcess.StartInfo.FileName = _sOutputFileName
                Else
                    newProcess.StartInfo.FileName = _sOutputFileName & ".xls"
                End If

                newProcess.Start()
                ' Dispose releases only the Process object; the started program keeps running.
                newProcess.Dispose()
                newProcess = Nothing

            End If

            '===============================================================================================================
        Catch ex As Exception
            ' Failures go only to _HisLog. If the failure comes after writing, the file stays on
            ' disk and the caller is not told.
            _HisLog(ex.Message & " / " & ex.ToString & " StackTrace: " & ex.StackTrace.ToString, False)
        Finally
            ' Finally also runs after the Exit Sub in the open-file prompts, so the dialog is
            ' always closed and disposed.
            _Pocakaj.Close()
            _Pocakaj.Dispose()
            _Pocakaj = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Opens the file through late-bound COM automation. The ServiceManager creates a Desktop,
    ''' which loads the file URL into a new "_blank" frame with search flags 0 and three property
    ''' values.
    ''' </summary>
    Public Sub _OdpriOpenOffice(_sFullPathImeDatoteke As String)

        ' Dim args(2) gives three Object slots, indices 0 to 2, filled below before the load call.
        Dim args(2)

        '###################################################
        '#### OPEN OFFICE ##################################
        Dim oServiceManager = CreateObject("com.sun.star.ServiceManager")
        Dim oDesktop = oServiceManager.createInstance("com.sun.star.frame.Desktop")

        ' nekaj kar se v arg naloži pred odprtjem datoteke v OO
        '---------------------------------------------
        args(0) = _MakePropertyValue("ReadOnly", False)
        args(1) = _MakePropertyValue("Password", "secret")
        args(2) = _MakePropertyValue("Hidden", False)
        '---------------------------------------------
        Dim oDoc

        ' The path must first go through _ConvertToUrl, because loadComponentFromURL takes a URL
        ' rather than a Windows path.
        oDoc = oDesktop.loadComponentFromURL(_ConvertToUrl(_sFullPathImeDatoteke),
                                                   "_blank", 0, args)

    End Sub

    Public Function _ConvertToUrl(ByVal strFile) As String
        strFile = Replace(strFile, "\", "/")
        ' Runs after the backslash step, so the drive colon becomes '|' without touching the new
        ' slashes.
        strFile = Replace(strFile, ":", "|")
        strFile = Replace(strFile, " ", "%20")
        ' The three slashes give an empty host followed by the drive path.
        strFile = "file:///" + strFile
        Return strFile
    End Function

End Module
