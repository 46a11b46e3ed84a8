' Handles the mouse, keyboard and navigator events of the grid on a form that lists a code table
' named by _sSifrant. A right-click builds a new context menu whose items depend on the code
' table, the global flags read through AppVars._VARGLOB and the user name. Every item routes its
' Click to _DataGridViewCMenuClick, and only the item's Tag tells the items apart. A column-header
' click builds the _Sort expression and reloads through _NaloziListView; a cell click or any key
' released in the search box reloads the same way. Esc, Enter and double-click close the form and
' record in Me.Tag how it was closed, while F4 calls mDic._Sifget for the current row and then
' re-reads that row from the database into the grid.
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.OleDb
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports System.Drawing.Printing
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Net.Mail.SmtpClient
Imports System.Net.Mail
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the right button does anything here. It builds a new ContextMenuStrip on every press,
    ''' choosing items by _sSifrant without regard to case. A code table other than BLAGO or STRANKE
    ''' gets only the printing items shared at the end. Assigning the strip during MouseDown means
    ''' the menu that this same right-click opens, after the button is released, is the one just
    ''' built.
    ''' </summary>
    Private Sub _objDataGridView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objDataGridView.MouseDown

        Dim objMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim objContextMenu As New System.Windows.Forms.ContextMenuStrip
        Dim objMenuItemSeparator As System.Windows.Forms.ToolStripSeparator

        If e.Button = Windows.Forms.MouseButtons.Right Then

            ' BLAGO menu. Item Names repeat (KarticaBlToolStripMenuItem appears three times) but
            ' Tags within this branch do not, so _DataGridViewCMenuClick must use the Tag to pick
            ' the action. A leading "&" in the text makes the next letter the access key, so
            ' "&Dodaj" is chosen with D.
            If _sSifrant.ToUpper = "BLAGO" Then
                ' The strip's Name is set again before several items with the same value, so the
                ' repeats have no further effect.
                objContextMenu.Name = "ContextMenuBlagoF6"
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Dodaj novo šifro"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Dodaj novo šifro v šifrant blaga")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                ' Tags 1 and 25 are also given to the add and update items of the STRANKE menu, so
                ' the click handler sees the same number for both code tables.
                objMenuItem.Tag = 1
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objContextMenu.Name = "ContextMenuBlagoF6"
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Kopiraj v novo šifro z dodatnimi nazivi"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Kopiraj v novo šifro z dodatnimi nazivi")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                ' Tag 26 is also used on a separator in the STRANKE menu. Separators never get a
                ' Click handler, so the two uses cannot collide.
                objMenuItem.Tag = 26
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objContextMenu.Name = "ContextMenuBlagoF6"
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "SPREMENI šifro"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Ažuriraj šifro v šifrant artiklov/blaga")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 25
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objContextMenu.Name = "ContextMenuBlagoF6"
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Vsem označenim šifram vpiši novo grupo"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Vsem označenim šifram blaga vpiši novo grupo")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 18
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator0"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                ' Separator tags such as 99, 4, 8, 11 and 13 never reach the click handler,
                ' because no handler is attached to a separator.
                objMenuItemSeparator.Tag = 99
                objContextMenu.Items.Add(objMenuItemSeparator)

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "ZalogaBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Specifikacija zaloge po skladiščih")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 2
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "ZalogaBlPosToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Specifikacija zaloge po poslovalnicah po skladiščih")  'ZalogaBlPosToolStripMenuItem
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 3
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator1"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                objMenuItemSeparator.Tag = 4
                objContextMenu.Items.Add(objMenuItemSeparator)

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "KarticaBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Kartica artikla")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 5
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                ' Shown when either the MIT or the LIPAR flag converts to True. Or does not
                ' short-circuit, so both flags are always looked up.
                If CBool(AppVars._VARGLOB("MIT", "L", Nothing)) Or CBool(AppVars._VARGLOB("LIPAR", "L", Nothing)) Then
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "KarticaBlToolStripMenuItem"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = "&Kartica artikla po vezni šifri"
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 16
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
                End If

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "KarticaBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Kartica artikla po poslovalnicah")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 6
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "DokumBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Dokumentacija")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 7
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator1"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                objMenuItemSeparator.Tag = 8
                objContextMenu.Items.Add(objMenuItemSeparator)

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "NekativneDokumBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Daj označene šifre v Neaktivne/Aktivne")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 9
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "NekativneDokumBlToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Briši označene šifre, če nimajo prometa")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 10
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator1"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                objMenuItemSeparator.Tag = 11
                objContextMenu.Items.Add(objMenuItemSeparator)

                ' Tag 35 exists only when the LIPAR flag is on, so in other setups the click
                ' handler never receives it from this menu.
                If CBool(AppVars._VARGLOB("LIPAR", "L", Nothing)) Then
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Kopiraj dodaten opis iz druge šifre"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Kopiraj etikete iz druge šifre")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 35
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
                End If

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "NatisniEtiketoNalepko"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Natisni etiketo-nalepko")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 12
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator2"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                objMenuItemSeparator.Tag = 13
                objContextMenu.Items.Add(objMenuItemSeparator)

                ' Tags 14 and 15 are the two picture items, and they close the BLAGO part of the
                ' menu.
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Slika Artikla"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = "&Pokaži sliko"
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 14
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Slika Artikla iz diska"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = "&Pokaži sliko shranjeno na disku"
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 15
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
            ElseIf _sSifrant.ToUpper = "STRANKE" Then
                If AppVars._gsNazivUporabnik.ToUpper = "DEMO_USER" Then
                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Pregled odprtih postavk"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Pregled odprtih postavk ")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 31
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Pregled odprtih postavk"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Pregled odprtih postavk z neprenešenimi računi")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 32
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
                Else
                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Dodaj novo šifro"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Dodaj novo šifro v šifrant strank")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 1
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "sPREMENI šifro"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Ažuriraj šifro v šifrant strank")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 25
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                    objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                    objMenuItemSeparator.Name = "Seperator0"
                    objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                    objMenuItemSeparator.Tag = 26
                    objContextMenu.Items.Add(objMenuItemSeparator)

                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "NekativneDokumBlToolStripMenuItem"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Daj označene šifre v Neaktivne/Aktivne")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    ' The active/inactive toggle carries tag 27 here but tag 9 in the BLAGO menu,
                    ' so the handler can tell the two code tables apart for this action.
                    objMenuItem.Tag = 27
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                    objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                    objMenuItemSeparator.Name = "Seperator0"
                    objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                    objMenuItemSeparator.Tag = 30
                    objContextMenu.Items.Add(objMenuItemSeparator)

                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Pregled odprtih postavk"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Pregled odprtih postavk ")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 31
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                    objContextMenu.Name = "ContextMenuBlagoF6"
                    objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                    objMenuItem.Name = "Pregled odprtih postavk"
                    objMenuItem.Size = New System.Drawing.Size(152, 22)
                    objMenuItem.Text = Prevodi._Prevedi("&Pregled odprtih postavk z neprenešenimi računi")
                    objMenuItem.Enabled = True
                    objMenuItem.ShowShortcutKeys = True
                    objMenuItem.Tag = 32
                    objContextMenu.Items.Add(objMenuItem)
                    AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
                End If

                ' The map item (17) and envelope printing (100) are added for every STRANKE user,
                ' whichever of the two branches above was taken.
                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "Prikaži na zemljevidu"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Prikaži na zemljevidu")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 17
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

                objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
                objMenuItemSeparator.Name = "Seperator0"
                objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
                objMenuItemSeparator.Tag = 99
                objContextMenu.Items.Add(objMenuItemSeparator)

                objMenuItem = New System.Windows.Forms.ToolStripMenuItem
                objMenuItem.Name = "OvojnicaToolStripMenuItem"
                objMenuItem.Size = New System.Drawing.Size(152, 22)
                objMenuItem.Text = Prevodi._Prevedi("&Tiskanje naslova na ovojnico")
                objMenuItem.Enabled = True
                objMenuItem.ShowShortcutKeys = True
                objMenuItem.Tag = 100
                objContextMenu.Items.Add(objMenuItem)
                AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick
            End If

            ' Added for every code table, including ones that are neither BLAGO nor STRANKE: a
            ' separator, print settings (21) and printing (22).
            objMenuItemSeparator = New System.Windows.Forms.ToolStripSeparator
            objMenuItemSeparator.Name = "Seperator1"
            objMenuItemSeparator.Size = New System.Drawing.Size(149, 6)
            objMenuItemSeparator.Tag = 20
            objContextMenu.Items.Add(objMenuItemSeparator)

            objMenuItem = New System.Windows.Forms.ToolStripMenuItem
            objMenuItem.Name = "NastavitevTiskanjaSifToolStripMenuItem"
            objMenuItem.Size = New System.Drawing.Size(152, 22)
            objMenuItem.Text = Prevodi._Prevedi("Nastavitve tiskanja šifranta")
            objMenuItem.Enabled = True
            objMenuItem.ShowShortcutKeys = True
            objMenuItem.Tag = 21
            objContextMenu.Items.Add(objMenuItem)
            AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

            objMenuItem = New System.Windows.Forms.ToolStripMenuItem
            objMenuItem.Name = "TiskanjeSifToolStripMenuItem"
            objMenuItem.Size = New System.Drawing.Size(152, 22)
            objMenuItem.Text = Prevodi._Prevedi("Tiskanje šifranta")
            objMenuItem.Enabled = True
            objMenuItem.ShowShortcutKeys = True
            objMenuItem.Tag = 22
            objContextMenu.Items.Add(objMenuItem)
            AddHandler objMenuItem.Click, AddressOf _DataGridViewCMenuClick

            ' A new menu is attached on each right-click; the previous one is disposed together
            ' with its items.
            Dim objPrejsnjiMenu As System.Windows.Forms.ContextMenuStrip = _objDataGridView.ContextMenuStrip
            _objDataGridView.ContextMenuStrip = objContextMenu
            ' Disposal comes only after the new strip is assigned, so the grid never holds a
            ' disposed menu. The identity check keeps Dispose away from the strip that was just
            ' attached.
            If objPrejsnjiMenu IsNot Nothing AndAlso objPrejsnjiMenu IsNot objContextMenu Then
                objPrejsnjiMenu.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The body is empty and there is no Handles clause, so it reacts to nothing unless it is wired
    ''' elsewhere.
    ''' </summary>
    Private Sub _objDataGridView_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub
    ''' <summary>
    ''' The body is empty and there is no Handles clause, the same as the wheel handler above.
    ''' </summary>
    Private Sub _objDataGridView_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs)
    End Sub
    ''' <summary>
    ''' Builds _Sort so that the key column _KljucS is always the last tie-breaker. Descending is
    ''' chosen only when the grid is already ascending on the clicked column; every other case gives
    ''' ascending. For example, with key SIFRABLAGA and NAZIV already ascending, a click on NAZIV
    ''' gives "NAZIV DESC, SIFRABLAGA DESC". A click on the key column itself gives just "SIFRABLAGA
    ''' DESC", so the key is not listed twice. The key match compares DataPropertyName in upper
    ''' case, while the already-sorted test compares column Name.
    ''' </summary>
    Private Sub _objDataGridView_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _objDataGridView.ColumnHeaderMouseClick

        ' The search text is reset before the reload, so the reload runs with an empty search.
        ToolStripTextBox1.Text = ""

        If _objDataGridView.SortOrder = Windows.Forms.SortOrder.Ascending And _objDataGridView.Columns(e.ColumnIndex).Name = _objDataGridView.SortedColumn.Name Then
            If UCase$(_objDataGridView.Columns(e.ColumnIndex).DataPropertyName) = UCase$(_objDataGridView._KljucS) Then
                _objDataGridView._Sort = _objDataGridView._KljucS & " DESC"
            Else
                _objDataGridView._Sort = _objDataGridView.Columns(e.ColumnIndex).DataPropertyName & " DESC, " & _objDataGridView._KljucS & " DESC"
            End If
        Else
            If UCase$(_objDataGridView.Columns(e.ColumnIndex).DataPropertyName) = UCase$(_objDataGridView._KljucS) Then
                _objDataGridView._Sort = _objDataGridView._KljucS & " ASC"
            Else
                _objDataGridView._Sort = _objDataGridView.Columns(e.ColumnIndex).DataPropertyName & " ASC, " & _objDataGridView._KljucS & " ASC"
            End If
        End If

        ' This must come after the _Sort test, because the test reads the previous SortedColumn.
        ' Storing the clicked column here is what makes the next click on it toggle the direction.
        ToolStripLabel2.Text = _objDataGridView.Columns(e.ColumnIndex).HeaderText
        _objDataGridView.SortedColumn = _objDataGridView.Columns(e.ColumnIndex)

        ' Reloads with the new _Sort, then returns focus to the search box so that typing can
        ' continue.
        _NaloziListView()

        ToolStripTextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Esc and Enter close the form and leave "Esc" or "Enter" in Me.Tag; Esc also sets _bEscPress.
    ''' SuppressKeyPress is set after Close as well, so the key press is still kept from reaching
    ''' the grid.
    ''' </summary>
    Private Sub _objDataGridView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _objDataGridView.KeyDown
        Select Case e.KeyValue
            Case Keys.Escape
                _bEscPress = True
                Me.Tag = "Esc"
                Me.Close()
                e.SuppressKeyPress = True
            ' Me.Tag becomes "Enter" even when the form stays open for the additional-description
            ' search below.
            Case Keys.Enter
                Me.Tag = "Enter"
                ' Enter runs a search instead of closing only when all of these hold: the NOLIT
                ' flag is on, the code table is BLAGO, the combo text contains "Dodaten" and the
                ' second text box is not empty. The combo text must then equal one of four exact
                ' strings. Any other text containing "Dodaten" does nothing and leaves the form
                ' open.
                If CBool(AppVars._VARGLOB("NOLIT", "L", Nothing)) And UCase$(_sSifrant) = "BLAGO" And _
                    InStr(ToolStripComboBox1.Text, "Dodaten") <> 0 And (ToolStripTextBox2.Text) <> "" Then
                    If ToolStripComboBox1.Text = "Dodaten opis" Then
                        _Iskanje_PoDodatnemOpisu(ToolStripTextBox2.Text)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, False)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, True, False)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra+Koda" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, True)
                    End If
                Else
                    Me.SuspendLayout()
                    Me.Close()
                    e.SuppressKeyPress = True
                End If

            ' Both Backspace and Delete remove the last character of the search text, whatever the
            ' caret position. With empty text nothing changes, but the key is still suppressed so
            ' the grid does not act on it.
            Case Keys.Back, Keys.Delete
                If Not String.IsNullOrEmpty(ToolStripTextBox1.Text) Then
                    ToolStripTextBox1.Text = ToolStripTextBox1.Text.Substring(0, _
                        ToolStripTextBox1.Text.Length - 1)
                End If
                e.SuppressKeyPress = True
            ' F4 works only for BLAGO and STRANKE. Setting e to Nothing clears only the local
            ' ByVal parameter, because Handled and SuppressKeyPress have already been set on the
            ' caller's object.
            Case Keys.F4                    'F4 dodaten popravek
                e.SuppressKeyPress = True
                e.Handled = True
                e = Nothing
                If _sSifrant.ToUpper = "BLAGO" Or _sSifrant.ToUpper = "STRANKE" Then
                    ' The key column is SIFRABLAGA for BLAGO and SIFRA for STRANKE. The
                    ' empty-string concatenation turns IIf's Object result into a String.
                    Dim sSif As String = "" & IIf(_sSifrant.ToUpper = "BLAGO", "SIFRABLAGA", "SIFRA")

                    mDic._Sifget(_sSifrant.ToUpper, sSif, sender, _objDataGridView._CurrentRowDR.Item(sSif), False, False, "", False, False, True)
                    ' The Using block disposes the data object even if the re-read throws.
                    Using _objPodatki As New HDABase(_sTipBazePod, 120)
                        ' Picks the base query in order: _sLastSql, then _sSql, then "SELECT *
                        ' FROM <table>". Any WHERE part is cut so the key filter can be appended.
                        ' For example, "SELECT * FROM BLAGO WHERE GRUPA='A'" becomes "SELECT *
                        ' FROM BLAGO ", which then gets " where sifrablaga='123'". Contains is
                        ' case-sensitive, so only an upper-case WHERE is detected, while InStr
                        ' with vbTextCompare finds its position regardless of case.
                        If _sLastSql <> "" Then
                            If _sLastSql.Contains("WHERE") Then
                                _objPodatki._sSQL = SplosneFinP._Left(_sLastSql, InStr(_sLastSql, "WHERE", vbTextCompare) - 1)
                            Else
                                _objPodatki._sSQL = _sLastSql
                            End If
                        Else
                            If (_sSql <> "") Then
                                If (_sSql.Contains("WHERE")) Then
                                    _objPodatki._sSQL = SplosneFinP._Left(_sSql, InStr(_sSql, "WHERE", vbTextCompare) - 1)
                                Else
                                    ' Without a WHERE, the ORDER BY is removed by _BrezOrderBy so
                                    ' that the appended where clause lands in a valid position.
                                    _objPodatki._sSQL = _BrezOrderBy(_sSql)
                                End If
                            Else
                                _objPodatki._sSQL = "SELECT * FROM " & _sSifrant.ToUpper
                            End If
                        End If
                        If _sSifrant.ToUpper = "BLAGO" Then
                            ' Single quotes in the key are doubled so they stay inside the SQL
                            ' literal: O'K becomes 'O''K'.
                            _objPodatki._sSQL &= " where sifrablaga='" & Replace(_objDataGridView._CurrentRowDR.Item(sSif).ToString(), "'", "''") & "'"
                        Else
                            _objPodatki._sSQL &= " where sifra='" & Replace(_objDataGridView._CurrentRowDR.Item(sSif).ToString(), "'", "''") & "'"
                        End If

                        ' Only the first matching row is read. Each column of the grid's table
                        ' except ROWID is overwritten by name from the reader, so the query must
                        ' return every such column or the name lookup throws. ROWID is left alone
                        ' so the row keeps its own value for that column.
                        _objPodatki._FillDataReader()
                        If _objPodatki._objDataReader.HasRows Then
                            _objPodatki._objDataReader.Read()
                            For Each col As DataColumn In _objDataGridView._objTabelaDT.Columns
                                If col.ColumnName.ToUpper <> "ROWID" Then
                                    _objDataGridView._CurrentRowDR.Item(col.ColumnName) = _objPodatki._objDataReader(col.ColumnName)
                                End If
                            Next
                        End If
                    End Using
                    ' The virtual-mode grid shows the re-read row at its next paint.
                    _objDataGridView.Invalidate()

                End If

        End Select


    End Sub


    ''' <summary>
    ''' Moves back one row but never below 0. Each navigator button then returns focus to the grid
    ''' so keyboard navigation continues there.
    ''' </summary>
    Private Sub BindingNavigatorMovePreviousItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorMovePreviousItem.Click
        If _objDataGridView._Position > 0 Then
            _objDataGridView._Position -= 1
        End If
        _objDataGridView.Focus()
    End Sub
    Private Sub BindingNavigatorMoveNextItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveNextItem.Click
        ' Stops at _SteviloVsehVrstic - 1, which is the last valid position.
        If _objDataGridView._Position < _objDataGridView._SteviloVsehVrstic - 1 Then
            _objDataGridView._Position += 1
        End If
        _objDataGridView.Focus()
    End Sub
    Private Sub BindingNavigatorMoveFirstItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveFirstItem.Click
        _objDataGridView._Position = 0
        _objDataGridView.Focus()
    End Sub
    Private Sub BindingNavigatorMoveLastItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveLastItem.Click
        ' With no rows this sets _Position to -1.
        _objDataGridView._Position = _objDataGridView._SteviloVsehVrstic - 1
        _objDataGridView.Focus()
    End Sub
    ''' <summary>
    ''' Closes like Enter but leaves "DC" in Me.Tag, and it never runs the additional-description
    ''' search.
    ''' </summary>
    Private Sub _objDataGridView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objDataGridView.DoubleClick
        Me.SuspendLayout()
        Me.Tag = "DC"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empty; all key handling for the grid is done in the KeyDown handler.
    ''' </summary>
    Private Sub _objDataGridView_KeyPress1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _objDataGridView.KeyPress

    End Sub

    Private Sub _objDataGridView_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _objDataGridView.CellContentClick

    End Sub

    Private Sub ToolStripTextBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBox2.Click

    End Sub

    Private Sub ToolStripTextBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBox1.Click

    End Sub
    ''' <summary>
    ''' Every key release in the search box reloads, including keys that do not change the text,
    ''' such as the arrow keys.
    ''' </summary>
    Private Sub ToolStripTextBox1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBox1.KeyUp

        _NaloziListView()
    End Sub

    ''' <summary>
    ''' Every cell click reloads through _NaloziListView, even a click on the row that is already
    ''' current.
    ''' </summary>
    Private Sub _objDataGridView_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _objDataGridView.CellClick
        _NaloziListView()
    End Sub

    Private Sub _objDataGridView_MouseEnter(sender As Object, e As EventArgs) Handles _objDataGridView.MouseEnter

    End Sub

    ''' <summary>
    ''' Empty; choosing a search mode in this combo has no effect until Enter is pressed in the
    ''' grid.
    ''' </summary>
    Private Sub ToolStripComboBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.Click

    End Sub
End Class
