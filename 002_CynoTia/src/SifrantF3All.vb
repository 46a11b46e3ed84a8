''' <summary>
''' The code-list picker of HiText and MFunkcijeOS: the code-list window SifrantF3Parcialno, whose
''' fields it shares (_sSifrant, _sSifrantDIC, _sVrniPolje, _sVrniOpis, _sSql, _sOrderBy,
''' _bEscPress, _sVrniPoljeVrednost, _sVrniOpisVrednost), under its own name.
''' </summary>
Public Class SifrantF3All
    Inherits SifrantF3Parcialno

    Public ReadOnly Property _objDGV1() As HiDataGridView
        Get
            Return _objDataGridView
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        Me.Name = "SifrantF3All"
    End Sub

    ''' <summary>
    ''' The returned field is the list's key. The grid columns come from the dictionary as in the
    ''' code-list window; a SELECT the caller put in _sSql then gives the rows.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim sSql As String = _sSql
        If _sVrniPolje <> "" Then _sImeSifre = _sVrniPolje
        MyBase.OnLoad(e)
        If sSql <> "" Then
            _sSql = sSql
            _objDataGridView._ImeTabele = sSql
            _objBindingNavigator.CountItem.Text = " od " & _objDataGridView._SteviloVsehVrstic
        End If
    End Sub

End Class
