Imports IxdeRo.CynoTia
Imports System.IO.Ports
Imports CynoTia.IO

Partial Module Knjigovodstvo


    '--------------------------------------------------------------
    'IZHODIŠČA V TABELI KNJKONTO
    '''''''''''''''''''''''''''''''''''''''''''
    '*u###### ...je način knjiženja na učne konte (še nerazporejeno) ...kot pr. u523, u25133 ... 
    '*p##   ...je način knjiženja stroškov prenosa, predpostavka je, da uporaba klasa 8 ...
    '...oboje se izpolni v VAR pri Pogoju izračun, če gre za učne konte ...te se dodajo tudi na virmane pri vnosu PS, ter zelo pozorno pri ukalkulaciji zalog !
    '''''''''''''''''''''''''''''''''''''''''''

    Public Sub _mojklik(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancelling the close and hiding the form instead keeps the same form instance alive, so
        ' it can be shown again later rather than being torn down.
        e.Cancel = True
        CType(sender, System.Windows.Forms.Form).Hide()
    End Sub

    ''' <summary>
    ''' Asks for a target database, reads the names of all user tables (sys.objects type 'U')
    ''' through the "D" handle, then copies each table through a "P" handle with SELECT INTO. The
    ''' target database must already exist, and SELECT INTO creates each table there.
    ''' </summary>
    Public Sub _DIC_KONTOLETO()
        Dim PrenosLeto As Integer
        Dim DT As New DataTable
        Dim LAST_LETO As String

        ' The proposed name is the text after '=' in the second ';'-separated part of _gsBaza,
        ' plus the last two digits of the previous year. With _gsBaza "X;Database=Firma" and
        ' _gsLetoGK "2024", Str(2023) gives " 2023", Right keeps "23", and the proposal is
        ' "Firma23". _gsBaza needs at least one ';' and one '=' or Split indexing throws.
        LAST_LETO = InputBox(" NOVA BAZA ZA PRETEKLO LETO (baza mora biti predhodno že kreirana):", , Split(Split(AppVars._gsBaza, ";")(1), "=")(1) + Right(Str(Val(AppVars._gsLetoGK) - 1), 2))
        ' A blank answer, including Cancel on the InputBox, ends the routine before any database
        ' work.
        If Trim(LAST_LETO) = "" Then Exit Sub

        Using MyDABase As New HDABase("D", 120)
            MyDABase._sSQL = "SELECT * FROM sys.objects WHERE type in (N'U')"
            MyDABase._FillDataTable(DT)
        End Using

        'IZPOLNI DIC_KONTO IZ DEFBAZE KONTO_ZAČETNE
        For PrenosLeto = 0 To DT.Rows.Count - 1
            ' Each table gets its own handle. The Finally block is empty, so it does not catch
            ' anything: a failing copy, for example a table that already exists in the target,
            ' propagates and stops the remaining copies.
            Using MyDABase2 As New HDABase("P", 120)
                Try
                    ' Any ']' in the typed database name is doubled so it stays inside the
                    ' brackets. The '..' form uses the default schema of the target, and the table
                    ' name from sys.objects is inserted without brackets.
                    MyDABase2._sSQL = "SELECT * INTO [" & Replace(LAST_LETO, "]", "]]") & "].." & DT.Rows(PrenosLeto)("name") & " FROM " & DT.Rows(PrenosLeto)("name")
                    MyDABase2._ExecuteStoredProcedure()
                Finally
                End Try
            End Using
        Next PrenosLeto

    End Sub


    'SAMO ZA NOVOLETNI PRENOS
    Public Sub _PrenosNL_DRUGABAZA()
        ' Year-end transfer: asks for the old year, builds and confirms a target database name,
        ' copies every user table of "P" into it, and only then offers to delete rows of that year
        ' and all earlier years from KNJ, izhod, vhod and uvoz in the current database.
        Dim PrenosLeto As Integer
        Dim DT As New DataTable
        Dim LAST_LETO As String
        Dim PARAM_LETO As String

        ' The proposal is the GK year minus one. Str puts a leading space in front of positive
        ' numbers, which the Right(...,2) on the next line drops.
        PARAM_LETO = InputBox("Staro leto:", , Str(Val(AppVars._gsLetoGK) - 1))
        If Trim(PARAM_LETO) = "" Then Exit Sub
        ' Same naming rule as in _DIC_KONTOLETO, but the year suffix comes from the typed old
        ' year: "2023" gives suffix "23".
        LAST_LETO = Split(Split(AppVars._gsBaza, ";")(1), "=")(1) + Right(PARAM_LETO, 2)
        LAST_LETO = InputBox(" NOVA BAZA ZA PRETEKLO LETO (baza mora biti predhodno že kreirana):", , LAST_LETO)
        If Trim(LAST_LETO) = "" Then Exit Sub

        'PREBIJEM VSE PODATKE S STAREGA LETA DA URAVNOTEŽIM SALDA ZA TISKANJE IZPISOV
        Using MyDABase As New HDABase("P", 120)
            ' Unlike _DIC_KONTOLETO, the table list is read from the same "P" handle that the
            ' copies use.
            MyDABase._sSQL = "SELECT * FROM sys.objects WHERE type in (N'U')"
            MyDABase._FillDataTable(DT)
        End Using

        'IZPOLNI NOVOLETNO KNJIGO IZ DEFBAZE KONTO_ZAČETNE
        For PrenosLeto = 0 To DT.Rows.Count - 1
            ' There is no Try here. A failed copy raises out of the routine, so the deletion
            ' question below is reached only after every table was copied.
            Using MyDABase As New HDABase("P", 120)
                MyDABase._sSQL = "SELECT * INTO [" & Replace(LAST_LETO, "]", "]]") & "].." & DT.Rows(PrenosLeto)("name") & " FROM " & DT.Rows(PrenosLeto)("name")
                MyDABase._ExecuteStoredProcedure()
            End Using
        Next

        ' Deletion is optional and only follows a Yes. Any other answer leaves the current data as
        ' it was after the copy.
        If mDic._MojMsg("Pobrišem stare podatke pred otvoritvijo v tekočem letu?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.Yes Then
            Using MyDABase As New HDABase("P", 120)
                ' Val reads only leading digits, so an entry such as "abc" becomes 0 and the
                ' condition becomes LETO<=0. A real year removes that year and all earlier ones.
                MyDABase._sSQL = "DELETE FROM KNJ WHERE LETO<=" & Val(PARAM_LETO)
                MyDABase._ExecuteStoredProcedure()

            End Using
            Using MyDABase As New HDABase("P", 120)
                MyDABase._sSQL = "DELETE FROM izhod WHERE LETO<=" & Val(PARAM_LETO)
                MyDABase._ExecuteStoredProcedure()
            End Using
            Using MyDABase As New HDABase("P", 120)
                MyDABase._sSQL = "DELETE FROM vhod WHERE LETO<=" & Val(PARAM_LETO)
                MyDABase._ExecuteStoredProcedure()
            End Using
            Using MyDABase As New HDABase("P", 120)
                MyDABase._sSQL = "DELETE FROM uvoz WHERE LETO<=" & Val(PARAM_LETO)
                MyDABase._ExecuteStoredProcedure()
            End Using
        Else

        End If

    End Sub


    Private Sub _Vratar()

    End Sub


    ''' <summary>
    ''' Builds SELECT &lt;_polje&gt; FROM &lt;_sifrant&gt; WHERE &lt;_pogoj&gt; from the caller's
    ''' text as given, so any quoting of values belongs to the caller. Only the first row is read. A
    ''' missing row and a NULL value both come back as "", because DBNull.ToString is empty.
    ''' </summary>
    Public Function _IsciPodatek(ByVal _sifrant As String, ByVal _pogoj As String, ByVal _polje As String, Optional ByVal _vrne As String = "") As String
        'Namen tega postopka je da po različnih kriterijih poišče podatek ('polje') iz nekega šifranta ('_sifrant)

        Using MyDABase As New HDABase("P", 120)

            MyDABase._sSQL = "SELECT " & _polje & " FROM " & _sifrant & " WHERE " & _pogoj
            MyDABase._FillDataReader()
            If MyDABase._objDataReader.HasRows Then
                MyDABase._objDataReader.Read()
                ' When _vrne is given, it must name a column that _polje selects (_polje may list
                ' several columns). Otherwise the reader's name lookup throws.
                If _vrne = "" Then Return MyDABase._objDataReader(_polje).ToString Else Return MyDABase._objDataReader(_vrne).ToString
            Else
                Return ""
            End If

        End Using

    End Function

    ''' <summary>
    ''' Runs arbitrary SQL and returns the first column of the first row as text. Extra rows and
    ''' columns are ignored, and a result with no rows gives "".
    ''' </summary>
    Public Function _Izvedi_SQL(ByVal _ssql1 As String) As String

        Using MyDABase As New HDABase("P", 120)

            MyDABase._sSQL = _ssql1
            MyDABase._FillDataReader()
            If MyDABase._objDataReader.HasRows Then
                MyDABase._objDataReader.Read()
                Return MyDABase._objDataReader(0).ToString
            Else
                Return ""
            End If

        End Using

    End Function
    Public Sub _PrivzeteNastavitve()
        If mDic._MojMsg("Vpišem ADMIN v >Uporabnik<", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.Yes Then
            Using MyDABase As New HDABase("P", 120)
                ' The positional VALUES list must match the column count and order of Uporabnik.
                ' Confirming again tries to insert the same row a second time.
                MyDABase._sSQL = "INSERT INTO Uporabnik VALUES('001','Admin','','',0,'')"
                MyDABase._ExecuteStoredProcedure()
            End Using
        Else

        End If
    End Sub

    ''' <summary>
    ''' Generic settings editor: creates a KnjSplosna form for the given table, collects every
    ''' control named "Hitext", preloads each field according to the _cGlobalna mode, shows the form
    ''' modally and writes the values back with the same mode only when the form's Tag reports
    ''' NAPREJ or SHRANI. Modes are GLOBALNA, GLOBALNA+VRSTA, NASTNAZIVA and NAZIVI. Any other mode
    ''' loads and saves nothing.
    ''' </summary>
    Public Sub knj_KlicSplosneKnjForme(ByVal tabeladic As String, ByVal klici_forma_vir As String, ByVal _cGlobalna As String, Optional ByVal _sVrstaPrva As String = "")

        Dim frmy As New KnjSplosna

        Dim izgled As String = ""

        frmy._sTabelaDic = tabeladic
        ' _Azuriraj runs before the control search, so the fields it produces are present when
        ' Find walks the form.
        frmy._Azuriraj()

        Dim vsipolji() As Control
        ' Controls.Find with True also searches nested containers, so every field sharing the name
        ' "Hitext" is found wherever it sits on the form.
        vsipolji = frmy.Controls.Find("Hitext", True)
        Dim stksip As Integer
        Dim polje As HiText

        Dim spremenljivka As String
        Dim tiputvar As String
        ' When no field is found, the dialog is not shown at all and the form is only closed.
        If vsipolji.GetLength(0) > 0 Then

            For stksip = 0 To vsipolji.Length - 1
                polje = CType(vsipolji(stksip), HiText)
                ' The variable key is the part of _sDataField before the first ';', uppercased.
                ' "Leto;N" gives "LETO".
                spremenljivka = UCase(Split(polje._sDataField, ";")(0))

                'Napolni spremenljivke iz datafield-a s starimi vrednostmi (glede _cGLOBALNA lahko so bodisi GLOBALNE bodisi šifrantske 
                If _cGlobalna = "GLOBALNA" Then

                    ' GLOBALNA mode: the GLOBNAST row for the key supplies the value and, in Tag,
                    ' its TIP. Tag is read again on save. When there is no row, the field keeps
                    ' its default and Tag stays as it was.
                    Using MYDABase As New HDABase("P", 120)
                        MYDABase._sSQL = "SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA='" + Replace(spremenljivka, "'", "''") + "'"
                        MYDABase._FillDataReader()
                        If MYDABase._objDataReader.HasRows Then
                            MYDABase._objDataReader.Read()
                            polje._Vsebina = MYDABase._objDataReader("VREDNOST")
                            polje.Tag = MYDABase._objDataReader("TIP")
                        End If
                    End Using
                Else
                End If

                If _cGlobalna = "NASTNAZIVA" Then
                    ' NASTNAZIVA mode reads the value through _NastNaziva "BERI" and marks every
                    ' such field with type "S".
                    polje._Vsebina = _NastNaziva("BERI", spremenljivka, "", "")
                    polje.Tag = "S"
                Else
                End If


                If _cGlobalna = "GLOBALNA+VRSTA" Then
                    Using MyDABase As New HDABase("P", 120)
                        MyDABase._objDataReader = Nothing
                        ' As GLOBALNA, but restricted to the VRSTA given in _sVrstaPrva. Its
                        ' default "" matches only rows whose VRSTA is empty.
                        MyDABase._sSQL = "SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA='" + Replace(spremenljivka, "'", "''") + "' AND VRSTA='" + Replace(_sVrstaPrva, "'", "''") + "'"
                        MyDABase._FillDataReader()
                        If MyDABase._objDataReader.HasRows Then
                            MyDABase._objDataReader.Read()
                            polje._Vsebina = MyDABase._objDataReader("VREDNOST")
                            polje.Tag = MyDABase._objDataReader("TIP")
                        End If
                    End Using
                Else
                End If


                If _cGlobalna = "NAZIVI" Then
                    ' NAZIVI mode: Proginf is read again for each field, and only its first row is
                    ' used. The column is looked up by the whole _sDataField, including any ';'
                    ' part, so it must match a Proginf column exactly.
                    Using MyDABase As New HDABase("P", 120)
                        MyDABase._sSQL = "SELECT * FROM Proginf"
                        MyDABase._FillDataReader()
                        If MyDABase._objDataReader.HasRows Then
                            MyDABase._objDataReader.Read()
                            polje._Vsebina = MyDABase._objDataReader(polje._sDataField).ToString
                        End If

                    End Using
                    If polje._sDataField.ToString.ToUpper = "ELEKT_PR" Then
                        ' ELEKT_PR is not taken from Proginf. It is read per current user through
                        ' _NastNaziva, replacing what the Proginf read put there.
                        polje._Vsebina = _NastNaziva("BERI", "ELEKT_PR", AppVars._gsUporabnik, "")
                    End If
                Else
                End If

            Next stksip

            frmy.ShowDialog()


            ' The form reports its outcome through Tag, which must not be Nothing here. NAPREJ or
            ' SHRANI, in any letter case, lead to saving; any other value discards the edits.
            If UCase(frmy.Tag.ToString) = "NAPREJ" Or UCase(frmy.Tag.ToString) = "SHRANI" Then


                'DODATNO PRI UPORABNIKU
                If tabeladic = "NstKont" Or tabeladic = "NstAdmin" Then izgled = _VAR("SKUPINA", frmy, Nothing)

                ' Second pass over the same field array, in the same order, writing the edited
                ' values back.
                For stksip = 0 To vsipolji.Length - 1
                    polje = CType(vsipolji(stksip), HiText)
                    spremenljivka = UCase(Split(polje._sDataField, ";")(0))
                    ' Fields without a data field are neither loaded nor saved.
                    If polje._sDataField.ToString = "" Then
                    Else
                        If _cGlobalna = "GLOBALNA" Then
                            tiputvar = polje.Tag
                            ' In VB, comparing a String with = Nothing is also true for "". So a
                            ' blank TIP, like a missing one, makes the user enter a type, with "S"
                            ' offered.
                            If tiputvar = Nothing Then tiputvar = InputBox(spremenljivka, "Navedi tip spremeljivke: S,N,L,D", "S")
                            AppVars._VARGLOB(spremenljivka, tiputvar, polje._Vsebina, True)
                        End If
                        If _cGlobalna = "NASTNAZIVA" Then
                            _NastNaziva("PISI", spremenljivka, "", polje._Vsebina)
                        End If

                        If _cGlobalna = "GLOBALNA+VRSTA" Then
                            ' The empty check repeats the outer one. SKUPINA is never written as a
                            ' global variable in this mode.
                            If polje._sDataField.ToString <> "" And UCase(polje._sDataField.ToString) <> "SKUPINA" Then
                                tiputvar = polje.Tag
                                ' The field's alignment overrides the stored TIP: a checkbox saves
                                ' as "L" and a right-aligned field as "N". A right-aligned field
                                ' whose Tag is "S" is saved as "N". Only when neither applies and
                                ' Tag is blank does "S" apply.
                                If polje._Poravnava = HiText.Poravnave.CheckBox Then tiputvar = "L"
                                If polje._Poravnava = HiText.Poravnave.Right Then tiputvar = "N"
                                If tiputvar = Nothing Then tiputvar = "S"
                                AppVars._VARGLOB(spremenljivka, tiputvar, polje._Vsebina, True)
                            End If

                        End If

                        ' In NAZIVI mode, ELEKT_PR is stored per user through _NastNaziva. Every
                        ' other field becomes an UPDATE of Proginf.
                        If _cGlobalna = "NAZIVI" And spremenljivka = "ELEKT_PR" Then
                            _NastNaziva("PISI", "ELEKT_PR", AppVars._gsUporabnik, polje._Vsebina)
                        ElseIf _cGlobalna = "NAZIVI" Then

                            Using MyDABase As New HDABase("P", 120)
                                MyDABase._sSQL = "SELECT * FROM Proginf"
                                MyDABase._FillDataReader()

                                ' The UPDATE below needs a Proginf row to exist. An empty table
                                ' first gets a row inserted through _MojINSERT with an empty
                                ' column list, after the reader is closed.
                                If MyDABase._objDataReader.HasRows = False Then
                                    Dim _objins As New ArrayList

                                    '-DODAJ PRVO PRAZNO VRSTICO (najbol varovalno !) 
                                    MyDABase._objDataReader.Close()
                                    _MojMsg("Prazna tabela proginf - dodajam vrstico", "Shranjevanje podatkov", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                                    INSERTTabele._MojINSERT("PROGINF", _objins, "P", Nothing)
                                End If


                            End Using

                            Using MyDABase As New HDABase("P", 120)
                                ' The UPDATE has no WHERE, so it sets the column in every Proginf
                                ' row. The column name is _sDataField as given, and quotes in the
                                ' value are doubled.
                                MyDABase._sSQL = "UPDATE Proginf SET " & polje._sDataField & "='" & Replace(polje._Vsebina, "'", "''") & "'"
                                ' Any return value other than 1 shows the error message naming the
                                ' uppercased key.
                                If MyDABase._ExecuteStoredProcedure <> 1 Then
                                    MsgBox("NAPAKA: NI DODAL SPREMELJIVKE " + spremenljivka)
                                End If
                            End Using

                        End If

                    End If

                Next stksip


            Else 'UPORABNIK NI KLIKNIL SHRANI ampak ESC ali KONČAJ
            End If


        Else

        End If

        ' Runs whether or not anything was saved. Setting the local to Nothing only drops this
        ' reference.
        frmy.Close()
        frmy = Nothing

    End Sub
    Public Sub _Uporabnik()
        ' Opens the editor on table "NAZIVI" in NAZIVI mode, which edits Proginf plus the per-user
        ' ELEKT_PR value.
        knj_KlicSplosneKnjForme("NAZIVI", "menu", "NAZIVI")
    End Sub

    ''' <summary>
    ''' Looks in Mreza for today's rows of the same Tip belonging to other users. No row returns
    ''' True without asking. Exactly one row asks about that user by name, and several rows ask a
    ''' general question. Answering anything other than Yes returns False.
    ''' </summary>
    Public Function _KontrolaZasedenosti(ByVal tip, ByVal kaj, ByVal user) As Boolean

        Dim dt As New DataTable

        Using MyDABase As New HDABase("P", 120)
            ' The day match compares the first 8 characters of DatumUra with today's date
            ' formatted "dd.MM.yy", for example "05.03.24". _gsUporabnik is concatenated without
            ' quotes, so the comparison is made against its text as a bare SQL value.
            MyDABase._sSQL = "SELECT * FROM Mreza WHERE Tip='" & Replace(CStr(tip), "'", "''") & "' AND NOT Uporabnik=" & AppVars._gsUporabnik & " AND left(DatumUra,8)='" & Format(Now, "dd.MM.yy") & "'"
            MyDABase._FillDataTable(dt)
        End Using
        If dt.Rows.Count = 1 Then
            If MsgBox("KNJIGO OBDELUJE UPORABNIK " & dt.Rows(0)("UPORABNIK") & " " & ", NADALJUJEM VSEENO?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Return False
            Else
                Return True
            End If
        ElseIf dt.Rows.Count > 1 Then
            If MsgBox("NAPAKA! KNJIGO OBDELUJE VEČ UPORABNIKOV! NADALJUJEM VSEENO?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If


    End Function


    ''' <summary>
    ''' Booking is allowed only when "&lt;leto&gt;_12" sorts after the ZAKLENIDK setting. With the
    ''' setting "2023_12", leto 2024 gives "2024_12", which is greater, so it returns True. Leto
    ''' 2023 gives an equal string, so the message appears and False is returned.
    ''' </summary>
    Public Function _KontrolaLetaDavcna(ByVal leto) As Boolean


        Dim vrni As New DataTable

        ' The comparison is on text, so it follows numeric year order only while the years have
        ' the same number of digits.
        If leto.ToString & "_12" > _NastNaziva("BERI", "ZAKLENIDK", "", "") Then
            Return True

        Else
            _MojMsg("Leto " + leto.ToString + " je zaklenjeno za knjiženje.", "Davčne knjige ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
            Return False
        End If

    End Function


    Public Function _KontrolaLetaGlavna(ByVal leto, ByVal obd) As Boolean


        Dim vrni As New DataTable

        ' The period is padded to two digits before the text comparison with ZAKLENIGK. Obd 3
        ' gives "2024_03", which sorts after a lock of "2024_02", so it returns True; obd 2 equals
        ' the lock and is refused. Without padding, "2024_3" would sort after "2024_12".
        If leto.ToString & "_" + Right("0" & RTrim(LTrim(obd.ToString)), 2) > _NastNaziva("BERI", "ZAKLENIGK", "", "") Then
            Return True
        Else
            _MojMsg("Leto/Obdobje " + leto.ToString + "/" + obd.ToString + " je zaklenjeno za knjiženje.", "Davčne knjige ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
            Return False
        End If


    End Function


    Private Function knj_VknjizbaPrevredParska()


    End Function

    'Prenosi podatke o prevrednotenju konkretne partnerske v Temeljnice
    Private Function knj_ZnesekPrevrednotenja(ByVal srednji As Double, ByVal rs As DataRow, ByVal leto As Integer) As Array
        'vrne ZnesekPrevred, BreDob   (1=Breme,0=Dobro)    
        Dim ZnesekPrevred As Double
        Dim BreDob As Double
        Dim VrniArray(1) As Double

        With rs
            ' When the foreign-currency debit balance SaldoBD is nonzero, the amount is SaldoBD
            ' divided by srednji, passed through _Round with 2, minus SaldoB, and the flag is 0.
            ' For example, 1000 / 2 = 500 minus SaldoB 480 gives 20. Otherwise SaldoDD and SaldoD
            ' are used with flag 1. When both are zero, the amount stays 0 and the flag is 0.
            If Not rs("SaldoBD") = 0 Then
                'TA DEL ZA ŠE ODPRTE POSTAVKE NE MORE PRICI V POŠTEV?
                ZnesekPrevred = (_Round(rs("SaldoBD") / srednji, 2) - rs("SaldoB"))
                BreDob = 0
            ElseIf Not rs("SaldoDD") = 0 Then
                ZnesekPrevred = (_Round(rs("SaldoDD") / srednji, 2) - rs("SaldoD"))
                BreDob = 1

            Else
                BreDob = 0
            End If
        End With
        VrniArray(0) = ZnesekPrevred
        VrniArray(1) = BreDob

        Return VrniArray


    End Function


    ''' <summary>
    ''' Nets debit against credit: the side with the larger absolute value receives the difference
    ''' and the other side stays 0. Breme 100 and dobro 30 give {70, 0}. Breme -50 and dobro 20 give
    ''' {-70, 0}. With equal absolute values the larger signed value wins: 40 and -40 give {80, 0},
    ''' and two equal values give {0, 0}. CDec throws OverflowException for amounts outside the
    ''' Decimal range.
    ''' </summary>
    Private Function _VrniBremeDobro(ByVal _nBreme As Double, ByVal _nDobro As Double) As Double()
        Dim VrniArray(1) As Double
        Dim BR As Double
        Dim [DO] As Double

        [DO] = 0
        BR = 0


        If PreglediProcedure.ABS(CDec(_nBreme)) > PreglediProcedure.ABS(CDec(_nDobro)) Then
            BR = _nBreme - _nDobro
        ElseIf PreglediProcedure.ABS(CDec(_nBreme)) < PreglediProcedure.ABS(CDec(_nDobro)) Then
            [DO] = _nDobro - _nBreme
        Else
            If _nBreme > _nDobro Then
                BR = _nBreme - _nDobro
            ElseIf _nDobro > _nBreme Then
                [DO] = _nDobro - _nBreme
            End If
        End If
        VrniArray(0) = BR
        VrniArray(1) = [DO]

        Return VrniArray

    End Function


    ''' <summary>
    ''' Lists the tables registered in VSETABELE with TIP 'F3_Stolpec' through "D", then for each
    ''' one checks through "P" whether it exists. For existing tables it counts the rows and
    ''' annotates RECCNT and opomba in the in-memory DT.
    ''' </summary>
    Public Sub _Delo_z_Bazo()

        Dim DT As New DataTable
        Dim DRECNT As New DataTable
        Dim RW As DataRow
        Dim hn As Integer

        'PREISKUSI KATERE TABELE IMAMO
        Using MDB As New HDABase("D", 120)
            ' "0 AS RECCNT" and the ten-space literal create placeholder columns that the loop
            ' below fills in for each row.
            MDB._sSQL = "SELECT OPIS,DATAFIELD,ZAPST, 0 AS RECCNT,'          ' as opomba FROM VSETABELE WHERE TIP='F3_Stolpec' ORDER BY ZAPST "
            MDB._FillDataTable(DT)
        End Using


        For hn = 0 To DT.Rows.Count - 1
            RW = DT.Rows(hn)


            Using MDB As New HDABase("P", 120)
                If MDB._JeTabela(RW("DATAFIELD").ToString, "P") = True Then

                    MDB._sSQL = "SELECT COUNT(*)  AS CNT FROM " & RW("DATAFIELD")
                    DRECNT = New DataTable

                    MDB._FillDataTable(DRECNT)
                    RW("RECCNT") = DRECNT.Rows(0)("CNT")
                    ' An empty table ends up with "prazna_je index 01". A non-empty one keeps the
                    ' blank placeholder with "_je index 01" appended. A missing table gets "ni
                    ' tabele".
                    If RW("RECCNT") = 0 Then
                        RW("opomba") = "prazna"
                    End If
                    RW("opomba") += "_je index 01"
                Else
                    RW("opomba") = "ni tabele"

                End If

            End Using
        Next

    End Sub
    'OPISI VRED.    
    'dod_ind =  item predhodno generirana
Public Sub knj_Vpis_v_temeljnicoOD(ByVal rs_iz As DataRow, ByVal rs_konti As DataTable, ByVal dod_ind As Integer, ByVal konto As String, _
                                    ByVal sklic As String, ByVal Opis As String, ByVal breme_dobro As String, ByVal znesek As Double, ByVal dznesek As Double, _
                                   ByVal _objKnjPrenos As Windows.Forms.Form, ByVal _objKnjSplosna As Windows.Forms.Form, _
                                   Optional ByVal skupna_proti_vknj As String = Nothing, _
                                   Optional ByVal stranka_inkaso As String = Nothing, _
                                   Optional ByVal analitika As String = Nothing, _
                                  Optional ByVal deviza As String = Nothing)

    ''0. vrednost moj insert procc
    ''1. moje ime sloga v tabeli
    ''2. 1=int, 1,5 double, 3=string
    ''dimenzija trenutno pri nerabljenih 1 in dost tudi 2 kjer ni potrebe



    Dim _objins As New ArrayList
    ' Collects column/value/kind entries for one posting line and passes them to _MojINSERT for
    ' "KNJX" on "P". Period, year, journal and booking date come from fields of _objKnjSplosna
    ' through _VAR, the user comes from AppVars, and the amount goes to the side named by
    ' breme_dobro.
    Dim _objinscol As INSERTTabele._MojInsObj
    Dim _DeviznoSK As String
    Dim _valute As Object
    '-OBDOBJE
    _objinscol = New INSERTTabele._MojInsObj("obdobje", _VAR("Obdobje", _objKnjSplosna, Nothing), INSERTTabele.TipOvejci.Stevilo)
    _objins.Add(_objinscol)
    '-LETO
    _objinscol = New INSERTTabele._MojInsObj("leto", _VAR("Leto", _objKnjSplosna, Nothing), INSERTTabele.TipOvejci.Stevilo)
    _objins.Add(_objinscol)
    '-TEMELJNICA
    _objinscol = New INSERTTabele._MojInsObj("temeljnica", _VAR("OznakaTem", _objKnjSplosna, Nothing) & "_" & _VAR("StevilkaTem", _objKnjSplosna, Nothing), INSERTTabele.TipOvejci.Niz)
    ' The journal key joins OznakaTem and StevilkaTem with "_": "A" and "15" give "A_15".
    _objins.Add(_objinscol)
    '-USER
    _objinscol = New INSERTTabele._MojInsObj("uporabnik", AppVars._gsUporabnik, INSERTTabele.TipOvejci.Niz)
    _objins.Add(_objinscol)
    '-KNJIŽENO
    _objinscol = New INSERTTabele._MojInsObj("knjizeno", _PSD(_VAR("Knjizeno", _objKnjSplosna, Nothing)), INSERTTabele.TipOvejci.Brez)
    ' The booking date is converted through _PSD and passed with kind Brez, unlike the numeric and
    ' string entries around it.
    _objins.Add(_objinscol)
    '-ZAP
    _objinscol = New INSERTTabele._MojInsObj("zap", dod_ind, INSERTTabele.TipOvejci.Stevilo)
    ' The line number is dod_ind, supplied by the caller.
    _objins.Add(_objinscol)

    '-CURRENCY
    '-TEČAJ 1 
    _objinscol = New INSERTTabele._MojInsObj("TecajSitEur", 1, INSERTTabele.TipOvejci.Stevilo)
    ' The rate column is always written as 1.
    _objins.Add(_objinscol)

    '-OPIS
    _objinscol = New INSERTTabele._MojInsObj("Opis", Opis, INSERTTabele.TipOvejci.Niz)
    _objins.Add(_objinscol)


    ' The chosen side gets znesek and dznesek, and the opposite side gets zeros. Any breme_dobro
    ' other than exactly "breme" or "dobro" adds none of the four amount columns.
    Select Case breme_dobro
        Case "breme"
            _objinscol = New INSERTTabele._MojInsObj("breme", znesek, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("bdevizno", dznesek, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("dobro", 0, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("ddevizno", 0, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
        Case "dobro"
            _objinscol = New INSERTTabele._MojInsObj("dobro", znesek, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("ddevizno", dznesek, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("breme", 0, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)
            _objinscol = New INSERTTabele._MojInsObj("bdevizno", 0, INSERTTabele.TipOvejci.Stevilo)
            _objins.Add(_objinscol)

    End Select


    '-DOKUMENT
    '-VALUTACIJA
    _objinscol = New INSERTTabele._MojInsObj("Dur", _PSD(_VAR("knjizeno", _objKnjSplosna, Nothing)), INSERTTabele.TipOvejci.Brez)
    ' Dur is filled from the same knjizeno field as the booking date.
    _objins.Add(_objinscol)


    '-STRANKA
    If IsNothing(stranka_inkaso) = True Then
    Else
        ' The stranka column is added only when stranka_inkaso is passed.
        _objinscol = New INSERTTabele._MojInsObj("stranka", stranka_inkaso, INSERTTabele.TipOvejci.Niz)
        _objins.Add(_objinscol)

    End If

    '-KONTO ... 


    If Trim(konto) <> "-" And Not Trim(konto) = "" Then
        ' An account without a dash gets one after its first two characters, so "52300" becomes
        ' "52-300". Mid keeps at most 10 characters after that, so longer codes are cut.
        If InStr(konto, "-") = 0 Then konto = Left(konto, 2) + "-" + Mid(konto, 3, 10)
    Else
        ' A blank or "-" account shows a message and leaves the routine. All entries collected so
        ' far are dropped and nothing is inserted.
        _MojMsg("Manjka konto " + konto, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
        Exit Sub
    End If

    _objinscol = New INSERTTabele._MojInsObj("konto", konto, INSERTTabele.TipOvejci.Niz)
    _objins.Add(_objinscol)

    '-VRSTE 
    _objinscol = New INSERTTabele._MojInsObj("tip", "F", INSERTTabele.TipOvejci.Niz)
    _objins.Add(_objinscol)

    Dim _sProcce As String '...navadna okvirno generalizacija P (Procc), v knj_obrdok se kliče F
    _sProcce = "KNJX"
    ' The insert is issued only after every entry, including the account, has been added.
    INSERTTabele._MojINSERT(_sProcce, _objins, "P", Nothing)


End Sub

''' <summary>
''' Scans from the last entry to the first, so when a column name appears more than once the latest
''' entry wins. The match ignores letter case. With no match the function falls through and returns
''' Nothing.
''' </summary>
Public Function _vrniObjINSValue(ByVal ckaj As String, ByVal _objins As ArrayList) As Object

    Dim ii As Integer
    Dim _rsobj As INSERTTabele._MojInsObj

    For ii = _objins.Count - 1 To 0 Step -1 'od zadnje proti predzadnji prvi
        _rsobj = _objins(ii)
        If _rsobj._sSifra.ToUpper = ckaj.ToUpper Then
            Return _rsobj._sVrednost
        End If
    Next

End Function


#Region "ZA ZBIRALNIKE DOSEDAJ"

#End Region

#Region "ZA BILANCE DOSEDAJ"

#End Region

    ''' <summary>
    ''' Returns the last day of the month as "d.m.yyyy" text, with the month unpadded. (4, 2024)
    ''' gives "30.4.2024". A month outside 1 to 12 matches no Case and returns Nothing.
    ''' </summary>
    Public Function Konec_meseca(ByVal mesec As Integer, ByVal leto As Integer) As String

        Select Case mesec
            Case 1, 3, 5, 7, 8, 10, 12
                Return "31." + CStr(mesec) + "." + CStr(leto)
            Case 2
                ' February is treated as a leap month whenever leto is divisible by 4, so (2,
                ' 2024) gives "29.2.2024" and (2, 2023) gives "28.2.2023".
                If (leto Mod 4) = 0 Then Return "29." + CStr(mesec) + "." + CStr(leto)
                'Konec februarja 29 do upajmo da nobeno leto ne traja 100 let ).
                Return "28." + CStr(mesec) + "." + CStr(leto)
            Case 4, 6, 9, 11
                Return "30." + CStr(mesec) + "." + CStr(leto)
        End Select

    End Function

    Public Function _cp437_1250(ByVal s As String)
        ' The string is returned unchanged.
        Return s

    End Function


    ''' <summary>
    ''' Hands the date to _PretvoriV_SQLDatum with False and returns its text. The posting routine
    ''' above uses it for the knjizeno and Dur entries.
    ''' </summary>
    Public Function _PSD(ByVal x As Date) As String
        'STOPROCENTNI SQLDATUM
        Return _PretvoriV_SQLDatum(x, False)

    End Function

#Region "KNJIGE ZA POPOLDAN NEK TEST"

#End Region
End Module
