' Fills the description labels of HiText controls from lookup tables and builds SQL value and
' assignment fragments from HiText contents. It also provides numeric helpers (formula evaluation,
' rounding, truncation, code padding) and builds the main window's menu bar and toolbar from the
' menu table. The menu path starts in _NaloziMeni, which reads the filtered menu rows once. It
' hands each top-level row to _DodajMeni, which recurses through child rows of that same table.
' Feature switches throughout are read through AppVars._VARGLOB with the "L" argument.
Imports System.Data
Imports System.Data.SqlClient

Partial Module mDic
    ''' <summary>
    ''' Walks every control named "HiText" anywhere in the form's control tree and sets its
    ''' description label from the row in table _Sifrant whose key matches _Vsebina. Controls
    ''' without a _Sifrant or with empty content are left untouched. Each match is assigned to a
    ''' HiText variable, so every control with that name must be a HiText.
    ''' </summary>
    Sub _NapoliHitextOpise(ByVal _objFrm As Form)
        Dim aHitexti() As Control
        Dim uHiText As HiText
        Dim aOpisi As Array
        Dim sOpis As String
        Dim objTip As Type
        Dim i As Integer
        Dim j As Integer

        aHitexti = _objFrm.Controls.Find("HiText", True)

        For i = 0 To aHitexti.Length - 1
            uHiText = aHitexti(i)
            If uHiText._Sifrant = "" Then
                Continue For
            End If
            If uHiText._Vsebina.ToString = "" Then
                Continue For
            End If
            'vzame najprej opise če ima več sifrantov
            If InStr(1, uHiText._VrniOpis.ToUpper, "XNAPOLNI;") = 0 Then
                ' Reached only when _VrniOpis does not contain XNAPOLNI; in any case; a semicolon
                ' in _VrniOpis then means several description columns.
                If InStr(1, uHiText._VrniOpis.ToUpper, ";") <> 0 Then
                    ' With _VrniOpis "A;B" the query becomes "select A,B from <_Sifrant> where
                    ' <first part of _VrniPolje>='<content>'", with single quotes in the content
                    ' doubled.
                    aOpisi = uHiText._VrniOpis.Split(";")
                    ' Reset for each control so text from an earlier control does not carry over;
                    ' when no row is found the label is cleared.
                    sOpis = ""
                    ' naredi poizvedbo za sifrant uHiText._Sifrant
                    Using objPoveziDB As New HDABase("P", 120)
                        objPoveziDB._sSQL = "select " & Replace(uHiText._VrniOpis, ";", ",") & " from " & uHiText._Sifrant & " where " & Split(uHiText._VrniPolje, ";")(0) & "='" & Replace(uHiText._Vsebina, "'", "''") & "'"
                        objPoveziDB._FillDataReader()
                        If objPoveziDB._objDataReader.HasRows Then
                            objPoveziDB._objDataReader.Read()
                            For j = 0 To aOpisi.Length - 1
                                ' Each column value goes on its own line, so "A;B" with values x
                                ' and y gives x, a line break, then y.
                                If sOpis <> "" Then
                                    sOpis = sOpis & vbNewLine
                                End If
                                objTip = objPoveziDB._objDataReader.Item(aOpisi(j)).GetType
                                ' Type.Name of a DateTime value is "DateTime", the same text as
                                ' TypeCode.DateTime.ToString, so dates are shown as short dates
                                ' while all other values use ToString.
                                If objTip.Name.ToString = TypeCode.DateTime.ToString Then
                                    sOpis = sOpis & FormatDateTime(objPoveziDB._objDataReader.Item(aOpisi(j)).ToString, DateFormat.ShortDate)
                                Else
                                    sOpis = sOpis & objPoveziDB._objDataReader.Item(aOpisi(j)).ToString
                                End If
                            Next
                        End If
                    End Using
                    uHiText._ulblOpisSifre.Text = sOpis
                Else
                    'naredi poizvedbo le če ni enako kot vsebina - ker se poizvedba spotaknila o decimalno vejico
                    If uHiText._VrniPolje.ToUpper <> uHiText._VrniOpis.ToUpper Then
                        'naredi poizvedbo za sifrant uHiText._Sifrant
                        Using objPoveziDB As Object = New HDABase("P", 120)
                            ' Single description column: only the first field of _VrniPolje is
                            ' used as the key, and the label changes only when a row is found,
                            ' otherwise it keeps its previous text.
                            objPoveziDB._sSQL = "select " & uHiText._VrniOpis & " from " & uHiText._Sifrant & " where " & Split(uHiText._VrniPolje, ";")(0) & "='" & Replace(uHiText._Vsebina, "'", "''") & "'"
                            objPoveziDB._FillDataReader()
                            If objPoveziDB._objDataReader.Read() Then
                                uHiText._ulblOpisSifre.Text = objPoveziDB._objDataReader.Item(0).ToString
                            End If
                        End Using
                    End If
                End If
            Else
                ' XNAPOLNI; case: the content is copied to the label without any lookup.
                uHiText._ulblOpisSifre.Text = uHiText._Vsebina
            End If
        Next
    End Sub
    ''' <summary>
    ''' Evaluates a formula text with JPackage.JClass after turning every comma into a dot, so
    ''' "1,5*2" is passed as "1.5*2"; Val then reads the leading number of the result in dot
    ''' notation. On any exception a warning naming the formula is shown and 0 is returned, since
    ''' myResult keeps its default value.
    ''' </summary>
    Function _MyEval(ByVal _sFormula As String) As Decimal
        Dim myValue As JPackage.JClass = New JPackage.JClass
        Dim myResult As Decimal
        Try
            myResult = CType(Val(myValue.Evaluate(Replace(_sFormula, ",", "."))), Decimal)
        Catch ex As Exception
            _MojMsg("Nepravilna matematična " & _sFormula & " formula!", "Opozorilo", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
        Finally
            myValue = Nothing
        End Try
        Return myResult
    End Function
    ''' <summary>
    ''' Maps a type name, compared with TypeCode names such as "String", to a SQL literal for an
    ''' empty value: an empty quoted string for String, null for DateTime, and 0 for Boolean and
    ''' every other name.
    ''' </summary>
    Function _INSERTVrniDefaultVrednost(ByVal _sTypeName As String) As String
        If _sTypeName = TypeCode.String.ToString Then
            Return "''"
        ElseIf _sTypeName = TypeCode.DateTime.ToString Then
            Return " null "
        ElseIf _sTypeName = TypeCode.Boolean.ToString Then
            Return " 0 "
        Else
            Return " 0 "
        End If
    End Function
    ''' <summary>
    ''' Turns a HiText's content into a SQL value literal. The order of tests matters: a
    ''' left-aligned control that is neither date nor time is quoted as text even if it is a check
    ''' box. Dates and times are quoted as they are, or become null when empty. Check boxes give
    ''' true or false, and everything else is formatted as a number.
    ''' </summary>
    Function _INSERTVrniHiTextVrednost(ByRef _objHitext As HiText) As String
        Dim sVsebina As String = ""
        Dim oVsebina As String

        oVsebina = _objHitext._Vsebina
        If _objHitext._Poravnava = HiText.Poravnave.Left And _objHitext._JeDatum = False And _objHitext._JeUra = False Then
            sVsebina = sVsebina & "'" & _VrniSQLNiz(oVsebina.ToString) & "'"
        ElseIf (_objHitext._JeDatum Or _objHitext._JeUra) Then
            If oVsebina.ToString = "" Then
                sVsebina = sVsebina & " null "
            Else
                sVsebina = sVsebina & "'" & oVsebina.ToString & "'"
            End If
        ElseIf _objHitext._CheckBox Then
            ' CBool throws when the content cannot be read as a Boolean, for example when it is
            ' empty.
            If CBool(oVsebina) Then
                sVsebina = sVsebina & " true "
            Else
                sVsebina = sVsebina & " false "
            End If
        Else
            ' Empty numeric content is replaced with 0 on the control itself, so this call also
            ' changes what the form shows.
            If _objHitext._Vsebina.ToString = "" Then
                _objHitext._Vsebina = 0
            End If
            ' Formats with _SteviloDecimalk decimals, a leading zero and no digit grouping, then
            ' swaps a decimal comma for a dot. Under a decimal-comma culture, 1234,5 with two
            ' decimals gives "1234,50" and then 1234.50.
            sVsebina = sVsebina & Replace(FormatNumber(_objHitext._Vsebina, _objHitext._SteviloDecimalk, TriState.True, TriState.UseDefault, TriState.False), ",", ".")
        End If
        Return sVsebina
    End Function
    'dodano 16.3.2006
    Function _SestaviSqlUpdate(ByVal _objHitext As HiText, ByVal _objHitextKey As HiText) As String
        ' Builds one "field=value" assignment for an UPDATE from a HiText. Only controls whose
        ' Name is HITEXT in any case are handled. The field equal to the key control's _sDataField
        ' is skipped, so the key column is never assigned. In both skipped cases an empty string
        ' is returned.
        Dim sInsert As String = ""
        Dim dDate As Date
        Dim aPosebnosti As Array

        If UCase(_objHitext.Name) = "HITEXT" Then
            aPosebnosti = Split(_objHitext._sDataField, ";")
            If _objHitext._sDataField <> _objHitextKey._sDataField Then
                ' A visible attached check box takes precedence over every other kind: checked
                ' gives 1 for the SQL provider and TRUE otherwise, and unchecked gives 0 for every
                ' provider.
                If _objHitext._uConCheckBox.Visible Then
                    If _objHitext._uConCheckBox.Checked Then
                        If AppVars._gsProvider = "SQL" Then
                            sInsert = _objHitext._sDataField & "= 1"
                        Else
                            sInsert = _objHitext._sDataField & "= TRUE"
                        End If
                    Else
                        sInsert = _objHitext._sDataField & "= 0"
                    End If
                    'Date
                ElseIf _objHitext._JeDatum Then
                    If _objHitext._Vsebina.ToString = "" Then
                        sInsert = _objHitext._sDataField & "= null"
                    Else
                        ' Non-empty content is converted to Date implicitly, so it must hold a
                        ' valid date; the literal itself comes from _PretvoriV_SQLDatum.
                        dDate = _objHitext._Vsebina
                        sInsert = _objHitext._sDataField & "=" & _PretvoriV_SQLDatum(dDate, False) & ""
                    End If
                    'Time
                ElseIf _objHitext._JeUra Then
                    If _objHitext._Vsebina.ToString = "" Then
                        sInsert = _objHitext._sDataField & "= null"
                    Else
                        ' Times are stored as quoted short-time text of the current culture, such
                        ' as '14:30' under a 24-hour culture.
                        sInsert = _objHitext._sDataField & "='" & FormatDateTime(CType(_objHitext._Vsebina, Date), DateFormat.ShortTime) & "'"
                    End If
                ElseIf _objHitext._Poravnava = HiText.Poravnave.Right Then
                    ' Right alignment marks a numeric field: empty content gives 0, otherwise the
                    ' number is formatted as in _INSERTVrniHiTextVrednost, with a dot as decimal
                    ' separator.
                    If _objHitext._Vsebina.ToString = "" Then
                        sInsert = _objHitext._sDataField & "= 0"
                    Else
                        sInsert = _objHitext._sDataField & "=" & Replace(FormatNumber(_objHitext._Vsebina, _objHitext._SteviloDecimalk, TriState.True, TriState.UseDefault, TriState.False), ",", ".")
                    End If
                Else
                    ' All remaining controls are treated as text, escaped with _VrniSQLNiz and
                    ' placed inside quotes.
                    sInsert = _objHitext._sDataField & "='" & _VrniSQLNiz(_objHitext._Vsebina.ToString) & "'"
                End If
            End If

        End If
        Return sInsert
    End Function
    ''' <summary>
    ''' Rounds half away from zero in Decimal arithmetic, so 2.125 to two places gives 2.13 and
    ''' -2.125 gives -2.13, where banker's rounding would give 2.12.
    ''' </summary>
    Public Function _Round(ByVal _nStevilo As Decimal, ByVal _nDecMest As Integer) As Decimal
        Return System.Math.Round(_nStevilo, _nDecMest, MidpointRounding.AwayFromZero)
    End Function
    'dodano 31.8.2007
    Public Function _myRound(ByVal _nStevilo As Decimal, ByVal _nDecMest As Integer) As Decimal
        ' Rounds half away from zero by hand. The absolute value is scaled by 10^_nDecMest, 0.5 is
        ' added, the result is truncated with _CeliDel, and then the sign and scale are restored.
        ' For -2.125 and two places: 212.5 + 0.5 = 213, times -1 and divided by 100 gives -2.13.
        ' Scaling happens in Double, so values Double cannot hold exactly may fall on either side
        ' of the midpoint.
        Dim nEnas As Integer
        If _nStevilo < 0 Then
            nEnas = -1
            _nStevilo = _nStevilo * -1
        Else
            nEnas = 1
        End If

        If IsDBNull(_nStevilo) = True Then
            _myRound = 0.0
            Exit Function
        Else
            _myRound = _CeliDel(CType(_nStevilo, Double) * (10 ^ _nDecMest) + 0.5) * nEnas / (10 ^ _nDecMest)
        End If
    End Function
    'dodano 14.1.2006 ta funkcija bi nadomestila clib
    'ki 31.05.2004 zaradi globra in ne wina - napihne stevilko v novo
    Public Function _CeliDel(ByVal kaj As Double) As Decimal

        ' Returns the integer part of a Double, truncated toward zero, by reading the digits of
        ' its text form. The sign is removed first and reapplied at the end, so -12.7 gives -12.
        Dim stevilka As String
        Dim I As Integer
        Dim decimalk As Integer
        Dim nastevilka As Decimal
        Dim decimalv As String
        Dim sEnas As Integer
        If kaj < 0 Then
            sEnas = -1
            kaj = kaj * -1
        Else
            sEnas = 1
        End If

        stevilka = kaj

        nastevilka = 0
        ' Finds the current culture's decimal separator by formatting 1.11 and taking its second
        ' character; the number's text above uses the same culture.
        decimalv = Mid(FormatNumber(1.11, 2), 2, 1)
        ' Digits before the separator are counted, and without a separator the whole text is the
        ' integer part. For 12.7 the text "12.7" gives decimalk 2, and the loop adds 1*10 and 2*1
        ' for 12.
        If InStr(stevilka, decimalv) Then
            decimalk = InStr(stevilka, decimalv) - 1
        Else
            decimalk = Len(stevilka)
        End If
        For I = 1 To decimalk
            nastevilka = nastevilka + CInt(Mid(stevilka, I, 1)) * (10 ^ (decimalk - I))
        Next
        _CeliDel = nastevilka * sEnas
    End Function

    ''' <summary>
    ''' Tells whether the row's table has a column of that name. Reading a missing column throws and
    ''' yields False, while an existing column yields True even when its value is DBNull.
    ''' </summary>
    Function _jePoljeDROW(ByVal _sPolje As String, ByVal _objDRow As DataRow) As Boolean
        Dim ok As Boolean = True
        Dim lej As String
        Try
            lej = _objDRow(_sPolje).ToString
        Catch ex As Exception
            ok = False
        End Try
        Return ok
    End Function
    ''' <summary>
    ''' Right-aligns a purely numeric code by padding it with spaces to _nDolzina characters, so
    ''' "42" with length 5 becomes "   42". Text that is not numeric, starts with 0, contains a
    ''' minus or a dot, or has a space after the first position is returned unchanged. So is text
    ''' already at least that long.
    ''' </summary>
    Function _JeCifraSifra(ByVal _sNiz As String, ByVal _nDolzina As Integer) As String
        If IsNumeric(_sNiz) And Mid(_sNiz, 1, 1) <> "0" And InStr(_sNiz, "-") = 0 And InStr(_sNiz, ".") = 0 And InStr(_sNiz, " ") <= 1 Then
            _sNiz = _sNiz.PadLeft(_nDolzina)
        End If
        Return _sNiz
    End Function
    'dodano 16.12.2011 ... če je tako da nadrejene sorgajo ipd...
    Public Sub _DodajMeni(ByVal _objMeniTSMI As ToolStripMenuItem, ByVal _aPodmeniDR() As DataRow, ByVal _sAplikacija As String, ByVal _sNadrejenaOz As String, ByVal _objMenuDT As DataTable)
        ' Adds menu items for the rows in _aPodmeniDR under _objMeniTSMI. A row is shown when its
        ' globnast switch, if set, is on and none of the per-name rules below turns it off. Rows
        ' marked podmenu recurse into the rows whose nadrejeni equals their IME, searched across
        ' the whole _objMenuDT, so the menu rows must not form a cycle through nadrejeni.
        Dim objDRow As DataRow
        Dim objNewMenu As ToolStripMenuItem
        Dim objMenuDT As New DataTable
        Dim lRezultat As Boolean
        Dim i As Integer
        Dim aDRow() As DataRow

        For i = 0 To UBound(_aPodmeniDR)
            objDRow = _aPodmeniDR(i)
            lRezultat = True
            If objDRow("globnast").ToString <> "" Then
                lRezultat = AppVars._VARGLOB(objDRow("globnast"), "L", Nothing, False)
            End If
            ' The per-name rules run in sequence on lRezultat, so a later rule overrides an
            ' earlier one; IME is compared without regard to case.
            If JeNul(objDRow("IME"), "").ToString.ToUpper = "BLAGO" Then
                If AppVars._VARGLOB("SITUACIJE", "L", Nothing, False) Then
                    lRezultat = False
                End If
                If AppVars._VARGLOB("NAZIV_B4000", "L", Nothing, False) Then
                    lRezultat = False
                End If
                If AppVars._VARGLOB("BLAGOENOSTAVNO", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If

            If JeNul(objDRow("IME"), "").ToString.ToUpper = "BLAGO_4000" Then
                If AppVars._VARGLOB("SITUACIJE", "L", Nothing, False) Then
                    lRezultat = False
                End If
                If AppVars._VARGLOB("BLAGOENOSTAVNO", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If

            If JeNul(objDRow("IME"), "").ToString.ToUpper = "NALOG" Then
                If AppVars._VARGLOB("AVTOPREVOZNIK", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If

            If JeNul(objDRow("IME"), "").ToString.ToUpper = "NAROCANJE" Then
                If AppVars._VARGLOB("AVTOSERVIS", "L", Nothing, False) Or AppVars._VARGLOB("SERVIS", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If

            ' This rule can only switch an item on: with ETNIKA set, the item is shown even if its
            ' globnast switch was off.
            If JeNul(objDRow("IME"), "").ToString.ToUpper = "P_ODPINTPRENOSIOPT" Then
                If AppVars._VARGLOB("ETNIKA", "L", Nothing, False) Then
                    lRezultat = True
                End If
            End If

            If JeNul(objDRow("IME"), "").ToString.ToUpper = "NALOG" Then
                If AppVars._VARGLOB("SERVIS_APAR", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If


            If JeNul(objDRow("IME"), "").ToString.ToUpper = "NALOG" Then
                If AppVars._VARGLOB("AVTOSERVIS", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If

            If JeNul(objDRow("IME"), "").ToString.ToUpper = "NRACUN" Then
                If AppVars._VARGLOB("AVTOPREVOZNIK", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If


            ' And binds tighter than Or, so the test reads: PREJEMEK, or P_PREJEMEK, or SEPERAT1
            ' under BLAGAJNA at position 3.
            If JeNul(objDRow("IME"), "").ToString.ToUpper = "PREJEMEK" _
                    Or JeNul(objDRow("IME"), "").ToString.ToUpper = "P_PREJEMEK" _
                    Or JeNul(objDRow("IME"), "").ToString.ToUpper = "SEPERAT1" And JeNul(objDRow("NADREJENI"), "").ToString.ToUpper = "BLAGAJNA" And JeNul(objDRow("ZAPOREDJE"), "").ToString.ToUpper = "3" Then
                If AppVars._VARGLOB("BLGNET", "L", Nothing, False) Then
                    lRezultat = False
                End If
            End If


            If lRezultat Then
                Dim sBesedilo As String
                sBesedilo = Prevodi._Prevedi(objDRow("oznaka"))
                ' Every "20" in the translated caption is replaced by AppVars._gnDdvV, and every
                ' "8,5" by AppVars._gnDdvN, wherever it occurs in the text.
                sBesedilo = Replace(sBesedilo, "20", AppVars._gnDdvV)
                sBesedilo = Replace(sBesedilo, "8,5", AppVars._gnDdvN)
                'Dodano 9.6.2008
                objNewMenu = New ToolStripMenuItem
                objNewMenu.Text = sBesedilo
                objNewMenu.Tag = JeNul(objDRow("IME"), "")
                ' Name holds the caption of the parent row, not the item's own name; the item's
                ' IME is kept in Tag.
                objNewMenu.Name = _sNadrejenaOz
                objNewMenu.Visible = True
                If objDRow("vkljucen") = False Then
                    objNewMenu.Enabled = False
                End If
                ' Children are attached before this item is added to its parent, and the parent
                ' caption passed down is this row's oznaka.
                If objDRow("podmenu") = True Then
                    aDRow = _objMenuDT.Select("nadrejeni='" & objDRow("IME") & "'")
                    _DodajMeni(objNewMenu, aDRow, _sAplikacija, objDRow("oznaka"), _objMenuDT)
                End If
                'Kaj imava
                If objDRow("oznaka") = "-" Then
                    ' A row whose oznaka is "-" becomes a separator; the item built above, with
                    ' any children, is not added.
                    _objMeniTSMI.DropDownItems.Add(New ToolStripSeparator)
                Else
                    _objMeniTSMI.DropDownItems.Add(objNewMenu)
                End If
            End If
        Next
        objMenuDT.Dispose()
        objMenuDT = Nothing

        objDRow = Nothing
        objNewMenu = Nothing
    End Sub
    'ponovno napolni menije u skladu z vraćanju prioriteta ... za razliku od _DodajMeni vrne parent menije in ne child menije !!!
    Public Sub _NaloziMeni(ByRef _objMDI As MDIParent, Optional ByVal _sTipMenija As String = "")
        ' Rebuilds the main window's menu bar and toolbar from the menu table. The row filter uses
        ' the user-group column when AppVars._gsUporSkup is set. Otherwise it uses the column
        ' named by _sTipMenija, where TDEFAM means TDE or FAM, or TDE when that is empty. With
        ' GPWIN on and no user group, the filter becomes GP. A user group ABC gives the condition
        ' ABC<>0.
        Dim objMSM As ToolStripMenuItem
        Dim sBesedilo As String
        Dim lReturn As Boolean
        Dim nCount As Integer
        Dim i As Integer
        Dim sTipBaze As String = "D"
        Dim objMenuDT As New DataTable
        Dim nTopToolMenuNumber As Integer = 0
        Dim objDT As New DataTable
        Try
            sBesedilo = ""
            If AppVars._gsUporSkup.ToString <> "" Then
                sBesedilo = AppVars._gsUporSkup.ToString
                sBesedilo = sBesedilo & "<>0"
            ElseIf _sTipMenija <> "" Then
                If Trim(_sTipMenija) <> "TDEFAM" Then
                    sBesedilo = _sTipMenija & "<>0"
                Else
                    sBesedilo = "(TDE<>0 OR FAM<>0)"
                End If
            Else
                sBesedilo = "TDE<>0"
            End If
            If AppVars._VARGLOB("GPWIN", "L", Nothing, False) And AppVars._gsUporSkup.ToString = "" Then
                sBesedilo = " GP<>0 "
            End If
            Dim objDRow() As DataRow
            Dim i2 As Integer
            Dim objPodMenuDR() As DataRow
            Dim objDT2 As New DataTable
            Dim objDRow1 As DataRow

            ' Menus are read from connection "P" when it has a MENU table, otherwise from "D".
            Using objPoveziDB As New HDABase("P", 120)
                If objPoveziDB._JeTabela("MENU", "P") Then
                    sTipBaze = "P"
                End If
            End Using

            Using objPoveziDB As New HDABase(sTipBaze, 120)
                ' The filter text goes into the WHERE clause as it stands, and rows are ordered by
                ' NADREJENI then zaporedje.
                objPoveziDB._sSQL = "SELECT * FROM  menu WHERE  " & sBesedilo & " ORDER BY NADREJENI,zaporedje"
                objPoveziDB._FillDataTable(objDT)
            End Using

            ' Top-level menus are the rows whose nadrejeni is empty or null.
            objDRow = objDT.Select("nadrejeni='' or nadrejeni  is null")
            nTopToolMenuNumber = 1
            Dim lBlagajna As Boolean = AppVars._VARGLOB("TDEBREZBLAGAJNE", "L", Nothing, False)
            If UBound(objDRow) >= 0 Then
                For i2 = 0 To UBound(objDRow)
                    objDRow1 = objDRow(i2)
                    objMSM = New ToolStripMenuItem
                    ' Each top-level item gets Arial 10 regular with character set 238.
                    objMSM.Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point, 238)
                    objMSM.Text = Prevodi._Prevedi(objDRow1("oznaka"))
                    objMSM.Visible = True
                    lReturn = True
                    If objDRow1("globnast").ToString <> "" Then
                        lReturn = AppVars._VARGLOB(objDRow1("globnast"), "L", Nothing, False)
                    End If
                    'Dodano 30.4.2012
                    If objDRow1("IME").ToString.ToUpper = "BLAGAJNA" Then
                        ' With TDEBREZBLAGAJNE set, the BLAGAJNA top menu is dropped even when its
                        ' globnast switch allows it.
                        If lBlagajna Then
                            lReturn = False
                        End If
                    End If

                    If lReturn = True Then
                        objPodMenuDR = objDT.Select("nadrejeni='" & objDRow1("IME") & "'")
                        _DodajMeni(objMSM, objPodMenuDR, sBesedilo, objDRow1("oznaka"), objDT)
                        ' nCount starts at 0, so the new top menus are inserted in row order ahead
                        ' of any items already on the menu strip.
                        _objMDI.MenuStrip.Items.Insert(nCount, objMSM)
                        nCount = nCount + 1
                        objMSM = Nothing
                    Else
                        'Ni dostopa
                    End If
                Next
            End If

            ' The toolbar is shown only when some row has nadrejeni ToolStrip. In that case every
            ' item whose name starts with _obj is hidden, and only those named by the Ime of a
            ' ToolStripButton row are shown again. Items with other names keep their current
            ' visibility.
            objDRow = objDT.Select("nadrejeni='ToolStrip'")
            If objDRow.Length > 0 Then
                _objMDI.ToolStrip.Visible = True
                objDRow = objDT.Select("nadrejeni='ToolStripButton'")
                For i = 0 To _objMDI.ToolStrip.Items.Count - 1
                    If SplosneFinP._Left(_objMDI.ToolStrip.Items(i).Name, 4) = "_obj" Then
                        _objMDI.ToolStrip.Items(i).Visible = False
                    End If

                Next
                For Each objGumbDRow As DataRow In objDRow
                    For i = 0 To _objMDI.ToolStrip.Items.Count - 1
                        If objGumbDRow("Ime").ToString = _objMDI.ToolStrip.Items(i).Name Then
                            _objMDI.ToolStrip.Items(i).Visible = True
                        End If

                    Next
                Next
            Else
                _objMDI.ToolStrip.Visible = False
            End If
            objDT2.Dispose()
            objDT2 = Nothing
            objDRow1 = Nothing

        Catch ex As Exception
            ' Any failure is only logged; menus added before the failure stay on the form.
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try

    End Sub
End Module
