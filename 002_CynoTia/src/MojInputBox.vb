''' <summary>
''' The input box of mDic._MojInputBox: the text, one entry field and OK/Cancel. F3 in the field
''' offers a choice: a file (when _sTipDatotek is set, starting in _sPotDatotek), an exchange rate
''' (_sSifrant TECAJ) or a code from the code list _sSifrant, whose _sVrniPolje goes into the field.
''' </summary>
Public Class MojInputBox

    Public _sSifrant As String = ""
    Public _sVrniPolje As String = ""
    Public _sTipDatotek As String = ""
    Public _sPotDatotek As String = ""

    Private Sub _objTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _objTextBox.KeyDown
        If e.KeyCode <> Keys.F3 Then Return
        e.Handled = True
        If _sTipDatotek <> "" Then
            Using _objDialog As New OpenFileDialog
                ' A bare pattern such as "*.xml" is used as its own description.
                _objDialog.Filter = IIf(_sTipDatotek.Contains("|"), _sTipDatotek, _sTipDatotek & "|" & _sTipDatotek)
                _objDialog.InitialDirectory = _sPotDatotek
                If _objDialog.ShowDialog(Me) = DialogResult.OK Then _objTextBox.Text = _objDialog.FileName
            End Using
        ElseIf UCase(_sSifrant) = "TECAJ" Then
            Dim _nTecaj As Double = 0
            _Tecaj(_sSifrant, e, Me, Nothing, _nTecaj)
            _objTextBox.Text = _nTecaj.ToString
        ElseIf _sSifrant <> "" Then
            Using _objF3 As New SifrantF3All
                _objF3._sSifrant = _sSifrant
                _objF3._sSifrantDIC = _sSifrant
                _objF3._sVrniPolje = _sVrniPolje
                _objF3._bEscPress = False
                _objF3.ShowDialog()
                If Not _objF3._bEscPress Then _objTextBox.Text = _objF3._sVrniPoljeVrednost
            End Using
        End If
    End Sub
End Class
