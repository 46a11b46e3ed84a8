' Toolbar handlers for a form whose rich text box is located by the control name "RichTextBox".
' Each handler searches the form's controls recursively for that name and works on the first
' match. The bold and italic buttons toggle one style on the current selection and rebuild the
' other styles from the selection's font. The two combo boxes change the font name or size the
' same way once their drop-down closes. The remaining buttons open and save RTF files, show a
' separate dialog, edit or insert tables, and insert a bullet. Insertion goes through the
' clipboard and a simulated Ctrl+V, so the box is focused before each paste.
Partial Public Class SplosnaRTF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the DropDownClosed handlers below can bind to these combo boxes
    ''' through Handles clauses; the name box supplies the font family and the size box supplies the
    ''' point size.
    ''' </summary>
    Friend WithEvents _objTSCBImeFonta As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents _objTSCBVelikostFonta As System.Windows.Forms.ToolStripComboBox

#Region "**************** dugme - ikona: DEBELO *********************"

    ''' <summary>
    ''' Toggles bold on the selection while carrying over italic and underline from its current
    ''' font. Example: a bold, underlined selection yields Underline only, so bold is removed; an
    ''' italic selection yields Bold Or Italic.
    ''' </summary>
    Private Sub _objTSBBold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBBold.Click

        Dim c() As Control

        Dim _obn As New FontStyle
        ' _obn starts with no style flags and collects, by Or, each style bit the new font will
        ' carry.
        _obn = FontStyle.Regular

        ' Passing True makes Find search nested containers too, so the box may sit inside a panel;
        ' with no match the click does nothing.
        c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            ' With an empty selection the user gets a message instead, so the caret's typing font
            ' is never changed by this button.
            If CType(c(0), RichTextBox).SelectedText.Length > 0 Then

                With CType(c(0), RichTextBox)

                    ' SelectionFont is Nothing when the selection spans more than one font, and in
                    ' that case the click is ignored.
                    If .SelectionFont Is Nothing Then Exit Sub
                    Select Case .SelectionFont.Bold
                        Case True
                            'nic ne vrivi
                        Case False
                            _obn = _obn Or FontStyle.Bold
                    End Select

                    If .SelectionFont.Italic = True Then _obn = _obn Or FontStyle.Italic
                    If .SelectionFont.Underline = True Then _obn = _obn Or FontStyle.Underline

                    ' The Font(prototype, style) constructor keeps the family and size of the
                    ' selection's font and swaps only its style.
                    .SelectionFont = New Drawing.Font(.SelectionFont, _obn)
                End With

            Else
                mDic._MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

