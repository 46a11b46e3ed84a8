''' <summary>Every test that reads the database starts the way the program starts.</summary>
Public Module Baza
    Private _bNalozeno As Boolean

    Public Sub _Zacni()
        If _bNalozeno Then Exit Sub
        ' A second stand-in beside the first (STANDIN_PORT) takes the place of port 1433.
        Dim sPort As String = Environment.GetEnvironmentVariable("STANDIN_PORT")
        If sPort <> "" Then
            With CynoTia.My.MySettings.Default
                .Baza = Replace(.Baza, ",1433;", "," & sPort & ";")
                .Dic = Replace(.Dic, ",1433;", "," & sPort & ";")
                .Izpisi = Replace(.Izpisi, ",1433;", "," & sPort & ";")
                .Master = Replace(.Master, ",1433;", "," & sPort & ";")
                .Cilj = Replace(.Cilj, ",1433;", "," & sPort & ";")
            End With
        End If
        CynoTia.My.MyApplication._NaloziNastavitve()
        _bNalozeno = True
    End Sub
End Module
