' Partial form logic for RTF editing, per-item extra names and a password-gated cloud customer
' record. Each RTF button pair does the same work, one on the control named "RichTextBox" and one
' on "RichTextBox2", found by name with Controls.Find. Paste-style edits put RTF on the clipboard,
' focus the editor and send Ctrl+V, so they overwrite what the clipboard held and depend on that
' control keeping focus. Dialog results come back through the child form's Tag, and field values
' move through _VAR, which is given a value to write and Nothing to read. Database writes build
' SQL text with each user value passed through _VrniSQLNiz and run it through HDABase.
Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compared case-sensitively against "BLAGO_4000" and upper-cased against "BLAGO" and
    ''' "BLAGO_GR" in the extra-name handlers, alongside _sSifrant.
    ''' </summary>
    Public _sTabeladic As String


    ''' <summary>
    ''' When the selection holds a whole table (both \cellx and \row present), it is edited in
    ''' SplosnaRTFTabelaOblika and written back only if that dialog leaves Tag = "SHRANI". Otherwise
    ''' a new table from _VrniTabelo is pasted at the caret, and an empty result means nothing is
    ''' inserted.
    ''' </summary>
    Private Sub _objSirinaStolpca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objSirinaStolpca.Click
        Dim vControl() As Control = Me.Controls.Find("RichTextBox", True)
        If vControl.Length > 0 Then
            ' Both markers must be present: \cellx for cell boundaries and \row for a row end, so
            ' a selection of plain text or part of a row falls through to table insertion.
            If CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf.Contains("\cellx") = True And CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf.Contains("\row") = True Then
                Dim rForma As New SplosnaRTFTabelaOblika
                rForma._sOznaceno = CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf
                ' Tag is cleared first so closing the dialog any other way than saving leaves it
                ' unequal to "SHRANI" and the selection is untouched.
                rForma.Tag = ""
                rForma.ShowDialog()
                If rForma.Tag = "SHRANI" Then
                    CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf = rForma._sOznaceno
                End If
                rForma.Close()
                rForma.Dispose()
                rForma = Nothing
                CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
            Else
                ' Pasting through the clipboard instead of setting SelectedRtf goes through the
                ' control's own paste handling at the caret; Focus must come first or SendKeys
                ' would deliver Ctrl+V to whichever control is active.
                Dim sVrniTabelo As String = _VrniTabelo()
                If sVrniTabelo <> "" Then
                    CType(vControl(0), System.Windows.Forms.RichTextBox).Focus()
                    System.Windows.Forms.Clipboard.Clear()
                    System.Windows.Forms.Clipboard.SetText(sVrniTabelo, TextDataFormat.Rtf)
                    SendKeys.Send("^V")
                    CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same table edit or insert as the handler above, applied to RichTextBox2.
    ''' </summary>
    Private Sub _objSirinaStolpca_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objSirinaStolpca_2.Click
        Dim vControl() As Control = Me.Controls.Find("RichTextBox2", True)
        If vControl.Length > 0 Then
            If CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf.Contains("\cellx") = True And CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf.Contains("\row") = True Then
                Dim rForma As New SplosnaRTFTabelaOblika
                rForma._sOznaceno = CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf
                rForma.Tag = ""
                rForma.ShowDialog()
                If rForma.Tag = "SHRANI" Then
                    CType(vControl(0), System.Windows.Forms.RichTextBox).SelectedRtf = rForma._sOznaceno
                End If
                rForma.Close()
                rForma.Dispose()
                rForma = Nothing
                CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
            Else

                Dim sVrniTabelo As String = _VrniTabelo()
                If sVrniTabelo <> "" Then
                    CType(vControl(0), System.Windows.Forms.RichTextBox).Focus()
                    System.Windows.Forms.Clipboard.Clear()
                    System.Windows.Forms.Clipboard.SetText(sVrniTabelo, TextDataFormat.Rtf)
                    SendKeys.Send("^V")
                    CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inserts one bulleted paragraph into RichTextBox2 by pasting a fixed RTF fragment: a
    ''' Symbol-font bullet, a tab, then "_" as a placeholder in Arial.
    ''' </summary>
    Private Sub _objBullets_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objBullets_2.Click
        Dim vControl() As Control = Me.Controls.Find("RichTextBox2", True)
        If vControl.Length > 0 Then
            ' The fragment sets a hanging indent (first line -360 twips, left 720, tab stop 720),
            ' so text wrapping past the first line aligns after the bullet.
            Dim sVrniBullets As String = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset2 Symbol;}{\f1\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\uc1\pard\ltrpar\fi-360\li720\tx720\lang1060\f0\fs18\'b7\tab\f1\fs18 _}"
            If sVrniBullets <> "" Then
                CType(vControl(0), System.Windows.Forms.RichTextBox).Focus()
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(sVrniBullets, TextDataFormat.Rtf)
                SendKeys.Send("^V")
                CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same bullet insertion as _objBullets_2_Click, for the control named "RichTextBox".
    ''' </summary>
    Private Sub _objBullets_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objBullets.Click
        Dim vControl() As Control = Me.Controls.Find("RichTextBox", True)
        If vControl.Length > 0 Then
            Dim sVrniBullets As String = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset2 Symbol;}{\f1\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\uc1\pard\ltrpar\fi-360\li720\tx720\lang1060\f0\fs18\'b7\tab\f1\fs18 _}"
            If sVrniBullets <> "" Then
                CType(vControl(0), System.Windows.Forms.RichTextBox).Focus()
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(sVrniBullets, TextDataFormat.Rtf)
                SendKeys.Send("^V")
                CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the whole document of RichTextBox in a larger SplosnaRTF editor built from the RTFDIC
    ''' definitions and copies it back only on save. Without the control, an error message is shown
    ''' instead.
    ''' </summary>
    Private Sub _objZoom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objZoom.Click
        Dim vControl() As Control = Me.Controls.Find("RichTextBox", True)
        If vControl.Length > 0 Then
            Dim rForma As New SplosnaRTF
            rForma.Tag = ""
            ' The form is assembled in this order: form settings, then text fields into the upper
            ' panel, then buttons into the lower panel, then _Preusmeritve. The KONEC field is
            ' filled only after that, so the field exists when the RTF is written.
            rForma._sTabelaDic = "RTFDIC"
            rForma._Azuriraj_SAMOForma("Z_Forma")
            _Nalozi_HiText("Z_HiText", "RTFDIC", rForma, False, Nothing, rForma._objPanelZgornji, Nothing)
            _Nalozi_Command("Z_Button", "RTFDIC", rForma, Nothing, rForma._objPanelSpodnji)
            rForma._Preusmeritve()
            _VAR("KONEC", rForma, CType(vControl(0), System.Windows.Forms.RichTextBox).Rtf)
            rForma.ShowDialog()
            ' Upper-casing the Tag accepts any casing of "SHRANI". Any other Tag, including the
            ' empty one set above, discards the edits.
            If rForma.Tag.ToString.ToUpper = "SHRANI" Then
                CType(vControl(0), System.Windows.Forms.RichTextBox).Rtf = _VAR("KONEC", rForma, Nothing)
            End If
            rForma.Dispose()
            rForma.Close()
            rForma = Nothing
            CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
        Else
            _MojMsg("NA TEJ FORMI NI RTF KONTROLE!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        End If
    End Sub
    ''' <summary>
    ''' Same zoom editor as _objZoom_Click, reading from and writing back to RichTextBox2.
    ''' </summary>
    Private Sub _objZoom_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objZoom_2.Click


        Dim vControl() As Control = Me.Controls.Find("RichTextBox2", True)
        If vControl.Length > 0 Then
            Dim rForma As New SplosnaRTF
            rForma.Tag = ""
            rForma._sTabelaDic = "RTFDIC"
            rForma._Azuriraj_SAMOForma("Z_Forma")
            _Nalozi_HiText("Z_HiText", "RTFDIC", rForma, False, Nothing, rForma._objPanelZgornji, Nothing)
            _Nalozi_Command("Z_Button", "RTFDIC", rForma, Nothing, rForma._objPanelSpodnji)
            rForma._Preusmeritve()
            _VAR("KONEC", rForma, CType(vControl(0), System.Windows.Forms.RichTextBox).Rtf)
            rForma.ShowDialog()
            If rForma.Tag.ToString.ToUpper = "SHRANI" Then
                CType(vControl(0), System.Windows.Forms.RichTextBox).Rtf = _VAR("KONEC", rForma, Nothing)
            End If
            rForma.Dispose()
            rForma.Close()
            rForma = Nothing
            CType(vControl(0), System.Windows.Forms.RichTextBox).Refresh()
        Else
            _MojMsg("NA TEJ FORMI NI RTF KONTROLE!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Shows a dialog for creating, updating or deleting the NADGRADI row keyed by SIFRA and
    ''' TIP_BAZE. Each change needs a code typed into GESLO that matches one derived from the
    ''' current date and time.
    ''' </summary>
    Private Sub _Nalozi_StrankoVOblak(ByVal _sSifra As String)
        Dim rForma As New Splosna
        ' Hours use "hh", the 12-hour clock, so 09:47 and 21:47 yield the same time string.
        Dim sDatum As String = Format(Now, "dd.MM.yy")
        Dim sURA As String = Format(Now, "hh:mm")
        ' Worked example at date 05.03.24 and time 09:47: "H" plus first date digit "0" gives
        ' "H0". The second date digit 5 shifts to "%", minute tens 4 shifts to "$", minute ones
        ' "7" is kept and "n" is appended, giving "H0%$7n".
        Dim sZaklGeslo As String = "H" & SplosneFinP._Left(sDatum, 1)

        sZaklGeslo = sZaklGeslo & _VrniShift(CChar(sDatum.Substring(1, 1)))
        sZaklGeslo = sZaklGeslo & _VrniShift(CChar(sURA.Substring(3, 1)))
        sZaklGeslo = sZaklGeslo & sURA.Substring(4, 1)
        sZaklGeslo = sZaklGeslo & "n"

        rForma.Tag = ""
        rForma._sTabelaDic = "CENIK_TEHTNICA"
        rForma._Azuriraj_SAMOForma("P_Forma_Oblak")
        _Nalozi_HiText("P_HiText_Oblak", "CENIK_TEHTNICA", rForma, _
        False, Nothing, rForma._objPanelZgornji, Nothing)
        _Nalozi_Command("P_Button_Oblak", "CENIK_TEHTNICA", rForma, Nothing, rForma._objPanelSpodnji)
        rForma._Preusmeritve()
        ' The help text of the GESLO field gets the same date and time the code was built from.
        ' The expected code is also kept in that control's Tag, and its input is masked with "*".
        _VrniHitext("GESLO", rForma, "HiText")._Pomoc &= ": " & sDatum & " " & sURA
        _VrniHitext("GESLO", rForma, "HiText")._uTextBox.PasswordChar = "*"
        _VrniHitext("GESLO", rForma, "HiText").Tag = sZaklGeslo
        ' The caller's code seeds SIFRA, and later statements read SIFRA back from the form, so
        ' the user can change which record is affected.
        _VAR("SIFRA", rForma, _sSifra)
        rForma.ShowDialog()

        ' Removing "&" lets a button caption with a mnemonic such as "&Prenesi" still match.
        ' Cancelling or any other Tag skips all database work.
        If Replace(rForma.Tag.ToString.ToUpper, "&", "") = "PRENESI" Then
            ' The code is taken at dialog creation time, not at submit, so a dialog left open past
            ' the minute still expects the earlier code.
            If sZaklGeslo = _VAR("GESLO", rForma, Nothing) Then
                Dim sDatumAktivna As String = _VAR("DATUM_AKTIVNA", rForma, Nothing)
                Dim sDatumAktivnaSQL As String
                ' The literal null is inserted unquoted; a date from _PretvoriV_SQLDatum is also
                ' inserted unquoted, so it has to be a complete SQL date expression.
                If sDatumAktivna = "" Then
                    sDatumAktivnaSQL = "null"
                Else
                    sDatumAktivnaSQL = _PretvoriV_SQLDatum(_VAR("DATUM_AKTIVNA", rForma, Nothing), False)
                End If

                ' Checks for an existing row with the same SIFRA and TIP_BAZE, then updates it or
                ' inserts a new one.
                Dim dt As New DataTable
                Using da As New HDABase("O", 120)
                    da._sSQl = "SELECT * FROM NADGRADI WHERE SIFRA='" & _VrniSQLNiz(_VAR("SIFRA", rForma, Nothing)) & "' AND TIP_BAZE='" & _VrniSQLNiz(_VAR("TIP_BAZE", rForma, Nothing)) & "'"
                    da._FillDataTable(dt)
                End Using

                Dim i As Integer = 0
                If dt.Rows.Count > 0 Then
                    Using db As New HDABase("O", 120)
                        db._sSQl = "UPDATE NADGRADI SET UPORABNIK='" & _VrniSQLNiz(_VAR("UPORABNIK", rForma, Nothing)) & "', SPOROCILO='" & _VrniSQLNiz(_VAR("SPOROCILO", rForma, Nothing)) & "', DATUM_AKTIVNA=" & sDatumAktivnaSQL & _
                                    " WHERE SIFRA='" & _VrniSQLNiz(_VAR("SIFRA", rForma, Nothing)) & "' AND TIP_BAZE='" & _VrniSQLNiz(_VAR("TIP_BAZE", rForma, Nothing)) & "'"
                        ' The integer returned by _ExecuteStoredProcedure is shown to the user as
                        ' the save result.
                        i = db._ExecuteStoredProcedure
                    End Using
                Else
                    Using db As New HDABase("O", 120)

                        ' INSERT without a column list relies on NADGRADI's column order: five
                        ' supplied values followed by five nulls, ten columns in all.
                        db._sSQl = "INSERT INTO NADGRADI VALUES('" & _VrniSQLNiz(_VAR("SIFRA", rForma, Nothing)) & "','" & _VrniSQLNiz(_VAR("TIP_BAZE", rForma, Nothing)) & "','" & _VrniSQLNiz(_VAR("UPORABNIK", rForma, Nothing)) & "', '" & _
                        _VrniSQLNiz(_VAR("SPOROCILO", rForma, Nothing)) & "', " & sDatumAktivnaSQL & ",null,null,null,null,null) "

                        i = db._ExecuteStoredProcedure()
                    End Using
                End If
                dt.Dispose()
                dt = Nothing

                _MojMsg("SHRANIL SEM: " & i, "OPOZORILO", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
            Else
                _MojMsg("VERIFIKACIJA NI USPELA!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
            End If

        ElseIf Replace(rForma.Tag.ToString.ToUpper, "&", "") = "BRIŠI" Then
            ' Deletion uses the same code check as saving and removes every row matching SIFRA and
            ' TIP_BAZE.
            If sZaklGeslo = _VAR("GESLO", rForma, Nothing) Then
                Dim iBrisano As Integer
                Using db As New HDABase("O", 120)
                    db._sSQl = "DELETE FROM NADGRADI WHERE SIFRA='" & _VrniSQLNiz(_VAR("SIFRA", rForma, Nothing)) & "' AND TIP_BAZE='" & _VrniSQLNiz(_VAR("TIP_BAZE", rForma, Nothing)) & "'"
                    iBrisano = db._ExecuteStoredProcedure
                End Using
                _MojMsg("POBRISAL ZAPISOV: " & iBrisano, "OPOZORILO", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
            Else
                _MojMsg("VERIFIKACIJA NI USPELA!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
            End If

        End If
        ' Runs on every exit path, including cancel and failed verification.
        rForma.Dispose()
        rForma = Nothing

    End Sub

    ''' <summary>
    ''' Maps a digit to the symbol on the same key of a Slovenian-style keyboard row when Shift is
    ''' held (for example "2" to a double quote, "7" to "/", "0" to "="). Any non-digit falls
    ''' through and returns the default Char value.
    ''' </summary>
    Private Function _VrniShift(ByVal _sStevilka As Char) As Char
        Dim sVrni As Char = Nothing
        Select Case _sStevilka
            Case "1"c
                sVrni = "!"c
            Case "2"c
                sVrni = Chr(34)
            Case "3"c
                sVrni = "#"c
            Case "4"c
                sVrni = "$"c
            Case "5"c
                sVrni = "%"c
            Case "6"c
                sVrni = "&"c
            Case "7"c
                sVrni = "/"c
            Case "8"c
                sVrni = "("c
            Case "9"c
                sVrni = ")"c
            Case "0"c
                sVrni = "="c
        End Select
        Return sVrni
    End Function
   

    ''' <summary>
    ''' Saves the extra name of an item for the current type: the old BLAGNAZ row for SIFRABLAGA and
    ''' Y_TIP is deleted first, then a new one is inserted. Only item code lists run this.
    ''' </summary>
    Private Sub _objShraniDodatniNaziv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objShraniDodatniNaziv.Click
        If UCase(_sSifrant) = "BLAGO" Or UCase(_sSifrant) = "BLAGO_GP" Or UCase(_sSifrant) = "BLAGO_GR" Or _sTabeladic = "BLAGO_4000" Or UCase(_sSifrant) = "BLAGO_ENOST" Then
            Using db As New HDABase("P", 120)
                db._sSQl = "delete from blagnaz where sifrablaga='" & _VrniSQLNiz(_VAR("SIFRABLAGA", Me, Nothing)) & "' and tip='" & _VrniSQLNiz(_VAR("Y_TIP", Me, Nothing)) & "'"
                db._ExecuteStoredProcedure()
            End Using

            ' An empty Y_NAZIV stops after the delete, so saving a blank name removes it.
            If _VAR("Y_NAZIV", Me, Nothing) <> "" Then
                ' When the global RTB_DGV_STOLPEC flag is on, for BLAGO, BLAGO_GR or BLAGO_ENOST,
                ' the name column gets the full RTF of RichTextBox instead of the plain Y_NAZIV
                ' text. Y_NAZIV must still be non-empty to get here.
                If (_sTabeladic.ToUpper = "BLAGO" Or UCase(_sSifrant) = "BLAGO_ENOST" Or _sTabeladic.ToUpper = "BLAGO_GR") And _VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False) Then
                    Dim vControl() As Control = Me.Controls.Find("RichTextBox", True)
                    Using db As New HDABase("P", 120)
                        ' Positional VALUES: code, type, name, unit, title name, variant, in the
                        ' table's column order.
                        db._sSQl = "INSERT INTO BLAGNAZ VALUES('" & _VrniSQLNiz(_VAR("SIFRABLAGA", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_TIP", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(CType(vControl(0), System.Windows.Forms.RichTextBox).Rtf.ToString) & "','" _
                        & _VrniSQLNiz(_VAR("Y_MERSKAENOT", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_NASLOVNAZ", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_VARIANTAS", Me, Nothing)) & "')"
                        db._ExecuteStoredProcedure()
                    End Using
                Else
                    Using db As New HDABase("P", 120)
                        db._sSQl = "INSERT INTO BLAGNAZ VALUES('" & _VrniSQLNiz(_VAR("SIFRABLAGA", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_TIP", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_NAZIV", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_MERSKAENOT", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_NASLOVNAZ", Me, Nothing)) & "','" _
                        & _VrniSQLNiz(_VAR("Y_VARIANTAS", Me, Nothing)) & "')"
                        db._ExecuteStoredProcedure()
                    End Using
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Deletes the extra name for the current SIFRABLAGA and Y_TIP, then clears the Y_ fields so
    ''' the form no longer shows the removed entry.
    ''' </summary>
    Private Sub _objBrisiDodatniNaziv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objBrisiDodatniNaziv.Click
        If UCase(_sSifrant) = "BLAGO" Or UCase(_sSifrant) = "BLAGO_GP" Or UCase(_sSifrant) = "BLAGO_GR" Or _sTabeladic = "BLAGO_4000" Or UCase(_sSifrant) = "BLAGO_ENOST" Then
            Using db As New HDABase("P", 120)
                db._sSQl = "delete from blagnaz where sifrablaga='" & _VrniSQLNiz(_VAR("SIFRABLAGA", Me, Nothing)) & "' and tip='" & _VrniSQLNiz(_VAR("Y_TIP", Me, Nothing)) & "'"
                db._ExecuteStoredProcedure()
            End Using
            _VAR("Y_TIP", Me, "")
            _VAR("Y_NAZIV", Me, "")
            _VAR("Y_MERSKAENOT", Me, "")
            _VAR("Y_NASLOVNAZ", Me, "")
            _VAR("Y_VARIANTAS", Me, "")
        End If
    End Sub

    ''' <summary>
    ''' Makes Enter and arrow keys move between fields in a combo box. It has no Handles clause, so
    ''' it runs only for combos attached to it with AddHandler.
    ''' </summary>
    Public Sub _MojCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim MojCombo As ComboBox = CType(sender, ComboBox)
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyCode = Keys.Up And MojCombo.DroppedDown = False Then
            e.Handled = True
            SendKeys.Send("+{TAB}")
        ElseIf e.KeyCode = Keys.Down And MojCombo.DroppedDown = False Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyCode = Keys.F3 Then
            e.Handled = True
            SendKeys.Send("{F4}")
        End If
    End Sub

End Class
