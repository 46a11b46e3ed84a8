Imports CynoTia

''' <summary>
''' Fixed assets and company databases, from the menu Osnovna sredstva. The seeded
''' assets cost 12000 at 20 % a year: 1 from January, 2 activated in March 2026, 3 with a residual
''' value of 1000 and 9000 written off by 2026.
''' </summary>
<Collection("Baza")>
Public Class OsnovnaSredstvaTests

    ''' <summary>The start, then the asset database as KREIRAJBAZOOS and NADGRADNJABAZEOS leave it.</summary>
    Private Shared Sub _Pripravi()
        Baza._Zacni()
        AppVars._MDIParent._IzvediMeni("KREIRAJBAZOOS")
        ' A present _spObracunAM is taken as a finished upgrade. After the first test the upgrade
        ' is skipped and the asset database is reused as it was left.
        If _Stevilo("SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spObracunAM]')") = 0 Then
            ' The upgrade creates the procedures through Reindexiraj, which reports its end.
            _PritisniVDialogu("_OKButton")
            AppVars._MDIParent._IzvediMeni("NADGRADNJABAZEOS")
        End If
    End Sub

    Private Shared Function _Stevilo(ByVal _sSQL As String) As Decimal
        ' JeNul turns NULL, which SUM gives over no rows, into 0 before CDec.
        Return CDec(JeNul(_Sql(_sSQL), 0))
    End Function

    ''' <summary>The year's depreciation of an asset by month, from OBRACUNOS.</summary>
    Private Shared Function _Amortizacija(ByVal _sSifraOS As String, ByVal _nLeto As Integer) As Decimal()
        ' Index m-1 holds month m, and months with no OBRACUNOS rows are 0. Rounding to two
        ' decimals lets the tests compare with exact amounts such as 200.
        Return Enumerable.Range(1, 12).Select(Function(m) Math.Round(CDec(JeNul(_Sql("SELECT sum(amort) FROM obracunos WHERE sifraos=@p0 AND leto=@p1 AND mesec=@p2", _sSifraOS, _nLeto, m), 0)), 2)).ToArray
    End Function

    <Fact>
    Public Sub KreirajInNadgradiBazo_UstvariTabeleFunkcijoInProcedure()
        Baza._Zacni()
        AppVars._MDIParent._IzvediMeni("KREIRAJBAZOOS")
        ' The OK is queued ahead of REINDEXIRAJ, whose end message it answers.
        _PritisniVDialogu("_OKButton")
        AppVars._MDIParent._IzvediMeni("REINDEXIRAJ")
        AppVars._MDIParent._IzvediMeni("NADGRADNJABAZEOS")
        Assert.Equal(9D, _Stevilo("SELECT count(*) FROM TIPSPREMEMBE"))
        Assert.Equal(1D, _Stevilo("SELECT count(*) FROM sys.synonyms WHERE name = 'POSTE'"))
        Assert.Equal(1D, _Stevilo("SELECT count(*) FROM sys.columns WHERE name = N'Amort_oslab' AND object_id = OBJECT_ID(N'obracunos')"))
        Assert.Equal(1D, _Stevilo("SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spObracunAMzaSifro]')"))
        ' 12000 at 20 % a year, January of 2026.
        Assert.Equal(200D, Math.Round(_Stevilo("SELECT dbo._ObrAmortODDOMesec('1', '20251215', 12000, 0, 20, 2026, 1, 1)"), 2))
    End Sub

    <Fact>
    Public Sub ObracunAmortizacije_12000Po20Odstotkov_200NaMesec()
        _Pripravi()
        ' These answer a confirmation and the closing message of the depreciation run.
        _PritisniVDialogu("_YesButton", "_OKButton")
        AppVars._MDIParent._IzvediMeni("OS_OBRACUNAM")
        Assert.Equal(Enumerable.Repeat(200D, 12).ToArray, _Amortizacija("1", 2026))
        Assert.Equal(200D, Math.Round(_Stevilo("SELECT amort7 FROM obros WHERE leto = 2026 AND sifraos = '1'"), 2))
        ' This is the whole-year sum of the three seeded assets: 2400 for asset 1, 1800 for asset
        ' 2 and 2000 for asset 3, as traced in the next test.
        Assert.Equal(6200D, Math.Round(_Stevilo("SELECT sum(amort) FROM obracunos WHERE leto = 2026"), 2))
    End Sub

    <Fact>
    Public Sub Amortizacija_OdMesecaPoAktiviranjuInDoPreostaleVrednosti()
        _Pripravi()
        ' Activated on 10 March: from April on, 1800 for the year.
        MFunkcijeOS._ObracunAMzaSifro("2")
        Dim a() As Decimal = _Amortizacija("2", 2026)
        Assert.Equal({0D, 0D, 0D, 200D}, a.Take(4).ToArray)
        ' Nine months from April at 200 each: 9 × 200 = 1800.
        Assert.Equal(1800D, a.Sum)
        ' 9000 written off and 1000 to remain of 12000: 200 a month until October.
        MFunkcijeOS._ObracunAMzaSifro("3")
        a = _Amortizacija("3", 2026)
        Assert.Equal({200D, 0D, 0D}, a.Skip(9).ToArray)
        ' 12000 - 9000 - 1000 leaves 2000 to write off, which is 10 months at 200, so months 11
        ' and 12 are 0.
        Assert.Equal(2000D, a.Sum)
    End Sub

    <Fact>
    Public Sub ZakljucekLeta_KoncneInZacetneVrednostiAmortizacijaInNovoLeto()
        _Pripravi()
        Try
            _PritisniVDialogu("_YesButton", "_OKButton", "_OKButton", "_OKButton")
            AppVars._MDIParent._IzvediMeni("OS_ZAKLJUCILETO")
            ' Asset 1's end value for 2026 holds 2400, its 12 × 200 of that year.
            Assert.Equal(2400D, _Stevilo("SELECT popnabavna FROM zgodovinaos WHERE sifraos = '1' AND tip = 'K' AND datspremembe = '20261231'"))
            Assert.Equal(1800D, _Stevilo("SELECT popnabavna FROM zgodovinaos WHERE sifraos = '2' AND tip = 'Z' AND datspremembe = '20270101'"))
            ' Asset 2 opens 2027 with its 1800 of 2026, and asset 3 with 9000 + 2000 = 11000.
            Assert.Equal(11000D, _Stevilo("SELECT popnabavna FROM zgodovinaos WHERE sifraos = '3' AND tip = 'Z' AND datspremembe = '20270101'"))
            Assert.Equal(2400D, _Amortizacija("2", 2027).Sum)
            ' Asset 2 runs a full 2027 at 2400. Asset 3 already stands at 11000 of 12000 with 1000
            ' to remain, so it gets nothing.
            Assert.Equal(0D, _Amortizacija("3", 2027).Sum)
            Assert.Equal("2027", AppVars._gsLetoGK)
            Assert.Contains("2027", AppVars._MDIParent.ToolStripLabel1.Text)
        Finally
            ' Cleanup removes the closing and opening history rows and all of 2027's depreciation.
            ' It then puts both stored years and the window caption back to 2026.
            _Sql("DELETE FROM zgodovinaos WHERE (tip = 'K' AND datspremembe = '20261231') OR (tip = 'Z' AND datspremembe = '20270101'); " &
                 "DELETE FROM obracunos WHERE leto = 2027; DELETE FROM obros WHERE leto = 2027")
            Knjigovodstvo._NastNaziva("PISI", "LetoGlavna", AppVars._gsUporabnik, "2026")
            Knjigovodstvo._NastNaziva("PISI", "LetoDavcna", AppVars._gsUporabnik, "2026")
            AppVars._gsLetoGK = "2026"
            AppVars._MDIParent.ToolStripLabel1.Text = "Leto za vnos podatkov:2026"
        End Try
    End Sub

    <Fact>
    Public Sub ZakljucekLeta_SamoOdprtoLetoInZaprtoLetoBrezObracuna()
        _Pripravi()
        Try
            ' 2026 is the open year: 2027 may not be closed before it.
            AppVars._gsLetoGK = "2027"
            ' The OK answers the refusal, and no K row is written for any asset.
            _PritisniVDialogu("_OKButton")
            AppVars._MDIParent._IzvediMeni("OS_ZAKLJUCILETO")
            Assert.Equal(0D, _Stevilo("SELECT count(*) FROM zgodovinaos WHERE tip = 'K'"))
            ' A 'K' row in the year closes it: no more depreciation for it.
            AppVars._gsLetoGK = "2026"
            ' A K row dated 31 December 2026 stands for asset 1. The year's depreciation is
            ' cleared so that any new row would show.
            _Sql("INSERT INTO zgodovinaos (sifraos, datspremembe, opis, tip, nabavna, popnabavna) VALUES ('1', '20261231', 'Končna vrednost', 'K', 12000, 2400); " &
                 "DELETE FROM obracunos WHERE leto = 2026")
            _PritisniVDialogu("_OKButton")
            AppVars._MDIParent._IzvediMeni("OS_OBRACUNAM")
            ' Not even the other assets get rows, so one K row stops the run for the whole year.
            Assert.Equal(0D, _Stevilo("SELECT count(*) FROM obracunos WHERE leto = 2026"))
        Finally
            _Sql("DELETE FROM zgodovinaos WHERE tip = 'K' AND datspremembe = '20261231'")
            AppVars._gsLetoGK = "2026"
        End Try
    End Sub

    <Fact>
    Public Sub NastavitvePrograma_ShraniSinonimIzIzbraneBazeInVrednost()
        _Pripravi()
        ' The year's last two digits name the synonym: 2030 gives KONTO30, as 2026 gives KONTO26
        ' further on.
        AppVars._gsLetoGK = "2030"
        Try
            _PritisniVDialogu(Sub(frm As Form)
                                  ' The lambda runs with the settings form open. It finds the
                                  ' Dok_Combo whose Tag mentions KONTO and picks CYNOTIADIC before
                                  ' SQLSamoProg is set and Shrani saves.
                                  Dim objKonto As ComboBox = frm.Controls.Find("Dok_Combo", True).OfType(Of ComboBox).First(Function(c) c.Tag.ToString.ToUpper.Contains("KONTO"))
                                  objKonto.SelectedItem = objKonto.Items.Cast(Of Object).First(Function(o) o.ToString.ToUpper = "CYNOTIADIC")
                              End Sub, "SQLSamoProg|DA", "Shrani")
            AppVars._MDIParent._IzvediMeni("NASTAVITVE_PROGRAMA")
            ' Saving makes KONTO30 a synonym whose target names the chosen database.
            Assert.Contains("CYNOTIADIC", _Sql("SELECT base_object_name FROM sys.synonyms WHERE name = 'KONTO30'").ToString.ToUpper)
            Assert.Equal("DA", Knjigovodstvo._Izvedi_SQL("SELECT VrednostSpr FROM NASTNAZIVA WHERE ImeSpr = 'SQLSamoProg'"))
        Finally
            _Sql("IF EXISTS (SELECT * FROM sys.synonyms WHERE name = N'KONTO30') DROP SYNONYM [dbo].[KONTO30]; DELETE FROM NASTNAZIVA WHERE ImeSpr = 'SQLSamoProg'")
            AppVars._gsLetoGK = "2026"
        End Try
    End Sub

    <Fact>
    Public Sub IzbiraLeta_NovoLetoSKontnimPlanomPrejsnjega()
        _Pripravi()
        Try
            ' Only a four-digit year other than the working one is taken.
            MFunkcijeOS._IzbiraLeta("30")
            ' Two digits are ignored, and the working year stays 2026.
            Assert.Equal("2026", AppVars._gsLetoGK)
            MFunkcijeOS._IzbiraLeta("2030")
            Assert.Equal("2030", AppVars._gsLetoGK)
            Assert.Contains("2030", AppVars._MDIParent.ToolStripLabel1.Text)
            ' The new year's table KONTO30 is made with as many rows as the working year's
            ' KONTO26.
            Assert.Equal(_Stevilo("SELECT count(*) FROM KONTO26"), _Stevilo("SELECT count(*) FROM KONTO30"))
            Assert.Equal("2030", Knjigovodstvo._NastNaziva("BERI", "LetoGlavna", AppVars._gsUporabnik, ""))
            ' The next start takes the chosen year.
            CynoTia.My.MyApplication._NaloziNastavitve()
            Assert.Equal("2030", AppVars._gsLetoGK)
        Finally
            _Sql("IF EXISTS (SELECT * FROM sys.tables WHERE name = N'KONTO30') DROP TABLE KONTO30")
            Knjigovodstvo._NastNaziva("PISI", "LetoGlavna", AppVars._gsUporabnik, "2026")
            Knjigovodstvo._NastNaziva("PISI", "LetoDavcna", AppVars._gsUporabnik, "2026")
            AppVars._gsLetoGK = "2026"
            AppVars._gsLetoDK = "2026"
            AppVars._MDIParent.ToolStripLabel1.Text = "Leto za vnos podatkov:2026"
        End Try
    End Sub

    Private Shared Function _TiskalniskiPosli() As Integer
        ' Counts the non-empty lines of the listing _Lpstat returns. An empty listing counts 0,
        ' and each line stands for one job.
        Return _Lpstat().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    <Fact>
    Public Sub Nalepke_OznaceneSredstvaNaTiskalnik()
        _Pripravi()
        Dim nPrej As Integer = _TiskalniskiPosli()
        ' Another label layout keeps its own data source.
        _Sql("DELETE FROM oblikeetiket WHERE opisetikete = 'NalepkaBlago'; INSERT INTO oblikeetiket (opisetikete, virpodatkov) VALUES ('NalepkaBlago', 'SELECT * FROM BLAGO')")
        _PritisniVDialogu(Sub(frm As Form)
                              Dim dgv As DataGridView = frm.Controls.Find("_objOSDIDGV", True)(0)
                              ' The grid reads its rows in blocks when it draws them.
                              dgv.Refresh()
                              dgv.ClearSelection()
                              ' Rows 0 and 2 are assets 1 and 3; the pattern below accepts them in
                              ' either order.
                              dgv.Rows(0).Selected = True
                              dgv.Rows(2).Selected = True
                          End Sub, "Tiskaj označene")
        AppVars._MDIParent._IzvediMeni("IZPISNALEPK")
        Dim sVir As String = Knjigovodstvo._Izvedi_SQL("SELECT virpodatkov FROM oblikeetiket WHERE opisetikete = 'NalepkaOS'")
        Assert.Matches("sifraos in \('(1','3|3','1)'\)", sVir)
        Assert.Equal("SELECT * FROM BLAGO", _Sql("SELECT virpodatkov FROM oblikeetiket WHERE opisetikete = 'NalepkaBlago'"))
        ' Exactly one job more than before the run.
        Assert.Equal(nPrej + 1, _TiskalniskiPosli())
        ' No row chosen: nothing to print.
        _PritisniVDialogu(Sub(frm As Form) CType(frm.Controls.Find("_objOSDIDGV", True)(0), DataGridView).ClearSelection(), "Tiskaj označene")
        AppVars._MDIParent._IzvediMeni("IZPISNALEPK")
        ' With nothing selected, the data source becomes a top(0) query and no job is added.
        Assert.Contains("top(0)", Knjigovodstvo._Izvedi_SQL("SELECT virpodatkov FROM oblikeetiket WHERE opisetikete = 'NalepkaOS'"))
        Assert.Equal(nPrej + 1, _TiskalniskiPosli())
    End Sub

    <Fact>
    Public Sub UvozIzAccessa_PrekiniPustiPodatkeInVzameLetoZadnjegaZacetnegaStanja()
        _Pripravi()
        Dim nSredstev As Decimal = _Stevilo("SELECT count(*) FROM registeros")
        _PritisniVDialogu("FILEMDB|/tmp/ni_take.mdb", "Prekini")
        AppVars._MDIParent._IzvediMeni("UVOZI_IZ_MDB")
        ' Prekini leaves the asset register, the stored file path and the working year as they
        ' were.
        Assert.Equal(nSredstev, _Stevilo("SELECT count(*) FROM registeros"))
        Assert.Equal(0D, _Stevilo("SELECT count(*) FROM NASTNAZIVA WHERE ImeSpr = 'FILEMDB' AND VrednostSpr LIKE '%ni_take%'"))
        Assert.Equal("2026", AppVars._gsLetoGK)
    End Sub

    <Fact>
    Public Sub BazaPodjetja_NaStreznikuIzSeznamaZSinonimiNaSkupneTabele()
        _Pripravi()
        Dim sBaza As String = AppVars._gsBaza, sMaster As String = AppVars._gsMaster
        Dim frm As New uvozOSfrm
        Try
            frm.Show()
            Dim objStreznik As ComboBox = frm.Controls.Find("_objServerjiCBox", True)(0)
            ' The server list opens on the local address, with the port from the environment
            ' variable when set and 1433 otherwise.
            Assert.Equal("127.0.0.1," & If(Environment.GetEnvironmentVariable("STANDIN_PORT"), "1433"), objStreznik.Text)
            frm.Controls.Find("TextBox2", True)(0).Text = "OSTESTFIRMA"
            _PritisniVDialogu("_OKButton")
            ' Button1 creates the database named in TextBox2 and switches _gsBaza to it. The OK
            ' queued before it answers its message.
            CType(frm.Controls.Find("Button1", True)(0), Button).PerformClick()
            Assert.Contains("OSTESTFIRMA", AppVars._gsBaza)
            Assert.Equal(3D, _Stevilo("SELECT count(*) FROM TipPobota"))
            ' VALUTA comes into the new company database as a synonym, not a copy.
            Assert.Equal(1D, _Stevilo("SELECT count(*) FROM sys.synonyms WHERE name = 'VALUTA'"))
            Assert.True(_Stevilo("SELECT count(*) FROM SIFBANK") > 0)
        Finally
            frm.Close()
            ' The globals are restored before the DROP, so later tests connect to the seeded
            ' database again.
            AppVars._gsBaza = sBaza
            AppVars._gsMaster = sMaster
            AppVars._objConnBazaSQL = Nothing
            _Sql("DROP DATABASE OSTESTFIRMA")
        End Try
    End Sub

    <Fact>
    Public Sub DodatniOpisBlaga_IzbranTipNapolniPoljaOpisa()
        Baza._Zacni()
        Dim frm As New Form
        Try
            mDic._Nalozi_HiText("F4_Polje", "BLAGO", frm, False)
            frm.Show()
            ' The article code is padded with twelve leading spaces, as the field holds it.
            mDic._VAR("SIFRABLAGA", frm, Space(12) & "1")
            Dim objTip As HiText = mDic._VrniHitext("Y_TIP", frm)
            _PritisniVDialogu(Sub(f3 As Form)
                                  ' Setting Tag to "Enter" before closing makes the chooser take
                                  ' its current row.
                                  f3.Tag = "Enter"
                                  f3.Close()
                              End Sub)
            CType(objTip.Controls.Find("_uGumb", True)(0), Button).PerformClick()
            Assert.Equal("1", mDic._VAR("Y_TIP", frm))
            Assert.Equal("KOS", mDic._VAR("Y_MERSKAENOT", frm))
            ' Choosing type 1 fills the unit and the description heading as well as the type.
            Assert.Equal("Tehnični opis", mDic._VAR("Y_NASLOVNAZ", frm))
        Finally
            frm.Close()
        End Try
    End Sub
End Class
