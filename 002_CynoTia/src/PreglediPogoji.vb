''' <summary>
''' The conditions form of every dictionary report (_Azuriraj builds it from _sTabelaDic). Shown
''' again without ShowDialog, a button only hides it, so the caller can show it once more.
''' </summary>
Public Class PreglediPogoji
    Inherits Splosna

    Protected Overrides Sub _GumbKlik(ByVal _sNapis As String)
        Me.Tag = _sNapis
        If Me.Modal Then Me.Close() Else Me.Hide()
    End Sub
End Class
