Imports CynoTia
Imports System.IO

''' <summary>
''' Files kept in the database, exchange rates, help, upgrade, zip, FIFO, payroll form, translation
''' and a partner's open items.
''' </summary>
<Collection("Baza")>
Public Class OstaloTests

    <Fact>
    Public Sub Datoteka_ShranjenaVBazoSeZapiseNazajEnakaPoBajtih()
        Baza._Zacni()
        Dim sMapa As String = Path.Combine(Path.GetTempPath, "cynotia-datoteke")
        Directory.CreateDirectory(sMapa)
        Dim sDatoteka As String = Path.Combine(sMapa, "racun.bin")
        ' 7 and 256 share no factor, so the first 256 bytes take every value from 0 to 255 once
        ' and a wrong byte anywhere shows.
        Dim aBajti() As Byte = Enumerable.Range(0, 600).Select(Function(i) CByte((i * 7) Mod 256)).ToArray
        File.WriteAllBytes(sDatoteka, aBajti)
        Try
            _PritisniVDialogu("PATH|" & sDatoteka, "Naprej", "Prekini")
            AppVars._MDIParent._IzvediMeni("SHRANIDATOTEKO")
            Assert.Equal(600, CInt(_Sql("SELECT SIZE FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)))

            ' The original is gone: the stored bytes are written back out.
            File.Delete(sDatoteka)
            Dim sNazaj As String = Path.Combine(sMapa, "nazaj.bin")
            ' The call returns the path it wrote to. With the original deleted, the bytes can have
            ' come only from the database.
            Assert.Equal(sNazaj, ExportFileSQL_KNJ._PreberiFileIzSQLServer(sNazaj, sDatoteka, False))
            Assert.Equal(aBajti, File.ReadAllBytes(sNazaj))
        Finally
            _Sql("DELETE FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)
            Directory.Delete(sMapa, True)
        End Try
    End Sub

    <Fact>
    Public Sub Datoteka_SamoPovezavaHraniPotBrezVsebine()
        Baza._Zacni()
        Dim sDatoteka As String = Path.Combine(Path.GetTempPath, "cynotia-povezava.txt")
        File.WriteAllText(sDatoteka, "samo povezava")
        Try
            ' The final True stores just the path, so BINARY stays NULL.
            ExportFileSQL_KNJ._SaveDocumentToSQLServer(sDatoteka, "", "", "", "", "", True)
            Assert.IsType(Of DBNull)(_Sql("SELECT [BINARY] FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka))
            ' A file still at its path is opened there, not read from the database.
            Assert.Equal(sDatoteka, ExportFileSQL_KNJ._PreberiFileIzSQLServer(Path.Combine(Path.GetTempPath, "cynotia-ni.txt"), sDatoteka, False))
        Finally
            _Sql("DELETE FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)
            File.Delete(sDatoteka)
        End Try
    End Sub

    <Fact>
    Public Sub Datoteka_ZeShranjenaOstaneBrezPotrditveInBrisiJoOdstrani()
        Baza._Zacni()
        Dim sDatoteka As String = Path.Combine(Path.GetTempPath, "cynotia-brisi.txt")
        File.WriteAllText(sDatoteka, "prva")
        Try
            ' The first version "prva" is 4 UTF-8 bytes and the rewrite is longer, so a SIZE still
            ' at 4 shows the stored copy was kept.
            ExportFileSQL_KNJ._SaveDocumentToSQLServer(sDatoteka)
            File.WriteAllText(sDatoteka, "druga različica")
            ' Stored again: No keeps the stored file.
            _PritisniVDialogu("PATH|" & sDatoteka, "Naprej", "Prekini")
            ' The second queue answers the question whether to replace the stored file (No) and
            ' the message after it.
            _PritisniVDialogu("_NoButton", "_OKButton")
            AppVars._MDIParent._IzvediMeni("SHRANIDATOTEKO")
            Assert.Equal(4, CInt(_Sql("SELECT SIZE FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)))
            ' Briši, confirmed, removes it.
            _PritisniVDialogu("PATH|" & sDatoteka, "Briši")
            _PritisniVDialogu("_YesButton")
            AppVars._MDIParent._IzvediMeni("SHRANIDATOTEKO")
            Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)))
        Finally
            _Sql("DELETE FROM DATOTEKE_BINARY WHERE [PATH]=@p0", sDatoteka)
            File.Delete(sDatoteka)
        End Try
    End Sub

    <Fact>
    Public Sub Tecaji_SeznamZDvemaValutamaDaVrsticiTecaj()
        Baza._Zacni()
        ' A day of this year that the seed has no rates for (the import takes this year and the last).
        Dim dDan As New Date(Now.Year, 1, 2)
        Dim sDatum As String = Format(dDan, "yyyyMMdd")
        Dim sSeznam As String = Path.Combine(Path.GetTempPath, "cynotia-tecajnica.xml")
        ' USD is written with a dot and CHF with a comma, so the import must read both decimal
        ' separators. JPY has no row in VALUTA.
        File.WriteAllText(sSeznam, "<DtecBS xmlns=""http://www.bsi.si""><tecajnica datum=""" & Format(dDan, "yyyy-MM-dd") & """>" &
            "<tecaj oznaka=""USD"" sifra=""840"">1.0512</tecaj><tecaj oznaka=""CHF"" sifra=""756"">0,9378</tecaj>" &
            "<tecaj oznaka=""JPY"" sifra=""392"">161.42</tecaj></tecajnica></DtecBS>")
        Dim sNaslov As String = CynoTia.My.MySettings.Default.TecajnicaURL
        ' The rate list is read from the local file through a file URI, and the setting is put
        ' back in Finally.
        CynoTia.My.MySettings.Default.TecajnicaURL = New Uri(sSeznam).AbsoluteUri
        Try
            AppVars._MDIParent._IzvediMeni("TECAJIINTERNET")
            ' Run twice: a rate is replaced, not added again; JPY is not in VALUTA.
            AppVars._MDIParent._IzvediMeni("TECAJIINTERNET")
            ' Two runs give two rows: USD and CHF once each, with JPY left out.
            Assert.Equal(2, CInt(_Sql("SELECT COUNT(*) FROM TECAJ WHERE DATUM=@p0", sDatum)))
            Assert.Equal(1.0512D, CDec(_Sql("SELECT SREDNJI FROM TECAJ WHERE DEVIZA='USD' AND DATUM=@p0", sDatum)))
            Assert.Equal(0.9378D, CDec(_Sql("SELECT SREDNJI FROM TECAJ WHERE DEVIZA='CHF' AND DATUM=@p0", sDatum)))
        Finally
            CynoTia.My.MySettings.Default.TecajnicaURL = sNaslov
            _Sql("DELETE FROM TECAJ WHERE DATUM=@p0", sDatum)
            File.Delete(sSeznam)
        End Try
    End Sub

    <Fact>
    Public Sub Tecaj_SeznamIzMenijaInNovTecajSF4()
        Baza._Zacni()
        Dim sGlave As String = ""
        Dim nVrstic As Integer = -1
        _PritisniVDialogu(_VOknu(Of SplosnaGrid)(Sub(frm)
                                                     ' The grid's visible column captions are joined in
                                                     ' order for the assertion after the menu returns.
                                                     sGlave = String.Join(",", frm._objDataGridView.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
                                                     ' F4 on the grid, as the user presses it: a new rate on a new date, saved.
                                                     _PritisniVDialogu("DATUM|02.01.2020", "Shrani")
                                                     ' The KeyDown handler is private, so reflection
                                                     ' calls it with a KeyEventArgs for F4, as a real key
                                                     ' press would.
                                                     frm.GetType.GetMethod("_objDataGridView_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm._objDataGridView, New KeyEventArgs(Keys.F4)})
                                                     ' DataTable.Select reads the date as an ISO literal,
                                                     ' while the database stores it as 20200102.
                                                     nVrstic = frm._objTmpDT.Select("DATUM='2020-01-02'").Length
                                                 End Sub))
        Try
            AppVars._MDIParent._IzvediMeni("TECAJ")
            Assert.Equal("Datum,Valuta,Enota,Srednji tečaj", sGlave)
            Assert.Equal(1, nVrstic)
            Assert.Equal(1, CInt(_Sql("SELECT COUNT(*) FROM TECAJ WHERE DATUM='20200102'")))
        Finally
            _Sql("DELETE FROM TECAJ WHERE DATUM='20200102'")
        End Try
    End Sub

    <Fact>
    Public Sub Pomoc_PrikazeBesediloPomociGlavnegaOkna()
        Baza._Zacni()
        Dim sBesedilo As String = ""
        ' Collects the text of every rich-text box on the help form, nested ones included, into
        ' one string.
        _PritisniVDialogu(_VOknu(Of SplosnaRTF)(Sub(frm) sBesedilo = String.Concat(_Vse(frm).OfType(Of RichTextBox).Select(Function(r) r.Text))))
        AppVars._MDIParent._IzvediMeni("POMOC")
        Assert.Contains("Ukaze izberete v meniju glavnega okna", sBesedilo)
    End Sub

    <Fact>
    Public Sub Nadgradnja_SeUstaviPriPreverjanjuLicenceInNeSpremeniNicesar()
        Baza._Zacni()
        ' Joins SIFRA, TIP_BAZE and ZAD_NADGRADNJA into one string, to show that none of them
        ' changed.
        Dim sProginf As String = CStr(_Sql("SELECT SIFRA + '|' + TIP_BAZE + '|' + CONVERT(varchar(8), ZAD_NADGRADNJA, 112) FROM PROGINF"))
        ' No dialog may come up: one that does is closed.
        _PritisniVDialogu("<zapri>")
        AppVars._MDIParent._IzvediMeni("NADGRADI")
        ' DoEvents lets pending window messages run, so a dialog raised late is still counted.
        Application.DoEvents()
        Assert.Equal(0, _Odgovorjenih())
        Assert.Equal(sProginf, CStr(_Sql("SELECT SIFRA + '|' + TIP_BAZE + '|' + CONVERT(varchar(8), ZAD_NADGRADNJA, 112) FROM PROGINF")))
        ' Not a single NADGRADI row got a check date, a load start or a log entry.
        Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM NADGRADI WHERE DATUM_CEKIRANJA IS NOT NULL OR ZACETEK_NALAGANJA IS NOT NULL OR SPOROCILO_LOG IS NOT NULL")))
        ' The licence code decodes to nothing: its last three characters are no user code.
        Assert.Equal("", New Encription()._Decrypt(CStr(_Sql("SELECT SIFRA FROM PROGINF"))))
    End Sub

    <Fact>
    Public Sub Zip_ArhivSeRazpakiraVEnakeBajte()
        Dim sMapa As String = Path.Combine(Path.GetTempPath, "cynotia-zip")
        If Directory.Exists(sMapa) Then Directory.Delete(sMapa, True)
        Directory.CreateDirectory(Path.Combine(sMapa, "nazaj"))
        ' 31 is odd, so the bytes cycle through all 256 values.
        Dim aPrva() As Byte = Enumerable.Range(0, 5000).Select(Function(i) CByte((i * 31) Mod 256)).ToArray
        Dim aDruga() As Byte = Text.Encoding.UTF8.GetBytes("Račun št. 1" & vbCrLf)
        File.WriteAllBytes(Path.Combine(sMapa, "prva.bin"), aPrva)
        File.WriteAllBytes(Path.Combine(sMapa, "druga.txt"), aDruga)
        Try
            ' Paths as the program builds them, with a backslash before the file name.
            Dim sArhiv As String = sMapa & "\arhiv.zip"
            Assert.True(ZipIxdero.Compress({sMapa & "\prva.bin", sMapa & "\druga.txt"}, sArhiv))
            ZipIxdero.Uncompress(sArhiv, Path.Combine(sMapa, "nazaj") & "/")
            Assert.Equal(aPrva, File.ReadAllBytes(Path.Combine(sMapa, "nazaj", "prva.bin")))
            Assert.Equal(aDruga, File.ReadAllBytes(Path.Combine(sMapa, "nazaj", "druga.txt")))
            ' A new archive under the same name replaces the old one.
            Assert.True(ZipIxdero.Compress({sMapa & "\druga.txt"}, sArhiv))
            ' znova is not created beforehand, so Uncompress makes it. Only druga.txt comes out,
            ' so the new archive replaced the old one instead of adding to it.
            Assert.True(ZipIxdero.Uncompress(sArhiv, Path.Combine(sMapa, "znova") & "/"))
            Assert.Equal({"druga.txt"}, Directory.GetFiles(Path.Combine(sMapa, "znova")).Select(Function(s) Path.GetFileName(s)).ToArray)
            Assert.Equal(aDruga, File.ReadAllBytes(Path.Combine(sMapa, "znova", "druga.txt")))
        Finally
            Directory.Delete(sMapa, True)
        End Try
    End Sub

    <Fact>
    Public Sub Fifo_IzdajaPoPrvihPrejemih()
        Baza._Zacni()
        ' Just warehouse '  3' is reset to 0, so the prices asserted come from this run.
        _Sql("UPDATE SKUPAJ SET FIFOCENA=0 WHERE SKLAD1='  3'")
        AppVars._MDIParent._IzvediMeni("FIFO")
        ' 10 at 5.00 and 10 at 5.50 received, 15 issued: (10*5.00 + 5*5.50)/15.
        Assert.Equal(5.1667D, CDec(_Sql("SELECT FIFOCENA FROM SKUPAJ WHERE STEVILKA='2026N00000002'")))
        ' A price of 5.50 means this issue is taken wholly from the second receipt.
        Assert.Equal(5.5D, CDec(_Sql("SELECT FIFOCENA FROM SKUPAJ WHERE STEVILKA='2026D00000004'")))
    End Sub

    <Fact>
    Public Sub Place_ObrazecIzSlovarjaZGumbi()
        Baza._Zacni()
        Dim sNaslov As String = "", sUre As String = "", sGumbi As String = ""
        _PritisniVDialogu(_VOknu(Of OSSplosna)(Sub(frm)
                                                   sNaslov = frm.Text
                                                   sUre = mDic._VAR("URE", frm)
                                                   ' Buttons are found by the control name Button, so
                                                   ' all three carry that name; their captions come
                                                   ' from the dictionary.
                                                   sGumbi = String.Join(",", frm.Controls.Find("Button", True).Select(Function(b) b.Text))
                                               End Sub))
        AppVars._MDIParent._IzvediMeni("PLACE")
        Assert.Equal("Obračun plač", sNaslov)
        Assert.Equal("168", sUre)
        Assert.Equal("Izracun_place,Pregled,Zapri", sGumbi)
    End Sub

    <Fact>
    Public Sub Prevod_IzSlovarjaInNeznanaBesedaSeVpise()
        Baza._Zacni()
        Dim sTip As String = AppVars._gsTipPrevoda
        Try
            AppVars._gsTipPrevoda = "EN"
            Assert.Equal("Exchange rates", Prevodi._Prevedi("Tečajna lista"))
            ' The & accelerator marker is dropped before the lookup.
            Assert.Equal("Exchange rates", Prevodi._Prevedi("&Tečajna lista"))
            Assert.Equal("Neznana beseda", Prevodi._Prevedi("Neznana beseda"))
            ' An unknown word comes back unchanged and is written to SLOVAR with an empty
            ' translation.
            Assert.Equal("", _Sql("SELECT PREBESEDA FROM SLOVAR WHERE SLOBESEDA='Neznana beseda' AND TIP='EN'"))
            Assert.Equal("Tečajna lista", Prevodi._Prevedi_VSlo("Exchange rates"))
            ' A translated button hands back its Slovene caption.
            _Sql("INSERT INTO SLOVAR (SLOBESEDA, TIP, PREBESEDA) VALUES ('Naprej', 'EN', 'Next')")
            Dim frm As New PreglediPogoji With {._sTabelaDic = "P_SIFRBLAG"}
            frm._Azuriraj()
            ' The button shows the translated "Next", and the step presses it by that caption.
            _PritisniVDialogu("Next")
            frm.ShowDialog()
            ' Tag receives the Slovene caption, Naprej, although the button showed Next.
            Assert.Equal("Naprej", frm.Tag)
            AppVars._gsTipPrevoda = ""
            Assert.Equal("Tečajna lista", Prevodi._Prevedi("Tečajna lista"))
        Finally
            AppVars._gsTipPrevoda = sTip
            ' Cleanup removes the inserted Naprej entry and every EN entry with an empty
            ' translation, which includes the one written for Neznana beseda.
            _Sql("DELETE FROM SLOVAR WHERE SLOBESEDA='Naprej' OR (TIP='EN' AND PREBESEDA='')")
        End Try
    End Sub

    <Fact>
    Public Sub Saldakonti_OdprtePostavkeKupcaIzKnj()
        Baza._Zacni()
        Dim aVrstice As New List(Of String)
        Dim objBeri As Action(Of SplosnaGrid) = Sub(frm)
                                                     For Each r As DataRow In frm._objTmpDT.Rows
                                                         ' Each row becomes its text columns joined by | with
                                                         ' the balance appended in invariant culture, so
                                                         ' -0.25 does not come out as -0,25.
                                                         aVrstice.Add(String.Join("|", r.ItemArray.Where(Function(o) TypeOf o Is String).Concat({CDec(r("Saldo")).ToString(Globalization.CultureInfo.InvariantCulture)})))
                                                     Next
                                                 End Sub
        _PritisniVDialogu(_VOknu(objBeri))
        Ostalo._Pregled_Saldakontov("K", "       1", True)
        ' Customer 1's -0.25 and 0.37 are the differences the write-off test in KnjigovodstvoTests
        ' posts on 12-000.
        Assert.Equal({"12-000|26-0001|-0.25", "12-000|26-0003|0.37"}, aVrstice.ToArray)
        aVrstice.Clear()
        _PritisniVDialogu(_VOknu(objBeri))
        ' D with supplier "       2" and no third argument gives one 22-000 row.
        Ostalo._Pregled_Saldakontov("D", "       2")
        Assert.Equal({"22-000|-121.80"}, aVrstice.ToArray)
    End Sub
End Class
