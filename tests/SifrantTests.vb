Imports CynoTia

''' <summary>Editing a code-list record in SifrantF4 through mDic._Sifget.</summary>
<Collection("Baza")>
Public Class SifrantTests
    <Fact>
    Public Sub SifrantF4_KeepsTheRecordOnCancelAndDeletesItWithBrisi()
        Baza._Zacni()
        ' The record is deleted and recreated, so every run starts with exactly one TESTBRIS.
        _Sql("DELETE FROM BLAGO WHERE SIFRABLAGA=@p0; INSERT INTO BLAGO (SIFRABLAGA, NAZIV) VALUES (@p0, @p1)", "TESTBRIS", "Za brisanje")

        ' With cancel queued, closing the form must leave the record in place.
        _PritisniVDialogu("_GumbPrekini")
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "TESTBRIS", False, False, "", False, False, True)
        Assert.Equal(1, CInt(_Sql("SELECT COUNT(*) FROM BLAGO WHERE SIFRABLAGA=@p0", "TESTBRIS")))

        ' Delete is pressed, confirmed with Yes, and then the form is closed with cancel; the
        ' record must then be gone.
        _PritisniVDialogu("_GumbBrisi", "_YesButton", "_GumbPrekini")
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "TESTBRIS", False, False, "", False, False, True)
        Assert.Equal(0, CInt(_Sql("SELECT COUNT(*) FROM BLAGO WHERE SIFRABLAGA=@p0", "TESTBRIS")))
    End Sub
End Class
