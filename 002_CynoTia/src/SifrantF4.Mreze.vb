' Builds right-click context menus and sorting and key handling for the data grids on this form,
' and handles the print button. On a right button press, each MouseDown handler builds a new
' ContextMenuStrip with one or two items. Each item's Tag holds an integer action code and its
' Click goes to a shared handler for that grid. The handler then disposes the grid's previous
' strip and installs the new one. The click handlers switch on the Tag and pass a table name, a
' key column name, this form and either the current row's key or an empty string to _Sifget.
' Clicking a column header on the Kontakti or Normativi grid cycles the sort direction.
Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exit flag; the print path sets it to False before the form is torn down.
    ''' </summary>
    Public _bVrni As Boolean
    ''' <summary>
    ''' Passed unchanged to SifrantPrintanje._TiskajSifrant when the print button is clicked.
    ''' </summary>
    Public _sSifrant As String

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to whichever grid instance is assigned
    ''' to each field; assigning a different grid moves those handlers to it.
    ''' </summary>
    Friend WithEvents _objPonudbeDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objRacuniDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objPredRacuniDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objDobavniceDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objKontaktiDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objSuper_rabatiDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objNormativiDGV As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Prints first, then records the exit state, then tears the form down, so Tag and _bVrni
    ''' already hold their print values when disposal starts.
    ''' </summary>
    Private Sub _GumbTiskaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _GumbTiskaj.Click
        SifrantPrintanje._TiskajSifrant(_sSifrant)

        ' Marks the form as closed by printing, as opposed to any other exit.
        Me.Tag = "Tiskanje"
        _bVrni = False

        Dispose()
        Close()
    End Sub

    Private Sub _objPanelZgornji_Paint(sender As Object, e As PaintEventArgs) Handles _objPanelZgornji.Paint

    End Sub


