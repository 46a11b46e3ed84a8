' Carries out a command tag chosen in the code-list browse form, based on the tag and on which
' code list (_sSifrant) is open. It can export the grid to a spreadsheet, open card, balance,
' stock or documentation views for the selected row, print envelopes, or rebuild the grid's SQL
' from a search string, a conditions dialog or the tag text itself. Rebuilt statements are written
' to _sSql, _sWhere and _sOrderBy, and the grid receives them through its _ImeTabele property.
' SelectInFormatForme sets the grid's query, key column and sort order.
Imports System.Data.SqlClient
Imports System.Net.Mail

Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tags are compared upper-cased throughout. A long chain of Exit Sub tests screens out
    ''' list/tag pairs that get no action here. Any tag that gets past every test is treated as a
    ''' SELECT statement in the final Else branch, so a new tag that should do nothing must be
    ''' caught by one of those tests.
    ''' </summary>
    Public Sub _PogSifBrowsfrm(ByRef _objSifrantF3 As SifrantF3Parcialno, ByVal _sOpisTag As String)
        'Branje posameznega kazala
        If _sOpisTag.ToUpper = "EXCEL" Then
            ' Export writes the grid's DataTable to BLAGO.XLS in the current working directory
            ' whatever list is open, then returns before any other test runs.
            Exporti_KNJ._IzvozExcelDT(CurDir().ToString & "\" & "BLAGO.XLS", _objDataGridView._objTabelaDT, "", 0.76D)
            Exit Sub
        End If

        ' The UPORABNIK list and the PODROBNOSTI tag have no action here.
        If UCase(_objSifrantF3._sSifrant) = "UPORABNIK" Then Exit Sub
        If _sOpisTag.ToUpper = "PODROBNOSTI" Then Exit Sub

        ' Stock specification for the selected article. The code is read only when the grid has a
        ' position, so with no selection it stays empty and the warning below is shown instead.
        If UCase(_objSifrantF3._sSifrant) = "BLAGO" And _sOpisTag.ToUpper = "SBLAGD" Then
            Dim _sSifraBlaga As String = ""
            If _objDataGridView._Position <> -1 Then
                _sSifraBlaga = _objSifrantF3._objDataGridView._CurrentRowDR("sifrablaga")
            End If

            If _sSifraBlaga <> "" Then
                Call _SpecifikacijaBlagaSklad(_sSifraBlaga, False)
            Else
                Call _MojMsg(_Prevedi("Nepravilen zapis!"), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Else

            ' Filters articles by text in their additional descriptions (table blagnaz) and
            ' replaces the grid's query.
            If UCase(_objSifrantF3._sSifrant) = "BLAGO" And _sOpisTag.ToUpper = "ISCIPOBLAGNAZ" Then
                Dim _sNaziv As String
                _sNaziv = "*"
                ' The prompt defaults to "%". An empty answer does nothing, and "*" gives the
                ' warning in the ElseIf.
                _sNaziv = _MojInputBox("Vpiši iskani niz v dodatnem opisu artikla!(%-pomeni katerikoli znak npr.: %miza% isčemo vrednost miza v dodatnem opisu)", , "%")
                If _sNaziv <> "" And _sNaziv <> "*" Then
                    ' Single quotes are doubled so the text can sit inside the quoted LIKE
                    ' literal.
                    Dim _sNazivSql As String = Replace(_sNaziv, "'", "''")
                    _objDataGridView.SuspendLayout()
                    Dim _sFormaSelect As String = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant)
                    _sOrderBy = ""
                    ' Keeps the text from ORDER to the end by taking the last Len-pos+1
                    ' characters. For example, in "SELECT * FROM blago b ORDER BY naziv" (36
                    ' characters) ORDER starts at 23, so 14 characters are kept: "ORDER BY naziv".
                    If InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) <> 0 Then _sOrderBy = _Right(_objSifrantF3._sSql, Len(_objSifrantF3._sSql) - InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) + 1)
                    _objSifrantF3._sSql = _BrezOrderBy(_objSifrantF3._sSql)
                    ' ORDER BY is cut off first and kept only in _sOrderBy; cutting at WHERE
                    ' then drops the old condition.
                    If InStr(UCase(_objSifrantF3._sSql), "WHERE", CompareMethod.Binary) <> 0 Then _objSifrantF3._sSql = _Left(_objSifrantF3._sSql, InStr(UCase(_objSifrantF3._sSql), "WHERE", CompareMethod.Binary) - 1)
                    If InStr(UCase(_objSifrantF3._sSql), "where", CompareMethod.Binary) <> 0 Then _objSifrantF3._sSql = _Left(_objSifrantF3._sSql, InStr(UCase(_objSifrantF3._sSql), "where", CompareMethod.Binary) - 1)
                    ' The subquery refers to b.sifrablaga, so the base statement must give the
                    ' article table the alias b. ORDER BY is not appended again here; it survives
                    ' only in _sOrderBy.
                    _objSifrantF3._sSql = _objSifrantF3._sSql & " WHERE   " & "exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sNazivSql & "') "
                    _objDataGridView._ImeTabele = _objSifrantF3._sSql
                    ' _sWhere holds the same condition text that was just appended to _sSql.
                    _objSifrantF3._sWhere = " WHERE   " & "exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sNazivSql & "') "
                    _objDataGridView.ResumeLayout()
                ElseIf _sNaziv = "*" Then
                    Call _MojMsg("Iskani niz ni določen!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else

                ' Opens documentation through _Sifget, using the DOKUMENTACIJA value of the
                ' current row. It is guarded so that a missing current row, or one with no state,
                ' gives a warning instead.
                If UCase(_objSifrantF3._sSifrant) = "BLAGO" And _sOpisTag.ToUpper = "DOKUMENTACIJA" Then


                    If _objSifrantF3._objDataGridView.CurrentRow IsNot Nothing AndAlso _objSifrantF3._objDataGridView.CurrentRow.State <> DataGridViewElementStates.None Then
                        _Sifget("DOKUMENTACIJA", "SIFRA", _objSifrantF3, _objSifrantF3._objDataGridView._CurrentRowDR("DOKUMENTACIJA").ToString)
                    Else
                        Call _MojMsg(_Prevedi("Nepravilen zapis!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    ' For the VOZILA and ZASVOZILA lists, every tag that reaches this point is
                    ' ignored.
                    If UCase(_objSifrantF3._sSifrant) = "VOZILA" Then Exit Sub
                    If UCase(_objSifrantF3._sSifrant) = "ZASVOZILA" Then Exit Sub
                    If UCase(_objSifrantF3._sSifrant) = "BLAGO" And _sOpisTag.ToUpper = "POGOJPREG" Then Exit Sub

                    ' Customer cards: the customer code comes from column sifra and is passed in
                    ' the seventh argument of _Kartice_Grid, with the article argument left empty.
                    If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "KARTICE" Then
                        Dim _sStranka As String = ""
                        If _objSifrantF3._objDataGridView._Position <> -1 Then
                            _sStranka = _objSifrantF3._objDataGridView._CurrentRowDR("sifra")
                        End If

                        If _sStranka <> "" Then
                            Call _Kartice_Grid(Nothing, "", "STRANKE", "", False, False, _sStranka, False, False, False, False)
                        Else
                            Call _MojMsg(_Prevedi("Kartica artikla ne obstaja!"), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "ISCIPO" Then Exit Sub
                        If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "GRUPPROC" Then Exit Sub
                        If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "CENIKKUP" Then Exit Sub
                        If UCase(_objSifrantF3._sSifrant) = "NALOG" And _sOpisTag.ToUpper = "SKUPAJNAL" Then Exit Sub

                        ' Article cards: KARTICEA passes True in the fourth argument, KARTICEM in
                        ' the fifth, and plain KARTICE passes False in both. An empty article code
                        ' shows an error instead.
                        If _sOpisTag.ToUpper = "KARTICE" Or _sOpisTag.ToUpper = "KARTICEA" Or _sOpisTag.ToUpper = "KARTICEM" Then
                            Dim _sSifraBlaga As String = ""
                            If _objSifrantF3._objDataGridView._Position <> -1 Then
                                _sSifraBlaga = _objSifrantF3._objDataGridView._CurrentRowDR("sifrablaga")
                            End If

                            If _sSifraBlaga <> "" Then
                                If _sOpisTag.ToUpper = "KARTICEA" Then
                                    Call _Kartice_Grid(Nothing, _sSifraBlaga, "", True, False, False, "", False, False, False, False)
                                ElseIf _sOpisTag.ToUpper = "KARTICEM" Then
                                    Call _Kartice_Grid(Nothing, _sSifraBlaga, "", "", True, False, "", False, False, False, False)
                                Else
                                    Call _Kartice_Grid(Nothing, _sSifraBlaga, "", "", False, False, "", False, False, False, False)
                                End If
                            Else
                                Call _MojMsg(_Prevedi("Kartica artikla ne obstaja!"), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        Else
                            ' More tag and list combinations with no action here.
                            If _sOpisTag.ToUpper = "CENIKDOD" Then Exit Sub

                            If UCase(_objSifrantF3._sSifrant) = "STRDOLZNIK" Then Exit Sub
                            If UCase(_objSifrantF3._sSifrant) = "DIREKTOBR" Then Exit Sub
                            If _sOpisTag.ToUpper = "ZAPISNIKSC" Then Exit Sub
                            If _sOpisTag.ToUpper = "CENIK" Then Exit Sub
                            If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "GRUPPROC" Then Exit Sub
                            If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "CENIKKUP" Then Exit Sub

                            ' Prints one envelope per selected grid row. A single printer object
                            ' is reused, and its customer code is overwritten before each print.
                            ' _GetDataTableRow maps the grid row index to its data row.
                            If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "OVOJNICA" Then
                                Dim _PrintO As New _PrintOvojnica
                                Dim oDataGridViewRow As DataGridViewRow
                                For Each oDataGridViewRow In _objDataGridView.SelectedRows
                                    _PrintO._sSifraStranke = _objDataGridView._GetDataTableRow(oDataGridViewRow.Index)("sifra").ToString
                                    _PrintO._TiskanjeOvojnic()
                                Next
                                _PrintO = Nothing
                            Else
                                ' Balance views for the current row's customer. SALDAKONTIK and
                                ' SALDAKONTIKN pass "K", and SALDAKONTIKN adds a third True
                                ' argument. SALDAKONTID passes "D".
                                If UCase(_objSifrantF3._sSifrant) = "STRANKE" And (_sOpisTag.ToUpper = "SALDAKONTIK" Or _sOpisTag.ToUpper = "SALDAKONTIKN" Or _sOpisTag.ToUpper = "SALDAKONTID") Then

                                    If _sOpisTag.ToUpper = "SALDAKONTIK" Then
                                        Call _Pregled_Saldakontov("K", _objSifrantF3._objDataGridView._CurrentRowDR("sifra").ToString)
                                    ElseIf _sOpisTag.ToUpper = "SALDAKONTIKN" Then
                                        Call _Pregled_Saldakontov("K", _objSifrantF3._objDataGridView._CurrentRowDR("sifra").ToString, True)
                                    Else
                                        Call _Pregled_Saldakontov("D", _objSifrantF3._objDataGridView._CurrentRowDR("sifra").ToString)
                                    End If

                                Else
                                    If UCase(_objSifrantF3._sSifrant) = "STRANKE" And _sOpisTag.ToUpper = "KRAJDOSTAVE" Then Exit Sub
                                    If UCase(_objSifrantF3._sSifrant) = "NABDKOL" And _sOpisTag.ToUpper = "ZBIRNABKOL" Then Exit Sub
                                    If UCase(_objSifrantF3._sSifrant) = "NABDKOL" And _sOpisTag.ToUpper = "IZPISNABKOL" Then Exit Sub

                                    ' P_SIFRBLAG is handed to PreglediProcedure._pregled.
                                    ' P_SIFRBLAGF3 instead opens a conditions dialog and filters
                                    ' the grid with the result.
                                    If _sOpisTag.ToUpper = "P_SIFRBLAG" Then
                                        Call PreglediProcedure._pregled("P_SIFRBLAG")
                                    ElseIf _sOpisTag.ToUpper = "P_SIFRBLAGF3" Then
                                        Dim t_Forma As New PreglediPogoji
                                        Try
                                            t_Forma._sTabelaDic = "P_SIFRBLAGF3"
                                            t_Forma._Azuriraj()
                                            t_Forma.ShowDialog()

                                            ' The dialog sets its Tag to "Naprej" on confirmation.
                                            ' Any other Tag leaves the query unchanged.
                                            If t_Forma.Tag = "Naprej" Then

                                                Dim _sDelniPogojDokGlave As String = ""
                                                Dim _sFormaSelect As String
                                                Dim Sql As String
                                                ' The collected condition is expected in
                                                ' _sDelniPogojDokGlave. If it stays empty, the query
                                                ' below ends up with no WHERE at all.
                                                _Skupni_pogoj(t_Forma, "<<>>", _sDelniPogojDokGlave, "", "")

                                                _objDataGridView.SuspendLayout()
                                                _sFormaSelect = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant)
                                                _sOrderBy = ""
                                                If InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) <> 0 Then _sOrderBy = _Right(_objSifrantF3._sSql, Len(_objSifrantF3._sSql) - InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) + 1)
                                                Sql = _objSifrantF3._sSql
                                                ' Inserts _sTOP after every SELECT (a count of -1
                                                ' replaces all occurrences, including subqueries),
                                                ' unless the text already contains TOP 100 or TOP
                                                ' 50.
                                                If (InStr(Sql, "TOP 100") = 0 And InStr(Sql, "TOP 50") = 0) Then Sql = Replace(Sql, "SELECT", "SELECT " & _sTOP, 1, -1)
                                                ' Every * is replaced with the column list read for
                                                ' the F3_Stolpec format, so only those columns are
                                                ' selected.
                                                If InStr(Sql, "*") <> 0 Then Sql = Replace(Sql, "*", _sFormaSelect & " ", 1, -1)
                                                ' Contains is case-sensitive while the InStr here
                                                ' compares as text. Cutting at WHERE also drops any
                                                ' ORDER BY after it, which is why it was saved to
                                                ' _sOrderBy first.
                                                If Sql.Contains("WHERE") Then Sql = _Left(Sql, InStr(Sql, "WHERE", CompareMethod.Text) - 1)
                                                If _sDelniPogojDokGlave <> "" Then
                                                    ' The ORDER BY is stripped only when a new condition
                                                    ' is added, so the condition never lands after it.
                                                    Sql = _BrezOrderBy(Sql)
                                                    Sql = Sql & " WHERE  " & _sDelniPogojDokGlave
                                                End If

                                                ' Removes TOP 50 from the stored statement. For
                                                ' example, "SELECT TOP 50 * FROM blago b" is stored
                                                ' as "SELECT   <columns>  FROM blago b".
                                                _objSifrantF3._sSql = Replace(Sql, "TOP 50", " ", 1, , CompareMethod.Binary)
                                                _objDataGridView._ImeTabele = _objSifrantF3._sSql
                                                If Sql.Contains("WHERE") Then
                                                    ' _sWhere becomes everything from WHERE to the end
                                                    ' of the statement, or empty when there is none.
                                                    _objSifrantF3._sWhere = _Right(Sql, (Len(Sql) - (InStr(Sql, "WHERE", CompareMethod.Text)) + 1))
                                                Else
                                                    _objSifrantF3._sWhere = ""
                                                End If
                                                _objDataGridView.ResumeLayout()
                                            End If
                                            ' On the normal path the dialog is closed and
                                            ' disposed. The Catch disposes it too and shows the
                                            ' exception text.
                                            t_Forma.Close()
                                            t_Forma.Dispose()
                                            t_Forma = Nothing
                                        Catch ex As Exception
                                            Call _MojMsg(ex.Message, "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            If t_Forma IsNot Nothing Then t_Forma.Dispose()
                                        End Try
                                    Else
                                        ' Fallback: the tag text itself is the SELECT statement,
                                        ' and it gets the same TOP and column substitutions as
                                        ' above.
                                        _objDataGridView.SuspendLayout()
                                        Dim _sFormaSelect As String = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant)
                                        _sOrderBy = ""
                                        If InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) <> 0 Then _sOrderBy = _Right(_objSifrantF3._sSql, Len(_objSifrantF3._sSql) - InStr(UCase(_objSifrantF3._sSql), "ORDER", CompareMethod.Binary) + 1)
                                        If (InStr(_sOpisTag, "TOP 100") = 0 And InStr(_sOpisTag, "TOP 50") = 0) Then _sOpisTag = Replace(_sOpisTag, "SELECT", "SELECT " & _sTOP, 1, -1)
                                        If InStr(_sOpisTag, "*") <> 0 Then _sOpisTag = Replace(_sOpisTag, "*", _sFormaSelect & " ", 1, -1)
                                        _objSifrantF3._sSql = Replace(_sOpisTag, "TOP 50", " ", 1, , CompareMethod.Binary)
                                        _objDataGridView._ImeTabele = _objSifrantF3._sSql
                                        ' _sWhere is cut from the tag text, not from the stored
                                        ' statement, so it can still contain TOP-related text only
                                        ' if that followed WHERE.
                                        If _sOpisTag.Contains("WHERE") Then
                                            _objSifrantF3._sWhere = _Right(_sOpisTag, (Len(_sOpisTag) - (InStr(_sOpisTag, "WHERE", CompareMethod.Text)) + 1))
                                        Else
                                            _objSifrantF3._sWhere = ""
                                        End If

                                        ' With the LIPAR flag set for the article list, the
                                        ' article type is read out of the WHERE condition and kept
                                        ' globally as F3TIPBLAGA.
                                        If _sSifrant.ToUpper = "BLAGO" Then
                                            If AppVars._VARGLOB("LIPAR", "L") Then
                                                Dim _sTipBlaga As String = ""
                                                If _objSifrantF3._sWhere <> "" And (InStr(_objSifrantF3._sWhere.ToUpper, "TIPBLAGA") <> 0) Then
                                                    ' Takes 12 characters starting at TIPBLAGA. For
                                                    ' "TIPBLAGA='M'", which is exactly 12 characters,
                                                    ' the last two are "M'" and their first character
                                                    ' gives "M".
                                                    _sTipBlaga = Mid(_objSifrantF3._sWhere, InStr(_objSifrantF3._sWhere.ToUpper, "TIPBLAGA"), 12)
                                                End If
                                                If _sTipBlaga <> "" Then
                                                    _sTipBlaga = _Left(_Right(_sTipBlaga, 2), 1)
                                                End If
                                                ' An empty string is stored when the condition has
                                                ' no TIPBLAGA, which clears any earlier value.
                                                AppVars._VARGLOB("F3TIPBLAGA", "S", _sTipBlaga)
                                            End If
                                        End If

                                        _objDataGridView.ResumeLayout()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub X_objDataGridView_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    End Sub

    Private Sub X_objDataGridView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Builds the form's query and sets the grid's key and sort before the statement is handed to
    ''' the grid in the last step.
    ''' </summary>
    Private Sub SelectInFormatForme()
        _sSql = VrniSqlSelectInFormatForme()
        _objDataGridView._KljucS = _sImeSifre
        ' For the article list, only when neither the MIT nor the LIPAR flag is set, the
        ' zalogacela column is assigned to _PojezaNegativnoOznakoS.
        If _sSifrant.ToUpper = "BLAGO" And (Not CBool(_VARGLOB("MIT", "L")) And Not CBool(_VARGLOB("LIPAR", "L"))) Then _objDataGridView._PojezaNegativnoOznakoS = "zalogacela"
        ' With no saved order, or one equal to the key, the grid sorts by the key alone. Otherwise
        ' it sorts by the saved order and then by the key as a tiebreaker. Grid column names are
        ' the field name with the suffix "DVG1".
        If _sOrderBy = "" Or UCase(_sOrderBy) = UCase(_objDataGridView._KljucS) Then
            _objDataGridView._Sort = _objDataGridView._KljucS & " asc"
            _objDataGridView.SortedColumn = _objDataGridView.Columns(_objDataGridView._KljucS & "DVG1")
        Else
            _objDataGridView._Sort = _sOrderBy & " asc" & "," & _objDataGridView._KljucS & " asc"
            _objDataGridView.SortedColumn = _objDataGridView.Columns(_sOrderBy & "DVG1")
        End If
        ' The toolbar label shows the header of the column chosen as sorted.
        ToolStripLabel2.Text = _objDataGridView.SortedColumn.HeaderText
        ' The statement is assigned last, after the key and sort have been set on the grid.
        _objDataGridView._ImeTabele = _sSql
    End Sub
End Class
