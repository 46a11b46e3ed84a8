' Looks up controls on a Windows Forms form by the name given to Controls.Find, searching nested
' containers too, then narrows the matches by a second key such as tab index, button caption,
' data-field prefix, a Tag segment or an index property. Each lookup catches any exception, logs
' it through HLovilecNapak._HisLog and returns Nothing instead of failing. _Pocisti_Hitext resets
' every HiText control on a form to an initial value, which can come from the clock, the current
' user, a global variable or a database lookup. _Naredi_Qdef and _Brisi_Qdef read the PQ rows of a
' given table in ZAPST order and delete stored queries named by each row's OPIS plus the current
' user; _Naredi_Qdef then recreates them.
Imports CynoTia.HDABase
Imports CynoTia.Utils
Partial Module mDic

    ''' <summary>
    ''' Matches on TabIndex minus one, so for _nIndex 2 the radio button with TabIndex 3 is
    ''' returned. The first match in Find order wins. Nothing comes back when nothing matches, or
    ''' when a found control is not a RadioButton, because the cast then throws and the exception is
    ''' logged.
    ''' </summary>
    Public Function _VrniIndex_RadionButton(ByVal _nIndex As Integer, ByVal _ImeRadionButton As String, ByVal _objForma As System.Windows.Forms.Form) As System.Windows.Forms.RadioButton
        Dim RadioButton As System.Windows.Forms.RadioButton = Nothing
        Dim oRadioButton As System.Windows.Forms.RadioButton
        Dim objControls As System.Windows.Forms.Control()

        Try
            ' Find with True searches all child containers and returns every control with this
            ' Name, so several radio buttons can share one name.
            objControls = _objForma.Controls.Find(_ImeRadionButton, True)

            If objControls.GetLength(0) > 0 Then
                For i As Integer = 0 To objControls.Length - 1
                    oRadioButton = objControls(i)
                    If oRadioButton.TabIndex - 1 = _nIndex Then
                        RadioButton = oRadioButton
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            oRadioButton = Nothing
            objControls = Nothing
        End Try

        Return RadioButton

    End Function

    ''' <summary>
    ''' Finds a button by its visible caption rather than its name. All controls named Button are
    ''' searched, the ampersand mnemonic marker is stripped and case is ignored, so a caption
    ''' "&amp;Save" matches "save".
    ''' </summary>
    Public Function _VrniCommand(ByVal _sSpremljivka As String, ByVal _objForma As System.Windows.Forms.Form) As System.Windows.Forms.Button

        Dim Command As System.Windows.Forms.Button = Nothing
        Dim oCommand As System.Windows.Forms.Button
        Dim objControls As System.Windows.Forms.Control()
        Dim sVredn As String

        Try
            objControls = _objForma.Controls.Find("Button", True)

            If objControls.GetLength(0) > 0 Then
                For i As Integer = 0 To objControls.Length - 1
                    oCommand = objControls(i)
                    sVredn = Replace(oCommand.Text, "&", "")
                    If UCase(sVredn) = UCase(_sSpremljivka) Then
                        Command = oCommand
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            oCommand = Nothing
            objControls = Nothing
        End Try

        Return Command

    End Function

    ''' <summary>
    ''' Compares only the text before the first semicolon of _sDataField, ignoring case, so a data
    ''' field "ABC;X" matches "abc". The optional name lets callers search controls that are not
    ''' named HiText.
    ''' </summary>
    Public Function _VrniHitext(ByVal _sSpremljivka As String, ByVal _objForma As System.Windows.Forms.Form, Optional ByVal _ime_iz_dica As String = "HiText") As HiText
        Dim sVredn As String
        Dim HiText As HiText = Nothing
        Dim oHitext As HiText
        Dim objControls As System.Windows.Forms.Control()

        Try
            objControls = _objForma.Controls.Find(_ime_iz_dica, True)

            If objControls.GetLength(0) > 0 Then
                For i As Integer = 0 To objControls.Length - 1
                    oHitext = objControls(i)
                    sVredn = Split(oHitext._sDataField, ";")(0)
                    If UCase(sVredn) = UCase(_sSpremljivka) Then

                        HiText = oHitext
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            oHitext = Nothing
            objControls = Nothing
        End Try

        Return HiText
    End Function
    ''' <summary>
    ''' Each P_Combo Tag is read as two colon-separated parts, and the part after the colon is
    ''' matched against _sSpremljivka ignoring case. With no match the function returns Nothing. A
    ''' Tag without a colon throws, is logged and also gives Nothing.
    ''' </summary>
    Public Function _VrniCombo(ByVal _sSpremljivka As String,
    ByVal _objForma As System.Windows.Forms.Form) As System.Windows.Forms.ComboBox

        Dim objControls As Windows.Forms.Control()
        Try
            objControls = _objForma.Controls.Find("P_Combo", True)
            For Each oCombo As Windows.Forms.ComboBox In objControls
                If oCombo.Tag.ToString.Split(":")(1).ToUpper = _sSpremljivka.ToUpper Then
                    Return oCombo
                End If
            Next
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            objControls = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same Tag lookup, then treats the part before the colon as a column name. It reads
    ''' that column from the DataSource row at SelectedIndex, so with Tag "COL:KEY" and the third
    ''' item selected it returns Rows(2)("COL") as text. A SelectedIndex of -1 throws, is logged and
    ''' gives Nothing.
    ''' </summary>
    Public Function _VrniVrednostCombo(ByVal _sSpremljivka As String,
            ByVal _objForma As System.Windows.Forms.Form) As String

        Dim objControls As Windows.Forms.Control()
        Try
            objControls = _objForma.Controls.Find("P_Combo", True)
            For Each oCombo As Windows.Forms.ComboBox In objControls
                If oCombo.Tag.ToString.Split(":")(1).ToUpper = _sSpremljivka.ToUpper Then
                    Return oCombo.DataSource.Rows(oCombo.SelectedIndex)(oCombo.Tag.ToString.Split(":")(0)).ToString
                End If
            Next
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            objControls = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike the radio button lookup, this compares _Index directly with _nIndex, with no offset.
    ''' </summary>
    Public Function _Vrni_IndexHItext(ByVal _nIndex As Integer, ByVal _objForma As System.Windows.Forms.Form) As HiText
        Dim sVredn As String
        Dim HiText As HiText = Nothing
        Dim oHitext As HiText
        Dim objControls As System.Windows.Forms.Control()

        Try
            objControls = _objForma.Controls.Find("HiText", True)

            If objControls.GetLength(0) > 0 Then
                For i As Integer = 0 To objControls.Length - 1
                    oHitext = objControls(i)
                    If oHitext._Index = _nIndex Then
                        HiText = oHitext
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            oHitext = Nothing
            objControls = Nothing
        End Try

        Return HiText
    End Function
    ''' <summary>
    ''' Visits each HiText control found by name and picks its content from _Init through a chain of
    ''' tests. The first test that matches decides, so reordering the branches changes which values
    ''' fields receive.
    ''' </summary>
    Public Sub _Pocisti_Hitext(ByVal _objForma As System.Windows.Forms.Form)
        Dim i As Integer
        Dim sVredn As String
        Dim sStaraVred As String
        Dim HiText As HiText
        Dim objControls As System.Windows.Forms.Control()

        Try
            objControls = _objForma.Controls.Find("HiText", True)

            If objControls.GetLength(0) > 0 Then

                For i = 0 To objControls.Length - 1
                    HiText = objControls(i)

                    ' The old value and the description label are cleared first, so a field that
                    ' gets no description below shows an empty one.
                    HiText._StaraVred = ""
                    HiText._ulblOpisSifre.Text = ""

                    ' A missing _Init is treated as an empty string, which later gives an
                    ' unchecked check box or empty text.
                    If HiText._Init IsNot Nothing Then
                        sVredn = HiText._Init.ToString
                        sStaraVred = HiText._Init.ToString
                    Else
                        sVredn = ""
                        sStaraVred = ""
                    End If

                    ' Numeric right-aligned fields without a _Sifrant are formatted with their
                    ' decimal count; _Init "5" with two decimals becomes 5 with two decimal places
                    ' in the current culture. _sTmpVsebina receives the same formatted text.
                    If (IsNumeric(sVredn)) And (HiText._Poravnava = Global.CynoTia.HiText.Poravnave.Right) And (HiText._Sifrant = "") Then
                        If IsNumeric(sVredn) Then
                            HiText._Vsebina = FormatNumber(sVredn, HiText._SteviloDecimalk)
                        Else
                            HiText._Vsebina = FormatNumber(0, HiText._SteviloDecimalk)
                        End If
                        HiText._sTmpVsebina = HiText._Vsebina
                    Else
                        ' Date fields accept DATE for today, DATEPRVI for the text 01/01/ followed
                        ' by _MyYear of today, or any string IsDate accepts. Any other value
                        ' clears the field.
                        If (HiText._JeDatum = True) Then
                            If HiText._Init IsNot Nothing Then
                                If HiText._Init.ToUpper = "DATE" Then
                                    HiText._Vsebina = Date.Now.ToShortDateString
                                ElseIf HiText._Init.ToUpper = "DATEPRVI" Then
                                    HiText._Vsebina = "01/01/" & _MyYear(Now.Date)
                                ElseIf IsDate(HiText._Init) Then
                                    HiText._Vsebina = HiText._Init
                                Else
                                    HiText._Vsebina = ""
                                End If
                            Else
                                HiText._Vsebina = ""
                            End If
                        ElseIf HiText._Poravnava = Global.CynoTia.HiText.Poravnave.CheckBox Then
                            ' For check boxes, an empty or "0" initial value gives False and any
                            ' other value gives True.
                            If sVredn = "" Or sVredn = "0" Then
                                HiText._Vsebina = False
                            Else
                                HiText._Vsebina = True
                            End If
                        ElseIf UCase(sStaraVred) = "TIME" Then
                            HiText._Vsebina = FormatDateTime(Now(), DateFormat.ShortTime)
                        ElseIf UCase(sStaraVred) = "USER" Then
                            HiText._Vsebina = AppVars._gsUporabnik
                        ElseIf UCase(sStaraVred) = "USERN" Then
                            ' USERN reads NAZIV for the current user from UPORABNIK, doubling
                            ' single quotes in the user name. If no row comes back, _Vsebina is
                            ' not assigned and keeps its previous content.
                            Using odaUporabnik As New HDABase("P", 120)
                                odaUporabnik._sSQL = "SELECT NAZIV FROM UPORABNIK WHERE UPORABNIK ='" + Replace(AppVars._gsUporabnik, "'", "''") + "'"
                                odaUporabnik._FillDataReader()
                                If odaUporabnik._objDataReader.HasRows Then
                                    odaUporabnik._objDataReader.Read()
                                    HiText._Vsebina = odaUporabnik._objDataReader.Item(0)
                                End If
                            End Using
                        ElseIf HiText._Poravnava = Global.CynoTia.HiText.Poravnave.CheckBox And sVredn.ToString = "-1" Then
                            HiText._Vsebina = True
                        ElseIf InStr(HiText._Init, "</HiText") <> 0 Then
                            HiText._Vsebina = ""
                        ElseIf sStaraVred.ToUpper.Contains("VARGLOB;") Then
                            HiText._Vsebina = AppVars._VARGLOB(sStaraVred.ToUpper.Replace("VARGLOB;", ""), "S", Nothing, False)
                        Else
                            ' Right-aligned fields tied to a _Sifrant start empty. Other fields
                            ' take the _Init text as it is.
                            If (HiText._Poravnava = Global.CynoTia.HiText.Poravnave.Right) And (HiText._Sifrant <> "") Then
                                HiText._Vsebina = ""
                            Else
                                HiText._Vsebina = sVredn.ToString
                                ' The description lookup runs only when all of these hold: the
                                ' field is left-aligned, its _Sifrant does not start with an
                                ' underscore, the value is not empty and _VrniOpis names one
                                ' column. The description is then read from that table by matching
                                ' _VrniPolje to the value and is shown in _ulblOpisSifre when a
                                ' result comes back.
                                If HiText._Poravnava = Global.CynoTia.HiText.Poravnave.Left And HiText._Sifrant <> "" And sVredn.ToString <> "" And HiText._Sifrant.StartsWith("_") = False And InStr(HiText._VrniOpis, ";") = 0 Then
                                    Dim ops As String = ""
                                    Using odaSifrant As New HDABase("P", 120)
                                        odaSifrant._sSQL = "SELECT " + HiText._VrniOpis + " FROM " + HiText._Sifrant +
                                                                " WHERE " + HiText._VrniPolje + "='" + Replace(sVredn.ToString, "'", "''") + "'"

                                        ops = odaSifrant._Izvedi_Sql()

                                    End Using
                                    If ops IsNot Nothing Then
                                        HiText._ulblOpisSifre.Text = ops
                                    End If

                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        Finally
            HiText = Nothing
            objControls = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns kaj when vrednost is DBNull and vrednost otherwise. Nothing is not DBNull, so a
    ''' Nothing input comes back unchanged.
    ''' </summary>
    Public Function JeNul(vrednost, kaj)

        If IsDBNull(vrednost) Then
            JeNul = kaj
        Else
            JeNul = vrednost
        End If

    End Function

    ''' <summary>
    ''' Handles each PQ row of _sTabeladic in ZAPST order. Any existing query named OPIS plus the
    ''' current user is deleted first and then rebuilt, so repeated calls replace queries instead of
    ''' adding more.
    ''' </summary>
    Public Sub _Naredi_Qdef(ByVal _sTabeladic As String, Optional ByVal _objFrmPogoj As System.Windows.Forms.Form = Nothing,
                            Optional ByVal _objFrmSpor As System.Windows.Forms.Form = Nothing, Optional ByVal _sStevDok As String = "")
        Dim sSql As String
        Dim dtQdef As DataTable
        Dim i As Integer

        Try
            If _objFrmSpor IsNot Nothing Then
            End If

            dtQdef = New DataTable

            Using odaTmp As New HDABase("D", 120)
                ' The trimmed table name is placed directly into the SQL text. Rows are read
                ' through an HDABase created with "D", while queries are checked, deleted and
                ' created through ones created with "P".
                odaTmp._sSQL = "SELECT * FROM " + Trim(_sTabeladic) + " WHERE TIP='PQ' ORDER BY ZAPST"
                odaTmp._FillDataTable(dtQdef)
            End Using

            sSql = ""
            For i = 0 To dtQdef.Rows.Count - 1

                sSql = dtQdef.Rows(i)("C_Select").ToString

                Using odaDel As New HDABase("P", 120)
                    If odaDel._JeQuery(dtQdef.Rows(i)("opis").ToString & AppVars._gsUporabnik, "P") Then
                        odaDel._BrisiQuery(dtQdef.Rows(i)("opis").ToString & AppVars._gsUporabnik)
                    Else

                    End If
                End Using

                Using oda As New HDABase("P", 120)

                    ' The query text comes from _VrniSQL, built from this row's ZAPST and the
                    ' condition form.
                    sSql = _VrniSQL(_sTabeladic, "PQ", _objFrmPogoj, dtQdef.Rows(i)("zapst"))
                    ' Only the exact spellings <<VREDNOST>> and <<vrednost>> are replaced, each by
                    ' _sStevDok with single quotes doubled. Mixed-case placeholders stay in the
                    ' SQL.
                    sSql = Replace(sSql, "<<VREDNOST>>", Replace(_sStevDok, "'", "''"))
                    sSql = Replace(sSql, "<<vrednost>>", Replace(_sStevDok, "'", "''"))

                    oda._sSQL = sSql
                    oda._KreirajQuery(dtQdef.Rows(i)("opis").ToString & AppVars._gsUporabnik, sSql)

                End Using

                ' If the shared AppVars._objConnBaza exists, it is closed after every row.
                If AppVars._objConnBaza IsNot Nothing Then
                    AppVars._objConnBaza.Close()
                End If

            Next

            dtQdef.Dispose()
            dtQdef = Nothing
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        End Try


    End Sub
    ''' <summary>
    ''' Deletes the same per-user queries that _Naredi_Qdef creates, using the same PQ rows and
    ''' OPIS-plus-user names, without rebuilding them. Rows with no existing query are skipped.
    ''' </summary>
    Public Sub _Brisi_Qdef(ByVal _sTabeladic As String)
        Dim dtQdef As DataTable
        Dim i As Integer

        Try
            dtQdef = New DataTable

            Using odaTmp As New HDABase("D", 120)
                odaTmp._sSQL = "SELECT * FROM " + Trim(_sTabeladic) + " WHERE TIP='PQ' ORDER BY ZAPST"
                odaTmp._FillDataTable(dtQdef)
            End Using

            For i = 0 To dtQdef.Rows.Count - 1
                Using oda As New HDABase("P", 120)
                    If oda._JeQuery(dtQdef.Rows(i)("opis").ToString & AppVars._gsUporabnik, "P") Then
                        oda._BrisiQuery(dtQdef.Rows(i)("opis").ToString & AppVars._gsUporabnik)
                    Else

                    End If
                End Using
            Next

            dtQdef.Dispose()
            dtQdef = Nothing
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message + "/" + ex.ToString(), False)
        End Try


    End Sub
End Module
