Imports CynoTia

''' <summary>The shared pieces nearly every job rests on: GLOBNAST settings and HDABase reads.</summary>
<Collection("Baza")>
Public Class AppVarsTests
    Private Sub _Izvedi(ByVal sSql As String, ByVal sIme As String)
        Using h As New HDABase("P", 120)
            h._sSQL = sSql
            h._OpenConnection()
            h._InitializeCommand()
            h._AddParameter("@IME", "VARCHAR", -1, sIme)
            h._cobjComm.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub VARGLOB_ReadsCreatesAndWritesAGlobalSetting()
        Baza._Zacni()
        Assert.Equal(22.0, CDbl(AppVars._VARGLOB("DDVV", "N")))
        _Izvedi("DELETE FROM GLOBNAST WHERE SPREMENLJIVKA=@IME", "TESTNASTAVITEV")
        Assert.Equal("", AppVars._VARGLOB("TestNastavitev", "S"))
        AppVars._VARGLOB("TestNastavitev", "S", "abc")
        AppVars._VARGLOB("TestNastavitev", "S", "xyz", True)
        ' Read back from the table, not from the cache.
        AppVars._gobjGlobnNastDT = New DataTable
        mDic._MyFillDataTable(AppVars._gobjGlobnNastDT, "P", "select * from globnast", 120)
        Assert.Equal("abc", AppVars._VARGLOB("TESTNASTAVITEV", "S"))
        _Izvedi("DELETE FROM GLOBNAST WHERE SPREMENLJIVKA=@IME", "TESTNASTAVITEV")
    End Sub

    <Fact>
    Public Sub FillDataTable_FillsTheRowsOfTheQueryFromTheLettersDatabase()
        Baza._Zacni()
        Dim dt As New DataTable
        Using h As New HDABase("D", 120)
            h._sSQL = "SELECT IME, OZNAKA FROM MENU WHERE NADREJENI='SIFRANTI' ORDER BY ZAPOREDJE"
            h._FillDataTable(dt)
        End Using
        Assert.Equal("BLAGO", dt.Rows(0)("IME"))
        Assert.Equal("Stranke", dt.Rows(1)("OZNAKA"))
    End Sub
End Class
