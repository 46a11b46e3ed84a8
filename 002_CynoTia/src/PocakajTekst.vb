''' <summary>
''' The progress window of long jobs: a description, the item being worked on and a progress bar.
''' </summary>
Public Class PocakajTekst

    Public Sub _SpremeniOpis(ByVal _sOpis As String)
        _objlblOpis.Text = _sOpis
        ' Repaints while the caller keeps the UI thread busy.
        Application.DoEvents()
    End Sub

    Public Sub _SpremeniTekoce(ByVal _sTekoce As String)
        _objlblTekoce.Text = _sTekoce
        Application.DoEvents()
    End Sub
End Class
