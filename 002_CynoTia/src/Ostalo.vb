' Shared helper routines open modal forms for a table key, release and test database connections,
' and show an article's stock and movement card in a grid. The grid routines follow one path.
' Global settings read with _VARGLOB and the _gsProvider value choose between plain SQL text and
' stored procedures. HDABase fills the DataTable that the SplosnaGrid form holds, and that table
' is bound through the form's BindingSource to its DataGridView. _NaloziDataGridView then applies
' a named column layout before the form is shown modally. Each routine releases its forms in a
' Finally block, so the release also happens after an early Exit Sub or a logged exception.
Imports System.Data.SqlClient
Partial Module Ostalo
    Public _sStrankaKontakt As String = ""

    ''' <summary>
    ''' Builds an OSSplosna form for the given table key, shows it modally, and then reads the Tag
    ''' the form left behind to decide whether the form instance is released or kept. When a
    ''' conditions form is passed, that form can be shown again so the user goes back to the
    ''' criteria. All Tag and table checks compare upper-cased text, so "Zapri" and "ZAPRI" are
    ''' treated the same.
    ''' </summary>
    Public Sub od_KlicFormePlaceSplosna(ByVal _sTabeladic As String, Optional ByVal _sWherePogoj As String = "", Optional ByVal _objFrmPogoji As PreglediPogoji = Nothing)
        Dim _objFrmSplosnaPlace As New OSSplosna
        _objFrmSplosnaPlace._sTabelaDic = _sTabeladic


        ' An empty condition leaves the form's own _sWherePogoj value untouched instead of
        ' overwriting it with an empty string.
        If _sWherePogoj <> "" Then
            _objFrmSplosnaPlace._sWherePogoj = _sWherePogoj
        End If

        If Not IsNothing(_objFrmPogoji) Then
            _objFrmSplosnaPlace._objFrmPogoji = _objFrmPogoji
        End If

        ' Tag is cleared before the form is shown, so the checks after ShowDialog see only what
        ' the dialog itself set. If the dialog sets nothing, the Else branches run.
        _objFrmSplosnaPlace.Tag = ""
        ' _Azuriraj runs after the table key, condition and parent form are assigned and before
        ' the modal display, so it already sees all three values.
        _objFrmSplosnaPlace._Azuriraj()
        _objFrmSplosnaPlace.ShowDialog()

        If Not IsNothing(_objFrmPogoji) Then
            ' With a conditions form, three outcomes are possible. "PREGLED" keeps the instance
            ' alive, "ZAPRI" releases it, and any other Tag releases it after showing the
            ' conditions form again.
            If _objFrmSplosnaPlace.Tag.ToUpper = "PREGLED" Then

            ElseIf _objFrmSplosnaPlace.Tag.ToUpper = "ZAPRI" Then
                _objFrmSplosnaPlace.Close()
                _objFrmSplosnaPlace.Dispose()
                _objFrmSplosnaPlace = Nothing
            Else
                ' The conditions form is shown non-modally here. For example, closing the dialog
                ' without any choice leaves Tag "" and brings the user back to the criteria form.
                _objFrmPogoji.Show()
                _objFrmSplosnaPlace.Close()
                _objFrmSplosnaPlace.Dispose()
                _objFrmSplosnaPlace = Nothing
            End If

        Else
            ' Without a conditions form, the instance is kept when Tag is "IZRACUN_PLACE" or when
            ' the table key is VSIOBRAZCI or OZNACI_DODATKE_2020. It is released in every other
            ' case.
            If _objFrmSplosnaPlace.Tag.ToUpper = "IZRACUN_PLACE" Then
            Else
                If _objFrmSplosnaPlace._sTabelaDic.ToUpper = "VSIOBRAZCI" Or _objFrmSplosnaPlace._sTabelaDic.ToUpper = "OZNACI_DODATKE_2020" Then
                Else
                    _objFrmSplosnaPlace.Close()
                    _objFrmSplosnaPlace.Dispose()
                    _objFrmSplosnaPlace = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows one article's stock per warehouse, or per branch when _bZalPoPosl is True. The rows
    ''' come from one of three sources: a stored procedure, _PrikaziZalogoPoPosloavlnicahRallavel,
    ''' or plain SQL on sblagd and sklad or on sblagdPoslov.
    ''' </summary>
    Public Sub _SpecifikacijaBlagaSklad(ByVal _sSifraBlaga As String, Optional _bZalPoPosl As Boolean = False)

        Dim _objFrmGrid As New SplosnaGrid
        Try
            ' A branch view on the SQL provider without POSLOVALNICE_IP reads the sblagdPoslov
            ' query, so its existence is checked first. When it is missing, a warning is shown and
            ' the routine exits. The Exit Sub happens inside Try, so Finally still releases the
            ' grid form.
            If _bZalPoPosl And _gsProvider = "SQL" Then
                If CBool(_VARGLOB("POSLOVALNICE_IP", "L", Nothing, False)) = False Then
                    Using _objHDA As New HDABase("P", 120)
                        If Not _objHDA._JeQuery("sblagdPoslov", "P") Then
                            _MojMsg(_Prevedi("Pregled zaloge po poslovanicah ne obstaja!"), _
                               "Opozorilo!", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Asterisk, _
                               MessageBoxDefaultButton.Button1, "", "")

                            Exit Sub
                        End If
                    End Using
                End If
            End If

            ' A fresh DataTable is placed on the form before any source fills it, because every
            ' branch below writes into _objFrmGrid._objTmpDT.
            _objFrmGrid._objTmpDT = New DataTable
            ' With POSLOVALNICE_IP on, branch stock comes from a stored procedure, or from
            ' _PrikaziZalogoPoPosloavlnicahRallavel when RALLAVEL or etnika is set. The sblagdPoslov
            ' check above is skipped in this case.
            If _bZalPoPosl = True And CBool(_VARGLOB("POSLOVALNICE_IP", "L", Nothing, False)) = True Then
                If CBool(_VARGLOB("RALLAVEL", "L", Nothing, False)) = True Or CBool(_VARGLOB("etnika", "L", Nothing, False)) = True Then
                    _PrikaziZalogoPoPosloavlnicahRallavel(_objFrmGrid._objTmpDT, _sSifraBlaga)
                Else
                    Using _objHDA As New HDABase("P", 120)

                        ' The procedure takes only the article code, declared as VARCHAR of length
                        ' 30. The procedure name is kept in _sLastSql.
                        _objHDA._sSQL = "_spZalogaPoPoslovalnicahIP"
                        _objHDA._InitializeCommand()
                        _objHDA._AddParameter("sSifraBlaga", "VARCHAR", 30, _sSifraBlaga)
                        _objHDA._FillDataTableParm(_objFrmGrid._objTmpDT)
                        _objFrmGrid._sLastSql = _objHDA._sSQL

                    End Using
                End If
            Else
                Using _objHDA As New HDABase("P", 120)
                    If _bZalPoPosl = False Then
                        ' Reserved stock from BLAGOLOC is read only for the row whose warehouse
                        ' code is the padded text '  1'; every other warehouse shows 0. Single
                        ' quotes in the article code are doubled, so O'K becomes O''K and the
                        ' value stays inside the SQL literal.
                        _objHDA._sSQL = "select '' as poslov,skladisce,  naziv, saldoblaga, dobsaldo,odpblgsaldo,(CASE WHEN A.SKLADISCE='  1' THEN (SELECT REZZALOGA FROM BLAGOLOC WHERE SIFRABLAGAL=A.SIFRABLAGA) ELSE 0 END) AS ReZZaloga from sblagd a, sklad b where a.skladisce=b.sifra and sifrablaga='" & Replace(_sSifraBlaga, "'", "''") & "'"
                    Else

                        If _gsProvider = "SQL" Then
                            ' Branch rows leave skladisce empty and put the branch's skladisce
                            ' value into naziv. This gives them the same column names as the
                            ' warehouse query, so one grid layout fits both.
                            _objHDA._sSQL = "select Poslov,'' AS skladisce,  skladisce as naziv, saldoblaga, dobsaldo,odpblgsaldo,0 as rezzaloga from sblagdPoslov a where  sifrablaga='" & Replace(_sSifraBlaga, "'", "''") & "'"
                        Else
                            ' A non-SQL provider has no branch view. The user is warned, and the
                            ' routine falls back to the per-warehouse query without the ReZZaloga
                            ' column.
                            _MojMsg(_Prevedi("Pregled zaloge po poslovanicah ne obstaja!"), _
                               "Opozorilo!", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Asterisk, _
                               MessageBoxDefaultButton.Button1, "", "")
                            _objHDA._sSQL = "select '' as poslov,skladisce, naziv, saldoblaga, dobsaldo,odpblgsaldo from sblagd a, sklad b where a.skladisce=b.sifra and sifrablaga='" & Replace(_sSifraBlaga, "'", "''") & "'"
                        End If
                    End If

                    _objHDA._FillDataTable(_objFrmGrid._objTmpDT)
                    _objFrmGrid._sLastSql = _objHDA._sSQL

                End Using

            End If

            ' The grid is bound to the same DataSource object as the BindingSource, so the filled
            ' table drives both.
            _objFrmGrid._objBindingSource.DataSource = _objFrmGrid._objTmpDT
            _objFrmGrid._objDataGridView.DataSource = _objFrmGrid._objBindingSource.DataSource
            _objFrmGrid._objDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize

            ' The F6_SpecSklad layout is applied after binding, so it is applied to a table that
            ' already holds the rows.
            _NaloziDataGridView("F6_SpecSklad", "blago", _objFrmGrid._objDataGridView, _
            _objFrmGrid._objTmpDT, _objFrmGrid._objBindingSource, Nothing, "")

            If _bZalPoPosl = False Then
                _objFrmGrid.Text = _Prevedi("Specifikacija artikov po skladiščih")
            Else
                _objFrmGrid.Text = _Prevedi("Specifikacija artikov po skladiščih in poslovalnicah")
            End If
            _objFrmGrid._sTabelaDic = "blago"
            _objFrmGrid.Width = 650
            _objFrmGrid.Height = 250
            _objFrmGrid._objPanelSpodnji.Height = 20
            ' The dialog is modal, so the Finally release below runs only after the user closes
            ' the grid.
            _objFrmGrid.ShowDialog()
        Catch ex As Exception
            ' Any failure, including a failed query, is logged through _HisLog with the message
            ' and full text and not shown to the user. Finally still releases the form.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            _objFrmGrid.Dispose()
            _objFrmGrid.Close()
            _objFrmGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Releases each of the five shared connection fields that is set and resets it to Nothing.
    ''' Fields that are already Nothing are skipped, so the routine can be called repeatedly.
    ''' </summary>
    Public Sub _ZapriConnectionBaza()
        If Not _objConnBaza Is Nothing Then
            _objConnBaza.Dispose()
            _objConnBaza.Close()
            _objConnBaza = Nothing
        End If

        If Not _objConnBazaSQL Is Nothing Then
            _objConnBazaSQL.Dispose()
            _objConnBazaSQL.Close()
            _objConnBazaSQL = Nothing
        End If

        If Not _objConnCiljSQL Is Nothing Then
            _objConnCiljSQL.Dispose()
            _objConnCiljSQL.Close()
            _objConnCiljSQL = Nothing
        End If

        If Not _objConnOblakSQL Is Nothing Then
            _objConnOblakSQL.Dispose()
            _objConnOblakSQL.Close()
            _objConnOblakSQL = Nothing
        End If

        If Not _objConnNadgradiSQL Is Nothing Then
            _objConnNadgradiSQL.Dispose()
            _objConnNadgradiSQL.Close()
            _objConnNadgradiSQL = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a connection with a two-second timeout reaches the Open state. Every
    ''' SqlException yields False, because the flag starts False.
    ''' </summary>
    Public Function _TestConnectionBaza(ByVal _gsConnecction As String) As Boolean
        Dim _bConnectionBaza As Boolean = False
        ' The timeout text is appended directly, so the incoming string must end with a separator.
        ' For example, "Server=s;Database=d;" becomes "Server=s;Database=d;Connection Timeout=2".
        ' The connection is built before Try, so an error from parsing the string goes to the
        ' caller.
        Dim _objConnBazaSQLTest As New SqlConnection(_gsConnecction & "Connection Timeout=2")
        Try

            _objConnBazaSQLTest.Open()
            If _objConnBazaSQLTest.State = ConnectionState.Open Then
                _bConnectionBaza = True
            End If
        Catch SqlExc As SqlException
            If SqlExc.Number = 53 Or SqlExc.Number = 10060 Then
                _bConnectionBaza = False
            End If

        Finally
            ' The test connection is released whether Open succeeded or threw an exception.
            _objConnBazaSQLTest.Dispose()
            _objConnBazaSQLTest = Nothing
        End Try
        Return _bConnectionBaza
    End Function

    ''' <summary>
    ''' Shows the movement card of one article. It returns early with an error message when no
    ''' article code is given. It asks for customer criteria first when _sImeDica is STRANKE. It
    ''' then picks one data source in order of priority: supplier orders, customer orders, pro forma
    ''' invoices and offers, customer plus article, per branch, and finally the default card
    ''' procedure.
    ''' </summary>
    Public Sub _Kartice_Grid(ByVal _objFrm As System.Object, Optional ByVal _sSifraBlaga As String = "", Optional ByVal _sImeDica As String = "", Optional ByVal _sStaraBaza As String = "", Optional ByVal _bMaterialne As Boolean = False, Optional ByVal _bVse As Boolean = False, Optional ByVal _sStranka As String = "", Optional ByVal _bPoPoslov As Boolean = False, Optional ByVal _bPredracPonudba As Boolean = False, Optional ByVal _bNarociloK As Boolean = False, Optional ByVal _bNarociloD As Boolean = False)
        Dim _objFrmGrid As New SplosnaGrid
        Dim _sWherePogoj As String = ""
        Dim _bBool As Boolean
        Dim _objFrmPogoji As New Splosna
        ' The NERAZRAC setting is read once and passed as _bMat only to the default card
        ' procedure.
        Dim _bNeRazrac As Boolean = CBool(_VARGLOB("NERAZRAC", "L", Nothing, False))


        Try
            If _sSifraBlaga.ToString <> "" Then
                _objFrmGrid.Text = _Prevedi("Pregled kartice - ") & _sSifraBlaga.ToString
                _sWherePogoj = ""
                _bBool = False

                If _bVse = True Then
                    _bBool = _bVse
                End If

                If _sImeDica <> "" Then
                    If UCase(_sImeDica) = "STRANKE" Then
                        _objFrmPogoji.Text = _Prevedi("Kriterij pregleda kartice za stranko")
                        _Nalozi_HiText("K_HiText", "STRANKE", _objFrmPogoji, _
                                    False, Nothing, _objFrmPogoji._objPanelZgornji, Nothing)

                        _Nalozi_Command("K_Button", "STRANKE", _objFrmPogoji, _
                                    Nothing, _objFrmPogoji._objPanelSpodnji)


                        _objFrmPogoji.Height = 200
                        _objFrmPogoji._Preusmeritve()

                        _objFrmPogoji.ShowDialog()
                        ' The criteria dialog signals "continue" with Tag "Naprej". Any other Tag
                        ' closes the dialog and leaves the routine without running a query.
                        If _objFrmPogoji.Tag = "Naprej" Then

                            ' _sWherePogoj is checked after _Skupni_pogoj returns. For example, a
                            ' returned "datum>'x'" becomes "datum>'x' and a.sifrablaga<>'' and
                            ' stranka='K1'", and an empty result becomes just the article and
                            ' customer filter.
                            _Skupni_pogoj(_objFrmPogoji, "<<>>", _sWherePogoj, "", "")

                            If _sWherePogoj <> "" Then
                                _sWherePogoj = _sWherePogoj & " and a.sifrablaga<>'' and  stranka='" & Replace(_sStranka, "'", "''") & "'"
                            Else
                                _sWherePogoj = " a.sifrablaga<>'' and  stranka='" & Replace(_sStranka, "'", "''") & "'"
                            End If

                            _objFrmPogoji.Dispose()
                            _objFrmPogoji.Close()
                            _objFrmPogoji = Nothing
                        Else
                            _objFrmPogoji.Dispose()
                            _objFrmPogoji.Close()
                            _objFrmPogoji = Nothing
                            ' Exit Sub inside Try still runs Finally. _objFrmPogoji is already
                            ' Nothing at that point, so the check there skips it.
                            Exit Sub
                        End If
                    End If
                End If

                _objFrmGrid.Text = _Prevedi("Pregled kartice")
                _objFrmGrid._sTabelaDic = "KARTICE"

                _objFrmGrid._objTmpDT = New DataTable
                Using _objHDA As New HDABase("P", 120)
                    If _gsProvider = "SQL" Then
                        Using _objHDACmd As New HDABase("P", 120)

                            ' The order flags are tested before the other options, so _bNarociloD
                            ' outweighs _bNarociloK, and both outweigh _bPredracPonudba, _sStranka
                            ' and _bPoPoslov.
                            If _bNarociloD = True Then
                                ' In both supplier-order queries, prejem is the open quantity. For
                                ' example, 10 ordered and 4 delivered gives 6, and a fully
                                ' delivered line gives 0. Without PAMI, fully delivered lines are
                                ' also filtered out by a.kolicina>dkolicina.
                                If CBool(_VARGLOB("PAMI", "L", Nothing, False)) = True Then
                                    _objHDACmd._sSQL = "SELECT '' as poslov,a.DATUM ,right(a.STEVILKA,8) as stevilka1,DOKUMENT, stranka as strankaS,naziv1 as nazivS, a.sklad1 as vsklad1, '' as izsklad1,  (case when a.kolicina>a.dkolicina then a.kolicina-a.dkolicina else 0 end ) AS prejem, " & _
                                    "0 AS izdaja, bl.NAZIV AS nazivB, a.NABCENA,a.PRODCENA,A.popust AS POPUST, 0 as rabat1,0 as  rabat2,0 AS SALDO,  'NAROCILO DOB. ' AS tipakcije1,bl.SIFRABLAGA as sifrablaga1, tipakcije ,OZNAKADOK, procdavka, kolicina" & _
                                    "  FROM BLAGO BL, SKUPAJNARD A,(select stevilka,stranka,stranke.naziv1, DOKUMENT from NAROCILOD po left join stranke on po.STRANKA=stranke.sifra ) AS Q " & _
                                    " WHERE A.STEVILKA=Q.STEVILKA AND BL.SIFRABLAGA= A.SIFRaBLAGA  and A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" & _
                                    " ORDER BY A.SIFRABLAGA,A.DATUM, A.STEVILKA"
                                Else
                                    _objHDACmd._sSQL = "SELECT '' as poslov,a.DATUM ,right(a.STEVILKA,8) as stevilka1,DOKUMENT, stranka as strankaS,naziv1 as nazivS, a.sklad1 as vsklad1, '' as izsklad1,  (case when a.kolicina>a.dkolicina then a.kolicina-a.dkolicina else 0 end ) AS prejem, " & _
                                     "0 AS izdaja, bl.NAZIV AS nazivB, a.NABCENA,a.PRODCENA,A.popust AS POPUST, 0 as rabat1,0 as  rabat2,0 AS SALDO,  'NAROCILO DOB. ' AS tipakcije1,bl.SIFRABLAGA as sifrablaga1, tipakcije ,OZNAKADOK, procdavka, kolicina" & _
                                     "  FROM BLAGO BL, SKUPAJNARD A,(select stevilka,stranka,stranke.naziv1, DOKUMENT from NAROCILOD po left join stranke on po.STRANKA=stranke.sifra ) AS Q " & _
                                     " WHERE A.STEVILKA=Q.STEVILKA AND BL.SIFRABLAGA= A.SIFRaBLAGA AND a.kolicina>dkolicina and A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" & _
                                     " ORDER BY A.SIFRABLAGA,A.DATUM, A.STEVILKA"
                                End If
                                _objHDACmd._FillDataTable(_objFrmGrid._objTmpDT)
                            ElseIf _bNarociloK = True Then
                                ' Customer-order lines put the open quantity in izdaja and show
                                ' only lines with kolicina greater than dkolicina. The PAMI
                                ' variant adds dplac. The other variant adds DDobave, taken from
                                ' the line or from the order header when the line value is null,
                                ' and keeps only orders with prenosvknj=0.
                                If CBool(_VARGLOB("PAMI", "L", Nothing, False)) = True Then
                                    _objHDACmd._sSQL = "SELECT '' as poslov,a.DATUM ,a.dplac,right(a.STEVILKA,8) as stevilka1,DOKUMENT, stranka as strankaS,naziv1 as nazivS, '' as vsklad1, a.sklad1 as izsklad1,   0 AS prejem,  " & _
                               " (case when a.kolicina>a.dkolicina then a.kolicina-a.dkolicina else 0 end ) AS izdaja, bl.NAZIV AS nazivB, a.NABCENA,a.PRODCENA,A.popust AS POPUST, rabat1,  rabat2,0 AS SALDO, " & _
                               " 'NAROCILO KUP. ' AS tipakcije1,bl.SIFRABLAGA as sifrablaga1, tipakcije ,OZNAKADOK, procdavka, kolicina, oznaka" & _
                               "  FROM BLAGO BL, SKUPAJNARK A,(select stevilka,stranka,stranke.naziv1,rabat1, po.rabat2, DOKUMENT from NAROCILOK po left join stranke on po.STRANKA=stranke.sifra ) AS Q " & _
                               " WHERE A.STEVILKA=Q.STEVILKA AND BL.SIFRABLAGa= A.SIFRaBLAGA and a.kolicina>dkolicina AND A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" & _
                               " ORDER BY A.SIFRABLAGA,A.DATUM, A.STEVILKA"
                                Else
                                    _objHDACmd._sSQL = "SELECT '' as poslov,a.DATUM ,( case when a.ddobave is null then q.ddobave  else a.ddobave end) as DDobave,right(a.STEVILKA,8) as stevilka1,DOKUMENT, stranka as strankaS,naziv1 as nazivS, '' as vsklad1, a.sklad1 as izsklad1,   0 AS prejem,  " & _
                               " (case when a.kolicina>a.dkolicina then a.kolicina-a.dkolicina else 0 end ) AS izdaja, bl.NAZIV AS nazivB, a.NABCENA,a.PRODCENA,A.popust AS POPUST, rabat1,  rabat2,0 AS SALDO, " & _
                               " 'NAROCILO KUP. ' AS tipakcije1,bl.SIFRABLAGA as sifrablaga1, tipakcije ,OZNAKADOK, procdavka, kolicina, oznaka" & _
                               "  FROM BLAGO BL, SKUPAJNARK A,(select stevilka,stranka,stranke.naziv1,rabat1, po.rabat2, DOKUMENT, po.ddobave, po.prenosvknj from NAROCILOK po left join stranke on po.STRANKA=stranke.sifra ) AS Q " & _
                               " WHERE prenosvknj=0 and A.STEVILKA=Q.STEVILKA AND BL.SIFRABLAGa= A.SIFRaBLAGA and a.kolicina>dkolicina AND A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" & _
                               " ORDER BY A.SIFRABLAGA,A.DATUM, A.STEVILKA"
                                End If
                                _objHDACmd._FillDataTable(_objFrmGrid._objTmpDT)
                            Else
                                ' The pro forma and offer procedures receive the collected
                                ' condition and the article code. _sStaraBaza is passed as empty
                                ' and both flags as 0, whatever the caller passed.
                                If _bPredracPonudba = True Then
                                    If _bPoPoslov = True Then
                                        _objHDACmd._sSQL = "_spDTVrniKarticoPredRacPonudbaPoPoslovRS"
                                    Else
                                        _objHDACmd._sSQL = "_spDTVrniKarticoPredRacPonudbaRS"
                                    End If
                                    _objHDACmd._InitializeCommand()
                                    _objHDACmd._AddParameter("_sWhere", "VARCHAR", 4000, _sWherePogoj)
                                    _objHDACmd._AddParameter("_sSifraBlaga", "VARCHAR", 30, _sSifraBlaga)
                                    _objHDACmd._AddParameter("_sStaraBaza", "VARCHAR", 4000, "")
                                    _objHDACmd._AddParameter("_bMat", "LOGICAL", 0, 0)
                                    _objHDACmd._AddParameter("_bVse", "LOGICAL", 0, 0)
                                    _objHDACmd._FillDataTableParm(_objFrmGrid._objTmpDT)
                                Else
                                    ' The customer card procedure takes only the customer code (8
                                    ' characters) and the article code. The collected _sWherePogoj
                                    ' is not passed to it.
                                    If _sStranka <> "" Then
                                        _objHDACmd._sSQL = "_spDTVrniKarticoStranke_Artikel"
                                        _objHDACmd._InitializeCommand()
                                        _objHDACmd._AddParameter("_sSifraStranke", "VARCHAR", 8, _sStranka)
                                        _objHDACmd._AddParameter("_sSifraBlaga", "VARCHAR", 100, _sSifraBlaga)
                                    ElseIf _bPoPoslov = True Then
                                        _objHDACmd._sSQL = "_spDTVrniKarticoPoPoslov"
                                        _objHDACmd._InitializeCommand()
                                        _objHDACmd._AddParameter("_sWhere", "VARCHAR", 4000, _sWherePogoj)
                                        _objHDACmd._AddParameter("_sSifraBlaga", "VARCHAR", 40, _sSifraBlaga)
                                        _objHDACmd._AddParameter("_sStaraBaza", "VARCHAR", 4000, "")
                                        _objHDACmd._AddParameter("_bMat", "LOGICAL", 0, 0)
                                        _objHDACmd._AddParameter("_bVse", "LOGICAL", 0, 0)
                                    Else
                                        ' Only the default procedure receives the caller's
                                        ' _sStaraBaza and the NERAZRAC flag.
                                        _objHDACmd._sSQL = "_spDTVrniKarticoRS"
                                        _objHDACmd._InitializeCommand()
                                        _objHDACmd._AddParameter("_sWhere", "VARCHAR", 4000, _sWherePogoj)
                                        _objHDACmd._AddParameter("_sSifraBlaga", "VARCHAR", 40, _sSifraBlaga)
                                        _objHDACmd._AddParameter("_sStaraBaza", "VARCHAR", 4000, _sStaraBaza)
                                        _objHDACmd._AddParameter("_bMat", "LOGICAL", 0, _bNeRazrac)
                                        _objHDACmd._AddParameter("_bVse", "LOGICAL", 0, 0)
                                    End If
                                    _objHDACmd._FillDataTableParm(_objFrmGrid._objTmpDT)
                                End If
                            End If
                        End Using

                    Else


                        ' Other providers get their SQL text from _VrniSQLKartic. It receives the
                        ' calling form and every filter, including _bMaterialne and _bVse, which
                        ' the SQL provider branches do not pass to any procedure.
                        _objHDA._sSQL = _VrniSQLKartic(_objFrm, _sWherePogoj, _sSifraBlaga, _sImeDica, _sStaraBaza, _bMaterialne, _bVse)
                        _objHDA._FillDataTable(_objFrmGrid._objTmpDT)
                        _objFrmGrid._sLastSql = _objHDA._sSQL


                    End If

                End Using

                _objFrmGrid._objBindingSource.DataSource = _objFrmGrid._objTmpDT
                _objFrmGrid._objDataGridView.DataSource = _objFrmGrid._objBindingSource.DataSource

                ' The layout key follows the caller. STRANKE uses F3_KarticaStranke,
                ' customer-order cards use the KARTICENARK table key, and everything else uses
                ' F3_KarticaBlago with KARTICE.
                If _sImeDica <> "" Then
                    If UCase(_sImeDica) = "STRANKE" Then
                        _NaloziDataGridView("F3_KarticaStranke", "KARTICE", _objFrmGrid._objDataGridView, _
                                           _objFrmGrid._objTmpDT, _objFrmGrid._objBindingSource, Nothing, "")
                    Else
                        _NaloziDataGridView("F3_KarticaBlago", "KARTICE", _objFrmGrid._objDataGridView, _
                                            _objFrmGrid._objTmpDT, _objFrmGrid._objBindingSource, Nothing, "")

                    End If
                Else
                    If _bNarociloK = True Then
                        _NaloziDataGridView("F3_KarticaBlago", "KARTICENARK", _objFrmGrid._objDataGridView, _
                                            _objFrmGrid._objTmpDT, _objFrmGrid._objBindingSource, Nothing, "")
                    Else
                        _NaloziDataGridView("F3_KarticaBlago", "KARTICE", _objFrmGrid._objDataGridView, _
                                            _objFrmGrid._objTmpDT, _objFrmGrid._objBindingSource, Nothing, "")
                    End If
                End If

                ' The width grows relative to the form's current width rather than being set to a
                ' fixed value.
                _objFrmGrid.Width = _objFrmGrid.Width + 300
                _objFrmGrid._objPanelSpodnji.Height = 20
                If _bNarociloK = True AndAlso CBool(_VARGLOB("PAMI", "L", Nothing, False)) = True Then
                    _objFrmGrid._sTabelaDic = "KARTICENARK" 'ne dodajamo kol v NarKart,ker stan dodajamo v narkup
                End If
                Dim _bSkrijNC As Boolean = False
                Using _objHDANC As New HDABase("P", 120)
                    ' The per-user SKRIJNC setting decides whether purchase prices are hidden. The
                    ' user name has its quotes doubled for the literal. If no row exists, the flag
                    ' stays False.
                    _objHDANC._sSQL = "select vrednost from nastavitve where spremenljivka='SKRIJNC' and uporabnik='" & Replace(_gsUporabnik, "'", "''") & "'"
                    _objHDANC._FillDataReader()
                    If _objHDANC._objDataReader.HasRows Then
                        _objHDANC._objDataReader.Read()
                        ' JeNul is given False as its fallback for the vrednost value before the
                        ' result is converted with CBool.
                        _bSkrijNC = CBool(JeNul(_objHDANC._objDataReader.Item("vrednost"), False))
                    End If
                End Using
                If _bSkrijNC = True Then
                    ' Only the nabcena column is hidden. Its value still stays in the bound table.
                    _objFrmGrid._objDataGridView.Columns("nabcena").Visible = False
                End If
                _objFrmGrid.ShowDialog()
            Else
                ' A missing article code stops the routine before any form or query work. Finally
                ' still releases the unused forms.
                _MojMsg(_Prevedi("Šifra ni določena!"), _
                "", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error, _
                MessageBoxDefaultButton.Button1, "", "")

            End If

        Catch ex As Exception
            ' Errors are written to the log through _HisLog and not shown to the user. Finally
            ' still releases both forms.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            _objFrmGrid.Dispose()
            _objFrmGrid.Close()
            _objFrmGrid = Nothing
            ' The criteria form is set to Nothing once it has been closed in the STRANKE path. It
            ' is released here only when that path never ran.
            If Not _objFrmPogoji Is Nothing Then
                _objFrmPogoji.Dispose()
            End If
        End Try

    End Sub

End Module
