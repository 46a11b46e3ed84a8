' Runs the yearly fixed-asset depreciation cycle and offers a picker for extra item descriptions.
' OS_OBRACUNAM and _OS_ZakljuciLeto both ask for a Yes confirmation and then call _ObracunAmortOS
' followed by _ObracunAM. The closing routine also writes 'K' rows dated 31 December and 'Z' rows
' dated 1 January of the next year into ZGODOVINAOS, rebuilds OBRACUNOS for the next year and
' advances the shared year _gsLetoGK. Those rows are the state both routines read: any 'K' row
' blocks further calculation for that year, and the newest 1 January 'Z' row decides which year
' may be closed next. _VrniDodatenOpisBlago checks an optional password, lets the user pick a
' BLAGNAZ row and copies its values into the form object.
Partial Module MFunkcijeOS

#Region "OS MODUL"

    ''' <summary>
    ''' Recalculates depreciation for the current year _gsLetoGK, but only while that year has no
    ''' 'K' rows, which _OS_ZakljuciLeto writes when it closes a year.
    ''' </summary>
    Sub OS_OBRACUNAM(ByVal tabeladic As String)

        Using _dataBase As New HDABase("P", 120)
            _dataBase._sSQL = "SELECT count(*) FROM ZGODOVINAOS WHERE tip='K' and YEAR(datspremembe)=" & _gsLetoGK
            ' Any 'K' row dated in the year, for any asset, counts as a closed year and blocks the
            ' run; with a count of 0 the user is asked to confirm.
            If _dataBase._Izvedi_Sql() > 0 Then
                _MojMsg("Leto " & _gsLetoGK & " je že zaključeno!!! Obračun amortizacije ni več mogoč!!!", _
                    "Pozor", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                If _MojMsg("Ali zares želiš obračunati amortizacijo za leto " & _gsLetoGK & " ?", "Obračun amortizacuje", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    ' The two calculation routines run in this order, the same order
                    ' _OS_ZakljuciLeto uses before it writes the closing rows.
                    _ObracunAmortOS()
                    _ObracunAM() 'ob zaključku za naprej obračunava amortizaico
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Closes year _gsLetoGK. This is only allowed when that year is exactly the next one still
    ''' open, so years are closed one at a time and in order.
    ''' </summary>
    Sub _OS_ZakljuciLeto()
        Dim dtGK As New DataTable
        Dim dtPrevZak As New DataTable

        Dim _Leto As Integer
        Using _dataBase As New HDABase("P", 120)
            ' The open year is taken from the newest 'Z' row dated 1 January; this routine writes
            ' such rows for the following year, so closing 2023 leaves 2024 here.
            _dataBase._sSQL = "SELECT isnull(max(year(datspremembe)),0) FROM ZGODOVINAOS WHERE tip='Z' and Month(datSpremembe)=1 and Day(datSpremembe)=1"
            _Leto = _dataBase._Izvedi_Sql
        End Using

        ' When no such row exists yet, the first open year falls back to the earliest activation
        ' year in REGISTEROS. If that table is also empty, _Leto stays 0 and the "not yet closed"
        ' branch reports year 0.
        If _Leto = 0 Then
            Using _dataBase As New HDABase("P", 120)
                _dataBase._sSQL = "SELECT isnull(min(year(dataktiv)),0) FROM registeros "
                _Leto = _dataBase._Izvedi_Sql
            End Using
        End If
        ' Example: with _Leto 2024 and _gsLetoGK 2023 the year counts as already closed; with
        ' _Leto 2022 and _gsLetoGK 2023 the user must close 2022 first; only equal values go on.
        If _Leto > _gsLetoGK Then
            _MojMsg("Leto " & _gsLetoGK & " je že zaključeno!!! ", _
                "Pozor", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        ElseIf _Leto < _gsLetoGK Then
            _MojMsg("Leto " & _Leto & " ni še zaključeno!!! " & vbCr & " Najprej zaključi leto " & _Leto & "!!!", _
                "Pozor", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            If _MojMsg("Ali zares želiš zaključiti leto " & _gsLetoGK & " ?", "Zaključitev leta", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                ' Depreciation is recalculated first, so the OBRACUNOS sums read by the SQL below
                ' belong to the year being closed.
                _ObracunAmortOS()
                _ObracunAM() 'ob zaključku za naprej obračunava amortizaico

                Using _dataBase1 As New HDABase("P", 120)
                    ' Each insert is preceded by a delete of the rows it creates, so running it
                    ' again replaces the rows instead of adding duplicates. Per asset, base values
                    ' come from its latest 'S' or 'Z' row in the year. Accumulated amount = summed
                    ' amort + opening 'Z' amount - summed 'D' amounts; the oslab and okrep pairs
                    ' add the 'L' or 'P' sums and their own amort columns to the opening values.
                    ' Assets with an 'O' row in or before the year are left out. Dates are built
                    ' as text: 2023 gives '20231231' and, because + binds tighter than &,
                    ' '20240101'.
                    _dataBase1._sSQL = "delete FROM zgodovinaos where tip='K' and datspremembe='" & _gsLetoGK & "1231'; " & _
                          "insert into zgodovinaos " & _
                          "select s.sifraos,'" & _gsLetoGK & "1231' as datspremembe,'Končna vrednost' as opis, 'K' as tip," & _
                              "s.nabavna, (isnull(amort,0) +isnull(z.PopNabavna,0)-isnull(D.PopNabavna,0)) as popnabavna, " & _
                                "'001' as uporabnik,s.strmes," & _
                                  "isnull(z.nabavnaoslab,0)+isnull(l.nabavna,0) as nabavnaoslab,isnull(z.popnabavnaoslab,0)+isnull(l.popnabavna,0)+isnull(o.amort_oslab,0) as popnabavnaoslab, " & _
                                  "isnull(z.nabavnaokrep,0)+isnull(p.nabavna,0) as nabavnaokrep,isnull(z.popnabavnaokrep,0)+isnull(p.popnabavna,0)+isnull(o.amort_okrep,0) as popnabavnaokrep," & _
                                  "0 as procentprevred, 0 as obdkonecam,0 as letokonecam,s.stopnja,s.konto,s.amskupina,s.grupaos,s.nahajalisce,s.kolicina," & _
                                  "'' as izvajalec, 0 as nadgradnja, '' as racunNadgradnja " & _
                          "from " & _
                          " (select sifraos,nabavna,strmes,stopnja,konto,amskupina,grupaos,nahajalisce,kolicina from zgodovinaos a " & _
                          "where year(datspremembe)= " & _gsLetoGK & " and tip in ('S','Z') and DatSpremembe = " & _
                          "(select max(DatSpremembe) from ZgodovinaOS where SifraOS=a.sifraos and YEAR(DatSpremembe)=" & _gsLetoGK & " and tip in ('S','Z'))) s " & _
                          " left join" & _
                          " (select sifraos,popnabavna,nabavnaoslab,popnabavnaoslab,nabavnaokrep,popnabavnaokrep from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip='Z') z " & _
                          " on s.sifraos=z.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'L' group by sifraos) L " & _
                          " on s.sifraos=l.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'P' group by sifraos) P " & _
                          " on s.sifraos=p.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'D' group by sifraos) D " & _
                          " on s.sifraos=D.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(amort) as amort,sum(amort_oslab) as amort_oslab,sum(amort_okrep) as amort_okrep from obracunos where leto=" & _gsLetoGK & " group by sifraos) o " & _
                          " on o.sifraos=s.sifraos " & _
                          " where not exists (select * from zgodovinaos where tip='O' and year(datspremembe)<=" & _gsLetoGK & " and sifraos=s.sifraos); " & _
                          " delete FROM zgodovinaos where tip='Z' and datspremembe='" & _gsLetoGK + 1 & "0101'; " & _
                          "insert into zgodovinaos " & _
                          "select s.sifraos,'" & _gsLetoGK + 1 & "0101' as datspremembe,'Začetna vrednost' as opis, 'Z' as tip," & _
                              "s.nabavna, (isnull(amort,0) +isnull(z.PopNabavna,0)-isnull(D.PopNabavna,0)) as popnabavna, " & _
                                "'001' as uporabnik,s.strmes," & _
                                  "isnull(z.nabavnaoslab,0)+isnull(l.nabavna,0) as nabavnaoslab,isnull(z.popnabavnaoslab,0)+isnull(l.popnabavna,0)+isnull(o.amort_oslab,0) as popnabavnaoslab, " & _
                                  "isnull(z.nabavnaokrep,0)+isnull(p.nabavna,0) as nabavnaokrep,isnull(z.popnabavnaokrep,0)+isnull(p.popnabavna,0)+isnull(o.amort_okrep,0) as popnabavnaokrep," & _
                                  "0 as procentprevred, 0 as obdkonecam,0 as letokonecam,s.stopnja,s.konto,s.amskupina,s.grupaos,s.nahajalisce,s.kolicina," & _
                                  "'' as Izvajalec, 0 as Nadgradnja, '' as RacunNadgradnja  " & _
                          "from " & _
                          " (select sifraos,nabavna,strmes,stopnja,konto,amskupina,grupaos,nahajalisce,kolicina from zgodovinaos a " & _
                          "where year(datspremembe)= " & _gsLetoGK & " and tip in ('S','Z') and DatSpremembe = " & _
                          "(select max(DatSpremembe) from ZgodovinaOS where SifraOS=a.sifraos and YEAR(DatSpremembe)=" & _gsLetoGK & " and tip in ('S','Z'))) s " & _
                          " left join" & _
                          " (select sifraos,popnabavna,nabavnaoslab,popnabavnaoslab,nabavnaokrep,popnabavnaokrep from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip='Z') z " & _
                          " on z.sifraos=s.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'L' group by sifraos) L " & _
                          " on s.sifraos=l.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'P' group by sifraos) P " & _
                          " on s.sifraos=p.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(nabavna) as nabavna,sum(popnabavna) as popnabavna from zgodovinaos where year(datspremembe)=" & _gsLetoGK & " and tip = 'D' group by sifraos) D " & _
                          " on s.sifraos=D.sifraos " & _
                          " left join" & _
                          " (select sifraos,sum(amort) as amort,sum(amort_oslab) as amort_oslab,sum(amort_okrep) as amort_okrep from obracunos where leto=" & _gsLetoGK & " group by sifraos) o " & _
                          " on o.sifraos=s.sifraos " & _
                          " where not exists (select * from zgodovinaos where tip='O' and year(datspremembe)<=" & _gsLetoGK & " and sifraos=s.sifraos); "
                    ' Both statements are sent together as one batch of SQL text.
                    _dataBase1._ExecuteStoredProcedure()
                End Using

                _MojMsg("Leto " & _gsLetoGK & " je uspešno zaključeno!!! ", _
               "Zaključek leta", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                Using _dataBase2 As New HDABase("P", 120)
                    ' Clears any existing depreciation rows for the next year before the stored
                    ' procedure calculates that year again, so earlier rows for the next year are
                    ' not kept alongside the new result.
                    _dataBase2._sSQL = "delete from obracunos where leto=" & _gsLetoGK + 1 & ";EXEC _spObracunAM " & _gsLetoGK + 1
                    _dataBase2._ExecuteStoredProcedure()
                End Using

                _MojMsg("Amortizacija za leto " & _gsLetoGK + 1 & " je uspešno zaključena!!! ", _
               "Obračun amortizacije", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                ' The year advances only after all database steps, and it now matches the new 1
                ' January 'Z' rows that the next closing will read.
                _gsLetoGK += 1
                _MDIParent.ToolStripLabel1.Text = "Leto za vnos in pregled podatkov:" & _gsLetoGK.ToString
            End If
        End If


    End Sub

    ''' <summary>
    ''' Lets the user pick a TIP entry from BLAGNAZ for the item in _objF4. It writes the choice
    ''' into _objHitext and copies the related naming fields into _objF4. Errors are logged and not
    ''' passed on.
    ''' </summary>
    Sub _VrniDodatenOpisBlago(ByRef _objHitext As HiText, ByVal _objF4 As Object)
        Dim f3All As New SifrantF3All
        Dim _dtGridAll As New DataTable
        Try
            Dim _sSQLSelect As String
            Dim _sGeslo As String

            ' The password is asked for only when the global GESLONORM setting is non-empty, and
            ' the comparison ignores case.
            If _VARGLOB("GESLONORM", "S") <> "" Then
                _sGeslo = _MojInputBox(_Prevedi("Vnesi geslo za popravljanje normativa/dodatnega naziva!"), "Vnos gesla")
                If UCase(_sGeslo) <> UCase(_VARGLOB("GESLONORM", "S")) Then
                    _MojMsg(_Prevedi("Geslo za vnos normativov/dodatnega naziva je napačno!"), "Vnos gesla", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' A wrong password jumps to the label at the end of the Try block, skipping
                    ' the picker; Finally still disposes the form and the table.
                    GoTo NAPACNAPROPRAVICA
                End If
            End If


            f3All._sSifrant = "BLAGNAZ"
            f3All._sSifrantDIC = "BLAGNAZ"
            ' The picker returns the TIP column as the chosen value and NAZIV as its description;
            ' both are read back after the dialog closes.
            f3All._sVrniPolje = "TIP"
            f3All._sVrniOpis = "NAZIV"
            _sSQLSelect = _VrniSqlSelectFormatDataGrid("F3_Stolpec", "blagnaz")

            ' Single quotes in the item code are doubled so that the code fits inside the SQL
            ' string literal.
            f3All._sSql = "SELECT " & _sSQLSelect & " FROM BLAGNAZ WHERE SIFRABLAGA='" & Replace(_VAR("SIFRABLAGA", _objF4), "'", "''") & "'"
            f3All._bEscPress = False
            f3All._sOrderBy = "TIP"
            f3All.ShowDialog()
            ' Escape leaves _objHitext and _objF4 untouched.
            If f3All._bEscPress = False Then
                ' The previous content is kept in _StaraVred before it is overwritten with the
                ' chosen TIP.
                _objHitext._StaraVred = _objHitext._Vsebina
                _objHitext._Vsebina = f3All._sVrniPoljeVrednost
                _VAR("Y_NAZIV", _objF4, f3All._sVrniOpisVrednost)

                Using _datasqlBL As New HDABase("P", 120)
                    ' Looks up the remaining fields for the exact item code and chosen TIP pair.
                    _datasqlBL._sSQL = "SELECT MERSKAENOT, VARIANTAS, NASLOVNAZ FROM BLAGNAZ WHERE SIFRABLAGA='" & Replace(_VAR("SIFRABLAGA", _objF4), "'", "''") & "' AND TIP='" & Replace(f3All._sVrniPoljeVrednost, "'", "''") & "'"

                    _datasqlBL._FillDataTable(_dtGridAll)
                    ' With no matching row, the Y_MERSKAENOT, Y_VARIANTAS and Y_NASLOVNAZ values
                    ' stay as they were; with several rows, only the first is used.
                    If _dtGridAll.Rows.Count > 0 Then
                        _VAR("Y_MERSKAENOT", _objF4, _dtGridAll.Rows(0).Item(0))
                        _VAR("Y_VARIANTAS", _objF4, _dtGridAll.Rows(0).Item(1))
                        _VAR("Y_NASLOVNAZ", _objF4, _dtGridAll.Rows(0).Item(2))
                    End If
                End Using
            End If
NAPACNAPROPRAVICA:
        Catch ex As Exception
            ' The exception is only written to the log, so the caller receives no error and the
            ' form values may be partly updated.
            _HisLog(ex.Message & "/" & ex.ToString)
        Finally
            f3All.Close()
            f3All.Dispose()
            f3All = Nothing
            _dtGridAll.Dispose()
            _dtGridAll = Nothing
        End Try
    End Sub


#End Region


End Module
