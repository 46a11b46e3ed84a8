' Handles clicks on the grid's context menu. It picks an action first by the upper-cased list name
' in _sSifrant and then by the integer in the clicked item's Tag. For BLAGO it opens stock, card
' and document views, switches activity, deletes, regroups, copies, reloads and prints articles.
' For STRANKE it offers similar activity switching, ledger views and envelope printing. Most
' actions either read the key of the current row through _CurrentRowDR or walk SelectedRows mapped
' to backing DataTable rows by _GetDataTableRow. They then change the in-memory row and run a
' matching SQL statement on a short-lived HDABase, so the grid and the table change together.
Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    Private Sub _DataGridViewCMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim str As String
        Dim dgvR As DataGridViewRow
        ' DirectCast throws if the sender is not a ToolStripMenuItem. A Tag value with no matching
        ' Case below does nothing.
        Dim objSender As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        ' Upper-casing lets any casing of BLAGO or STRANKE match. Any other list name falls
        ' through without action.
        Select Case _sSifrant.ToUpper

            Case "BLAGO"

                Select Case CInt(objSender.Tag)

                    Case 1 'Nova skupina
                        ' Case 24 makes this same call: _Sifget on BLAGO keyed by SIFRABLAGA with
                        ' an empty starting key.
                        Call _Sifget("BLAGO", "SIFRABLAGA", sender, "", False, _
                        False, "", False, False, False)

                    Case 2 'Gleda zaloge v skladiscih

                        ' str is reset so that, with no current row (_Position is -1), the empty
                        ' check below shows the message instead of reusing a value from earlier.
                        str = ""

                        If _objDataGridView._Position <> -1 Then

                            str = _objDataGridView._CurrentRowDR("sifrablaga")

                        End If

                        If str <> "" Then
                            ' Cases 2 and 3 differ only in this Boolean: False here, True in Case
                            ' 3.
                            Call _SpecifikacijaBlagaSklad(str, False)
                        Else
                            Call _MojMsg(_Prevedi("Nepravilen zapis!"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                        End If


                    Case 3 'gleda prometa v skladiscih

                        str = ""

                        If _objDataGridView._Position <> -1 Then

                            str = _objDataGridView._CurrentRowDR("sifrablaga")

                        End If

                        If str <> "" Then
                            Call _SpecifikacijaBlagaSklad(str, True)
                        Else
                            Call _MojMsg(_Prevedi("Nepravilen zapis!"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                        End If


                    Case 5  'Kartica zalog / grid

                        str = ""

                        If _objDataGridView._Position <> -1 Then str = _objDataGridView._CurrentRowDR("sifrablaga")

                        If str <> "" Then

                            ' Cases 5 and 6 differ only in the eighth argument, which is False
                            ' here and True in Case 6.
                            Call _Kartice_Grid(Nothing, str, "", "", False, False, "", False, False, False, False)

                        Else

                            Call _MojMsg(_Prevedi("Kartica artikla ne obstaja!"), "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")

                        End If

                    Case 6  'Kartica zalog z vrednostjo / grid

                        str = ""

                        If _objDataGridView._Position <> -1 Then str = _objDataGridView._CurrentRowDR("sifrablaga")

                        If str <> "" Then

                            Call _Kartice_Grid(Nothing, str, "", "", False, False, "", True, False, False, False)

                        Else

                            Call _MojMsg(_Prevedi("Kartica artikla ne obstaja!"), "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")

                        End If


                    Case 7 'Pogled dokumentacije 
                        ' This case tests the grid's CurrentRow and its State instead of
                        ' _Position. A row whose State is None counts as no row. The row's
                        ' DOKUMENTACIJA value becomes the key, with Me rather than the menu item
                        ' as sender.
                        If _objDataGridView.CurrentRow IsNot Nothing AndAlso _objDataGridView.CurrentRow.State <> DataGridViewElementStates.None Then
                            Call _Sifget("DOKUMENTACIJA", "SIFRA", Me, _objDataGridView._CurrentRowDR("DOKUMENTACIJA").ToString(), _
                            False, False, "", False, False, False)
                        Else
                            Call _MojMsg(_Prevedi("Nepravilen zapis!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                        End If
                    Case 9 'Aktiviraj/Deaktiviraj
                        ' Each selected grid row is mapped by its index to its backing DataTable
                        ' row. Each row is flipped independently. For example, with one active and
                        ' one inactive row selected, the first becomes 0 and is logged as
                        ' inactive, and the second becomes 1 and is logged as active. A mixed
                        ' selection is therefore swapped, not set to one common value.
                        For Each dgvR In _objDataGridView.SelectedRows
                            str = _objDataGridView._GetDataTableRow(dgvR.Index)("sifrablaga").ToString
                            If _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = True Then  'deaktivacija
                                ' The in-memory row is changed before the UPDATE runs, so the grid
                                ' already shows the new state when the statement executes.
                                _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = 0

                                Using cn As New HDABase("P", 120)
                                    ' Single quotes in the key are doubled so the SQL literal
                                    ' stays intact. Every key embedded in SQL in this method uses
                                    ' the same escape.
                                    cn._sSQL = "update blago set aktivna=0 where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using

                                ' One history entry is written per changed row, naming the key and
                                ' the list.
                                Call _HisLogiranjeSpremb("Šifri " + str + " v šifrantu " + _sSifrant + " je bila spremenjena aktivnost v NEAKTIVNO!")

                            Else  'aktivacija

                                _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = 1

                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "update blago set aktivna=1 where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using


                                Call _HisLogiranjeSpremb("Šifri " + str + " v šifrantu " + _sSifrant + " je bila spremenjena aktivnost v AKTIVNO!")

                            End If

                        Next dgvR
                        ' Refresh only repaints the changed aktivna values. The data is not
                        ' queried again.
                        _objDataGridView.Refresh()

                    Case 10 'Izbris artikla

                        Dim sZapisi As Boolean = False
                        Dim stxtSifra As String = ""
                        Dim objPocakaj As Pocakaj
                        ' The wait form stays up for the whole selection loop. It is closed and
                        ' disposed at the end of this case.
                        objPocakaj = New Pocakaj
                        objPocakaj.Show()
                        objPocakaj._sNaslov = "Kontrola prometa - zbiram podatke"
                        objPocakaj._Spremeni("1")


                        For Each dgvR In _objDataGridView.SelectedRows
                            str = _objDataGridView._GetDataTableRow(dgvR.Index)("sifrablaga").ToString

                            ' A row is deleted only when _Kontrola_prometa returns True for its
                            ' key. Other selected rows are skipped without a message.
                            If _Kontrola_prometa(str, "BLAGO") = True Then
                                ' When a column is sorted, stxtSifra keeps the first five
                                ' characters of that column's value from the last deleted row. It
                                ' is used below as the search text after the reload.
                                If _objDataGridView.SortedColumn IsNot Nothing Then stxtSifra = _Left(_objDataGridView._GetDataTableRow(dgvR.Index)(_objDataGridView.SortedColumn.DataPropertyName).ToString, 5)
                                Using cn As New HDABase("P", 120)
                                    ' Five DELETE statements run one after another for the key,
                                    ' each on its own HDABase instance: blago, blagoLOC (keyed by
                                    ' sifrablagaL), SBLAGD, blagnaz and Datoteke_Binary.
                                    cn._sSQL = "DELETE FROM  blago where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using
                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "DELETE FROM  blagoLOC where sifrablagaL='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using

                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "DELETE FROM  SBLAGD where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using
                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "DELETE FROM  blagnaz where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using
                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "DELETE FROM  Datoteke_Binary where sifrablaga='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using

                                ' sZapisi marks that at least one row was deleted, so the reload
                                ' below runs only then.
                                sZapisi = True

                            End If

                        Next

                        If sZapisi Then
                            ' The grid is reloaded and the navigator count text is rebuilt as " od
                            ' " followed by the total row count.
                            _objDataGridView._Osvezi()
                            _objBindingNavigator.CountItem.Text = " od " & _objDataGridView._SteviloVsehVrstic

                            ' The box is cleared before the new text is set. Assigning the same
                            ' text again raises no TextChanged, but going through an empty value
                            ' does, even when stxtSifra equals the old text.
                            ToolStripTextBox1.Text = ""
                            ToolStripTextBox1.Text = stxtSifra
                        End If
                        objPocakaj.Close()
                        objPocakaj.Dispose()
                        objPocakaj = Nothing

                    Case 12 'Aktivacija

                    Case 14
                        str = ""
                        If _objDataGridView._Position <> -1 Then
                            str = _objDataGridView._CurrentRowDR("sifrablaga")
                        End If
                        If str <> "" Then

                        End If
                    Case 15 'dodaj sliko artikla na disku

                        ' strSliko stays empty when there is no current row, when the key is
                        ' empty, or when the query returns no row. Each of these leads to the
                        ' information message below.
                        Dim strSliko As String = ""
                        If _objDataGridView._Position <> -1 Then

                            str = ""
                            str = _objDataGridView._CurrentRowDR("sifrablaga").ToString
                            If str <> "" Then
                                Using NDA As New HDABase("P", 120)
                                    NDA._sSQL = "select SLIKAPOT FROM BLAGO WHERE SIFRABLAGA='" & Replace(str, "'", "''") & "'"
                                    NDA._FillDataReader()
                                    If NDA._objDataReader.HasRows = True Then
                                        NDA._objDataReader.Read()
                                        ' Only the first column of the first returned row is read:
                                        ' the SLIKAPOT value for this key.
                                        strSliko = NDA._objDataReader.Item(0).ToString
                                    End If

                                End Using


                            End If

                        End If

                        ' Process.Start with only FileName goes through the shell on .NET
                        ' Framework, so the path opens in the program associated with its
                        ' extension. A path that does not exist shows the error as a message.
                        If strSliko <> "" Then

                            Dim objProces As Process = New Process()
                            objProces.StartInfo.FileName = strSliko
                            Try
                                objProces.Start()
                            Catch ex As System.ComponentModel.Win32Exception
                                Call _MojMsg(ex.Message, "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                            End Try

                            ' Disposing the Process object releases only this handle. The program
                            ' started for the file keeps running.
                            objProces.Dispose()
                            objProces = Nothing

                        Else
                            Call _MojMsg("V šifrantu za ta artikel ni shranjena pot do slike na disku!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                        End If


                    Case 16 'slika artikla v bazi

                        str = ""

                        If _objDataGridView._Position <> -1 Then

                            str = _objDataGridView._CurrentRowDR("sifrablaga")

                        End If

                        If str <> "" Then
                        Else
                            Call _MojMsg(_Prevedi("Kartica artikla ne obstaja!"), "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
                        End If

                    Case 18 'Nova šifra GRUPE


                        Dim strNovaSifra As String = ""
                        ' Cancelling and entering nothing both leave all rows unchanged, because
                        ' Nothing and an empty string are both checked below.
                        strNovaSifra = _MojInputBox("Vpiši novo šifro grupe grupe:", "Vnos nove šifre grupe", _
                        "", "grupe", False, "grupeb", "sifra", "", "", "")

                        If strNovaSifra IsNot Nothing Then
                            If strNovaSifra <> "" Then
                                ' The entry passes through _JeCifraSifra with length 7 before it
                                ' is stored. Case 26 uses the same call with the DOLZINASIFREB
                                ' length.
                                strNovaSifra = _JeCifraSifra(strNovaSifra, 7)

                                For Each dgvR In _objDataGridView.SelectedRows

                                    str = _objDataGridView._GetDataTableRow(dgvR.Index)("sifrablaga").ToString

                                    ' BeginEdit and EndEdit make the new grupa value one committed
                                    ' edit of the DataRow. The matching UPDATE then runs for that
                                    ' row's key.
                                    _objDataGridView._GetDataTableRow(dgvR.Index).BeginEdit()
                                    _objDataGridView._GetDataTableRow(dgvR.Index)("grupa") = strNovaSifra
                                    _objDataGridView._GetDataTableRow(dgvR.Index).EndEdit()
                                    Using cn As New HDABase("P", 120)
                                        cn._sSQL = "update blago set grupa='" + Replace(strNovaSifra, "'", "''") + "' where sifrablaga='" + Replace(str, "'", "''") + "'"
                                        cn._ExecuteStoredProcedure()
                                    End Using

                                Next dgvR

                            End If
                        End If


                    Case 21 'Nastavitev tiskanje sifranta

                        ' The list name is passed upper-cased, as in the print case below.
                        Call _Nastavitev_SifrantPrintanje(_sSifrant.ToUpper)

                    Case 22  'Tiskanje šifranta

                        Call _TiskajSifrant(_sSifrant.ToUpper)
                        ' After printing, the form closes itself. It first closes its parent form
                        ' when there is one and this form is not an MDI child.
                        If Me.ParentForm IsNot Nothing And Not Me.IsMdiChild Then Me.ParentForm.Close()
                        Me.Close()

                    Case 24 'Poišči ŠIFRO
                        Call _Sifget("BLAGO", "SIFRABLAGA", sender, "", False, _
                         False, "", False, False, False)


                        'boldiramo pod(ali) podpod(podgrupo!!!! šifra)
                    Case 25
                        ' Reloads the current article from the database into its grid row after
                        ' _Sifget runs with that key.
                        Dim sSifra As String = ""
                        If _sSifrant.ToUpper = "BLAGO" Then
                            str = ""
                            sSifra = "SIFRABLAGA"
                            If _objDataGridView._Position <> -1 Then str = _objDataGridView._CurrentRowDR("sifrablaga")
                            If str <> "" Then
                                Call _Sifget("BLAGO", "SIFRABLAGA", sender, str, True, False, "", False, Nothing, _
                                  Nothing)
                                ' The base query comes from _sLastSql if set, otherwise from
                                ' _sSql, otherwise from SELECT * FROM on the list name. Everything
                                ' from the first WHERE on is cut off, found by text comparison.
                                ' For example, "SELECT A FROM BLAGO WHERE X=1" keeps the
                                ' characters before WHERE, "SELECT A FROM BLAGO ", and then "
                                ' where sifrablaga='K1'" is appended.
                                Using da As New HDABase(_sTipBazePod, 120)
                                    If _sLastSql <> "" Then
                                        If _sLastSql.Contains("WHERE") = True Then
                                            da._sSQL = _Left(_sLastSql, InStr(_sLastSql, "WHERE", CompareMethod.Text) - 1)
                                        Else
                                            da._sSQL = _sLastSql
                                        End If
                                    ElseIf _sSql <> "" Then
                                        If _sSql.Contains("WHERE") = True Then
                                            da._sSQL = _Left(_sSql, InStr(_sSql, "WHERE", CompareMethod.Text) - 1)
                                        Else
                                            ' Only the _sSql path without WHERE passes through
                                            ' _BrezOrderBy. A _sLastSql without WHERE is used as
                                            ' it stands.
                                            da._sSQL = _BrezOrderBy(_sSql)
                                        End If
                                    Else
                                        da._sSQL = "SELECT * FROM " + _sSifrant.ToUpper
                                    End If
                                    If _sSifrant.ToUpper = "BLAGO" Then
                                        da._sSQL = da._sSQL + " where sifrablaga='" & Replace(_objDataGridView._CurrentRowDR(sSifra).ToString, "'", "''") & "'"
                                    Else
                                        da._sSQL = da._sSQL + " where sifra='" & Replace(_objDataGridView._CurrentRowDR(sSifra).ToString, "'", "''") & "'"
                                    End If
                                    da._FillDataReader()
                                    If da._objDataReader.HasRows = True Then
                                        da._objDataReader.Read()
                                        ' Every column of the grid's DataTable except ROWID is
                                        ' copied from the first returned row. The query must
                                        ' therefore return a column with each of those names, or
                                        ' the reader lookup fails.
                                        For Each col As DataColumn In _objDataGridView._objTabelaDT.Columns
                                            If col.ColumnName.ToUpper <> "ROWID" Then
                                                _objDataGridView._CurrentRowDR(col.ColumnName) = da._objDataReader(col.ColumnName)
                                            End If
                                        Next
                                    End If

                                End Using
                            End If
                        ElseIf _sSifrant = "STRANKE" Then
                            sSifra = ""
                            If _objDataGridView._Position <> -1 Then sSifra = _objDataGridView._CurrentRowDR("sifra")
                            If sSifra <> "" Then
                                Call _Sifget("STRANKE", "SIFRA", sender, str, False, _
                                              False, "", False, False, False)
                            End If
                        End If


                    Case 26
                        If _objDataGridView._Position <> -1 Then str = _objDataGridView._CurrentRowDR("sifrablaga")
                        If str <> "" Then
                            ' A configured length of 0 falls back to 13 characters for the new key
                            ' passed to _JeCifraSifra.
                            Dim iVrniDolzinaSifrebloga As Integer = CInt(_VARGLOB("DOLZINASIFREB", "N", Nothing, False))
                            If iVrniDolzinaSifrebloga = 0 Then iVrniDolzinaSifrebloga = 13
                            Dim strNovaSifra As String = ""
                            strNovaSifra = _MojInputBox("Vpiši novo šifro artikla:", "Vnos nove šifre", _
                            "", "novo", False, "", "", "", "", "")

                            If strNovaSifra IsNot Nothing Then
                                If strNovaSifra <> "" Then
                                    Using cn As New HDABase("P", 120)
                                        ' One batch copies the current article under the new key
                                        ' into BLAGO, blagoloc and blagnaz. Each statement uses
                                        ' INSERT ... SELECT with the new key as the first value.
                                        ' Because no target column list is given, each SELECT list
                                        ' must match the target table's column order.
                                        cn._sSQL = "INSERT INTO BLAGO SELECT  '" & _
                                        Replace(_JeCifraSifra(strNovaSifra, iVrniDolzinaSifrebloga), "'", "''") & "',[KODA],[NAZIV],[TIPBLAGA],[ME],[SIFRADAVKA],[GRUPA],[PODGRUPA],[PODPODGRUPA],[DOBAVITELJ],[DOBAVITELJ2],[EMBALAZA],[MASAEMBAL],[GRUPAEMBAL],[PAKIRANJE],[MEPAKIRANJA],[PAKIRANJE2],[MEP2],[MAXZALOGA],[ZPROCDAVKA],[PREDODVSTROS],[DSPREMCEN],[CENIK1],[CENIK1ZDDV],[CENIK2],[CENIKA],[IMEVALUTEA],[CENIKB],[IMEVALUTEB],[CENIKE],[IMEVALUTEE],[CENIKF],[IMEVALUTEF],[CENIKENOV],[CENIKFNOV],[KALKCENA],[PLANCENA],[PROCRABATA],[BRISI],[BCENIK],[BVNOS],[BPRENOS],[TARIFNAST] ,[POREKLO],[NETO],[BRUTO],[ADR],[RAZRED],[UNSTEVILKA],[TOVORKI],[PREVOZNASK],[SARZA],[BVNOSSARZE],[KALO] ,[NNORMATIV],[SKLADISCE],[STROSEK],[KOLICINAP],[STATUS],[KPG],[DOKUMENTACIJA],[STANDARD],[KLASIFIKACIJA] ,[PKONTO],[DATVNOS],[AVTOR],[DEKNAV],[OPOMBA],[LOKACIJA],[AKTIVNA],[DATSPREM],[KUPEC],[POPUST] ,[DISKONT],[PIKTOGRAM],[CS_NAZIV],[CS_DUVOZA],[STDNIIZD1],[STDNIIZD2],[TARIFA1],[TARIFA2],[TARIFA3] ,[VZDRZEV],[IZDELAVA],[POPUSTE],[POPUSTNOV],[POPUSTENOV],[EANKODA],[BARVA],[NORMA_CAS],[OpisNaTipkGP] ,[SLIKAPOT],[VOLUMEN],[KOLIJEV],[PORABA],[SEDEZI],[ROKONASLON],[VEZNASIFRA],[JESLIKA],[UpostMinZal],[HOCKOLICINA],[CENA_Teza],[dolzina] ,[NACRT],[PREMER],[cenik3],[cenik4],[cenik5],[cenik6],[Bdim1],[Bdim2],[Bdim3],[KOLNARDOB],[BTEHTNICA],[CASDOBAVE] ,[SPECTEZA],[OMEJITEVADR]" & _
                                        "FROM BLAGO WHERE SIFRABLAGA='" & Replace(str, "'", "''") & "'; insert into blagoloc select '" & _
                                         Replace(_JeCifraSifra(strNovaSifra, iVrniDolzinaSifrebloga), "'", "''") & "' , [CENAVTOCKA],[IMEVALUTE],[DATUMPRVIP],[DATUMZNAB],[ZNABCENA],[ZODVSTROS] , [ZALOGACELA],[DOBZALOGA],[ODPBLGSALDO],[NARZALOGA],[REZZALOGA],[MZNABCENA],[MZALOGA] , [PRZNABCENA],[PRZALOGA],[VZNABCENA],[VZALOGA],[DZNABCENA],[DZALOGA],[REZNABCENA] , [REZALOGA],[CS_ZNABCENA],[CS_ZALOGA],[CS_ZBTEZA],[CS_ZSTKOLET],[minzaloga] from blagoloc " & _
                                         "WHERE SIFRABLAGAl='" & Replace(str, "'", "''") & "'; insert into blagnaz select '" & _
                                         Replace(_JeCifraSifra(strNovaSifra, iVrniDolzinaSifrebloga), "'", "''") & "' ,[TIP],[NAZIV],[MERSKAENOT],[NASLOVNAZ],[VARIANTAS] " & _
                                         " from blagnaz WHERE SIFRABLAGA='" & Replace(str, "'", "''") & "';"
                                        cn._ExecuteStoredProcedure()
                                    End Using

                                    ' The grid's query state is rebuilt after the copy: the field
                                    ' list, _sOrderBy, _sWhere and, for BLAGO, F3TIPBLAGA.
                                    _objDataGridView.SuspendLayout()

                                    Dim SqlPolja As String = ""
                                    Dim sSQL As String = _sSql
                                    SqlPolja = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant, Nothing)

                                    _sOrderBy = ""
                                    If InStr(UCase(_sSql), "ORDER") <> 0 Then
                                        ' _sOrderBy takes the text from ORDER to the end. For
                                        ' "SELECT * FROM BLAGO ORDER BY NAZIV" (34 characters),
                                        ' ORDER starts at 21, so the right 34-21+1=14 characters,
                                        ' "ORDER BY NAZIV", are kept.
                                        _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
                                    End If

                                    ' _sTOP is inserted after the first SELECT unless the query
                                    ' already has TOP 100 or TOP 50. Then every * is replaced by
                                    ' the field list from _VrniSqlSelectFormatDataGrid.
                                    If InStr(sSQL, "TOP 100") = 0 And InStr(sSQL, "TOP 50") = 0 Then
                                        sSQL = Replace(sSQL, "SELECT", "SELECT " & _sTOP, 1)
                                    End If

                                    If InStr(sSQL, "*") <> 0 Then
                                        sSQL = Replace(sSQL, "*", SqlPolja + " ")
                                    End If

                                    If sSQL Is Nothing Then
                                        sSQL = ""
                                    End If

                                    _objDataGridView._ImeTabele = _sSql

                                    ' jE WHERE V SKL. STAVKI
                                    If sSQL.Contains("WHERE") = True Then
                                        ' _sWhere keeps the rebuilt query from WHERE to its end.
                                        ' The search for WHERE ignores case.
                                        _sWhere = _Right(sSQL, Len(sSQL) - InStr(sSQL, "WHERE", CompareMethod.Text) + 1)
                                    Else
                                        _sWhere = ""
                                    End If

                                    If _sSifrant.ToUpper = "BLAGO" Then
                                        If CBool(_VARGLOB("LIPAR", "L", Nothing, False)) Then
                                            Dim str1 As String = ""
                                            If _sWhere <> "" And InStr(_sWhere.ToUpper, "TIPBLAGA") <> 0 Then
                                                ' This takes the 12 characters starting at TIPBLAGA
                                                ' and then the second-to-last of them. For
                                                ' "TIPBLAGA='A'", which is exactly 12 characters,
                                                ' the right 2 give "A'" and the left 1 gives "A".
                                                ' That value is stored as F3TIPBLAGA, or an empty
                                                ' string when TIPBLAGA is absent.
                                                str1 = Mid(_sWhere, InStr(_sWhere.ToUpper, "TIPBLAGA"), 12)
                                            End If
                                            If str1 <> "" Then str1 = _Left(_Right(str1, 2), 1)
                                            Call _VARGLOB("F3TIPBLAGA", "S", str1, False)
                                        End If
                                    End If

                                    _objBindingNavigator.CountItem.Text = " od " & _objDataGridView._SteviloVsehVrstic

                                    ' Layout resumes once the count is set. The current search
                                    ' text is then applied again with _Find.
                                    _objDataGridView.ResumeLayout()

                                    _objDataGridView._Find(ToolStripTextBox1.Text)

                                End If
                            End If

                        End If
                    Case 35 'Kopiraj dodatni naziv v vsebino na inventurne šifre iz prejšnjih inventur !!!
                        If _objDataGridView._Position <> -1 Then
                            str = _objDataGridView._CurrentRowDR("sifrablaga")
                            ' Passes the current row's article key to _KopirajDodatenNaziv.
                            ' Nothing happens when there is no current row.
                            Call _KopirajDodatenNaziv(str)
                        End If

                End Select

            Case "STRANKE"
                ' Tag values are read separately for this list. For example, activity switching is
                ' 27 here but 9 for BLAGO.
                Select Case CInt(objSender.Tag)

                    Case 1 'Nova skupina
                        Call _Sifget("STRANKE", "SIFRA", sender, "", False, _
                        False, "", False, False, False)

                    Case 17 'export EXCEL
                        If _objDataGridView._Position <> -1 Then

                        End If
                    Case 21 'Nastavitev tiskanje sifranta

                        Call _Nastavitev_SifrantPrintanje(_sSifrant.ToUpper)

                    Case 22  'Tiskanje šifranta

                        Call _TiskajSifrant(_sSifrant.ToUpper)

                    Case 25 'boldiranje ŠIFRE
                        str = ""
                        If _objDataGridView._Position <> -1 Then str = _objDataGridView._CurrentRowDR("sifra")
                        If str <> "" Then
                            Call _Sifget("STRANKE", "SIFRA", sender, str, False, _
                            False, "", False, Nothing, Nothing)
                        End If


                    Case 27 'Aktiviraj/Deaktiviraj
                        ' Works the same way as the BLAGO activity switch, but on the stranke
                        ' table with its sifra key.
                        For Each dgvR In _objDataGridView.SelectedRows
                            str = _objDataGridView._GetDataTableRow(dgvR.Index)("sifra").ToString
                            If _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = True Then  'deaktivacija
                                _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = 0

                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "update stranke set aktivna=0 where sifra='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using

                                Call _HisLogiranjeSpremb("Šifri " + str + " v šifrantu " + _sSifrant + " je bila spremenjena aktivnost v NEAKTIVNO!")

                            Else  'aktivacija

                                _objDataGridView._GetDataTableRow(dgvR.Index)("aktivna") = 1

                                Using cn As New HDABase("P", 120)
                                    cn._sSQL = "update stranke set aktivna=1 where sifra='" & Replace(str, "'", "''") & "'"
                                    cn._ExecuteStoredProcedure()
                                End Using


                                Call _HisLogiranjeSpremb("Šifri " + str + " v šifrantu " + _sSifrant + " je bila spremenjena aktivnost v AKTIVNO!")

                            End If

                        Next dgvR
                        _objDataGridView.Refresh()

                    Case 31 'Saldakonto kontacije SINTETIČNO 

                        If _objDataGridView._Position <> -1 Then
                            ' TIPSTRANK equal to "K" passes "K". Any other value, empty included,
                            ' passes "D". Cases 31 and 32 differ only in the last Boolean.
                            If _objDataGridView._CurrentRowDR("TIPSTRANK").ToString = "K" Then
                                Call _Pregled_Saldakontov("K", _objDataGridView._CurrentRowDR("sifra").ToString, False)
                            Else
                                Call _Pregled_Saldakontov("D", _objDataGridView._CurrentRowDR("sifra").ToString, False)
                            End If
                        End If

                    Case 32  'Saldakonto kontacije ANALITIČNO

                        If _objDataGridView._Position <> -1 Then
                            If _objDataGridView._CurrentRowDR("TIPSTRANK").ToString = "K" Then
                                Call _Pregled_Saldakontov("K", _objDataGridView._CurrentRowDR("sifra").ToString, True)
                            Else
                                Call _Pregled_Saldakontov("D", _objDataGridView._CurrentRowDR("sifra").ToString, True)
                            End If
                        End If

                    Case 100

                        ' One envelope is printed per selected row. The country name comes from
                        ' drzave by the row's DRZAVA code and stays empty when no country matches.
                        For Each dgvR In _objDataGridView.SelectedRows
                            Dim strOZ As String = ""

                            Using cn As New HDABase("P", 120)
                                cn._sSQL = "select * from drzave where sifra='" & Replace(_objDataGridView._GetDataTableRow(dgvR.Index)("DRZAVA").ToString, "'", "''") & "'"
                                cn._FillDataReader()
                                If cn._objDataReader.HasRows = True Then
                                    cn._objDataReader.Read()
                                    strOZ = cn._objDataReader("NAZIV").ToString
                                End If
                            End Using

                            ' The post line is the trimmed posta, a space, then kraj. For example,
                            ' posta "1000 " and kraj "X" give "1000 X".
                            Call _Tiskanje_Ovojnica(_objDataGridView._GetDataTableRow(dgvR.Index)("sifra").ToString, _objDataGridView._GetDataTableRow(dgvR.Index)("naziv1").ToString, _objDataGridView._GetDataTableRow(dgvR.Index)("naslov").ToString, _objDataGridView._GetDataTableRow(dgvR.Index)("posta").ToString.Trim + " " + _objDataGridView._GetDataTableRow(dgvR.Index)("kraj").ToString, _objDataGridView._GetDataTableRow(dgvR.Index)("naziv2").ToString, strOZ)
                        Next dgvR



                End Select

        End Select


    End Sub

End Class
