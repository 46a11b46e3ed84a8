Imports CynoTia

''' <summary>Bookkeeping, started from the menu as the user starts them; every test
''' puts back what it changed in the shared database.</summary>
<Collection("Baza")>
Public Class KnjigovodstvoTests
    ''' <summary>Runs the menu item, answering its dialogs with aKoraki (see _PritisniVDialogu); each
    ''' dialog the test expected must come up.</summary>
    Private Sub _Meni(ByVal sIme As String, ByVal ParamArray aKoraki() As Object)
        Baza._Meni(sIme, aKoraki)
        Assert.Equal(aKoraki.Length, _Odgovorjenih())
    End Sub

    ''' <summary>
    ''' Picks the newest preview through _Zadnje and closes it before handing it back, so DdvO reads
    ''' _objPogForm from a window that is already closed; the boxes it asserts on are read from that
    ''' form after Close.
    ''' </summary>
    Private Function _Predogled() As HiBrowsePreview
        Dim objPredogled As HiBrowsePreview = _Zadnje(Of HiBrowsePreview)()
        objPredogled.Close()
        Return objPredogled
    End Function

    <Fact>
    Public Sub VatBooks_FillTheUsersWorkTablesWithinTheTypedDates()
        _Meni("P_ODBDDVTXT", "Naprej")
        _Predogled()
        Assert.Equal(5, CInt(_Sql("SELECT COUNT(*) FROM ODBDDVTXT001")))
        Assert.Equal(3660D, CDec(_Sql("SELECT ZDDV FROM ODBDDVTXT001 WHERE Sklic=@p0", "P26-12")))

        ' Steps written as "name|value" type into the named condition before Naprej. The two dates
        ' narrow the book to January 2026, which leaves four rows.
        _Meni("P_OBRDDVTXT", "OB.Dur>=#<<OdDur>>#|01.01.2026", "OB.Dur<=#<<DoDur>>#|31.01.2026", "Naprej")
        _Predogled()
        Assert.Equal(4, CInt(_Sql("SELECT COUNT(*) FROM OBRDDVTXT001")))
        Assert.Equal(2252.37D, CDec(_Sql("SELECT SUM(ZDDV) FROM OBRDDVTXT001")))
    End Sub

    <Fact>
    Public Sub DdvO_SumsTheBoxesOfTheQuarterAndWarnsOfAShorterPeriod()
        _Meni("P_DDVIZP", "Naprej")
        ' _objPogForm is the conditions form behind the preview, and mDic._VAR reads each DDV-O
        ' box from it by name. That is why the second run fetches the form anew instead of reusing
        ' this one.
        Dim frm As Form = _Predogled()._objPogForm
        Assert.Equal(1600D, CDec(mDic._VAR("DOBAVE", frm)))
        Assert.Equal(352.37D, CDec(mDic._VAR("OBR22", frm)))
        Assert.Equal(44D, CDec(mDic._VAR("OBRDDVUVZ", frm)))
        Assert.Equal(3000D, CDec(mDic._VAR("OS", frm)))
        Assert.Equal(880D, CDec(mDic._VAR("ODB20", frm)))

        ' PROGINF.MES_ZAVEZANEC is 3: one month only warns, and the boxes hold that month.
        _Meni("P_DDVIZP", "KonMesec|1", "Naprej", "_OKButton")
        frm = _Predogled()._objPogForm
        Assert.Equal(1600D, CDec(mDic._VAR("DOBAVE", frm)))
        Assert.Equal(0D, CDec(mDic._VAR("DOBAVEEU", frm)))
    End Sub

    <Fact>
    Public Sub PaymentDelay_GivesTheOpenBalanceOfEachCustomer()
        _Meni("P_PMTZVALUTACIJO", "Naprej")
        _Predogled()
        ' Customer codes are padded with leading spaces to eight characters. SQL equality ignores
        ' trailing blanks but not leading ones, so an unpadded "1" would find no row.
        Assert.Equal(0.12D, CDec(_Sql("SELECT Saldo FROM PMTZVALUTACIJO001 WHERE Stranka=@p0", "       1")))
        Assert.Equal(300D, CDec(_Sql("SELECT Saldo FROM PMTZVALUTACIJO001 WHERE Stranka=@p0", "       2")))
        ' A smallest balance with decimals, typed as the user's culture writes it.
        _Meni("P_PMTZVALUTACIJO", "Saldo|0,50", "Naprej")
        _Predogled()
        ' 0.12 is below the typed 0,50, so customer 1 drops out of the table altogether, while
        ' customer 2's 300 passes unchanged.
        Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM PMTZVALUTACIJO001 WHERE Stranka=@p0", "       1")))
        Assert.Equal(300D, CDec(_Sql("SELECT Saldo FROM PMTZVALUTACIJO001 WHERE Stranka=@p0", "       2")))
    End Sub

    <Fact>
    Public Sub FinancialStatement_SumsAccountRangesThenEvaluatesFormulasInPasses()
        _Meni("P_IZPBILANCE", "Naprej", "_OKButton")
        _Predogled()
        Assert.Equal(5000D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=10")))
        Assert.Equal(2700D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=40")))
        ' A050 = A040*V1/100 with V1 = 19 from VrednostiBil, A060 = A040-A050.
        Assert.Equal(513D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=50")))
        ' Traced: 2700*19/100 = 513, and 2700-513 = 2187. A060 comes out right only if A050 was
        ' evaluated before it.
        Assert.Equal(2187D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=60")))

        ' A formula naming a line that is not there stops with a message ("AOP 99 manjka."), before
        ' the closing "končano" one.
        _Sql("INSERT INTO KREIRAJBIL (Sifra, Skupina, Besedilo, OdKonto, DoKonto, AOP, Formula, Sistem) VALUES (@p0, '', 'Napaka', '-', '-', 70, 'A099*2', '')", 1)
        Try
            ' These are the same two steps as the first run, but the OK now meets the missing-line
            ' message; _Meni's count check fails if that message does not come up.
            _Meni("P_IZPBILANCE", "Naprej", "_OKButton")
            _Predogled()
        Finally
            _Sql("DELETE FROM KREIRAJBIL WHERE Sifra=@p0 AND AOP=70", 1)
        End Try
        ' The formula lines after it (by AOP, from the top) were left at 0.
        Assert.Equal(0D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=60")))
        ' Account-range lines are summed before any formula runs, so the failed formula leaves AOP
        ' 10 at the 5000 of the first run.
        Assert.Equal(5000D, CDec(_Sql("SELECT Vrednost FROM IzpBilance001 WHERE AOP=10")))
    End Sub

    <Fact>
    Public Sub WriteOff_PostsEachSmallDifferenceAndItsCounterRowIntoAnOpenJournal()
        Try
            _Meni("PARSKE", "Naprej", "Naprej", "_OKButton")
            ' Six rows are three differences, each with its counter row. 26-0001's 0.25 is debited
            ' to 12-000 against a credit on 78-900, and 26-0003's 0.37 is debited to 48-900; these
            ' match the -0.25 and 0.37 open balances of customer 1 in OstaloTests.
            Assert.Equal(6, CInt(_Sql("SELECT COUNT(*) FROM KNJX WHERE Temeljnica=@p0", "PA_1")))
            Assert.Equal(0.25D, CDec(_Sql("SELECT Breme FROM KNJX WHERE Sklic=@p0 AND Konto=@p1", "26-0001", "12-000")))
            Assert.Equal(0.25D, CDec(_Sql("SELECT Dobro FROM KNJX WHERE Sklic=@p0 AND Konto=@p1", "26-0001", "78-900")))
            Assert.Equal(0.37D, CDec(_Sql("SELECT Breme FROM KNJX WHERE Sklic=@p0 AND Konto=@p1", "26-0003", "48-900")))
            Assert.Equal(6, CInt(_Sql("SELECT MAX(Zap) FROM KNJX WHERE Temeljnica=@p0", "PA_1")))
        Finally
            _Sql("DELETE FROM KNJX WHERE Temeljnica=@p0", "PA_1")
        End Try

        ' No difference below the limit: nothing is posted.
        _Meni("PARSKE", "Znesek|0,10", "Naprej", "_OKButton")
        ' Both 0.25 and 0.37 are above the 0,10 limit, so nothing qualifies. The count covers all
        ' of KNJX and so relies on the Finally above having removed PA_1.
        Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM KNJX")))
    End Sub

    <Fact>
    Public Sub CarryOver_OpensTheNewYearWithBalancesOpenItemsAndLocks()
        Try
            _Meni("PRENOSNL_NET", "Leto|2026", "Naprej", "_YesButton", "=2026", "_OKButton", "_OKButton")
            ' Opening rows go to period 0 of 2026 under OT_PMTF. 76-000 gets none, so not every
            ' account's balance is carried over as an opening row.
            Assert.Equal(1100D, CDec(_Sql("SELECT Breme FROM KNJ WHERE Leto=2026 AND Obdobje=0 AND Temeljnica='OT_PMTF' AND Konto=@p0", "10-000")))
            Assert.Equal(1500D, CDec(_Sql("SELECT Dobro FROM KNJ WHERE Leto=2026 AND Obdobje=0 AND Temeljnica='OT_PMTF' AND Konto=@p0", "90-000")))
            Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM KNJ WHERE Leto=2026 AND Obdobje=0 AND Konto=@p0", "76-000")))
            Assert.Equal(3000D, CDec(_Sql("SELECT Breme FROM KNJ WHERE Leto=2026 AND Temeljnica='OT_PMTA' AND Analitika=@p0", "PE1")))
            ' Open items come over one per reference under OT_SAL, on the side they are open on
            ' (220 debit for 25-0101, 366 credit for P25-7). OT_DSAL carries the foreign-currency
            ' amount in Bdevizno.
            Assert.Equal(220D, CDec(_Sql("SELECT Breme FROM KNJ WHERE Leto=2026 AND Temeljnica='OT_SAL' AND Sklic=@p0", "25-0101")))
            Assert.Equal(366D, CDec(_Sql("SELECT Dobro FROM KNJ WHERE Leto=2026 AND Temeljnica='OT_SAL' AND Sklic=@p0", "P25-7")))
            Assert.Equal(500D, CDec(_Sql("SELECT Bdevizno FROM KNJ WHERE Leto=2026 AND Temeljnica='OT_DSAL' AND Sklic=@p0", "25-0103")))
            ' The old year is locked, the new one open.
            Assert.Equal("2026_00", Knjigovodstvo._NastNaziva("BERI", "ZAKLENIGK", "", ""))
            ' Checking a locked period raises a message, so its OK is queued before the call. The
            ' count of one after it shows that the 2025/12 check raised exactly that message.
            _PritisniVDialogu("_OKButton")
            Assert.False(Knjigovodstvo._KontrolaLetaGlavna(2025, 12))
            Assert.Equal(1, _Odgovorjenih())
            Assert.True(Knjigovodstvo._KontrolaLetaGlavna(2026, 1))

            ' A second run finds the opening and stops.
            Dim nVrstic As Integer = CInt(_Sql("SELECT COUNT(*) FROM KNJ"))
            ' Only Naprej and the OK for the stop message are given, and an unchanged KNJ count
            ' shows nothing was posted the second time.
            _Meni("PRENOSNL_NET", "Leto|2026", "Naprej", "_OKButton")
            Assert.Equal(nVrstic, CInt(_Sql("SELECT COUNT(*) FROM KNJ")))
        Finally
            ' Cleanup resets the matching flags on every KNJ row, not only 2026's. It also puts
            ' both lock settings that have no user back to 2024_12, in the same form as the
            ' 2026_00 read above.
            _Sql("DELETE FROM KNJ WHERE Leto=2026 AND Obdobje=0; UPDATE KNJ SET Zapiranje=0, Dzapiranje=0; " &
                 "UPDATE NASTNAZIVA SET VrednostSpr=@p0 WHERE ImeSpr IN ('ZAKLENIDK', 'ZAKLENIGK') AND ISNULL(Uporabnik, '')=''", "2024_12")
        End Try
    End Sub

    <Fact>
    Public Sub CarryOver_RefusesToRunOverOpenJournals()
        _Sql("INSERT INTO KNJX (Obdobje, Leto, Temeljnica, Zap, Konto, Breme, Dobro) VALUES (1, 2026, @p0, 1, '10-000', 1, 0)", "TT_9")
        Try
            _Meni("PRENOSNL_NET", "Leto|2026", "Naprej", "_OKButton")
            Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM KNJ WHERE Obdobje=0")))
        Finally
            _Sql("DELETE FROM KNJX WHERE Temeljnica=@p0", "TT_9")
        End Try
    End Sub

    <Fact>
    Public Sub AutomaticMatching_ClosesTheItemsWhoseBalanceIsZero()
        ' This 300 credit under 26-0002 nets that reference to zero against the seed, so matching
        ' flags its rows. 26-0001, at -0.25, stays open.
        _Sql("INSERT INTO KNJ (Obdobje, Leto, Temeljnica, Zap, Konto, Stranka, Sklic, Breme, Dobro, Bdevizno, Ddevizno, Tip, Zapiranje, Dzapiranje) " &
             "VALUES (3, 2026, @p0, 1, '12-000', '       2', '26-0002', 0, 300, 0, 0, 'S', 0, 0)", "TT_9")
        Try
            _Meni("AVTZAPIRANJE", "=2026", "_OKButton")
            Assert.Equal(2, CInt(_Sql("SELECT SUM(Zapiranje) FROM KNJ WHERE Sklic=@p0", "26-0002")))
            Assert.Equal(0, CInt(_Sql("SELECT SUM(Zapiranje) FROM KNJ WHERE Sklic=@p0", "26-0001")))
        Finally
            _Sql("DELETE FROM KNJ WHERE Temeljnica=@p0; UPDATE KNJ SET Zapiranje=0, Dzapiranje=0", "TT_9")
        End Try
    End Sub

    <Fact>
    Public Sub Archive_CopiesEveryTableIntoTheNamedDatabase()
        _Sql("CREATE DATABASE CYNOTIATEST")
        Try
            _Meni("PRENOSNL_DRUGABAZA", "=2025", "=CYNOTIATEST", "_NoButton")
            ' Three-part names read the copy. Equal counts of whole tables show that every row was
            ' copied, not just the 2025 ones, which number 19 in KNJ.
            Assert.Equal(CInt(_Sql("SELECT COUNT(*) FROM KNJ")), CInt(_Sql("SELECT COUNT(*) FROM CYNOTIATEST..KNJ")))
            Assert.Equal(CInt(_Sql("SELECT COUNT(*) FROM VHOD")), CInt(_Sql("SELECT COUNT(*) FROM CYNOTIATEST..VHOD")))
            Assert.Equal(19, CInt(_Sql("SELECT COUNT(*) FROM KNJ WHERE Leto=2025")))
        Finally
            _Sql("DROP DATABASE CYNOTIATEST")
        End Try
    End Sub

    <Fact>
    Public Sub Journal_MergeRenumbersTheTargetAfterTheMovedRows()
        Try
            _Meni("ZAMENJAJTEMELJ", "LetoStaraT|2026", "ObdobjeStaraTZ|3", "OznakaStaraT|TE", "StevilkaStaraT|5",
                  "LetoNovaT|2026", "ObdobjeNovaTZ|2", "OznakaNovaT|TE", "StevilkaNovaT|1",
                  "Naprej", "_YesButton", "_YesButton", "_OKButton", "Prekini")
            ' TE_5 of period 3 is emptied, and its rows take Zap 1 and 2 in TE_1 of period 2. The
            ' target's own rows move up behind them, so the 200 row formerly at 1 is now at 3 and
            ' MAX(Zap) is 4.
            Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM KNJ WHERE Temeljnica=@p0", "TE_5")))
            Assert.Equal(50D, CDec(_Sql("SELECT Breme FROM KNJ WHERE Leto=2026 AND Obdobje=2 AND Temeljnica=@p0 AND Zap=1", "TE_1")))
            Assert.Equal(200D, CDec(_Sql("SELECT Breme FROM KNJ WHERE Leto=2026 AND Obdobje=2 AND Temeljnica=@p0 AND Zap=3", "TE_1")))
            Assert.Equal(4, CInt(_Sql("SELECT MAX(Zap) FROM KNJ WHERE Leto=2026 AND Obdobje=2 AND Temeljnica=@p0", "TE_1")))
        Finally
            ' The undo finds the moved rows by their Opis and Zap 1 and 2 and sends them back to
            ' TE_5 of period 3. It then shifts the rest of TE_1 down by two.
            _Sql("UPDATE KNJ SET Obdobje=3, Temeljnica='TE_5' WHERE Leto=2026 AND Obdobje=2 AND Temeljnica=@p0 AND Zap<=2 AND Opis=@p1; " &
                 "UPDATE KNJ SET Zap=Zap-2 WHERE Leto=2026 AND Obdobje=2 AND Temeljnica=@p0 AND Zap>2", "TE_1", "Prenos med računi")
        End Try
    End Sub

    <Fact>
    Public Sub Journal_CopyOpensAJournalAndMarkFlagsTheRowsBelowTheNumber()
        Try
            _Meni("ZAMENJAJTEMELJ", "LetoStaraT|2026", "ObdobjeStaraTZ|1", "OznakaStaraT|IR", "StevilkaStaraT|1", "PrvaZapSt|4",
                  "LetoNovaT|2026", "ObdobjeNovaTZ|4", "OznakaNovaT|IR", "StevilkaNovaT|9",
                  "Kopiraj", "_YesButton", "_OKButton", "Označi", "_YesButton", "_OKButton", "<zapri>", "Prekini")
            Assert.Equal(8, CInt(_Sql("SELECT COUNT(*) FROM KNJX WHERE Leto=2026 AND Obdobje=4 AND Temeljnica=@p0", "IR_9")))
            ' PrvaZapSt 4 marks the rows of IR_1 numbered below it, 1 to 3, so three flags sum to
            ' 3. The copy of eight rows lands in KNJX as the open journal IR_9.
            Assert.Equal(3, CInt(_Sql("SELECT SUM(ZapKontov) FROM KNJ WHERE Leto=2026 AND Obdobje=1 AND Temeljnica=@p0", "IR_1")))
        Finally
            _Sql("DELETE FROM KNJX WHERE Temeljnica=@p0; UPDATE KNJ SET ZapKontov=0", "IR_9")
        End Try
    End Sub

    <Fact>
    Public Sub Settings_SaveTheCompanyDataAndReadItBack()
        Dim sTel As String = _Sql("SELECT TEL FROM PROGINF").ToString
        Try
            _Meni("UPORABNIK", "TEL|01 999 88 77", "Shrani")
            Assert.Equal("01 999 88 77", _Sql("SELECT TEL FROM PROGINF"))
            Assert.Equal("01 999 88 77", Knjigovodstvo._PreberiProginf("TEL").ToString)
        Finally
            _Sql("UPDATE PROGINF SET TEL=@p0", sTel)
        End Try

        ' A setting read before it exists is made with the given default; a write changes it.
        Try
            Assert.Equal("A", Knjigovodstvo._NastNaziva("BERI", "TESTNAST", "001", "A"))
            Knjigovodstvo._NastNaziva("PISI", "TESTNAST", "001", "B")
            Assert.Equal("B", Knjigovodstvo._NastNaziva("BERI", "TESTNAST", "001", "A"))
        Finally
            _Sql("DELETE FROM NASTNAZIVA WHERE ImeSpr=@p0", "TESTNAST")
        End Try

        ' The user's settings dialog (mDic._AZUR_NASTAVITEV) saves a ticked setting into NASTAVITVE.
        Try
            ' A step may be a function of the open form. Here it ticks the check box by caption
            ' before Shrani saves, and the value is stored as "1".
            _Meni("NASTAVITVEUPORABNIKA", Function(frm As Form) _Oznaci(frm, "OpenOffice"), "Shrani")
            Assert.Equal("1", _Sql("SELECT VREDNOST FROM NASTAVITVE WHERE UPORABNIK=@p0 AND SPREMENLJIVKA=@p1", "001", "OPENOFFICE"))
        Finally
            _Sql("UPDATE NASTAVITVE SET VREDNOST=@p0 WHERE UPORABNIK=@p1 AND SPREMENLJIVKA=@p2", "0", "001", "OPENOFFICE")
        End Try
    End Sub

    ''' <summary>
    ''' Searches the form's controls, including nested ones via _Vse, for the first check box whose
    ''' caption matches exactly. It ticks that box and reports whether one was found; with no match
    ''' the form is left as it was.
    ''' </summary>
    Private Function _Oznaci(ByVal frm As Form, ByVal sNapis As String) As Boolean
        Dim objPolje As CheckBox = _Vse(frm).OfType(Of CheckBox).FirstOrDefault(Function(c) c.Text = sNapis)
        If objPolje IsNot Nothing Then objPolje.Checked = True
        Return objPolje IsNot Nothing
    End Function

    <Fact>
    Public Sub PaymentOrdersAndCompensations_ShowTheirRows()
        _Meni("VIRMANI")
        Dim frm As Form = Application.OpenForms.OfType(Of Virmani).Single
        Dim objMreza As DataGridView = frm.Controls.Find("_objDataGridView", True)(0)
        Assert.Equal(2, objMreza.RowCount)
        ' The dictionary's nine columns, not all the table's.
        Assert.Equal(9, objMreza.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Visible))
        ' Popravi edits the current order in the dictionary's editor.
        Try
            ' The answers are queued before the click because the editor opens inside
            ' PerformClick. The count of 2 after it shows both were used.
            _PritisniVDialogu("VREDNOST|125", "Shrani")
            _Gumb(frm, "Popravi").PerformClick()
            Assert.Equal(2, _Odgovorjenih())
            Assert.Equal(125D, CDec(_Sql("SELECT Vrednost FROM VIRMANI WHERE ZapSt=1")))
            Assert.Equal(125D, CDec(CType(objMreza.Rows(0).DataBoundItem, DataRowView)("Vrednost")))
        Finally
            _Sql("UPDATE VIRMANI SET Vrednost=@p0 WHERE ZapSt=1", 122)
        End Try
        ' A blank new order is not saved: the mandatory number is asked for, and the form stays open.
        _PritisniVDialogu("Shrani", "_OKButton", "Prekini")
        _Gumb(frm, "Nov").PerformClick()
        Assert.Equal(3, _Odgovorjenih())
        Assert.Equal(2, objMreza.RowCount)
        frm.Close()

        _Meni("KOMPENZACIJE")
        frm = Application.OpenForms.OfType(Of Kompenzacije).Single
        objMreza = frm.Controls.Find("_objDataGridView", True)(0)
        Assert.Equal(1, objMreza.RowCount)
        Assert.Equal(121.8D, CDec(CType(objMreza.Rows(0).DataBoundItem, DataRowView)("Znesek")))
        frm.Close()
    End Sub
End Class
