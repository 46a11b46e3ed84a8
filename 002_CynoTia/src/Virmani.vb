''' <summary>
''' The payment orders (table Virmani) in a grid built from dictionary VIRMANI. A double click,
''' Enter or the "Popravi" button opens the order in the dictionary's edit dialog, "Nov" opens an
''' empty one; the grid is then read again.
''' </summary>
Public Class Virmani
    Inherits SplosnaGrid

    Public Sub _Virmani()
        Me.Show()
        Me.Activate()
    End Sub

    ' Built on Load, when the grid can bind, so the dictionary's columns replace the table's.
    Private Sub Virmani_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        _sTabelaDic = "VIRMANI"
        _Prikazi()
    End Sub

    Protected Overrides Sub _Izberi()
        _Uredi(_objDataGridView.CurrentRow.DataBoundItem("ZAPST").ToString)
    End Sub

    Protected Overrides Sub _GumbKlik(ByVal _sNapis As String)
        If UCase(_sNapis) = "NOV" Then
            _Uredi("")
        ElseIf UCase(_sNapis) = "POPRAVI" And _objDataGridView.CurrentRow IsNot Nothing Then
            _Izberi()
        Else
            MyBase._GumbKlik(_sNapis)
        End If
    End Sub

    Private Sub _Uredi(ByVal _sZapSt As String)
        _SifgetNoviF4(_sTabelaDic, "ZAPST", Me, _sZapSt)
        _Osvezi()
    End Sub
End Class
