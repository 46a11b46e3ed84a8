Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saving runs as a chain of stages inside one Try. Validations come first and return early
    ''' with a message and focus on the offending field. Then an INSERT runs when the key's label
    ''' reads NOV, or an UPDATE when it reads STAR. Writes to side tables follow, chosen by
    ''' _sSifrant and _sTabeladic. Finally the form is either prepared for the next record or hidden
    ''' so _sVrednost can be read. Every Exit Sub still passes through Finally, which reports a save
    ''' that did not run when i is still 0.
    ''' </summary>
    Private Sub _GumbShrani_Click(sender As System.Object, e As System.EventArgs) Handles _GumbShrani.Click

        Dim j As Integer ' --> uporablja se kot index polja
        Dim tmpHT As HiText
        ' sSQL collects one of two lists. For an INSERT it is the comma-separated VALUES list, one
        ' entry per table column in column order. For an UPDATE it is the comma-separated
        ' "field=value" SET list.
        Dim sSQL As String '          --> gradi INSERT ali UPDATE stavek
        ' i receives the result of the main INSERT or UPDATE call and keeps its default of 0 until
        ' then. Both the Catch and the Finally block branch on it, so it decides which message the
        ' user sees.
        Dim i As Integer
        Dim hisHTL As HiText
        Dim aKontrole() As Control
        Dim sField As String
        Dim sTip As String
        Dim typTYPE As Type
        Dim sVrednost As String
        Dim drBrez As DataRow
        Dim aDRs() As DataRow
        Dim cVrednostB As String
        Dim sGeslo As String
        Dim dt As New DataTable
        Dim bInsert As Boolean = False
        Dim bUdeleba As Boolean = False
        Dim bBLT As Boolean = False
        Dim bCENIKE As Boolean = False
        Dim bCENIKF As Boolean = False
        ' sPROVIDER applies only to the main INSERT and UPDATE of the record. It turns to "C" for
        ' STRANKE when GPSTRANKEIP is set, while the lookups and side-table writes keep using "P".
        Dim sPROVIDER As String = "P"
        Dim sCaption As String = ""
        Dim bslikaje As Boolean = False

        Dim ComboB As ComboBox

        Dim zaporedjepre As String

        Dim bIma As Boolean
        Dim dVrednost As Decimal
        Dim aSQLfld() As Control
        Dim objRich As RichTextBox
        Dim decCenaUre As Decimal
        Dim objCombodt As DataTable
        Dim decCenaUreB As Decimal
        Dim bOK As Boolean
        Dim arlInsertB As ArrayList
        Dim moinsb As INSERTTabele._MojInsObj
        Dim sSQLL() As String
        Dim arlInsert As ArrayList
        Dim moinsoOst2 As INSERTTabele._MojInsObj
        Dim drN As DataRow
        Dim drO As DataRow
        Dim nStran As Integer
        ' znesek_obro_pr holds the sum of the existing instalment rows, and dydpv_razlika holds
        ' the gap to the invoice amount. dydpv_razlika starts at 0, so when no branch sets it no
        ' instalment is added.
        Dim znesek_obro_pr As Decimal
        Dim dydpv_razlika As Decimal
        Try
            ' Tag stays "Shrani" on every path except the final hide for returning a value, where
            ' it is cleared before Hide.
            Me.Tag = "Shrani"

            ' In BLAGO a KODA key is swapped for SIFRABLAGA, so the lookups, the duplicate check
            ' and the UPDATE WHERE clause all use the item code. sCaption remembers the swap, so
            ' the end of the method can switch back to the KODA field before hiding.
            If _sVrniKey = "KODA" And _sSifrant = "BLAGO" Then
                tmpHT = mDic._VrniHitext("SIFRABLAGA", Me, "HiText")
                _sVrniKey = "SIFRABLAGA"
                sCaption = "KODA"
            Else
                tmpHT = mDic._VrniHitext(_sVrniKey, Me, "HiText")
            End If
            ' _bVrni is set before any validation, so it is already True even when a check below
            ' returns early.
            _bVrni = True

            ' _sVrednost holds the key's current text for the rest of the method. The
            ' code-numbering steps for customers and service records may overwrite it with a
            ' generated code.
            _sVrednost = tmpHT._Vsebina
            ' An empty key stops the save before any database access.
            If _sVrednost = "" Then
                mDic._MojMsg(Prevodi._Prevedi("Šifra je obvezen podatke!"), "Opozorilo!", _
                     MessageBoxButtons.OK, MessageBoxIcon.Error, _
                     MessageBoxDefaultButton.Button1, "", "")
                tmpHT.Focus()
                Exit Sub
            End If

            ' ETDRPV numbers that are 13 characters long with N, Z or D in the fifth position are
            ' refused. For example, "ABCDN12345678" has "N" there and cannot be saved. Shorter
            ' numbers are never checked, and the next-number query near the end skips those
            ' letters and B as well.
            If _sTabeladic.ToUpper = "ETDRPV" Then
                'preveri če se šifra ne sme spremeniti!
                If Len(_sVrednost) = 13 Then
                    If Mid(_sVrednost, 5, 1) = "N" Or Mid(_sVrednost, 5, 1) = "Z" Or Mid(_sVrednost, 5, 1) = "D" Then
                        mDic._MojMsg(Prevodi._Prevedi("Postavke ne moreš popravljati!"), "Opozorilo!", _
                             MessageBoxButtons.OK, MessageBoxIcon.Error, _
                             MessageBoxDefaultButton.Button1, "", "")
                        tmpHT.Focus()
                        Exit Sub
                    End If
                End If

            End If

            ' bBLT turns on the extra NETO, GRUPA, POREKLO and TARIFNAST checks inside the
            ' validation loop below.
            bBLT = CBool(AppVars._VARGLOB("TEHIMPEX", "L", Nothing, False))

            bUdeleba = CBool(AppVars._VARGLOB("BRUMAT", "L", Nothing, False))

            ' For STRANKE, a non-empty GPSTRANKEIP redirects the main write: AppVars._gsCilj is
            ' set to that value and sPROVIDER becomes "C". _gsCilj is a shared global and is not
            ' restored in this method, so it keeps this value after the save.
            If UCase(_sSifrant) = "STRANKE" Then
                If AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                    AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                    sPROVIDER = "C"
                End If
            End If

            'preveri zahtevana polja da ne pustimo izhod dokler nimajo vrednosti 
            aKontrole = Me.Controls.Find("HiText", True)
            ' Controls.Find matches on the Name property and searches all nested containers, so
            ' only controls named "HiText" take part. Each found control is assigned to a HiText
            ' variable, so every control with that name has to be a HiText.
            If aKontrole.GetLength(0) > 0 Then

                ' Checks run in control-collection order and stop at the first failure. The field
                ' that gets focus is therefore the first failing one in that order, not
                ' necessarily the first on screen.
                For j = 0 To aKontrole.Length - 1
                    hisHTL = aKontrole(j)
                    ' A mandatory field fails when its trimmed content is empty, so a field
                    ' holding only spaces counts as empty.
                    If hisHTL._bObvezno = True And Trim(hisHTL._Vsebina) = "" Then
                        mDic._MojMsg(Prevodi._Prevedi("Polje ") & Replace(hisHTL._Opis, ":", "") & Prevodi._Prevedi(" mora imeti vrednost!"), "Opozorilo!", _
                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                         MessageBoxDefaultButton.Button1, Replace(hisHTL._Opis, ":", ""), "")
                        hisHTL.Focus()
                        Exit Sub
                    End If
                    ' A mandatory right-aligned VALUTA field in STRANKE must also differ from
                    ' zero. "0" passes the emptiness test above but is stopped here.
                    If hisHTL._bObvezno = True And hisHTL._Poravnava = HiText.Poravnave.Right And hisHTL._sDataField.ToUpper = "VALUTA" And _sSifrant = "STRANKE" Then
                        If hisHTL._Vsebina = 0 Then
                            mDic._MojMsg(Prevodi._Prevedi("Polje ") & Replace(hisHTL._Opis, ":", "") & Prevodi._Prevedi(" mora imeti vrednost RAZLIČNO od nič!"), "Opozorilo!", _
                             MessageBoxButtons.OK, MessageBoxIcon.Error, _
                             MessageBoxDefaultButton.Button1, Replace(hisHTL._Opis, ":", ""), "")
                            hisHTL.Focus()
                            Exit Sub

                        End If
                    End If
                    ' With bBLT, NETO must be non-zero when the form's GRUPA is B, BA or BW. Any
                    ' other group lets a zero NETO through.
                    If bBLT = True Then
                        If hisHTL._sDataField.ToUpper = "NETO" Then
                            If mDic._VAR("GRUPA", Me) = "B" Or mDic._VAR("GRUPA", Me) = "BA" Or mDic._VAR("GRUPA", Me) = "BW" Then
                                If hisHTL._Vsebina = 0 Then
                                    mDic._MojMsg(Prevodi._Prevedi("Polje ") & Replace(hisHTL._Opis, ":", "") & Prevodi._Prevedi(" mora imeti vrednost!"), "Opozorilo!", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                     MessageBoxDefaultButton.Button1, Replace(hisHTL._Opis, ":", ""), "")
                                    hisHTL.Focus()
                                    Exit Sub
                                End If
                            End If
                        Else
                            ' This branch covers every field other than NETO. Under bBLT, an empty
                            ' GRUPA, POREKLO or TARIFNAST therefore blocks a BLAGO save even when
                            ' the field is not marked mandatory.
                            If (hisHTL._sDataField.ToUpper = "GRUPA" Or hisHTL._sDataField.ToUpper = "POREKLO" Or hisHTL._sDataField.ToUpper = "TARIFNAST") And hisHTL._Vsebina = "" And _sSifrant = "BLAGO" Then
                                mDic._MojMsg(Prevodi._Prevedi("Polje ") & Replace(hisHTL._Opis, ":", "") & Prevodi._Prevedi(" mora imeti vrednost!"), "Opozorilo!", _
                                 MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                 MessageBoxDefaultButton.Button1, Replace(hisHTL._Opis, ":", ""), "")
                                hisHTL.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                Next j
            End If


            ' GRUPEB records need the GESLOGRUPEB password when that setting is non-empty. Both
            ' sides are upper-cased, so the comparison ignores letter case, and a wrong password
            ' returns without writing.
            If UCase(_sSifrant) = "GRUPEB" Then
                If AppVars._VARGLOB("GESLOGRUPEB", "S", Nothing, False).ToString.ToUpper <> "" Then
                    sGeslo = mDic._MojInputBox(Prevodi._Prevedi("Vpiši geslo za popravljanje, doajanje grup artiklov!"), "Vnos gesla", "", "", True, "", "", "", "", "")
                    If sGeslo.ToUpper <> AppVars._VARGLOB("GESLOGRUPEB", "S", Nothing, False).ToUpper Then
                        mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                         MessageBoxDefaultButton.Button1, "", "")
                        tmpHT.Focus()
                        Exit Sub
                    End If
                End If


            End If

            If UCase(_sSifrant) = "STRANKE" Then

                ' The taxpayer warning is shown only when _bJeFocusZavezanec is False. It is
                ' informational and does not stop the save. The flag is set back to False
                ' afterwards, so the next save checks again.
                If _bJeFocusZavezanec = False Then

                    ' The warning fires for a tax number without a ZAVEZANEC mark. A mark without
                    ' a tax number is not reported.
                    If mDic._VAR("ZAVEZANEC", Me) = "" And mDic._VAR("DAVCNAST", Me) <> "" Then
                        mDic._MojMsg(Prevodi._Prevedi("Preveri oznako zavezanca! Polje zavezanec je prazno!"), "Opozorilo", _
                             System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, _
                             System.Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                    End If
                    _bJeFocusZavezanec = False

                End If




                ' For an existing customer, the password checks compare the form against the row
                ' as stored. They only trigger on an actual change, and only when GESLOSTRANK is
                ' set.
                If UCase(tmpHT._ulblOpisSifre.Text) <> "NOV" Then

                    '08.01.2013: Dodana pravica
                    If AppVars._VARGLOB("GESLOSTRANK", "S", Nothing, False).ToString.ToUpper <> "" Then
                        Using oGeslo = New HDABase("P", 120)
                            ' The stored TIPCENE and ZBIRNIRAC are read by the sifra shown on the
                            ' form. If no row is found, both checks are skipped.
                            oGeslo._sSQL = "select tipcene, ZBIRNIRAC from stranke where sifra='" & mDic._VrniSQLNiz(mDic._VAR("sifra", Me)) & "'"

                            oGeslo._FillDataReader()
                            If oGeslo._objDataReader.HasRows Then
                                oGeslo._objDataReader.Read()
                                ' Only moving a customer away from the stored price type "S" needs
                                ' the password. Changing to "S", or between other types, does not.
                                If oGeslo._objDataReader("TIPCENE").ToString() = "S" And mDic._VAR("TIPCENE", Me) <> "S" Then

                                    sGeslo = mDic._MojInputBox(Prevodi._Prevedi("Vpiši geslo za popravljanje tipa cene stranke!"), "Vnos gesla", "", "", True, "", "", "", "", "")
                                    If sGeslo.ToUpper <> AppVars._VARGLOB("GESLOSTRANK", "S", Nothing, False).ToUpper Then
                                        mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                         MessageBoxDefaultButton.Button1, "", "")
                                        tmpHT.Focus()
                                        Exit Sub
                                    End If



                                End If

                                ' Any change of the ZBIRNIRAC flag, in either direction, needs the
                                ' password, and a stored NULL is treated as False before
                                ' comparing. A Nothing reply from the input box is handled like a
                                ' wrong password.
                                If mDic.JeNul(oGeslo._objDataReader("ZBIRNIRAC"), False) <> mDic._VAR("ZBIRNIRAC", Me) Then
                                    sGeslo = mDic._MojInputBox(Prevodi._Prevedi("Vpiši geslo za popravljanje OZNAKE ali ima stranka ZBIRNI RAČUN!"), "Vnos gesla", "", "ZBIRNI RAČUN", True, "", "", "", "", "")


                                    If Not sGeslo Is Nothing Then
                                        If sGeslo.ToUpper <> AppVars._VARGLOB("GESLOSTRANK", "S", Nothing, False).ToUpper Then
                                            mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                             MessageBoxDefaultButton.Button1, "", "")
                                            tmpHT.Focus()
                                            Exit Sub

                                        End If
                                    Else
                                        mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                         MessageBoxDefaultButton.Button1, "", "")
                                        tmpHT.Focus()
                                        Exit Sub

                                    End If


                                End If

                            End If
                        End Using

                    End If
                Else
                    If UCase(tmpHT._ulblOpisSifre.Text) = "NOV" Then
                        'preveri da je šifra že vnesena
                        bIma = False

                        bIma = False


                        ' With this setting on, a taken code is not an error: the code is replaced
                        ' by the next free number. A duplicate tax number then blocks the save
                        ' instead.
                        If CBool(AppVars._VARGLOB("NOLIT", "L", Nothing, False)) = True Then
                            Using oBlago = New HDABase("P", 120)
                                ' The key column and the table name come from _sVrniKey and
                                ' _sSifrant. Only the value is escaped with _VrniSQLNiz.
                                oBlago._sSQL = "select count(*) from  " & _sSifrant & " where " & _sVrniKey & " ='" & mDic._VrniSQLNiz(_sVrednost) & "'"
                                oBlago._FillDataReader()

                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    If oBlago._objDataReader(0) > 0 Then
                                        bIma = True
                                    End If
                                End If
                            End Using

                            If bIma = True Then

                                Using oBlago = New HDABase("P", 120)

                                    ' MAX over a text column compares strings. It gives the
                                    ' numeric maximum only because the codes are right-aligned to
                                    ' one width. Codes starting with "0" and non-numeric codes are
                                    ' left out.
                                    oBlago._sSQL = "SELECT MAX(SIFra) FROM stranke where SUBSTRING (sifra,1,1)<>'0' AND isnumeric(sifrA)=1"
                                    oBlago._FillDataReader()
                                    If oBlago._objDataReader.HasRows Then
                                        oBlago._objDataReader.Read()
                                        cVrednostB = oBlago._objDataReader(0).ToString()
                                    Else
                                        cVrednostB = "0"
                                    End If
                                End Using

                                ' When no code qualifies, MAX yields NULL, which ToString turns
                                ' into "", so IsNumeric fails and the taken code is kept.
                                ' Otherwise + binds tighter than &. For example, "     123" gives
                                ' Val 123 + 1 = 124, and Space(8) & 124 cut to the right 8
                                ' characters gives "     124".
                                If IsNumeric(cVrednostB) Then
                                    mDic._VrniHitext("sifra", Me, "HiText")._Vsebina = SplosneFinP._Right(Space(8) & Val(cVrednostB) + 1, 8)
                                    _sVrednost = SplosneFinP._Right(Space(8) & Val(cVrednostB) + 1, 8)
                                    mDic._VrniHitext("sifra", Me, "HiText")._ulblOpisSifre.Text = "NOV"

                                End If

                            End If

                            cVrednostB = ""
                            Using oBlago = New HDABase("P", 120)

                                ' Only the first matching row is read, and its code and name are
                                ' joined with two spaces for the message. Any match stops the
                                ' save.
                                oBlago._sSQL = "SELECT SIFRA, NAZIV1 FROM STRANKE WHERE  DAVCNAST='" & mDic._VrniSQLNiz(mDic._VAR("davcnast", Me)) & "'"
                                oBlago._FillDataReader()
                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    cVrednostB = oBlago._objDataReader(0).ToString() & "  " & oBlago._objDataReader(1).ToString()
                                End If
                            End Using
                            If cVrednostB <> "" Then
                                mDic._MojMsg("V šifrantu imaš vpisano stranko z davčno številko:" & mDic._VAR("davcnast", Me) & " pod šifro:" & cVrednostB, "Opozorilo!", _
                                 MessageBoxButtons.OK, MessageBoxIcon.Exclamation, _
                                 MessageBoxDefaultButton.Button1, cVrednostB, "")
                                Exit Sub
                            End If
                        Else


                            ' Without that setting, a code that already exists in _sSifrant under
                            ' _sVrniKey is simply refused.
                            Using oBlago = New HDABase("P", 120)
                                oBlago._sSQL = "select count(*) from  " & _sSifrant & " where " & _sVrniKey & " ='" & mDic._VrniSQLNiz(_sVrednost) & "'"


                                oBlago._FillDataReader()
                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    If oBlago._objDataReader(0) > 0 Then
                                        bIma = True
                                    End If
                                End If
                            End Using
                            If bIma = True Then
                                mDic._MojMsg(Prevodi._Prevedi("Šifra ") & _sVrednost & Prevodi._Prevedi(" v šifrantu že obstaja!"), "Opozorilo!", _
                                 MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                 MessageBoxDefaultButton.Button1, "", "")
                                tmpHT.Focus()
                                Exit Sub
                            End If
                        End If




                        ' A new customer marked for collective invoices needs the GESLOSTRANK
                        ' password, matching the check applied when the flag changes on an
                        ' existing customer.
                        If AppVars._VARGLOB("GESLOSTRANK", "S", Nothing, False).ToString.ToUpper <> "" Then
                            If CBool(mDic._VAR("ZBIRNIRAC", Me)) = True Then
                                sGeslo = mDic._MojInputBox(Prevodi._Prevedi("Vpiši geslo za vnos OZNAKE ali ima stranka ZBIRNI RAČUN!"), "Vnos gesla", "", "ZBIRNI RAČUN", True, "", "", "", "", "")
                                If Not sGeslo Is Nothing Then
                                    If sGeslo.ToUpper <> AppVars._VARGLOB("GESLOSTRANK", "S", Nothing, False).ToUpper Then
                                        mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                         MessageBoxDefaultButton.Button1, "", "")
                                        tmpHT.Focus()
                                        Exit Sub

                                    End If
                                Else
                                    mDic._MojMsg(Prevodi._Prevedi("Geslo je napačno, spremenjeni podatki ne bodo shranjeni!"), "Opozorilo!", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                     MessageBoxDefaultButton.Button1, "", "")
                                    tmpHT.Focus()
                                    Exit Sub

                                End If

                            End If
                        End If


                    End If
                End If
            End If

            ' The setting tested here caps the item count. The stored count is compared before
            ' inserting, so with 1000 items the 1001st is still accepted. Only a count of 1001 or
            ' more blocks further new items. dVrednost stays 0 if the count query returns no row.
            If UCase(_sSifrant) = "BLAGO" And UCase(tmpHT._ulblOpisSifre.Text) = "NOV" Then
                If CBool(AppVars._VARGLOB("MALITP", "L", Nothing, False)) = True Then
                    Using oBlago = New HDABase("P", 120)
                        oBlago._sSQL = "select COUNT(*) from BLAGO "
                        oBlago._FillDataReader()
                        If oBlago._objDataReader.HasRows Then
                            oBlago._objDataReader.Read()
                            dVrednost = mDic.JeNul(oBlago._objDataReader(0), 0)
                        End If
                    End Using

                    If dVrednost > 1000 Then
                        mDic._MojMsg("Maximalno dovoljeno število ariklov je 1000!", "Opozorilo!", _
                         MessageBoxButtons.OK, MessageBoxIcon.Error, _
                         MessageBoxDefaultButton.Button1, "", "")
                        Exit Sub
                    End If

                End If
            End If
            'Dodani zapis 26.10.2006, ko je bilo potrebo vnesti novo šifro servisa kot pri stari ixdero verziji
            If UCase(_sSifrant) = "SERVIS" And UCase(tmpHT._ulblOpisSifre.Text) = "NOV" Then
                cVrednostB = ""
                Using oBlago = New HDABase("P", 120)
                    ' The SERVIS number is the current year from _MyYear followed by a nine-digit
                    ' counter. The maximum for this year plus one becomes the new number, or the
                    ' year followed by 000000001 when this year has none. Val and Str work in
                    ' Double, which holds these 13 digits exactly. Trim removes the leading space
                    ' that Str puts before a positive number.
                    oBlago._sSQL = "select max(stevilka) from servis where left(stevilka,4)='" & mDic._MyYear(Now.Date) & "' "
                    oBlago._FillDataReader()
                    If oBlago._objDataReader.HasRows Then
                        oBlago._objDataReader.Read()
                        cVrednostB = oBlago._objDataReader(0).ToString()
                    End If
                End Using

                If cVrednostB = "" Then
                    cVrednostB = mDic._MyYear(Now.Date) & "000000001"
                Else
                    cVrednostB = Trim(Str(Val(cVrednostB) + 1))
                End If

                ' The generated number goes to the stevilka field and to _sVrednost. The duplicate
                ' check and the INSERT below therefore use it rather than what was typed.
                mDic._VAR("stevilka", Me, cVrednostB)

                mDic._VrniHitext("stevilka", Me, "HiText")._OpisSifre = "NOV"

                _sVrednost = cVrednostB


            End If


            If UCase(_sSifrant) = "BLAGO" And UCase(tmpHT._ulblOpisSifre.Text) = "NOV" Then
                If CBool(AppVars._VARGLOB("KONTRDNAZ", "L", Nothing, False)) = True Then
                End If

            End If

            If UCase(_sSifrant) = "BLAGO" Then
                If CBool(AppVars._VARGLOB("MEBLOVATA", "L", Nothing, False)) = True Then
                End If

            End If

            'Sestava insert stavka na podlagi HiTextov
            sSQL = ""

            aDRs = Nothing


            If tmpHT._ulblOpisSifre.Text = "NOV" Then
                drBrez = Nothing
            Else
                aDRs = Nothing
                drBrez = Nothing
            End If


            ' The label text of the key field decides between INSERT (NOV) and UPDATE (STAR). With
            ' any other text, neither statement runs and i stays 0.
            If tmpHT._ulblOpisSifre.Text = "NOV" Then
                bInsert = False

                'preveri da šifra še ne obstaja
                Using oBlago = New HDABase("P", 120)
                    ' This check runs after every code-generating step above, so it tests the
                    ' final key value. Here bInsert means the key already exists.
                    oBlago._sSQL = "select count(*) from  " & _sSifrant & " where " & _sVrniKey & " ='" & mDic._VrniSQLNiz(_sVrednost) & "'"


                    oBlago._FillDataReader()
                    If oBlago._objDataReader.HasRows Then
                        oBlago._objDataReader.Read()
                        If oBlago._objDataReader(0) > 0 Then
                            bInsert = True
                        End If
                    End If
                End Using
                If bInsert = True Then
                    mDic._MojMsg(Prevodi._Prevedi("Šifra ") & _sVrednost & Prevodi._Prevedi(" v šifrantu že obstaja!"), "Opozorilo!", _
                     MessageBoxButtons.OK, MessageBoxIcon.Error, _
                     MessageBoxDefaultButton.Button1, "", "")
                    tmpHT.Focus()
                    Exit Sub
                End If

                Using oBlago As Object = New HDABase("P", 120)
                    ' The WHERE 1=2 query returns no rows but fills dt with the table's columns in
                    ' their stored order. The INSERT below has no column list, so its values must
                    ' follow exactly this order.
                    oBlago._sSQL = "select * from " & _sSifrant & " where 1=2"
                    oBlago._FillDataTable(dt)
                End Using

                'Gradi INSERT stavek na podlagi prikaza zaslona
                For j = 0 To dt.Columns.Count - 1
                    sTip = dt.Columns(j).ColumnName.ToUpper
                    typTYPE = dt.Columns(j).DataType
                    ' A comma goes before each value except the first. Every branch below must
                    ' append exactly one value; otherwise the value list shifts against the
                    ' columns.
                    If sSQL <> "" Then
                        sSQL += ", "
                    End If
                    ' A HiText whose name matches the column supplies the value. A combo is looked
                    ' up only when no such HiText exists.
                    hisHTL = mDic._VrniHitext(sTip, Me, "HiText")


                    ComboB = Nothing

                    If IsNothing(hisHTL) Then
                        ComboB = mDic._VrniCombo(sTip, Me)

                    End If

                    ' And binds tighter than Or, so KONEC always takes the rich-text branch, while
                    ' Y_NAZIV also needs RTB_DGV_STOLPEC. The stored text is the control's RTF
                    ' markup, quoted and escaped. When no RichTextBox exists, the column falls
                    ' through to the branches below.
                    If sTip.ToUpper = "KONEC" Or sTip.ToUpper = "Y_NAZIV" And CBool(AppVars._VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False)) Then
                        aSQLfld = Me.Controls.Find("RichTextBox", True)

                        If aSQLfld.Length > 0 Then

                            objRich = aSQLfld(0)
                            sSQL = sSQL & "'" & mDic._VrniSQLNiz(objRich.Rtf) & "'"

                            If sTip.ToUpper = "KONEC" Then
                                _NapolniPoljeDR(drBrez, "KONEC", objRich.Rtf)
                            Else
                                _NapolniPoljeDR(drBrez, "Y_NAZIV", objRich.Rtf)
                            End If
                            Continue For
                        End If

                    End If

                    ' KONEC_MAIL is filled the same way, from the RTF of the control named
                    ' RichTextBox2.
                    If sTip.ToUpper = "KONEC_MAIL" Then
                        aSQLfld = Me.Controls.Find("RichTextBox2", True)

                        If aSQLfld.Length > 0 Then
                            objRich = aSQLfld(0)
                            sSQL = sSQL & "'" & mDic._VrniSQLNiz(objRich.Rtf) & "'"

                            _NapolniPoljeDR(drBrez, "KONEC_MAIL", objRich.Rtf)
                            Continue For
                        End If

                    End If

                    ' JESLIKA is tested before the HiText branch, so it is always computed. It is
                    ' 1 when SLIKAPOT holds a path or when datoteke_binary has rows for the item,
                    ' and 0 otherwise.
                    If sTip = "JESLIKA" Then
                        If mDic._VAR("SLIKAPOT", Me) <> "" Then
                            sSQL = sSQL + " 1"
                            _NapolniPoljeDR(drBrez, "jeslika", 1)
                        Else
                            bslikaje = False
                            Using oBlago = New HDABase("P", 120)
                                oBlago._sSQL = "select count(*) from datoteke_binary where sifrablaga='" & mDic._VrniSQLNiz(mDic._VAR("sifrablaga", Me)) & "'"
                                oBlago._FillDataReader()

                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    If oBlago._objDataReader(0) > 0 Then
                                        bslikaje = True
                                    End If
                                End If
                            End Using
                            If bslikaje = True Then
                                sSQL = sSQL + " 1"
                                _NapolniPoljeDR(drBrez, "jeslika", 1)
                            Else
                                sSQL = sSQL + " 0"
                                _NapolniPoljeDR(drBrez, "jeslika", 0)
                            End If
                        End If

                    ElseIf Not hisHTL Is Nothing Then
                        sVrednost = hisHTL._Vsebina

                        ' Left- or full-aligned fields that are neither a date nor a time are
                        ' written as quoted, escaped strings.
                        If (hisHTL._Poravnava = HiText.Poravnave.Left Or hisHTL._Poravnava = HiText.Poravnave.Full) And hisHTL._JeDatum = False And hisHTL._JeUra = False Then

                            sSQL = sSQL & "'" & mDic._VrniSQLNiz(sVrednost.ToString) & "'"
                            _NapolniPoljeDR(drBrez, hisHTL._sDataField, sVrednost)

                        ElseIf hisHTL._JeDatum = True Or hisHTL._JeUra = True Then
                            ' A blank date or time field becomes SQL null, and DBNull in the row.
                            ' Dates go through _PretvoriV_SQLDatum, while times are written as
                            ' quoted strings.
                            If sVrednost.ToString = "" Then
                                'za datum, ko ni vpisan
                                sSQL = sSQL + " null "
                                _NapolniPoljeDR(drBrez, hisHTL._sDataField, DBNull.Value)

                            Else

                                If hisHTL._JeDatum = True Then
                                    sSQL = sSQL & mDic._PretvoriV_SQLDatum(sVrednost.ToString, False) & ""

                                Else

                                    sSQL = sSQL & "'" & mDic._VrniSQLNiz(sVrednost.ToString) & "'"
                                End If
                                _NapolniPoljeDR(drBrez, hisHTL._sDataField, sVrednost)

                            End If

                        ElseIf hisHTL._Poravnava = HiText.Poravnave.CheckBox Then

                            ' A true checkbox is written as -1 when AppVars._gsProvider is "SQL",
                            ' and as 1 for any other provider. False is 0 for both.
                            If CBool(sVrednost) Then

                                If AppVars._gsProvider = "SQL" Then
                                    sSQL = sSQL + " -1 "
                                    _NapolniPoljeDR(drBrez, hisHTL._sDataField, True)
                                Else
                                    sSQL = sSQL + " 1 "
                                    _NapolniPoljeDR(drBrez, hisHTL._sDataField, True)
                                End If

                            Else
                                sSQL = sSQL + " 0 "
                                _NapolniPoljeDR(drBrez, hisHTL._sDataField, False)

                            End If
                        Else

                            ' Any other alignment is treated as numeric, and a blank value becomes
                            ' 0. FormatNumber writes the value with the field's decimal count, a
                            ' leading zero and no digit grouping, and replacing "," with "." then
                            ' yields an SQL literal. For example, 1234,5 with two decimals gives
                            ' "1234,50" and then "1234.50".
                            If Trim(hisHTL._Vsebina.ToString) = "" Then
                                hisHTL._Vsebina = 0
                            End If
                            sSQL = sSQL & Replace(FormatNumber(hisHTL._Vsebina, _
                            hisHTL._SteviloDecimalk, TriState.True, TriState.UseDefault, _
                            TriState.False), ",", ".")
                            _NapolniPoljeDR(drBrez, hisHTL._sDataField, _
                            Replace(FormatNumber(hisHTL._Vsebina, _
                            hisHTL._SteviloDecimalk, TriState.True, TriState.UseDefault, _
                            TriState.False), ",", "."))
                        End If


                    ElseIf sTip = "DATSPREM" Then

                        ' DATSPREM, CENIK1, AVTOR and CENA_UREDE are reached only when no HiText
                        ' is named after the column, because the HiText branch comes first.
                        ' DATSPREM then gets the current time for STRANKE and BLAGO.
                        If _sSifrant = "STRANKE" Or _sSifrant = "BLAGO" Then
                            sSQL = sSQL & mDic._PretvoriV_SQLDatum(Date.Now, False) & ""
                            _NapolniPoljeDR(drBrez, "DATSPREM", Date.Now)
                        End If

                    ElseIf sTip.ToUpper = "CENIK1" Then
                        'V določenih primerih se v bazi hrani cena1 + ddv
                        'V tem primeru je potrebno ceno1 ddv preračunati v ceno1 brez ddv
                        If _sSifrant = "BLAGO" Then

                            ' CENIK1 is derived from the gross price CENIK1ZDDV and the tax rate
                            ' ZPROCDAVKA when either the setting read into bUdeleba or
                            ' VNOSPRODCENE_ZDDVF4 is on. For example, 122 at 22 % gives 122 / 1.22
                            ' = 100. Otherwise VNOSPRODCENEF4 takes the typed CENIK1, and with
                            ' none of the three set the column is 0.
                            If CBool(AppVars._VARGLOB("BRUMAT", "L", Nothing, False)) = True Then

                                sSQL = sSQL & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + (mDic._VAR("ZPROCDAVKA", Me) / 100))) & ""
                                _NapolniPoljeDR(drBrez, "CENIK1", mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + (mDic._VAR("ZPROCDAVKA", Me) / 100))))
                            Else

                                If CBool(AppVars._VARGLOB("VNOSPRODCENE_ZDDVF4", "L", Nothing, False)) = True Then
                                    sSQL = sSQL & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + (mDic._VAR("ZPROCDAVKA", Me) / 100))) & ""
                                    _NapolniPoljeDR(drBrez, "CENIK1", mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + (mDic._VAR("ZPROCDAVKA", Me) / 100))))
                                Else
                                    If CBool(AppVars._VARGLOB("VNOSPRODCENEF4", "L", Nothing, False)) = True Then

                                        sSQL = sSQL & mDic._PretvoriV_SQLDbl(CDec(mDic._VAR("CENIK1", Me))) & ""
                                        _NapolniPoljeDR(drBrez, "CENIK1", mDic._PretvoriV_SQLDbl(CDec(mDic._VAR("CENIK1", Me))))
                                    Else
                                        sSQL = sSQL + "0"
                                        _NapolniPoljeDR(drBrez, "CENIK1", 0)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf _sSifrant = "BLAGO" And sTip = "AVTOR" Then
                        ' The SQL value is the user description cut to 20 characters, while the
                        ' row copy gets it uncut.
                        sSQL = sSQL & " '" & SplosneFinP._Left(mDic._VrniSQLNiz(AppVars._gsOpisNaziva), 20) & "'"
                        _NapolniPoljeDR(drBrez, "avtor", mDic._VrniSQLNiz(AppVars._gsOpisNaziva))
                    ElseIf sTip = "CENA_UREDE" And _sSifrant = "DELOVNI_LISTKI" Then
                        'preberi cena uredebe iz stroškov
                        decCenaUre = 0
                        Using oBLD = New HDABase("P", 120)
                            ' CENA_UREDE is read from stroski by the DE code on the form and
                            ' written with six decimals. It is 0 when there is no row or the value
                            ' is NULL.
                            oBLD._sSQL = "select cena_ure from stroski where sifra='" & mDic._VrniSQLNiz(mDic._VAR("DE", Me)) & "'"
                            oBLD._FillDataReader()
                            If oBLD._objDataReader.HasRows Then
                                oBLD._objDataReader.Read()
                                decCenaUre = CDec(mDic.JeNul(oBLD._objDataReader(0), 0))
                            End If
                        End Using
                        sSQL = sSQL & Replace(FormatNumber(decCenaUre, _
                             6, TriState.True, TriState.UseDefault, _
                             TriState.False), ",", ".")
                        _NapolniPoljeDR(drBrez, "CENA_UREDE", Replace(FormatNumber(decCenaUre, 6, TriState.True, TriState.UseDefault, _
                             TriState.False), ",", "."))

                    ElseIf Not IsNothing(ComboB) Then
                        ' A combo's Tag holds "sourceColumn:targetField", and the value comes from
                        ' sourceColumn of the DataSource row at SelectedIndex. For example, Tag
                        ' "SIFRA:VALUTA" writes that row's SIFRA and records it under VALUTA.
                        objCombodt = ComboB.DataSource

                        sSQL = sSQL & "'" & mDic._VrniSQLNiz(objCombodt.Rows(ComboB.SelectedIndex)(ComboB.Tag.ToString.Split(":")(0))) & "'"

                        _NapolniPoljeDR(drBrez, ComboB.Tag.ToString.Split(":")(1), objCombodt.Rows(ComboB.SelectedIndex)(ComboB.Tag.ToString.Split(":")(0)))

                    Else

                        ' Columns without a control get a default SQL literal from
                        ' _INSERTVrniDefaultVrednost, chosen by type name. The row copy mirrors it
                        ' as "" for String, DBNull for DateTime and 0 otherwise, since the
                        ' TypeCode names match Type.Name for these types.
                        sSQL = sSQL + mDic._INSERTVrniDefaultVrednost(typTYPE.Name)

                        If typTYPE.Name = TypeCode.String.ToString Then
                            _NapolniPoljeDR(drBrez, sTip, "")
                        ElseIf typTYPE.Name = TypeCode.DateTime.ToString Then
                            _NapolniPoljeDR(drBrez, sTip, DBNull.Value)
                        ElseIf typTYPE.Name = TypeCode.Boolean.ToString Then
                            _NapolniPoljeDR(drBrez, sTip, 0)
                        Else
                            _NapolniPoljeDR(drBrez, sTip, 0)
                        End If
                    End If
                Next j

                ' The INSERT uses sPROVIDER. For STRANKE with GPSTRANKEIP it goes to the "C"
                ' target, while every check above read from "P".
                Using oBlago = New HDABase(sPROVIDER, 120)
                    oBlago._sSQL = "insert into " & _sSifrant & " values(" & sSQL & ")"

                    ' A return of 0 logs the statement text. i also stays 0 for Finally, which
                    ' then tells the user the record was not updated.
                    i = oBlago._ExecuteStoredProcedure()
                    If i = 0 Then
                        HLovilecNapak._HisLog(oBlago._sSQL, True)
                    End If
                    drBrez = Nothing
                End Using

                If _sSifrant = "BLAGO" Then

                    arlInsertB = New ArrayList
                    ' A new BLAGO item also gets a BLAGOLOC row keyed by SIFRABLAGAL. Under the
                    ' setting read into bUdeleba, its ZNABCENA and DZNABCENA start at the net
                    ' price derived from the gross price and the tax rate.
                    moinsb = New INSERTTabele._MojInsObj("SIFRABLAGAL", mDic._VAR("SIFRABLAGA", Me), INSERTTabele.TipOvejci.Niz)

                    arlInsertB.Add(moinsb)

                    If CBool(AppVars._VARGLOB("BRUMAT", "L", Nothing, False)) = True Then
                        moinsb = New INSERTTabele._MojInsObj("ZNABCENA", CStr(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)), INSERTTabele.TipOvejci.Stevilo)

                        arlInsertB.Add(moinsb)
                        moinsb = New INSERTTabele._MojInsObj("DZNABCENA", CStr(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)), INSERTTabele.TipOvejci.Stevilo)
                        arlInsertB.Add(moinsb)
                    End If

                    INSERTTabele._MojINSERT("BLAGOLOC", arlInsertB, "P", Nothing)

                    ' The log entry uses the key field's content. That is SIFRABLAGA even when the
                    ' form was opened with a KODA key.
                    HLovilecNapak._HisLogiranjeSpremb("VNOS NOVE ŠIFREE " & tmpHT._Vsebina & " v šifrant " & _sSifrant)

                End If

            ElseIf tmpHT._ulblOpisSifre.Text = "STAR" Then
                'Gradi UPDATE stavek na podlagi prikaza zaslona
                aKontrole = Me.Controls.Find("HiText", True)

                ' The UPDATE walks every HiText again. Fields with a DataField starting with Y_ or
                ' X_ are left out of the SET list; the Y_ values are written to side tables
                ' further down.
                If aKontrole.GetLength(0) > 0 Then

                    For j = 0 To aKontrole.Length - 1
                        hisHTL = aKontrole(j)

                        sField = ""

                        If hisHTL._sDataField <> "" And Mid(hisHTL._sDataField, 1, 2) <> "Y_" And Mid(hisHTL._sDataField, 1, 2) <> "X_" Then
                            ' _SestaviSqlUpdate builds one "field=value" fragment from the field,
                            ' with tmpHT passed along. An empty result adds nothing to the SET
                            ' list.
                            sField = mDic._SestaviSqlUpdate(hisHTL, tmpHT)
                        End If

                        If sField <> "" Then
                            If sSQL = "" Then
                                sSQL = " " & sField
                            Else
                                sSQL = sSQL & ", " & sField
                            End If

                            ' CENIKE gets extra handling when it is in the fragment and the stored
                            ' value, rounded to two decimals, differs from the new one. The change
                            ' is logged, and the same fragment is added again with CENIKE renamed
                            ' to CENIKENOV, so both columns receive the value. For example,
                            ' "CENIKE=12.5" also adds "CENIKENOV=12.5". The rename upper-cases the
                            ' whole fragment.
                            If InStr(sField.ToUpper, "CENIKE") <> 0 Then
                                bCENIKE = False
                                Using oBlago = New HDABase("P", 120)
                                    oBlago._sSQL = "SELECT SIFRABLAGA FROM BLAGO WHERE SIFRABLAGA='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "' AND ROUND(CENIKE,2)<> " & mDic._PretvoriV_SQLDbl(mDic._myRound(hisHTL._Vsebina, 2))

                                    oBlago._FillDataReader()
                                    ' HasRows alone decides the change, since the WHERE clause
                                    ' matches only when the rounded stored CENIKE differs from the
                                    ' new rounded value.
                                    If oBlago._objDataReader.HasRows Then
                                        bCENIKE = True
                                    End If
                                End Using
                                If bCENIKE = True Then
                                    HLovilecNapak._HisLogiranjeSpremb("Sifri " & tmpHT._Vsebina & " v šifrantu " & _sSifrant & " je bi spremenjen CENIKE!  Nova vrednost:" & mDic._PretvoriV_SQLDbl(mDic._myRound(hisHTL._Vsebina, 2)))
                                    sField = Replace(sField.ToUpper, "CENIKE", "CENIKENOV")
                                    If sSQL = "" Then
                                        sSQL = " " & sField
                                    Else
                                        sSQL = sSQL & ", " & sField
                                    End If

                                End If
                            End If
                            ' CENIKF is handled the same way. It adds a CENIKFNOV assignment when
                            ' the rounded stored value differs.
                            If InStr(sField.ToUpper, "CENIKF") <> 0 Then
                                bCENIKF = False
                                Using oBlago = New HDABase("P", 120)
                                    oBlago._sSQL = "SELECT SIFRABLAGA FROM BLAGO WHERE SIFRABLAGA='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "' AND ROUND(CENIKF,2)<> " & mDic._PretvoriV_SQLDbl(mDic._myRound(hisHTL._Vsebina, 2))
                                    oBlago._FillDataReader()
                                    If oBlago._objDataReader.HasRows Then
                                        bCENIKF = True
                                    End If
                                End Using
                                If bCENIKF = True Then
                                    HLovilecNapak._HisLogiranjeSpremb("Sifri " & tmpHT._Vsebina & " v šifrantu " & _sSifrant & " je bi spremenjen CENIKF!  Nova vrednost:" & mDic._PretvoriV_SQLDbl(mDic._myRound(hisHTL._Vsebina, 2)))
                                    sField = Replace(sField.ToUpper, "CENIKF", "CENIKFNOV")
                                    If sSQL = "" Then
                                        sSQL = " " & sField
                                    Else
                                        sSQL = sSQL & ", " & sField
                                    End If

                                End If
                            End If

                            _NapolniPoljeDR(drBrez, hisHTL._sDataField, hisHTL._Vsebina)

                        End If
                        ' For DELOVNI_LISTKI, CENA_UREDE is refreshed from stroski whenever the DE
                        ' field is met, right after DE's own assignment. This path tests
                        ' _sTabeladic, while the INSERT path tests _sSifrant.
                        If hisHTL._sDataField = "DE" And _sTabeladic = "DELOVNI_LISTKI" Then
                            'preberi cena uredebe iz stroškov
                            decCenaUreB = 0
                            Using oBLD = New HDABase("P", 120)
                                oBLD._sSQL = "select cena_ure from stroski where sifra='" & mDic._VrniSQLNiz(mDic._VAR("DE", Me)) & "'"
                                oBLD._FillDataReader()
                                If oBLD._objDataReader.HasRows Then
                                    oBLD._objDataReader.Read()
                                    decCenaUreB = CDec(mDic.JeNul(oBLD._objDataReader(0), 0))
                                End If
                            End Using
                            sSQL = sSQL & ", CENA_UREDE=" & mDic._PretvoriV_SQLDbl(decCenaUreB)


                        End If
                    Next j
                End If

                'preberemo comboS in vpišemo vrednost
                For Each ComboB In Me.Controls.Find("P_Combo", True)
                    ' Every control named P_Combo adds "targetField='value'", using its Tag in the
                    ' same "sourceColumn:targetField" form as in the INSERT.
                    objCombodt = ComboB.DataSource
                    If sSQL = "" Then
                        sSQL = " " & ComboB.Tag.ToString.Split(":")(1) & "='" & mDic._VrniSQLNiz(objCombodt.Rows(ComboB.SelectedIndex)(ComboB.Tag.ToString.Split(":")(0))) & "'"
                    Else
                        sSQL = sSQL & ", " & ComboB.Tag.ToString.Split(":")(1) & "='" & mDic._VrniSQLNiz(objCombodt.Rows(ComboB.SelectedIndex)(ComboB.Tag.ToString.Split(":")(0))) & "'"
                    End If


                    _NapolniPoljeDR(drBrez, ComboB.Tag.ToString.Split(":")(1), objCombodt.Rows(ComboB.SelectedIndex)(ComboB.Tag.ToString.Split(":")(0)))

                Next

                ' GLAVA records also store the RTF of RichTextBox and RichTextBox2 in Konec and
                ' Konec_MAIL when those controls exist.
                If _sTabeladic.ToUpper = "GLAVA" Then
                    aKontrole = Me.Controls.Find("RichTextBox", True)
                    If aKontrole.GetLength(0) > 0 Then
                        sSQL = sSQL & ", Konec='" & mDic._VrniSQLNiz(CType(aKontrole(0), RichTextBox).Rtf.ToString) & "'"

                    End If

                    aKontrole = Me.Controls.Find("RichTextBox2", True)
                    If aKontrole.GetLength(0) > 0 Then
                        sSQL = sSQL & ", Konec_MAIL='" & mDic._VrniSQLNiz(CType(aKontrole(0), RichTextBox).Rtf.ToString) & "'"

                    End If


                End If


                ' After the HiText fragments, the two BLAGO prices are kept consistent. cenik1 is
                ' derived from the gross price under the bUdeleba setting or VNOSPRODCENE_ZDDVF4.
                ' Under VNOSPRODCENEF4, the gross cenik1ZDDV is derived from the net price
                ' instead: 100 at 22 % gives 100 × 1.22 = 122.
                If _sSifrant = "BLAGO" Then
                    If CBool(AppVars._VARGLOB("BRUMAT", "L", Nothing, False)) = True Then
                        sSQL = sSQL & ", cenik1=" & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & ""
                        _NapolniPoljeDR(drBrez, "CENIK1", mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)))

                    Else
                        If CBool(AppVars._VARGLOB("VNOSPRODCENE_ZDDVF4", "L", Nothing, False)) = True Then
                            sSQL = sSQL & ", cenik1=" & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & ""
                            _NapolniPoljeDR(drBrez, "CENIK1", mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)))

                        Else
                            If CBool(AppVars._VARGLOB("VNOSPRODCENEF4", "L", Nothing, False)) = True Then
                                sSQL = sSQL & ", cenik1ZDDV=" & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1", Me) * (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & ""
                                _NapolniPoljeDR(drBrez, "CENIK1ZDDV", mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1", Me) * (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)))

                            End If

                        End If
                    End If
                End If

                ' STRANKE and BLAGO get DATSPREM stamped with the current time on every update.
                If _sSifrant = "STRANKE" Or _sSifrant = "BLAGO" Then
                    sSQL = sSQL & ",DATSPREM= " & mDic._PretvoriV_SQLDatum(Date.Now, False)
                    _NapolniPoljeDR(drBrez, "DATSPREM", Date.Now)
                End If

                ' BLAGO also records the user description as avtor, cut to 20 characters. It
                ' recomputes jeslika the same way as on insert.
                If _sSifrant = "BLAGO" Then
                    sSQL = sSQL & ",avtor= '" & SplosneFinP._Left(mDic._VrniSQLNiz(AppVars._gsOpisNaziva), 20) & "'"
                    _NapolniPoljeDR(drBrez, "avtor", mDic._VrniSQLNiz(AppVars._gsOpisNaziva))
                    If mDic._VAR("SLIKAPOT", Me) <> "" Then
                        sSQL = sSQL & ",jeslika= 1"
                        _NapolniPoljeDR(drBrez, "jeslika", 1)
                    Else
                        bslikaje = False
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "select count(*) from datoteke_binary where sifrablaga='" & mDic._VrniSQLNiz(mDic._VAR("sifrablaga", Me)) & "'"
                            oBlago._FillDataReader()

                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                If oBlago._objDataReader(0) > 0 Then
                                    bslikaje = True
                                End If
                            End If
                        End Using
                        If bslikaje = True Then
                            sSQL = sSQL & ",jeslika= 1"
                            _NapolniPoljeDR(drBrez, "jeslika", 1)
                        Else
                            sSQL = sSQL & ",jeslika= 0"
                            _NapolniPoljeDR(drBrez, "jeslika", 0)
                        End If
                    End If
                End If

                Using oBlago As Object = New HDABase(sPROVIDER, 120)

                    ' A key type of "N" writes the key unquoted, as a number. Any other type
                    ' quotes and escapes it.
                    If _sTypeKey = "N" Then
                        oBlago._sSQL = "update " & _sSifrant & " set " & sSQL & " where " & _sVrniKey & "=" & tmpHT._Vsebina & ""
                    Else
                        oBlago._sSQL = "update " & _sSifrant & " set " & sSQL & " where " & _sVrniKey & "='" & mDic._VrniSQLNiz(tmpHT._Vsebina) & "'"
                    End If
                    i = oBlago._ExecuteStoredProcedure()
                    ' A non-zero result logs the change. A zero result leaves i at 0 for the
                    ' not-updated message in Finally.
                    If i <> 0 Then
                        HLovilecNapak._HisLogiranjeSpremb("Šifra " & tmpHT._Vsebina & " v šifrantu " & _sSifrant & " je bila spremenjena!")
                    End If
                End Using

                If _sSifrant = "BLAGO" Then
                    If CBool(AppVars._VARGLOB("BRUMAT", "L", Nothing, False)) = True Then

                        bOK = False
                        Using oBlago = New HDABase("P", 120)
                            ' Under the bUdeleba setting, BLAGOLOC purchase prices are filled from
                            ' the net price only when skupaj holds no row with tipakcije and
                            ' oznakadok both 'D' for the item. Even then, only rows where znabcena
                            ' or dznabcena is still zero are changed.
                            oBlago._sSQL = "select count(*) from skupaj where tipakcije='D' and oznakadok='D' and sifrablaga='" & mDic._VrniSQLNiz(tmpHT._Vsebina) & "'"

                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                If oBlago._objDataReader(0) > 0 Then
                                    bOK = True
                                End If
                            End If
                        End Using


                        If bOK = False Then
                            Using oBlago As Object = New HDABase(sPROVIDER, 120)
                                oBlago._sSQL = "update blagoloc set znabcena=" & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & ",dznabcena=" & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & " where sifrablagal='" & mDic._VrniSQLNiz(tmpHT._Vsebina) & "' and (znabcena=0 or dznabcena=0)"
                                oBlago._ExecuteStoredProcedure()


                                HLovilecNapak._HisLogiranjeSpremb("Šifra " & tmpHT._Vsebina & " v šifrantu blagoloc je bila spremenjena nabavna cena " & mDic._PretvoriV_SQLDbl(mDic._VAR("CENIK1ZDDV", Me) / (1 + mDic._VAR("ZPROCDAVKA", Me) / 100)) & "!")
                            End Using
                        End If


                    End If
                End If
                drBrez = Nothing
            End If
            ' Normatives are replaced as a whole. The delete for the item and one INSERT per line
            ' of _objNormativiDT go through a single _ExecuteSqlTransaction call. _objNormativiDT
            ' is set to Nothing afterwards, so a later save writes no normatives until it is
            ' filled again.
            If UCase(_sTabeladic) = "BLAGO_GP" Or UCase(_sTabeladic) = "BLAGO_PIJACAZNORMCENIK_GP" Then
                If Not _objNormativiDT Is Nothing Then

                    ' ReDim sSQLL(1) makes two slots, and the delete goes into the last one. sSQLL
                    ' is then handed to _MojINSERT for each line before the whole array is run.
                    ReDim sSQLL(1)
                    arlInsert = New ArrayList
                    'izbriše obstoječi normativ
                    sSQLL(UBound(sSQLL)) = "delete from NORMATIV where sifrablaga='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                    For Each drN In _objNormativiDT.Rows
                        arlInsert.Clear()
                        moinsoOst2 = New INSERTTabele._MojInsObj("sifrablaga", mDic._VAR("SIFRABLAGA", Me), INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("podsifra", drN("podsifra").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("nazivn", drN("nazivn").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("opomban", drN("opomban").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("enotan", drN("enotan").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("standardn", drN("standardn").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        ' zapstn passes the raw value, while quantities and days pass through
                        ' JeNul, so NULL becomes 0.
                        moinsoOst2 = New INSERTTabele._MojInsObj("zapstn", drN("zapstn"), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kolicina", mDic.JeNul(drN("kolicina"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kalo", mDic.JeNul(drN("kalo"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("variantak", "", INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kolicina2", mDic.JeNul(drN("kolicina2"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        ' koncan is always 1 and is passed with TipOvejci.Brez, while variantak is
                        ' always empty.
                        moinsoOst2 = New INSERTTabele._MojInsObj("koncan", 1, INSERTTabele.TipOvejci.Brez)
                        arlInsert.Add(moinsoOst2)

                        moinsoOst2 = New INSERTTabele._MojInsObj("dan", mDic.JeNul(drN("dan"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("dan2", mDic.JeNul(drN("dan2"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("strosek1", drN("strosek1").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("strosek2", drN("strosek2").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)


                        INSERTTabele._MojINSERT("NORMATIV", arlInsert, "P", sSQLL)


                    Next
                    Using oSTStoreLOC = New HDABase("P", 120)
                        oSTStoreLOC._ExecuteSqlTransaction(sSQLL, "")
                    End Using
                    sSQLL = Nothing


                    _objNormativiDT = Nothing

                End If

            ElseIf UCase(_sTabeladic) = "BLAGO" Then
                If Not _objNormativiDT Is Nothing Then
                    ReDim sSQLL(1)
                    'izbriše obstoječi normativ
                    arlInsert = New ArrayList
                    sSQLL(UBound(sSQLL)) = "delete from NORMATIV where sifrablaga='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                    ' The BLAGO branch builds the same lines as the BLAGO_GP branch. It first
                    ' sorts the normative grid by zapstn, ascending.
                    _objNormativiDGV.Sort(_objNormativiDGV.Columns("zapstn"), System.ComponentModel.ListSortDirection.Ascending)
                    For Each drO In _objNormativiDT.Rows
                        arlInsert.Clear()
                        moinsoOst2 = New INSERTTabele._MojInsObj("sifrablaga", mDic._VAR("SIFRABLAGA", Me), INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("podsifra", drO("podsifra").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("nazivn", drO("nazivn").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("opomban", drO("opomban").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("enotan", drO("enotan").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("standardn", drO("standardn").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("zapstn", drO("zapstn"), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kolicina", mDic.JeNul(drO("kolicina"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kalo", mDic.JeNul(drO("kalo"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("variantak", "", INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("kolicina2", mDic.JeNul(drO("kolicina2"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("koncan", 1, INSERTTabele.TipOvejci.Brez)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("dan", mDic.JeNul(drO("dan"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("dan2", mDic.JeNul(drO("dan2"), 0), INSERTTabele.TipOvejci.Stevilo)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("strosek1", drO("strosek1").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)
                        moinsoOst2 = New INSERTTabele._MojInsObj("strosek2", drO("strosek2").ToString, INSERTTabele.TipOvejci.Niz)
                        arlInsert.Add(moinsoOst2)


                        INSERTTabele._MojINSERT("NORMATIV", arlInsert, "P", sSQLL)

                    Next


                    Using oSTStoreLOC = New HDABase("P", 120)
                        oSTStoreLOC._ExecuteSqlTransaction(sSQLL, "")
                    End Using
                    sSQLL = Nothing


                    _objNormativiDT = Nothing

                End If
            End If

            ' For the item tables, the BLAGNAZ row for the item and Y_TIP is deleted and then
            ' written again only if Y_NAZIV is non-empty. Clearing Y_NAZIV therefore removes the
            ' extra name for that type.
            If UCase(_sSifrant) = "BLAGO" Or UCase(_sSifrant) = "BLAGO_GP" Or UCase(_sSifrant) = "BLAGO_GR" Or _sTabeladic = "BLAGO_4000" Or UCase(_sSifrant) = "BLAGO_ENOST" Then
                Using oBlago = New HDABase("P", 120)
                    oBlago._sSQL = "delete from blagnaz where sifrablaga='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "' and tip='" & mDic._VrniSQLNiz(mDic._VAR("Y_TIP", Me)) & "'"
                    oBlago._ExecuteStoredProcedure()
                End Using

                If mDic._VAR("Y_NAZIV", Me) <> "" Then
                    ' With RTB_DGV_STOLPEC in BLAGO or BLAGO_GR, the name column takes the RTF of
                    ' the first RichTextBox. Y_NAZIV then only decides whether a row is written.
                    If (_sTabeladic.ToUpper = "BLAGO" Or _sTabeladic.ToUpper = "BLAGO_GR") And CBool(AppVars._VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False)) = True Then


                        aKontrole = Me.Controls.Find("RichTextBox", True)
                        Using oBlago = New HDABase("P", 120)
                            ' The VALUES list has no column names. Its order is item code, type,
                            ' name, unit, title and variant, which the BLAGNAZ columns have to
                            ' follow.
                            oBlago._sSQL = "INSERT INTO BLAGNAZ VALUES('" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_TIP", Me)) & "','" & mDic._VrniSQLNiz(CType(aKontrole(0), RichTextBox).Rtf.ToString) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_MERSKAENOT", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_NASLOVNAZ", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_VARIANTAS", Me)) & "')"
                            oBlago._ExecuteStoredProcedure()
                        End Using

                    Else
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "INSERT INTO BLAGNAZ VALUES('" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_TIP", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_NAZIV", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_MERSKAENOT", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_NASLOVNAZ", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_VARIANTAS", Me)) & "')"
                            oBlago._ExecuteStoredProcedure()
                        End Using

                    End If


                End If

                Using oBlago = New HDABase("P", 120)

                    ' MINZALOGA in BLAGOLOC is overwritten from Y_MINZALOGA on every save of these
                    ' tables, for new and existing items alike.
                    oBlago._sSQL = "UPDATE BLAGOLOC SET MINZALOGA=" & mDic._PretvoriV_SQLDbl(mDic._VAR("Y_MINZALOGA", Me)) & " WHERE SIFRABLAGAL='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"

                    oBlago._ExecuteStoredProcedure()
                End Using

                ' VNOSNABCENEF4 also copies Y_ZNABCENA into znabcena.
                If CBool(AppVars._VARGLOB("VNOSNABCENEF4", "L", Nothing, False)) = True Then
                    Using oBlago = New HDABase("P", 120)

                        oBlago._sSQL = "UPDATE BLAGOLOC SET znabcena=" & mDic._PretvoriV_SQLDbl(mDic._VAR("Y_ZNABCENA", Me)) & " WHERE SIFRABLAGAL='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                        oBlago._ExecuteStoredProcedure()
                    End Using
                End If

                If UCase(_sTabeladic) = "BLAGO_HRANASUROVINEKUHINJE_GP" Then
                    Using oBlago = New HDABase("P", 120)

                        ' For BLAGO_HRANASUROVINEKUHINJE_GP, the single Y_MZNABCENA value goes
                        ' into both znabcena and mznabcena, together with the DatumZNab date.
                        oBlago._sSQL = "UPDATE BLAGOLOC SET znabcena=" & mDic._PretvoriV_SQLDbl(mDic._VAR("Y_MZNABCENA", Me)) & ", mznabcena=" & mDic._PretvoriV_SQLDbl(mDic._VAR("Y_MZNABCENA", Me)) & ", DatumZNab=" & mDic._PretvoriV_SQLDatum(mDic._VAR("Y_DATUMZNAB", Me), False) & " WHERE SIFRABLAGAL='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                        oBlago._ExecuteStoredProcedure()
                    End Using
                End If

                ' The Y_ fields are emptied after their values are written, so the next record on
                ' the same form does not inherit them.
                mDic._VAR("Y_TIP", Me, "")
                mDic._VAR("Y_NAZIV", Me, "")
                mDic._VAR("Y_MERSKAENOT", Me, "")
                mDic._VAR("Y_VARIANTAS", Me, "")
                mDic._VAR("Y_NASLOVNAZ", Me, "")

                ' With this setting, the item name is copied into the opis of the SKUPAJNARK and
                ' SKUPAJNARD rows for the item. The same setting also keeps the form from being
                ' reset below.
                If CBool(AppVars._VARGLOB("PAMI", "L", Nothing, False)) = True Then

                    Using oBlago = New HDABase("P", 120)
                        oBlago._sSQL = "UPDATE SKUPAJNARK SET opis='" & mDic._VrniSQLNiz(mDic._VAR("naziv", Me)) & "' WHERE SIFRABLAGA='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                        oBlago._ExecuteStoredProcedure()
                    End Using
                    Using oBlago = New HDABase("P", 120)
                        oBlago._sSQL = "UPDATE SKUPAJNARD SET opis='" & mDic._VrniSQLNiz(mDic._VAR("naziv", Me)) & "' WHERE SIFRABLAGA='" & mDic._VrniSQLNiz(mDic._VAR("SIFRABLAGA", Me)) & "'"
                        oBlago._ExecuteStoredProcedure()
                    End Using


                End If

            ElseIf UCase(_sSifrant) = "STRANKE" Then
                Using oBlago = New HDABase("P", 120)
                    ' STRNAZ is replaced the same way as BLAGNAZ: a delete by sifra, then an
                    ' insert only when Y_NAZIV is non-empty.
                    oBlago._sSQL = "delete from STRNAZ where sifra='" & mDic._VrniSQLNiz(mDic._VAR("SIFRA", Me)) & "'"
                    oBlago._ExecuteStoredProcedure()
                End Using

                If mDic._VAR("Y_NAZIV", Me) <> "" Then
                    Using oBlago = New HDABase("P", 120)
                        oBlago._sSQL = "INSERT INTO STRNAZ VALUES('" & mDic._VrniSQLNiz(mDic._VAR("SIFRA", Me)) & "','" & mDic._VrniSQLNiz(mDic._VAR("Y_NAZIV", Me)) & "')"
                        oBlago._ExecuteStoredProcedure()
                    End Using
                End If
                mDic._VAR("Y_NAZIV", Me, "")

            ElseIf UCase(_sSifrant) = "PREJETE_FAKTURE" Then
                ' Instalments are checked only when DPLACILA has a value. zaporedjepre is the
                ' escaped ZAPOREDJE, used as stevilka, while the zaporedje column is compared
                ' after trimming, so both filters use the form's ZAPOREDJE.
                If mDic._VAR("DPLACILA", Me) <> "" Then

                    nStran = 0
                    znesek_obro_pr = 0
                    zaporedjepre = mDic._VrniSQLNiz(mDic._VAR("zaporedje", Me))
                    Using moPSql = New HDABase("P", 120)
                        moPSql._sSQL = "SElECT COUNT(*) FROM obrokiplac_PR where stevilka='" + zaporedjepre + "' and ltrim(zaporedje)='" + mDic._VrniSQLNiz(Trim(mDic._VAR("ZAPOREDJE", Me))) + "'"
                        moPSql._FillDataReader()
                        If moPSql._objDataReader.HasRows Then
                            moPSql._objDataReader.Read()
                            nStran = CInt(mDic.JeNul(moPSql._objDataReader(0), 0))
                        Else
                            nStran = 0
                        End If
                    End Using
                    ' With existing instalments, the code takes the first of znesek_PR, NABAVA_EU
                    ' and NABAVA_OSTALO that is non-zero and differs from their sum. The gap is
                    ' that amount minus the sum: for example, znesek_PR 1000 with instalments
                    ' totalling 600 gives 400. A sum equal to or above the amount leaves the gap
                    ' at 0 or negative, and nothing is added.
                    If nStran <> 0 Then

                        Using moPSql = New HDABase("P", 120)
                            moPSql._sSQL = "SElECT SUM(ZNESEK) FROM obrokiplac_PR where stevilka='" + zaporedjepre + "' and ltrim(zaporedje)='" + mDic._VrniSQLNiz(Trim(mDic._VAR("ZAPOREDJE", Me))) + "'"
                            moPSql._FillDataReader()
                            If moPSql._objDataReader.HasRows Then
                                moPSql._objDataReader.Read()
                                znesek_obro_pr = mDic.JeNul(moPSql._objDataReader(0), 0)

                            Else
                                znesek_obro_pr = 0
                            End If
                        End Using
                        If CDbl(znesek_obro_pr) <> mDic._VAR("znesek_PR", Me) And mDic._VAR("znesek_PR", Me) <> 0 Then
                            'preverjamo ali je vsota obrokov enaka znesku računa

                            dydpv_razlika = mDic._VAR("znesek_PR", Me) - znesek_obro_pr


                        ElseIf CDbl(znesek_obro_pr) <> mDic._VAR("NABAVA_EU", Me) And mDic._VAR("NABAVA_EU", Me) <> 0 Then
                            'na enak način preverjamo za EU

                            dydpv_razlika = mDic._VAR("NABAVA_EU", Me) - znesek_obro_pr

                        ElseIf CDbl(znesek_obro_pr) <> mDic._VAR("NABAVA_OSTALO", Me) And mDic._VAR("NABAVA_OSTALO", Me) <> 0 Then
                            'na enak način preverjamo za Ostalo
                            dydpv_razlika = mDic._VAR("NABAVA_OSTALO", Me) - znesek_obro_pr

                        End If
                        If dydpv_razlika > 0 Then


                            If mDic._VAR("znesek_PR", Me) <> 0 Then
                                Using moPSql = New HDABase("P", 120)
                                    ' The added row carries the gap as its amount and the full
                                    ' invoice amount in a later column, together with the supplier
                                    ' and the invoice, payment and due dates. The full-amount
                                    ' column follows the same znesek_PR, NABAVA_EU, NABAVA_OSTALO
                                    ' order.
                                    moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(dydpv_razlika) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("znesek_PR", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                    moPSql._ExecuteStoredProcedure()
                                End Using


                            ElseIf mDic._VAR("NABAVA_EU", Me) <> 0 Then
                                Using moPSql = New HDABase("P", 120)
                                    moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(dydpv_razlika) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_EU", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                    moPSql._ExecuteStoredProcedure()
                                End Using


                            ElseIf mDic._VAR("NABAVA_OSTALO", Me) <> 0 Then
                                Using moPSql = New HDABase("P", 120)
                                    moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(dydpv_razlika) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_OSTALO", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                    moPSql._ExecuteStoredProcedure()
                                End Using


                            End If
                        End If

                    Else

                        ' Without existing instalments, one row for the full amount is added. It
                        ' takes the first non-zero of znesek_PR, NABAVA_EU and NABAVA_OSTALO; when
                        ' all three are zero, nothing is added.
                        If mDic._VAR("znesek_PR", Me) <> 0 Then
                            Using moPSql = New HDABase("P", 120)

                                moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(mDic._VAR("znesek_PR", Me)) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("znesek_PR", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                moPSql._ExecuteStoredProcedure()
                            End Using

                        ElseIf mDic._VAR("NABAVA_EU", Me) <> 0 Then
                            Using moPSql = New HDABase("P", 120)

                                moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_EU", Me)) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_EU", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                moPSql._ExecuteStoredProcedure()
                            End Using

                        ElseIf mDic._VAR("NABAVA_OSTALO", Me) <> 0 Then
                            Using moPSql = New HDABase("P", 120)

                                moPSql._sSQL = "insert into obrokiplac_PR values('" + mDic._VrniSQLNiz(LTrim(mDic._VAR("ZAPOREDJE", Me))) + "','" + zaporedjepre + "','','" + mDic._VrniSQLNiz(mDic._VAR("STRANKA_PR", Me)) + "'," + mDic._PretvoriV_SQLDatum(mDic._VAR("datum_RAC", Me), False) + "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_OSTALO", Me)) + ",0,''," & mDic._PretvoriV_SQLDatum(mDic._VAR("DPLACILA", Me), False) & "," + mDic._PretvoriV_SQLDbl(mDic._VAR("NABAVA_OSTALO", Me)) + ", ''," + mDic._PretvoriV_SQLDatum(mDic._VAR("VALUTA_PR", Me), False) + ")"
                                moPSql._ExecuteStoredProcedure()
                            End Using

                        End If

                    End If


                Else


                End If
            End If

            ' When the form is not returning a value, it stays open for the next record. The key
            ' is cleared, the fields are reloaded through _Napolni, and a next code may be
            ' proposed.
            If _bVrniVred = False Then


                ' SERVIS, and the setting that copies names into SKUPAJNARK, skip the whole reset,
                ' so the saved record stays on screen.
                If CBool(AppVars._VARGLOB("PAMI", "L", Nothing, False)) = False And UCase(_sSifrant) <> "SERVIS" Then
                    _sVrednost = ""
                    tmpHT._Vsebina = ""

                    _Napolni(_sVrednost, Nothing)

                    If UCase(_sSifrant) = "BLAGO" Then
                        ' With MAXSIFRABLAGA, the next item code is the highest numeric SIFRABLAGA
                        ' plus one, right-aligned to the DOLZINASIFREB width. A maximum of 457
                        ' with width 6 gives "   458". An empty table gives JeNul 0, so the first
                        ' code is 1.
                        If CBool(AppVars._VARGLOB("MAXSIFRABLAGA", "L", Nothing, False)) = True Then

                            Using oBlago = New HDABase("P", 120)
                                oBlago._sSQL = "SELECT MAX(SIFraBLAGA) FROM BLAGO where isnumeric(sifrablaga)=1"
                                oBlago._FillDataReader()
                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    cVrednostB = mDic.JeNul(oBlago._objDataReader(0), 0)

                                Else
                                    cVrednostB = "0"
                                End If
                            End Using

                            If IsNumeric(cVrednostB) Then
                                _sVrednost = SplosneFinP._Right(Space(40) & Val(cVrednostB) + 1, CInt(AppVars._VARGLOB("DOLZINASIFREB", "N", Nothing, False)))
                                tmpHT._Vsebina = SplosneFinP._Right(Space(40) & Val(cVrednostB) + 1, CInt(AppVars._VARGLOB("DOLZINASIFREB", "N", Nothing, False)))
                                _Napolni(_sVrednost, Nothing)
                                mDic._VAR("Y_TIP", Me, "")
                            End If
                        End If
                    ElseIf UCase(_sSifrant) = "STRANKE" Then
                        Using oBlago = New HDABase("P", 120)
                            ' STRANKE proposes the highest numeric code not starting with "0",
                            ' plus one, right-aligned to 8 characters. It marks the key NOV so the
                            ' next save inserts.
                            oBlago._sSQL = "SELECT MAX(SIFra) FROM stranke where SUBSTRING (sifra,1,1)<>'0' AND isnumeric(sifrA)=1"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                cVrednostB = oBlago._objDataReader(0).ToString()
                            Else
                                cVrednostB = "0"
                            End If
                        End Using
                        If IsNumeric(cVrednostB) Then
                            mDic._VrniHitext("sifra", Me, "HiText")._Vsebina = SplosneFinP._Right(Space(8) & Val(cVrednostB) + 1, 8)
                            mDic._VrniHitext("sifra", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                        End If

                    ElseIf UCase(_sSifrant) = "GOST" Then
                        Using oBlago = New HDABase("P", 120)
                            ' GOST reads the maximum as a scalar through _Izvedi_Sql. ID_GOST then
                            ' gets the next number in 8 characters.
                            oBlago._sSQL = "SELECT MAX(ID_GOST) FROM gost where SUBSTRING (ID_GOST,1,1)<>'0' AND isnumeric(ID_GOST)=1"
                            cVrednostB = oBlago._Izvedi_Sql().ToString
                        End Using

                        If IsNumeric(cVrednostB) Then
                            mDic._VrniHitext("ID_GOST", Me, "HiText")._Vsebina = SplosneFinP._Right(Space(8) & Val(cVrednostB) + 1, 8)
                            mDic._VrniHitext("ID_GOST", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                        End If
                    Else
                        ' Other registers only relabel the key as STAR. The _sTabeladic chain
                        ' below may still set another field to NOV.
                        tmpHT._OpisSifre = "STAR"
                    End If

                    ' MAX always returns one row, so HasRows is true even on an empty table; JeNul
                    ' turns the NULL into 0 and the first id is 1. The Else branches here and
                    ' below run only when the reader returns no row at all.
                    If UCase(_sTabeladic) = "BLAGO_RIP" Then
                        _sVrednost = ""
                        tmpHT._Vsebina = ""
                        _Napolni(_sVrednost, Nothing)

                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(id) FROM BLAGO_RIP"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ID", Me, mDic.JeNul(oBlago._objDataReader(0), 0) + 1)

                            Else

                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        tmpHT._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "POTNIK_PROV" Then

                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(id) FROM POTNIK_PROV "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ID", Me, mDic.JeNul(oBlago._objDataReader(0), 0) + 1)

                            Else

                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"
                    ElseIf UCase(_sTabeladic) = "POT" Then
                        Dim zap As String
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(SIFRA) FROM POT "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                ' POT pads the next SIFRA to 7 characters, and the padding absorbs
                                ' the leading space Str adds to a positive number. zap is then the
                                ' highest zap within the form's obrenota plus one, or "1" when
                                ' that group has none.
                                mDic._VAR("SIFRA", Me, SplosneFinP._Right(Space(7) & Str(mDic.JeNul(oBlago._objDataReader(0), 0) + 1), 7))

                            Else
                                mDic._VAR("SIFRA", Me, SplosneFinP._Right(Space(7) & "1", 7))
                            End If
                        End Using
                        mDic._VrniHitext("SIFRA", Me, "HiText")._OpisSifre = "NOV"
                        zap = "1"
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "select max(zap) from pot where obrenota='" & mDic._VrniSQLNiz(mDic._VAR("obrenota", Me)) & "'"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                If oBlago._objDataReader(0).ToString <> "" Then
                                    zap = oBlago._objDataReader(0) + 1
                                End If
                            End If
                        End Using
                        mDic._VAR("zap", Me, zap)

                    ElseIf UCase(_sTabeladic) = "PREJETE_FAKTURE" Then
                        Using oPotSQL = New HDABase("P", 120)

                            ' The cast to int makes MAX numeric, so " 9" and "10" compare as
                            ' numbers. The next ZAPOREDJE is padded to 13 characters.
                            oPotSQL._sSQL = "SELECT MAX(cast(ZAPOREDJE as int)) FROM PREJETE_FAKTURE "

                            oPotSQL._FillDataReader()
                            If oPotSQL._objDataReader.HasRows Then
                                oPotSQL._objDataReader.Read()
                                mDic._VAR("zaporedje", Me, SplosneFinP._Right(Space(13) & Str(mDic.JeNul(oPotSQL._objDataReader(0), 0) + 1), 13))

                            Else
                                mDic._VAR("zaporedje", Me, SplosneFinP._Right(Space(13) & "1", 13))
                            End If
                        End Using
                        mDic._VrniHitext("zaporedje", Me, "HiText")._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "BONI_DELAVCI" Then
                        Using oPotSQL = New HDABase("P", 120)
                            oPotSQL._sSQL = "SELECT MAX(ZAP_ST) FROM BONI_DELAVCI "
                            oPotSQL._FillDataReader()
                            If oPotSQL._objDataReader.HasRows Then
                                oPotSQL._objDataReader.Read()
                                mDic._VAR("ZAP_ST", Me, mDic.JeNul(oPotSQL._objDataReader(0), 0) + 1)

                            Else
                                mDic._VAR("ZAP_ST", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("ZAP_ST", Me, "HiText")._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "SIF_RAZVOZ" Then
                        Using oBlago = New HDABase("P", 120)

                            oBlago._sSQL = "SELECT MAX(id) FROM SIF_RAZVOZ "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                ' SIF_RAZVOZ and CENIKDIM pad the next id to 7 characters. The
                                ' Else branch sets a bare 1 without padding.
                                mDic._VAR("ID", Me, SplosneFinP._Right(Space(7) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 7))

                            Else
                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"
                    ElseIf UCase(_sTabeladic) = "NAROCANJE" Then
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(id) FROM NAROCANJE "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ID", Me, mDic.JeNul(oBlago._objDataReader(0), 0) + 1)

                            Else
                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"
                    ElseIf UCase(_sTabeladic) = "CENIKDIM" Then

                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(id) FROM CENIKDIM "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ID", Me, SplosneFinP._Right(Space(7) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 7))

                            Else
                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "CENIKDAT" Then

                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(ZAP) FROM CENIKDAT WHERE ISNUMERIC(ZAP)=1 "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ZAP", Me, SplosneFinP._Right(Space(7) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 7))

                            Else
                                mDic._VAR("ZAP", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("ZAP", Me, "HiText")._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "PROJEKT" Then
                        If CBool(AppVars._VARGLOB("BLT", "L", Nothing, False)) Then
                            Using oBlago = New HDABase("P", 120)
                                ' With the setting tested here, only the last five characters of
                                ' SIFRA are compared. The new SIFRA is that number plus one,
                                ' padded to 13 characters. For example, a maximum ending in
                                ' "00042" gives "43" right-aligned, without the leading part of
                                ' the old code.
                                oBlago._sSQL = "SELECT MAX(RIGHT(SIFRA,5)) FROM PROJEKT WHERE ISNUMERIC(RIGHT(SIFRA,5))=1 "
                                oBlago._FillDataReader()
                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    mDic._VAR("SIFRA", Me, SplosneFinP._Right(Space(13) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 13))
                                Else
                                    mDic._VAR("SIFRA", Me, 1)
                                End If

                            End Using
                        Else
                            Using oBlago = New HDABase("P", 120)
                                oBlago._sSQL = "SELECT MAX(SIFRA) FROM PROJEKT WHERE ISNUMERIC(SIFRA)=1 "
                                oBlago._FillDataReader()
                                If oBlago._objDataReader.HasRows Then
                                    oBlago._objDataReader.Read()
                                    mDic._VAR("SIFRA", Me, SplosneFinP._Right(Space(13) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 13))
                                Else
                                    mDic._VAR("SIFRA", Me, 1)
                                End If

                            End Using
                        End If

                    ElseIf UCase(_sTabeladic) = "STIZGLAVE" Then
                        _sVrednost = ""
                        tmpHT._Vsebina = ""
                        _Napolni(_sVrednost, Nothing)
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(id) FROM STIZGLAVE"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("ID", Me, mDic.JeNul(oBlago._objDataReader(0), 0) + 1)

                            Else

                                mDic._VAR("ID", Me, 1)
                            End If
                        End Using
                        tmpHT._OpisSifre = "NOV"

                    ElseIf UCase(_sTabeladic) = "SERVISKARTOTEKA" Then
                        _sVrednost = ""
                        tmpHT._Vsebina = ""
                        _Napolni(_sVrednost, Nothing)
                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "SELECT MAX(ZAP_ST) FROM SERVISKARTOTEKA"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                ' The maximum goes through CStr and CDbl before one is added, so a
                                ' text value such as "  41" becomes 42, padded to 10 characters.
                                mDic._VAR("ZAP_ST", Me, SplosneFinP._Right(Space(10) & CStr(CDbl(CStr(mDic.JeNul(oBlago._objDataReader(0), 0))) + 1), 10))

                            Else

                                mDic._VAR("ZAP_ST", Me, SplosneFinP._Right(Space(10) & "1", 10))
                            End If
                        End Using
                        tmpHT._OpisSifre = "NOV"
                    ElseIf UCase(_sTabeladic) = "ETDRPV" Then
                        Using oBlago = New HDABase("P", 120)

                            ' ETDRPV numbering skips numbers with D, B, Z or N in the fifth
                            ' position. The edit check at the start inspects the same position for
                            ' N, Z and D.
                            oBlago._sSQL = "SELECT MAX(STEVILKA) FROM ETDRPV WHERE SUBSTRING(STEVILKA,5,1)<>'D' AND SUBSTRING(STEVILKA,5,1)<>'B' AND SUBSTRING(STEVILKA,5,1)<>'Z' AND SUBSTRING(STEVILKA,5,1)<>'N' "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                mDic._VAR("STEVILKA", Me, SplosneFinP._Right(Space(13) & mDic.JeNul(oBlago._objDataReader(0), 0) + 1, 13))

                            Else
                                mDic._VAR("STEVILKA", Me, 1)
                            End If
                        End Using
                        mDic._VrniHitext("STEVILKA", Me, "HiText")._OpisSifre = "NOV"
                    ElseIf UCase(_sSifrant) = "STRANKA_SUPERRABATI" Then
                        ' STRANKA_SUPERRABATI reads its maximum from the same target as STRANKE.
                        ' It switches to provider "C" and sets AppVars._gsCilj when GPSTRANKEIP is
                        ' non-empty.
                        Dim cProvider = "P"
                        If AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                            AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                            cProvider = "C"
                        End If

                        Using oBlago = New HDABase(cProvider, 120)
                            oBlago._sSQL = "SELECT MAX(SIFRA_RABATA) FROM STRANKA_SUPERRABATI where SUBSTRING (SIFRA_RABATA,1,1)<>'0' AND isnumeric(SIFRA_RABATA)=1"
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                cVrednostB = CStr(mDic.JeNul(oBlago._objDataReader(0), 0))
                            Else
                                cVrednostB = "0"
                            End If
                        End Using
                        If IsNumeric(cVrednostB) Then
                            mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._Vsebina = SplosneFinP._Right(Space(8) & Val(cVrednostB) + 1, 8)
                            mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                        End If

                        mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._OpisSifre = "NOV"

                    ElseIf UCase(_sSifrant) = "SERVIS" Then

                        cVrednostB = ""


                        Using oBlago = New HDABase("P", 120)
                            oBlago._sSQL = "select max(stevilka) from servis where left(stevilka,4)='" & mDic._MyYear(Now.Date) & "' "
                            oBlago._FillDataReader()
                            If oBlago._objDataReader.HasRows Then
                                oBlago._objDataReader.Read()
                                cVrednostB = oBlago._objDataReader(0).ToString()

                            End If
                        End Using
                        If cVrednostB = "" Then
                            cVrednostB = mDic._MyYear(Now.Date) & "000000001"
                        Else
                            cVrednostB = Trim(Str(Val(cVrednostB) + 1))
                        End If

                        mDic._VAR("stevilka", Me, cVrednostB)

                        mDic._VrniHitext("stevilka", Me, "HiText")._OpisSifre = "NOV"

                        mDic._VAR("sifradela", Me, "")
                        mDic._VAR("dodatenopis", Me, "")
                        mDic._VAR("kolicina", Me, 1)
                        mDic._VAR("minutaza", Me, 0)
                    End If
                End If
            End If


            ' When tabs are in use, the first tab is selected so the next record starts on it.
            If _bUporTab Then

                Dim ctlTabControl As Control()

                ctlTabControl = Me.Controls.Find("HisTabControl", True)

                If ctlTabControl.Length > 0 Then
                    Dim HisTabControl As TabControl
                    HisTabControl = ctlTabControl(0)
                    HisTabControl.SelectedIndex = 0
                End If
            End If

            tmpHT.Focus()

            If _bVrniVred = True Then

                ' When the KODA key was swapped for SIFRABLAGA at the start, the KODA field
                ' becomes the key again and its content is returned in _sVrednost.
                If sCaption = "KODA" And _sSifrant = "BLAGO" Then

                    tmpHT = mDic._VrniHitext("KODA", Me, "HiText")
                    _sVrniKey = "KODA"
                    tmpHT._StaraVred = ""
                    _sVrednost = tmpHT._Vsebina
                End If
                Me.Tag = ""
                ' Hide keeps the form object alive, so _sVrednost and the fields remain readable
                ' after the save. Tag is cleared first.
                Me.Hide()
            End If
        Catch ex As Exception
            ' Every exception is logged with its full text. The error message is shown only when i
            ' is non-zero, because with i at 0 Finally shows its own message, so the user gets one
            ' of the two.
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString, False)
            If i <> 0 Then
                mDic._MojMsg(Prevodi._Prevedi("Napaka pri shranjevanju: ") & ex.Message, "Pozor", _
                          MessageBoxButtons.OK, MessageBoxIcon.Error, _
                          MessageBoxDefaultButton.Button1, "", "")
            End If
        Finally
            ' Finally also runs on each Exit Sub. The validation returns all leave i at 0, so they
            ' are followed by the not-updated message too.
            If i = 0 Then
                mDic._MojMsg(Prevodi._Prevedi("Zapisa ni ažuriralo!"), "Pozor", _
                          MessageBoxButtons.OK, MessageBoxIcon.Error, _
                          MessageBoxDefaultButton.Button1, "", "")
            End If

            hisHTL = Nothing
            tmpHT = Nothing
            aKontrole = Nothing
            ' dt is cleared and disposed on every path, including early returns.
            dt.Clear()
            dt.Dispose()
            dt = Nothing

        End Try

    End Sub

End Class
