Imports CynoTia

''' <summary>Editing a code-list record in SifrantF4 through mDic._Sifget.</summary>
<Collection("Baza")>
Public Class SifrantTests
    Private Function _Stevilo(ByVal sSifra As String) As Integer
        Using h As New HDABase("P", 120)
            h._sSQL = "SELECT COUNT(*) FROM BLAGO WHERE SIFRABLAGA=@SIFRA"
            h._OpenConnection()
            h._InitializeCommand()
            h._AddParameter("@SIFRA", "VARCHAR", -1, sSifra)
            Return CInt(h._cobjComm.ExecuteScalar)
        End Using
    End Function

    <Fact>
    Public Sub SifrantF4_KeepsTheRecordOnCancelAndDeletesItWithBrisi()
        Baza._Zacni()
        Using h As New HDABase("P", 120)
            h._sSQL = "DELETE FROM BLAGO WHERE SIFRABLAGA=@SIFRA; INSERT INTO BLAGO (SIFRABLAGA, NAZIV) VALUES (@SIFRA, @NAZIV)"
            h._OpenConnection()
            h._InitializeCommand()
            h._AddParameter("@SIFRA", "VARCHAR", -1, "TESTBRIS")
            h._AddParameter("@NAZIV", "VARCHAR", -1, "Za brisanje")
            h._cobjComm.ExecuteNonQuery()
        End Using

        _PritisniVDialogu("_GumbPrekini")
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "TESTBRIS", False, False, "", False, False, True)
        Assert.Equal(1, _Stevilo("TESTBRIS"))

        _PritisniVDialogu("_GumbBrisi", "_YesButton", "_GumbPrekini")
        mDic._Sifget("BLAGO", "SIFRABLAGA", New HiDataGridView With {.Name = "_objDataGridView"}, "TESTBRIS", False, False, "", False, False, True)
        Assert.Equal(0, _Stevilo("TESTBRIS"))
    End Sub
End Class