#End Region
#Region "**************** dugme - ikona: UKOSNO *********************"

    ''' <summary>
    ''' Follows the same steps as the bold handler, with italic as the toggled flag: a bold
    ''' selection becomes Bold Or Italic, and an italic one loses italic while keeping bold and
    ''' underline.
    ''' </summary>
    Private Sub _objTSBItalic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBItalic.Click

        Dim c() As Control

        Dim _obn As New FontStyle
        _obn = FontStyle.Regular

        c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            If CType(c(0), RichTextBox).SelectedText.Length > 0 Then

                With CType(c(0), RichTextBox)

                    If .SelectionFont Is Nothing Then Exit Sub
                    If .SelectionFont.Bold = True Then _obn = _obn Or FontStyle.Bold

                    Select Case .SelectionFont.Italic
                        Case True
                            'nic ne vrivi
                        Case False
                            _obn = _obn Or FontStyle.Italic
                    End Select

                    If .SelectionFont.Underline = True Then _obn = _obn Or FontStyle.Underline

                    .SelectionFont = New Drawing.Font(.SelectionFont, _obn)
                End With

            Else
                mDic._MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

#End Region

#Region "**************** comboBox - IME FONTA *********************"

    Private Sub _objTSCBImeFonta_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSCBImeFonta.DropDownClosed

        Dim c() As Control

        Dim _obn As New FontStyle
        _obn = FontStyle.Regular

        c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            If CType(c(0), RichTextBox).SelectedText.Length > 0 Then

                With CType(c(0), RichTextBox)

                    ' When nothing is picked in the combo box, SelectedItem is Nothing and the
                    ' text is left unchanged.
                    If _objTSCBImeFonta.SelectedItem Is Nothing Then Exit Sub
                    ' With a single font in the selection, its size and its bold, italic and
                    ' underline flags are kept, and only the family changes.
                    If .SelectionFont IsNot Nothing Then

                        If .SelectionFont.Bold = True Then _obn = _obn Or FontStyle.Bold
                        If .SelectionFont.Italic = True Then _obn = _obn Or FontStyle.Italic
                        If .SelectionFont.Underline = True Then _obn = _obn Or FontStyle.Underline

                        .SelectionFont = New System.Drawing.Font(CStr(_objTSCBImeFonta.SelectedItem), .SelectionFont.Size, _obn)

                    Else
                        ' A selection mixing fonts has no single size or style, so it falls back
                        ' to 10 points with no style flags.
                        _obn = FontStyle.Regular
                        .SelectionFont = New Drawing.Font(CStr(_objTSCBImeFonta.SelectedItem), 10, _obn)
                    End If

                End With

            Else
                mDic._MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

#End Region
#Region "**************** comboBox - VELIKOST FONTA *********************"

    ''' <summary>
    ''' Works like the font-name handler but for point size: CSng turns the picked item, for example
    ''' "12", into 12.0 for the new font.
    ''' </summary>
    Private Sub _objTSCBVelikostFonta_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSCBVelikostFonta.DropDownClosed

        Dim c() As Control

        Dim _obn As New FontStyle
        _obn = FontStyle.Regular

        c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            If CType(c(0), RichTextBox).SelectedText.Length > 0 Then

                With CType(c(0), RichTextBox)

                    If _objTSCBVelikostFonta.SelectedItem Is Nothing Then Exit Sub
                    If .SelectionFont IsNot Nothing Then
                        If .SelectionFont.Bold = True Then _obn = _obn Or FontStyle.Bold
                        If .SelectionFont.Italic = True Then _obn = _obn Or FontStyle.Italic
                        If .SelectionFont.Underline = True Then _obn = _obn Or FontStyle.Underline

                        ' Only the size changes here; the family name and the three style flags
                        ' come from the selection's current font.
                        .SelectionFont = New Drawing.Font(.SelectionFont.Name, CSng(_objTSCBVelikostFonta.SelectedItem), _obn)
                    Else
                        ' Mixed fonts in the selection fall back to Arial at the chosen size with
                        ' no style flags.
                        _obn = FontStyle.Regular
                        .SelectionFont = New Drawing.Font("Arial", CSng(_objTSCBVelikostFonta.SelectedItem), _obn)
                    End If

                End With

            Else
                mDic._MojMsg("NAJPREJ OZNAČI TEKST!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If

    End Sub

#End Region

#Region "**************** datoteka NOVA *********************"
    ''' <summary>
    ''' Loads a chosen file by assigning its whole text to Rtf, which replaces everything in the
    ''' box. Rtf expects RTF markup, so a non-RTF file raises an exception, and the Finally still
    ''' closes the reader.
    ''' </summary>
    Private Sub _objTSBDatoteka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objTSBDatoteka.Click

        Dim c As Control()
        Dim openFileDialog1 As New OpenFileDialog

        openFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        openFileDialog1.Filter = "RTF datoteke (*.rtf)|*.rtf|Vse datoteke (*.*)|*.*"

        ' On Cancel nothing is read, but the dialog is still disposed after the Select.
        Select Case openFileDialog1.ShowDialog(Me)
            Case System.Windows.Forms.DialogResult.OK
                Dim x As New System.IO.StreamReader(openFileDialog1.FileName)
                Try
                    c = Me.Controls.Find("RichTextBox", True)
                    If c.Length > 0 Then
                        CType(c(0), RichTextBox).Rtf = x.ReadToEnd()
                    End If
                Finally
                    x.Close() : x.Dispose() : x = Nothing
                End Try
        End Select
        openFileDialog1.Dispose() : openFileDialog1 = Nothing

    End Sub

#End Region
#Region "**************** datoteka V DATOTEKO *********************"

    ''' <summary>
    ''' Writes the box's content to the chosen path in RTF through SaveFile; any file already at
    ''' that path is deleted first.
    ''' </summary>
    Private Sub _objVDatoteko_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objVDatoteko.Click

        Dim c As Control()
        Dim saveFileDialog1 As New SaveFileDialog

        saveFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        saveFileDialog1.Filter = "RTF datoteke (*.rtf)|*.rtf|Vse datoteke (*.*)|*.*"

        Select Case saveFileDialog1.ShowDialog(Me)
            Case System.Windows.Forms.DialogResult.OK
                If System.IO.File.Exists(saveFileDialog1.FileName) Then
                    System.IO.File.Delete(saveFileDialog1.FileName)
                End If

                c = Me.Controls.Find("RichTextBox", True)
                If c.Length > 0 Then
                    CType(c(0), RichTextBox).SaveFile(saveFileDialog1.FileName)
                End If
        End Select
        saveFileDialog1.Dispose() : saveFileDialog1 = Nothing

    End Sub

