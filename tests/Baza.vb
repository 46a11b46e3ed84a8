Imports CynoTia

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

    ''' <summary>Runs the menu item sIme as the user does, from the main window shown, and answers the
    ''' dialogs it opens with aKoraki (see _PritisniVDialogu).</summary>
    Public Sub _Meni(ByVal sIme As String, ByVal ParamArray aKoraki() As Object)
        _Zacni()
        AppVars._MDIParent.Show()
        _PritisniVDialogu(aKoraki)
        AppVars._MDIParent._IzvediMeni(sIme)
    End Sub

    ''' <summary>The window of type T the main window opened last (a preview, a chart, a code list).</summary>
    Public Function _Zadnje(Of T As Form)() As T
        Return AppVars._MDIParent.MdiChildren.OfType(Of T).Last
    End Function

    ''' <summary>Runs SQL on the company database with the values as @p0, @p1, ... and gives the first value.</summary>
    Public Function _Sql(ByVal sSQL As String, ByVal ParamArray aVrednosti() As Object) As Object
        Using h As New HDABase("P", 120)
            h._sSQL = sSQL
            h._OpenConnection()
            h._InitializeCommand()
            h._cobjComm.CommandType = CommandType.Text
            For i As Integer = 0 To aVrednosti.Length - 1
                h._cobjComm.Parameters.AddWithValue("@p" & i, aVrednosti(i))
            Next
            Return h._cobjComm.ExecuteScalar
        End Using
    End Function

    ''' <summary>The jobs of the printer "PDF" (cups-pdf), as lpstat lists them.</summary>
    Public Function _Lpstat() As String
        Dim p As New Process With {.StartInfo = New ProcessStartInfo("lpstat", "-W all -o PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        p.Start()
        Dim s As String = p.StandardOutput.ReadToEnd
        p.WaitForExit()
        Return s
    End Function
End Module
