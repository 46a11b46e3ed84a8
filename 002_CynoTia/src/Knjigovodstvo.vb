Partial Module Knjigovodstvo
    Public _bKnjigaOdprta As Boolean
    Public _nStevecSlikNaPodlagi As Integer
    Public _sSifraStranke As String

    ''' <summary>
    ''' Returns the value in a form that can be put into a Text property, with the result assigned
    ''' to the function name. A DBNull becomes a default for the given type name, matched
    ''' case-insensitively. INTEGER gives 0, BIT gives False, and STRING or DATE gives an empty
    ''' string. A DBNull with any other type name matches no case and returns Nothing. DECIMAL or
    ''' DOUBLE gives a formatted zero string when _nStDecMest is 0 or more, such as 0.00 for 2,
    ''' using the current culture's separator. Otherwise it gives the number 0, so the result's type
    ''' depends on that argument.
    ''' </summary>
    Public Function _IzpisiPodatek(ByVal _objVrednost As Object, ByVal _sTipPodatka As String, Optional ByVal _nStDecMest As Integer = -1) As Object
        '-------------------------------------------------------------
        'Upodobetvi vrednost tako, da jo lahko damo v atribut Text.
        '-----------------------------------------------------------
        If IsDBNull(_objVrednost) Then
            'ce je NULL
            Select Case _sTipPodatka.ToUpper
                Case "INTEGER" : _IzpisiPodatek = 0
                Case "DECIMAL", "DOUBLE"
                    If _nStDecMest > -1 Then 'Ce je pozitivno, pomeni, da smo podali stevilo decimalnihmest
                        _IzpisiPodatek = FormatNumber("0", _nStDecMest)
                    Else
                        _IzpisiPodatek = 0
                    End If
                Case "BIT" : _IzpisiPodatek = False
                Case "STRING", "DATE" : _IzpisiPodatek = ""
            End Select
        Else
            ' A non-null value that is blank after trimming is treated like NULL for the numeric
            ' and BIT types. STRING, DATE and unknown type names fall to Case Else and come back
            ' unchanged, without trimming.
            Select Case _sTipPodatka.ToUpper
                Case "DECIMAL", "DOUBLE"
                    If _objVrednost.ToString.Trim = "" Then
                        If _nStDecMest > -1 Then 'Ce je pozitivno, pomeni, da smo podali stevilo decimal mest
                            _IzpisiPodatek = FormatNumber("0", _nStDecMest)
                        Else
                            _IzpisiPodatek = 0
                        End If
                    Else
                        If _nStDecMest > -1 Then 'Ce je pozitivno, pomeni, da smo podali stevilo decimal mest
                            ' With _nStDecMest of 2, a value of 12.5 comes back as the string
                            ' 12.50, in the current culture's number format. With -1 the original
                            ' object is returned unformatted.
                            _IzpisiPodatek = FormatNumber(_objVrednost, _nStDecMest)
                        Else
                            _IzpisiPodatek = _objVrednost
                        End If
                    End If
                Case "INTEGER"
                    If _objVrednost.ToString.Trim = "" Then
                        _IzpisiPodatek = 0
                    Else
                        _IzpisiPodatek = _objVrednost
                    End If
                Case "BIT"
                    If _objVrednost.ToString.Trim = "" Then
                        _IzpisiPodatek = False
                    Else
                        _IzpisiPodatek = _objVrednost
                    End If
                Case Else
                    _IzpisiPodatek = _objVrednost
            End Select
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the per-user table ODBDDVTXT plus _gsUporabnik and fills it with rows for the tax
    ''' periods chosen on frm. The form value Kaj selects which rows are filled. V or A and E take
    ''' rows from Vhod, U takes rows from Uvoz, and an empty value takes all three groups. Any other
    ''' value leaves the new table empty.
    ''' </summary>
    Public Sub _TabODBDDVTXT(ByVal frm As Form)
        '----------------------------------------------------------------------------
        'Napolni tabelo ODBDDVTXT + uporabnik z vhodnimi racuni za davcno obdobje
        'Koriste jo v datagridu v obrazcu ODBPODDDV.vb
        '----------------------------------------------------------------------------
        Dim sVir, sTekst, sSQL, sUvoz As String
        Dim k As String
        Dim _nOdDOb, _nDoDOb As Integer

        'Pobrisi tabelo, ce vec obstaja, in jo ponovno ustvari
        Using DT As New HDABase("P", 120)
            ' The old table must be dropped first, because SELECT INTO creates the table and
            ' cannot target one that already exists.
            If DT._JeTabela("ODBDDVTXT" & _gsUporabnik, "P") Then DT._BrisiTabelo("ODBDDVTXT" & _gsUporabnik, "P")
            ' The WHERE 1=2 condition copies Vhod's columns with no rows, so the later INSERT ...
            ' SELECT * statements line up with the new table column for column.
            DT._sSQL = "SELECT * INTO ODBDDVTXT" & _gsUporabnik & " FROM Vhod WHERE 1=2"
            DT._ExecuteStoredProcedure()
        End Using

        'Vrni zacetno in koncno obdobje
        k = UCase(Trim(mDic._VAR("OD.Kaj='<<Kaj>>'", frm, Nothing)))
        _nOdDOb = mDic._VAR("OdDavcnoObd", frm, Nothing)
        _nDoDOb = mDic._VAR("DoDavcnoObd", frm, Nothing)
        'Ali je uvozna deklaracija ali ne
        sUvoz = _NastNaziva("BERI", "DDVuvoz", "", "").ToUpper
        'Sestavi FROM in WHERE del SQL-a
        sTekst = Replace(mDic._Sestavi_sql("P_ODBDDVTXT", "P1_Forma", frm, 0), "SELECT", "")
        sVir = Replace(mDic._Sestavi_sql("P_ODBDDVTXT", "P2_Forma", frm, 0).ToUpper, "SELECT", "")
        ' Rewrites DosDob to DatumECL in the Uvoz condition, matching the Uvoz query below, which
        ' takes DatumECL where the other tables have their date.
        sVir = Replace(sVir, "DOSDOB", "DATUMECL")
        'Skrbi, da se vzame samo doloceno davcno obdobje
        sSQL = " AND ((DavcnoObd>=" & _nOdDOb & " AND DavcnoObd<=" & _nDoDOb & ") " & _
        "OR (DavcnoObdOB>=" & _nOdDOb & " AND DavcnoObdOB<=" & _nDoDOb & "))"


        Select Case k
            Case "V", "A"
                Using DT As New HDABase("P", 120)
                    DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT * FROM Vhod OD " & sTekst & sSQL
                    DT._ExecuteStoredProcedure()
                    'Dodatek 11.10.2010
                    'Izpolnjevanje za drug poslovni izid
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=DDV+Neodbit " & _
                                    "WHERE Samoobdavcitev=1 AND (DavcnoObdOB<" & _nOdDOb & " OR DavcnoObdOB>" & _nDoDOb & ")"
                    DT._ExecuteStoredProcedure()
                    ' Applies to self-assessed rows whose DavcnoObd is outside the range, which
                    ' means DavcnoObdOB is inside it. The tax part is removed from ZDDV and the
                    ' row is moved to its DavcnoObdOB period. With ZDDV 122, DDV 22, Neodbit 0,
                    ' DavcnoObd 2, DavcnoObdOB 4 and bounds 3 to 5, the row ends with ZDDV 100,
                    ' DDV 0 and DavcnoObd 4.
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=ZDDV-DDV-Neodbit, " & _
                                    "BrezDDV=0, DDV=0, Neodbit=0, TujN=0, TujV=0, " & _
                                    "DavcnoObd=DavcnoObdOB " & _
                                    "WHERE Samoobdavcitev=1 AND (DavcnoObd<" & _nOdDOb & " OR DavcnoObd>" & _nDoDOb & ")"
                    DT._ExecuteStoredProcedure()
                End Using
            Case "E"
                Using DT As New HDABase("P", 120)
                    DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT * FROM Vhod OD " & sTekst & sSQL
                    DT._ExecuteStoredProcedure()
                    'Dodatek 11.10.2010
                    'Izpolnjevanje za drug poslovni izid
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET BrezDDV=0,TriStrDob=0, " & _
                                    "OdbEUN=0, OdbEUV=0, " & _
                                    "DavcnoObd=DavcnoObdOB " & _
                                    "WHERE (DavcnoObd<" & _nOdDOb & " OR DavcnoObd>" & _nDoDOb & ")"
                    DT._ExecuteStoredProcedure()
                    ' E rows whose DavcnoObdOB is outside the range keep their DavcnoObd amounts
                    ' but lose ZDDV, EUN and EUV.
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=0, EUN=0, EUV=0 " & _
                                    "WHERE (DavcnoObdOB<" & _nOdDOb & " OR DavcnoObdOB>" & _nDoDOb & ")"
                    DT._ExecuteStoredProcedure()
                End Using
            Case "U"
                'Preveri, ali je deklaracija enotna ali locena (uvozna)
                If sUvoz = "UVOZNA" Then
                    Using DT As New HDABase("P", 120)
                        ' The INSERT has no column list, so this SELECT must yield Vhod's columns
                        ' in Vhod's order. Columns missing from Uvoz are filled with NULL or typed
                        ' zeros. ZDDV is the sum of OsnN, OsnV, OdbitiDDV and Neodbiti, and
                        ' DavcnoObdOB is 0. Unlike the Vhod queries, the filter here tests only
                        ' DavcnoObd.
                        DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT CAST('U' As varchar(1)) As Kaj, " & _
                        "CAST('UV' As varchar(2)) As Tip, " & _
                        "Info, Sklic, Opis, Knjizeno, Prejeto, " & _
                        "NULL As Izstavljeno, DatumECL As Dur, " & _
                        "NULL As Valuta, NULL As Placilo, NULL As Konto, " & _
                        "Dobavitelj As Stranka, Analitika, Racun, " & _
                        "OsnN+OsnV+OdbitiDDV+Neodbiti As ZDDV, " & _
                        "Oprosti As BrezDDV, OdbitiDDV As DDV, Deviza, Dznesek, " & _
                        "Neodbiti As Neodbit, CAST(0 as float) As DomN, " & _
                        "CAST(0 as float) As DomV, UvozN, UvozV, OsnN, OsnV, " & _
                        "CAST(0 as float) As TujN, CAST(0 as float) AS TujV, " & _
                        "CAST(0 as float) As Pav, CAST(0 as float) As OsnPav, " & _
                        "CAST(0 as float) As Odbitek, " & _
                        "CAST(0 As bit) As Prenos, " & _
                        "Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, " & _
                        "Uporabnik, NULL As Projekt, CAST(0 As bit) As Pregledan, " & _
                        "NULL As DosDob, CAST(0 as float) As TriStrDob, " & _
                        "CAST(0 as float) As EUN,CAST(0 as float) As EUV, " & _
                        "CAST(0 as float) As OdbEUN, CAST(0 as float) As OdbEUV, " & _
                        "InfoP, DavcnoObd, DavcnoObdP, CAST(0 as smallint) AS DavcnoObdOB, TRR " & _
                        "FROM Uvoz OD " & sVir & " AND DavcnoObd>=" & _nOdDOb & " AND DavcnoObd<=" & _nDoDOb
                        DT._ExecuteStoredProcedure()
                    End Using
                End If
            Case ""
                Using DT As New HDABase("P", 120)
                    ' The empty choice repeats the V/A and E steps. Every insert and update adds a
                    ' Kaj condition, so the V/A adjustments never touch E rows and the E
                    ' adjustments never touch V/A rows.
                    DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT * FROM Vhod OD " & sTekst & sSQL & " AND (Kaj='V' OR Kaj='A')"
                    DT._ExecuteStoredProcedure()
                    'Dodatek 11.10.2010
                    'Izpolnjevanje za drug poslovni izid
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=DDV+Neodbit " & _
                                    "WHERE Samoobdavcitev=1 AND (DavcnoObdOB<" & _nOdDOb & " OR DavcnoObdOB>" & _nDoDOb & ") AND (Kaj='V' OR Kaj='A')"
                    DT._ExecuteStoredProcedure()
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=ZDDV-DDV-Neodbit, " & _
                                    "BrezDDV=0, DDV=0, Neodbit=0, TujN=0, TujV=0, " & _
                                    "DavcnoObd=DavcnoObdOB " & _
                                    "WHERE Samoobdavcitev=1 AND (DavcnoObd<" & _nOdDOb & " OR DavcnoObd>" & _nDoDOb & ") AND (Kaj='V' OR Kaj='A')"
                    DT._ExecuteStoredProcedure()

                    DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT * FROM Vhod OD " & sTekst & sSQL & " AND Kaj='E'"
                    DT._ExecuteStoredProcedure()
                    'Dodatek 11.10.2010
                    'Izpolnjevanje za drug poslovni izid
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET BrezDDV=0,TriStrDob=0, " & _
                                    "OdbEUN=0, OdbEUV=0, " & _
                                    "DavcnoObd=DavcnoObdOB " & _
                                    "WHERE (DavcnoObd<" & _nOdDOb & " OR DavcnoObd>" & _nDoDOb & ") AND Kaj='E'"
                    DT._ExecuteStoredProcedure()
                    DT._sSQL = "UPDATE ODBDDVTXT" & _gsUporabnik & " SET ZDDV=0, EUN=0, EUV=0 " & _
                                    "WHERE (DavcnoObdOB<" & _nOdDOb & " OR DavcnoObdOB>" & _nDoDOb & ") AND Kaj='E'"
                    DT._ExecuteStoredProcedure()
                    'Vstavi se uvozno DDV, ce je locena (uvozna) deklaracija

                    If sUvoz = "UVOZNA" Then
                        DT._sSQL = "INSERT INTO ODBDDVTXT" & _gsUporabnik & " SELECT CAST('U' As varchar(1)) As Kaj, " & _
                        "CAST('UV' As varchar(2)) As Tip, " & _
                        "Info, Sklic, Opis, Knjizeno, Prejeto, " & _
                        "NULL As Izstavljeno, DatumECL As Dur, " & _
                        "NULL As Valuta, NULL As Placilo, NULL As Konto, " & _
                        "Dobavitelj As Stranka, Analitika, Racun, " & _
                        "OsnN+OsnV+OdbitiDDV+Neodbiti As ZDDV, " & _
                        "Oprosti As BrezDDV, OdbitiDDV As DDV, Deviza, Dznesek, " & _
                        "Neodbiti As Neodbit, CAST(0 as float) As DomN, " & _
                        "CAST(0 as float) As DomV, UvozN, UvozV, OsnN, OsnV, " & _
                        "CAST(0 as float) As TujN, CAST(0 as float) AS TujV, " & _
                        "CAST(0 as float) As Pav, CAST(0 as float) As OsnPav, " & _
                        "CAST(0 as float) As Odbitek, " & _
                        "CAST(0 As bit) As Prenos, " & _
                        "Opombe, Virman, Zveza, Sklic1, Namen, Vrednost, " & _
                        "Uporabnik, NULL As Projekt, CAST(0 As bit) As Pregledan, " & _
                        "NULL As DosDob, CAST(0 as float) As TriStrDob, " & _
                        "CAST(0 as float) As EUN,CAST(0 as float) As EUV, " & _
                        "CAST(0 as float) As OdbEUN, CAST(0 as float) As OdbEUV, " & _
                        "InfoP, DavcnoObd, DavcnoObdP, CAST(0 as smallint) AS DavcnoObdOB, TRR " & _
                        "FROM Uvoz OD " & sVir & " AND DavcnoObd>=" & _nOdDOb & " AND DavcnoObd<=" & _nDoDOb
                        DT._ExecuteStoredProcedure()
                    End If
                End Using

        End Select

    End Sub

    ''' <summary>
    ''' Checks the HiText fields on frm. It returns True unless a check fails, and each failing
    ''' field shows a message and takes focus. Checks run only when the sender is named BUTTON and
    ''' its caption without the ampersand is not PREKINI, both compared case-insensitively. The loop
    ''' does not stop at the first failure, so several messages can appear and the last failing
    ''' field keeps the focus.
    ''' </summary>
    Public Function _KontrolaObveznihPolj(ByVal _objSender As Object, ByVal frm As Form) As Boolean
        Dim myText As HiText
        Dim a() As Control
        Dim i, nFocus As Integer
        nFocus = 0
        _KontrolaObveznihPolj = True
        If _objSender.name.ToString.ToUpper = "BUTTON" And _objSender.text.ToString.ToUpper.Replace("&", "") <> "PREKINI" Then
            ' Controls.Find matches by control Name, searching child containers too, so only
            ' controls named HiText are checked. Each one found must be a HiText for the CType
            ' below.
            a = frm.Controls.Find("HiText", True)
            For i = 0 To a.Length - 1
                myText = CType(a(i), HiText)
                If myText._bObvezno Then
                    ' A right-aligned field counts as numeric, so for a required one a content of
                    ' 0 counts as missing. Other required fields fail when their trimmed content
                    ' is empty.
                    If myText._Poravnava = HiText.Poravnave.Right Then
                        If myText._Vsebina = 0 Then
                            mDic._MojMsg("Polje " & Replace(myText._Opis, ":", "") & " mora imeti vrednost!", "Pozor!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Replace(myText._Opis, ":", ""), "")
                            myText.Focus()
                            _KontrolaObveznihPolj = False
                        End If
                    Else
                        If Trim(myText._Vsebina) = "" Then
                            mDic._MojMsg("Polje " & Replace(myText._Opis, ":", "") & " mora imeti vrednost!", "Pozor!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Replace(myText._Opis, ":", ""), "")
                            myText.Focus()
                            _KontrolaObveznihPolj = False
                        End If
                    End If
                End If
                ' The numeric check runs for every right-aligned field, required or not, and
                ' IsNumeric is False for an empty string. An empty optional numeric field
                ' therefore also fails.
                If myText._Poravnava = HiText.Poravnave.Right Then 'Ali je stevilka
                    If Not IsNumeric(myText._Vsebina) Then  'Ali je stevilka
                        mDic._MojMsg("Napačen podatek!  Vrednost " & Replace(myText._Opis, ":", "") & " mora biti številka!", _
                          "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                          MessageBoxDefaultButton.Button1, Replace(myText._Opis, ":", ""), "")
                        myText.Focus()
                        _KontrolaObveznihPolj = False
                    End If
                Else
                    If myText._JeDatum Then
                        ' Date fields are checked only when they have content, so an empty
                        ' optional date field passes.
                        If Not IsDate(myText._Vsebina) And myText._Vsebina <> "" Then
                            mDic._MojMsg("Napačen podatek!  Vrednost " & Replace(myText._Opis, ":", "") & " mora biti datum!", _
                              "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Question, _
                              MessageBoxDefaultButton.Button1, Replace(myText._Opis, ":", ""), "")
                            nFocus = myText.Focus()
                            _KontrolaObveznihPolj = False
                        End If
                    End If
                End If 'Ali je stevilo
            Next i
        End If
    End Function

    Private oblika_racuna As String

End Module