#End Region
#Region "**************** primer *********************"

    ''' <summary>
    ''' Shows the dialog modally. ShowDialog does not dispose the form when it closes, hence the
    ''' explicit Close and Dispose afterwards.
    ''' </summary>
    Private Sub _objPrimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objPrimer.Click

        With New Prikazi_Primer
            .ShowDialog()
            .Close()
            .Dispose()
        End With

    End Sub

#End Region
#Region "**************** širina stolpca *********************"

    ''' <summary>
    ''' Selected RTF that contains both a \cellx cell boundary and a \row terminator is treated as a
    ''' table and edited in a dialog; otherwise the RTF for a new table is requested and pasted at
    ''' the caret.
    ''' </summary>
    Private Sub _objSirinaStolpca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objSirinaStolpca.Click

        Dim c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            If CType(c(0), RichTextBox).SelectedRtf.Contains("\cellx") = True And CType(c(0), RichTextBox).SelectedRtf.Contains("\row") = True Then
                With New SplosnaRTFTabelaOblika
                    ._sOznaceno = CType(c(0), RichTextBox).SelectedRtf
                    ' Tag is reset so that the edited _sOznaceno replaces the selection only when
                    ' the dialog sets Tag to "SHRANI"; any other way of closing discards the edit.
                    .Tag = ""
                    .ShowDialog()
                    If .Tag = "SHRANI" Then
                        CType(c(0), RichTextBox).SelectedRtf = ._sOznaceno
                    End If
                    .Close()
                    .Dispose()
                End With
                CType(c(0), RichTextBox).Refresh()
            Else

                ' An empty string from _VrniTabelo means no table is inserted.
                Dim _sTabela As String = Ostalo._VrniTabelo
                If _sTabela = "" Then
                Else
                    ' SendKeys delivers Ctrl+V to whichever control has focus, so the box is
                    ' focused before the keystroke is queued; afterwards the clipboard holds this
                    ' RTF in place of its earlier content.
                    CType(c(0), RichTextBox).Focus()
                    System.Windows.Forms.Clipboard.Clear()
                    System.Windows.Forms.Clipboard.SetText(_sTabela, TextDataFormat.Rtf)
                    SendKeys.Send("^V")
                    CType(c(0), RichTextBox).Refresh()
                End If
            End If
        End If

    End Sub

#End Region
#Region "**************** dodaj bullets *********************"

    ''' <summary>
    ''' Inserts one bulleted paragraph by pasting an RTF fragment through the clipboard and Ctrl+V,
    ''' the same route the table insertion uses.
    ''' </summary>
    Private Sub _objBullets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objBullets.Click

        Dim c = Me.Controls.Find("RichTextBox", True)
        If c.Length > 0 Then
            ' Chr(92) is the backslash, so this concatenation builds RTF control words: a
            ' two-entry font table, a paragraph with first-line and left indents, then a glyph in
            ' font 0 followed by a tab and font 1.
            Dim _sBullets As String = "{" + Chr(92) + "rtf1" + Chr(92) + "fbidis" + Chr(92) + "ansi" + Chr(92) _
                                           + "ansicpg1250" + Chr(92) + "deff0{" + Chr(92) + "fonttbl{" + Chr(92) + "f0" _
                                           + Chr(92) + "froman" + Chr(92) + "fprq2" + Chr(92) + "fcharset2 Symbol;}{" _
                                           + Chr(92) + "f1" + Chr(92) + "froman" + Chr(92) + "fprq2" _
                                           + Chr(92) + "fcharset238{" + Chr(92) + "*" + Chr(92) + "fname Arial;}Arial CE;}}" _
                                           + Chr(92) + "uc1" + Chr(92) + "pard" + Chr(92) + "ltrpar" + Chr(92) + "fi-360" _
                                           + Chr(92) + "li720" + Chr(92) + "tx720" + Chr(92) + "lang1060" + Chr(92) + "f0" _
                                           + Chr(92) + "fs18" + Chr(92) + "'b7" + Chr(92) + "tab" + Chr(92) + "f1" + Chr(92) + "fs18 _}"
            If _sBullets = "" Then
            Else
                CType(c(0), RichTextBox).Focus()
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(_sBullets, TextDataFormat.Rtf)
                SendKeys.Send("^V")
                CType(c(0), RichTextBox).Refresh()
            End If
        End If

    End Sub

#End Region

End Class
