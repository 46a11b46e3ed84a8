Imports CynoTia

''' <summary>The shared pieces nearly every menu item rests on: GLOBNAST settings and HDABase reads.</summary>
<Collection("Baza")>
Public Class AppVarsTests
    <Fact>
    Public Sub VARGLOB_ReadsCreatesAndWritesAGlobalSetting()
        Baza._Zacni()
        ' The stored setting DDVV is read as a number, so the type argument "N" must yield a value
        ' that CDbl can turn into 22.
        Assert.Equal(22.0, CDbl(AppVars._VARGLOB("DDVV", "N")))
        ' The test setting is deleted first so that the next read sees it missing, whatever an
        ' earlier run left behind.
        _Sql("DELETE FROM GLOBNAST WHERE SPREMENLJIVKA=@p0", "TESTNASTAVITEV")
        ' A setting with no row reads back as an empty string.
        Assert.Equal("", AppVars._VARGLOB("TestNastavitev", "S"))
        AppVars._VARGLOB("TestNastavitev", "S", "abc")
        ' A second write with True must not replace the value already there, since "abc" is
        ' expected back below.
        AppVars._VARGLOB("TestNastavitev", "S", "xyz", True)
        ' Read back from the table, not from the cache.
        AppVars._gobjGlobnNastDT = Nothing
        Assert.Equal("abc", AppVars._VARGLOB("TESTNASTAVITEV", "S"))
        ' The test row is removed again, so the table ends as it began.
        _Sql("DELETE FROM GLOBNAST WHERE SPREMENLJIVKA=@p0", "TESTNASTAVITEV")
    End Sub

    <Fact>
    Public Sub FillDataTable_FillsTheRowsOfTheQueryFromTheLettersDatabase()
        Baza._Zacni()
        Dim dt As New DataTable
        Using h As New HDABase("D", 120)
            h._sSQL = "SELECT IME, OZNAKA FROM MENU WHERE NADREJENI='SIFRANTI' ORDER BY ZAPOREDJE"
            h._FillDataTable(dt)
        End Using
        ' The rows come in ZAPOREDJE order, so row 0 is the first menu item under SIFRANTI.
        Assert.Equal("BLAGO", dt.Rows(0)("IME"))
        Assert.Equal("Stranke", dt.Rows(1)("OZNAKA"))
    End Sub
End Class
