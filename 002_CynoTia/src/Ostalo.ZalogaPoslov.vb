Partial Module Ostalo

    ''' <summary>
    ''' Stock of one item per branch where each warehouse is a branch (RALLAVEL, etnika): the rows
    ''' of SBLAGD with the warehouse's name from SKLAD, in the columns of the per-branch view.
    ''' </summary>
    Public Sub _PrikaziZalogoPoPosloavlnicahRallavel(ByRef _objDT As DataTable, ByVal _sSifraBlaga As String)
        Using _objHDA As New HDABase("P", 120)
            _objHDA._sSQL = "select a.skladisce as poslov, '' as skladisce, b.naziv, a.saldoblaga, a.dobsaldo, a.odpblgsaldo, 0 as rezzaloga " & _
                            "from sblagd a, sklad b where a.skladisce=b.sifra and a.sifrablaga=@sSifraBlaga order by a.skladisce"
            _objHDA._InitializeCommand()
            _objHDA._AddParameter("@sSifraBlaga", "VARCHAR", 30, _sSifraBlaga)
            _objHDA._FillDataTableParm(_objDT)
        End Using
    End Sub

End Module
