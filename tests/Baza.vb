''' <summary>Every test that reads the database starts the way the program starts.</summary>
Public Module Baza
    Private _bNalozeno As Boolean

    Public Sub _Zacni()
        If _bNalozeno Then Exit Sub
        CynoTia.My.MyApplication._NaloziNastavitve()
        _bNalozeno = True
    End Sub
End Module
