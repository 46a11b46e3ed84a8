' Computes the values of a report template chosen by Sifra into a per-user work table named
' IzpBilance plus _gsUporabnik, taking every filter value from the form through _VAR. Template
' lines with an account range get a debit or credit sum from the ledger table Knj over the chosen
' year-period range. Lines with a formula are then evaluated in repeated passes, and each pass
' reads the table again so that values written earlier in the run are visible. Formulas refer to
' other lines as A followed by the line number and to stored variables from VrednostiBil by name,
' and _ZamenjajOznako puts their values in before evaluation. Finally each non-zero value is
' divided by the form's factor and rounded into VrednostF.
Imports JPackage.Microsoft.VisualBasic
Imports BarcodeX
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Math
Imports JPackage.STROJI

Partial Module Knjigovodstvo
    ''' <summary>
    ''' The order of the stages matters. The work table must be rebuilt and every Obdelano flag set
    ''' before the sums are taken, and the sums must be written before the formula passes, which
    ''' only use lines whose Obdelano is 1. Any error found in a formula ends the method with a
    ''' message and leaves the work table partly computed.
    ''' </summary>
    Public Sub knj_IzracunKreiraneBilance(frm As Form)
        Dim sVklj As String
        Dim iSt As Integer
        Dim cVredn As Double
        Dim sFormula As String
        Dim sBoDod As String
        Dim aopBil As Integer
        Dim dtAOP As DataTable
        Dim dr As DataRow
        Dim ii As Integer
        Dim sSistem As String
        Dim dtBilanca As DataTable
        Dim dtVsota As DataTable
        Dim dtNeobdelani As DataTable

        Dim dStDecMest As Integer
        ' Number of decimals used when the factored values are rounded at the end.
        dStDecMest = _VAR("StDecMest", frm, Nothing)
        Dim ss As String
        Dim zObdobje As String
        Dim zObdobjeP As String
        Dim kObdobje As String
        Dim kObdobjeP As String

        Dim izpLeto As String
        Dim izpLetoP As String
        ' izpLeto selects which year's rows of VrednostiBil supply the named variables.
        izpLeto = _VAR("ZLeto", frm, Nothing)
        izpLetoP = _VAR("ZLetoP", frm, Nothing)

        ' Year and period are joined into one string, with the period padded to two digits, so
        ' period "3" becomes "03" after the year. A plain string comparison then orders periods
        ' within a year and across years of equal length. Apostrophes are doubled because the
        ' values go into SQL literals.
        zObdobje = Replace(Trim(_VAR("ZLeto", frm, Nothing)) & Right("0" & Trim(_VAR("ZObdobje", frm, Nothing)), 2), "'", "''")
        kObdobje = Replace(Trim(_VAR("KLeto", frm, Nothing)) & Right("0" & Trim(_VAR("KObdobje", frm, Nothing)), 2), "'", "''")
        zObdobjeP = Replace(Trim(_VAR("ZLetoP", frm, Nothing)) & Right("0" & Trim(_VAR("ZObdobjeP", frm, Nothing)), 2), "'", "''")
        kObdobjeP = Replace(Trim(_VAR("KLetoP", frm, Nothing)) & Right("0" & Trim(_VAR("KObdobjeP", frm, Nothing)), 2), "'", "''")

        Dim ozn As String
        Dim alfa As String
        Dim zan As String
        Dim kan As String

        ' The values obtained here are used as lower and upper bounds on A.Analitika. Doubling
        ' apostrophes keeps them valid inside the SQL literals below.
        zan = Replace(_VAR("A.Analitika>='<<ZAnalitika>>'", frm, Nothing), "'", "''")
        kan = Replace(_VAR("A.Analitika<='<<KAnalitika>>'", frm, Nothing), "'", "''")

        Dim AnalitZaloga As String
        Dim KontoZaloga As String

        AnalitZaloga = Trim(_VAR("AnalitZaloga", frm, Nothing))
        KontoZaloga = Trim(_VAR("KontoZaloga", frm, Nothing))


        ' The ledger side builds the same year-plus-two-digit-period string from A.Leto and
        ' A.Obdobje so it can be compared with zObdobje and kObdobje. Each analytics bound is
        ' added only when it is not empty.
        sVklj = " WHERE ltrim(STR(A.Leto)) + Right('0' + ltrim(STR(A.Obdobje)),2)>='" & zObdobje _
                                & "' AND ltrim(STR(A.Leto)) + Right('0' + ltrim(STR(A.Obdobje)),2)<='" _
                                & kObdobje & "'" _
                                & IIf(zan <> "", " AND A.Analitika>='" & zan & "' ", "") _
                                & IIf(kan <> "", " AND A.Analitika<='" & kan & "' ", "")
        ' Optional DUR bounds narrow the ledger rows further. Each bound is added only when _VAR
        ' returns a non-empty value.
        If _VAR("DUR>=<<DUR>>", frm, Nothing) <> "" Then
            sVklj += " AND A.DUR>='" + Replace(_VAR("DUR>=<<DUR>>", frm, Nothing), "'", "''") + "'"
        End If
        If _VAR("DUR<=<<DUR>>", frm, Nothing) <> "" Then
            sVklj += " AND A.DUR<='" + Replace(_VAR("DUR<=<<DUR>>", frm, Nothing), "'", "''") + "'"
        End If

        Dim sVkljP As String = " WHERE ltrim(STR(A.Leto)) + Right('0' + ltrim(STR(A.Obdobje)),2)>='" & zObdobjeP _
                                & "' AND ltrim(STR(A.Leto)) + Right('0' + ltrim(STR(A.Obdobje)),2)<='" _
                                & kObdobjeP & "'" _
                                & IIf(zan <> "", " AND A.Analitika>='" & zan & "' ", "") _
                                & IIf(kan <> "", " AND A.Analitika<='" & kan & "' ", "")


        ' Name of the ledger table used in every sum query below, aliased as A.
        ozn = "Knj"

        Using dba As New HDABase("P", 120)
            ' Any earlier work table of this user is dropped so that the SELECT INTO below can
            ' create it again.
            If dba._JeTabela("IzpBilance" & _gsUporabnik, "P") Then
                With dba
                    ._sSQL = "DROP TABLE IzpBilance" & _gsUporabnik
                    ._ExecuteStoredProcedure()
                End With
            End If

            With dba

                ' The 10000000000.00 constants give the value columns a decimal type wide enough
                ' for the sums when SELECT INTO creates the table. The next statement sets them to
                ' zero. AOPizp starts as four spaces and Obdelano as 0.
                ._sSQL = "SELECT Sifra, Skupina, Besedilo, OdKonto, DoKonto, AOP, '    ' As AOPizp, Formula, Sistem, 10000000000.00 AS Vrednost, " _
                        & " 10000000000.00 AS VrednostF, 10000000000.00 As VrednostI, 10000000000.00 As VrednostIF, " _
                        & "10000000000.00 As VrednostP, 10000000000.00 As VrednostPF, 0 as Obdelano INTO IzpBilance" _
                        & _gsUporabnik & " FROM KreirajBil WHERE Sifra=" & CInt(_VAR("Sifra=<<Sifra>>", frm, Nothing)) _
                        & " ORDER BY AOP"
                ._ExecuteStoredProcedure()

                ' Zeroing every value column means that a line that is never computed reports 0.
                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Vrednost=0, VrednostI=0, VrednostP=0" _
                        & " , VrednostF=0, VrednostIF=0, VrednostPF=0"
                ._ExecuteStoredProcedure()

                ' Obdelano -1 marks lines that still need a value: those with an account range or
                ' a formula. The next statement sets lines with '-' as OdKonto and no formula to
                ' 1, so they count as done with value 0 and formulas may reference them.
                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Obdelano=-1" _
                        & " WHERE rtrim(lTrim(OdKonto))<>'-' Or Not IsNull(formula,'')=''"
                ._ExecuteStoredProcedure()

                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Obdelano=1" _
                        & " WHERE rtrim(lTrim(OdKonto))='-' AND IsNull(formula,'')=''"
                ._ExecuteStoredProcedure()

                ' Only lines with both bounds set are summed here. A line with just OdKonto set
                ' stays at -1 and must be covered by a formula; otherwise the formula pass stops
                ' with the missing-formula message.
                ._sSQL = "SELECT * FROM IzpBilance" & _gsUporabnik & " WHERE rtrim(lTrim(OdKonto))<>'-'" _
                        & " AND rtrim(lTrim(DoKonto))<>'-'"
                dtBilanca = New DataTable
                ._FillDataTable(dtBilanca)
            End With
        End Using

        With dtBilanca
            If .Rows.Count > 0 Then
                For Each dr1 As DataRow In .Rows
                    dtVsota = Nothing
                    dtVsota = New DataTable


                    If JeNul(dr1("VREDNOST"), 0) = 0 Then

                        ' Adds the inclusive account range of the line; account numbers are
                        ' compared as strings.
                        sBoDod = sVklj & " AND A.Konto>='" & Replace(dr1("OdKonto"), "'", "''") & "' AND A.Konto<='" & Replace(dr1("DoKonto"), "'", "''") & "'"
                        ' An S in Sistem excludes ledger rows with Obdobje 0.
                        If InStr(dr1!Sistem, "S") <> 0 Then
                            sBoDod &= " AND A.Obdobje<>0 "
                        End If
                        ' B takes the debit side: debit minus credit, or debit alone when X is
                        ' also present. D does the same for the credit side, and B wins when both
                        ' letters are present. Without either letter, the sign follows the first
                        ' digit of OdKonto.
                        If InStr(dr1!Sistem, "B") <> 0 Then
                            If InStr(dr1!Sistem, "X") <> 0 Then
                                Using dba As New HDABase("P", 120)
                                    With dba
                                        ._sSQL = "SELECT Round(SUM(A.Breme),2) As Vsota FROM " & ozn & " A " & sBoDod
                                        ._FillDataTable(dtVsota)
                                    End With
                                End Using
                            Else
                                Using dba As New HDABase("P", 120)
                                    With dba

                                        ._sSQL = "SELECT Round(SUM(A.Breme)-SUM(A.Dobro),2) As Vsota " _
                                                & "FROM " & ozn & " A " & sBoDod
                                        ._FillDataTable(dtVsota)
                                    End With
                                End Using
                            End If
                        ElseIf InStr(dr1!Sistem, "D") <> 0 Then
                            If InStr(dr1!Sistem, "X") <> 0 Then
                                Using dba As New HDABase("P", 120)
                                    With dba
                                        ._sSQL = "SELECT Round(SUM(A.Dobro),2) As Vsota FROM " & ozn & " A " & sBoDod
                                        ._FillDataTable(dtVsota)
                                    End With
                                End Using
                            Else
                                Using dba As New HDABase("P", 120)
                                    With dba

                                        ._sSQL = "SELECT Round(SUM(A.Dobro)-SUM(A.Breme),2) As Vsota FROM " _
                                                & ozn & " A " & sBoDod
                                        ._FillDataTable(dtVsota)
                                    End With
                                End Using
                            End If
                        Else
                            ' First digits 0, 1, 3, 4 and 6 give debit minus credit, 2 and 8 give
                            ' credit minus debit, and 9 gives the absolute balance. Any other
                            ' first digit runs no query, so dtVsota stays empty and the line gets
                            ' 0.
                            Select Case Left(dr1("OdKonto"), 1)
                                Case "0", "1", "3", "4", "6"
                                    Using dba As New HDABase("P", 120)
                                        With dba
                                            ._sSQL = "SELECT Round(SUM(A.Breme)-SUM(A.Dobro),2) As Vsota FROM " & ozn & " A " & sBoDod
                                            ._FillDataTable(dtVsota)
                                        End With
                                    End Using
                                Case "2", "8"
                                    Using dba As New HDABase("P", 120)
                                        With dba
                                            ._sSQL = "SELECT Round(SUM(A.Dobro)-SUM(A.Breme),2) As Vsota FROM " & ozn & " A " & sBoDod
                                            ._FillDataTable(dtVsota)
                                        End With
                                    End Using
                                Case "9"
                                    Using dba As New HDABase("P", 120)
                                        With dba
                                            ._sSQL = "SELECT Abs(Round(SUM(A.Breme)-SUM(A.Dobro),2)) As Vsota FROM " & ozn & " A " & sBoDod
                                            ._FillDataTable(dtVsota)
                                        End With
                                    End Using
                                ' Accounts starting 70 to 75 use the absolute balance; every other
                                ' 7x prefix uses credit minus debit.
                                Case "7"
                                    Select Case Left(dr1("OdKonto"), 2)
                                        Case "70", "71", "72", "73", "74", "75"
                                            Using dba As New HDABase("P", 120)
                                                With dba
                                                    ._sSQL = "SELECT Abs(Round(SUM(A.Breme)-SUM(A.Dobro),2)) As Vsota" _
                                                            & " FROM " & ozn & " A " & sBoDod
                                                    ._FillDataTable(dtVsota)
                                                End With
                                            End Using
                                        Case Else
                                            Using dba As New HDABase("P", 120)
                                                With dba
                                                    ._sSQL = "SELECT Round(SUM(A.Dobro)-SUM(A.Breme),2) As Vsota" _
                                                            & " FROM " & ozn & " A " & sBoDod
                                                    ._FillDataTable(dtVsota)
                                                End With
                                            End Using
                                    End Select

                            End Select
                        End If
                        ' The single Vsota cell becomes the line value, or 0 when no query ran.
                        ' Example: debits of 500 and credits of 120.25 on a range starting with 0
                        ' give 379.75.
                        dr1("Vrednost") = If(dtVsota.Rows.Count > 0, JeNul(dtVsota.Rows(0).Item("Vsota"), 0), 0)
                        cVredn = dr1("Vrednost")
                        Using dba As New HDABase("P", 120)
                            With dba
                                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Vrednost=" & Replace(dr1("Vrednost"), ",", ".") & ", " _
                                        & "Obdelano=1 WHERE AOP=" & dr1.Item("AOP")
                                ._ExecuteStoredProcedure()
                            End With
                        End Using
                        sSistem = dr1!Sistem
                        With dr1
                            ' A Sistem containing an uppercase A followed by three digits names
                            ' another line, and a negative value is moved there as a positive
                            ' amount. Example: Sistem "BA045" with -120.5 writes 120.5 to AOP 45
                            ' and marks that line done, so a formula on it is not evaluated. The
                            ' length test requires three characters after the A.
                            If InStr(sSistem, "A") <> 0 And Len(sSistem) >= InStr(sSistem, "A") + 3 And IsNumeric(Mid(sSistem, InStr(sSistem, "A") + 1, 3)) Then
                                If .Item("Vrednost") < 0 Then

                                    Using dba As New HDABase("P", 120)
                                        With dba
                                            ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Vrednost=" & Replace(-1 * dr1.Item("Vrednost"), ",", ".") & ", " _
                                                    & "Obdelano=1 WHERE AOP=" & CInt(Mid(sSistem, InStr(sSistem, "A") + 1, 3))
                                            ._ExecuteStoredProcedure()
                                        End With
                                    End Using
                                    ' Only the in-memory row is set to 0; the UPDATE above already
                                    ' stored this line's value in the work table.
                                    .Item("Vrednost") = 0
                                End If
                            End If
                        End With
                    End If
                Next
            End If
        End With
        dtBilanca = Nothing
        dtBilanca = New DataTable
        dtVsota = Nothing
        dtVsota = New DataTable

        dtNeobdelani = Nothing
        dtNeobdelani = New DataTable

        Dim dtVredn As New DataTable


        ' Named variables for this template and the report year, looked up by ImeSpr when a
        ' formula token contains V.
        Using dba As New HDABase("P", 120)
            With dba
                ._sSQL = "SELECT * FROM VrednostiBil WHERE Sifra=" _
                            & CInt(_VAR("Sifra=<<Sifra>>", frm, Nothing)) _
                            & " And Leto=" & CInt(izpLeto) & " ORDER BY ImeSpr"
                ._FillDataTable(dtVredn)
            End With
        End Using
        ' iter counts passes that ended with unfinished lines; more than 5 aborts, so at most six
        ' passes run.
        Dim iter As Integer = 0

        While True
            iSt = 0
            dtAOP = New DataTable

            dtNeobdelani = New DataTable
            Using dba As New HDABase("P", 120)
                With dba
                    ' Each pass reloads the lines still marked -1. Descending AOP order lets a
                    ' line that refers to higher-numbered lines find them already computed in the
                    ' same pass, because each reference is read fresh from the table.
                    ._sSQL = "SELECT * FROM IzpBilance" & _gsUporabnik & " WHERE Obdelano=-1 ORDER BY AOP DESC"
                    ._FillDataTable(dtNeobdelani)
                End With
            End Using

            For ii = 0 To dtNeobdelani.Rows.Count - 1
                dr = dtNeobdelani.Rows(ii)

                sFormula = dr.Item("Formula").ToString
                aopBil = dr.Item("AOP")
                ' A line arriving here without a formula has OdKonto set but DoKonto '-', so the
                ' summing loop never gave it a value.
                If sFormula = "" Then
                    _MojMsg("V vrstici z AOP = " & dr.Item("AOP") & " manjka formula ali pa interval za konte.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                    Exit Sub

                Else
                    If InStr(sFormula, "A" & Format(dr.Item("AOP"), "000")) <> 0 Then
                        _MojMsg("V vrstici z AOP = " & dr.Item("AOP") & " je napaka v formuli.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                        Exit Sub
                    Else
                        ' Brackets and the operators + - * / become spaces and runs of spaces are
                        ' collapsed, so Split yields one token per reference or number. Example:
                        ' "(A010+A020)*V1" gives the tokens A010, A020 and V1.
                        ss = Trim(Replace(Replace(Replace(Replace(Replace(Replace(sFormula, "(", " ") _
                                                                            , ")", " "), "+", " "), "-", " "), "*", " "), "/", " "))
                        Do While InStr(ss, "  ") <> 0
                            ss = Replace(ss, "  ", " ")
                        Loop
                        Dim FormArr As Object
                        FormArr = Split(ss, " ")
                        For ik As Integer = 0 To UBound(FormArr)
                            ' A token containing an A is treated as a line reference even if it
                            ' also contains a V. The digits left after removing the A pick the
                            ' line, so A010 and A10 address the same AOP.
                            If InStr(FormArr(ik), "A") <> 0 Then
                                dtAOP = New DataTable
                                Using dba As New HDABase("P", 120)
                                    With dba

                                        ._sSQL = "SELECT * FROM IzpBilance" & _gsUporabnik _
                                                & " WHERE AOP=" & CInt(Replace(FormArr(ik), "A", "")) _
                                                & " ORDER BY AOP"
                                        ._FillDataTable(dtAOP)
                                    End With
                                End Using
                                If dtAOP.Rows.Count = 0 Then
                                    _MojMsg("AOP " & Replace(FormArr(ik), "A", "") & " manjka.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                                    Exit Sub
                                Else
                                    ' If a referenced line is not yet done, the rest of this line
                                    ' is skipped and it stays at -1 for the next pass. References
                                    ' already put in are discarded, because sFormula is read again
                                    ' from the Formula column.
                                    If dtAOP.Rows(0).Item("Obdelano").ToString = "1" Then
                                        sFormula = _ZamenjajOznako(sFormula, FormArr(ik), dtAOP.Rows(0).Item("Vrednost"))


                                    Else
                                        GoTo NaslednjaVrstica
                                    End If
                                End If
                            ElseIf InStr(FormArr(ik), "V") <> 0 Then
                                Dim rowsArr As Array
                                ' A variable not found in VrednostiBil counts as 0. Tokens with
                                ' neither A nor V, such as numbers, stay in the formula unchanged.
                                rowsArr = dtVredn.[Select]("ImeSpr='" & FormArr(ik) & "'")
                                If rowsArr.Length = 0 Then
                                    sFormula = _ZamenjajOznako(sFormula, FormArr(ik), "0")
                                Else
                                    sFormula = _ZamenjajOznako(sFormula, FormArr(ik), rowsArr(0).Item("Vrednost"))

                                End If

                            End If


                        Next
                        Dim oIzracun As New JPackage.JClass
                        ' Decimal commas from values put into the formula become dots, and "--" is
                        ' collapsed to "-", before the JClass evaluator runs. Val reads the result
                        ' with a dot separator, and _Round keeps two decimals.
                        cVredn = _Round(Val(oIzracun.Evaluate((Replace(Replace(sFormula, ",", "."), "--", "-")))), 2).ToString

                        oIzracun = Nothing

                        Using dba As New HDABase("P", 120)
                            With dba
                                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET Vrednost=" & Replace(cVredn, ",", ".") _
                                       & ", Obdelano=1 WHERE AOP=" & aopBil
                                ._ExecuteStoredProcedure()
                            End With
                        End Using
                        ' Same negative-value move as in the summing loop, but Sistem is
                        ' uppercased first, so a lowercase a also counts here.
                        sSistem = UCase(dr("Sistem"))
                        If InStr(sSistem, "A") <> 0 And Len(sSistem) >= InStr(sSistem, "A") + 3 And IsNumeric(Mid(sSistem, InStr(sSistem, "A") + 1, 3)) Then
                            If cVredn < 0 Then
                                Using dba As New HDABase("P", 120)
                                    With dba

                                        ._sSQL = "UPDATE IzpBilance" & _gsUporabnik _
                                               & " SET Vrednost=" & Replace(-1 * cVredn, ",", ".") _
                                               & ", Obdelano=1 WHERE AOP=" & CInt(Mid(sSistem, InStr(sSistem, "A") + 1, 3))
                                        ._ExecuteStoredProcedure()

                                    End With

                                End Using
                                dr.Item("Vrednost") = 0
                            End If

                        End If

                    End If
                End If
NaslednjaVrstica:
            Next
            dtNeobdelani = New DataTable

            Using dba As New HDABase("P", 120)
                With dba
                    ' Anything not marked 1 counts as unfinished, including lines whose formula
                    ' waited on other lines during this pass.
                    ._sSQL = "SELECT * FROM IzpBilance" & _gsUporabnik & " WHERE NOT Obdelano=1 ORDER BY AOP DESC"
                    ._FillDataTable(dtNeobdelani)
                End With
            End Using

            If dtNeobdelani.Rows.Count > 0 Then
                iter += 1
                If iter > 5 Then
                    _MojMsg("Izracun se je zaciklal!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                    Exit Sub
                End If

            Else
                Exit While
            End If
        End While
        ' The message reports the number of passes run.
        _MojMsg("končano - iteracij " & Str(iter + 1), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")

        Dim dFaktor As Double = _VAR("Faktor", frm, Nothing)
        If dStDecMest = 0 Then
            alfa = "###,##0"
        Else
            alfa = "###,##0.00"
        End If

        'sedaj pa še računanje faktoriziranih vrednosti
        Using dba As New HDABase("P", 120)
            With dba
                ' For lines whose Sistem contains P, a zero value gives VrednostF 0.
                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET VrednostF=0 WHERE Vrednost=0" _
                        & " AND NOT sistem=REPLACE(sistem,'P','')"
                ._ExecuteStoredProcedure()
            End With
        End Using

        Using dba As New HDABase("P", 120)
            With dba
                ' AOPizp receives the AOP number of every line.
                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik & " SET AOPizp=AOP "
                ._ExecuteStoredProcedure()
            End With
        End Using

        Using dba As New HDABase("P", 120)
            With dba
                ' Each non-zero value is divided by Faktor and rounded to StDecMest decimals.
                ' Example: 1234567.89 with Faktor 1000 and 0 decimals gives 1235. Faktor must be
                ' non-zero, and its decimal comma is turned into a dot for SQL.
                ._sSQL = "UPDATE IzpBilance" & _gsUporabnik _
                        & " SET VrednostF=Round(Vrednost/" & Replace(dFaktor, ",", ".") _
                        & ", " & Str(dStDecMest) & ")" _
                        & "  WHERE NOT Vrednost=0 "
                ._ExecuteStoredProcedure()
            End With
        End Using


    End Sub

    ''' <summary>The formula with each whole reference (a line or variable name, not part of a longer name or number) replaced by the value.</summary>
    Private Function _ZamenjajOznako(ByVal sFormula As String, ByVal sOznaka As Object, ByVal vVrednost As Object) As String
        ' The lookarounds stop a reference from matching inside a longer token, so replacing A01
        ' leaves A010 intact. A dot or comma on either side also blocks a match inside a number.
        ' Regex.Escape makes the reference text literal.
        Return Regex.Replace(sFormula, "(?<![\w.,])" & Regex.Escape(CStr(sOznaka)) & "(?![\w.,])", CStr(vVrednost))
    End Function

End Module
