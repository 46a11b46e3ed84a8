Imports CynoTia

''' <summary>Jobs 2-7: the code lists BLAGO and STRANKE, their printing, exports, stock and envelopes.</summary>
<Collection("Baza")>
Public Class SifrantiTests
    Private Function _OdpriSifrant(ByVal sIme As String) As SifrantF3Parcialno
        Baza._Zacni()
        AppVars._MDIParent.Show()
        AppVars._MDIParent._IzvediMeni(sIme)
        Return AppVars._MDIParent.MdiChildren.OfType(Of SifrantF3Parcialno).Last
    End Function

    ''' <summary>Runs each step on the topmost modal form until the step says it is done.</summary>
    Private Shared Sub _VDialogih(ByVal ParamArray aKoraki() As Func(Of Form, Boolean))
        Dim n As Integer = 0, nTikov As Integer = 0
        Dim objUra As New Timer With {.Interval = 300}
        AddHandler objUra.Tick, Sub()
                                    Dim frm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal And f.Visible)
                                    If frm Is Nothing Then Exit Sub
                                    nTikov += 1
                                    If nTikov > 100 Then objUra.Stop() : frm.Close() : Exit Sub
                                    If aKoraki(n)(frm) Then
                                        n += 1 : nTikov = 0
                                        If n = aKoraki.Length Then objUra.Stop()
                                    End If
                                End Sub
        objUra.Start()
    End Sub

    ''' <summary>A step that presses the button named or captioned sGumb.</summary>
    Private Shared Function _Pritisni(ByVal sGumb As String) As Func(Of Form, Boolean)
        Return Function(frm)
                   Dim objGumb As Button = frm.Controls.Find(sGumb, True).OfType(Of Button).FirstOrDefault(Function(b) b.Visible)
                   If objGumb Is Nothing Then objGumb = _Gumbi(frm).FirstOrDefault(Function(b) b.Visible And b.Text.Replace("&", "") = sGumb)
                   If objGumb Is Nothing Then Return False
                   frm.BeginInvoke(New MethodInvoker(AddressOf objGumb.PerformClick))
                   Return True
               End Function
    End Function

    Private Shared Iterator Function _Gumbi(ByVal c As Control) As IEnumerable(Of Button)
        For Each o As Control In c.Controls
            If TypeOf o Is Button Then Yield CType(o, Button)
            For Each b As Button In _Gumbi(o) : Yield b : Next
        Next
    End Function

    Private Shared Function _Vrednost(ByVal sSQL As String, ByVal ParamArray aVrednosti() As String) As Object
        Using h As New HDABase("P", 120)
            h._sSQL = sSQL
            h._OpenConnection()
            h._InitializeCommand()
            For i As Integer = 0 To aVrednosti.Length - 1
                h._AddParameter("@P" & i, "VARCHAR", -1, aVrednosti(i))
            Next
            Return h._cobjComm.ExecuteScalar
        End Using
    End Function

    <Fact>
    Public Sub Sifrant_StrankeFromTheMenu_SearchesAndFiltersItsRows()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("STRANKE")
        Assert.Equal(3, frm._objDataGridView.RowCount)
        frm.ToolStripTextBox1.Text = "Žel"
        Assert.Equal("Železnina Novak d.o.o.", frm._objDataGridView._CurrentRowDR("NAZIV1").ToString)
        frm.ToolStripComboBox1.Text = "Kraj"
        frm.ToolStripTextBox2.Text = "Maribor"
        Assert.Equal(1, frm._objDataGridView.RowCount)
        frm.Close()
    End Sub

    <Fact>
    Public Sub SifrantF4_ProposesTheNextCodeAndSavesOnlyWithTheMandatoryName()
        Baza._Zacni()
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "", False, False, "", False, False, False)
        Dim frm As SifrantF4 = Application.OpenForms.OfType(Of SifrantF4).Last
        Dim sPredlog As String = mDic._VAR("SIFRABLAGA", frm)
        Try
            Assert.Equal("4", Trim(sPredlog))
            _VDialogih(_Pritisni("_OKButton"), _Pritisni("_OKButton"))
            frm._GumbShrani.PerformClick()
            Assert.Null(_Vrednost("SELECT NAZIV FROM BLAGO WHERE SIFRABLAGA=@P0", sPredlog))
            mDic._VAR("NAZIV", frm, "Testni artikel")
            frm._GumbShrani.PerformClick()
            Assert.Equal("Testni artikel", _Vrednost("SELECT NAZIV FROM BLAGO WHERE SIFRABLAGA=@P0", sPredlog))
            Assert.Equal("5", Trim(mDic._VAR("SIFRABLAGA", frm)))
        Finally
            frm.Close()
            _Vrednost("DELETE FROM BLAGO WHERE SIFRABLAGA=@P0; DELETE FROM BLAGOLOC WHERE SIFRABLAGAL=@P0; DELETE FROM BLAGNAZ WHERE SIFRABLAGA=@P0", sPredlog)
        End Try
    End Sub

    <Fact>
    Public Sub KontrolaPrometa_BlocksTheDeleteOfAnItemWithTurnoverOnly()
        Baza._Zacni()
        _VDialogih(_Pritisni("_OKButton"))
        Assert.False(Ostalo._Kontrola_prometa("            2", "BLAGO"))
        Assert.True(Ostalo._Kontrola_prometa("           99", "BLAGO"))
    End Sub

    <Fact>
    Public Sub TiskajSifrant_ShowsThePreviewOfTheCodeList()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("BLAGO")
        _VDialogih(_Pritisni("_objTiskajBtn"))
        SifrantPrintanje._TiskajSifrant("BLAGO")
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
        _VDialogih(Function(f)
                       Dim frm As SplosnaGrid = TryCast(f, SplosnaGrid)
                       If frm Is Nothing Then Return False
                       aVrstica = frm._objTmpDT.Select("polje='KODA'")(0)
                       aVrstica("izpis") = "DA"
                       Return _Pritisni("Shrani")(f)
                   End Function,
                   _Pritisni("_OKButton"),
                   Function(f)
                       If Not TypeOf f Is SplosnaGrid Then Return False
                       aVrstica("izpis") = "NE"
                       aVrstica("opis") = "EAN"
                       Return _Pritisni("Shrani")(f)
                   End Function)
        SifrantPrintanje._Nastavitev_SifrantPrintanje("BLAGO")
        Assert.Equal(6, CInt(_Vrednost("SELECT COUNT(*) FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND IZPIS=1")))
        Assert.Equal("EAN", _Vrednost("SELECT OPIS FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND POLJE='KODA'"))
        _Vrednost("DELETE FROM I_SIFRANT WHERE SIFRANT='BLAGO' AND IZPIS=0")
    End Sub

    <Fact>
    Public Sub IzvozExcel_FromTheListsToolbarWritesTheRows()
        Dim frm As SifrantF3Parcialno = _OdpriSifrant("BLAGO")
        Dim sDatoteka As String = IO.Path.Combine(CurDir, "BLAGO" & AppVars._gsUporabnik & ".xls")
        frm._objButtonExcel.PerformClick()
        Dim sVsebina As String = IO.File.ReadAllText(sDatoteka)
        IO.File.Delete(sDatoteka)
        Assert.Contains("Kladivo 500 g", sVsebina)
        Assert.Contains("Vijak M8x40 pocinkan", sVsebina)

        sDatoteka = IO.Path.Combine(IO.Path.GetTempPath, "blago_v12.doc")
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
        Dim objZaloga, objKartica As DataTable
        _VDialogih(Function(f)
                       If Not TypeOf f Is SplosnaGrid Then Return False
                       objZaloga = CType(f, SplosnaGrid)._objTmpDT
                       f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                       Return True
                   End Function)
        Ostalo._SpecifikacijaBlagaSklad("            2", False)
        Assert.Equal(50D, CDec(objZaloga.Select("skladisce='  1'")(0)("saldoblaga")))
        _VDialogih(Function(f)
                       If Not TypeOf f Is SplosnaGrid Then Return False
                       objKartica = CType(f, SplosnaGrid)._objTmpDT
                       f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                       Return True
                   End Function)
        Ostalo._Kartice_Grid(Nothing, "            2", "", "", False, False, "", False, False, False, False)
        Assert.Equal(4, objKartica.Rows.Count)
    End Sub

    <Fact>
    Public Sub TiskanjeOvojnice_SavesTheEnvelopeSettingsAndPrintsTheAddress()
        Baza._Zacni()
        Dim sMapa As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF")
        Dim nPrej As Integer = If(IO.Directory.Exists(sMapa), IO.Directory.GetFiles(sMapa).Length, 0)
        _VDialogih(Function(f)
                       If f.Controls.Find("HiText", True).Length = 0 Then Return False
                       mDic._VAR("TISK_OVOJ_TOPY", f, "55")
                       Return _Pritisni("Tiskaj")(f)
                   End Function, _Pritisni("OK"), _Pritisni("Prekini"))
        Ostalo._Tiskanje_Ovojnica("       2", "Železnina Novak d.o.o.", "Industrijska 5", "2000 Maribor", "", "Slovenija")
        Assert.Equal(55D, CDec(_Vrednost("SELECT VREDNOST FROM GLOBNAST WHERE SPREMENLJIVKA='TISK_OVOJ_TOPY'")))
        _Vrednost("UPDATE GLOBNAST SET VREDNOST='60' WHERE SPREMENLJIVKA='TISK_OVOJ_TOPY'")
        AppVars._VARGLOB("TISK_OVOJ_TOPY", "N", 60, False)
        Dim dKonec As Date = Now.AddSeconds(30)
        Do While Now < dKonec AndAlso Not (IO.Directory.Exists(sMapa) AndAlso IO.Directory.GetFiles(sMapa).Length > nPrej)
            Threading.Thread.Sleep(500)
        Loop
        Assert.True(IO.Directory.GetFiles(sMapa).Length > nPrej)
    End Sub
End Class
