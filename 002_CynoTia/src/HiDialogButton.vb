''' <summary>
''' A button that, on click, opens a folder-browser, save-file or open-file dialog chosen by _Tip,
''' compared case-insensitively. The dialog starts from the linked HiText's _Vsebina, and the chosen
''' path is written back to _Vsebina only when the user confirms with OK. _objHitext and _Tip must
''' both be set before the first click.
''' </summary>
Public Class HiDialogButton
    Inherits Button
    Public _objHitext As HiText
    Public _Tip As String
    Public _Filter As String

    Private Sub _NaloziFolderBrowser()
        Using objFolderBrowserDialog As New FolderBrowserDialog
            objFolderBrowserDialog.SelectedPath = _objHitext._Vsebina
            If objFolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                _objHitext._Vsebina = objFolderBrowserDialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub _NaloziSaveFile()
        Using objSaveFileDialog As New SaveFileDialog

            objSaveFileDialog.FileName = _objHitext._Vsebina
            ' Appending "" turns a Nothing filter into an empty string, so InStr returns 0 and the
            ' dialog keeps its default filter; a filter without "|" is also ignored.
            If InStr(_Filter & "", "|") > 0 Then objSaveFileDialog.Filter = _Filter
            If objSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                _objHitext._Vsebina = objSaveFileDialog.FileName
            End If
        End Using
    End Sub

    Private Sub _NaloziOpenFile()
        Using objOpenFileDialog As New OpenFileDialog

            objOpenFileDialog.FileName = _objHitext._Vsebina
            If InStr(_Filter & "", "|") > 0 Then objOpenFileDialog.Filter = _Filter
            If objOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                _objHitext._Vsebina = objOpenFileDialog.FileName
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Any other _Tip value opens no dialog and leaves _Vsebina unchanged.
    ''' </summary>
    Private Sub HiDialogButton_Click(sender As Object, e As EventArgs) Handles Me.Click

        If _Tip.ToUpper = "FOLDERBROWSER" Then
            _NaloziFolderBrowser()
        ElseIf _Tip.ToUpper = "SAVEFILE" Then
            _NaloziSaveFile()
        ElseIf _Tip.ToUpper = "OPENFILE" Then
            _NaloziOpenFile()
        End If


    End Sub
End Class
