' Event handlers on this form cover three jobs: right-click preview and edit menus for several
' data grids, sorting and lookup on the super-rebate grid, and character formatting, loading and
' saving for two rich text boxes. The formatting handlers come in two parallel sets, one finding
' its box by the control name "RichTextBox" and the other by "RichTextBox2". Each handler searches
' the nested controls afresh at every event, so no reference to a box is kept between events.
' Every style change rebuilds a FontStyle from the selection's current Bold, Italic and Underline
' flags and assigns a whole new Font, because a Font's style cannot be altered in place. The load
' and save handlers serve both toolbars and pick the box from the button that raised the event.
Imports System.ComponentModel

Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the MouseDown handlers below can bind to these
    ''' grids; assigning another grid instance to one of these fields moves the handler to that
    ''' instance.
    ''' </summary>
    Friend WithEvents _objNalogDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objPrejemMDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objPrejemBDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objPrejemPDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objIzdajaMDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objIzdajaPDGV As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Rebuilds the order grid's one-item preview menu on each right button press and routes its
    ''' click to _objNalogDGVMouseClick; presses of other buttons leave the grid's current
    ''' ContextMenuStrip in place.
    ''' </summary>
    Private Sub _objNalogDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objNalogDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled naloga")
                .Enabled = True
                .ShowShortcutKeys = True
                ' Tag 1 follows the same numbering the multi-item super-rebate menu uses for its
                ' first entry; together with Name and Text it is what the shared click handler
                ' receives through the clicked item.
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objNalogDGVMouseClick

            ' The previous strip is disposed before the new one replaces it, so repeated
            ' right-clicks do not leave a trail of live menus, each holding its own item and Click
            ' subscription.
            If _objNalogDGV.ContextMenuStrip IsNot Nothing Then _objNalogDGV.ContextMenuStrip.Dispose()
            ' Assigned during the button press, so the strip the grid then shows for this right
            ' click is the one just built.
            _objNalogDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Same builder as for the order grid, with the material-issue preview text and
    ''' _objIzdajaMDGVMouseClick as the target; these six builders are separate copies, so a change
    ''' to one is not picked up by the others.
    ''' </summary>
    Private Sub _objIzdajaMDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objIzdajaMDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled izdaje materiala")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objIzdajaMDGVMouseClick

            If _objIzdajaMDGV.ContextMenuStrip IsNot Nothing Then _objIzdajaMDGV.ContextMenuStrip.Dispose()
            _objIzdajaMDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Same builder for the product-issue grid, wired to _objIzdajaPDGVMouseClick.
    ''' </summary>
    Private Sub _objIzdajaPDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objIzdajaPDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled izdaje proizvodov")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objIzdajaPDGVMouseClick

            If _objIzdajaPDGV.ContextMenuStrip IsNot Nothing Then _objIzdajaPDGV.ContextMenuStrip.Dispose()
            _objIzdajaPDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Same builder for the goods-receipt grid, wired to _objPrejemBDGVMouseClick.
    ''' </summary>
    Private Sub _objPrejemBDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objPrejemBDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled prejema blaga")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objPrejemBDGVMouseClick

            If _objPrejemBDGV.ContextMenuStrip IsNot Nothing Then _objPrejemBDGV.ContextMenuStrip.Dispose()
            _objPrejemBDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Same builder for the product-receipt grid, wired to _objPrejemPDGVMouseClick.
    ''' </summary>
    Private Sub _objPrejemPDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objPrejemPDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled prejema proizvodov")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objPrejemPDGVMouseClick

            If _objPrejemPDGV.ContextMenuStrip IsNot Nothing Then _objPrejemPDGV.ContextMenuStrip.Dispose()
            _objPrejemPDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Same builder for the material-receipt grid, wired to _objPrejemMDGVMouseClick.
    ''' </summary>
    Private Sub _objPrejemMDGV_MouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objPrejemMDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip

        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "PredogledToolStripMenuItem"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Predogled prejema materiala")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objPrejemMDGVMouseClick

            If _objPrejemMDGV.ContextMenuStrip IsNot Nothing Then _objPrejemMDGV.ContextMenuStrip.Dispose()
            _objPrejemMDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    ''' <summary>
    ''' Toggles bold on the selection of the box named "RichTextBox". The new style starts from
    ''' Regular, gains Bold only when the selection is not bold, and takes Italic and Underline over
    ''' unchanged. Example: a bold italic selection gives Regular Or Italic, so bold goes off and
    ''' italic stays.
    ''' </summary>
    Private Sub _objTSBBold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBBold.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        ' Controls.Find matches by Name, not by type, and with True it looks inside every nested
        ' container; only the first match is used.
        _TInst = Me.Controls.Find("RichTextBox", True)
        If _TInst.Length > 0 Then
            ' An empty selection ends here with a notice, so the font at the bare insertion point
            ' is never changed by this button.
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                ' SelectionFont is Nothing when the selection spans more than one font, so no
                ' style can be derived and the click does nothing, without a notice.
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then

                Else 'ce je bold ga izklopimo
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Bold 'ce ni bolda, ga vklopimo
                End If

                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                ' New Font(existingFont, style) keeps the family and size and replaces only the
                ' style.
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle) 'spremenimo font
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Italic counterpart of the bold toggle: Italic is added only when absent, while Bold and
    ''' Underline are carried over. Example: an italic underlined selection gives Regular Or
    ''' Underline, so italic is removed and underline kept.
    ''' </summary>
    Private Sub _objTSBItalic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBItalic.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular


        _TInst = Me.Controls.Find("RichTextBox", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then
                Else
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                End If
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Underline counterpart: plain text becomes Underline, while bold underlined text becomes Bold
    ''' alone, so only the underline flag flips.
    ''' </summary>
    Private Sub _objTSBUnderline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBUnderline.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then
                Else
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                End If
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the background colour of the selected text. The Static dialog is created on the first
    ''' click and reused afterwards, so it keeps its custom colours between clicks; it is preloaded
    ''' with the selection's current back colour.
    ''' </summary>
    Private Sub _objTSBOzadje_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBOzadje.Click
        Static _ColorDialog As ColorDialog
        Dim _TInst() As Control
        If _ColorDialog Is Nothing Then _ColorDialog = New ColorDialog

        _TInst = Me.Controls.Find("RichTextBox", True)
        _ColorDialog.Color = CType(_TInst(0), RichTextBox).SelectionBackColor
        ' The dialog's result is not read, so whatever Color it holds afterwards is applied; on
        ' Cancel it still holds the preloaded value, and the assignment below writes the same
        ' colour back.
        _ColorDialog.ShowDialog()

        ' The selection check comes after the dialog, so with nothing selected the user picks a
        ' colour first and only then sees the notice.
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                CType(_TInst(0), RichTextBox).SelectionBackColor = _ColorDialog.Color
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the background handler but for the text colour through SelectionColor; its
    ''' Static dialog is a separate instance from the background one and remembers its own custom
    ''' colours.
    ''' </summary>
    Private Sub _objTSBBPisave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBBPisave.Click
        Static _ColorDialog As ColorDialog
        Dim _TInst() As Control
        If _ColorDialog Is Nothing Then _ColorDialog = New ColorDialog

        _TInst = Me.Controls.Find("RichTextBox", True)
        _ColorDialog.Color = CType(_TInst(0), RichTextBox).SelectionColor
        _ColorDialog.ShowDialog()

        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                CType(_TInst(0), RichTextBox).SelectionColor = _ColorDialog.Color
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    'ko izberem velikost fonta 
    Private Sub _objTSCBVelikostFonta_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBVelikostFonta.DropDownClosed
        ' Applies the size chosen in the first toolbar's size list to the selection of
        ' "RichTextBox", keeping the family and style flags where the selection has a single font.
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular
        ' Closing the list without choosing leaves SelectedItem Nothing, and the handler ends
        ' before touching the box.
        If _objTSCBVelikostFonta.SelectedItem Is Nothing Then Exit Sub

        _TInst = Me.Controls.Find("RichTextBox", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)

                ' With one font in the selection only the size changes; SelectedItem is converted
                ' to the size argument at run time, so an item 14 yields a 14-point font of the
                ' same family.
                If Not objRTB.SelectionFont Is Nothing Then
                    If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                    If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                    If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                    objRTB.SelectionFont = New Font(objRTB.SelectionFont.Name, _objTSCBVelikostFonta.SelectedItem, _FontStyle)
                Else
                    ' A mixed-font selection has no SelectionFont, so the range falls back to
                    ' Arial at the chosen size with Regular style, dropping any bold, italic or
                    ' underline it had.
                    _FontStyle = Drawing.FontStyle.Regular
                    If Not objRTB.SelectionFont Is Nothing Then
                        objRTB.SelectionFont = New Font(objRTB.SelectionFont.Name, _objTSCBVelikostFonta.SelectedItem, _FontStyle)
                    Else
                        objRTB.SelectionFont = New Font("Arial", _objTSCBVelikostFonta.SelectedItem, _FontStyle)
                    End If
                End If


            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub
    'ko izberem ime fonta 
    Private Sub _objTSCBImeFonta_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBImeFonta.DropDownClosed
        ' Applies the family chosen in the first toolbar's name list to the selection, keeping
        ' size and style flags; SelectedItem is turned into text through CStr.
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)

                If Not objRTB.SelectionFont Is Nothing Then
                    If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                    If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                    If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                    objRTB.SelectionFont = New Font(CStr(_objTSCBImeFonta.SelectedItem), objRTB.SelectionFont.Size, _FontStyle)
                Else
                    ' For a mixed-font selection the chosen family is applied at 10 points with
                    ' Regular style, so differing sizes inside the range all become 10.
                    _FontStyle = Drawing.FontStyle.Regular
                    objRTB.SelectionFont = New Font(CStr(_objTSCBImeFonta.SelectedItem), 10, _FontStyle)
                End If

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub
    'ta je kada dobimo fokus   ''VCL
    Private Sub _objTSCBImeFonta_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBImeFonta.GotFocus
        ' Refills the family list every time the combo box gets focus, so fonts installed while
        ' the form is open appear at the next focus.
        Dim _InstalledFonts As Drawing.Text.InstalledFontCollection = New Drawing.Text.InstalledFontCollection
        Dim _FontFamilys() As FontFamily = _InstalledFonts.Families
        ' Families is copied into a local array before the collection is disposed, and only the
        ' family names go into the list.
        _InstalledFonts.Dispose()

        ' Cleared first so repeated focus does not append a second copy of every name.
        _objTSCBImeFonta.Items.Clear()
        For Each OneFont As Drawing.FontFamily In _FontFamilys
            _objTSCBImeFonta.Items.Add(OneFont.Name)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the selection's font into the first toolbar: family name and size text, plus the
    ''' checked state of the bold, italic and underline buttons. It takes the box from sender
    ''' instead of searching by name, and it only updates the first toolbar's controls, never the _2
    ''' ones.
    ''' </summary>
    Public Sub _MojRTB_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myFont As Font = CType(sender, RichTextBox).SelectionFont
        If Not myFont Is Nothing Then
            _objTSCBImeFonta.Text = myFont.Name
            ' Size is a Single and is converted to text on assignment, so an 11-point font shows
            ' as 11 in the size box.
            _objTSCBVelikostFonta.Text = myFont.Size
            If myFont.Bold Then
                _objTSBBold.Checked = True
            Else
                _objTSBBold.Checked = False
            End If
            If myFont.Italic Then
                _objTSBItalic.Checked = True
            Else
                _objTSBItalic.Checked = False
            End If
            If myFont.Underline Then
                _objTSBUnderline.Checked = True
            Else
                _objTSBUnderline.Checked = False
            End If
        Else
            ' A selection spanning several fonts has no SelectionFont; the name and size boxes are
            ' blanked and all three buttons unchecked rather than showing one of the fonts.
            _objTSCBImeFonta.Text = ""
            _objTSCBVelikostFonta.Text = ""
            _objTSBBold.Checked = False
            _objTSBItalic.Checked = False
            _objTSBUnderline.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Second toolbar's bold toggle, the same rule as the first but searching for "RichTextBox2"; a
    ''' change to the toggle rule has to be made in both copies.
    ''' </summary>
    Private Sub _objTSBBold_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBBold_2.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox2", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then

                Else 'ce je bold ga izklopimo
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Bold 'ce ni bolda, ga vklopimo
                End If

                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle)
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Italic toggle for "RichTextBox2", the same rule as the first toolbar's.
    ''' </summary>
    Private Sub _objTSBItalic_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBItalic_2.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox2", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then
                Else
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                End If
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Underline toggle for "RichTextBox2", the same rule as the first toolbar's.
    ''' </summary>
    Private Sub _objTSBUnderline_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBUnderline_2.Click
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox2", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                If objRTB.SelectionFont Is Nothing Then Exit Sub

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then
                Else
                    _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                End If
                objRTB.SelectionFont = New Font(objRTB.SelectionFont, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Background colour for "RichTextBox2", with its own Static dialog that is separate from the
    ''' first toolbar's.
    ''' </summary>
    Private Sub _objTSBOzadje_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBOzadje_2.Click
        Static _ColorDialog As ColorDialog
        Dim _TInst() As Control
        If _ColorDialog Is Nothing Then _ColorDialog = New ColorDialog

        _TInst = Me.Controls.Find("RichTextBox2", True)
        _ColorDialog.Color = CType(_TInst(0), RichTextBox).SelectionBackColor
        _ColorDialog.ShowDialog()

        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                CType(_TInst(0), RichTextBox).SelectionBackColor = _ColorDialog.Color
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text colour for "RichTextBox2", with its own Static dialog.
    ''' </summary>
    Private Sub _objTSBBPisave_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBBPisave_2.Click
        Static _ColorDialog As ColorDialog
        Dim _TInst() As Control
        If _ColorDialog Is Nothing Then _ColorDialog = New ColorDialog

        _TInst = Me.Controls.Find("RichTextBox2", True)
        _ColorDialog.Color = CType(_TInst(0), RichTextBox).SelectionColor
        _ColorDialog.ShowDialog()

        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                CType(_TInst(0), RichTextBox).SelectionColor = _ColorDialog.Color
            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub

    'ko izberem velikost fonta 
    Private Sub _objTSCBVelikostFonta_2_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBVelikostFonta_2.DropDownClosed
        ' Size change for "RichTextBox2"; the outcome matches the first toolbar's size handler,
        ' with the mixed-font case taken first.
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular
        ' Same early exit as the first toolbar when the list closes with nothing chosen.
        If _objTSCBVelikostFonta_2.SelectedItem Is Nothing Then Exit Sub

        _TInst = Me.Controls.Find("RichTextBox2", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                ' A mixed-font selection gets Arial at the chosen size with Regular style, and the
                ' handler ends.
                If objRTB.SelectionFont Is Nothing Then
                    objRTB.SelectionFont = New Font("Arial", _objTSCBVelikostFonta_2.SelectedItem, _FontStyle)
                    Exit Sub
                End If

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                ' The family is read from the old SelectionFont while building the replacement, so
                ' the name survives and only size changes.
                objRTB.SelectionFont = New Font(objRTB.SelectionFont.Name, _objTSCBVelikostFonta_2.SelectedItem, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub
    'ko izberem ime fonta 
    Private Sub _objTSCBImeFonta_2_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBImeFonta_2.DropDownClosed
        ' Family change for "RichTextBox2", keeping size and style flags when the selection has
        ' one font.
        Dim _TInst() As Control
        Dim objRTB As RichTextBox
        Dim _FontStyle As FontStyle
        _FontStyle = Drawing.FontStyle.Regular

        _TInst = Me.Controls.Find("RichTextBox2", True)
        If _TInst.Length > 0 Then
            If (CType(_TInst(0), RichTextBox).SelectedText.Length > 0) Then
                objRTB = _TInst(0)
                ' Mixed fonts get the chosen family at 10 points with Regular style, and the
                ' handler ends.
                If objRTB.SelectionFont Is Nothing Then
                    objRTB.SelectionFont = New Font(CStr(_objTSCBImeFonta_2.SelectedItem), 10, _FontStyle)
                    Exit Sub
                End If

                If objRTB.SelectionFont.Bold Then _FontStyle = _FontStyle Or Drawing.FontStyle.Bold
                If objRTB.SelectionFont.Italic Then _FontStyle = _FontStyle Or Drawing.FontStyle.Italic
                If objRTB.SelectionFont.Underline Then _FontStyle = _FontStyle Or Drawing.FontStyle.Underline
                ' The size comes from the font being replaced, so for example a 12-point bold run
                ' stays 12-point bold in the new family.
                objRTB.SelectionFont = New Font(CStr(_objTSCBImeFonta_2.SelectedItem), objRTB.SelectionFont.Size, _FontStyle)

            Else
                _MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
    End Sub
    'ta je kada dobimo fokus   ''VCL
    Private Sub _objTSCBImeFonta_2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objTSCBImeFonta_2.GotFocus
        ' Same refill as the first name list, into _objTSCBImeFonta_2.
        Dim _InstalledFonts As Drawing.Text.InstalledFontCollection = New Drawing.Text.InstalledFontCollection
        Dim _FontFamilys() As FontFamily = _InstalledFonts.Families
        _InstalledFonts.Dispose()
        _objTSCBImeFonta_2.Items.Clear()
        For Each OneFont As Drawing.FontFamily In _FontFamilys
            _objTSCBImeFonta_2.Items.Add(OneFont.Name)
        Next
    End Sub

    ''' <summary>
    ''' A header click flips the sort using the grid's overall SortOrder, not which column is
    ''' currently sorted: unsorted or descending sorts the clicked column ascending, and ascending
    ''' sorts it descending. Example: with column A sorted ascending, clicking column B sorts B
    ''' descending.
    ''' </summary>
    Private Sub _objSuper_rabatiDGV_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _objSuper_rabatiDGV.ColumnHeaderMouseClick
        If _objSuper_rabatiDGV.SortOrder = SortOrder.None Then
            _objSuper_rabatiDGV.Sort(_objSuper_rabatiDGV.Columns(e.ColumnIndex), ListSortDirection.Ascending)
        Else
            ' First look if there's already a sort arrow...
            If _objSuper_rabatiDGV.SortOrder = SortOrder.Descending Then
                ' ... if so, set sort direction to ascending.
                _objSuper_rabatiDGV.Sort(_objSuper_rabatiDGV.Columns(e.ColumnIndex), ListSortDirection.Ascending)
            Else
                ' ... else set it to descending.
                _objSuper_rabatiDGV.Sort(_objSuper_rabatiDGV.Columns(e.ColumnIndex), ListSortDirection.Descending)
            End If
        End If
    End Sub

    ''' <summary>
    ''' F4 or Enter calls _Sifget with "STRANKA_SUPERRABATI" and "SIFRA_RABATA", passing the current
    ''' row's SIFRA_RABATA value as text; with no current row an empty string is passed in that
    ''' argument.
    ''' </summary>
    Private Sub _objSuper_rabatiDGV_KeyDown(sender As Object, e As KeyEventArgs) Handles _objSuper_rabatiDGV.KeyDown
        If e.KeyCode = Keys.F4 Or e.KeyCode = Keys.Enter Then
            If Not _objSuper_rabatiDGV.CurrentRow Is Nothing Then
                ' DataBoundItem is an Object indexed by column name through late binding, so the
                ' bound item must accept a string index such as "SIFRA_RABATA"; for a DataRowView
                ' a DBNull cell turns into an empty string through ToString.
                _Sifget("STRANKA_SUPERRABATI", _
                        "SIFRA_RABATA", _
                        Me, _
                        _objSuper_rabatiDGV.CurrentRow.DataBoundItem("SIFRA_RABATA").ToString, _
                        False, _
                        False, _
                        "", _
                        False, _
                        False, _
                        False)
            Else
                _Sifget("STRANKA_SUPERRABATI", _
                        "SIFRA_RABATA", _
                        Me, _
                        "", _
                        False, _
                        False, _
                        "", _
                        False, _
                        False, _
                        False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the super-rebate grid's menu on each right press: three entries and a separator, all
    ''' entries wired to _objSuper_rabatiDGVMouseClick, so Tag and Name are what tell the clicked
    ''' entry apart in that handler.
    ''' </summary>
    Private Sub _objSuper_rabatiDGV_MouseDown(ByVal sender As Object, _
                                              ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objSuper_rabatiDGV.MouseDown
        Dim _PopUpItem As System.Windows.Forms.ToolStripMenuItem
        Dim _PopUp As New System.Windows.Forms.ContextMenuStrip


        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            'vnos novega super rabata
            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "Vnos novega super rabata"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Vnos novega super rabata")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 1
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objSuper_rabatiDGVMouseClick

            'spreminjanje super rabata
            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "Spreminjanje super rabata"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Spreminjanje super rabata")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 2
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objSuper_rabatiDGVMouseClick

            Dim Seperator As New ToolStripSeparator
            With Seperator
                .Name = "Seperator1"
                .Size = New Size(149, 6)
                ' The separator takes Tag 3, so the clickable entries carry Tags 1, 2 and 4 rather
                ' than consecutive numbers.
                .Tag = 3
                _PopUp.Items.Add(Seperator)
            End With

            'pregled obračuna super rabatov
            _PopUpItem = New ToolStripMenuItem
            With _PopUpItem
                .Name = "Pregled obračuna super rabatov"
                .Size = New System.Drawing.Size(152, 22)
                .Text = _Prevedi("&Pregled obračuna super rabatov")
                .Enabled = True
                .ShowShortcutKeys = True
                .Tag = 4
                _PopUp.Items.Add(_PopUpItem)
            End With
            AddHandler _PopUpItem.Click, AddressOf Me._objSuper_rabatiDGVMouseClick

            ' As with the other grids, the old strip is disposed before the new one is attached.
            If _objSuper_rabatiDGV.ContextMenuStrip IsNot Nothing Then _objSuper_rabatiDGV.ContextMenuStrip.Dispose()
            _objSuper_rabatiDGV.ContextMenuStrip = _PopUp
        End If

    End Sub

    Private Sub _objTS2_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _objTS2.ItemClicked

    End Sub

    ''' <summary>
    ''' The load buttons of both toolbars land here; the second toolbar's fills RichTextBox2, the
    ''' first's RichTextBox.
    ''' </summary>
    Private Sub _objTSBDatoteka_Click(sender As System.Object, e As System.EventArgs) Handles _objTSBDatoteka_2.Click, _objTSBDatoteka.Click
        ' Reads the chosen file into one of the two boxes: sender Is _objTSBDatoteka_2 selects
        ' "RichTextBox2", any other sender "RichTextBox". IIf evaluates both names and returns an
        ' Object, which is converted to the string Find needs.
        Dim _TInst() As Control
        Dim _Datoteka As New OpenFileDialog
        Dim _MojFile As System.IO.StreamReader

        'nastavimo opcije, če želimo
        _Datoteka.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        _Datoteka.Filter = "RTF datoteke (*.rtf)|*.rtf|Vse datoteke (*.*)|*.*"
        'če stisnejo OK
        If _Datoteka.ShowDialog(Me) = DialogResult.OK Then
            ' The reader is opened before Try, so if the constructor throws nothing is assigned to
            ' _MojFile and the Finally block is not reached.
            _MojFile = New IO.StreamReader(_Datoteka.FileName)
            Try
            _TInst = Me.Controls.Find(IIf(sender Is _objTSBDatoteka_2, "RichTextBox2", "RichTextBox"), True)
            If _TInst.Length > 0 Then
                ' The content goes in through Rtf, so it has to be RTF; a plain text file picked
                ' through the all-files filter makes the RichTextBox throw an ArgumentException,
                ' and Finally still releases the file.
                CType(_TInst(0), RichTextBox).Rtf = _MojFile.ReadToEnd
            End If
            Finally
                ' Runs whether or not loading succeeded, so the file handle is released on both
                ' paths.
                _MojFile.Close()
                _MojFile.Dispose()
                _MojFile = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The save buttons of both toolbars land here; the second toolbar's writes RichTextBox2, the
    ''' first's RichTextBox.
    ''' </summary>
    Private Sub _objVDatoteko_Click(sender As System.Object, e As System.EventArgs) Handles _objVDatoteko.Click, _objVDatoteko_2.Click
        ' Writes one of the two boxes to a file: the second toolbar's save button selects
        ' "RichTextBox2", any other sender "RichTextBox".
        Dim _TInst() As Control
        Dim _Datoteka As New SaveFileDialog

        'nastavimo opcije, če želimo
        _Datoteka.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        _Datoteka.Filter = "RTF datoteke (*.rtf)|*.rtf|Vse datoteke (*.*)|*.*"
        'če stisnejo OK
        If _Datoteka.ShowDialog(Me) = DialogResult.OK Then
            'če datoteka obstaja
            If System.IO.File.Exists(_Datoteka.FileName) Then
                ' An existing file at the chosen path is removed first; SaveFile then creates it
                ' again with the new content.
                System.IO.File.Delete(_Datoteka.FileName)
            End If
            _TInst = Me.Controls.Find(IIf(sender Is _objVDatoteko_2, "RichTextBox2", "RichTextBox"), True)
            If _TInst.Length > 0 Then
                ' SaveFile with only a path writes RTF, which is the format the load handler reads
                ' back through Rtf.
                CType(_TInst(0), RichTextBox).SaveFile(_Datoteka.FileName)
            End If

        End If

        ' Reached on both the OK and cancel paths, so the dialog is released after each click.
        _Datoteka.Dispose()
        _Datoteka = Nothing
    End Sub
End Class
