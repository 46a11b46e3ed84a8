Imports CynoTia

''' <summary>The code lists BLAGO and STRANKE, their printing, exports, stock and envelopes.</summary>
<Collection("Baza")>
Public Class SifrantiTests
    Private Function _OdpriSifrant(ByVal sIme As String) As SifrantF3Parcialno
        ' The code list is opened from the menu, and the last SifrantF3Parcialno opened is
        ' returned.
        _Meni(sIme)
        Return _Zadnje(Of SifrantF3Parcialno)()
    End Function

    <Fact>
    Public Sub Sifrant_StrankeFromTheMenu_SearchesAndFiltersItsRows()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("STRANKE")
        Assert.Equal(3, frm._objDataGridView.RowCount)
        ' The list comes sorted by NAZIV1 ascending: a click on its header sorts it descending, the next ascending.
        Dim objKlik As Reflection.MethodInfo = GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The index of the column bound to NAZIV1 is looked up, whatever its position in the grid.
        Dim nStolpec As Integer = frm._objDataGridView.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName.ToUpper = "NAZIV1").Index
        For Each sPrvi As String In {"Železnina Novak d.o.o.", "Gradnje Kovač d.o.o."}
            ' The protected handler is invoked through reflection with row -1, which stands for a
            ' header click; Refresh runs before the first row is read.
            objKlik.Invoke(frm._objDataGridView, {New DataGridViewCellMouseEventArgs(nStolpec, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
            frm._objDataGridView.Refresh()
            Assert.Equal(sPrvi, frm._objDataGridView._GetDataTableRow(0)("NAZIV1").ToString)
        Next
        ' Typing in the search box puts the current row on the first customer whose name starts
        ' with the typed text.
        frm.ToolStripTextBox1.Text = "Žel"
        Assert.Equal("Železnina Novak d.o.o.", frm._objDataGridView._CurrentRowDR("NAZIV1").ToString)
        ' Choosing the Kraj column and typing Maribor in the second box leaves one row.
        frm.ToolStripComboBox1.Text = "Kraj"
        frm.ToolStripTextBox2.Text = "Maribor"
        Assert.Equal(1, frm._objDataGridView.RowCount)
        frm.Close()
    End Sub

    <Fact>
    Public Sub SifrantF4_ProposesTheNextCodeAndSavesOnlyWithTheMandatoryName()
        Baza._Zacni()
        ' An empty code opens F4 for a new record.
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "", False, False, "", False, False, False)
        Dim frm As SifrantF4 = Application.OpenForms.OfType(Of SifrantF4).Last
        Dim sPredlog As String = mDic._VAR("SIFRABLAGA", frm)
        Dim sDrugi As String = ""
        Try
            ' Codes are space-padded, so Trim is needed; the proposal is the next number after the
            ' existing articles 1 to 3.
            Assert.Equal("4", Trim(sPredlog))
            ' The two OK presses answer the messages raised by saving without the required name,
            ' and nothing is stored.
            _PritisniVDialogu("_OKButton", "_OKButton")
            frm._GumbShrani.PerformClick()
            Assert.Null(_Sql("SELECT NAZIV FROM BLAGO WHERE SIFRABLAGA=@p0", sPredlog))
            mDic._VAR("NAZIV", frm, "Testni artikel")
            frm._GumbShrani.PerformClick()
            Assert.Equal("Testni artikel", _Sql("SELECT NAZIV FROM BLAGO WHERE SIFRABLAGA=@p0", sPredlog))
            ' After a successful save, the next code is proposed at once.
            Assert.Equal("5", Trim(mDic._VAR("SIFRABLAGA", frm)))
            ' The net price entered in F4, with no price field on the form: the article is saved at price 0.
            frm.Close()
            _Sql("UPDATE CYNOTIADIC.dbo.BLAGO SET DATAFIELD='CENIK2' WHERE TIP='F4_Polje' AND DATAFIELD='CENIK1'; INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST) VALUES ('VNOSPRODCENEF4', 'L', 'True')")
            ' The cached global settings are cleared here and again in Finally, so the inserted
            ' and then deleted VNOSPRODCENEF4 row takes effect.
            AppVars._gobjGlobnNastDT = Nothing
            mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "", False, False, "", False, False, False)
            frm = Application.OpenForms.OfType(Of SifrantF4).Last
            sDrugi = mDic._VAR("SIFRABLAGA", frm)
            mDic._VAR("NAZIV", frm, "Artikel brez cene")
            _PritisniVDialogu("<zapri>")
            frm._GumbShrani.PerformClick()
            ' The queued close was never used, so saving asked nothing even though the form has no
            ' price field.
            Assert.Equal(0, _Odgovorjenih())
            Assert.Equal(1, CInt(_Sql("SELECT count(*) FROM BLAGO WHERE SIFRABLAGA=@p0 AND NAZIV='Artikel brez cene' AND CENIK1=0", sDrugi)))
        Finally
            frm.Close()
            _Sql("UPDATE CYNOTIADIC.dbo.BLAGO SET DATAFIELD='CENIK1' WHERE TIP='F4_Polje' AND DATAFIELD='CENIK2'; DELETE FROM GLOBNAST WHERE SPREMENLJIVKA='VNOSPRODCENEF4'")
            AppVars._gobjGlobnNastDT = Nothing
            ' Both codes are deleted from BLAGO, BLAGOLOC and BLAGNAZ even if the test failed.
            For Each s As String In {sPredlog, sDrugi}
                _Sql("DELETE FROM BLAGO WHERE SIFRABLAGA=@p0; DELETE FROM BLAGOLOC WHERE SIFRABLAGAL=@p0; DELETE FROM BLAGNAZ WHERE SIFRABLAGA=@p0", s)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub KontrolaPrometa_BlocksTheDeleteOfAnItemOrCustomerWithTurnoverOnly()
        Baza._Zacni()
        _PritisniVDialogu("_OKButton", "_OKButton")
        ' Item 2 has movements, so it cannot be deleted and a message comes up; code 99 has none.
        ' Item codes are 13 characters wide and customer codes 8.
        Assert.False(Ostalo._Kontrola_prometa("            2", "BLAGO"))
        Assert.True(Ostalo._Kontrola_prometa("           99", "BLAGO"))
        Assert.False(Ostalo._Kontrola_prometa("       2", "STRANKE"))
        Assert.True(Ostalo._Kontrola_prometa("      99", "STRANKE"))
        ' Exactly the two blocked deletes showed a message that needed an OK.
        Assert.Equal(2, _Odgovorjenih())
    End Sub

    <Fact>
    Public Sub TiskajSifrant_ShowsThePreviewOfTheCodeList()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("BLAGO")
        _PritisniVDialogu("_objTiskajBtn")
        SifrantPrintanje._TiskajSifrant("BLAGO")
        ' Single requires that printing opened exactly one preview as an MDI child.
        Dim objPredogled As HiBrowsePreview = AppVars._MDIParent.MdiChildren.OfType(Of HiBrowsePreview).Single
        Dim aCelice As IEnumerable(Of String) = objPredogled._objMojDT.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(o) o.ToString))
        Assert.Contains(aCelice, Function(c) c.Contains("Kladivo 500 g"))
        objPredogled.Close()
        frm.Close()
    End Sub

    <Fact>
    Public Sub NastavitevTiskanja_SavesThePrintedColumnsOnlyWhenTheyAddUpTo100()
        Baza._Zacni()
        Dim aVrstica As DataRow = Nothing
        ' The first handler, which acts only on a SplosnaGrid, marks KODA as printed; that save is
        ' rejected and its message is answered with OK. The second handler unmarks KODA and
        ' renames it EAN, and that save succeeds.
        _PritisniVDialogu(Function(f As Form)
                              Dim frm As SplosnaGrid = TryCast(f, SplosnaGrid)
                              If frm Is Nothing Then Return False
                              aVrstica = frm._objTmpDT.Select("polje='KODA'")(0)
                              aVrstica("izpis") = "DA"
                              Return True
                          End Function, "Shrani", "_OKButton",
                          Function(f As Form)
                              If Not TypeOf f Is SplosnaGrid Then Return False
                              aVrstica("izpis") = "NE"
                              aVrstica("opis") = "EAN"
                              Return True
                          End Function, "Shrani")
        SifrantPrintanje._Nastavitev_SifrantPrintanje("BLAGO")
        ' The six printed columns are the ones already set; KODA is no longer among them, but its
        ' new description is kept.
        Assert.Equal(6, CInt(_Sql("SELECT COUNT(*) FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND IZPIS=1")))
        Assert.Equal("EAN", _Sql("SELECT OPIS FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND POLJE='KODA'"))
        ' Unprinted rows are deleted so later tests start from the printed set.
        _Sql("DELETE FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND IZPIS=0")
    End Sub

    <Fact>
    Public Sub IzvozExcel_FromTheListsToolbarWritesTheRows()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("BLAGO")
        ' The toolbar's Excel export writes BLAGO&lt;user&gt;.xls into the current folder.
        Dim sDatoteka As String = IO.Path.Combine(CurDir, "BLAGO" & AppVars._gsUporabnik & ".xls")
        frm._objButtonExcel.PerformClick()
        Dim sVsebina As String = IO.File.ReadAllText(sDatoteka)
        IO.File.Delete(sDatoteka)
        Assert.Contains("Kladivo 500 g", sVsebina)
        Assert.Contains("Vijak M8x40 pocinkan", sVsebina)

        sDatoteka = IO.Path.Combine(IO.Path.GetTempPath, "cynotia-blago.doc")
        ' A separate grid bound to the list's table is added to the form before _IzvozWordDT reads
        ' it.
        Dim objMreza As New DataGridView With {.DataSource = frm._objDataGridView._objTabelaDT}
        frm.Controls.Add(objMreza)
        Exporti_KNJ._IzvozWordDT(sDatoteka, "Šifrant blaga", objMreza)
        sVsebina = IO.File.ReadAllText(sDatoteka)
        IO.File.Delete(sDatoteka)
        Assert.Contains("Servis orodja", sVsebina)
        frm.Close()
    End Sub

    <Fact>
    Public Sub ZalogaInKartica_ShowTheItemsStockPerWarehouseAndItsMovements()
        Baza._Zacni()
        Dim objZaloga As DataTable = Nothing, objKartica As DataTable = Nothing
        ' The handler keeps the stock grid's table when that window opens, so it can be checked
        ' after the window closes.
        _PritisniVDialogu(_VOknu(Of SplosnaGrid)(Sub(f) objZaloga = f._objTmpDT))
        Ostalo._SpecifikacijaBlagaSklad("            2", False)
        ' Item 2 has 50 in stock in warehouse '  1', and its stock card has four movements.
        Assert.Equal(50D, CDec(objZaloga.Select("skladisce='  1'")(0)("saldoblaga")))
        _PritisniVDialogu(_VOknu(Of SplosnaGrid)(Sub(f) objKartica = f._objTmpDT))
        Ostalo._Kartice_Grid(Nothing, "            2", "", "", False, False, "", False, False, False, False)
        Assert.Equal(4, objKartica.Rows.Count)
    End Sub

    <Fact>
    Public Sub TiskanjeOvojnice_SavesTheEnvelopeSettingsAndPrintsTheAddress()
        Baza._Zacni()
        ' Printed PDFs land in the PDF folder under the user's documents; its file count is taken
        ' first.
        Dim sMapa As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF")
        Dim nPrej As Integer = If(IO.Directory.Exists(sMapa), IO.Directory.GetFiles(sMapa).Length, 0)
        ' The steps set the envelope's top offset to 55, print, confirm and cancel.
        _PritisniVDialogu("TISK_OVOJ_TOPY|55", "Tiskaj", "OK", "Prekini")
        Ostalo._Tiskanje_Ovojnica("       2", "Železnina Novak d.o.o.", "Industrijska 5", "2000 Maribor", "", "Slovenija")
        Assert.Equal(55D, CDec(_Sql("SELECT VREDNOST FROM GLOBNAST WHERE SPREMENLJIVKA='TISK_OVOJ_TOPY'")))
        ' The offset is reset to 60 both in GLOBNAST and in the in-memory settings.
        _Sql("UPDATE GLOBNAST SET VREDNOST='60' WHERE SPREMENLJIVKA='TISK_OVOJ_TOPY'")
        AppVars._VARGLOB("TISK_OVOJ_TOPY", "N", 60, False)
        Dim dKonec As Date = Now.AddSeconds(30)
        ' Printing finishes on its own schedule, so the folder is polled every half second for up
        ' to 30 seconds.
        Do While Now < dKonec AndAlso Not (IO.Directory.Exists(sMapa) AndAlso IO.Directory.GetFiles(sMapa).Length > nPrej)
            Threading.Thread.Sleep(500)
        Loop
        Assert.True(IO.Directory.GetFiles(sMapa).Length > nPrej)

        ' Stranke > Pogledi > "Tiskanje ovojnic" prints one envelope per selected customer.
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("STRANKE")
        nPrej = IO.Directory.GetFiles(sMapa).Length
        frm._objDataGridView.Refresh()
        frm._objDataGridView.SelectAll()
        ' A customer without an address gets an envelope too.
        _Sql("UPDATE STRANKE SET NASLOV=NULL, POSTA=NULL WHERE SIFRA='       3'")
        Try
            frm._objMenu.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(m) m.Tag = "OVOJNICA").PerformClick()
        Finally
            ' The address is restored even if the menu click throws.
            _Sql("UPDATE STRANKE SET NASLOV='Hauptstrasse 7', POSTA='9020' WHERE SIFRA='       3'")
        End Try
        frm.Close()
        dKonec = Now.AddSeconds(30)
        ' The loop waits for three new files, one per selected customer.
        Do While Now < dKonec AndAlso IO.Directory.GetFiles(sMapa).Length < nPrej + 3
            Threading.Thread.Sleep(500)
        Loop
        Assert.Equal(nPrej + 3, IO.Directory.GetFiles(sMapa).Length)
    End Sub
End Class
