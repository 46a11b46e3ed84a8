' The three search routines narrow an item or customer list by rewriting the SQL text in _sSql.
' Each one strips the previous condition, appends a new WHERE clause built from a LIKE pattern,
' passes the statement to the grid through _ImeTabele and records the clause in _sWhere. When the
' search text is empty, a routine removes only the condition it would have added and then hands
' ToolStripTextBox1 to the grid's _Find. The Shown handler picks the starting search mode and box
' from values read through AppVars._VARGLOB. A separate routine copies one item's BLAGNAZ rows
' onto another. _sSql, _sWhere and _sOrderBy are shared form state, so each call works on whatever
' statement the previous call left behind.
Imports HopiDato

Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Searches items by their extra descriptions in BLAGNAZ and by name. _bTudiSifra also matches
    ''' the item code, and _bTudiSifraKoda matches the code plus koda. The outer rows must come from
    ''' a source aliased b, because the subquery correlates on b.sifrablaga.
    ''' </summary>
    Private Sub _Iskanje_PoDodatnemOpisu_Naziv(ByVal _sOpisPar As String, ByVal _bTudiSifra As Boolean, ByVal _bTudiSifraKoda As Boolean)
        If _sOpisPar <> "" Then
            ' Builds the LIKE pattern. Quotes are doubled so the text stays inside the literal,
            ' and spaces become wildcards so the words match in order with anything between them.
            ' For example, red box becomes %red%box%.
            Dim _sOpis As String = "%" & Replace(Replace(_sOpisPar, "'", "''"), " ", "%") & "%"

            ' Layout is suspended while the grid's source changes and resumed once the new
            ' statement and _sWhere are set.
            _objDataGridView.SuspendLayout()

            Dim _sSelectPart As String = mDic._VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant, Nothing)

            _sOrderBy = ""
            ' Saves the ORDER BY tail. For "SELECT * FROM blago b ORDER BY naziv" (36 characters),
            ' ORDER starts at position 23, so the last 36-23+1=14 characters ("ORDER BY naziv") go
            ' to _sOrderBy.
            If InStr(UCase(_sSql), "ORDER") <> 0 Then _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
            _sSql = _BrezOrderBy(_sSql)
            ' A condition from an earlier search holds an inner where in its exists subquery, so
            ' the statement is cut at the last WHERE twice. The first cut drops the subquery tail
            ' and the second drops the outer WHERE.
            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
            If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "where") - 1)
            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)

            ' The code-and-koda search is checked first, so it wins when both flags are set.
            If _bTudiSifraKoda = True Then
                _sSql = _sSql & " WHERE " & _
                     "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') " & _
                     " or " & _
                     "  naziv like '" & _sOpis & "' " & _
                     "or " & _
                     "  SIFRABLAGA like '" & _sOpis & "' " & _
                     " or " & _
                     "  koda like '" & _sOpis & "' "
            Else
                If _bTudiSifra = True Then
                    _sSql = _sSql & " WHERE " & _
                      "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') " & _
                      " or " & _
                      "  naziv like '" & _sOpis & "' " & _
                      "or " & _
                      "  SIFRABLAGA like '" & _sOpis & "' "
                Else
                    _sSql = _sSql & " WHERE " & _
                      "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') " & _
                      " or " & _
                      "  naziv like '" & _sOpis & "' "
                End If
            End If

            _objDataGridView._ImeTabele = _sSql

            ' _sWhere is chosen by _bTudiSifra alone. Later calls look for blagnaz in _sWhere to
            ' tell that a condition of this kind is active.
            If _bTudiSifra = True Then
                _sWhere = " WHERE " & _
                      "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') " & _
                      " or " & _
                      "  naziv like '" & _sOpis & "' " & _
                      "and " & _
                      "sifrablaga like '" & _sOpis & "' "
            Else
                _sWhere = " WHERE " & _
                  "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') " & _
                  " or " & _
                  "  naziv like '" & _sOpis & "' "
            End If

            _objDataGridView.ResumeLayout()
        Else


            ' With empty text, only a condition built by this search (recognised by blagnaz) is
            ' removed. Each nested check cuts at the last WHERE only while blagnaz is still in the
            ' statement, so there are at most three cuts, and none once the subquery is gone.
            If InStr(_sWhere, "blagnaz") <> 0 Then
                _sWhere = ""
                If InStr(UCase(_sSql), "ORDER") <> 0 Then _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
                If InStr(_sSql, "blagnaz") <> 0 Then
                    If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
                    If InStr(_sSql, "blagnaz") <> 0 Then
                        If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "where") - 1)
                        If InStr(_sSql, "blagnaz") <> 0 Then
                            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
                        End If
                    End If
                End If

                _objDataGridView._Filter = ""
                _objDataGridView._ImeTabele = _sSql
            End If
            ' Runs for every empty search, whether or not a condition was removed.
            _objDataGridView._Find(ToolStripTextBox1.Text)
        End If
    End Sub

    ''' <summary>
    ''' Searches customers by the contact persons in stran_kontakt and by the kontaktna column. With
    ''' _bTuditelefon it also matches the contacts' phone numbers and the customer's telefon. The
    ''' outer rows must come from stranke, which the subquery correlates on.
    ''' </summary>
    Private Sub _Iskanje_PoKontaktnihOsebah(ByVal _sOpisPar As String, ByVal _bTuditelefon As Boolean)
        If _sOpisPar <> "" Then

            Dim _sOpis As String = "%" & Replace(Replace(_sOpisPar, "'", "''"), " ", "%") & "%"

            _objDataGridView.SuspendLayout()

            Dim _sSelectPart As String = mDic._VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant, Nothing)

            _sOrderBy = ""
            If InStr(UCase(_sSql), "ORDER") <> 0 Then _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
            ' ORDER BY is not stripped first here. When the statement has a WHERE, cutting at the
            ' last WHERE also drops the ORDER BY that follows it.
            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
            If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "where") - 1)

            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)

            If _bTuditelefon = True Then
                _sSql = _sSql & " WHERE " & _
                      "  exists (select stranka from stran_kontakt where stranke.sifra=stran_kontakt.stranka and (stran_kontakt.imepriimek like '" & _sOpis & "' or " & _
                      "  telefonsl like '" & _sOpis & "' or " & _
                      "  telefonpriv like '" & _sOpis & "'))" & _
                      " " & _
                      " or " & _
                      "  kontaktna like '" & _sOpis & "' " & _
                      "or " & _
                      "  telefon like '" & _sOpis & "' "
            Else
                _sSql = _sSql & " WHERE " & _
                      "  exists (select stranka from stran_kontakt where stranke.sifra=stran_kontakt.stranka and stran_kontakt.imepriimek like '" & _sOpis & "') " & _
                      " or " & _
                      "  kontaktna like '" & _sOpis & "'  "
            End If


            _objDataGridView._ImeTabele = _sSql


            If _bTuditelefon = True Then
                _sWhere = " WHERE " & _
                      "  exists (select stranka from stran_kontakt where stranke.sifra=stran_kontakt.stranka and (stran_kontakt.imepriimek like '" & _sOpis & "' or " & _
                      "  telefonsl like '" & _sOpis & "' or " & _
                      "  telefonpriv like '" & _sOpis & "') )" & _
                      " or " & _
                      "  kontaktna like '" & _sOpis & "' " & _
                      "or " & _
                      "  telefon like '" & _sOpis & "' "
            Else
                _sWhere = " WHERE " & _
                      "  exists (select stranka from stran_kontakt where stranke.sifra=stran_kontakt.stranka and stran_kontakt.imepriimek like '" & _sOpis & "') " & _
                      " or " & _
                      "  kontaktna like '" & _sOpis & "'  "
            End If

            _objDataGridView.ResumeLayout()

        Else

            ' Only a condition containing stran_kontakt is removed, so clearing this search leaves
            ' a condition set by the item searches in place.
            If InStr(_sWhere, "stran_kontakt") <> 0 Then
                _sWhere = ""
                If InStr(UCase(_sSql), "ORDER") <> 0 Then _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
                If InStr(_sSql, "stran_kontakt") <> 0 Then
                    If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
                    If InStr(_sSql, "stran_kontakt") <> 0 Then
                        If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "where") - 1)
                        If InStr(_sSql, "stran_kontakt") <> 0 Then
                            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStrRev(UCase(_sSql), "WHERE") - 1)
                        End If
                    End If
                End If
                _objDataGridView._Filter = ""
                _objDataGridView._ImeTabele = _sSql
            End If
            _objDataGridView._Find(ToolStripTextBox1.Text)

        End If

    End Sub

    ''' <summary>
    ''' Narrower item search that matches only the extra descriptions in BLAGNAZ.
    ''' </summary>
    Private Sub _Iskanje_PoDodatnemOpisu(ByVal _sOpisPar As String)

        If _sOpisPar <> "" Then


            Dim _sOpis As String = "%" & Replace(Replace(_sOpisPar, "'", "''"), " ", "%") & "%"

            _objDataGridView.SuspendLayout()

            Dim _sSelectPart As String = mDic._VrniSqlSelectFormatDataGrid("F3_Stolpec", _sSifrant, Nothing)

            _sOrderBy = ""
            If InStr(UCase(_sSql), "ORDER") <> 0 Then _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
            _sSql = _BrezOrderBy(_sSql)
            ' Cutting at the first WHERE, not the last, removes an earlier condition in one step,
            ' subquery included.
            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStr(UCase(_sSql), "WHERE") - 1)
            If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStr(UCase(_sSql), "where") - 1)

            _sSql = _sSql & " WHERE " & _
                  "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') "

            ' The grid filter is emptied before the new statement is handed over.
            _objDataGridView._Filter = ""
            _objDataGridView._ImeTabele = _sSql

            _sWhere = " WHERE " & _
                  "  exists (select sifrablaga from blagnaz where b.sifrablaga=blagnaz.sifrablaga and blagnaz.naziv like '" & _sOpis & "') "

            _objDataGridView.ResumeLayout()

        Else
            ' Empty text clears any condition, not only a BLAGNAZ one, because _sWhere is reset
            ' and the statement is cut at its first WHERE unconditionally.
            _sWhere = ""
            If InStr(UCase(_sSql), "ORDER") <> 0 Then
                _sOrderBy = _Right(_sSql, Len(_sSql) - InStr(UCase(_sSql), "ORDER") + 1)
            End If
            If InStr(UCase(_sSql), "WHERE") <> 0 Then _sSql = _Left(_sSql, InStr(UCase(_sSql), "WHERE") - 1)
            If InStr(UCase(_sSql), "where") <> 0 Then _sSql = _Left(_sSql, InStr(UCase(_sSql), "where") - 1)

            _objDataGridView._Filter = ""
            _objDataGridView._ImeTabele = _sSql
            _objDataGridView._Find(ToolStripTextBox1.Text)
        End If

    End Sub

    ''' <summary>
    ''' Applies only when the list shows items (BLAGO, compared case-insensitively). The second
    ''' block decides which box receives the initial text _sIskaniNiz: ToolStripTextBox2 when
    ''' BLAGO_ISCIZFILTEROM is set, otherwise ToolStripTextBox1. SelectAll lets the user's first
    ''' keystroke replace that text.
    ''' </summary>
    Private Sub SifrantF3Parcialno_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If CBool(AppVars._VARGLOB("NOLIT", "L", Nothing, False)) And UCase(_sSifrant) = "BLAGO" Then
            ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra"
            ToolStripTextBox2.Focus()
        End If


        If CBool(AppVars._VARGLOB("BLAGO_ISCIZFILTEROM", "L", Nothing, False)) And UCase(_sSifrant) = "BLAGO" Then

            ' ISCIPOSIFRI selects the code column instead of the name column.
            If CBool(AppVars._VARGLOB("ISCIPOSIFRI", "L", Nothing, False)) Then
                ToolStripComboBox1.Text = "SIFRABLAGA"
            Else
                ToolStripComboBox1.Text = "NAZIV"
            End If

            ToolStripTextBox2.Text = _sIskaniNiz
            ToolStripTextBox2.SelectAll()
        Else
            ToolStripTextBox1.Text = _sIskaniNiz
            ToolStripTextBox1.SelectAll()
        End If
    End Sub

    Private Sub _objBindingNavigator_RefreshItems(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub _objListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objListView.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Copies the BLAGNAZ rows of an item the user names onto _sSifraBlaga, keeping tip, naziv,
    ''' merskaenot, naslovnaz and variantas.
    ''' </summary>
    Private Sub _KopirajDodatenNaziv(ByVal _sSifraBlaga As String)
        Dim tmp As String = mDic._MojInputBox("Vpišite šifro blaga iz katere želite kopirati etikete:", "Vnos šifre artikla!", "", _
        "šifro blaga", False, "BLAGO", "SIFRABLAGA", "", "", "")

        ' A cancelled prompt (Nothing) or an empty code stops before any database work.
        If tmp Is Nothing Then Exit Sub
        If tmp = "" Then Exit Sub

        Using hc As New HDABase("P", 120)
            ' Quotes in both codes are doubled so they stay inside the literals. If the source
            ' item has no BLAGNAZ rows, the INSERT adds nothing. The Using block disposes hc even
            ' if execution throws.
            hc._sSQL = "INSERT INTO BLAGNAZ SELECT '" & Replace(_sSifraBlaga, "'", "''") & "',tip, naziv, merskaenot, naslovnaz, variantas FROM BLAGNAZ WHERE SIFRABLAGA='" & Replace(tmp, "'", "''") & "'"

            hc._ExecuteStoredProcedure()
        End Using
    End Sub

    ''' <summary>The statement without its ORDER BY tail, so a condition can follow it.</summary>
    Private Shared Function _BrezOrderBy(ByVal sSql As String) As String
        ' For "SELECT * FROM blago b ORDER BY naziv", ORDER is at position 23, so the first 22
        ' characters are kept, trailing space included. The search runs on the uppercased text, so
        ' lowercase order is found too.
        If InStr(UCase(sSql), "ORDER") <> 0 Then Return _Left(sSql, InStr(UCase(sSql), "ORDER") - 1)
        Return sSql
    End Function

End Class
