''' <summary>
''' A grid over _objTmpDT (bound through _objBindingSource) with the buttons of its dictionary in
''' the lower panel. Enter or a double click picks the current row: Tag "Izberi" and the form
''' closes; on the print settings (I_SIFRANT) it opens the row for editing instead. F4 edits the
''' current exchange rate.
''' </summary>
Public Class SplosnaGrid

    Public _objTmpDT As DataTable
    Public _sLastSql As String = ""
    Public _sVsebinaVrniF4 As String = ""

    Public Sub New()
        InitializeComponent()
        ' Under Mono a grid bound before its handle exists is bound again when the form is shown,
        ' and the column settings from the dictionary are lost; with its handle made here it keeps them.
        _objDataGridView.Handle.ToString()
    End Sub

    Private Sub _objDataGridView_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles _objDataGridView.CellDoubleClick
        If e.RowIndex >= 0 Then _Izberi()
    End Sub

    Private Sub _objDataGridView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _objDataGridView.KeyDown
        If e.KeyCode = Keys.Enter And _objDataGridView.CurrentRow IsNot Nothing Then
            e.Handled = True
            _Izberi()
        ElseIf e.KeyCode = Keys.F4 And (UCase(_sTabelaDic) = "TECAJ" Or UCase(_sTabelaDic) = "CS_TECAJCARINSKI") Then
            e.Handled = True
            _Tecaj(_sTabelaDic, e, Me, If(_objDataGridView.CurrentRow Is Nothing, Nothing, _objDataGridView.CurrentRow.DataBoundItem))
            ' A new rate makes _Tecaj load a new table, which the grid is bound to again.
            If _objBindingSource.DataSource IsNot _objTmpDT Then
                _objBindingSource.DataSource = _objTmpDT
                _objDataGridView.DataSource = _objBindingSource
            End If
        End If
    End Sub

    ' A right click offers the grid's rows for export (Exporti_KNJ).
    Private Sub _objDataGridView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _objDataGridView.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim objMeni As New ContextMenuStrip
        objMeni.Items.Add(Prevodi._Prevedi("Izvoz v Excel"), Nothing, Sub() Exporti_KNJ._IzvozExcelDGV(AppVars._gsPotDoIzpisov & "\" & _sTabelaDic & AppVars._gsUporabnik & ".xls", _objDataGridView))
        objMeni.Items.Add(Prevodi._Prevedi("Izvoz v CSV"), Nothing, Sub() Exporti_KNJ._IzvozCSV_DGV(_objDataGridView))
        objMeni.Show(_objDataGridView, e.Location)
    End Sub

    Protected Overridable Sub _Izberi()
        If UCase(_sTabelaDic) = "I_SIFRANT" Then
            _Popravi_Nastavitev_SifrantPrintanje(CType(_objDataGridView.CurrentRow.DataBoundItem, DataRowView).Row, _objTmpDT)
        Else
            Me.Tag = "Izberi"
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid form of _sTabelaDic: size, title and query from its F3_Forma row (c_select,
    ''' else the F3_Stolpec columns of the table named in sifrant), columns from F3_Stolpec, buttons
    ''' from F3_Button.
    ''' </summary>
    Protected Sub _Prikazi()
        Dim _sSifrant As String = _sTabelaDic
        Dim _dtForma As New DataTable
        _Azuriraj_SAMOForma("F3_Forma")
        Using _hDa As New HDABase("D", 120)
            _hDa._sSQL = "select * from " & _sTabelaDic & " where tip='F3_Forma'"
            _hDa._FillDataTable(_dtForma)
        End Using
        If _dtForma.Rows.Count > 0 Then
            _sLastSql = _dtForma.Rows(0)("c_select").ToString
            If _dtForma.Rows(0)("sifrant").ToString <> "" Then _sSifrant = _dtForma.Rows(0)("sifrant").ToString
        End If
        If _sLastSql = "" Then _sLastSql = "SELECT " & _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sTabelaDic, Nothing) & " FROM " & _sSifrant
        _objTmpDT = New DataTable
        _Osvezi()
        _NaloziDataGridView("F3_Stolpec", _sTabelaDic, _objDataGridView, _objTmpDT, _objBindingSource, Nothing, "")
        _Nalozi_Command("F3_Button", _sTabelaDic, Me, Nothing, _objPanelSpodnji)
        _Preusmeritve()
    End Sub

    ''' <summary>Reads the rows of _sLastSql into _objTmpDT again.</summary>
    Protected Sub _Osvezi()
        _objTmpDT.Clear()
        Using _hDa As New HDABase("P", 120)
            _hDa._sSQL = _sLastSql
            _hDa._FillDataTable(_objTmpDT)
        End Using
    End Sub
End Class
