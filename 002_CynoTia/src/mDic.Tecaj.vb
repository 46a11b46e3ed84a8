' Opens lookup and edit windows for an exchange-rate table whose name is passed in (TECAJ, or a
' table keyed by LETO, MESEC and IMEVAL such as CS_TECAJCARINSKI), depending on whether F3 or F4
' was pressed. For F3 it loads every row into a modal grid and, once the user confirms a choice,
' writes the chosen rate, currency and date back to the calling object in a way chosen by that
' object's runtime type name. For F4 it fills an edit form from the row matching the caller's
' context, then on save either updates or inserts that row and refreshes the caller. Window size,
' position and title come from layout rows (tip 'F3_Forma' or 'F4_Forma') read over the "D"
' connection, while rate data is read and written over the "P" connection. Every exception is
' logged through _HisLog and swallowed.
Imports System.Data.SqlClient

Partial Module mDic
#Region "PM"

    ''' <summary>
    ''' Only F3 and F4 do anything. _sImedic is pasted into SQL as the table name. _objDok is used
    ''' late-bound, so its members are resolved at run time by type name. _objDR is the caller's
    ''' current grid row, used by F4. _nTecaj returns the chosen rate only when the caller is a
    ''' MojInputBox.
    ''' </summary>
    Public Sub _Tecaj(ByVal _sImedic As String, _
                          ByVal _objKeyCode As KeyEventArgs, _
                          Optional ByRef _objDok As Object = Nothing, _
                          Optional ByRef _objDR As DataRowView = Nothing, _
                          Optional ByRef _nTecaj As Double = 0)
        ' Any failure inside is logged by the Catch and not rethrown, so the caller gets no error
        ' signal. ByRef outputs keep whatever was assigned before the failure.
        Try
            ' F3 with a caller object takes this branch and can return a choice. F3 without one
            ' takes the ElseIf below, which only browses.
            If _objKeyCode.KeyCode = Keys.F3 And Not _objDok Is Nothing Then
                Dim _objF3 As New SplosnaGrid
                Dim _sPolja As String

                'Kreiram novo formo
                'Nalagam F3 okno
                Using _ObjDabase = New HDABase("D", 120)
                    ' The layout row lives in the same table as the data, marked by tip, and is
                    ' read over the "D" connection.
                    _ObjDabase._sSQL = "select * from " & _sImedic & " where tip='F3_Forma'"
                    _ObjDabase._FillDataReader()

                    ' Only the first layout row is used. If none exists, the form keeps its
                    ' default size and title.
                    If _ObjDabase._objDataReader.Read Then
                        ' IIf evaluates both arms, and shrinking happens only when the stored size
                        ' is too large. Example: stored Width 1200 with parent width 1000 gives
                        ' 950, while a stored 990 stays 990.
                        _objF3.Width = IIf(_ObjDabase._objDataReader("Width") > _MDIParent.Width, _MDIParent.Width - 50, _ObjDabase._objDataReader("Width"))
                        _objF3.Height = IIf(_ObjDabase._objDataReader("Height") > _MDIParent.Height, _MDIParent.Height - 50, _ObjDabase._objDataReader("Height"))

                        ' A Top of 0 centres the form vertically. Example: parent height 801 and
                        ' form height 500 give (801-500)/2 = 150.5, which becomes 150 when
                        ' converted to Integer.
                        If _objF3.Top = 0 Then
                            _objF3.Top = (_MDIParent.Height - _objF3.Height) / 2
                        ElseIf _objF3.Top + _objF3.Height > _MDIParent.Height Then
                            ' A form that would run past the bottom moves up by its own height. If
                            ' that would go above 0, it is centred instead.
                            _objF3.Top = IIf(_objF3.Top - _objF3.Height < 0, (_MDIParent.Height - _objF3.Height) / 2, _objF3.Top - _objF3.Height)
                        Else
                        End If

                        If _objF3.Left = 0 Then
                            _objF3.Left = (_MDIParent.Width - _objF3.Width) / 2
                        Else
                            ' Left is kept unless the form would cross the parent's right edge, in
                            ' which case it is centred horizontally.
                            _objF3.Left = IIf(_objF3.Left + _objF3.Width > _MDIParent.Width, (_MDIParent.Width - _objF3.Width) / 2, _objF3.Left)
                        End If

                        _objF3.Text = _Prevedi(_ObjDabase._objDataReader("opis"))
                    End If
                End Using

                ' The column list comes from the table's F3_Stolpec definitions, so the grid shows
                ' only configured columns.
                _sPolja = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sImedic, Nothing)

                Dim _ssql As String
                ' TECAJ sorts newest date first, then by currency. Any other table must have leto,
                ' mesec and imeval columns to sort newest period first.
                _ssql = "SELECT " & _sPolja & " FROM " & _sImedic & " " _
                        & IIf(UCase(_sImedic) = "TECAJ", " ORDER BY DATUM desc, DEVIZA", " order by leto desc, mesec desc, imeval")
                ''NAFILAM PODATKE
                _objF3._objTmpDT = New DataTable()
                Using _objDB As HDABase = New HDABase("P", 120)
                    _objDB._sSQL = _ssql
                    _objDB._FillDataTable(_objF3._objTmpDT)
                End Using

                ' Binds the filled table to the grid through the form's binding source, using the
                ' same F3_Stolpec layout that chose the columns.
                _NaloziDataGridView("F3_Stolpec", _sImedic, _objF3._objDataGridView, _objF3._objTmpDT, _objF3._objBindingSource, Nothing, "")

                _objF3._Preusmeritve()       'Nastavi še katero polje za vpis podatkov
                ' Replaces the title taken from the layout row, whichever table is shown.
                _objF3.Text = _Prevedi("Tečaj")
                _objF3._sTabelaDic = _sImedic
                ' Modal, so execution continues only after the grid closes. The code below treats
                ' Tag = "Izberi" as a confirmed choice.
                _objF3.ShowDialog()


                'Vse skupaj naredi samo če je item ni prazen
                If _objF3.Tag = "Izberi" And Not _objDok Is Nothing Then
                    ' The target is chosen by runtime type name. Kalkulator and MojInputBox are
                    ' handled first. Other types go through an ElseIf chain in which the first
                    ' match wins, so the order of the branches decides which fields are written.
                    If _objDok.GetType.Name = "Kalkulator" Then
                        If _objF3._objDataGridView.CurrentRow IsNot Nothing Then
                            ' An empty display or "0,0" is replaced by the rate. Any other text
                            ' gets the rate appended, so a pending expression such as "12*"
                            ' becomes "12*" followed by the rate.
                            If _objDok.TextBox1.Text = "" Or _objDok.TextBox1.Text = "0,0" Then
                                _objDok.TextBox1.Text = _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI")
                            Else
                                _objDok.TextBox1.Text = _objDok.TextBox1.Text & _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI")
                            End If
                        Else
                            If _objDok.TextBox1.Text = "" Or _objDok.TextBox1.Text = "0,0" Then
                                ' With no current row, 0 is inserted or appended by the same rule.
                                _objDok.TextBox1.Text = 0
                            Else
                                _objDok.TextBox1.Text = _objDok.TextBox1.Text & 0
                            End If
                        End If
                    ElseIf _objDok.GetType.Name = "MojInputBox" Then

                        If _objF3._objDataGridView.CurrentRow IsNot Nothing Then
                            ' MojInputBox gets the value through the ByRef _nTecaj rather than a
                            ' control. It gets 0 when nothing is selected.
                            _nTecaj = _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI")
                        Else
                            _nTecaj = 0
                        End If

                    Else
                        'Vse skupajizpiše vrednost tečaja v polje tečaj
                        If _objF3.Tag = "Izberi" And Not _VrniHitext("TECAJ", _objDok, "HiText") Is Nothing _
                        And _objDok.GetType.Name = "DokumentVrstica" Then

                            ' DokumentVrstica keeps the pick on its parent document form. F4 later
                            ' reads _dDatumTecaja and _sDeviza there to find the same row again.
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then

                                _objDok._objFormaDok._dDatumTecaja = _objF3._objDataGridView.CurrentRow.DataBoundItem("DATUM")
                                _objDok._objFormaDok._sDeviza = _objF3._objDataGridView.CurrentRow.DataBoundItem("DEVIZA")
                                _objDok._objFormaDok._nTecaj = _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI")
                            End If

                            ' Runs even without a current row, so the TECAJ field then shows the
                            ' rate previously stored on the document form.
                            _VAR("TECAJ", _objDok, _objDok._objFormaDok._nTecaj)
                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("TECAJ", _objDok, "HiText") Is Nothing _
                        And _objDok.GetType.Name = "Splosna" Then
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then

                                ' Splosna forms that have a TECAJ field receive the rate, currency
                                ' and date in matching fields.
                                _VAR("TECAJ", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI"))
                                _VAR("DEVIZA", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("DEVIZA"))
                                _VAR("DATUM", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("DATUM"))
                            End If

                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("IMETECAJA", _objDok, "HiText") Is Nothing _
            And _objDok.GetType.Name = "Splosna" Then
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then

                                ' Reached only by Splosna forms without a TECAJ field. There the
                                ' currency goes into IMETECAJA and the rate into SREDNJI.
                                _VAR("SREDNJI", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI"))
                                _VAR("IMETECAJA", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("DEVIZA"))
                                _VAR("DATUM", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("DATUM"))
                            End If

                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("TECAJ", _objDok, "HiText") Is Nothing _
                        And _objDok.GetType.Name = "PregledF6F8" Then
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then
                                ' PregledF6F8 receives only the rate.
                                _VAR("TECAJ", _objDok, _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI"))
                            End If
                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("TECAJ", _objDok, "HiText") Is Nothing _
                        And _objDok.GetType.Name <> "DokumentVrstica" Then
                            ' Catches every remaining type that has a TECAJ field and stores the
                            ' pick on its _objFormaDok, as for DokumentVrstica.
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then
                                _objDok._objFormaDok._dDatumTecaja = _objF3._objDataGridView.CurrentRow.DataBoundItem("DATUM")
                                _objDok._objFormaDok._sDeviza = _objF3._objDataGridView.CurrentRow.DataBoundItem("DEVIZA")
                                _objDok._objFormaDok._nTecaj = _objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI")
                            End If

                            _VAR("TECAJ", _objDok, _objDok._objFormaDok._nTecaj)
                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("FAKTOR<<FAKTOR>>", _objDok, "HiText") Is Nothing Then
                        ElseIf _objF3.Tag = "Izberi" And Not _VrniHitext("FAKTOR", _objDok, "HiText") Is Nothing Then
                            ' A field named FAKTOR<<FAKTOR>> ends the chain above without writing
                            ' anything. A plain FAKTOR field gets the rate rounded to 4 decimals,
                            ' and focus returns to that field.
                            If _objF3._objDataGridView.CurrentRow IsNot Nothing Then
                                _VAR("FAKTOR", _objDok, _myRound(_objF3._objDataGridView.CurrentRow.DataBoundItem("SREDNJI"), 4))
                                _VrniHitext("FAKTOR", _objDok, "HiText").Focus()
                            End If

                        End If

                    End If


                End If

                ' A form shown with ShowDialog is not disposed on close, so it is released
                ' explicitly here.
                _objF3.Dispose()
                _objF3.Close()
                _objF3 = Nothing
            ElseIf _objKeyCode.KeyCode = Keys.F3 Then
                ' Same loading as above, but the grid is only browsed. Nothing is read back
                ' afterwards, and the title stays as set from the layout row.
                Dim _objF3 As New SplosnaGrid
                Dim _sPolja As String

                'Kreiram novo formo
                'Nalagam F3 okno
                Using _ObjDabase = New HDABase("D", 120)

                    _ObjDabase._sSQL = "select * from " & _sImedic & " where tip='F3_Forma'"
                    _ObjDabase._FillDataReader()

                    If _ObjDabase._objDataReader.Read Then
                        _objF3.Width = IIf(_ObjDabase._objDataReader("Width") > _MDIParent.Width, _MDIParent.Width - 50, _ObjDabase._objDataReader("Width"))
                        _objF3.Height = IIf(_ObjDabase._objDataReader("Height") > _MDIParent.Height, _MDIParent.Height - 50, _ObjDabase._objDataReader("Height"))

                        If _objF3.Top = 0 Then
                            _objF3.Top = (_MDIParent.Height - _objF3.Height) / 2
                        ElseIf _objF3.Top + _objF3.Height > _MDIParent.Height Then
                            _objF3.Top = IIf(_objF3.Top - _objF3.Height < 0, (_MDIParent.Height - _objF3.Height) / 2, _objF3.Top - _objF3.Height)
                        Else
                        End If

                        If _objF3.Left = 0 Then
                            _objF3.Left = (_MDIParent.Width - _objF3.Width) / 2
                        Else
                            _objF3.Left = IIf(_objF3.Left + _objF3.Width > _MDIParent.Width, (_MDIParent.Width - _objF3.Width) / 2, _objF3.Left)
                        End If


                        _objF3.Text = _Prevedi(_ObjDabase._objDataReader("opis"))
                    End If
                End Using

                _sPolja = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sImedic, Nothing)

                Dim _ssql As String
                _ssql = "SELECT " & _sPolja & " FROM " & _sImedic & " " _
                       & IIf(UCase(_sImedic) = "TECAJ", " ORDER BY DATUM desc, DEVIZA", " order by leto desc, mesec desc, imeval")

                ''NAFILAM PODATKE
                _objF3._objTmpDT = New DataTable()
                Using _objDB As HDABase = New HDABase("P", 120)
                    _objDB._sSQL = _ssql
                    _objDB._FillDataTable(_objF3._objTmpDT)
                End Using
                _NaloziDataGridView("F3_Stolpec", _sImedic, _objF3._objDataGridView, _objF3._objTmpDT, _objF3._objBindingSource, Nothing, "")

                _objF3._Preusmeritve()       'Nastavi še katero polje za vpis podatkov
                _objF3._sTabelaDic = _sImedic
                ' Modal browse. The result and Tag are ignored.
                _objF3.ShowDialog()

                _objF3.Dispose()
                _objF3.Close()
                _objF3 = Nothing
            End If

            ' A separate If rather than ElseIf, but one key code cannot match both F3 and F4.
            If _objKeyCode.KeyCode = Keys.F4 Then
                Dim _objF4 As New Splosna


                'Nalagam F4 okno
                Using _ObjDabase = New HDABase("D", 120)

                    _ObjDabase._sSQL = "select * from " & _sImedic & " where tip='F4_Forma'"
                    _ObjDabase._FillDataReader()

                    If _ObjDabase._objDataReader.Read Then
                        _objF4.Width = IIf(_ObjDabase._objDataReader("Width") > _MDIParent.Width, _MDIParent.Width - 50, _ObjDabase._objDataReader("Width"))
                        _objF4.Height = IIf(_ObjDabase._objDataReader("Height") > _MDIParent.Height, _MDIParent.Height - 50, _ObjDabase._objDataReader("Height"))

                        If _objF4.Top = 0 Then
                            _objF4.Top = (_MDIParent.Height - _objF4.Height) / 2
                        ElseIf _objF4.Top + _objF4.Height > _MDIParent.Height Then
                            _objF4.Top = IIf(_objF4.Top - _objF4.Height < 0, (_MDIParent.Height - _objF4.Height) / 2, _objF4.Top - _objF4.Height)
                        Else
                        End If

                        If _objF4.Left = 0 Then
                            _objF4.Left = (_MDIParent.Width - _objF4.Width) / 2
                        Else
                            _objF4.Left = IIf(_objF4.Left + _objF4.Width > _MDIParent.Width, (_MDIParent.Width - _objF4.Width) / 2, _objF4.Left)
                        End If

                        _objF4.Text = _Prevedi(_ObjDabase._objDataReader("opis"))
                    End If
                End Using


                ' Builds the edit fields from the F4_Polje definitions in the top panel, then
                ' clears them so only values loaded below appear.
                _Nalozi_HiText("F4_Polje", _sImedic, _objF4, False, Nothing, _objF4._objPanelZgornji, Nothing)
                _Pocisti_Hitext(_objF4)  'Počisti vsebino hitektstov


                'Zapolnim hitekste
                Dim _objDt As New DataTable()
                Using _objDB = New HDABase("P", 120)

                    ' Picks the row to prefill. Kalkulator looks up today with an empty currency.
                    ' DokumentVrstica uses its stored pick or the document's own fields.
                    ' SplosnaGrid uses the current grid row. Any other type looks up today with an
                    ' empty currency.
                    If _objDok.GetType.Name = "Kalkulator" Then
                        _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(Now.Date, False) & " and deviza=''"
                    ElseIf _objDok.GetType.Name = "DokumentVrstica" Then
                        ' "01.01.0001 0:00:00" is how an unset Date prints in this culture's
                        ' format. When no date was picked, the lookup falls back to the document's
                        ' datum and imeval fields.
                        If _objDok._objFormaDok._dDatumTecaja.ToString <> "" And _objDok._objFormaDok._dDatumTecaja.ToString <> "01.01.0001 0:00:00" Then
                            _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(_objDok._objFormaDok._dDatumTecaja.ToString, False) _
                           & " and deviza='" & Replace(_objDok._objFormaDok._sDeviza.ToString, "'", "''") & "'"
                        Else
                            ' _VAR with Nothing as the value reads the named field. Apostrophes
                            ' are doubled so a quote in a currency name cannot end the SQL
                            ' literal.
                            _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(_VAR("datum", _objDok._objFormaDok, Nothing), False) & " and deviza='" & Replace(_VAR("imeval", _objDok._objFormaDok, Nothing), "'", "''") & "'"
                        End If

                    ElseIf _objDok.GetType.Name = "SplosnaGrid" Then

                        'Če je grid ima pri avtžu podatke datuma in se podlaga na tečaju potem...
                        If Not _objDR Is Nothing Then
                            ' TECAJ rows are keyed by DATUM and DEVIZA. The other table's rows are
                            ' keyed by LETO, MESEC and IMEVAL.
                            If _sImedic = "TECAJ" Then
                                _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(_objDR("DATUM"), False) & " and deviza='" & Replace(_objDR("DEVIZA").ToString, "'", "''") & "'"
                            Else
                                _objDB._sSQL = "SELECT * FROM CS_TECAJCARINSKI WHERE LETO=" & CInt(_objDR("LETO")) & " AND MESEC=" & CInt(_objDR("MESEC")) & " and IMEVAL='" & Replace(_objDR("IMEVAL").ToString, "'", "''") & "'"
                            End If
                        End If
                    Else
                        _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(Now.Date, False) & " and deviza=''"
                    End If
                    _objDB._FillDataTable(_objDt)
                End Using
                ' Only the first matching row is copied. With no match, the fields stay empty
                ' after the earlier clear.
                If _objDt.Rows.Count > 0 Then
                    If _sImedic = "TECAJ" Then

                        ' These field names must match the F4_Polje definitions loaded above, or
                        ' _VAR has nothing to write to.
                        _VAR("DEVIZA", _objF4, _objDt.Rows(0).Item("DEVIZA"))
                        _VAR("ENOTA", _objF4, _objDt.Rows(0).Item("ENOTA"))
                        _VAR("DATUM", _objF4, _objDt.Rows(0).Item("DATUM"))
                        _VAR("SREDNJI", _objF4, _objDt.Rows(0).Item("SREDNJI"))
                    Else
                        _VAR("IMEVAL", _objF4, _objDt.Rows(0).Item("IMEVAL"))
                        _VAR("ENOTA", _objF4, _objDt.Rows(0).Item("ENOTA"))
                        _VAR("LETO", _objF4, _objDt.Rows(0).Item("LETO"))
                        _VAR("mesec", _objF4, _objDt.Rows(0).Item("MESEC"))
                        _VAR("SREDNJI", _objF4, _objDt.Rows(0).Item("SREDNJI"))
                    End If

                End If

                ' The table name is set on the form before its buttons are built from the
                ' F4_Button definitions in the bottom panel.
                _objF4._sTabelaDic = _sImedic
                _Nalozi_Command("F4_Button", _sImedic, _objF4, Nothing, _objF4._objPanelSpodnji)

                _objF4._Preusmeritve()       'Nastavi še katero polje za vpis podatkov
                _objF4.ShowDialog()


                ' UCase makes the comparison ignore case, so a Tag of "Shrani" also counts as
                ' save.
                If UCase(_objF4.Tag) = "SHRANI" Then
                    'Pogledam če en imevala že obstaja pa če ne pol naredim insert, če še pol apdejtam
                    Dim _bExist As Boolean = False


                    ' Existence is checked with the key values as edited, not as loaded. Changing
                    ' the date, currency or period therefore leads to an insert of a new row.
                    Using _objDB = New HDABase("P", 120)
                        If _sImedic = "TECAJ" Then
                            _objDB._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(_VAR("DATUM", _objF4, Nothing), False) & " and deviza='" & Replace(_VAR("DEVIZA", _objF4, Nothing), "'", "''") & "'"
                        Else
                            _objDB._sSQL = "SELECT * FROM CS_TECAJCARINSKI WHERE MESEC=" & CInt(_VAR("MESEC", _objF4, Nothing)) & " AND LETO=" & CInt(_VAR("LETO", _objF4, Nothing)) & " and IMEVAL='" & Replace(_VAR("IMEVAL", _objF4, Nothing), "'", "''") & "'"
                        End If
                        _objDB._FillDataReader()
                        ' Only the presence of a matching row matters. Its contents are not read.
                        If _objDB._objDataReader.HasRows Then
                            _bExist = True
                        End If
                    End Using

                    If _sImedic = "TECAJ" Then
                        'Insertam atribute v DB
                        Using _objDB = New HDABase("P", 120)
                            If _bExist = True Then
                                ' An update changes only srednji and enota. The key columns stay
                                ' as they are.
                                _objDB._sSQL = "update tecAj set srednji=" & _PretvoriV_SQLDbl(_VAR("srednji", _objF4, Nothing)) & ", enota=" & _PretvoriV_SQLDbl(_VAR("enota", _objF4, Nothing)) _
                                & " WHERE DATUM=" & _PretvoriV_SQLDatum(_VAR("DATUM", _objF4, Nothing), False) & " and deviza='" & Replace(_VAR("DEVIZA", _objF4, Nothing), "'", "''") & "'"
                            Else
                                ' The insert gives no column list, so the values must follow the
                                ' table's column order: deviza, enota, datum, srednji.
                                _objDB._sSQL = "insert into tecaj values('" & Replace(_VAR("DEVIZA", _objF4, Nothing), "'", "''") & "'," & _PretvoriV_SQLDbl(_VAR("enota", _objF4, Nothing)) _
                                & ",'" & Replace(_VAR("DATUM", _objF4, Nothing), "'", "''") & "'," & _PretvoriV_SQLDbl(_VAR("srednji", _objF4, Nothing)) & ") "
                            End If
                            ' Runs the update or insert built above as a single statement.
                            _objDB._ExecuteStoredProcedure()
                        End Using
                    Else
                        'Insertam atribute v DB
                        Using _objDB = New HDABase("P", 120)
                            If _bExist = True Then
                                ' Same rule as for TECAJ: only the rate and unit change, matched
                                ' on MESEC, LETO and IMEVAL.
                                _objDB._sSQL = "UPDATE CS_TECAJCARINSKI SET Srednji=" & _PretvoriV_SQLDbl(_VAR("srednji", _objF4, Nothing)) & ", enota=" & _PretvoriV_SQLDbl(_VAR("enota", _objF4, Nothing)) _
                                & " WHERE MESEC=" & CInt(_VAR("MESEC", _objF4, Nothing)) & " AND LETO=" & CInt(_VAR("LETO", _objF4, Nothing)) & " and IMEVAL='" & Replace(_VAR("IMEVAL", _objF4, Nothing), "'", "''") & "'"
                            Else
                                ' Positional insert in the order imeval, mesec, leto, enota,
                                ' srednji.
                                _objDB._sSQL = "insert into CS_TECAJCARINSKI values('" & Replace(_VAR("IMEVAL", _objF4, Nothing), "'", "''") & "'," & CInt(_VAR("MESEC", _objF4, Nothing)) _
                                & "," & CInt(_VAR("LETO", _objF4, Nothing)) & "," & _PretvoriV_SQLDbl(_VAR("enota", _objF4, Nothing)) & "," & _PretvoriV_SQLDbl(_VAR("srednji", _objF4, Nothing)) & ") "
                            End If
                            _objDB._ExecuteStoredProcedure()
                        End Using
                    End If

                    'Dodam še menico v tečaj pa cs_
                    If _sImedic = "TECAJ" Or _sImedic = "CS_TECAJCARINSKI" Then
                        ' An existing row with a caller row is patched in place, so the grid shows
                        ' the new values without reloading. A new row needs the caller refreshed
                        ' instead.
                        If _bExist = True And Not _objDR Is Nothing Then

                            ' BeginEdit and EndEdit commit both column changes to the DataRowView
                            ' as one edit.
                            _objDR.BeginEdit()
                            _objDR("srednji") = _VAR("SREDNJI", _objF4, Nothing)
                            _objDR("enota") = CInt(_VAR("ENOTA", _objF4, Nothing))
                            _objDR.EndEdit()
                        Else

                            ' Compares the control's Name rather than its type name. A grid caller
                            ' gets its table replaced by a fresh query using the same columns and
                            ' order as F3.
                            If _objDok.NAME = "SplosnaGrid" Then
                                Dim _sPolja As String
                                _objDok._objTmpDT.CLEAR()
                                _objDok._objTmpDT = Nothing
                                _objDok._objTmpDT = New DataTable
                                _sPolja = _VrniSqlSelectFormatDataGrid("F3_Stolpec", _sImedic, Nothing)
                                Using _objDB As HDABase = New HDABase("P", 120)
                                    _objDB._sSQL = "SELECT " & _sPolja & " FROM " & _sImedic & " " _
                                        & IIf(UCase(_sImedic) = "TECAJ", " ORDER BY DATUM desc, DEVIZA", " order by leto desc, mesec desc, imeval")
                                    _objDB._FillDataTable(_objDok._objTmpDT)
                                End Using
                            ElseIf _objDok.NAME = "Splosna" Then
                                ' A Splosna caller receives the saved currency, date and rate in
                                ' the same fields the F3 IMETECAJA branch fills.
                                _VAR("IMETECAJA", _objDok, _VAR("DEVIZA", _objF4, Nothing))
                                _VAR("DATUM", _objDok, _VAR("DATUM", _objF4, Nothing))
                                _VAR("SREDNJI", _objDok, _VAR("SREDNJI", _objF4, Nothing))
                            End If

                        End If
                    End If

                End If

                ' Releases the modal edit form, as on the F3 path.
                _objF4.Dispose()
                _objF4.Close()
                _objF4 = Nothing

            End If

        Catch ex As Exception

            ' The full exception text, including the stack trace, is logged. The user sees nothing
            ' and the method simply returns.
            _HisLog(ex.ToString, False)

        End Try


    End Sub

#End Region


End Module
