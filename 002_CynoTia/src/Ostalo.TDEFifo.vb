Imports System.Text

Partial Module Ostalo

    ''' <summary>
    ''' Recalculates the FIFO cost price (FIFOCENA) in SKUPAJ for every article of the given store
    ''' type. _sWhere is an extra SQL condition appended with AND, _sTipSklad is the store type
    ''' compared with dbo._fnVrniTipSklad, and the default date #1/1/1900# means the whole history
    ''' is recalculated rather than only rows from _dDatumZac onward. Work runs in three phases:
    ''' reset FIFOCENA defaults, load the article cards in order, then replay each card and write
    ''' one batch of updates per article.
    ''' </summary>
    Public Sub _TDEFifo(Optional ByVal _sWhere As String = "", Optional ByVal _sTipSklad As String = "", Optional ByVal _dDatumZac As Date = #1/1/1900#)
        ' zlotCena, zlotaced and zadnjaCena carry prices from one card entry to the next; z and z1
        ' (both Decimal, like zlb) add up quantity and value so that z1 / z gives the averaged
        ' FIFO price written for a single entry.
        Dim i As Long, j As Long, zlotCena As Decimal, zlotaced As Decimal, zadnjaCena As Decimal, z, z1, zlb As Decimal, zStevilo As Long
        ' Counts the warnings raised for articles whose card is inconsistent; it is only
        ' incremented, never read.
        Dim zStDokUp As Decimal
        Dim myPnumstr As String = ""

        ' Price of the last receipt whose document number does not have "S" as its fifth
        ' character; used to price returns when zadnjaCena is zero.
        Dim cenaprejsnji As Decimal
        ' Running value of stock received for the current article, built from receipts and returns
        ' and corrected when a negative receipt is repriced.
        Dim ZalogaRaz As Decimal
        ' Running quantity balance of the current article while its rows are loaded into kK,
        ' stored in each entry as _nSaldo.
        Dim k1 As Decimal
        ' Running value of all issues of the current article at their FIFO prices, compared with
        ' ZalogaRaz after the article is done.
        Dim vsota As Decimal
        ' Card entries of one article in load order; rebuilt for every article.
        Dim kK() As _cKartica
        Dim dtKar As New DataTable
        Dim drKar As DataRow
        Dim tSifra As String
        Dim zl As Long

        Dim SQL As String
        ' True when the user setting NAS_Lfifo is non-zero; it selects the yearly ordering of the
        ' card instead of the monthly one.
        Dim FiFoVel As Boolean = False

        Dim PocakajTekstObr As New PocakajTekst
        Dim rVal As Long = 0

        Dim jInd As Long = 0
        ' Collects the UPDATE statements for one article; it is executed in one transaction and
        ' then replaced by an empty builder.
        Dim sqlScript As New System.Text.StringBuilder
        Try

            Dim bLagajna As Boolean

            ' Together with the store type, this global flag decides whether returns and negative
            ' receipts get a computed FIFO price or a price taken from the database.
            bLagajna = AppVars._VARGLOB("HBLAGAJNA", "L", Nothing, False)
            ' Quotes are doubled once here because _sTipSklad is pasted into every SQL literal
            ' below.
            _sTipSklad = Replace(_sTipSklad, "'", "''")
            Using hdbC = New HDABase("P", 120)
                hdbC._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE UPORABNIK='" & Replace(AppVars._gsUporabnik, "'", "''") & "' AND SPREMENLJIVKA='NAS_Lfifo'"
                hdbC._FillDataReader()
                If hdbC._objDataReader.HasRows Then

                    hdbC._objDataReader.Read()

                    ' Any non-zero stored value switches to the yearly ordering; a missing row
                    ' leaves FiFoVel False.
                    If hdbC._objDataReader(0) <> 0 Then
                        FiFoVel = True
                    End If

                End If

            End Using

            ' The wait form stays open for the whole run and is closed in the Finally block, also
            ' after an error.
            PocakajTekstObr.Show()
            PocakajTekstObr._objlblOpis.Text = "Uskladitev pripravljam podatke"
            ' The 1900 default acts as "no start date": the resets then touch all rows of the
            ' store type instead of only rows dated from _dDatumZac.
            If _dDatumZac = #1/1/1900# Then

                ' The four resets must run before the card is loaded, so that rows the replay
                ' below does not update keep these defaults.
                If _sWhere = "" Then
                    Using hdb = New HDABase("P", 120)
                        ' Rows whose goods type is N or S (charindex finds the type in 'NS') get a
                        ' FIFO price of zero; the load below excludes these goods.
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')<>0 and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'"

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        ' Rows without an article code also get zero, since they never appear on
                        ' any card.
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE (SIFRABLAGA='' OR SIFRABLAGA is null) and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'"

                        hdb._ExecuteStoredProcedure()
                    End Using

                    Using hdb = New HDABase("P", 120)
                        ' Ordinary receipts start with their purchase price as FIFO price; the
                        ' replay only overwrites receipts with negative quantities.
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE TIPAKCIJE='D' and oznakadok<>'S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'"

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        ' Every row marked oznakadok='S' keeps its purchase price, whatever its
                        ' action type.
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE oznakadok='S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'"

                        hdb._ExecuteStoredProcedure()
                    End Using
                Else

                    ' Same four resets as in the branch above, narrowed by the caller's condition.
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')<>0 and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE (SIFRABLAGA='' OR SIFRABLAGA is null) and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere

                        hdb._ExecuteStoredProcedure()
                    End Using

                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE TIPAKCIJE='D' and oznakadok<>'S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE oznakadok='S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere

                        hdb._ExecuteStoredProcedure()
                    End Using


                End If
            Else
                ' Same four resets, restricted to rows dated on or after the start date, so
                ' earlier FIFO prices stay untouched.
                If _sWhere = "" Then
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')<>0 and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'" & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE (SIFRABLAGA='' OR SIFRABLAGA is null) and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'" & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using

                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE TIPAKCIJE='D' and oznakadok<>'S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'" & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE oznakadok='S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "'" & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using

                Else
                    ' Same resets restricted both by the caller's condition and by the start date.
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')<>0 and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere & " AND  datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=0 WHERE (SIFRABLAGA='' OR SIFRABLAGA is null) and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using

                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE TIPAKCIJE='D' and oznakadok<>'S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using
                    Using hdb = New HDABase("P", 120)
                        hdb._sSQL = "UPDATE SKUPAJ SET FIFOCENA=NABCENA WHERE oznakadok='S' and dbo._fnVrniTipSklad(sklad1)='" & _sTipSklad & "' and " & _sWhere & " AND datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False)

                        hdb._ExecuteStoredProcedure()
                    End Using


                End If

            End If


            ' A new empty table receives the card rows of all articles.
            dtKar.Clear()
            dtKar.Dispose()
            dtKar = Nothing
            dtKar = New DataTable
            Using hdbp = New HDABase("P", 120)
                If _dDatumZac = #1/1/1900# Then
                    If _sWhere = "" Then
                        If FiFoVel = False Then
                            ' Monthly order: rows are grouped per article, then by year and month;
                            ' inside a month receipts come before issues, and an issue with
                            ' negative quantity is sorted as a receipt, so the goods exist before
                            ' the month's issues consume them.
                            SQL = "SELECT  stevilka, zap_st, tipakcije,sifrablaga, nabcena, kolicina, oznakadok, datum, sklad1   from SKUPAJ S " _
                                & " WHERE sifrablaga<>'' and sifrablaga is not null and charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')=0 and  dbo._fnVrniTipSklad( S.sklad1)='" & _sTipSklad & "'" _
                                & " ORDER BY S.SIFRABLAGA ASC, year(S.datum) asc,month(S.DATUM) ASC,(case when kolicina<0 and tipakcije='P' then 'D' else TIPAKCIJE end ) asc,S.DATUM,  stevilka asc,zap_st asc"

                        Else
                            ' Yearly order: without the year and month keys every receipt and
                            ' negative issue of an article sorts before all its issues, which are
                            ' then ordered by date, document and position.
                            SQL = "SELECT  stevilka, zap_st, tipakcije,sifrablaga, nabcena, kolicina, oznakadok, datum, sklad1  from SKUPAJ S  " _
                     & " WHERE sifrablaga<>'' and sifrablaga is not null and charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')=0  and dbo._fnVrniTipSklad( sklad1)='" & _sTipSklad & "' oRDER BY S.SIFRABLAGA ASC,(case when kolicina<0 and tipakcije='P' then 'D' else TIPAKCIJE end) asc,S.DATUM, stevilka asc,zap_st asc"

                        End If

                    Else



                    End If

                Else
                    If _sWhere = "" Then
                        If FiFoVel = False Then
                            ' With a start date, opening rows from SKUPAJzac dated exactly on the
                            ' start date are combined with SKUPAJ rows from that date onward, so
                            ' the replay starts from the opening stock; nabcena of the opening
                            ' rows is turned from NULL into 0.
                            SQL = "select * from (SELECT  stevilka, zap_st, tipakcije,sifrablaga, isnull(nabcena,0) as nabcena, kolicina, oznakadok, datum, sklad1   from SKUPAJzac S " _
                            & " WHERE sifrablaga<>'' and sifrablaga is not null and  dbo._fnVrniTipSklad( S.sklad1)='" & _sTipSklad & "' and datum=" & _PretvoriV_SQLDatum(_dDatumZac, False) _
                            & " union all " _
                            & "SELECT  stevilka, zap_st, tipakcije,sifrablaga, nabcena, kolicina, oznakadok, datum, sklad1   from SKUPAJ S " _
                            & " WHERE sifrablaga<>'' and sifrablaga is not null and charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')=0 and  dbo._fnVrniTipSklad( S.sklad1)='" & _sTipSklad & "' and datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False) _
                              & ") as x ORDER BY SIFRABLAGA ASC, year(datum) asc,month(DATUM) ASC,(case when kolicina<0 and tipakcije='P' then 'D' else TIPAKCIJE end ) asc,DATUM,  stevilka asc,zap_st asc"


                        Else



                            ' Yearly order for the start-date case, over the same combined opening
                            ' and later rows.
                            SQL = "select * from (SELECT  stevilka, zap_st, tipakcije,sifrablaga, isnull(nabcena,0) as nabcena, kolicina, oznakadok, datum, sklad1  from SKUPAJzac S  " _
                            & " WHERE sifrablaga<>'' and sifrablaga is not null and dbo._fnVrniTipSklad( sklad1)='" & _sTipSklad & "' and datum=" & _PretvoriV_SQLDatum(_dDatumZac, False) _
                            & " union ALL " _
                            & "SELECT  stevilka, zap_st, tipakcije,sifrablaga, nabcena, kolicina, oznakadok, datum, sklad1  from SKUPAJ S  " _
                            & " WHERE sifrablaga<>'' and sifrablaga is not null and charindex(dbo._fnVrniTipblaga(sifrablaga),'NS')=0  and dbo._fnVrniTipSklad( sklad1)='" & _sTipSklad & "' and datum>=" & _PretvoriV_SQLDatum(_dDatumZac, False) _
                            & ") as x oRDER BY SIFRABLAGA ASC,(case when kolicina<0 and tipakcije='P' then 'D' else TIPAKCIJE end) asc,DATUM, stevilka asc,zap_st asc"

                        End If

                    Else

                    End If

                End If

                ' For the SQL provider the text is sent as a 4000-character VARCHAR parameter to
                ' _spDTVrniRecords; other providers run the text directly.
                If AppVars._gsProvider = "SQL" Then
                    hdbp._sSQL = "_spDTVrniRecords"
                    hdbp._InitializeCommand()
                    hdbp._AddParameter("sSQL", "VARCHAR", 4000, SQL)
                    hdbp._FillDataTableParm(dtKar)

                Else

                    hdbp._sSQL = SQL
                    hdbp._FillDataTable(dtKar)

                End If
            End Using

            ' The wait form names the chosen variant, monthly or yearly.
            If FiFoVel = False Then
                PocakajTekstObr._SpremeniOpis("Uskladitev -računam MESEČNI fifo")
            Else
                PocakajTekstObr._SpremeniOpis("Uskladitev -računam LETNI fifo")
            End If
            If dtKar.Rows.Count > 0 Then

                rVal = 0
                ' rVal points at the first unread row; the inner loop advances it by one for each
                ' row it reads, so every pass of this loop handles exactly one article.
                Do Until rVal > dtKar.Rows.Count - 1

                    tSifra = dtKar.Rows(rVal).Item("SIFRABLAGA")
                    PocakajTekstObr._SpremeniTekoce(tSifra)
                    k1 = 0
                    ' The array starts with two slots; after each row it is resized to zl + 1, so
                    ' the filled entries are always 0 to zl - 1 and the slot at zl is the next one
                    ' to fill.
                    kK = Nothing
                    zl = 0
                    ReDim kK(1)

                    For jInd = rVal To dtKar.Rows.Count - 1
                        drKar = dtKar.Rows(jInd)


                        ' Rows are sorted by article, so the first row with a different code
                        ' (compared without case) ends the current card and is left for the next
                        ' pass.
                        If UCase(tSifra) <> UCase(drKar.Item("SIFRABLAGA")) Then
                            Exit For
                        End If

                        myPnumstr = drKar.Item("stevilka")
                        zStevilo = drKar.Item("zap_st")
                        ' A new entry is created for every row, but only D and P rows advance zl;
                        ' rows of any other type are overwritten by the next row and still
                        ' consumed through rVal.
                        kK(zl) = New _cKartica
                        Select Case drKar.Item("TIPAKCIJE")

                            Case "D"
                                ' Receipts raise the balance; issues below lower it.
                                k1 += drKar.Item("kolicina")
                                With kK(zl)
                                    ._nZaporedje = zl
                                    ._dDatum = drKar.Item("DATUM")
                                    ._nKolicina = drKar.Item("KOLICINA")
                                    ._sTipakcije = "D"
                                    ._nNabcena = JeNul(drKar.Item("NABCENA"), 0)
                                    ._sStevilka = drKar.Item("stevilka")
                                    ._nZap_st = drKar.Item("ZAP_ST")
                                    ._nSaldo = k1
                                    ._sSklad = drKar.Item("SKLAD1")

                                End With
                                zl += 1
                            Case "P"
                                k1 -= drKar.Item("kolicina")
                                With kK(zl)
                                    ._nZaporedje = zl
                                    ._dDatum = drKar.Item("DATUM")
                                    ._nKolicina = drKar.Item("KOLICINA")
                                    ._sTipakcije = "P"
                                    ._nNabcena = 0
                                    ._sStevilka = drKar.Item("stevilka")
                                    ._nZap_st = drKar.Item("ZAP_ST")
                                    ._nSaldo = k1
                                    ._sSklad = drKar.Item("SKLAD1")
                                End With
                                zl += 1

                            Case Else
                                zl += 0
                        End Select
                        tSifra = drKar.Item("sifrablaga").ToString
                        PocakajTekstObr._objlblTekoce.Text = tSifra
                        ' Keeps one spare slot after the filled entries; this is why the loops
                        ' below stop at kK.Length - 2 and skip empty entries.
                        ReDim Preserve kK(zl)
                        rVal += 1
                    Next

                    ' Per-article totals start at zero; zlotaced is not reset here.
                    z = 0
                    z1 = 0
                    zlotCena = 0
                    zlb = 0
                    zadnjaCena = 0
                    cenaprejsnji = 0
                    ZalogaRaz = 0
                    vsota = 0

                    ' Replays the card in load order: receipts add stock, returns become receipts,
                    ' negative receipts are offset against receipts, and issues consume the oldest
                    ' receipts first.
                    For j = 0 To kK.Length - 1
                        If Not kK(j) Is Nothing Then

                            myPnumstr = kK(j)._sStevilka
                            zStevilo = kK(j)._nZap_st

                            ' A card whose first entry is a positive non-receipt means goods were
                            ' issued before any receipt; the user is warned, but the replay still
                            ' goes on.
                            If j = 0 And kK(j)._sTipakcije <> "D" And kK(j)._nKolicina > 0 Then

                                zStDokUp = zStDokUp + 1
                                _MojMsg(Prevodi._Prevedi("NAPAKA NA KARTICI! ARTIKEL:") & tSifra & Prevodi._Prevedi(" NIMA NA PREVEM MESTU PREJEMA!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
                            End If

                            ' Receipts with a quantity add to the stock value at the purchase
                            ' price rounded to 4 decimals; for a negative receipt this lowers the
                            ' value, and the correction below replaces that with the FIFO value.
                            If kK(j)._sTipakcije = "D" And kK(j)._nKolicina <> 0 Then
                                ' Receipts whose document number has "S" as its fifth character do
                                ' not set the price used for later returns.
                                If Mid(kK(j)._sStevilka, 5, 1) <> "S" Then

                                    zadnjaCena = kK(j)._nNabcena
                                End If

                                zlotaced = kK(j)._nNabcena
                                ZalogaRaz = ZalogaRaz + kK(j)._nKolicina * _myRound(kK(j)._nNabcena, 4)
                            End If

                            If kK(j)._sTipakcije = "D" And Mid(kK(j)._sStevilka, 5, 1) <> "S" Then
                                cenaprejsnji = kK(j)._nNabcena
                            End If


                            ' An issue with negative quantity is a return: it is turned into a
                            ' positive receipt, so later issues can consume it.
                            If kK(j)._sTipakcije = "P" And kK(j)._nKolicina < 0 Then
                                kK(j)._nKolicina = Math.Abs(kK(j)._nKolicina)
                                kK(j)._sTipakcije = "D"
                                If kK(j)._nZaporedje = -1 Then
                                    kK(j)._nNabcena = zlotaced
                                ElseIf zadnjaCena <> 0 Then
                                    kK(j)._nNabcena = zadnjaCena

                                Else
                                    kK(j)._nNabcena = cenaprejsnji

                                End If

                                ' The return's price becomes the reference for later returns and
                                ' its value is added to the receipts.
                                zadnjaCena = kK(j)._nNabcena
                                cenaprejsnji = kK(j)._nNabcena
                                ZalogaRaz = ZalogaRaz + kK(j)._nKolicina * kK(j)._nNabcena

                                If Not kK(j)._nZaporedje = -1 Then
                                    ' Without the flag a return in a store of type D takes its
                                    ' FIFO price from dbo._fnVrniZNabcena for article, store and
                                    ' date, and its quantity is cleared so that no later issue can
                                    ' draw on it.
                                    If bLagajna Or (Not bLagajna And _sTipSklad <> "D") Then

                                        sqlScript.Append("update skupaj set fifocena=" & _PretvoriV_SQLDbl(kK(j)._nNabcena) & " where STEVILKA='" & Replace(myPnumstr, "'", "''") & "' AND ZAP_ST=" & zStevilo & " AND SIFRABLAGA='" & Replace(tSifra, "'", "''") & "' ;")

                                    Else
                                        sqlScript.Append("update skupaj set fifocena=dbo._fnVrniZNabcena('" & Replace(tSifra, "'", "''") & "','" & Replace(kK(j)._sSklad, "'", "''") & "'," & _
                                            _PretvoriV_SQLDatum(kK(j)._dDatum, False) & ") where STEVILKA='" & Replace(myPnumstr, "'", "''") & "' AND ZAP_ST=" & zStevilo & " AND SIFRABLAGA='" & Replace(tSifra, "'", "''") & "'; ")

                                        kK(j)._nKolicina = 0

                                    End If
                                End If


                            ElseIf kK(j)._sTipakcije = "D" And kK(j)._nKolicina < 0 Then
                                z = 0
                                z1 = 0

                                If bLagajna Or (Not bLagajna And _sTipSklad <> "D") Then
                                    For i = j - 1 To 0 Step -1

                                        ' zlotaced ends up as the price of the last qualifying
                                        ' receipt visited, which values any quantity left
                                        ' unmatched.
                                        If kK(i)._sTipakcije = "D" And Mid(kK(i)._sStevilka, 5, 1) <> "S" And kK(i)._nKolicina > 0 Then
                                            zlotCena = kK(i)._nNabcena
                                            zlotaced = kK(i)._nNabcena
                                            zlb = i

                                        End If
                                        ' zlotCena follows every receipt visited, marked S or not.
                                        If kK(i)._sTipakcije = "D" Then

                                            zlotCena = kK(i)._nNabcena
                                        End If
                                        If kK(i)._sTipakcije = "D" And Mid(kK(i)._sStevilka, 5, 1) <> "S" And kK(i)._nKolicina > 0 Then

                                            ' Either the whole receipt is used up and the negative
                                            ' quantity moves toward zero, or only part of it is
                                            ' needed. Example: -5 against an earlier 3 at 2.00 and
                                            ' an older 10 at 2.50 gives z = 5, z1 = 6 + 5 = 11,
                                            ' which leaves 8 of the older receipt.
                                            If Math.Abs(kK(j)._nKolicina) >= kK(i)._nKolicina Then

                                                z = z + kK(i)._nKolicina
                                                z1 = z1 + kK(i)._nKolicina * kK(i)._nNabcena


                                                kK(j)._nKolicina = kK(j)._nKolicina + kK(i)._nKolicina

                                                kK(i)._nKolicina = 0

                                            Else

                                                z = z + Math.Abs(kK(j)._nKolicina)
                                                z1 = z1 + Math.Abs(kK(j)._nKolicina) * kK(i)._nNabcena

                                                kK(i)._nKolicina = kK(i)._nKolicina + kK(j)._nKolicina

                                                kK(j)._nKolicina = 0
                                            End If

                                        End If

                                        ' The walk stops as soon as the negative receipt is fully
                                        ' offset.
                                        If kK(j)._nKolicina = 0 Then
                                            Exit For
                                        End If

                                    Next

                                    ' When earlier receipts do not cover the quantity, later
                                    ' receipts are consumed the same way, up to the last filled
                                    ' slot.
                                    If kK(j)._nKolicina <> 0 Then
                                        For i = j + 1 To kK.Length - 2

                                            If kK(i)._sTipakcije = "D" And Mid(kK(i)._sStevilka, 5, 1) <> "S" And kK(i)._nKolicina > 0 Then
                                                zlotCena = kK(i)._nNabcena
                                                zlotaced = kK(i)._nNabcena
                                                zlb = i

                                            End If
                                            If kK(i)._sTipakcije = "D" Then

                                                zlotCena = kK(i)._nNabcena
                                            End If
                                            If kK(i)._sTipakcije = "D" And Mid(kK(i)._sStevilka, 5, 1) <> "S" And kK(i)._nKolicina > 0 Then

                                                If Math.Abs(kK(j)._nKolicina) >= kK(i)._nKolicina Then

                                                    z = z + kK(i)._nKolicina
                                                    z1 = z1 + kK(i)._nKolicina * kK(i)._nNabcena


                                                    kK(j)._nKolicina = kK(j)._nKolicina + kK(i)._nKolicina

                                                    kK(i)._nKolicina = 0

                                                Else

                                                    z = z + Math.Abs(kK(j)._nKolicina)
                                                    z1 = z1 + Math.Abs(kK(j)._nKolicina) * kK(i)._nNabcena

                                                    kK(i)._nKolicina = kK(i)._nKolicina + kK(j)._nKolicina

                                                    kK(j)._nKolicina = 0
                                                End If

                                            End If

                                            If kK(j)._nKolicina = 0 Then
                                                Exit For
                                            End If


                                        Next
                                    End If
                                End If
                                ' Any quantity still unmatched, and in the database-priced store
                                ' case the whole quantity, is valued at zlotaced.
                                If kK(j)._nKolicina < 0 Then
                                    z = z + Math.Abs(kK(j)._nKolicina)
                                    z1 = z1 + Math.Abs(kK(j)._nKolicina) * zlotaced
                                End If
                                ' Nothing is written when no quantity was matched, or when the
                                ' averaged price rounds to the same two decimals as the document
                                ' price.
                                If z <> 0 Then

                                    If _myRound(kK(j)._nNabcena, 2) <> _myRound(z1 / z, 2) Then

                                        ' Takes back the value added at the document price and
                                        ' subtracts the FIFO value. With the example above at a
                                        ' document price of 2.40, -12.00 is first added, then
                                        ' +12.00 and -11.00, so the net change is -11.00.
                                        ZalogaRaz = ZalogaRaz + (z * kK(j)._nNabcena)
                                        ZalogaRaz = ZalogaRaz - z1

                                        If bLagajna Or (Not bLagajna And _sTipSklad <> "D") Then

                                            ' The FIFO price of the negative receipt is the
                                            ' average z1 / z, 2.20 in the example.
                                            sqlScript.Append("update skupaj set fifocena=" & _PretvoriV_SQLDbl(z1 / z) & " where STEVILKA='" & Replace(myPnumstr, "'", "''") & "' AND ZAP_ST=" & zStevilo & " AND SIFRABLAGA='" & Replace(tSifra, "'", "''") & "' ;")

                                        Else
                                            ' In the database-priced store case the row keeps its
                                            ' purchase price and the entry's quantity is cleared.
                                            sqlScript.Append("update skupaj set fifocena=nabcena where STEVILKA='" & Replace(myPnumstr, "'", "''") & "' AND ZAP_ST=" & zStevilo & " AND SIFRABLAGA='" & Replace(tSifra, "'", "''") & "'; ")

                                            kK(j)._nKolicina = 0

                                        End If
                                    End If
                                End If

                            ElseIf kK(j)._sTipakcije = "P" And kK(j)._nKolicina > 0 Then

                                z = 0
                                z1 = 0

                                For i = 0 To kK.Length - 2
                                    myPnumstr = kK(j)._sStevilka
                                    zStevilo = kK(j)._nZap_st

                                    ' zlotCena ends up as the price of the last receipt visited
                                    ' and values any shortfall below.
                                    If kK(i)._sTipakcije = "D" Then
                                        zlotCena = kK(i)._nNabcena
                                        zlb = i
                                    End If

                                    If kK(i)._sTipakcije = "D" And kK(i)._nKolicina > 0 Then
                                        ' Receipts are used up in whole or in part, and the
                                        ' issue's cost is added to vsota. Example: an issue of 12
                                        ' against 10 at 1.00 and 5 at 1.20 takes 10 (z1 = 10),
                                        ' then 2 (z1 = 12.40), and leaves 3 of the second receipt.
                                        If Math.Abs(kK(j)._nKolicina) >= kK(i)._nKolicina Then
                                            z = z + kK(i)._nKolicina
                                            z1 = z1 + kK(i)._nKolicina * kK(i)._nNabcena
                                            vsota = vsota + kK(i)._nKolicina * kK(i)._nNabcena
                                            kK(j)._nKolicina = kK(j)._nKolicina - kK(i)._nKolicina

                                            kK(i)._nKolicina = 0
                                        Else


                                            z = z + Math.Abs(kK(j)._nKolicina)
                                            z1 = z1 + Math.Abs(kK(j)._nKolicina) * kK(i)._nNabcena
                                            vsota = vsota + kK(j)._nKolicina * kK(i)._nNabcena
                                            kK(i)._nKolicina = kK(i)._nKolicina - kK(j)._nKolicina

                                            kK(j)._nKolicina = 0

                                        End If

                                    End If

                                    If kK(j)._nKolicina = 0 Then
                                        Exit For
                                    End If

                                Next

                                ' When stock runs out, the rest of the issue is still costed, at
                                ' the last receipt price seen, so z1 / z stays defined.
                                If kK(j)._nKolicina > 0 Then
                                    vsota = vsota + kK(j)._nKolicina * zlotCena

                                    z = z + kK(j)._nKolicina
                                    z1 = z1 + kK(j)._nKolicina * zlotCena

                                End If

                                ' The issue's FIFO price is the average z1 / z, about 1.0333 in
                                ' the example.
                                If Not kK(j)._nZaporedje = -1 Then
                                    sqlScript.Append("update skupaj set fifocena=" & _PretvoriV_SQLDbl(z1 / z) & " where STEVILKA='" & Replace(myPnumstr, "'", "''") & "' AND ZAP_ST=" & zStevilo & " AND SIFRABLAGA='" & Replace(tSifra, "'", "''") & "' ;")
                                End If

                            End If

                        End If
                    Next

                    ' Compares the value received with the value issued, both rounded to 2
                    ' decimals; the message shows both totals and their difference.
                    If System.Math.Abs(_myRound(ZalogaRaz, 2) - _myRound(vsota, 2)) < 0 Then

                        zStDokUp = zStDokUp + 1
                        _MojMsg(Prevodi._Prevedi("ARTIKEL: ") & tSifra & Prevodi._Prevedi(" NI FIFO USKLAJEN! NABAVA: ") & Format(ZalogaRaz, "###,##0.00") & Prevodi._Prevedi(" PRODAJA :") & Format(vsota, "###,##0.00") & _
                            Prevodi._Prevedi(" RAZLIKA: ") & Format(ZalogaRaz - vsota, "###,##0.00") & Prevodi._Prevedi(" IZRAČUN FIFO GOTOVO NE BO PRAVILEN!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
                    End If

                    ' All updates of one article are sent in a single transaction before the next
                    ' article is loaded, and the builder is then replaced by an empty one.
                    If sqlScript.ToString <> "" Then

                        Using HDBp = New HDABase("P", 6000)
                            Dim params As String() = Nothing

                            HDBp._ExecuteSqlTransaction(params, sqlScript.ToString())
                        End Using
                        sqlScript = Nothing
                        sqlScript = New StringBuilder

                    End If

                Loop
            End If

        Catch sqle As Exception

            ' Any error stops the whole run; it is logged in full, and the user is shown the code
            ' of the article being processed.
            HLovilecNapak._HisLog(sqle.Message() & "/" & sqle.ToString(), False)
            _MojMsg(Prevodi._Prevedi("napaka na šifri ") & tSifra, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")

        Finally
            ' The wait form is closed and released whether the run finished or failed.
            PocakajTekstObr.Close()
            PocakajTekstObr.Dispose()
            PocakajTekstObr = Nothing


        End Try

    End Sub
End Module
