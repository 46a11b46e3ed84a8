''' <summary>
''' The message box of mDic._MojMsg: the text, an icon and the buttons _MojMsg makes visible.
''' Each button closes the box with its DialogResult. _nButt is the position of the default
''' button among the visible ones.
''' </summary>
Public Class MojMsgBox

    Public _nButt As Integer = 1

    Private Sub MojMsgBox_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim _aVidni As New List(Of Button)
        For Each _objGumb As Button In TableLayoutPanel1.Controls.OfType(Of Button)()
            If _objGumb.Visible Then _aVidni.Add(_objGumb)
        Next
        _aVidni.Sort(Function(a, b) TableLayoutPanel1.GetColumn(a).CompareTo(TableLayoutPanel1.GetColumn(b)))
        If _nButt >= 1 And _nButt <= _aVidni.Count Then
            Me.AcceptButton = _aVidni(_nButt - 1)
            _aVidni(_nButt - 1).Focus()
        End If
    End Sub
End Class