#Region "DATAGRID for RACUNI"

    ''' <summary>
    ''' A strip is created on every mouse down, but it is installed only for the right button,
    ''' during MouseDown and ahead of the context menu WinForms shows for that button. The single
    ''' item carries Tag 1 and is wired to _objRacuniDGVMouseClick.
    ''' </summary>
    Private Sub _objRacuniDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objRacuniDGV.MouseDown
        Dim objContextRacuniDGVStrip As ContextMenuStrip = New ContextMenuStrip()
        Dim objContextPredogledRacunaMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            objContextPredogledRacunaMenuItem = New ToolStripMenuItem()

            objContextPredogledRacunaMenuItem.Name = "PredogledToolStripMenuItem"
            objContextPredogledRacunaMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextPredogledRacunaMenuItem.Text = Prevodi._Prevedi("&Predogled računa")
            objContextPredogledRacunaMenuItem.Enabled = True
            objContextPredogledRacunaMenuItem.ShowShortcutKeys = True
            ' Tag is the action code the click handler reads back as an Integer; it is the only
            ' field used to tell items apart.
            objContextPredogledRacunaMenuItem.Tag = 1
            objContextRacuniDGVStrip.Items.Add(objContextPredogledRacunaMenuItem)
            AddHandler objContextPredogledRacunaMenuItem.Click, AddressOf _objRacuniDGVMouseClick

            ' The previous strip is disposed before it is replaced, so repeated right-clicks do
            ' not leave earlier strips and their handlers attached to the grid.
            If _objRacuniDGV.ContextMenuStrip IsNot Nothing Then _objRacuniDGV.ContextMenuStrip.Dispose()
            _objRacuniDGV.ContextMenuStrip = objContextRacuniDGVStrip
        End If
    End Sub

#End Region 'DATAGRID for RACUNI

#Region "DATAGRID for Predracuni"

    ''' <summary>
    ''' Same pattern as the Racuni grid: one item with Tag 1 whose Click goes to
    ''' _objPredracuniDGVMouseClick, and the old strip is disposed before the new one is installed.
    ''' </summary>
    Private Sub _objPredRacuniDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objPredRacuniDGV.MouseDown
        Dim objContextPredracunDGVStrip As ContextMenuStrip = New ContextMenuStrip()
        Dim objContextPredogledPreRacunaMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            objContextPredogledPreRacunaMenuItem = New ToolStripMenuItem()

            objContextPredogledPreRacunaMenuItem.Name = "PredogledToolStripMenuItem"
            objContextPredogledPreRacunaMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextPredogledPreRacunaMenuItem.Text = Prevodi._Prevedi("&Predogled predračuna")
            objContextPredogledPreRacunaMenuItem.Enabled = True
            objContextPredogledPreRacunaMenuItem.ShowShortcutKeys = True
            objContextPredogledPreRacunaMenuItem.Tag = 1
            objContextPredracunDGVStrip.Items.Add(objContextPredogledPreRacunaMenuItem)
            AddHandler objContextPredogledPreRacunaMenuItem.Click, AddressOf _objPredracuniDGVMouseClick

            If _objPredRacuniDGV.ContextMenuStrip IsNot Nothing Then _objPredRacuniDGV.ContextMenuStrip.Dispose()
            _objPredRacuniDGV.ContextMenuStrip = objContextPredracunDGVStrip
        End If
    End Sub
#End Region 'DATAGRID for Predracuni

#Region "DATAGRID for Dobavnice"

    ''' <summary>
    ''' Same pattern as the Racuni grid: one item with Tag 1 whose Click goes to
    ''' _objdOBAVNICEDGVMouseClick, and the old strip is replaced on each right press.
    ''' </summary>
    Private Sub _objDobavniceDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objDobavniceDGV.MouseDown
        Dim objContextDobavniceDGVStrip As ContextMenuStrip = New ContextMenuStrip()
        Dim objContextPredogledDobavniceMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            objContextPredogledDobavniceMenuItem = New ToolStripMenuItem()

            objContextPredogledDobavniceMenuItem.Name = "PredogledToolStripMenuItem"
            objContextPredogledDobavniceMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextPredogledDobavniceMenuItem.Text = Prevodi._Prevedi("&Predogled dobavnice")
            objContextPredogledDobavniceMenuItem.Enabled = True
            objContextPredogledDobavniceMenuItem.ShowShortcutKeys = True
            objContextPredogledDobavniceMenuItem.Tag = 1
            objContextDobavniceDGVStrip.Items.Add(objContextPredogledDobavniceMenuItem)
            AddHandler objContextPredogledDobavniceMenuItem.Click, AddressOf _objdOBAVNICEDGVMouseClick

            If _objDobavniceDGV.ContextMenuStrip IsNot Nothing Then _objDobavniceDGV.ContextMenuStrip.Dispose()
            _objDobavniceDGV.ContextMenuStrip = objContextDobavniceDGVStrip
        End If
    End Sub
#End Region 'DATAGRID for Dobavnice

#Region "DATAGRID for Ponudbe"

    ''' <summary>
    ''' Same pattern as the Racuni grid: one item with Tag 1 whose Click goes to
    ''' _objPonudbeDGVMouseClick, installed on each right press.
    ''' </summary>
    Private Sub _objPonudbeDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objPonudbeDGV.MouseDown
        Dim objContextPonudbeDGVStrip As ContextMenuStrip = New ContextMenuStrip()
        Dim objContextPredogledPonudbeMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            objContextPredogledPonudbeMenuItem = New ToolStripMenuItem()

            objContextPredogledPonudbeMenuItem.Name = "PredogledToolStripMenuItem"
            objContextPredogledPonudbeMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextPredogledPonudbeMenuItem.Text = Prevodi._Prevedi("&Predogled ponudbe")
            objContextPredogledPonudbeMenuItem.Enabled = True
            objContextPredogledPonudbeMenuItem.ShowShortcutKeys = True
            objContextPredogledPonudbeMenuItem.Tag = 1
            objContextPonudbeDGVStrip.Items.Add(objContextPredogledPonudbeMenuItem)
            AddHandler objContextPredogledPonudbeMenuItem.Click, AddressOf _objPonudbeDGVMouseClick

            If _objPonudbeDGV.ContextMenuStrip IsNot Nothing Then _objPonudbeDGV.ContextMenuStrip.Dispose()
            _objPonudbeDGV.ContextMenuStrip = objContextPonudbeDGVStrip
        End If
    End Sub
#End Region 'DATAGRID for Ponudbe

#Region "DATAGRID for Kontakti"

    ''' <summary>
    ''' SortOrder is a property of the whole grid, not of one column, so the direction depends on
    ''' the last sort of any column. From None a click sorts ascending, after Descending it sorts
    ''' ascending, and after Ascending it sorts descending. Example: after column A is sorted
    ''' ascending, clicking column B sorts B descending.
    ''' </summary>
    Private Sub _objKontaktiDGV_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _objKontaktiDGV.ColumnHeaderMouseClick
        If _objKontaktiDGV.SortOrder = SortOrder.None Then
            _objKontaktiDGV.Sort(_objKontaktiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        ElseIf _objKontaktiDGV.SortOrder = SortOrder.Descending Then
            _objKontaktiDGV.Sort(_objKontaktiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        Else
            _objKontaktiDGV.Sort(_objKontaktiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
        End If
    End Sub

    ''' <summary>
    ''' Only F4 is acted on. With a current row, its SIFRA_KONTAKTA value is read late-bound from
    ''' the bound item and passed as a string to _Sifget. Without a current row, an empty string is
    ''' passed instead.
    ''' </summary>
    Private Sub _objKontaktiDGV_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _objKontaktiDGV.KeyDown

        If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            If Not _objKontaktiDGV.CurrentRow Is Nothing Then
                _Sifget("STRAN_KONTAKT", "SIFRA_KONTAKTA", Me, _objKontaktiDGV.CurrentRow.DataBoundItem("SIFRA_KONTAKTA").ToString$, False, False, "", False, False, False)
            Else
                _Sifget("STRAN_KONTAKT", "SIFRA_KONTAKTA", Me, "", False, False, "", False, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds two items, Tag 1 and Tag 2, and both go to the same handler, which branches on the
    ''' Tag. The strip is only created on a right press.
    ''' </summary>
    Private Sub _objKontaktiDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objKontaktiDGV.MouseDown
        Dim objContextKontaktiDGVStrip As ContextMenuStrip
        Dim objContextModifyKontaktMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            objContextKontaktiDGVStrip = New ContextMenuStrip()
            objContextModifyKontaktMenuItem = New ToolStripMenuItem()

            ' The Name contains spaces and is not read anywhere in this class; only Tag and Text
            ' matter for these items.
            objContextModifyKontaktMenuItem.Name = "Vnos novega kontakta"
            objContextModifyKontaktMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextModifyKontaktMenuItem.Text = Prevodi._Prevedi("&Vnos nove kontaktne osebe")
            objContextModifyKontaktMenuItem.Enabled = True
            objContextModifyKontaktMenuItem.ShowShortcutKeys = True
            objContextModifyKontaktMenuItem.Tag = 1
            objContextKontaktiDGVStrip.Items.Add(objContextModifyKontaktMenuItem)
            AddHandler objContextModifyKontaktMenuItem.Click, AddressOf _objKontaktiDGVMouseClick

            objContextModifyKontaktMenuItem = New ToolStripMenuItem()

            objContextModifyKontaktMenuItem.Name = "Spreminjanje kontakt"
            objContextModifyKontaktMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextModifyKontaktMenuItem.Text = Prevodi._Prevedi("&Spreminjanje kontaktne osebe")
            objContextModifyKontaktMenuItem.Enabled = True
            objContextModifyKontaktMenuItem.ShowShortcutKeys = True
            objContextModifyKontaktMenuItem.Tag = 2
            objContextKontaktiDGVStrip.Items.Add(objContextModifyKontaktMenuItem)
            AddHandler objContextModifyKontaktMenuItem.Click, AddressOf _objKontaktiDGVMouseClick

            If _objKontaktiDGV.ContextMenuStrip IsNot Nothing Then _objKontaktiDGV.ContextMenuStrip.Dispose()
            _objKontaktiDGV.ContextMenuStrip = objContextKontaktiDGVStrip
        End If
    End Sub

    ''' <summary>
    ''' Tag 1 always passes an empty key to _Sifget. Tag 2 passes the current row's SIFRA_KONTAKTA,
    ''' but when no row is current it falls back to an empty key, so in that case it behaves exactly
    ''' like Tag 1.
    ''' </summary>
    Private Sub _objKontaktiDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim EventSender As ToolStripMenuItem

        EventSender = DirectCast(sender, ToolStripMenuItem)
        ' Tag was stored as an Integer when the menu was built, so this conversion recovers the
        ' action code; any other Tag value matches no case and does nothing.
        Select Case CType(EventSender.Tag, Integer)
            Case 1
                _Sifget("STRAN_KONTAKT", "SIFRA_KONTAKTA", Me, "", False, False, "", False, False, False)
            Case 2
                If Not _objKontaktiDGV.CurrentRow Is Nothing Then
                    _Sifget("STRAN_KONTAKT", "SIFRA_KONTAKTA", Me, _objKontaktiDGV.CurrentRow.DataBoundItem("SIFRA_KONTAKTA").ToString$, False, False, "", False, False, False)
                Else
                    _Sifget("STRAN_KONTAKT", "SIFRA_KONTAKTA", Me, "", False, False, "", False, False, False)
                End If
        End Select
    End Sub

#End Region 'DATAGRID for Kontakti

#Region "DATAGRID for Super_rabati"

    ''' <summary>
    ''' Same branching as the Kontakti handler, with STRANKA_SUPERRABATI and SIFRA_rabata. Tag 4
    ''' calls _pregled("P_SUPERRABAT") instead of _Sifget, and any other Tag value is ignored.
    ''' </summary>
    Private Sub _objSuper_rabatiDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim EventSender As ToolStripMenuItem

        EventSender = DirectCast(sender, ToolStripMenuItem)
        Select Case CType(EventSender.Tag, Integer)
            Case 1
                _Sifget("STRANKA_SUPERRABATI", "SIFRA_rabata", Me, "", False, False, "", False, False, False)
            Case 2
                ' The grid reference itself is checked before CurrentRow is read, so a grid that
                ' is Nothing takes the empty-key branch instead of throwing.
                If Not _objSuper_rabatiDGV Is Nothing AndAlso Not _objSuper_rabatiDGV.CurrentRow Is Nothing Then
                    _Sifget("STRANKA_SUPERRABATI", "SIFRA_rabata", Me, _objSuper_rabatiDGV.CurrentRow.DataBoundItem("SIFRA_rabata").ToString$, False, False, "", False, False, False)
                Else
                    _Sifget("STRANKA_SUPERRABATI", "SIFRA_rabata", Me, "", False, False, "", False, False, False)
                End If
            Case 4
                _pregled("P_SUPERRABAT")
        End Select
    End Sub
#End Region 'DATAGRID for Super_rabati

#Region "DATAGRID for Normativi"

    ''' <summary>
    ''' Same three-way sort cycle as the Kontakti grid; because SortOrder is grid-wide, the
    ''' direction applied to the clicked column follows whatever sort was last applied to any
    ''' column.
    ''' </summary>
    Private Sub _objNormativiDGV_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _objNormativiDGV.ColumnHeaderMouseClick
        If _objNormativiDGV.SortOrder = SortOrder.None Then
            _objNormativiDGV.Sort(_objNormativiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        ElseIf _objNormativiDGV.SortOrder = SortOrder.Descending Then
            _objNormativiDGV.Sort(_objNormativiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        Else
            _objNormativiDGV.Sort(_objNormativiDGV.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
        End If
    End Sub

    Private Sub _objNormativiDGV_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _objNormativiDGV.KeyDown

    End Sub

    ''' <summary>
    ''' Unlike the other grids, this one receives focus on a right press before its two-item strip,
    ''' Tag 1 and Tag 2, is built and installed in place of the old one.
    ''' </summary>
    Private Sub _objNormativiDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objNormativiDGV.MouseDown
        Dim objContextNormativDGVStrip As ContextMenuStrip = New ContextMenuStrip()
        Dim objContextModifyNormativiMenuItem As ToolStripMenuItem

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            _objNormativiDGV.Focus()

            objContextModifyNormativiMenuItem = New ToolStripMenuItem()

            objContextModifyNormativiMenuItem.Name = "Vnos vrstice normativa"
            objContextModifyNormativiMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextModifyNormativiMenuItem.Text = Prevodi._Prevedi("&Vnos nove sestavine")
            objContextModifyNormativiMenuItem.Enabled = True
            objContextModifyNormativiMenuItem.ShowShortcutKeys = True
            objContextModifyNormativiMenuItem.Tag = 1
            objContextNormativDGVStrip.Items.Add(objContextModifyNormativiMenuItem)
            AddHandler objContextModifyNormativiMenuItem.Click, AddressOf _objNormativiDGVMouseClick

            objContextModifyNormativiMenuItem = New ToolStripMenuItem()

            objContextModifyNormativiMenuItem.Name = "Spreminjanje normativa"
            objContextModifyNormativiMenuItem.Size = New System.Drawing.Size(152, 22)
            objContextModifyNormativiMenuItem.Text = Prevodi._Prevedi("&Spreminjanje sestavine")
            objContextModifyNormativiMenuItem.Enabled = True
            objContextModifyNormativiMenuItem.ShowShortcutKeys = True
            objContextModifyNormativiMenuItem.Tag = 2
            objContextNormativDGVStrip.Items.Add(objContextModifyNormativiMenuItem)
            AddHandler objContextModifyNormativiMenuItem.Click, AddressOf _objNormativiDGVMouseClick

            If _objNormativiDGV.ContextMenuStrip IsNot Nothing Then _objNormativiDGV.ContextMenuStrip.Dispose()
            _objNormativiDGV.ContextMenuStrip = objContextNormativDGVStrip
        End If
    End Sub

    Private Sub _objNormativiDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim EventSender As ToolStripMenuItem

        EventSender = DirectCast(sender, ToolStripMenuItem)
        Select Case CType(EventSender.Tag, Integer)
            Case 1
            Case 2
        End Select
    End Sub


#End Region 'DATAGRID for Normativi

End Class
