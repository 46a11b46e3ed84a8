Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Math
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic


Imports DGVPrinterHelper


Partial Module Knjigovodstvo
    ''' <summary>
    ''' Rebuilds the current user's OBRDDVTXT table from the output (Izhod) and input (Vhod) ledger
    ''' tables, with the sources chosen by the Kaj value on the form. Each run starts from an empty
    ''' table, so the user's earlier results are discarded.
    ''' </summary>
    Public Sub _TabOBRDDVTXT(ByVal frm As Form)

        ' The table name carries the user name, so each user has a separate copy. An existing copy
        ' is dropped first because SELECT INTO fails when the target table already exists.
        Using D As New HDABase("P", 120)
            If D._JeTabela("OBRDDVTXT" & _gsUporabnik, "P") Then
                D._BrisiTabelo("OBRDDVTXT" & _gsUporabnik, "P")
            End If

            ' WHERE 1=2 yields an empty table with Izhod's columns in Izhod's order. The INSERTs
            ' below have no column list, so each SELECT list must match that order by position,
            ' whatever its aliases say.
            D._sSQL = "SELECT * INTO OBRDDVTXT" & _gsUporabnik & " FROM Izhod WHERE 1=2"
            D._ExecuteStoredProcedure()
        End Using

        ' Kaj is trimmed and upper-cased, so a lower-case or padded entry picks the same branch as
        ' its capital letter.
        Dim _sKjTabela As String = UCase(Trim(_VAR("OB.Kaj='<<Kaj>>'", frm, Nothing)))
        Dim _sOdDur As String = Trim(_VAR("OB.Dur>=#<<OdDur>>#", frm, Nothing))
        Dim _sDoDur As String = Trim(_VAR("OB.Dur<=#<<DoDur>>#", frm, Nothing))
        Dim _sLeto As String = CStr(CInt(_VAR("OB.Leto=<<Leto>>", frm, Nothing)))

        ' Rows whose tax period or tax year is 0 never qualify. The optional bounds compare a
        ' six-character text key made of the four-digit year and the two-digit period, so text
        ' order matches numeric order; for example, year 2021 period 7 gives '202107'.
        Dim _sPogojDavcnaObd As String = " AND DavcnoObdOB<>0 AND DavcnoLetoOB<>0 "
        ' Dots in the form date become spaces before CDate parses it. Only the year and the
        ' zero-padded month are used, so every day in the starting month gives the same key and
        ' the whole month is included.
        If _sOdDur <> "" Then _sPogojDavcnaObd &= " AND LTRIM(STR(DavcnoLetoOB))+ RIGHT('0' + LTRIM(STR(DavcnoObdOB)),2)>='" & CDate(Replace(_sOdDur,".", " ")).Year.ToString() & Right("0" & CDate(Replace(_sOdDur,".", " ")).Month.ToString(), 2) & "' "
        ' This is the same key for the upper bound, so the whole month of DoDur is included.
        If _sDoDur <> "" Then _sPogojDavcnaObd &= " AND LTRIM(STR(DavcnoLetoOB))+ RIGHT('0' + LTRIM(STR(DavcnoObdOB)),2)<='" & CDate(Replace(_sDoDur,".", " ")).Year.ToString() & Right("0" & CDate(Replace(_sDoDur,".", " ")).Month.ToString(), 2) & "' "

        ' Every 'SELECT' is removed from the text that _Sestavi_sql returns, and the rest is
        ' appended directly after 'FROM Izhod OB' or 'FROM Vhod OB'. P1_FORMA feeds the Izhod
        ' copies and P2_FORMA the Vhod ones.
        Dim _sQ1 As String = Replace(_Sestavi_sql("P_OBRDDVTXT", "P1_FORMA", frm, 0), "SELECT", "")
        Dim _sQ2 As String = Replace(_Sestavi_sql("P_OBRDDVTXT", "P2_FORMA", frm, 0), "SELECT", "")
        Select Case _sKjTabela
            Case "I", "A"
                Using D As New HDABase("P", 120)
                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & " SELECT * FROM Izhod OB " & _sQ1
                    D._ExecuteStoredProcedure()
                End Using
            Case "V"

                Using D As New HDABase("P", 120)
                    ' Vhod rows are reshaped to the Izhod layout. Kaj becomes 'V' and Tip 'PR',
                    ' the original Dur moves to Izstavljeno, and Dur becomes the first day of the
                    ' tax period; for example, period 7 of a year ending in 21 gives '01.07.21'.
                    ' TujN and TujV fill ZavN and ZavV, the other amounts are 0, and only rows
                    ' with Info='P' and Kaj V or A are taken.
                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & _
                    " SELECT CAST('V' As varchar(1)) As Kaj, CAST('PR' As varchar(2)) As Tip, Info, Opis, Sklic, Knjizeno, Dur As Izstavljeno, CONVERT(datetime, '01.' + RIGHT('0'+LTRIM(STR(DavcnoObdOB)),2) + '.' + RIGHT(LTRIM(STR(DavcnoLetoOB)),2)) As Dur, Valuta, NULL As Placilo, " & _
                    "Konto, Stranka, Analitika, Racun, CAST(0 as float) As ZDDV, CAST(0 as float) As Oprosti, CAST(0 as float) As Izvoz, CAST(0 as float) As PraveOp, Deviza, CAST(0 as float) As DZnesek, TujN As ZavN, TujV As ZavV, CAST(0 as float) As KonN, CAST(0 as float) As KonV, CAST(0 as float) As OsnZN, " & _
                    "CAST(0 as float) As OsnZV, CAST(0 as float) As OsnKN, CAST(0 as float) As OsnKV, CAST(0 as float) As Odbitek, Prenos, Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, Uporabnik, Projekt, InfoP, DavcnoObdP, TRR, CAST(0 as float) As OproscenEU, Leto, KontoProtiVknj,0 as ZnesekSamoGK, '' as KontoSamoGK, DavcnoObdOB AS DavcnoObd, DavcnoLetoOB as DavcnoLeto FROM Vhod OB " & _sQ2 & _sPogojDavcnaObd & " AND (Kaj='V' OR Kaj='A') AND Info='P'"
                        
                    D._ExecuteStoredProcedure()
                End Using
                            
            Case "E"

                Using D As New HDABase("P", 120)
                    ' Same reshaping as the V branch, but ZavN and ZavV come from EUN and EUV, and
                    ' only Kaj='E' rows with nonzero ZDDV are taken.
                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & _
                    " SELECT CAST('E' As varchar(1)) As Kaj, CAST('PR' As varchar(2)) As Tip, Info, Opis, Sklic, Knjizeno, Dur As Izstavljeno, CONVERT(datetime, '01.' + RIGHT('0'+LTRIM(STR(DavcnoObdOB)),2) + '.' + RIGHT(LTRIM(STR(DavcnoLetoOB)),2)) As Dur, Valuta, NULL As Placilo, " & _
                    "Konto, Stranka, Analitika, Racun, CAST(0 as float) As ZDDV, CAST(0 as float) As Oprosti, CAST(0 as float) As Izvoz, CAST(0 as float) As PraveOp, Deviza, CAST(0 as float) As DZnesek, EUN As ZavN, EUV As ZavV, CAST(0 as float) As KonN, CAST(0 as float) As KonV, CAST(0 as float) As OsnZN, " & _
                    "CAST(0 as float) As OsnZV, CAST(0 as float) As OsnKN, CAST(0 as float) As OsnKV, CAST(0 as float) As Odbitek, Prenos, Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, Uporabnik, Projekt, InfoP, DavcnoObdP, TRR, CAST(0 as float) As OproscenEU, Leto, KontoProtiVknj,0 as ZnesekSamoGK, '' as KontoSamoGK, DavcnoObdOB AS DavcnoObd, DavcnoLetoOB as DavcnoLeto FROM Vhod OB " & _sQ2 & _sPogojDavcnaObd & " AND Kaj='E' AND ZDDV<>0"
                    D._ExecuteStoredProcedure()
                End Using

            ' Runs the three inserts in turn on one connection. This V insert has no Info='P'
            ' test, so it can take more Vhod rows than the V branch does.
            Case ""

                Using D As New HDABase("P", 120)
                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & " SELECT * FROM Izhod OB " & _sQ1
                    D._ExecuteStoredProcedure()

                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & _
                    " SELECT CAST('V' As varchar(1)) As Kaj, CAST('PR' As varchar(2)) As Tip, Info, Opis, Sklic, Knjizeno, Dur As Izstavljeno, CONVERT(datetime, '01.' + RIGHT('0'+LTRIM(STR(DavcnoObdOB)),2) + '.' + RIGHT(LTRIM(STR(DavcnoLetoOB)),2)) As Dur, Valuta, NULL As Placilo, " & _
                    "Konto, Stranka, Analitika, Racun, CAST(0 as float) As ZDDV, CAST(0 as float) As Oprosti, CAST(0 as float) As Izvoz, CAST(0 as float) As PraveOp, Deviza, CAST(0 as float) As DZnesek, TujN As ZavN, TujV As ZavV, CAST(0 as float) As KonN, CAST(0 as float) As KonV, CAST(0 as float) As OsnZN, " & _
                    "CAST(0 as float) As OsnZV, CAST(0 as float) As OsnKN, CAST(0 as float) As OsnKV, CAST(0 as float) As Odbitek,Prenos, Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, Uporabnik, Projekt, InfoP, DavcnoObdP, TRR, CAST(0 as float) As OproscenEU, Leto, KontoProtiVknj, 0 as ZnesekSamoGK, '' as KontoSamoGK, DavcnoObdOB AS DavcnoObd, DavcnoLetoOB as DavcnoLeto FROM Vhod OB " & _sQ2 & _sPogojDavcnaObd & " AND (Kaj='V' OR Kaj='A')"
                    D._ExecuteStoredProcedure()

                    D._sSQL = "INSERT INTO OBRDDVTXT" & _gsUporabnik & _
                    " SELECT CAST('E' As varchar(1)) As Kaj, CAST('PR' As varchar(2)) As Tip, Info, Opis, Sklic, Knjizeno, Dur As Izstavljeno, CONVERT(datetime, '01.' + RIGHT('0'+LTRIM(STR(DavcnoObdOB)),2) + '.' + RIGHT(LTRIM(STR(DavcnoLetoOB)),2)) As Dur, Valuta, NULL As Placilo, " & _
                    "Konto, Stranka, Analitika, Racun, CAST(0 as float) As ZDDV, CAST(0 as float) As Oprosti, CAST(0 as float) As Izvoz, CAST(0 as float) As PraveOp, Deviza, CAST(0 as float) As DZnesek, EUN As ZavN, EUV As ZavV, CAST(0 as float) As KonN, CAST(0 as float) As KonV, CAST(0 as float) As OsnZN, " & _
                    "CAST(0 as float) As OsnZV, CAST(0 as float) As OsnKN, CAST(0 as float) As OsnKV, CAST(0 as float) As Odbitek,Prenos, Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, Uporabnik, Projekt, InfoP, DavcnoObdP, TRR, CAST(0 as float) As OproscenEU, Leto, KontoProtiVknj,0 as ZnesekSamoGK, '' as KontoSamoGK, DavcnoObdOB AS DavcnoObd, DavcnoLetoOB as DavcnoLeto FROM Vhod OB " & _sQ2 & _sPogojDavcnaObd & " AND Kaj='E' AND ZDDV<>0"
                    D._ExecuteStoredProcedure()
                End Using
        End Select
    End Sub
    ''' <summary>
    ''' Fills the user's PMTZVALUTACIJO table with one row of ledger totals per customer (Stranka).
    ''' It then computes each customer's debit-weighted average delay in days (Zamuda) and largest
    ''' delay (MaxZamuda) from the detail rows. Finally it deletes customers outside the form's
    ''' delay range or below its minimum balance. The radio button index picks all items, open items
    ''' only, or open overdue items only, and that choice drives the summary SQL, the detail SQL and
    ''' the loop alike.
    ''' </summary>
    Public Sub _TabPMTZVALUTACIJO(ByVal frm As Form)
        Dim _sSQL1 As String
        Dim _sPogoj As String
        Dim Rs As New DataTable
        Dim Row As DataRow
        Dim _dDatumFa As Date, _sStranka As String, _sKonto As String, _sSklic As String
        Dim _dMinValFa As Date
        Dim _bDodaj As Boolean
        Dim _dTotalSaldo As Double, _dDobro As Double, _dSklicSaldo As Double, _dSklicDob As Double
        Dim _dTotalZamude As Double, _dSklicZamude As Double, i As Integer
        Dim _iMaxZamuda As Integer
        Dim _iZOd As Integer, _iZDo As Integer
        Dim _dSaldoOd As Double
        Dim _vLanguage As Object

        ' Formats 10000 in the current culture and takes the third character, which is the
        ' thousands separator: ',' in '10,000.00' or '.' in '10.000,00'. This separator is removed
        ' from the form values before they are converted.
        _vLanguage = Mid(Format(10000, "###,##0.00"), 3, 1)

        _dSaldoOd = CDbl(Replace(_VAR("Saldo", frm, Nothing), CStr(_vLanguage), ""))
        _iZOd = CInt(Replace(_VAR("OdZamuda", frm, Nothing), CStr(_vLanguage), ""))
        _iZDo = CInt(Replace(_VAR("DoZamuda", frm, Nothing), CStr(_vLanguage), ""))

        _sSQL1 = _Sestavi_sql("P_PMTZVALUTACIJO", "P1_FORMA", frm, 0)

        ' Takes the upper-cased text from the first WHERE to the end of the query as the shared
        ' filter. The query must contain WHERE, because otherwise InStr returns 0 and Mid fails on
        ' a start of 0. Upper-casing is what lets the later replacement of 'K.' with 'O.' point
        ' the filter at the subquery alias.
        _sPogoj = Mid(UCase(_sSQL1), InStr(UCase(_sSQL1), "WHERE"), Len(UCase(_sSQL1)) - InStr(UCase(_sSQL1), "WHERE") + 1)

        Using D As New HDABase("P", 120)
            If D._JeTabela("PMTZVALUTACIJO" & _gsUporabnik, "P") Then D._BrisiTabelo("PMTZVALUTACIJO" & _gsUporabnik, "P")

            ' Mode 0 summarises every matching row. Otvoritev sums debits of period 0 and Promet
            ' sums debits of later periods, while Zamuda and MaxZamuda start at 0 as smallint
            ' placeholders for the loop.
            If _VrniVred_RadionButton(0, "P_RadioButton2", frm) Then


                D._sSQL = "SELECT Stranka, Naziv1, SUM((CASE WHEN Obdobje=0 THEN Breme ELSE 0 END)) As Otvoritev, SUM((CASE WHEN Obdobje>0 THEN Breme ELSE 0 END)) As Promet, SUM(Dobro) As Placila, " & _
                            "Round(SUM(Breme)-SUM(Dobro),2) As Saldo, CAST(0 As smallint) As Zamuda, CAST(0 As smallint) As MaxZamuda " & _
                                "INTO PMTZVALUTACIJO" & _gsUporabnik & " FROM Knj k LEFT JOIN Stranke st ON k.Stranka=st.Sifra " & _sPogoj & _
                                " GROUP BY Stranka, Naziv1"
            Else
                ' Mode 1 keeps only rows whose item (Konto+Stranka+Sklic concatenated) has a
                ' nonzero balance when rounded to two decimals.
                If _VrniVred_RadionButton(1, "P_RadioButton2", frm) Then
                    D._sSQL = "SELECT Stranka, Naziv1, SUM((CASE WHEN Obdobje=0 THEN Breme ELSE 0 END)) As Otvoritev, SUM((CASE WHEN Obdobje>0 THEN Breme ELSE 0 END)) As Promet, SUM(Dobro) As Placila, " & _
                        "Round(SUM(Breme)-SUM(Dobro),2) As Saldo, CAST(0 As smallint) As Zamuda, CAST(0 As smallint) As MaxZamuda " & _
                        "INTO PMTZVALUTACIJO" & _gsUporabnik & " FROM Knj k LEFT JOIN Stranke st ON k.Stranka=st.Sifra " & _sPogoj & " AND EXISTS(SELECT O.Konto, O.Stranka, O.Sklic, SUM(Breme), SUM(Dobro) FROM Knj O " & Replace(_sPogoj, "K.", "O.") & " AND k.Konto+k.Stranka+k.Sklic=O.Konto+O.Stranka+O.Sklic GROUP BY O.Konto, O.Stranka, O.Sklic HAVING (Round(SUM(O.Breme)-SUM(O.Dobro),2)<>0))" & _
                        " GROUP BY Stranka, Naziv1"

                Else
                    ' Mode 2 also requires the item's earliest debit due date to be before now.
                    ' Credit rows and debits without Valuta contribute the current time, so they
                    ' never make an item overdue.
                    If _VrniVred_RadionButton(2, "P_RadioButton2", frm) Then
                        D._sSQL = "SELECT Stranka, Naziv1, SUM((CASE WHEN Obdobje=0 THEN Breme ELSE 0 END)) As Otvoritev, SUM((CASE WHEN Obdobje>0 THEN Breme ELSE 0 END)) As Promet, SUM(Dobro) As Placila, " & _
                            "Round(SUM(Breme)-SUM(Dobro),2) As Saldo, CAST(0 As smallint) As Zamuda, CAST(0 As smallint) As MaxZamuda " & _
                            "INTO PMTZVALUTACIJO" & _gsUporabnik & " FROM Knj k LEFT JOIN Stranke st ON k.Stranka=st.Sifra " & _sPogoj & " AND EXISTS(SELECT O.Konto, O.Stranka, O.Sklic, SUM(Breme), SUM(Dobro), Min(Case when O.Breme<>0 Then IsNull(O.Valuta,GetDate()) Else GetDate() End) As MinValuta FROM Knj O " & Replace(_sPogoj, "K.", "O.") & " AND k.Konto+k.Stranka+k.Sklic=O.Konto+O.Stranka+O.Sklic GROUP BY O.Konto, O.Stranka, O.Sklic HAVING (Round(SUM(O.Breme)-SUM(O.Dobro),2)<>0 And Min(Case when breme<>0 Then IsNull(Valuta,GetDate()) Else GetDate() End)<GetDate()))" & _
                            " GROUP BY Stranka, Naziv1"
                    End If
                End If
            End If

            D._ExecuteStoredProcedure()
        End Using

        ' Builds the detail query with the same filters. Ordering by Breme DESC within each item
        ' puts debit rows before credit rows, which the loop relies on: the due date must be known
        ' before a payment's delay is measured.
        Using D As New HDABase("P", 120)
            If _VrniVred_RadionButton(0, "P_RadioButton2", frm) Then
                D._sSQL = _sSQL1 & " ORDER BY Stranka, Konto, Sklic, Breme DESC, Dur"
            Else
                If _VrniVred_RadionButton(1, "P_RadioButton2", frm) Then
                    ' Inserts the EXISTS condition directly after WHERE and joins it to the
                    ' original conditions with AND. Replace changes every 'WHERE' in the text.
                    D._sSQL = Replace(_sSQL1, "WHERE", "WHERE EXISTS(SELECT O.Konto, O.Stranka, O.Sklic, SUM(Breme), SUM(Dobro) FROM Knj O " & Replace(_sPogoj, "K.", "O.") & " AND k.Konto+k.Stranka+k.Sklic=O.Konto+O.Stranka+O.Sklic GROUP BY O.Konto, O.Stranka, O.Sklic HAVING (Round(SUM(O.Breme)-SUM(O.Dobro),2)<>0)) AND") & " ORDER BY Stranka, Konto, Sklic, Breme DESC, Dur"
                Else
                    If _VrniVred_RadionButton(2, "P_RadioButton2", frm) Then
                        D._sSQL = Replace(_sSQL1, "WHERE", "WHERE EXISTS(SELECT O.Konto, O.Stranka, O.Sklic, SUM(Breme), SUM(Dobro), Min(Case when O.Breme<>0 Then IsNull(O.Valuta,GetDate()) Else GetDate() End) As MinValuta FROM Knj O " & Replace(_sPogoj, "K.", "O.") & " AND k.Konto+k.Stranka+k.Sklic=O.Konto+O.Stranka+O.Sklic GROUP BY O.Konto, O.Stranka, O.Sklic HAVING (Round(SUM(O.Breme)-SUM(O.Dobro),2)<>0 And Min(Case when breme<>0 Then IsNull(Valuta,GetDate()) Else GetDate() End)<GetDate())) AND") & " ORDER BY Stranka, Konto, Sklic, Breme DESC, Dur"
                    End If
                End If

            End If

            D._FillDataTable(Rs)
        End Using

        ' Operacije nad RS
        If Rs.Rows.Count > 0 Then

            ' These are the per-item accumulators: _dSklicSaldo sums debits, _dSklicDob sums
            ' credits, and _dSklicZamude sums each payment's amount times its days late. The
            ' _dTotal values and _iMaxZamuda accumulate per customer.
            _dSklicSaldo = 0
            _dDobro = 0
            _dTotalSaldo = 0
            _dSklicDob = 0
            _dTotalZamude = 0
            _dSklicZamude = 0
            ' _dDatumFa holds the item's earliest due date and starts at today, so any earlier
            ' Valuta replaces it. _dMinValFa holds the latest payment date and starts at the
            ' minimum date, so any payment replaces it.
            _dDatumFa = Date.Now.Date
            _dMinValFa = CDate("1 1 0001")
            _iMaxZamuda = 0
            _bDodaj = False
            Row = Rs.Rows(0)
            _sStranka = Row("Stranka").ToString
            _sKonto = Row("Konto").ToString
            _sSklic = Row("Sklic").ToString

            ' Control-break loop: rows arrive grouped by Stranka, Konto and Sklic. A change in any
            ' of them closes the previous item, and a change of Stranka also writes the previous
            ' customer's result.
            For i = 0 To Rs.Rows.Count - 1
                Row = Rs.Rows(i)

                If _sStranka <> Row("Stranka").ToString Or _sKonto <> Row("Konto").ToString Or _sSklic <> Row("Sklic").ToString Then

                    ' Repeats the SQL mode filter on the finished item. Mode 1 needs a nonzero
                    ' balance, and mode 2 also needs an earliest due date before today.
                    If _VrniVred_RadionButton(0, "P_RadioButton2", frm) Then
                        _bDodaj = True
                    Else
                        If _VrniVred_RadionButton(1, "P_RadioButton2", frm) Then
                            If _dSklicSaldo - _dSklicDob <> 0 Then _bDodaj = True
                        Else
                            If _VrniVred_RadionButton(2, "P_RadioButton2", frm) Then
                                If _dSklicSaldo - _dSklicDob <> 0 And _dDatumFa < Date.Now.Date Then _bDodaj = True
                            End If
                        End If

                    End If

                    If _bDodaj Then
                        ' For a fully paid item, the delay runs from the earliest due date to the
                        ' last payment; for an open item it runs to today. MaxZamuda keeps the
                        ' largest such delay over the customer's items.
                        If _dSklicSaldo = _dSklicDob Then  ' ko dobrim vse zapreti
                            If _iMaxZamuda < (_dMinValFa - _dDatumFa).Days Then _iMaxZamuda = (_dMinValFa - _dDatumFa).Days
                        Else
                            If _iMaxZamuda < (Date.Now.Date - _dDatumFa).Days Then _iMaxZamuda = (Date.Now.Date - _dDatumFa).Days ' najstarejsa faktura
                        End If

                        ' Paid amounts are weighted by their own days late, and the open remainder
                        ' by the days since the earliest due date. Example: a debit of 100, with
                        ' 60 paid 10 days late and 40 still open 30 days after due, adds 600 +
                        ' 1200 = 1800.
                        _dTotalZamude = _dTotalZamude + _dSklicZamude + (_dSklicSaldo - _dSklicDob) * (Date.Now.Date - _dDatumFa).Days
                        ' The divisor accumulates debits, not balances, so the example gives
                        ' Zamuda = 1800 / 100 = 18 days.
                        _dTotalSaldo += _dSklicSaldo
                    End If

                    ' Item state is reset before the current row is added, so this row starts the
                    ' new item.
                    _dSklicSaldo = 0
                    _dSklicDob = 0
                    _dSklicZamude = 0
                    _bDodaj = False
                    _dDatumFa = Date.Now.Date
                    _dMinValFa = CDate("1 1 0001")

                    ' _sStranka still holds the previous customer here, because it is updated only
                    ' at the end of the loop body. The UPDATE therefore goes to the customer just
                    ' finished.
                    If _sStranka <> Row("Stranka").ToString Then
                        If _dTotalSaldo <> 0 Then
                            Using D As New HDABase("P", 120)
                                ' Math.Round rounds halves to even, so 2.5 gives 2. The result is
                                ' a whole number, so no decimal separator reaches the SQL text.
                                ' Customers with zero included debits are not updated and keep
                                ' Zamuda 0.
                                D._sSQL = "UPDATE PmtZValutacijo" & _gsUporabnik & " SET Zamuda=" & Round(_dTotalZamude / _dTotalSaldo, 0) & ", MaxZamuda=" & _iMaxZamuda & " WHERE Stranka='" & Replace(_sStranka, "'", "''") & "'"
                                D._ExecuteStoredProcedure()
                            End Using
                        End If

                        _dTotalZamude = 0
                        _dTotalSaldo = 0
                        _iMaxZamuda = 0

                    End If
                End If

                ' A row with a nonzero debit counts only as a debit, even if Dobro is also set.
                ' Its Valuta can move the item's earliest due date earlier.
                If JeNul(Row("Breme"), 0) <> 0 Then
                    _dSklicSaldo += JeNul(Row("Breme"), 0)
                    If JeNul(Row("Valuta"), Date.Now.Date) < _dDatumFa Then _dDatumFa = JeNul(Row("Valuta"), Date.Now.Date)
                Else
                    If JeNul(Row("Dobro"), 0) <> 0 Then
                        _dDobro = JeNul(Row("Dobro"), 0)
                        ' A payment (dated by Dur) adds amount times days late only if it was
                        ' booked after the earliest due date known so far. Payments made on or
                        ' before that date add nothing.
                        If (CDate(Row("Dur")) - _dDatumFa).Days > 0 Then _dSklicZamude += (_dDobro * (CDate(Row("Dur")) - _dDatumFa).Days)

                        If CDate(Row("Dur")) > _dMinValFa Then _dMinValFa = CDate(Row("Dur"))
                        _dSklicDob += _dDobro
                    End If
                End If

                _sStranka = Row("Stranka").ToString
                _sKonto = Row("Konto").ToString
                _sSklic = Row("Sklic").ToString
            Next

            ' After the loop, the last item and the last customer are still open. This block
            ' repeats the loop's closing steps, so any change there must be made here too.
            If _VrniVred_RadionButton(0, "P_RadioButton2", frm) Then
                _bDodaj = True
            Else
                If _VrniVred_RadionButton(1, "P_RadioButton2", frm) Then
                    If _dSklicSaldo - _dSklicDob <> 0 Then _bDodaj = True
                Else
                    If _VrniVred_RadionButton(2, "P_RadioButton2", frm) Then
                        If _dSklicSaldo - _dSklicDob <> 0 And _dDatumFa < Date.Now.Date Then _bDodaj = True
                    End If
                End If

            End If


            If _bDodaj Then
                If _dSklicSaldo = _dSklicDob Then  ' ko dobrim vse zapreti
                    If _iMaxZamuda < (_dMinValFa - _dDatumFa).Days Then _iMaxZamuda = (_dMinValFa - _dDatumFa).Days
                Else
                    If _iMaxZamuda < (Date.Now.Date - _dDatumFa).Days Then _iMaxZamuda = (Date.Now.Date - _dDatumFa).Days ' najstarejsa faktura
                End If

                _dTotalZamude = _dTotalZamude + _dSklicZamude + (_dSklicSaldo - _dSklicDob) * (Date.Now.Date - _dDatumFa).Days
                _dTotalSaldo += _dSklicSaldo
            End If

            Using D As New HDABase("P", 120)
                ' _sStranka is the last customer read, so this writes that customer's result.
                If _dTotalSaldo <> 0 Then
                    D._sSQL = "UPDATE PmtZValutacijo" & _gsUporabnik & " SET Zamuda=" & Round(_dTotalZamude / _dTotalSaldo, 0) & ", MaxZamuda=" & _iMaxZamuda & " WHERE Stranka='" & Replace(_sStranka, "'", "''") & "'"
                    D._ExecuteStoredProcedure()
                End If

                ' Deletes customers whose Zamuda lies outside OdZamuda to DoZamuda. Customers that
                ' were never updated keep 0, so they are deleted whenever the lower bound is above
                ' 0. When the detail query returns no rows, this block is skipped and nothing is
                ' deleted.
                D._sSQL = "DELETE FROM PmtZValutacijo" & _gsUporabnik & " WHERE Zamuda<" & _iZOd & " OR Zamuda>" & _iZDo
                D._ExecuteStoredProcedure()

                ' The invariant culture writes the minimum balance with a dot as decimal separator
                ' whatever the locale, for example 1234.5.
                D._sSQL = "DELETE FROM PmtZValutacijo" & _gsUporabnik & " WHERE Saldo<" & _dSaldoOd.ToString(System.Globalization.CultureInfo.InvariantCulture)
                D._ExecuteStoredProcedure()
            End Using
        End If

        Row = Nothing
        Rs = Nothing
    End Sub

#Region " Sloni "


    ''' <summary>
    ''' Builds an OR condition on one field from a separated list. Each non-blank item becomes
    ''' field='item', or field LIKE 'item' when it contains %, with single quotes doubled. For
    ''' example, 'A;B%' split on ';' for Konto gives (Konto='A' OR Konto LIKE 'B%').
    ''' </summary>
    Public Function _SestaviNizPogoj(ByVal _sNiz As String, ByVal _sPolje As String, ByVal _sLocilo As String, Optional ByVal _sPrazenPogoj As String = Nothing) As String
        Dim i As Integer
        Dim _sPogoj As String = "", _sArray As Object, _sE As String

        If _sNiz <> "" Then
            _sArray = Split(_sNiz, _sLocilo)

            For i = 0 To UBound(_sArray)
                Select Case UCase(_sPolje)
                    Case "ANALITIKA"
                        _sE = Replace(_sArray(i), "'", "''")
                    Case Else
                        _sE = Replace(_sArray(i), "'", "''")

                End Select

                ' Blank items are skipped but keep their index, so where the brackets open and
                ' close depends on the first and last positions of the split, not on the non-blank
                ' items.
                If Trim(_sArray(i)) <> "" Then

                    Select Case i

                        Case 0

                            ' A one-item list gets its closing bracket at once, giving
                            ' (Konto='A').
                            If UBound(_sArray) = 0 Then
                                If InStr(_sE, "%") <> 0 Then
                                    _sPogoj = "(" & _sPolje & " LIKE '" & _sE & "')"
                                Else
                                    _sPogoj = "(" & _sPolje & "='" & _sE & "')"
                                End If
                            Else
                                If InStr(_sE, "%") <> 0 Then
                                    _sPogoj = "(" & _sPolje & " LIKE '" & _sE & "'"
                                Else
                                    _sPogoj = "(" & _sPolje & "='" & _sE & "'"
                                End If
                            End If
                        Case UBound(_sArray)
                            If InStr(_sE, "%") <> 0 Then
                                _sPogoj &= " OR " & _sPolje & " LIKE '" & _sE & "')"
                            Else
                                _sPogoj &= " OR " & _sPolje & "='" & _sE & "')"
                            End If
                        Case Else
                            If InStr(_sE, "%") <> 0 Then
                                _sPogoj &= " OR " & _sPolje & " LIKE '" & _sE & "'"
                            Else
                                _sPogoj &= " Or " & _sPolje & "='" & _sE & "'"
                            End If
                    End Select
                End If
            Next
        End If
        ' When the last item is blank, its closing bracket was never written, so it is added here;
        ' 'A;B;' ends as (Konto='A' Or Konto='B').
        If _sPogoj <> "" And Right(_sPogoj, 1) <> ")" Then
            _sPogoj &= ")"
        End If
        ' When no item produced a condition, the optional fallback is returned; without a fallback
        ' the result is empty.
        If _sPogoj = "" Then
            If _sPrazenPogoj <> Nothing Then _sPogoj = _sPrazenPogoj
        End If

        Return Trim(_sPogoj)
    End Function

#End Region
End Module
