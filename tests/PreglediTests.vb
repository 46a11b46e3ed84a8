Imports CynoTia
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Dictionary reports, their exports, the charts and mailing a report as PDF.</summary>
<Collection("Baza")>
Public Class PreglediTests
    ''' <summary>The text of each laid-out line of one kind, its cells joined by "|".</summary>
    Private Shared Function _Vrstice(ByVal dt As DataTable, ByVal sStatus As String, Optional ByVal nStran As Integer = 0) As List(Of String)
        ' Rows are picked by Status and, when nStran is above zero, also by Page, so 0 means every
        ' page; each row's cells Col1 to Col&lt;MaxCol&gt; are each followed by "|", so cells "2",
        ' "Kladivo 500 g" and "KOS" give "2|Kladivo 500 g|KOS|", trailing bar included.
        Dim a As New List(Of String)
        For Each dr As DataRow In dt.Select("Status='" & sStatus & "'" & If(nStran > 0, " and Page=" & nStran, ""))
            Dim s As String = ""
            ' Only the first MaxCol cells of a row are read, so columns past it are ignored even
            ' when the table has more Col columns.
            For k As Integer = 1 To JeNul(dr("MaxCol"), 0)
                s &= dr("Col" & k).ToString & "|"
            Next
            a.Add(s)
        Next
        Return a
    End Function

    ''' <summary>The conditions form of a report as the menu would show it, with typed values.</summary>
    Private Shared Function _Pogoji(ByVal sDic As String, ByVal ParamArray aVrednosti() As String) As PreglediPogoji
        ' Values come in pairs of condition text and typed value, so
        ' ("b.GRUPA='&lt;&lt;vrednost&gt;&gt;'", "ORO") fills that one field with ORO.
        Dim pg As New PreglediPogoji
        pg._sTabelaDic = sDic
        pg._Azuriraj()
        For i As Integer = 0 To aVrednosti.Length - 1 Step 2
            ' The three-argument _VAR writes the value into the form's field keyed by the
            ' condition text; the two-argument form used elsewhere reads one back.
            mDic._VAR(aVrednosti(i), pg, aVrednosti(i + 1))
        Next
        Return pg
    End Function

    ''' <summary>The text a PDFsharp file shows: its glyphs read back through the fonts' ToUnicode maps.</summary>
    Private Shared Function _BesediloPdf(ByVal sDat As String) As String
        ' First pass: every dictionary that has a stream is scanned for one-glyph map entries of
        ' the form &lt;gggg&gt;&lt;gggg&gt;&lt;uuuu&gt;, and each glyph code is mapped to the
        ' character the last group gives in hex.
        Dim doc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(sDat, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
        Dim aZnaki As New Dictionary(Of String, String), sVse As New Text.StringBuilder
        For Each o As PdfSharp.Pdf.PdfObject In doc.Internals.GetAllObjects()
            Dim d As PdfSharp.Pdf.PdfDictionary = TryCast(o, PdfSharp.Pdf.PdfDictionary)
            If d Is Nothing OrElse d.Stream Is Nothing Then Continue For
            ' The raw unfiltered stream bytes are turned into text only so the two regexes can
            ' scan them.
            Dim s As String = Text.Encoding.GetEncoding(28591).GetString(d.Stream.UnfilteredValue)
            For Each m As Match In Regex.Matches(s, "<(\w{4})><\1><(\w{4})>")
                ' All fonts share one map, so a glyph code found in two streams keeps the
                ' character from the stream read last.
                aZnaki(m.Groups(1).Value) = ChrW(Convert.ToInt32(m.Groups(2).Value, 16))
            Next
            ' Every stream is kept, so the second pass also sees the content streams with their Tj
            ' operators.
            sVse.Append(s)
        Next
        Dim sb As New Text.StringBuilder
        ' Second pass: each "&lt;hex&gt; Tj" becomes one output line, its hex cut into four-digit
        ' glyph codes; "&lt;00410042&gt; Tj" looks up "0041" and then "0042", and a code missing
        ' from the map throws.
        For Each m As Match In Regex.Matches(sVse.ToString, "<(\w+)> Tj")
            ' The bound Length - 4 with step 4 drops any trailing digits that do not make a whole
            ' glyph code.
            For i As Integer = 0 To m.Groups(1).Value.Length - 4 Step 4
                sb.Append(aZnaki(m.Groups(1).Value.Substring(i, 4)))
            Next
            sb.AppendLine()
        Next
        Return sb.ToString
    End Function

    ''' <summary>The number of the last job the printer "PDF" (cups-pdf) was given.</summary>
    Private Shared Function _ZadnjiPosel() As Integer
        ' Lines of the lpstat output that start with "PDF-&lt;n&gt;" give job numbers; the largest
        ' is returned, or 0 when there are none.
        Return Regex.Matches(_Lpstat(), "^PDF-(\d+)", RegexOptions.Multiline).Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).DefaultIfEmpty(0).Max
    End Function

    <Fact>
    Public Sub Pregled_FromTheMenuShowsTheLaidOutRowsAndPrintsThem()
        _Meni("P_SIFRBLAG", "Button")
        Dim frm As HiBrowsePreview = _Zadnje(Of HiBrowsePreview)()
        Try
            ' The laid-out table has one row per printed line, with Status telling its kind
            ' (VRSTICA data, KONEC totals, FOOTER, HEADER1, HEADERN), plus Page, CurrentY,
            ' MaxHeight and the Col cells.
            Dim dt As DataTable = frm._objMojDT
            Assert.Equal("Pregled blaga", frm.Text)
            ' Each value is price times stock: 0,50 × 90,00 = 45,00 and 12,90 × 55,00 = 709,50,
            ' while the service has no stock, so its value is 0,00.
            Assert.Equal({"1|Vijak M8x40 pocinkan|KOS|PIS|0,50|90,00|45,00|", "2|Kladivo 500 g|KOS|ORO|12,90|55,00|709,50|", "3|Servis orodja|URA|STO|35,00|0,00|0,00|"},
                         _Vrstice(dt, "VRSTICA").ToArray)
            ' The totals row sums stock and value: 90 + 55 + 0 = 145,00 and 45,00 + 709,50 + 0,00
            ' = 754,50.
            Assert.Contains("Število artiklov:|3|||Skupaj:|145,00|754,50|", _Vrstice(dt, "KONEC"))
            Assert.Contains("Pregled blaga|Stran:|1|", _Vrstice(dt, "FOOTER"))

            ' The job number is taken before printing, so the check only needs some newer job to
            ' exist, whatever earlier tests printed.
            Dim nPrej As Integer = _ZadnjiPosel()
            ' The print object gets the preview's table, orientation and dictionary, and its
            ' binding source gets the same table.
            Dim p As New HiBrowsePrint With {._objMojDT = dt, ._sOrientation = frm._sOrientation, ._sTabelaDic = frm._sTabelaDic}
            p._objBindingSource1.DataSource = dt
            p.Tiskaj("PDF")
            Assert.True(_ZadnjiPosel() > nPrej)
        Finally
            ' The preview is closed even when an assertion fails, so it does not stay open for the
            ' other tests.
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Pregled_ConditionsMakeTheWhereAndTheOrderOfTheRows()
        Baza._Zacni()
        ' The typed ORO replaces &lt;&lt;vrednost&gt;&gt; in the group condition, and only the
        ' hammer is in group ORO; HEADER1 echoes the conditions, with the empty name field shown
        ' as an empty cell.
        Dim iz As HiBrowseIzpisPoDICu = PreglediProcedure._IzpisiPregled("P_SIFRBLAG", _Pogoji("P_SIFRBLAG", "b.GRUPA='<<vrednost>>'", "ORO"))
        Assert.Equal({"2|Kladivo 500 g|KOS|ORO|12,90|55,00|709,50|"}, _Vrstice(iz._objHiBrowseDT, "VRSTICA").ToArray)
        Assert.Contains("Grupa:|ORO|Naziv vsebuje:||", _Vrstice(iz._objHiBrowseDT, "HEADER1"))

        ' All three names contain "o", so the name field alone keeps every row.
        Dim pg As PreglediPogoji = _Pogoji("P_SIFRBLAG", "b.NAZIV LIKE '%<<vrednost>>%'", "o")
        For Each c As CheckBox In _Vse(pg).OfType(Of CheckBox)
            ' Only the check box for articles with stock is ticked and every other one is cleared;
            ' it drops the service, whose stock is 0.
            c.Checked = (c.Text = "Samo artikli z zalogo")
        Next
        ' Ordering by name puts Kladivo before Vijak, the reverse of the code order.
        _Vse(pg).OfType(Of RadioButton).Single(Function(r) r.Text = "Nazivu").Checked = True
        iz = PreglediProcedure._IzpisiPregled("P_SIFRBLAG", pg)
        Assert.Equal({"Kladivo 500 g", "Vijak M8x40 pocinkan"}, _Vrstice(iz._objHiBrowseDT, "VRSTICA").Select(Function(s) s.Split("|"c)(1)).ToArray)
        ' The dropped service added 0 to both sums, so the totals stay 145,00 and 754,50 while the
        ' count falls to 2.
        Assert.Contains("Število artiklov:|2|||Skupaj:|145,00|754,50|", _Vrstice(iz._objHiBrowseDT, "KONEC"))

        ' [[C1]] in the rows' condition leaves the second check box out of it; the text field still filters.
        _Sql("UPDATE CYNOTIADIC.dbo.P_SIFRBLAG SET C_WHERE = @p0 WHERE TIP = 'PTV_ITERACIJA'", "[[C1]]")
        Try
            ' "orodja" matches only the service, which has no stock, so its showing up proves the
            ' stock check box no longer filters.
            mDic._VAR("b.NAZIV LIKE '%<<vrednost>>%'", pg, "orodja")
            iz = PreglediProcedure._IzpisiPregled("P_SIFRBLAG", pg)
            Assert.Equal({"Servis orodja"}, _Vrstice(iz._objHiBrowseDT, "VRSTICA").Select(Function(s) s.Split("|"c)(1)).ToArray)
        Finally
            ' C_WHERE goes back to NULL even on failure, so later tests see the dictionary's
            ' default conditions.
            _Sql("UPDATE CYNOTIADIC.dbo.P_SIFRBLAG SET C_WHERE = NULL WHERE TIP = 'PTV_ITERACIJA'")
        End Try
    End Sub

    <Fact>
    Public Sub Pregled_LongReportBreaksPagesUnderTheFooterAndRepeatsTheHeader()
        Baza._Zacni()
        ' Leftovers from an aborted run are removed first, so the count of 90 holds.
        _Sql("DELETE FROM BLAGO WHERE SIFRABLAGA LIKE 'TPRELOM%'")
        For i As Integer = 1 To 90
            ' The code is zero-padded, so 7 gives TPRELOM007 and the LIKE 'TPRELOM%' cleanup
            ' catches every one; the name prefix "Prelomni" is what the report condition below
            ' selects.
            _Sql("INSERT INTO BLAGO (SIFRABLAGA, NAZIV, ME, GRUPA, CENIK1, AKTIVNA) VALUES (@p0, @p1, 'KOS', 'PIS', 1, 1)", "TPRELOM" & i.ToString("000"), "Prelomni artikel " & i)
        Next
        Try
            Dim iz As HiBrowseIzpisPoDICu = PreglediProcedure._IzpisiPregled("P_SIFRBLAG", _Pogoji("P_SIFRBLAG", "b.NAZIV LIKE '%<<vrednost>>%'", "Prelomni"))
            Dim dt As DataTable = iz._objHiBrowseDT
            ' The highest Page is the page count; 90 data rows have to spill past one page.
            Dim nStrani As Integer = dt.Compute("max(Page)", "")
            Assert.True(nStrani >= 2)
            Assert.Equal(90, dt.Select("Status='VRSTICA'").Length)
            For nStran As Integer = 1 To nStrani
                ' The footer's top edge is the smallest CurrentY among the page's FOOTER rows.
                Dim nNoga As Single = dt.Compute("min(CurrentY)", "Status='FOOTER' and Page=" & nStran)
                ' Every page must hold at least one data row, so the totals never land on a page
                ' of their own.
                Assert.True(dt.Select("Status='VRSTICA' and Page=" & nStran).Length > 0)
                ' A data or totals row ends at CurrentY + MaxHeight, and that must not pass the
                ' footer's top on the same page.
                Assert.All(dt.Select("Status IN ('VRSTICA','KONEC') and Page=" & nStran), Sub(dr) Assert.True(dr("CurrentY") + dr("MaxHeight") <= nNoga))
                Assert.Contains("Pregled blaga|Stran:|" & nStran & "|", _Vrstice(dt, "FOOTER", nStran))
                ' Pages after the first repeat the column headings as HEADERN lines.
                If nStran > 1 Then Assert.Contains("Šifra|Naziv|EM|Grupa|Cena|Zaloga|Vrednost|", _Vrstice(dt, "HEADERN", nStran))
            Next
        Finally
            ' The 90 test articles are deleted even when an assertion fails.
            _Sql("DELETE FROM BLAGO WHERE SIFRABLAGA LIKE 'TPRELOM%'")
        End Try
    End Sub

    <Fact>
    Public Sub Izvoz_EveryFormatHoldsTheReportsCells()
        Baza._Zacni()
        ' The same typed date fills both placeholders, so only discounts valid on 15.12.26 are
        ' listed.
        Dim iz As HiBrowseIzpisPoDICu = PreglediProcedure._IzpisiPregled("P_SUPERRABAT", _Pogoji("P_SUPERRABAT", "r.DATUMOD<=<<vrednost>> AND r.DATUMDO>=<<vrednost>>", "15.12.26"))
        Dim dt As DataTable = iz._objHiBrowseDT
        ' sDat carries no extension; each export adds its own, and the RTF exports write their
        ' T_HRTF files in two different folders.
        Dim sDat As String = Path.Combine(AppVars._gsPotDoIzpisov, "P_SUPERRABAT")
        Dim sRtfTabela As String = Path.Combine(CurDir, "T_HRTF" & AppVars._gsUporabnik & ".rtf")
        Dim enc1250 As Text.Encoding = Text.Encoding.GetEncoding(1250)
        Try
            Exporti_KNJ._CreateExcelFile(sDat, dt)
            ' _CreateExcelFile writes each text cell as a ="..." formula.
            Assert.Contains("=""Gradnje Kovač d.o.o.""", File.ReadAllText(sDat & ".xls"))
            ' The Yes press is queued for the dialog that the next export opens.
            _PritisniVDialogu("_YesButton")
            Exporti_KNJ._IzvozExcel(sDat, dt, "", 0.76, "P_SUPERRABAT", Nothing, False)
            Dim sXls As String = File.ReadAllText(sDat & ".xls")
            ' The HTML table that _IzvozExcel writes shows dates as month/day/year with a decimal
            ' point, and writes non-ASCII letters as numeric character references.
            Assert.Contains("<td>Velja na dan:</td><td>12/15/26</td>", sXls)
            Assert.Contains("<td>Gradnje Kova&#269; d.o.o.</td><td>01/01/26</td><td>12/31/26</td><td>100.00</td>", sXls)
            Exporti_KNJ._WordRTF_Table(sDat & ".rtf", dt)
            Assert.Contains("Gradnje Kovač d.o.o.", File.ReadAllText(sRtfTabela, enc1250))
            Exporti_KNJ._WordRTF(sDat & ".rtf", dt)
            Assert.Contains("OBRAČUN SUPER RABATOV", File.ReadAllText(Path.Combine(AppVars._gsPotDoIzpisov, "T_HRTF" & AppVars._gsUporabnik & ".rtf"), enc1250))
            Exporti_KNJ._IzvozWordPredogled(sDat, dt)
            ' The group captures the run of spaces that pads the name before the first date in the
            ' plain-text preview.
            Dim sRazmik As String = "Gradnje Kovač d\.o\.o\.( +)01\.01\.26 +31\.12\.26 +100,00"
            Dim nNavaden As Integer = Regex.Match(File.ReadAllText(sDat & ".doc"), sRazmik).Groups(1).Length
            Assert.True(nNavaden > 0)
            ' Bold text is measured bold, so less padding follows it; a font of name, size and bold only is enough.
            Dim dtKrepko As DataTable = dt.Copy
            For Each r As DataRow In dtKrepko.Rows
                For Each c As DataColumn In dtKrepko.Columns
                    ' A font cell is split on ";" and, when it has more than two parts, is
                    ' rewritten as name;size;True, so "X;10;False" becomes "X;10;True".
                    Dim aPisava() As String = r(c).ToString.Split(";"c)
                    If c.ColumnName.ToLower.StartsWith("fontc") AndAlso aPisava.Length > 2 Then r(c) = aPisava(0) & ";" & aPisava(1) & ";True"
                Next
            Next
            ' The old .doc is deleted, so the next check cannot read the previous file if the
            ' export writes nothing.
            File.Delete(sDat & ".doc")
            Exporti_KNJ._IzvozWordPredogled(sDat, dtKrepko)
            ' Bold padding must still be at least one space, yet shorter than the plain padding.
            Assert.InRange(Regex.Match(File.ReadAllText(sDat & ".doc"), sRazmik).Groups(1).Length, 1, nNavaden - 1)
            Exporti_KNJ._IzvozHTML(sDat, dt)
            Assert.Contains("214,50", File.ReadAllText(sDat & ".HTML"))
            Exporti_KNJ._izvozPDF(sDat & ".pdf", dt, False)
            ' The PDF text is read back through its fonts' ToUnicode maps, so č and the amounts
            ' can be matched as plain strings.
            Dim sPdf As String = _BesediloPdf(sDat & ".pdf")
            For Each s As String In {"OBRAČUN SUPER RABATOV", "Gradnje Kovač d.o.o.", "214,50", "330,60"}
                Assert.Contains(s, sPdf)
            Next
            Exporti_KNJ._izvozPDF_ANSI(sDat & "_ANSI.pdf", dt, False)
            ' The ANSI PDF writes the text as a literal string in parentheses, so its start can be
            ' found in the file text; the check stops before the č.
            Assert.Contains("(Gradnje Kova", File.ReadAllText(sDat & "_ANSI.pdf"))
            ' A name with a quote, an ampersand, braces and a backslash.
            For Each r As DataRow In dt.Rows
                For Each c As DataColumn In dt.Columns
                    ' The value written is Cev 1/2" &amp; {M8} 1\2, which needs escaping in both
                    ' the formula and the RTF.
                    If r(c).ToString = "Gradnje Kovač d.o.o." Then r(c) = "Cev 1/2"" & {M8} 1\2"
                Next
            Next
            Exporti_KNJ._CreateExcelFile(sDat, dt)
            ' Inside the ="..." formula the quote is doubled and the ampersand becomes &amp;amp;.
            Assert.Contains("=""Cev 1/2"""" &amp; {M8} 1\2""", File.ReadAllText(sDat & ".xls"))
            Exporti_KNJ._WordRTF(sDat & ".rtf", dt)
            ' RTF puts a backslash before braces and backslashes, and leaves the quote and
            ' ampersand as they are.
            Assert.Contains("Cev 1/2"" & \{M8\} 1\\2", File.ReadAllText(Path.Combine(AppVars._gsPotDoIzpisov, "T_HRTF" & AppVars._gsUporabnik & ".rtf"), enc1250))
        Finally
            ' Only the table RTF in the current folder is removed; the files in the output folder
            ' stay.
            File.Delete(sRtfTabela)
        End Try
    End Sub

    <Fact>
    Public Sub Graf_FromTheMenuChartsTheSalesByMonth()
        _Meni("PRODAJAGRAFI", "Button")
        Dim frm As GrafiForma = _Zadnje(Of GrafiForma)()
        Try
            ' Single requires that the chart holds exactly one curve.
            Dim c As ZedGraph.CurveItem = frm.ZedGraphControl1.GraphPane.CurveList.Single
            Assert.Equal("PRODAJA", c.Label.Text)
            Assert.Equal({"2", "3", "4", "5"}, frm.ZedGraphControl1.GraphPane.XAxis.Scale.TextLabels)
            ' Points are rounded to two decimals before comparing, one value per month label from
            ' 2 to 5.
            Assert.Equal({164.5, 116.1, 50, 25.8}, Enumerable.Range(0, c.Points.Count).Select(Function(i) Math.Round(c.Points(i).Y, 2)).ToArray)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Graf_ASecondTextColumnNamesTheSeries()
        Baza._Zacni()
        AppVars._MDIParent.Show()
        ' Only rows from April on are read, so just months 4 and 5 appear, and each warehouse
        ' named in the second text column becomes its own curve.
        Dim frm As New GrafiForma With {._sTabelaDic = "P_PRODAJEGRAF", ._bPoPosolovalncah = True, ._sWhere = " and s.DATUM>='20260401'"}
        frm.Show()
        Try
            Dim p As ZedGraph.GraphPane = frm.ZedGraphControl1.GraphPane
            Assert.Equal({"4", "5"}, p.XAxis.Scale.TextLabels)
            ' Curves are keyed by label, so two curves with the same name would make ToDictionary
            ' throw.
            Dim aVrste As Dictionary(Of String, Double()) = p.CurveList.ToDictionary(Function(c) c.Label.Text, Function(c) {c.Points(0).Y, Math.Round(c.Points(1).Y, 2)})
            Assert.Equal(2, aVrste.Count)
            ' A warehouse with no sales in a month still gets a point there, set to 0; the two
            ' curves add up to the single-series months 4 and 5, 50 and 25.8.
            Assert.Equal({0.0, 25.8}, aVrste("Glavno skladišče"))
            Assert.Equal({50.0, 0.0}, aVrste("Skladišče Maribor"))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Graf_BookkeepingChartFromTheMenuTakesTheWorkingYear()
        _Meni("GRAFIKNJ", "Button")
        Dim frm As GrafiForma = _Zadnje(Of GrafiForma)()
        Try
            Dim p As ZedGraph.GraphPane = frm.ZedGraphControl1.GraphPane
            Assert.Equal({"BREME", "DOBRO"}, p.CurveList.Select(Function(c) c.Label.Text).ToArray)
            ' The filter must be exactly " and k.Leto=&lt;working year&gt;", with any number of
            ' spaces around it.
            Assert.Matches("^ and +k\.Leto=" & AppVars._gsLetoGK & " *$", frm._sWhere)
            Dim nBreme As Double = _Sql("SELECT SUM(Breme) FROM KNJ WHERE Leto=@p0", AppVars._gsLetoGK)
            ' The debit points must add up to the year's total BREME within two decimals, so every
            ' booking of that year lands in some month.
            Assert.Equal(nBreme, Enumerable.Range(0, p.CurveList(0).Points.Count).Sum(Function(i) p.CurveList(0).Points(i).Y), 2)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Posta_MailsTheReportAsPdfThroughOutlookAndThroughMapi()
        _Meni("P_SIFRBLAG", "Button")
        Dim frm As HiBrowsePreview = _Zadnje(Of HiBrowsePreview)()
        ' Mails are written as .eml files into the outbox folder next to the test binaries.
        Dim sMapa As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
        Directory.CreateDirectory(sMapa)
        Try
            ' OFFICEOUTLOOK 1 sends through Outlook and 0 through MAPI; each setting must leave
            ' exactly one new mail.
            For Each sOutlook As String In {"1", "0"}
                _Sql("UPDATE NASTAVITVE SET VREDNOST=@p0 WHERE UPORABNIK=@p1 AND SPREMENLJIVKA='OFFICEOUTLOOK'", sOutlook, AppVars._gsUporabnik)
                Dim aPrej As String() = Directory.GetFiles(sMapa, "*.eml")
                frm.ToolStripButton2.PerformClick()
                ' Files present before the click are excluded, and Single fails if the click wrote
                ' none or more than one.
                Dim sPosta As String = File.ReadAllText(Directory.GetFiles(sMapa, "*.eml").Except(aPrej).Single)
                Assert.Contains("Subject: P_SIFRBLAG" & AppVars._gsUporabnik, sPosta)
                Assert.Contains("filename=P_SIFRBLAG" & AppVars._gsUporabnik & ".pdf", sPosta)
            Next
            ' The PDF attached to the mail stays in the output folder and holds the report's rows.
            Assert.Contains("Vijak M8x40 pocinkan", _BesediloPdf(Path.Combine(AppVars._gsPotDoIzpisov, "P_SIFRBLAG" & AppVars._gsUporabnik & ".pdf")))
            ' Hidden addresses go out as blind copies, each on its own, and no recipient sees them.
            Dim aPred As String() = Directory.GetFiles(sMapa, "*.eml")
            Ostalo._PosljiOutLookExpress(Path.Combine(AppVars._gsPotDoIzpisov, "P_SIFRBLAG" & AppVars._gsUporabnik & ".pdf"), "Skrite kopije", "", "prva@primer.si;druga@primer.si", True)
            Dim sSkrite As String = File.ReadAllText(Directory.GetFiles(sMapa, "*.eml").Except(aPred).Single)
            ' No trace of either address is allowed anywhere in the written mail file.
            Assert.DoesNotContain("primer.si", sSkrite)
        Finally
            ' OFFICEOUTLOOK is set back to 1 even on failure.
            _Sql("UPDATE NASTAVITVE SET VREDNOST='1' WHERE UPORABNIK=@p0 AND SPREMENLJIVKA='OFFICEOUTLOOK'", AppVars._gsUporabnik)
            frm.Close()
        End Try
    End Sub
End Class
