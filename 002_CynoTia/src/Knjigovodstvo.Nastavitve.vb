' Provides settings and VAT-form helpers for the bookkeeping module. It picks an account from a
' row, reads and writes per-user named settings in nastnaziva, reads and writes typed global
' variables, formats a date string, and fills VAT return fields on a form. Global variables are
' cached in _gobjGlobnNastDT and persisted to globnast, and _VARGLOB_VRSTA follows each change to
' a cached row with a matching insert or update so both stay in step. The setting routines build
' SQL text directly and pass user values through _SQLNiz to escape quotes. _KontroleDDV08 reads
' the year and month range from the form, optional import totals, and per-field query definitions
' from P_DDVIZP, then writes each total into the form's HiText controls.
Imports CynoTia.AppVars
Imports CynoTia.mDic
Imports CynoTia.HLovilecNapak
Imports CynoTia.HDABase
Imports CynoTia.KnjModul
Imports CynoTia.SplosneFinP
Imports Microsoft.Office.Interop
Imports CynoTia.HDARead
Imports System.Windows.Forms

#If TARGET = "NOBA" Then
Imports JPDABase.HJPDABase
#ElseIf TARGET <> "Nemci" Then
Imports JPDABase.HJPDABase
#End If


Partial Module Knjigovodstvo


    ''' <summary>
    ''' Returns the row's own PKonto when the table has that column and the value is non-blank and
    ''' does not begin with "SKL"; in every other case the caller's konto is returned unchanged.
    ''' </summary>
    Function Doloci_konto(ByVal rs_iz As DataRow, ByVal tabela As DataTable, ByVal konto As String) As String
        If _JePoljeDT("PKonto", tabela) Then
            If Trim(rs_iz("PKonto").ToString) <> "" Then
                ' ToUpper makes the prefix test ignore case, so "skl" and "Skl" also fall back to
                ' konto; any other PKonto is passed through Format with the "!@@-@@@@@" pattern
                ' and trimmed.
                If _Left(Trim(rs_iz("PKonto").ToString), 3).ToUpper <> "SKL" Then
                    Return Trim(Format(rs_iz("PKonto"), "!@@-@@@@@"))
                Else
                    Return konto.ToString
                End If
            Else
                Return konto.ToString
            End If
        Else
            Return konto.ToString
        End If
    End Function


    ''' <summary>
    ''' Makes a value usable inside a single-quoted SQL literal: concatenating with "" turns Nothing
    ''' into an empty string, and each quote is doubled, so a'b becomes a''b.
    ''' </summary>
    Private Function _SQLNiz(ByVal vrednost As Object) As String
        Return (vrednost & "").ToString.Replace("'", "''")
    End Function


    ''' <summary>
    ''' Reads or writes one named setting in nastnaziva for one user. With _cAkcija "PISI", an
    ''' existing row gets _cVrednostSpr; any other action returns the stored value. When no row
    ''' matches, a row holding _cVrednostSpr is inserted whatever the action, so reading a missing
    ''' name creates it with the passed value as its default and returns that value.
    ''' </summary>
    Function _NastNaziva(ByVal _cAkcija As String, ByVal _cImeSpr As String, Optional ByVal _sUporabnik As String = "", _
                         Optional ByVal _cVrednostSpr As String = "") As String
        Dim cUp As String
        Using HDA As New HDABase("P", 120)
            ' A named user is matched by plain equality; a blank user goes through ISNULL, so rows
            ' whose Uporabnik is NULL and rows holding an empty string both count as the shared,
            ' user-less setting.
            If _sUporabnik <> "" Then
                cUp = " and Uporabnik='" & _SQLNiz(_sUporabnik) & "'"
            Else
                cUp = " and isnull(Uporabnik,'')='" & _SQLNiz(_sUporabnik) & "'"
            End If

            ' The name is compared through UPPER, so the lookup ignores case, while the insert
            ' stores the name exactly as it was passed in.
            HDA._sSQL = "select * from nastnaziva Where UPPER(imeSpr)='" & _SQLNiz(_cImeSpr.ToUpper) & "'" & cUp

            HDA._FillDataReader()
            ' Only the first matching row is read; if several rows share a name and user, the
            ' update changes all of them but a read returns whichever comes first.
            If HDA._objDataReader.Read Then 'zapis že obstaja
                If HDA._objDataReader.HasRows Then
                    If _cAkcija = "PISI" Then
                        HDA._sSQL = "update nastnaziva set VrednostSpr ='" & _SQLNiz(_cVrednostSpr) & "' WHERE UPPER(imeSpr)='" & _SQLNiz(_cImeSpr.ToString.ToUpper) & "' and ISNULL(Uporabnik,'')='" & _SQLNiz(_sUporabnik.ToString) & "'"
                        HDA._ExecuteStoredProcedure()
                    Else
                        Return HDA._objDataReader("VrednostSpr").ToString
                    End If
                Else 'zapiša ga
                    HDA._sSQL = "insert into nastnaziva values( '" & _SQLNiz(_cImeSpr) & "', '" & _SQLNiz(_cVrednostSpr) & "','" & _SQLNiz(_sUporabnik) & "')"
                    HDA._ExecuteStoredProcedure()
                End If
            Else
                ' No column list is given, so the table's columns must be in the order name,
                ' value, user.
                HDA._sSQL = "insert into nastnaziva values( '" & _SQLNiz(_cImeSpr) & "', '" & _SQLNiz(_cVrednostSpr) & "','" & _SQLNiz(_sUporabnik) & "')"
                HDA._ExecuteStoredProcedure()
            End If
        End Using
        Return _cVrednostSpr
    End Function

    ''' <summary>
    ''' Gets or sets a global variable keyed by its upper-case name and, optionally, by VRSTA;
    ''' sTipSpr is "N", "S", "L" or "D". The result is always text, so numbers and booleans come
    ''' back as strings such as "0" or "True". With vVrednost and _default False, the value is
    ''' stored in the cache and in globnast; with _default True, vVrednost only seeds a newly
    ''' created variable, and an existing one keeps its stored value.
    ''' </summary>
    Public Function _VARGLOB_VRSTA(_sIme As String, sTipSpr As String, _
                    Optional vVrednost As String = Nothing, Optional _default As Boolean = False, Optional _sVrsta As String = Nothing) As String

        ' An empty name returns "" before any cache or database access.
        If _sIme = "" Then
            Return ""
        End If

        Dim vmVrednost As String = vVrednost


        Dim RowGlobn As DataRow
        Dim vrsticeGN() As DataRow
        ' bPonovi permits a single reload of the cache per call, so a name that is also absent
        ' from globnast leads to creation instead of looping between Poisci and the reload.
        Dim bPonovi As Boolean
Poisci:
        Try
            If _sVrsta Is Nothing Then
                ' Without _sVrsta, the first row with this name is used whatever its VRSTA.
                vrsticeGN = _gobjGlobnNastDT.Select("SPREMENLJIVKA='" & _sIme.ToUpper & "'")
            Else
                vrsticeGN = _gobjGlobnNastDT.Select("SPREMENLJIVKA='" & _sIme.ToUpper & "' AND VRSTA='" & _sVrsta & "'")
            End If
            If vrsticeGN.Length > 0 Then 'našel!!
                ' DataTable.Select compares strings without case by default, so a row stored as
                ' "Leto" passes the filter; this exact test then fails, and a new upper-case row
                ' is added.
                If vrsticeGN(0)("SPREMENLJIVKA") = _sIme.ToUpper Then
                    If Not vVrednost Is Nothing And _default = False Then
                        RowGlobn = vrsticeGN(0)
                        RowGlobn.BeginEdit()
                        RowGlobn("vrednost") = vVrednost
                        RowGlobn.EndEdit()
                    End If
                    ' N goes through CDbl and back to text, S is taken as is, and L becomes "0"
                    ' when empty or CBool's "True"/"False" otherwise; for D or any other type, the
                    ' result stays the vVrednost that was passed in.
                    If sTipSpr = "N" Then
                        vmVrednost = CDbl(JeNul(vrsticeGN(0)("VREDNOST"), 0))
                    ElseIf sTipSpr = "S" Then
                        vmVrednost = JeNul(vrsticeGN(0)("VREDNOST"), "")
                    ElseIf sTipSpr = "L" Then
                        If vrsticeGN(0)("VREDNOST").ToString = "" Then
                            vmVrednost = 0
                        Else
                            vmVrednost = CBool(JeNul(vrsticeGN(0)("VREDNOST"), 0))
                        End If
                    End If
                    ' An existing variable skips creation; the persisting step handles any write.
                    GoTo posodobi
                Else
                    GoTo dalje
                End If
            Else
                If bPonovi = True Then
                    GoTo dalje
                Else
                    ' The cache is replaced by a fresh copy of globnast before the single retry,
                    ' which picks up rows added to the table after the cache was filled.
                    _gobjGlobnNastDT = Nothing
                    _gobjGlobnNastDT = New DataTable
                    _MyFillDataTable(_gobjGlobnNastDT, "P", "select * from globnast ", 120)
                    bPonovi = True
                    GoTo Poisci
                End If
            End If

            'če ni najden ga dodamo..
dalje:
            ' Defaults for a new variable: N and L store "0" with LABELA "H" or "C", and S stores
            ' "" with "H". D sets neither field and returns the current date-time as text. For
            ' example, _VARGLOB_VRSTA("X","N") on a missing name stores and returns "0".
            RowGlobn = _gobjGlobnNastDT.NewRow
            RowGlobn("SPREMENLJIVKA") = _sIme.ToUpper
            RowGlobn("TIP") = sTipSpr
            If sTipSpr = "N" Then
                RowGlobn("VREDNOST") = CStr(0)
                RowGlobn("LABELA") = "H"
                vmVrednost = 0
            ElseIf sTipSpr = "S" Then
                RowGlobn("VREDNOST") = ""
                RowGlobn("LABELA") = "H"
                vmVrednost = ""
            ElseIf sTipSpr = "L" Then
                RowGlobn("VREDNOST") = CStr(0)
                RowGlobn("LABELA") = "C"
                vmVrednost = False
            ElseIf sTipSpr = "D" Then
                vmVrednost = Now
            End If
            RowGlobn("OPIS") = UCase(_sIme)
            RowGlobn("ZAPOREDJE") = 1

            If Not IsNothing(_sVrsta) Then
                RowGlobn("VRSTA") = _sVrsta
            End If
            'dodamo zapis
            If Not vVrednost Is Nothing Then
                RowGlobn("VREDNOST") = vVrednost
                vmVrednost = vVrednost
            End If

            ' The row joins the cache before the insert; the eight values follow globnast's column
            ' order, including fields never set here, such as color.
            _gobjGlobnNastDT.Rows.Add(RowGlobn)
            Using sSQLDatoteka As New HDABase("P", 120)
                sSQLDatoteka._sSQL = "insert into globnast values('" & _SQLNiz(RowGlobn("SPREMENLJIVKA")) & "','" & _SQLNiz(RowGlobn("tip")) & _
                                "','" & _SQLNiz(RowGlobn("vrednost")) & "','" & _SQLNiz(RowGlobn("opis")) & "','" & _SQLNiz(RowGlobn("labela")) & _
                                "','" & _SQLNiz(RowGlobn("vrsta")) & "','" & _SQLNiz(RowGlobn("color")) & "','" & _SQLNiz(RowGlobn("zaporedje")) & "')"
                sSQLDatoteka._ExecuteStoredProcedure()
            End Using

' This step is reached after finding and after creating. With a value and _default False, it
' writes the value into the cached row and updates globnast, so a new variable gets an insert
' followed by an update with the same value.
posodobi:
            If _sVrsta Is Nothing Then
                'ugotovili smo da že obstaja deklarirana globna spremenljivka
                If Not vVrednost Is Nothing And _default = False Then
                    'posodobimo vrednost glede na parameter _vrsta
                    vrsticeGN = _gobjGlobnNastDT.Select("SPREMENLJIVKA='" & _sIme.ToUpper & "'")
                    If vrsticeGN.Length > 0 Then
                        vrsticeGN(0)("vrednost") = vVrednost
                        Using sSQLDatoteka As New HDABase("P", 120)
                            ' The provider decides the upper-casing function in the WHERE clause:
                            ' UPPER for "SQL" and UCASE for any other provider.
                            If _gsProvider = "SQL" Then
                                sSQLDatoteka._sSQL = "update  globnast set vrednost='" & _SQLNiz(vVrednost) & "' where upper(SPREMENLJIVKA)='" & _SQLNiz(_sIme.ToUpper) & "'"
                            Else
                                sSQLDatoteka._sSQL = "update  globnast set vrednost='" & _SQLNiz(vVrednost) & "' where ucase(SPREMENLJIVKA)='" & _SQLNiz(_sIme.ToUpper) & "'"
                            End If

                            sSQLDatoteka._ExecuteStoredProcedure()
                        End Using
                    End If
                End If
            Else
                'ugotovili smo da že obstaja deklarirana globna spremenljivka
                If Not vVrednost Is Nothing And _default = False Then
                    'posodobimo vrednost glede na parameter _vrsta
                    vrsticeGN = _gobjGlobnNastDT.Select("SPREMENLJIVKA='" & _sIme.ToUpper & "' AND VRSTA='" & _sVrsta & "'")
                    If vrsticeGN.Length > 0 Then
                        vrsticeGN(0)("vrednost") = vVrednost
                        Using sSQLDatoteka As New HDABase("P", 120)
                            If _gsProvider = "SQL" Then
                                sSQLDatoteka._sSQL = "update  globnast set vrednost='" & _SQLNiz(vVrednost) & "' where upper(SPREMENLJIVKA)='" & _SQLNiz(_sIme.ToUpper) & "' and VRSTA='" & _SQLNiz(_sVrsta) & "'"
                            Else
                                sSQLDatoteka._sSQL = "update  globnast set vrednost='" & _SQLNiz(vVrednost) & "' where ucase(SPREMENLJIVKA)='" & _SQLNiz(_sIme.ToUpper) & "' and VRSTA='" & _SQLNiz(_sVrsta) & "'"
                            End If
                            sSQLDatoteka._ExecuteStoredProcedure()
                        End Using
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure is logged through _HisLog and then rethrown as a new Exception that
            ' carries the original message and the original's inner exception.
            _HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        End Try
        Return vmVrednost
    End Function


    ''' <summary>
    ''' Converts the text to Date by implicit conversion and returns day.month.year with two-digit
    ''' day and month and the last two digits of the year; for example, day 5 and month 3 give
    ''' "05.03." followed by the year's last two digits. Text that does not convert throws.
    ''' </summary>
    Public Function _PretvoriStringVSlovenskiDatum(_sDatum As String)
        Dim _dDatum As Date = _sDatum
        Return (DatePart(DateInterval.Day, _dDatum)).ToString.PadLeft(2, "0") + "." + (DatePart(DateInterval.Month, _dDatum)).ToString.PadLeft(2, "0") + "." + (DatePart(DateInterval.Year, _dDatum)).ToString.Substring(2, 2)
    End Function

    Public Function _KontroleDDV08(xf As System.Windows.Forms.Form) As Boolean
        ' MES_ZAVEZANEC is compared as the number of months the form's range should span: with 3,
        ' months 4 to 6 pass because 6-4 equals 3-1, while 4 to 5 only shows a warning and
        ' processing continues. A value of 0 skips the check.
        Dim ZacMesec As Integer = _PreberiProginf("MES_ZAVEZANEC")
        Dim nLeto As Integer = _VAR("Leto", xf, Nothing)
        Dim ZacMesecMsk08 As Integer = _VAR("ZacMesec", xf, Nothing)
        Dim KonMesecMsk08 As Integer = _VAR("KonMesec", xf, Nothing)
        If Not ZacMesec = 0 Then
            If Not KonMesecMsk08 - ZacMesecMsk08 = ZacMesec - 1 Then
                _MojMsg("Mesečni interval se ne ujema s podatki v Šifranti - Uporabnik!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            End If
        End If
        '--- Ali je prisoten UVOZ
        Dim DDVobd_sp As String = _IsciPodatek("NastNaziva", "ImeSpr='DDVuvoz'", "VrednostSpr", "")
        Dim z As Double = 0, w As Double = 0, L As Double = 0, o As Double = 0, p As Double = 0, Oprosti As Double = 0
        If UCase(DDVobd_sp) = "UVOZNA" Then
            'Indikativni davek od uvoza
            Dim ss As String = "Leto=" & nLeto & " AND DavcnoObd >= " & ZacMesecMsk08 & " AND DavcnoObd <= " & KonMesecMsk08
            z = _Izvedi_SQL("SELECT (SUM(OsnN)+SUM(OsnV)) As Vsota FROM Uvoz " _
                                        & "WHERE (IsNull(info) OR Not(Info='X')) AND " & ss)
            w = _Izvedi_SQL("SELECT SUM(UvozN) As Vsota FROM Uvoz " _
                                            & "WHERE (IsNull(Info) OR Not(Info='X')) AND " & ss)
            L = _Izvedi_SQL("SELECT SUM(UvozV) As Vsota FROM Uvoz " _
                    & "WHERE (IsNull(Info) OR Not(Info='X')) AND " & ss)
            o = _Izvedi_SQL("SELECT (sum(OsnN) + sum(OsnV) + sum(Oprosti)) As vsota from Uvoz WHERE Info='O' AND " & ss)
            p = _Izvedi_SQL("SELECT (sum(OsnN) + sum(OsnV) + sum(Oprosti)) As vsota from Uvoz WHERE Info='NE' AND " & ss)
            Oprosti = _Izvedi_SQL("SELECT SUM(Oprosti) As Vsota FROM Uvoz " _
                     & "WHERE (IsNull(Info) OR Not(Info='X')) AND " & ss)
        End If

        ' Controls.Find with True searches nested containers for every control named "HiText";
        ' position i in the result is used as ZAPST for the field's query definition, and only
        ' positions 6 to 24 are filled. Each of those needs a P_DDVIZP row with TIP 'P_Hitext', or
        ' Rows(0) throws.
        Dim ctrlList As Control() = xf.Controls.Find("HiText", True)
        Dim dtiz As New DataTable
        If ctrlList.GetLength(0) > 0 Then
            Dim i As Integer
            For i = 0 To ctrlList.Length - 1
                Dim sd As HiText = ctrlList(i)
                If i > 5 And i < 25 Then
                    sd._Vsebina = 0
                    sd = ctrlList(i)
                    Using HDA As New HDABase("D", 120)
                        HDA._sSQL = "SELECT * FROM P_DDVIZP WHERE TIP='P_Hitext' AND ZAPST=" & i
                        dtiz = New DataTable
                        HDA._FillDataTable(dtiz)
                    End Using

                    Dim row_Dtlp As DataRow = dtiz.Rows(0)
                    Dim vsota As Double
                    Using HDAP As New HDABase("P", 120)
                        ' The query is built from the definition: c_select and C_where are joined
                        ' with "WHERE 1=1 AND", and period conditions are appended; the select
                        ' must return a column named vsota.
                        HDAP._sSQL = row_Dtlp("c_select") & " WHERE 1=1 AND " & row_Dtlp("C_where")
                        ' InStr returns a position, so any select text containing "Izhod" is
                        ' filtered by year and DavcnoObd alone.
                        If InStr(row_Dtlp("c_select"), "Izhod") Then
                            HDAP._sSQL = HDAP._sSQL & " AND LETO=" & nLeto & "  And Davcnoobd >= " & ZacMesecMsk08 & " And Davcnoobd <= " & KonMesecMsk08
                        Else
                            Select Case UCase(row_Dtlp("DataField"))
                                ' These fields count only self-assessed rows, filtered by
                                ' DavcnoLetoOB and DavcnoObdOB; a NULL DavcnoObdOB counts as 0 and
                                ' so falls outside any range that starts at month 1.
                                Case "OBRPBS", "OBRDDVUVZ", "EUN", "EUV", "PRIDOBBLGEU"
                                    HDAP._sSQL = HDAP._sSQL & " AND Samoobdavcitev=1 AND Leto= " & nLeto & " AND DavcnoLetoOB=" & nLeto & " AND  " _
                                           & "(isnull(DavcnoObdOB,0) >= " & ZacMesecMsk08 & " AND isnull(DavcnoObdOB,0) <= " & KonMesecMsk08 & ")"
                                ' These fields take regular rows by DavcnoObd together with
                                ' self-assessed rows by their own period, both within the same
                                ' year.
                                Case "NABBLGSTRUVZ", "NEPREMICNINE", "OS"
                                    HDAP._sSQL = HDAP._sSQL & " AND Leto= " & nLeto & " AND ((Samoobdavcitev=0 AND DavcnoObd >= " & ZacMesecMsk08 & " AND DavcnoObd <= " & KonMesecMsk08 & ") OR " _
                                        & "(Samoobdavcitev=1 AND DavcnoLetoOB=" & nLeto & " AND isnull(DavcnoObdOB,0)>=" & ZacMesecMsk08 & " AND isnull(DavcnoObdOB,0)<=" & KonMesecMsk08 & "))"
                                Case Else
                                    HDAP._sSQL = HDAP._sSQL & " AND Leto= " & nLeto & " AND (DavcnoObd >= " & ZacMesecMsk08 & " AND DavcnoObd <= " & KonMesecMsk08 & ")"
                            End Select

                        End If
                        HDAP._FillDataReader()
                        If HDAP._objDataReader.Read Then 'zapis že obstaja
                            If HDAP._objDataReader.HasRows Then
                                ' SUM over no matching rows gives an empty value, which is counted
                                ' as 0.
                                If HDAP._objDataReader("vsota").ToString = "" Then
                                    vsota = 0
                                Else
                                    vsota = HDAP._objDataReader("vsota")
                                End If
                            End If
                        End If
                    End Using

                    ' The import totals are added to their matching fields: ODB20 gets L, ODB85
                    ' gets w, NABBLGSTRUVZ gets z, OPROSCENENAB gets Oprosti, OS gets o and
                    ' NEPREMICNINE gets p; every other field gets vsota alone.
                    Select Case UCase(row_Dtlp("DataField"))
                        Case ("ODB20") : sd._Vsebina = vsota + L
                        Case ("ODB85") : sd._Vsebina = vsota + w
                        Case ("NABBLGSTRUVZ") : sd._Vsebina = vsota + z
                        Case ("OPROSCENENAB") : sd._Vsebina = vsota + Oprosti
                        Case ("OS") : sd._Vsebina = vsota + o
                        Case ("NEPREMICNINE") : sd._Vsebina = vsota + p
                        Case Else
                            sd._Vsebina = vsota
                    End Select
                End If
            Next
        End If

    End Function


End Module
