' Carries the balances of the previous year into period 0 of a chosen new year in the KNJ table.
' The year comes from a conditions dialog, and the run stops if opening entries for that year
' already exist or if knjx holds any row. Grouped set-based inserts then write F-type rows
' (OT_PMTF) and A-type rows (OT_PMTA). Two row-by-row passes then rebuild open S-type items, one
' for accounts without a currency (OT_SAL) and one for accounts with a currency (OT_DSAL); each
' pass sums rows per key and inserts one row per key. Afterwards the code can copy the account
' table, calls _AVTZAPIRANJE and writes the new year into every user's settings, in that order.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports HT.FinAOP
Imports HTAJAX
Imports HT.InkOpom
Imports HT.Upraviceni
Imports HT.Opomin
Imports HT.DDV
Imports System.Math
Imports HT.LIKVID
Partial Module Knjigovodstvo

#Region "Prenosi"
    ''' <summary>
    ''' Runs the whole opening transfer. Every exit path shown, whether cancel, a failed check or
    ''' success, closes and disposes Pog before leaving.
    ''' </summary>
    Sub _PrenosNL_NET()
        Dim Pog As New PreglediPogoji
        Pog._sTabelaDic = "PRENOSNL_NET"
        ' Tag is preset to the cancel value before the dialog opens, so closing the dialog without
        ' confirming leaves it at "PREKINI". The later checks compare Tag in upper case with any
        ' "&" removed, which also accepts button captions that carry an accelerator mark.
        Pog.Tag = "PREKINI"
        Pog._Azuriraj()
        Pog.ShowDialog()
        ' Leto is the target year exactly as typed in the dialog. An empty value ends the run
        ' before any database work.
        Dim Leto As String = _VAR("Leto", Pog, Nothing)
        If Leto = "" Then Pog.Close() : Pog.Dispose() : Exit Sub
        ' The cancel branch is empty on purpose: control falls through to the dialog cleanup at
        ' the end.
        If Replace(Pog.Tag.ToString.ToUpper, "&", "") = "PREKINI" Then
        ElseIf Replace(Pog.Tag.ToString.ToUpper, "&", "") = "NAPREJ" Then
            ' Leto is pasted into SQL text and used in Val, CInt and subtraction below, so a
            ' non-numeric year ends the run here before any query is built.
            If Not IsNumeric(Leto) Then Pog.Close() : Pog.Dispose() : Exit Sub
            Using cSQL As New HDABase("P", 120)
                ' Any period-0 row in the target year under one of the four opening journal codes
                ' this routine writes means the transfer already ran. Stopping here keeps a second
                ' run from duplicating every opening row.
                cSQL._sSQL = "SELECT * FROM knj WHERE Leto=" & Leto & " AND OBDOBJE=0 AND (TEMELJNICA='OT_PMTF' OR TEMELJNICA='OT_PMTA' OR TEMELJNICA='OT_SAL' OR TEMELJNICA='OT_DSAL')"
                cSQL._FillDataReader()
                If cSQL._objDataReader.Read Then
                    mDic._MojMsg("OTVORITEV ŽE OBSTAJA!", "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                    Pog.Close()
                    Pog.Dispose()
                    Exit Sub
                End If
            End Using
            Using cSQL As New HDABase("P", 120)
                ' Only the first row is read: if knjx holds anything at all, the user is told
                ' there are open journals and nothing is transferred.
                cSQL._sSQL = "SELECT * FROM knjx"
                cSQL._FillDataReader()
                If cSQL._objDataReader.Read Then
                    mDic._MojMsg("IMAŠ ODPRTE TEMELJNICE!", "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                    Pog.Close()
                    Pog.Dispose()
                    Exit Sub
                End If
            End Using

            ' The wait form stays up through all the inserts and is closed just before the
            ' account-plan question.
            Dim FormC As New Pocakaj
            FormC.Text = "Prenos poteka..."
            FormC.Show()

            ' Both settings are compared as strings against "<year>_00" and raised only when
            ' smaller. For example, a stored "2023_12" is less than "2024_00" and gets
            ' overwritten, while a stored "2024_03" is left unchanged. A setting is never moved
            ' backwards.
            If _NastNaziva("BERI", "ZAKLENIDK", "", "") < Leto & "_00" Then _NastNaziva("PISI", "ZAKLENIDK", "", Leto & "_00")
            If _NastNaziva("BERI", "ZAKLENIGK", "", "") < Leto & "_00" Then _NastNaziva("PISI", "ZAKLENIGK", "", Leto & "_00")

            Using cSQL As New HDABase("P", 120)
                ' Nulls are turned into empty strings in all years, not just the previous one.
                ' Projekt and Deviza are GROUP BY keys and are copied into the opening rows, and
                ' in the currency pass Deviza is part of a concatenated match key; under SQL
                ' Server's default null concatenation a NULL there would make the whole key NULL
                ' so it never matches.
                cSQL._sSQL = "UPDATE knj SET Projekt=isnull(Projekt,'')"
                cSQL._ExecuteStoredProcedure()
            End Using
            Using cSQL As New HDABase("P", 120)
                cSQL._sSQL = "UPDATE knj SET Deviza=isnull(Deviza,'')"
                cSQL._ExecuteStoredProcedure()
            End Using

            ' LetoN is read again from the same dialog field, so it equals Leto. LetoPStaro names
            ' the previous year's account table: for Leto "2024", Leto - 1 gives 2023 and Right
            ' keeps "23", giving "KONTO23".
            Dim LetoN As String = _VAR("Leto", Pog, Nothing), LetoPStaro As String = "KONTO" + Right(Leto - 1, 2)
            Using cSQL As New HDABase("P", 120)
                ' Builds one OT_PMTF row per konto, projekt and deviza from the previous year's
                ' F-type rows. Every date is set to 1 January of the new year in yyyymmdd text,
                ' and Zap is numbered 1..n by konto. The left join combined with kn.Prenos='P'
                ' keeps only accounts that exist in the previous account table and are marked 'P'.
                ' Each CASE puts the net on the heavier side: breme 1500 and dobro 400 give SaldoB
                ' 1100 and SaldoD 0, while breme 200 and dobro 900 give SaldoB 0 and SaldoD 700.
                ' The foreign pair is handled independently, and groups where all four results are
                ' zero are dropped.
                cSQL._sSQL = "INSERT INTO KNJ " & _
                   "SELECT 0 AS [Obdobje]," & LetoN & " AS [Leto],'OT_PMTF' AS [Temeljnica],'" & LetoN & "0101' as [Knjizeno],	ROW_NUMBER() OVER (ORDER BY konto) as [Zap], " & _
                   "'prenos' as [Opis],'" & LetoN & "0101' as  [Dur],'" & LetoN & "0101' as  Izstavljeno,'" & LetoN & "0101' as Valuta, " & _
                   "b.Konto as Konto,	0 as [Zapiranje], 0 as [Dzapiranje], '' as [Stranka],                '' as Analitika,'' as Sklic,'' as [Racun], " & _
                   "b.[SaldoB] as Breme,b.[SaldoD] as Dobro ,	b.[SaldoBd] as Bdevizno,	b.[SaldoDd] as Ddevizno,'F' as [Tip] ,	b.Deviza as [Deviza]," & _
                   "'' as [Uporabnik],b.Projekt as [Projekt],'' as [Virman],'' as [Zveza],'' as [Sklic1],'' as [Namen],0 as [Vrednost], '' as [TRR],'' as [NazivStrankeIzp],0 as [TecajSitEur],	0 as [ZapKontov],'' as KodaNamena, " & _
                   "0 As letoDK, '' AS KnjigaDK, '' as KajDK, '' as TipDK, '' AS SklicDK, '' as link_Vhod " & _
                   "FROM " & _
                   "(SELECT k.Konto, k.Tip, k.Projekt, k.Deviza," & _
                   " CASE WHEN (Abs(SUM(Breme) )>Abs(SUM(Dobro))) Or (Abs(SUM(Breme))=Abs(SUM(Dobro)) And SUM(Breme)>SUM(Dobro))" & _
                   "THEN Round(SUM(Breme)-SUM(Dobro),2) ELSE 0 END As SaldoB," & _
                   " CASE WHEN (Abs(SUM(Dobro)) > Abs(SUM(Breme))) Or ((Abs(SUM(Breme))=Abs(SUM(Dobro))) And (SUM(Dobro)>SUM(Breme))) " & _
                   "THEN Round(SUM(Dobro)-SUM(Breme),2) ELSE 0 END As SaldoD," & _
                   " CASE WHEN (Abs(SUM(Bdevizno))>Abs(SUM(Ddevizno))) Or (Abs(SUM(Bdevizno))=Abs(SUM(Ddevizno)) And SUM(Bdevizno)>SUM(Ddevizno)) " & _
                   "THEN Round(SUM(Bdevizno)-SUM(Ddevizno),2) ELSE 0 END As SaldoBD," & _
                   " CASE WHEN (Abs(SUM(Ddevizno)) > Abs(SUM(Bdevizno))) Or ((Abs(SUM(Bdevizno))=Abs(SUM(Ddevizno))) And (SUM(Ddevizno)>SUM(Bdevizno))) " & _
                   "THEN Round(SUM(Ddevizno)-SUM(Bdevizno),2) ELSE 0 END As SaldoDD" & _
                   " FROM Knj k   Left Join " & LetoPStaro & " kn ON k.konto=kn.konto " & _
                   "WHERE kn.Prenos='P' and k.Leto=STR(CAST('" & LetoN & "' AS SMALLINT)-1) AND k.Tip='F'" & _
                   " GROUP BY k.Konto, k.Tip,  k.Projekt, k.Deviza " & _
                   ")  b " & _
                   "WHERE " & _
                   " (NOT ISNULL(SaldoB,0)=0) OR (NOT ISNULL(SaldoD,0)=0) OR (NOT ISNULL(SaldoBD,0)=0) OR (NOT ISNULL(SaldoDD,0)=0)  "
                ' Runs as a single INSERT…SELECT, so the F-type opening rows appear together in
                ' one statement.
                cSQL._ExecuteStoredProcedure()
            End Using


            Using cSQL As New HDABase("P", 120)
                ' Same balance logic as the F-type insert, but for A-type rows. Analitika is added
                ' to the grouping and copied into each row, Zap is ordered by konto and then
                ' analitika, and the journal code is OT_PMTA.
                cSQL._sSQL = "INSERT INTO KNJ " & _
                   "SELECT 0 AS [Obdobje]," & LetoN & " AS [Leto],'OT_PMTA' AS [Temeljnica],'" & LetoN & "0101' as [Knjizeno], ROW_NUMBER() OVER (ORDER BY konto,analitika) as [Zap], " & _
                   "'prenos' as [Opis],'" & LetoN & "0101' as  [Dur],'" & LetoN & "0101' as  Izstavljeno,'" & LetoN & "0101' as Valuta," & _
                   "b.Konto as Konto,	0 as [Zapiranje],	0 as [Dzapiranje],'' as [Stranka],b.Analitika as Analitika,'' as Sklic,'' as [Racun]," & _
                   "	b.[SaldoB] as Breme,	b.[SaldoD] as Dobro ,	b.[SaldoBd] as Bdevizno,	b.[SaldoDd] as Ddevizno," & _
                   "                'A' as [Tip] ,	b.Deviza as [Deviza],'' as [Uporabnik],	b.Projekt as [Projekt],'' as [Virman], " & _
                   "'' as [Zveza],'' as [Sklic1],'' as [Namen],0 as [Vrednost], '' as [TRR],'' as [NazivStrankeIzp]," & _
                   "0 as [TecajSitEur],	0 as [ZapKontov],'' as KodaNamena, 0 As letoDK, '' AS KnjigaDK, '' as KajDK, '' as TipDK, '' AS SklicDK, '' as Link_Vhod " & _
                   "FROM (SELECT k.Konto, k.Analitika,k.Tip, k.Projekt, k.Deviza," & _
                   " CASE WHEN (Abs(SUM(Breme) )>Abs(SUM(Dobro))) Or (Abs(SUM(Breme))=Abs(SUM(Dobro)) And SUM(Breme)>SUM(Dobro))" & _
                   "THEN Round(SUM(Breme)-SUM(Dobro),2) ELSE 0 END As SaldoB," & _
                   " CASE WHEN (Abs(SUM(Dobro)) > Abs(SUM(Breme))) Or ((Abs(SUM(Breme))=Abs(SUM(Dobro))) And (SUM(Dobro)>SUM(Breme))) " & _
                   "THEN Round(SUM(Dobro)-SUM(Breme),2) ELSE 0 END As SaldoD," & _
                   " CASE WHEN (Abs(SUM(Bdevizno))>Abs(SUM(Ddevizno))) Or (Abs(SUM(Bdevizno))=Abs(SUM(Ddevizno)) And SUM(Bdevizno)>SUM(Ddevizno)) " & _
                   "THEN Round(SUM(Bdevizno)-SUM(Ddevizno),2) ELSE 0 END As SaldoBD," & _
                   " CASE WHEN (Abs(SUM(Ddevizno)) > Abs(SUM(Bdevizno))) Or ((Abs(SUM(Bdevizno))=Abs(SUM(Ddevizno))) And (SUM(Ddevizno)>SUM(Bdevizno))) " & _
                   "THEN Round(SUM(Ddevizno)-SUM(Bdevizno),2) ELSE 0 END As SaldoDD" & _
                   " FROM Knj k                 Left Join  " & LetoPStaro & " kn ON k.konto=kn.konto " & _
                   "WHERE kn.Prenos='P' and k.Leto=STR(CAST('" & LetoN & "' AS SMALLINT)-1) AND k.Tip='A'" & _
                   " GROUP BY k.Konto,k.Analitika, k.Tip, k.Projekt, k.Deviza" & _
                   ")  b " & _
                   "WHERE " & _
                   " (NOT ISNULL(SaldoB,0)=0) OR (NOT ISNULL(SaldoD,0)=0) OR (NOT ISNULL(SaldoBD,0)=0) OR (NOT ISNULL(SaldoDD,0)=0) "
                cSQL._ExecuteStoredProcedure()
            End Using

            ' dt receives every previous-year S row that belongs to an open item. These are rows
            ' on accounts with no currency in the KONTO<<_gsLetoGK>> table (an account missing
            ' from that table also counts as no currency).
            Dim dt As New DataTable
            Using cSQL As New HDABase("P", 120)
                ' EXISTS keeps a row only when its konto+stranka+sklic group has a rounded
                ' breme-dobro different from zero; a fully closed item, such as 500 debit against
                ' 500 credit, disappears entirely. Sorting by konto, stranka and sklic first makes
                ' each group contiguous, which the break detection below depends on. Within a
                ' group, rows are sorted by signed amount (breme-dobro for accounts marked 'A',
                ' dobro-breme otherwise) and then by dur descending, and that order decides which
                ' row comes last and lends its details.
                cSQL._sSQL = "SELECT k.* " & _
                             "from KNJ k LEFT JOIN KONTO<<_gsLetoGK>> kn ON k.konto=kn.konto  WHERE Isnull(kn.Deviza,'')='' AND " & _
                             "EXISTS( SELECT b.Konto , b.Stranka , b.Sklic,sum(breme),sum(dobro) FROM KNj b WHERE k.konto+k.stranka+k.sklic=b.konto+b.stranka+b.sklic  AND b.Tip='S' and  b.Leto=" & LTrim(Str(Val(Leto) - 1)) & " " & _
                             "GROUP BY b.Konto, B.Stranka, B.Sklic HAVING (  Round(SUM(b.Breme)-SUM(b.Dobro),2)<>0 ) ) " & _
                             "AND k.Tip='S' and  k.Leto=" & LTrim(Str(Val(Leto) - 1)) & " " & _
                          "ORDER BY k.konto,k.stranka,k.sklic, CASE WHEN kn.aktivnipasivni='A' THEN k.breme-k.dobro ELSE k.dobro-k.breme END, k.dur DESC"
                cSQL._InitializeCommand()
                cSQL._FillDataTable(dt)
            End Using

            ' The loop reads Rows(0) to seed the key, and the trailing block reads the last row,
            ' so both need at least one row.
            If dt.Rows.Count > 0 Then
                ' KountZac holds the key of the group currently being summed. Breme and Dobro
                ' accumulate that group's totals.
                Dim KountZac As String = dt.Rows(0)("konto") & dt.Rows(0)("stranka") & dt.Rows(0)("sklic"), OldRow As DataRow
                Dim Breme As Double = 0, Dobro As Double = 0, ArrInsObj As New ArrayList, ArrInsObj1 As INSERTTabele._MojInsObj
                Dim Polje As Object
                Dim i As Int32
                For i = 0 To dt.Rows.Count - 1
                    ' A key change means row i-1 closed the previous group. That group is written
                    ' out before row i is added to the totals, so row i starts the new group. At i
                    ' = 0 the key always equals KountZac, so i - 1 never goes negative.
                    If Not KountZac = dt.Rows(i)("konto") & dt.Rows(i)("stranka") & dt.Rows(i)("sklic") Then

                        ' The group's last row by the query order supplies analitika, projekt,
                        ' stranka, sklic, dates, racun, opis and LINK_VHOD for the new row.
                        OldRow = dt.Rows(i - 1)

                        ArrInsObj = New ArrayList
                        ' Each inserted row is dated 1 January of the new year, period 0, type S,
                        ' and stamped with the current user.
                        ArrInsObj1 = New INSERTTabele._MojInsObj("knjizeno", Leto & "0101", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("leto", Val(Leto), INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("obdobje", 0, INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("temeljnica", "OT_SAL", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("uporabnik", _gsUporabnik, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("tip", "S", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ' Zap is the position of the row that triggered the break plus one, not a
                        ' count of inserted rows. With groups of 3 and 2 rows, the first insert
                        ' gets zap 4 (i = 3) and the final one gets zap 6, so the numbers have
                        ' gaps.
                        ArrInsObj1 = New INSERTTabele._MojInsObj("zap", i + 1, INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("konto", OldRow("Konto"), INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("Analitika", OldRow("analitika").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("Projekt", OldRow("projekt").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        ' The pair returned by _VrniBremeDobro is written as breme from element 0
                        ' with dobro 0, or else as dobro from element 1 with breme 0. If both
                        ' elements are zero, neither column is added to the insert list.
                        Polje = _VrniBremeDobro(Breme, Dobro)
                        If Polje(0) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("breme", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("dobro", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        ElseIf Polje(1) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("DOBRO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("BREME", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        End If

                        ArrInsObj1 = New INSERTTabele._MojInsObj("stranka", OldRow("stranka").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("sklic", OldRow("sklic").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        ' Dates are added only when present, so a DBNull dur or valuta leaves the
                        ' column out of the insert instead of passing a null value.
                        If Not IsDBNull(OldRow("dur")) Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("dur", _PretvoriV_SQLDatum(OldRow("dur"), False), INSERTTabele.TipOvejci.Datum)
                            ArrInsObj.Add(ArrInsObj1)
                        End If
                        If Not IsDBNull(OldRow("valuta")) Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("valuta", _PretvoriV_SQLDatum(OldRow("valuta"), False), INSERTTabele.TipOvejci.Datum)
                            ArrInsObj.Add(ArrInsObj1)
                        End If
                        ArrInsObj1 = New INSERTTabele._MojInsObj("racun", OldRow("racun").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("opis", OldRow("opis").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("LINK_VHOD", OldRow("LINK_VHOD").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        ' Writes one KNJ row for the finished group from the column, value and
                        ' type list built above.
                        INSERTTabele._MojINSERT("KNJ", ArrInsObj, "P", Nothing)

                        ' The totals are reset before the current row is added at the end of this
                        ' iteration, so nothing carries over from the group just written.
                        Breme = 0
                        Dobro = 0

                        ' The new key is taken from row i, the first row of the group that starts
                        ' here.
                        KountZac = dt.Rows(i)("konto") & dt.Rows(i)("stranka") & dt.Rows(i)("sklic")

                    End If

                    ' Every row, including the one that triggered a break, is added to the running
                    ' totals of its own group.
                    Breme += dt.Rows(i)("BREME")
                    Dobro += dt.Rows(i)("DOBRO")

                Next

                ' After the loop, i equals Rows.Count because a VB For leaves its counter one past
                ' the end. Rows(i - 1) is therefore the last row. The loop never writes the final
                ' group on a break, so it is written here with zap Rows.Count + 1.
                OldRow = dt.Rows(i - 1)

                ArrInsObj = New ArrayList
                ArrInsObj1 = New INSERTTabele._MojInsObj("knjizeno", Leto & "0101", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("leto", Val(Leto), INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("obdobje", 0, INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("temeljnica", "OT_SAL", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("uporabnik", _gsUporabnik, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("tip", "S", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("zap", i + 1, INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("konto", OldRow("Konto"), INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("Analitika", OldRow("analitika").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("Projekt", OldRow("projekt").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                Polje = _VrniBremeDobro(Breme, Dobro)
                If Polje(0) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("breme", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("dobro", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                ElseIf Polje(1) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("DOBRO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("BREME", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                End If

                ArrInsObj1 = New INSERTTabele._MojInsObj("stranka", OldRow("stranka").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("sklic", OldRow("sklic").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                If Not IsDBNull(OldRow("dur")) Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("dur", _PretvoriV_SQLDatum(OldRow("dur"), False), INSERTTabele.TipOvejci.Datum)
                    ArrInsObj.Add(ArrInsObj1)
                End If
                If Not IsDBNull(OldRow("valuta")) Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("valuta", _PretvoriV_SQLDatum(OldRow("valuta"), False), INSERTTabele.TipOvejci.Datum)
                    ArrInsObj.Add(ArrInsObj1)
                End If
                ArrInsObj1 = New INSERTTabele._MojInsObj("racun", OldRow("racun").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("opis", OldRow("opis").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("LINK_VHOD", OldRow("LINK_VHOD").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                INSERTTabele._MojINSERT("KNJ", ArrInsObj, "P", Nothing)

            End If

            ' A fresh table for the second pass, which handles accounts that carry a currency.
            dt = New DataTable

            Using cSQL As New HDABase("P", 120)
                ' Mirrors the first pass for accounts whose Deviza in KONTO<<_gsLetoGK>> is not
                ' empty. The key and the sort both include deviza, so each currency of a client's
                ' item is kept separate. A group counts as open when either the domestic net or
                ' the foreign net rounds to a value other than zero.
                cSQL._sSQL = "SELECT k.* " & _
                             "from KNJ k LEFT JOIN KONTO<<_gsLetoGK>> kn ON k.konto=kn.konto WHERE NOT Isnull(kn.Deviza,'')='' AND " & _
                             "EXISTS( SELECT b.Konto , b.Stranka , b.Sklic,b.Deviza, sum(breme),sum(dobro), sum(bdevizno),sum(ddevizno) FROM KNj b WHERE k.konto+k.stranka+k.deviza+k.sklic=b.konto+b.stranka+b.deviza+b.sklic  AND b.Tip='S' and  b.Leto=" & LTrim(Str(Val(Leto) - 1)) & " " & _
                             "GROUP BY b.Konto, B.Stranka, B.Deviza, B.Sklic HAVING (  Round(SUM(b.Breme)-SUM(b.Dobro),2)<>0 or Round(SUM(b.Bdevizno)-SUM(b.Ddevizno),2)<>0  ) ) " & _
                             "AND k.Tip='S' and  k.Leto=" & LTrim(Str(Val(Leto) - 1)) & " " & _
                          "ORDER BY k.konto,k.stranka,k.deviza,k.sklic, CASE WHEN kn.aktivnipasivni='A' THEN k.breme-k.dobro ELSE k.dobro-k.breme END, k.dur DESC"
                cSQL._InitializeCommand()
                cSQL._FillDataTable(dt)
            End Using

            If dt.Rows.Count > 0 Then
                ' The key now includes deviza, in the same order as the SQL concatenation, so a
                ' group break here matches the grouping used by EXISTS.
                Dim KountZac As String = dt.Rows(0)("konto") & dt.Rows(0)("stranka") & dt.Rows(0)("deviza") & dt.Rows(0)("sklic"), OldRow As DataRow
                Dim ArrInsObj As New ArrayList, Breme As Double = 0, Dobro As Double = 0, ArrInsObj1 As INSERTTabele._MojInsObj
                ' Foreign-currency totals for the current group, summed alongside the domestic
                ' ones.
                Dim bDEVIZNO As Double = 0, dDEVIZNO As Double = 0
                Dim Polje As Object
                Dim i As Int32
                For i = 0 To dt.Rows.Count - 1
                    ' Same break rule as in the first pass, using the four-part key.
                    If Not KountZac = dt.Rows(i)("konto") & dt.Rows(i)("stranka") & dt.Rows(i)("deviza") & dt.Rows(i)("sklic") Then

                        OldRow = dt.Rows(i - 1)

                        ArrInsObj = New ArrayList
                        ArrInsObj1 = New INSERTTabele._MojInsObj("knjizeno", Leto & "0101", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("leto", Val(Leto), INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("obdobje", 0, INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ' Rows from this pass are posted under OT_DSAL, separate from the OT_SAL
                        ' rows of the first pass.
                        ArrInsObj1 = New INSERTTabele._MojInsObj("temeljnica", "OT_DSAL", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("uporabnik", _gsUporabnik, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("tip", "S", INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("zap", i + 1, INSERTTabele.TipOvejci.Stevilo)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("konto", OldRow("Konto"), INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("Analitika", OldRow("analitika").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("Projekt", OldRow("projekt").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        Polje = _VrniBremeDobro(Breme, Dobro)
                        If Polje(0) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("breme", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("dobro", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        ElseIf Polje(1) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("DOBRO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("BREME", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        End If

                        ' The foreign pair is resolved independently of the domestic one. A row
                        ' can therefore carry, say, a domestic breme together with a foreign
                        ' ddevizno if the two nets lean different ways.
                        Polje = _VrniBremeDobro(bDEVIZNO, dDEVIZNO)
                        If Polje(0) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("bDEVIZNO", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("dDEVIZNO", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        ElseIf Polje(1) <> 0 Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("DDEVIZNO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                            ArrInsObj1 = New INSERTTabele._MojInsObj("BDEVIZNO", 0, INSERTTabele.TipOvejci.Stevilo)
                            ArrInsObj.Add(ArrInsObj1)
                        End If
                        ' Deviza is copied from the group's last row, so the opening row keeps the
                        ' currency of the item.
                        ArrInsObj1 = New INSERTTabele._MojInsObj("deviza", OldRow("deviza").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("stranka", OldRow("stranka").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("sklic", OldRow("sklic").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        If Not IsDBNull(OldRow("dur")) Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("dur", _PretvoriV_SQLDatum(OldRow("dur"), False), INSERTTabele.TipOvejci.Datum)
                            ArrInsObj.Add(ArrInsObj1)
                        End If
                        If Not IsDBNull(OldRow("valuta")) Then
                            ArrInsObj1 = New INSERTTabele._MojInsObj("valuta", _PretvoriV_SQLDatum(OldRow("valuta"), False), INSERTTabele.TipOvejci.Datum)
                            ArrInsObj.Add(ArrInsObj1)
                        End If
                        ArrInsObj1 = New INSERTTabele._MojInsObj("racun", OldRow("racun").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)
                        ArrInsObj1 = New INSERTTabele._MojInsObj("opis", OldRow("opis").ToString, INSERTTabele.TipOvejci.Niz)
                        ArrInsObj.Add(ArrInsObj1)

                        ' Writes the finished group; unlike the first pass, this list carries no
                        ' LINK_VHOD column.
                        INSERTTabele._MojINSERT("KNJ", ArrInsObj, "P", Nothing)
                        ' All four totals are cleared before the current row starts the new group.
                        Breme = 0
                        Dobro = 0
                        bDEVIZNO = 0
                        dDEVIZNO = 0

                        KountZac = dt.Rows(i)("konto") & dt.Rows(i)("stranka") & dt.Rows(i)("deviza") & dt.Rows(i)("sklic")

                    End If

                    ' Row i is added to its group's totals after any break, just as in the first
                    ' pass.
                    Breme += dt.Rows(i)("BREME")
                    Dobro += dt.Rows(i)("DOBRO")
                    bDEVIZNO += dt.Rows(i)("BDEVIZNO")
                    dDEVIZNO += dt.Rows(i)("DDEVIZNO")
                Next

                ' The last currency group, which no key change ever triggers, is written here
                ' using the last row of the table.
                OldRow = dt.Rows(i - 1)

                ArrInsObj = New ArrayList
                ArrInsObj1 = New INSERTTabele._MojInsObj("knjizeno", Leto & "0101", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("leto", Val(Leto), INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("obdobje", 0, INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("temeljnica", "OT_DSAL", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("uporabnik", _gsUporabnik, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("tip", "S", INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("zap", i + 1, INSERTTabele.TipOvejci.Stevilo)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("konto", OldRow("Konto"), INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("Analitika", OldRow("analitika").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("Projekt", OldRow("projekt").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                Polje = _VrniBremeDobro(Breme, Dobro)
                If Polje(0) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("breme", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("dobro", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                ElseIf Polje(1) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("DOBRO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("BREME", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                End If

                Polje = _VrniBremeDobro(bDEVIZNO, dDEVIZNO)
                If Polje(0) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("bDEVIZNO", Polje(0), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("dDEVIZNO", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                ElseIf Polje(1) <> 0 Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("DDEVIZNO", Polje(1), INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                    ArrInsObj1 = New INSERTTabele._MojInsObj("BDEVIZNO", 0, INSERTTabele.TipOvejci.Stevilo)
                    ArrInsObj.Add(ArrInsObj1)
                End If

                ArrInsObj1 = New INSERTTabele._MojInsObj("deviza", OldRow("deviza").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("stranka", OldRow("stranka").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("sklic", OldRow("sklic").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                If Not IsDBNull(OldRow("dur")) Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("dur", _PretvoriV_SQLDatum(OldRow("dur"), False), INSERTTabele.TipOvejci.Datum)
                    ArrInsObj.Add(ArrInsObj1)
                End If
                If Not IsDBNull(OldRow("valuta")) Then
                    ArrInsObj1 = New INSERTTabele._MojInsObj("valuta", _PretvoriV_SQLDatum(OldRow("valuta"), False), INSERTTabele.TipOvejci.Datum)
                    ArrInsObj.Add(ArrInsObj1)
                End If
                ArrInsObj1 = New INSERTTabele._MojInsObj("racun", OldRow("racun").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)
                ArrInsObj1 = New INSERTTabele._MojInsObj("opis", OldRow("opis").ToString, INSERTTabele.TipOvejci.Niz)
                ArrInsObj.Add(ArrInsObj1)

                INSERTTabele._MojINSERT("KNJ", ArrInsObj, "P", Nothing)

            End If

            ' The wait form is closed before the yes/no question so that it does not sit over the
            ' message box.
            FormC.Close()
            FormC = Nothing

            ' When confirmed, the previous account table is copied into the new year's table name:
            ' for Leto "2024", KONTO23 is copied to KONTO24. SELECT INTO creates the table, so the
            ' copy runs only when _JeTabela reports that the table is not there yet, and an
            ' existing new-year table is never touched. This happens after the opening rows are
            ' written, so those inserts relied on the previous year's tables only.
            If _MojMsg("Prenesem kontni plan v novo leto?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "") = DialogResult.Yes Then
                Using cSQL As New HDABase("P", 120)
                    Dim Kont As String = "KONTO" + SplosneFinP._Right(Leto, 2)
                    Dim KontO As String = "KONTO" + SplosneFinP._Right((CInt(Leto) - 1).ToString.Trim, 2)
                    If Not cSQL._JeTabela(Kont, "P") Then
                        cSQL._sSQL = "SELECT * INTO " & Kont & " FROM " & KontO
                        cSQL._ExecuteStoredProcedure()
                    End If
                End Using
            End If

            ' Runs only after all four kinds of opening rows are in KNJ and the optional account
            ' copy is done.
            _AVTZAPIRANJE()

            ' Every user listed in Uporabnik gets the new year written under LETOGLAVNA and
            ' LETODAVCNA. The same "PISI" call form is used for the lock settings above, here
            ' keyed by the user name.
            Dim dt1 As New DataTable
            Using cSQL As New HDABase("P", 120)
                cSQL._sSQL = "SELECT * FROM Uporabnik"
                cSQL._FillDataTable(dt1)
            End Using
            For i As Int32 = 0 To dt1.Rows.Count - 1
                _NastNaziva("PISI", "LETOGLAVNA", dt1.Rows(i)("Uporabnik"), Leto)
                _NastNaziva("PISI", "LETODAVCNA", dt1.Rows(i)("Uporabnik"), Leto)
            Next

            ' Reached only on the confirmed path after every step above has run.
            _MojMsg("PREHOD JE KONČAN!", "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")

        End If
        ' The cancel branch and the finished transfer both end here, so the dialog is released
        ' once on either path.
        Pog.Close()
        Pog.Dispose()
    End Sub
#End Region



End Module
