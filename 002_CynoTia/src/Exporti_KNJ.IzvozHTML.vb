' Writes a report held in a DataTable as an HTML page of absolutely positioned blocks, and builds
' an Excel chart and a chart macro through Office interop. _IzvozHTML walks every row and column
' and turns each cell into text, a horizontal rule or an image. It hands each one to _TekstHTML,
' _CrtaHTML or _SlikaHTML, and each of these appends one element to the StreamWriter it is given.
' Positions are stored row values multiplied by 2.835 and by the shared factor _nFaktorHTML, which
' _IzvozHTML sets before any helper runs. IzdelavaGrafa and _CreateMacro work on an Excel workbook
' the caller already holds open and have no part in the HTML path.
Imports Microsoft.Office.Interop

Imports System.IO

Partial Module Exporti_KNJ

    ''' <summary>
    ''' Builds &lt;name&gt;.HTML from the table's rows, with each row's "page" stacking it below
    ''' earlier pages, then opens the result. With no table but a table or query name, it only runs
    ''' a SELECT INTO and writes an empty page body. Any exception is logged and ends the export, so
    ''' the page is not opened.
    ''' </summary>
    Public Sub _IzvozHTML(_sOutputFileName As String, Optional _objDataTable As DataTable = Nothing, Optional _sImeTabQery As String = "", Optional _bLezeciList As Boolean = False)
        Dim _sOutputFileHT As String

        _sOutputFileHT = _sOutputFileName & ".HTML"

        Dim _objFajli As New IO.FileInfo(_sOutputFileHT)

        Dim _objPoc As New Pocakaj

        Dim _objFormaZaTest As New Windows.Forms.Form
        Dim _objGrafikaHTML As Graphics = Nothing

        Dim _objPrintAja As New Printing.PrintDocument

        Try
            ' The writer below opens in append mode, so an old file is removed first; otherwise
            ' new markup would be added after the old.
            If _objFajli.Exists Then _objFajli.Delete()
            ' The helpers also read this shared factor, so it must be set before any of them is
            ' called.
            _nFaktorHTML = 1.32

            ' The progress window shows each row's page number as the loop moves through the rows.
            _objPoc.Show()
            _objPoc._sNaslov = "IZVOZ V HTML"
            _objPoc._Spremeni("1")

            Using _objWriter As New StreamWriter(_sOutputFileHT, True)

            ' A hidden form only supplies a Graphics to measure text with; in millimetre units,
            ' MeasureString returns widths in millimetres.
            _objGrafikaHTML = _objFormaZaTest.CreateGraphics()
            _objGrafikaHTML.PageUnit = GraphicsUnit.Millimeter

            Dim _nStevec1 As Integer
            Dim _nStevec2 As Integer
            Dim _sHPageNo As String
            Dim _nPageHeight As Decimal
            Dim _nPageWidht As Decimal
            Dim _nHoriBreak As Decimal
            Dim _nUkupniHoribreak As Decimal = 0

            Dim _nCurrentX As Decimal
            Dim _nCurrentY As Decimal
            Dim _nPrejsnjiCurrentY As Decimal
            Dim _nCurrentX2 As Decimal
            Dim _nHeight As Decimal
            Dim _sTemp As String
            Dim _sTemper As String
            Dim _nStolpec As Integer
            Dim _nWidth As Decimal
            Dim _nPomocniMaxHeight As Decimal
            Dim _nRobovi As Decimal

            Dim _nPageStart As Decimal
            Dim _oFontDO As Font
            Dim _nFontWidth As Decimal
            Dim _nFontHeight As Decimal
            Dim _sPoravnava As String
            Dim _nBorder As Double

            Dim _nMarginLines As Decimal
            Dim _npomdlin As Decimal

            Dim _sKoncnoIme As String

            ' Each page band is 25.515 × 1.32 = 33.6798 px high, and the same amount is added as a
            ' gap at each page change.
            _nPageHeight = 25.515 * _nFaktorHTML
            _nMarginLines = 25.515 * _nFaktorHTML

            _objWriter.WriteLine("<html>")
            _objWriter.WriteLine("<head>")
            _objWriter.WriteLine("<meta http-equiv='Content-Type' content='text/css; charset=utf-8'>")
            _objWriter.WriteLine("<title>" & _sOutputFileHT & "</title>")
            _objWriter.WriteLine("<style type='text/css'>")
            _objWriter.WriteLine("BR.page {page-break-after:always}")
            _objWriter.WriteLine("body.myclass{")
            _objWriter.WriteLine("background-color: #FEFFD9")
            _objWriter.WriteLine("}")
            _objWriter.WriteLine("</style>")
            _objWriter.WriteLine("</head>")
            _objWriter.WriteLine("<body class='myclass'>")
            If Not _objDataTable Is Nothing Then
                For _nStevec1 = 0 To _objDataTable.Rows.Count - 1
                    _nPomocniMaxHeight = 0
                    _nCurrentX = 0
                    _objPoc._Spremeni(_objDataTable.Rows(_nStevec1)("PAGE").ToString)
                    ' Row height in px, for example maxheight 5 gives 5 × 2.835 × 1.32 = 18.711.
                    _nHeight = _objDataTable.Rows(_nStevec1)("maxheight") * 2.835 * _nFaktorHTML
                    If Not _nStevec1 - 1 < 0 Then
                        ' _nHoribreak still holds the previous row's scaled currenty, so at a page
                        ' change the running offset grows by where the last page ended plus the
                        ' margin. For example, 60 + 33.6798 moves all later rows down 93.6798 px.
                        If _objDataTable.Rows(_nStevec1)("page") <> _objDataTable.Rows(_nStevec1 - 1)("page") Then _nUkupniHoribreak = _nUkupniHoribreak + _nHoribreak + _nMarginLines
                    End If
                    For _nStevec2 = 0 To _objDataTable.Columns.Count - 1
                        ' Page 3 starts at 33.6798 × 2 = 67.3596 px; the final top is this start
                        ' plus the row's own offset and the running offset.
                        _nCurrentY = (_nPageHeight * (_objDataTable.Rows(_nStevec1)("page") - 1))
                        _nPageStart = _nCurrentY
                        _nHoribreak = _objDataTable.Rows(_nStevec1)("currenty") * 2.835 * _nFaktorHTML
                        _nCurrentX2 = mDic.JeNul(_objDataTable.Rows(_nStevec1)("currentX2"), 0) * 2.835 * _nFaktorHTML
                        ' Only non-empty data columns named like Col1, Col2 reach this branch;
                        ' MaxCol is excluded by name.
                        If _objDataTable.Columns(_nStevec2).ColumnName.Contains("Col") And _objDataTable.Columns(_nStevec2).ColumnName <> "MaxCol" And _objDataTable.Rows(_nStevec1)(_nStevec2).ToString <> "" Then
                            ' Image cells hold "/SLIKA/;name"; the part after the first ';' is the
                            ' image name.
                            If Left(_objDataTable.Rows(_nStevec1)(_nStevec2).ToString.ToUpper, 7) = "/SLIKA/" Then
                                Call _SlikaHTML(_objWriter, Split(_objDataTable.Rows(_nStevec1)(_nStevec2).ToString, ";")(1), _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak, _nCurrentX2, _nHeight)
                            Else
                                ' A rule marker inside a data column produces no output; rules are
                                ' drawn only from the other branch below.
                                If _objDataTable.Rows(_nStevec1)(_nStevec2).ToString = "/LINE/" Or _objDataTable.Rows(_nStevec1)(_nStevec2).ToString = "/DLINE/" Then
                                Else
                                    _sTemp = _objDataTable.Columns(_nStevec2).ColumnName
                                    _sTemp = Replace(_sTemp, "Col", "")
                                    ' The column number comes from the name, so "Col3" gives 3 and
                                    ' selects fontc3, cxc3 and Porc3 for that cell.
                                    _nStolpec = _sTemp
                                    _sTemper = _objDataTable.Rows(_nStevec1)(_nStevec2).ToString
                                    ' Columns past the row's MAXCOL are ignored even when they
                                    ' hold text.
                                    If _nStolpec <= CInt(_objDataTable.Rows(_nStevec1)("MAXCOL").ToString) Then
                                        Dim _fbstyle As FontStyle
                                        _fbstyle = FontStyle.Regular

                                        ' The fontcN value must hold at least three ';' parts:
                                        ' family, size and bold; a missing italic or underline
                                        ' part counts as not set. With fewer parts the index
                                        ' fails and the whole export ends in the Catch.
                                        Dim _sPodatki() As String = Split(_objDataTable.Rows(_nStevec1).Item("fontc" & _nStolpec).ToString, ";")
                                        If _sPodatki(2) = "True" Then _fbstyle = _fbstyle Or FontStyle.Bold
                                        If UBound(_sPodatki) > 2 AndAlso _sPodatki(3) = "True" Then _fbstyle = _fbstyle Or FontStyle.Italic
                                        If UBound(_sPodatki) > 3 AndAlso _sPodatki(4) = "True" Then _fbstyle = _fbstyle Or FontStyle.Underline
                                        ' The point size is scaled by the same factor as
                                        ' positions, so 10 becomes 13.2.
                                        _oFontDO = New Font(_sPodatki(0), CSng(CDbl(_sPodatki(1)) * _nFaktorHTML), _fbstyle)
                                        Dim xxx As SizeF = _objGrafikaHTML.MeasureString(_sTemper, _oFontDO)
                                        _oFontDO.Dispose()
                                        ' A measured width of 20 mm becomes 20 × 2.835 × 1.32 =
                                        ' 74.844 px, which _TekstHTML needs to shift right- or
                                        ' centre-aligned text.
                                        _nWidth = CDec(xxx.Width * 2.835 * _nFaktorHTML)
                                        ' cxc is the cell's anchor; for right or centre alignment
                                        ' _TekstHTML moves the left edge back by this measured
                                        ' width.
                                        _nCurrentX = _objDataTable.Rows(_nStevec1).Item("cxc" & _nStolpec).ToString * 2.835 * _nFaktorHTML

                                        Call _TekstHTML(_objWriter, _sTemper, _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak, _objDataTable.Rows(_nStevec1).Item("fontc" & _nStolpec).ToString, _nHeight, _nWidth, Nothing, Nothing, _objDataTable.Rows(_nStevec1).Item("Porc" & _nStolpec).ToString, Nothing, _nRobovi, CInt(_nCurrentX2))
                                    End If
                                End If
                            End If

                        Else
                            ' Non-data columns can hold rule or image markers, drawn from the
                            ' row's first column position cxc1 out to currentX2.
                            If _objDataTable.Rows(_nStevec1)(_nStevec2).ToString = "/LINE/" Then
                                _nCurrentX = _objDataTable.Rows(_nStevec1).Item("cxc1").ToString * 2.835 * _nFaktorHTML
                                Call _CrtaHTML(_objWriter, _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nCurrentX2, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nRobovi)
                                ' Each single rule pushes every later element down 1.9845 px, so
                                ' rows after it don't overlap it.
                                _nUkupniHoribreak = _nUkupniHoribreak + 1.9845
                            ElseIf _objDataTable.Rows(_nStevec1)(_nStevec2).ToString = "/DLINE/" Then
                                _nCurrentX = _objDataTable.Rows(_nStevec1).Item("cxc1").ToString * 2.835 * _nFaktorHTML
                                Call _CrtaHTML(_objWriter, _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nCurrentX2, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nRobovi)
                                ' A double rule emits the same rule twice at the same spot and
                                ' adds no extra vertical offset.
                                Call _CrtaHTML(_objWriter, _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nCurrentX2, _nHoribreak + _nPageStart + _nUkupniHoribreak - 5, _nRobovi)
                            ElseIf Mid(_objDataTable.Rows(_nStevec1)(_nStevec2).ToString, 1, 7) = "/SLIKA/" Then

                                _nCurrentX = _objDataTable.Rows(_nStevec1).Item("cxc1").ToString * 2.835 * _nFaktorHTML
                                Call _SlikaHTML(_objWriter, Split(_objDataTable.Rows(_nStevec1)(_nStevec2).ToString, ";")(1), _nCurrentX, _nHoribreak + _nPageStart + _nUkupniHoribreak, _nCurrentX2, _nHeight)
                            End If
                        End If

                    Next

                Next
            Else
                ' This branch writes no markup; it copies the named table or query into a new
                ' table named after the output file.
                If Not _sImeTabQery = "" Then
                    Using _objHdaT As New HDABase("E", 120)
                        _objHdaT._sSQL = "select * into " & _sOutputFileName & " from " & _sImeTabQery
                        _objHdaT._ExecuteStoredProcedure()

                    End Using
                End If

            End If

            ' Closing tags are written only when the whole loop succeeded, because any failure
            ' jumps to the Catch.
            _objWriter.WriteLine("</body>")
            _objWriter.WriteLine("</html>")
            _objWriter.Close()
            End Using

            ' Opens the finished page with the program registered for .html files.
            Process.Start(_sOutputFileName & ".html")
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            ' Runs on success and on failure alike, so the measuring surface, the form and the
            ' progress window are always released.
            If _objGrafikaHTML IsNot Nothing Then _objGrafikaHTML.Dispose()
            _objFormaZaTest.Dispose()
            _objPoc.Close()
            _objPoc.Dispose()
            _objPoc = Nothing
            _objPrintAja.Dispose()
            _objPrintAja = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one text cell as an absolutely positioned DIV whose left edge depends on the
    ''' alignment code. Right alignment ("D" or "R") uses x − width; centre uses x − width × 1.1 /
    ''' 2. For example, x 100 and width 40 give 60 for right and 78 for centre.
    ''' </summary>
    Private Sub _TekstHTML(ByRef _objWriter As IO.StreamWriter, Rtext As String, Rcurrentx As String, Rcurrenty As String, _sFont As String, Rheight As String, _nWidth As String, Rbackcolor As Object, Rforecolor As Object, _sPoravanava As String, xokvir As Object, _nFontFaktor As Decimal, _nCurrentX2 As Integer)
        Dim _sTekstySMin As String
        Dim _sTekstyS As String
        Dim _sFontTegovi As String

        Dim _nPomC As Decimal = CDec(Rcurrentx)
        Dim _sPoravnav As String

        If _sPoravanava = "D" Or _sPoravanava = "R" Then
            _sPoravnav = "align='right' "
            _nPomC = _nPomC - _nWidth
        ElseIf _sPoravanava = "C" Then
            _sPoravnav = "align='center'"
            _nPomC = _nPomC - ((_nWidth * 1.1) / 2)
        Else

            _sPoravnav = ""
        End If

        Dim _OsnpodStyle() As String
        Dim _sTeg As String
        ' The font string is split on ';' as family, size, bold, italic, underline; once there are
        ' at least two parts, parts 0 to 4 are all read.
        _OsnpodStyle = Split(_sFont, ";")
        _sTekstySMin = ""
        If _OsnpodStyle.Length > 1 Then
            _sTekstySMin = "Style = 'font-family: " & _OsnpodStyle(0) & ";"
            ' Numbers become text in the current culture, so a decimal comma is swapped for a dot
            ' to keep the CSS valid.
            _sTekstySMin = _sTekstySMin & " font-size: " & Replace((CDbl(_OsnpodStyle(1)) * _nFaktorHTML), ",", ".") & "px" & ";"
            _sTekstySMin = _sTekstySMin & " font-weight: " & IIf(CBool(_OsnpodStyle(2)) = True, "bold", "normal") & ";"
            _sTekstySMin = _sTekstySMin & " font-style: " & IIf(CBool(_OsnpodStyle(3)) = True, "italic", "normal") & ";"
            _sTekstySMin = _sTekstySMin & " text-decoration: " & IIf(CBool(_OsnpodStyle(4)) = True, "underline", "none") & ";"
        End If
        _sTekstySMin = _sTekstySMin & "' "

        ' Top, left and width come from the caller already scaled to px.
        _sTekstyS = "<DIV style='position: absolute; "
        _sTekstyS = _sTekstyS & "top:" & Replace(Rcurrenty, ",", ".") & "px; "
        _sTekstyS = _sTekstyS & "left:" & Replace(_nPomC, ",", ".") & "px; "
        _sTekstyS = _sTekstyS & "width:" & Replace(_nWidth, ",", ".") & "px; "
        _sTekstyS = _sTekstyS & "'>"

        'Odstraniti sum hICis
        Rtext = Replace(Rtext, "ß", " ")

        ' pre keeps runs of spaces in the text, and the text passes through _cp1250_UTF8 before
        ' being written.
        _objWriter.WriteLine(_sTekstyS & "<pre><P " & _sPoravnav & _sTekstySMin & ">" & _cp1250_UTF8(Rtext) & "</P></pre></DIV>")
    End Sub

    ''' <summary>
    ''' Draws a horizontal rule starting at (x1, y1), with its width as x2 − x1; for example, x1 10
    ''' and x2 150 give a 140px rule.
    ''' </summary>
    Private Sub _CrtaHTML(ByRef _objWriter As IO.StreamWriter, Rcurrentx1 As Object, Rcurrenty1 As Object, Rcurrentx2 As Object, Rcurrenty2 As Object, _nFontFaktor As Decimal)

        Dim _sTekstyS As String
        Dim _sTempNotri As String
        _sTekstyS = ""

        _sTekstyS = "<DIV style='position: absolute; "
        _sTekstyS = _sTekstyS & "top:" & Replace(Rcurrenty1, ",", ".") & "px; "
        _sTekstyS = _sTekstyS & "left:" & Replace(Rcurrentx1, ",", ".") & "px; "
        _sTekstyS = _sTekstyS & "'>"
        _sTempNotri = Replace((Rcurrentx2 - Rcurrentx1), ",", ".") & "px;"

        _objWriter.WriteLine("")
        _objWriter.WriteLine(_sTekstyS & "<HR noshade size='1' width='" & _sTempNotri & "' align='center'></DIV>")
    End Sub

    ''' <summary>
    ''' Writes an image to disk as JPEG and places an img tag for it at the given position. The
    ''' width argument receives the caller's currentX2 value.
    ''' </summary>
    Private Sub _SlikaHTML(ByRef _objWriter As IO.StreamWriter, Sime As Object, Scurrentx As Object, Scurrenty As Object, Swidth As Object, Sheight As Object)
        Dim _StemperPom As String = Sime
        Dim _ObjGrafikaPDF As Image

        ' A name that doesn't exist as given is redirected under AppVars._gsPotDoIzpisov. Any file
        ' already at the target path is deleted first, so Save writes a new file.
        If Not (File.Exists(_StemperPom)) Then
            If (File.Exists(AppVars._gsPotDoIzpisov & "\" & _StemperPom)) Then File.Delete(AppVars._gsPotDoIzpisov & "\" & _StemperPom)
            _StemperPom = AppVars._gsPotDoIzpisov & "\" & _StemperPom
        Else
            File.Delete(_StemperPom)
        End If

        ' The image is looked up by its original name, not by the resolved path.
        _ObjGrafikaPDF = HiBrowseModul._VrniSlikoFromLogotipi(CStr(Sime), False)
        _ObjGrafikaPDF.Save(_StemperPom, Imaging.ImageFormat.Jpeg)
        _ObjGrafikaPDF.Dispose()
        _ObjGrafikaPDF = Nothing

        ' src uses the name as given, so a relative name resolves against the HTML file's folder.
        _objWriter.WriteLine("<p style='position:absolute; left:" & Trim(Replace(Scurrentx, ",", ".")) & "px; top:" & Replace(Scurrenty, ",", ".") & "px'>" & "<img height='" & Replace(Sheight, ",", ".") & "px' width='" & Replace(Swidth, ",", ".") & "px' src='" & Sime & "'>" & "</p>")
    End Sub

    ''' <summary>
    ''' Charts column E against labels in column B over the first to last rows whose Status is
    ''' "NAVADNA", ignoring case.
    ''' </summary>
    Private Sub IzdelavaGrafa(ByRef _objDT As DataTable, ByRef _objSheet As Excel.Worksheet, ByRef _objBook As Excel.Workbook, ByRef _ObjExcel As Excel.Application)
        Dim Rng As Excel.Range
        Dim myChart As Excel.Chart
        Dim objSeries As Excel.Series
        Dim _Rangetemp As Object
        Dim _RangeString As String


        Dim _nStartRow As Long = 0
        Dim _nEndRow As Long = 0
        ' Makes sure a second worksheet exists, adding one when the book has only one.
        If _objBook.Worksheets.Count > 1 Then
            _Rangetemp = _objBook.Worksheets(2)
        Else
            _objBook.Worksheets.Add()
            _Rangetemp = _objBook.Worksheets(2)
        End If

        If Not _objDT Is Nothing Then
            For _nStevec As Long = 0 To _objDT.Rows.Count - 1
                If _objDT.Rows(_nStevec)("Status").ToString.ToUpper = "NAVADNA" Then
                    ' Sheet rows are the table index plus one, so table row 0 maps to sheet row 1;
                    ' rows between the first and last match are included even if their status
                    ' differs.
                    If _nStartRow = 0 Then _nStartRow = _nStevec + 1
                    _nEndRow = _nStevec + 1
                End If
            Next
        End If

        _RangeString = "E" & Trim(Str(_nStartRow)) & ":E" & Trim(Str(_nEndRow))

        Rng = _objSheet.Range(_RangeString)
        myChart = _objSheet.Parent.Charts.Add
        myChart.Activate()
        With myChart
            .ChartType = Excel.XlChartType.xl3DColumnClustered

            .SetSourceData(Rng)
            .PlotBy = Excel.XlRowCol.xlColumns
            .Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).CategoryType = Excel.XlCategoryType.xlCategoryScale

            ' The first series takes its category labels from column B over the same row span as
            ' the data.
            objSeries = .SeriesCollection(1)
            objSeries.XValues = _objSheet.Range("B" & Trim(Str(_nStartRow)) & ":B" & Trim(Str(_nEndRow)))
            ' The finished chart is moved onto its own chart sheet.
            .Location(Where:=Excel.XlChartLocation.xlLocationAsNewSheet)
        End With
        myChart = Nothing
        Rng = Nothing
    End Sub

    ''' <summary>
    ''' Adds a VBA module holding the KreirajGrafMacro macro, which charts the fixed range E12:E20
    ''' of Sheet1 as a 3D clustered column chart. Adding it needs access to the workbook's
    ''' VBProject; an exception only shows a message box. The steps after the Try run either way.
    ''' </summary>
    Public Sub _CreateMacro(ByRef _objExcel As Excel.Application, ByRef _objBook As Excel.Workbook)
        Dim objModule As VBIDE.VBComponent
        Dim lngLine As Long
        Try
            objModule = _objBook.VBProject.VBComponents.Add(VBIDE.vbext_ComponentType.vbext_ct_StdModule)
            ' The macro lines are joined with vbCr before AddFromString inserts them.
            Dim sCode As String = "sub KreirajGrafMacro()" & vbCr &
                "    Range(""E12:E20"").Select " & vbCr &
                " Charts.Add " & vbCr &
                " ActiveChart.ChartType = xl3DColumnClustered " & vbCr &
                " ActiveChart.SetSourceData Source:=Sheets(""Sheet1"").Range(""E12:E20""), PlotBy :=xlColumns " & vbCr &
                " ActiveChart.Location Where:=xlLocationAsNewSheet  " & vbCr &
                " With ActiveChart " & vbCr &
                "  .HasAxis(xlCategory) = True " & vbCr &
                "  .HasAxis(xlSeries) = False " & vbCr &
                "  .HasAxis(xlValue) = True " & vbCr &
                " End With " & vbCr &
                " ActiveChart.Axes(xlCategory).CategoryType = xlAutomatic " & vbCr &
                "end sub"
            objModule.CodeModule.AddFromString(sCode)

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "Error")
        End Try
        ' Hands the Excel instance to the user, so it stays open under the user's control.
        _objExcel.UserControl = True
        objModule = Nothing
        GC.Collect()
    End Sub
End Module
