Imports System.Text.RegularExpressions

''' <summary>
''' Edits the column widths (mm) of the RTF table rows in _sOznaceno. Shrani writes the new \cellx
''' edges into every row of the fragment and sets Tag to "SHRANI".
''' </summary>
Public Class SplosnaRTFTabelaOblika

    Public _sOznaceno As String = ""
    Private _objSirineDT As New DataTable

    Private Sub SplosnaRTFTabelaOblika_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _objSirineDT.Columns.Add("Stolpec", GetType(Integer))
        _objSirineDT.Columns.Add("Sirina (mm)", GetType(Double))
        ' The first row definition gives the columns; \cellx is each cell's right edge in twips.
        Dim _nPrej As Integer = 0
        For Each m As Match In Regex.Matches(_sOznaceno, "\\trowd|\\cellx(-?\d+)")
            If m.Value = "\trowd" Then
                If _objSirineDT.Rows.Count > 0 Then Exit For
                Continue For
            End If
            _objSirineDT.Rows.Add(_objSirineDT.Rows.Count + 1, Math.Round((CInt(m.Groups(1).Value) - _nPrej) / 56.6929, 1))
            _nPrej = CInt(m.Groups(1).Value)
        Next
        _objStolpciDGV.DataSource = _objSirineDT
        _objStolpciDGV.Columns(0).ReadOnly = True
    End Sub

    Private Sub _objShrani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objShrani.Click
        Dim _aRob(_objSirineDT.Rows.Count) As Integer
        For i As Integer = 1 To _objSirineDT.Rows.Count
            _aRob(i) = _aRob(i - 1) + CInt(JeNul(_objSirineDT.Rows(i - 1)(1), 0) * 56.6929)
        Next
        Dim k As Integer = 0
        _sOznaceno = Regex.Replace(_sOznaceno, "\\trowd|\\cellx-?\d+",
            Function(m As Match) As String
                If m.Value = "\trowd" Then
                    k = 0
                    Return m.Value
                End If
                k += 1
                Return If(k <= _objSirineDT.Rows.Count, "\cellx" & _aRob(k), m.Value)
            End Function)
        Me.Tag = "SHRANI"
        Me.Hide()
    End Sub

    Private Sub _objPrekini_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objPrekini.Click
        Me.Tag = ""
        Me.Hide()
    End Sub
End Class
