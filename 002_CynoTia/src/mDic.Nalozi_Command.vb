' Builds parts of a Windows Forms screen from rows of a layout table, and serves a copy, paste and
' cut context menu for RichTextBox controls. _Nalozi_Command reads the rows for one TIP value in
' zapst order and turns each row into a styled button. It places each button by the row's LEFT and
' top values or by computed defaults, then adds it to a tab page, a panel or the form.
' _Nalozi_Option reads one heading row and then a set of option rows, and builds a GroupBox of
' RadioButtons sized to fit them. Both methods scale positions by the shared _gnVelikostFonta,
' pass captions through _Prevedi, and log exceptions through _HisLog without rethrowing them.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Font

Imports System.Windows.Forms

Imports System.Data
Imports System.Data.SqlClient

Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic

Partial Module mDic

    ''' <summary>
    ''' Expects sender to be a MenuItem inside a ContextMenu whose SourceControl is a RichTextBox.
    ''' The action is chosen by an exact match on the item's caption, so a caption that matches no
    ''' branch does nothing.
    ''' </summary>
    Private Sub CMenuRTBClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DirectCast(sender, MenuItem).Text = "Kopiraj-SAMO TEXT" Then
            Clipboard.Clear()
            ' Clipboard.SetText rejects an empty string, so an empty selection copies nothing.
            If DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).SelectedText <> "" Then
                Clipboard.SetText(DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).SelectedText, TextDataFormat.UnicodeText)
            End If
        ElseIf DirectCast(sender, MenuItem).Text = "Kopiraj-OBLIKOVANO" Then
            Clipboard.Clear()
            ' Copies the selection as RTF, so fonts and colours survive when it is pasted into a
            ' rich editor.
            Clipboard.SetText(DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).SelectedRtf, TextDataFormat.Rtf)
        ElseIf DirectCast(sender, MenuItem).Text = "Prilepi" Then
            ' Paste goes through the keyboard. The box must get focus first, because SendKeys
            ' delivers Ctrl+V to whichever control has focus. Refresh then repaints the box.
            DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).Focus()
            SendKeys.Send("^V")
            DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).Refresh()
        ElseIf DirectCast(sender, MenuItem).Text = "Izreži" Then
            Clipboard.Clear()
            ' Cut first puts the selected RTF on the clipboard. It then sends Ctrl+X to the
            ' focused box, which removes the selection from the control.
            Clipboard.SetText(DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).SelectedRtf, TextDataFormat.Rtf)
            DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).Focus()
            SendKeys.Send("^X")
            DirectCast(DirectCast(DirectCast(sender, MenuItem).Parent, ContextMenu).SourceControl, RichTextBox).Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Creates one button per layout row whose TIP equals _sTip. Each button goes onto the tab page
    ''' named by the row's tab column, or into _objPanel, or onto _objFrm. When a tab control is
    ''' passed, that control is itself added to the panel or form at the end.
    ''' </summary>
    Sub _Nalozi_Command(ByVal _sTip As String, ByVal _sTabela As String, ByVal _objFrm As Form, Optional ByRef _objTabControl As TabControl = Nothing, Optional ByRef _objPanel As Panel = Nothing)

        Dim myButton As Button
        Dim i As Integer
        Dim _tBtns As New ArrayList
        Dim _Tabs As New ArrayList
        Dim _iLeft As Integer
        Dim _iTop As Integer
        Dim _velgumb As Integer = 0
        Dim _Slika As System.Drawing.Bitmap

        'pogled v SQLje
        Dim _Tabela_H As New DataTable
        Dim _Dr_H() As DataRow
        Try
            ' Layout is suspended while buttons are added. It is resumed in Finally, so it also
            ' resumes when an error is logged.
            _objFrm.SuspendLayout()
            'ce imamo tabcontrol, dopolnimo na prave velikosti, da bomo iste dodati
            If _objTabControl IsNot Nothing Then
                ' Tab pages are captured in their current order so that the row's tab column can
                ' index into them. Page 0 is the default target.
                For i = 0 To _objTabControl.TabPages.Count - 1
                    _Tabs.Add(_objTabControl.TabPages(i))
                Next
            End If
            'tukaj preberemo bazo
            Using _dba As New HDABase("D", 120)
                ' The table name is inserted after Trim. Only the TIP value is quoted, with any
                ' single quotes doubled. Sorting by zapst fixes the button order, the tab order
                ' and each button's computed horizontal slot.
                _dba._sSQL = "SELECT *  FROM " & Trim(_sTabela) & " WHERE TIP='" & Replace(Trim(_sTip), "'", "''") & "' order by zapst"
                _dba._FillDataTable(_Tabela_H)
            End Using
            _velgumb = _Tabela_H.Rows.Count
            _Dr_H = _Tabela_H.Select
            For i = 0 To UBound(_Dr_H)
                'ustvari dinamicni gumb
                myButton = New Button

                myButton.Text = _Dr_H(i)("opis").ToString

                'doloci negativen dialog rezult za kratek gumb
                If Replace(myButton.Text, "&", "") = "Konec" Or Replace(myButton.Text, "&", "") = "Prekini" Then
                    myButton.DialogResult = DialogResult.Cancel
                End If

                ' The icon is chosen by the caption with & removed and upper-cased, and the first
                ' match wins. Shrani and Zaključitev match anywhere in the caption, so "&Shrani in
                ' zapri" gets the save icon. Magenta pixels are made transparent in each bitmap.
                If Replace(myButton.Text, "&", "").ToUpper = "PREKINI" Then
                    _Slika = My.Resources.Prekini_16x16
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "PREDOGLED" Then
                    _Slika = My.Resources.PrintPreviewHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "BRIŠI" Then
                    _Slika = My.Resources.Brisi_Kos
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "KONEC" Then
                    _Slika = My.Resources.Prekini_16x16
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "TISKAJ" Or Replace(myButton.Text, "&", "").ToUpper = "TISKANJE" Or Replace(myButton.Text, "&", "").ToUpper = "TISKAJ SEST." Then
                    _Slika = My.Resources.PrintHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "KOPIRAJ" Then
                    _Slika = My.Resources.CopyHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "NAPREJ" Then
                    _Slika = My.Resources.NavForward
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "NALOŽI" Then
                    _Slika = My.Resources.OpenSelectedItemHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "POMOČ" Then
                    _Slika = My.Resources.Help
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "ETIKETA" Then
                    _Slika = My.Resources.BarCodeHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "AJPES STRANKE" Then
                    _Slika = My.Resources.InsertHyperlinkHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf Replace(myButton.Text, "&", "").ToUpper = "DOBAVNICA" Then
                    _Slika = My.Resources.Dobavnica_16x16
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                ElseIf InStr(Replace(myButton.Text, "&", "").ToUpper, "SHRANI") <> 0 Or InStr(Replace(myButton.Text, "&", "").ToUpper, "ZAKLJUČITEV") <> 0 Then
                    _Slika = My.Resources.saveHS
                    _Slika.MakeTransparent(Color.Magenta)
                    myButton.Image = _Slika
                End If

                ' _Slika lives outside the loop, so it is reset here once used. Without the reset,
                ' a later button with no matching caption would still get these image-layout
                ' settings.
                If Not _Slika Is Nothing Then
                    myButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
                    myButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
                    myButton.BackColor = Color.Transparent
                    myButton.TextAlign = ContentAlignment.MiddleRight
                    _Slika = Nothing
                End If

                myButton.Name = "Button"
                myButton.Font = (New Font("Arial", (10), FontStyle.Bold, GraphicsUnit.Point, CType(238, Byte)))
                myButton.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                myButton.AutoEllipsis = True
                myButton.UseVisualStyleBackColor = True
                myButton.TabStop = True
                myButton.Visible = True
                myButton.AutoSize = True
                myButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
                myButton.CausesValidation = False
                ' Tab order follows row order and starts at 107.
                myButton.TabIndex = 100 + i + 7
                'doloci polje x
                If _Dr_H(i)("LEFT") = 0 Then
                    If _objPanel IsNot Nothing Then
                        ' The narrower of form and panel sets the available width. With more than
                        ' 7 buttons an extra per-index offset is added, and the total is shifted
                        ' slightly.
                        If _objFrm.Width < _objPanel.Width Then
                            If _velgumb > 7 Then
                                _iLeft = (((_objFrm.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width) + (10 * (i - 1)) - 30
                            Else
                                _iLeft = (((_objFrm.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width)
                            End If
                        Else
                            If _velgumb > 7 Then
                                _iLeft = (((_objPanel.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width) + (10 * (i - 1)) - 3
                            Else
                                _iLeft = (((_objPanel.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width)
                            End If
                        End If

                    Else
                        If _velgumb > 7 Then
                            _iLeft = (((_objFrm.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width) + (25 * (i - 1))
                        Else
                            _iLeft = (((_objFrm.Width - _velgumb * myButton.Width) / (_velgumb + 1)) * (i + 1)) + (i * myButton.Width)
                        End If
                    End If
                Else
                    ' A non-zero LEFT is used directly as a pixel offset. Unlike top, it is not
                    ' multiplied by _gnVelikostFonta.
                    _iLeft = _Dr_H(i)("LEFT")
                End If
                'doloci polje y
                If _objTabControl IsNot Nothing Then
                    If _Dr_H(i)("top") = 0 Then
                        _iTop = _objTabControl.Height + (myButton.Height) + 10
                    Else
                        _iTop = _Dr_H(i)("top")
                    End If
                Else
                    If _objPanel IsNot Nothing Then
                        _iTop = _Dr_H(i)("top")
                    Else
                        If _Dr_H(i)("top") = 0 Then
                            _iTop = _objFrm.Height - (myButton.Height) - 70
                        Else
                            _iTop = _Dr_H(i)("top")
                        End If
                    End If
                End If
                ' Negative values are clamped to 0 before they are scaled by _gnVelikostFonta.
                If _iTop < 0 Then _iTop = 0
                myButton.Location = New System.Drawing.Point(_iLeft, _iTop * _gnVelikostFonta)
                ' The three quick-till tables get taller buttons (45 units instead of 32) and a
                ' 12-point font. Two of these tables also lift their buttons 3 pixels. Button
                ' width is 107 scaled in every case.
                If _sTabela.ToString.ToUpper = "HITRABLAGAJNA_GP" Or _sTabela.ToString.ToUpper = "HITRABLAGAJNA_TPTOUCH" Or _sTabela.ToString.ToUpper = "HITRABLAGAJNA_VRSTICA" Then
                    If _sTabela.ToString.ToUpper = "HITRABLAGAJNA_VRSTICA" Then
                        myButton.Location = New System.Drawing.Point(_iLeft, _iTop * _gnVelikostFonta)
                    Else
                        myButton.Location = New System.Drawing.Point(_iLeft, _iTop * _gnVelikostFonta - 3)
                    End If
                    myButton.Size = New System.Drawing.Size(107 * _gnVelikostFonta, 45 * _gnVelikostFonta)
                    myButton.Font = (New Font("Arial", (12), FontStyle.Bold, GraphicsUnit.Point, CType(238, Byte)))
                Else
                    myButton.Size = New System.Drawing.Size(107 * _gnVelikostFonta, 32 * _gnVelikostFonta)
                End If

                ' _tBtns grows by one per row, so _tBtns(i) is the button just created.
                _tBtns.Add(myButton)
                If Not _objTabControl Is Nothing Then
                    ' A tab value other than empty or "0" is used as an index into the captured
                    ' pages. An index past the last page throws. The exception is logged, and the
                    ' remaining rows get no buttons.
                    If _Dr_H(i)("tab").ToString <> "" And _Dr_H(i)("tab").ToString <> "0" Then
                        _Tabs(_Dr_H(i)("tab")).Controls.Add(_tBtns(i))
                    Else
                        _Tabs(0).Controls.Add(_tBtns(i))
                    End If

                Else
                    If _objPanel IsNot Nothing Then
                        _objPanel.Controls.Add(_tBtns(i))
                    Else
                        _objFrm.Controls.Add(_tBtns(i))
                    End If
                End If
                ' Translation runs after placement, so the icon choice and the Cancel result
                ' depend on the untranslated database caption.
                myButton.Text = _Prevedi(myButton.Text)
            Next i
            ' The tab control is added to its container only after its pages are filled.
            If Not _objTabControl Is Nothing Then
                If _objPanel IsNot Nothing Then
                    _objPanel.Controls.Add(_objTabControl)
                Else
                    _objFrm.Controls.Add(_objTabControl)
                End If
            End If
        Catch myException As Exception
            ' Errors are logged and swallowed. Buttons added before the failure stay in place.
            _HisLog(myException.Message & "/" & myException.ToString, False)
        Finally
            _Dr_H = Nothing
            _tBtns = Nothing
            _Tabs = Nothing
            myButton = Nothing
            _Tabela_H.Clear()
            _Tabela_H.Dispose()
            _Tabela_H = Nothing
            _objFrm.ResumeLayout()
        End Try

    End Sub
    ''' <summary>
    ''' Builds one GroupBox whose heading comes from the row with TIP _sTipFr. Inside it goes one
    ''' RadioButton per row with TIP _sTip. The box is added to _objPanel if one is given, otherwise
    ''' to _objForma.
    ''' </summary>
    Sub _Nalozi_Option(ByVal _sTip As String, ByVal _sTabela As String, ByVal _objForma As Form, Optional ByVal _sTipFr As String = "", Optional ByRef _objPanel As Panel = Nothing)

        Dim _objOkvir As GroupBox
        Dim _opt As RadioButton
        Dim i, _Velopt, _iy, _ix, _ixMAX, _iTab As Integer
        Dim _Tabela_H As New DataTable
        Dim _Dr_H() As DataRow
        Dim _tOpt As New ArrayList
        Dim _iHeight As Integer

        Try
            'tukaj preberemo bazo

            Using _dba As New HDABase("D", 120)
                ' The first query uses _sTipFr, and only its first row is read, for the box
                ' caption and position. If it returns no rows, no box is built even when option
                ' rows exist.
                _dba._sSQL = "SELECT * FROM " & Trim(_sTabela) & " WHERE TIP='" & Replace(Trim(_sTipFr), "'", "''") & "' ORDER BY ZAPST"
                _dba._FillDataTable(_Tabela_H)
            End Using
            _Dr_H = _Tabela_H.Select
            _objOkvir = Nothing
            _opt = Nothing
            _ixMAX = 0
            If UBound(_Dr_H) >= 0 Then
                _objOkvir = New GroupBox
                ' A LEFT or top of 0 falls back to 50 or 13. Both values are then scaled by
                ' _gnVelikostFonta.
                If _Dr_H(0)("LEFT") = 0 Then
                    _ix = 50
                Else
                    _ix = _Dr_H(0)("LEFT")
                End If
                If _Dr_H(0)("top") = 0 Then
                    _iy = 13
                Else
                    _iy = _Dr_H(0)("top")
                End If
                _objOkvir.Location = New System.Drawing.Point(_ix * _gnVelikostFonta, _iy * _gnVelikostFonta)
                _objOkvir.Font = (New Font("Arial", (9), FontStyle.Bold, GraphicsUnit.Point, CType(238, Byte)))
                _objOkvir.Name = "GroupBox"
                If _objPanel IsNot Nothing Then
                    ' The box takes the next tab index after the container's current controls.
                    _objOkvir.TabIndex = _objPanel.Controls.Count + 1
                Else
                    _objOkvir.TabIndex = _objForma.Controls.Count + 1
                End If

                _objOkvir.TabStop = False
                _objOkvir.Text = _Prevedi(_Dr_H(0)("oPIS").ToString)

                ' The same table is cleared and refilled by the second query, this time for _sTip.
                _Dr_H = Nothing
                _Tabela_H.Clear()

                'tukaj preberemo bazo
                Using _dba As New HDABase("D", 120)
                    _dba._sSQL = "SELECT * FROM " & Trim(_sTabela) & " WHERE TIP='" & Replace(Trim(_sTip), "'", "''") & "' ORDER BY ZAPST"
                    _dba._FillDataTable(_Tabela_H)
                End Using
                _Dr_H = _Tabela_H.Select

                _Velopt = 0
                _iTab = 0
                _iy = 0
                _ix = 22

                For i = 0 To UBound(_Dr_H)

                    _opt = New RadioButton
                    _opt.AutoSize = True
                    _opt.Text = _Prevedi(_Dr_H(i)("oPIS").ToString)
                    ' Any non-empty defaultvrednost marks the option as checked.
                    If _Dr_H(i)("defaultvrednost").ToString <> "" Then
                        _opt.Checked = True
                    Else
                        _opt.Checked = False
                    End If
                    'doloci x
                    If (_Dr_H(i)("top").ToString = "" OrElse _Dr_H(i)("top") = 0) Then
                        _iy = 20 * _Velopt + 15
                        _ix = 22
                        _iHeight = _iHeight + 25
                    Else
                        _iy = ((_Dr_H(i)("top") - 1) * 20) + 15
                        If _Dr_H(i)("left").ToString <> "" AndAlso _Dr_H(i)("left") <> 0 Then
                            _ix = _Dr_H(i)("left")
                        Else
                            _ix = 22
                        End If
                        ' Caption width is estimated at 8.25 per character, and _ixMAX tracks the
                        ' widest right edge. For example, x 22 with a 10-character caption gives
                        ' 104.5, which is stored as an integer.
                        If _ixMAX < _ix + _opt.Text.Length * 8.25 Then _ixMAX = _ix + _opt.Text.Length * 8.25
                    End If
                    _opt.Location = New System.Drawing.Point(_ix * _gnVelikostFonta, _iy * _gnVelikostFonta)
                    ' Each option's Name is the upper-cased TIP, so all options from one call
                    ' share a name. The Tag joins the upper-cased formula and DATAFIELD with a
                    ' colon, so "abc" and "Xyz" give "ABC:Xyz".
                    _opt.Name = _Dr_H(i)("TIP").ToString.ToUpper
                    _opt.Size = New System.Drawing.Size(90, 17)
                    _opt.Tag = _Dr_H(i)("formula").ToString.ToUpper + ":" + _Dr_H(i)("DATAFIELD").ToString
                    _opt.TabIndex = _iTab + 1
                    _opt.TabStop = True
                    _opt.UseVisualStyleBackColor = True
                    If _ixMAX < _ix + _opt.Text.Length * 8.25 Then _ixMAX = _ix + _opt.Text.Length * 8.25
                    _tOpt.Add(_opt)
                    ' _Velopt counts the options added so far, so _tOpt(_Velopt) is the option
                    ' just created.
                    _objOkvir.Controls.Add(_tOpt(_Velopt))
                    _Velopt += 1
                    _iTab += 1
                Next i
                ' Height padding: fewer than 3 options add 10, exactly 3 add 11, and more than 8
                ' subtract the option count. Before scaling, 2 stacked options give 50 + 10 = 60,
                ' and 10 stacked options give 250 − 10 = 240.
                If _Velopt < 3 Then
                    _iHeight = _iHeight + 10

                ElseIf _Velopt < 4 Then
                    _iHeight = _iHeight + 11

                End If
                If _Velopt > 8 Then _iHeight = _iHeight - _Velopt
                _objOkvir.Height = _iHeight * _gnVelikostFonta

                ' The box is made at least as wide as the estimated width of its own caption.
                If _ixMAX < _objOkvir.Text.Length * 8.25 Then _ixMAX = _objOkvir.Text.Length * 8.25
                _objOkvir.Width = _ixMAX * _gnVelikostFonta
                If _objPanel IsNot Nothing Then
                    _objPanel.Controls.Add(_objOkvir)
                Else
                    _objForma.Controls.Add(_objOkvir)
                End If
            End If
        Catch myException As Exception
            ' Errors are logged and swallowed. A box not yet added to its container is dropped.
            _HisLog(myException.Message & "/" & myException.ToString, False)
        Finally
            _Dr_H = Nothing
            _objOkvir = Nothing
            _opt = Nothing
            _Tabela_H.Clear()
            _Tabela_H.Dispose()
            _Tabela_H = Nothing


        End Try
    End Sub

End Module
