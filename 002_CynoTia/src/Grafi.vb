''' <summary>
''' Each public method runs one kind of chart request in two stages: first a modal filter dialog
''' (PreglediPogoji), then a non-modal chart window (GrafiForma) inside the main MDI window. The
''' dialog's size, position and title come from the row with tip='P_Forma' in a dictionary table.
''' Its input fields, check boxes and buttons are loaded from that same table. After the user
''' confirms, the dialog's fields become a filter string or a saved query definition, and a short
''' period text is built from the dates. These are then passed to the chart form before it is shown.
''' Exceptions are only logged, so callers never learn that a step failed.
''' </summary>
Module Grafi
    ''' <summary>
    ''' Handles the sales charts. _sDic chooses which check-box group is loaded and, for the ADOB
    ''' variants, whether a per-user delivery-note query is rebuilt. It is also handed on to the
    ''' chart form, while the dialog itself always uses P_PRODAJEGRAF.
    ''' </summary>
    Public Sub _ProdajaGrafi(ByVal _sDic As String)


        Dim _Gf As New GrafiForma
        Dim _Pg As New PreglediPogoji
        Dim _sDatumOd As String = ""
        Dim _sDatumDo As String = ""
        Dim _sOpis As String = ""

        Try
            _Pg._sTabelaDic = "P_PRODAJEGRAF"


            ' Reads the dialog layout row through a connection of kind "D" with a 120 timeout. If
            ' no row exists, the dialog keeps its designer size and position and its default
            ' title.
            Using _hDa As New HDABase("D", 120)
                _hDa._sSQL = "select * from " & _Pg._sTabelaDic & " where tip='P_Forma'"

                _hDa._FillDataReader()
                If _hDa._objDataReader.Read Then
                    ' The stored size is clamped to the main window. For example, a stored width
                    ' of 1200 in a 1000-wide parent gives 950, while a stored width of 900 is
                    ' kept.
                    _Pg.Width = IIf(_hDa._objDataReader.Item("Width") > _MDIParent.Width, _MDIParent.Width - 50, _hDa._objDataReader.Item("Width"))
                    _Pg.Height = IIf(_hDa._objDataReader.Item("Height") > _MDIParent.Height, _MDIParent.Height - 50, _hDa._objDataReader.Item("Height"))
                    If _Pg.Top = 0 Then
                        ' A zero Top means the dialog is centred vertically. For example, parent
                        ' height 800 and dialog height 600 give Top = 100.
                        _Pg.Top = (_MDIParent.Height - _Pg.Height) / 2
                    Else
                        ' When Top + Height + parent height sums to zero, the dialog moves down by
                        ' the status strip height. Otherwise it moves up by its own height, and if
                        ' that would go above 0 it is centred. For example, Top 500 and Height 300
                        ' give 200, while Top 200 and Height 300 give a centred dialog.
                        _Pg.Top = If(_Pg.Top + _Pg.Height + _MDIParent.Height = 0, _Pg.Top + _Pg.StatusStrip1.Height, IIf(_Pg.Top - _Pg.Height < 0, (_MDIParent.Height - _Pg.Height) / 2, _Pg.Top - _Pg.Height))
                    End If
                    If _Pg.Left = 0 Then
                        _Pg.Left = (_MDIParent.Width - _Pg.Width) / 2
                    Else
                        ' Left is kept unless the dialog would run past the parent's right edge,
                        ' in which case it is centred horizontally.
                        _Pg.Left = IIf(_Pg.Left + _Pg.Width > _MDIParent.Width, (_MDIParent.Width - _Pg.Width) / 2, _Pg.Left)
                    End If
                    _Pg.Text = _hDa._objDataReader.Item("opis")
                End If
            End Using

            ' Builds the input fields into the upper panel and the buttons into the lower panel.
            ' The date range is read back from field indexes 0 and 1, so the dictionary must
            ' define those two fields first.
            _Nalozi_HiText("P_HiText", _Pg._sTabelaDic, _Pg, False, Nothing, _Pg._objPanelZgornji, Nothing)
            ' The _M and _MM variants get check-box group 1, and all other values get group 2. The
            ' later branch on _sDic must read the group that was loaded here.
            If _sDic = "P_PRODAJEGRAF_M" Or _sDic = "P_PRODAJEGRAF_MM" Then _Nalozi_Check("P_CheckBox1", _Pg._sTabelaDic, _Pg, "P_CheckBoxGroupBox1", _Pg._objPanelZgornji)
            If _sDic <> "P_PRODAJEGRAF_M" And _sDic <> "P_PRODAJEGRAF_MM" Then _Nalozi_Check("P_CheckBox2", _Pg._sTabelaDic, _Pg, "P_CheckBoxGroupBox2", _Pg._objPanelZgornji)
            _Nalozi_Command("P_Button", _Pg._sTabelaDic, _Pg, Nothing, _Pg._objPanelSpodnji)

            ' Fields are cleared and event handlers wired before the modal show, so the dialog
            ' opens empty.
            _Pocisti_Hitext(_Pg)
            _Pg._Preusmeritve()

            _Pg.ShowDialog()
            ' The chosen button's caption arrives in Tag. It is upper-cased and stripped of '&'
            ' (the accelerator marker), so "&Naprej" and "NAPREJ" match alike. Any other tag shows
            ' no chart.
            If Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "PREKINI" Then
                _Pg.Close()
                _Pg.Dispose()
            ElseIf Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "NAPREJ" Then
                _sDatumOd = _Vrni_IndexHItext(0, _Pg)._Vsebina
                _sDatumDo = _Vrni_IndexHItext(1, _Pg)._Vsebina
                ' For example, 1.3.2022 to 5.6.2023 gives "  LETO: 2022-2023". Only a start in
                ' 2022 gives "  LETO: 2022-". Only an end in 2023 gives "  LETO: * do 2023". With
                ' no dates the text stays empty. Year() on text that is not a date throws, and the
                ' Catch logs it.
                If _sDatumOd <> "" And _sDatumDo <> "" Then
                    If Year(_sDatumOd) <> Year(_sDatumDo) Then
                        _sOpis = "  LETO: " & Year(_sDatumOd) & "-" & Year(_sDatumDo)
                    Else
                        _sOpis = "  LETO: " & Year(_sDatumOd)
                    End If
                ElseIf _sDatumOd <> "" Then
                    _sOpis = "  LETO: " & Year(_sDatumOd) & "-"
                ElseIf _sDatumDo <> "" Then
                    _sOpis = "  LETO: * do " & Year(_sDatumDo)
                End If

                ' A checked box sends the chart a filter string and sets _bPoPosolovalncah. An
                ' unchecked box instead writes a query definition through _Naredi_Qdef for the
                ' dialog's table.
                If _sDic = "P_PRODAJEGRAF_M" Or _sDic = "P_PRODAJEGRAF_MM" Then
                    If _VrniVred_ChekBox(0, "P_CheckBox1", _Pg) = True Then
                        _Gf._sWhere = ""
                        _Skupni_pogoj(_Pg, "<<>>", _Gf._sWhere, "", "")
                        If _Gf._sWhere <> "" Then
                            ' The leading " and " lets the chart form append the filter directly
                            ' after its own existing WHERE clause.
                            _Gf._sWhere = " and " & _Gf._sWhere
                        End If
                        _Gf._bPoPosolovalncah = True
                    Else
                        _Naredi_Qdef(_Pg._sTabelaDic, _Pg, Nothing, "")
                    End If
                Else
                    If _VrniVred_ChekBox(0, "P_CheckBox2", _Pg) = True Then
                        _Gf._sWhere = ""
                        _Skupni_pogoj(_Pg, "<<>>", _Gf._sWhere, "", "")
                        If _Gf._sWhere <> "" Then
                            _Gf._sWhere = " and " & _Gf._sWhere
                        End If
                        _Gf._bPoPosolovalncah = True
                    Else
                        ' For the ADOB variants, an unchecked box builds a named per-user query
                        ' instead of calling _Naredi_Qdef.
                        If _sDic = "P_PRODAJEGRAF_ADOB" Or _sDic = "P_PRODAJEGRAF_ADOBM" Then

                            Dim _sQuery As String = ""
                            Dim _sWhere As String = ""
                            _Skupni_pogoj(_Pg, "<<>>", _sWhere, "", "")
                            ' The query joins delivery-note lines to their headers, goods,
                            ' customers and analytics, and skips headers with ZAVEZANEC 'P' while
                            ' keeping those where it is null. A missing customer shows as
                            ' 'Maloprodaja', and a line without a goods code uses its opis as the
                            ' name. The filter is appended with " and " only when it is not empty.
                            _sQuery = "select s.sifrablaga, stranka, sklad1,s.datum,nabcena, prodcena, s.popust as popust, procdavka, " & _
                            "rabat1, r.rabat2, kolicina, grupa,podgrupa,  r.analitika, ME, r.imeval," & _
                            "(case when st.naziv1 is null then 'Maloprodaja' else  st.naziv1 end ) as naziv1," & _
                            " aN.NAZIV as annaz,(case when s.sifrablaga=''  then opis else  b.naziv end) as naziv" & _
                            " from (((skupajdob s" & _
                            " INNER JOIN dobavnica r ON s.stevilka=r.stevilka )" & _
                            " LEFT JOIN blago b ON  s.sifrablaga =b.sifrablaga )" & _
                            " LEFT JOIN  stranke st ON  r.stranka=st.sifra) left join analitike an on" & _
                            " r.analitika= an.sifra where   (r.ZAVEZANEC<>'P' OR r.ZAVEZANEC is null )" & _
                            "" & IIf(_sWhere.ToString <> "", " and ", "") & _sWhere.ToString


                            ' Each user's query is named "QP_prodDob" plus the user name. Any
                            ' existing one is removed first, so the create below starts with no
                            ' query of that name.
                            Using _hDaN As New HDABase("P", 120)
                                If _hDaN._JeQuery("QP_prodDob" & _gsUporabnik, "P") = True Then
                                    _hDaN._BrisiQuery("QP_prodDob" & _gsUporabnik)
                                End If
                            End Using

                            Using _hdaQnov As New HDABase("P", 120)
                                _hdaQnov._sSQL = _sQuery
                                _hdaQnov._KreirajQuery("QP_prodDob" & _gsUporabnik, _sQuery)

                            End Using
                        Else
                            _Naredi_Qdef(_Pg._sTabelaDic, _Pg, Nothing, "")
                        End If

                    End If
                End If
                ' The MDI parent is set before Show so the chart opens inside the main window. The
                ' size is given before maximizing.
                _Gf.MdiParent = _MDIParent
                _Gf.Width = _MDIParent.Width
                _Gf.Height = _MDIParent.Height - 40
                _Gf.WindowState = FormWindowState.Maximized
                ' The chart receives the caller's _sDic rather than the dialog's table name.
                _Gf._sTabelaDic = _sDic
                _Gf._sOpis = _sOpis

                _Gf.Show()
            End If
        Catch ex As Exception
            ' Both the message and the full exception text are logged. Nothing is rethrown, so a
            ' failure simply means no chart appears.
            _HisLog((ex.Message & "/" & ex.ToString), False)
        Finally
            ' This runs on every path, including after the cancel branch has already closed and
            ' disposed the dialog.
            _Pg.Close()
            _Pg.Dispose()
            _Pg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Handles the stock charts from the ZALOGAGRAF dictionary, with one check-box group always
    ''' loaded. Only the end date affects the description and the chart.
    ''' </summary>
    Public Sub _ZalogaGrafi(ByVal _sDic As String)


        Dim _Gf As New GrafiForma
        Dim _Pg As New PreglediPogoji
        Dim _sDatumOd As String = ""
        Dim _sDatumDo As String = ""
        Dim _sOpis As String = ""

        Try
            _Pg._sTabelaDic = "ZALOGAGRAF"


            Using _hDa As New HDABase("D", 120)
                _hDa._sSQL = "select * from " & _Pg._sTabelaDic & " where tip='P_Forma'"

                _hDa._FillDataReader()
                If _hDa._objDataReader.Read Then
                    _Pg.Width = IIf(_hDa._objDataReader.Item("Width") > _MDIParent.Width, _MDIParent.Width - 50, _hDa._objDataReader.Item("Width"))
                    _Pg.Height = IIf(_hDa._objDataReader.Item("Height") > _MDIParent.Height, _MDIParent.Height - 50, _hDa._objDataReader.Item("Height"))
                    If _Pg.Top = 0 Then
                        _Pg.Top = (_MDIParent.Height - _Pg.Height) / 2
                    Else
                        _Pg.Top = If(_Pg.Top + _Pg.Height + _MDIParent.Height = 0, _Pg.Top + _Pg.StatusStrip1.Height, IIf(_Pg.Top - _Pg.Height < 0, (_MDIParent.Height - _Pg.Height) / 2, _Pg.Top - _Pg.Height))
                    End If
                    If _Pg.Left = 0 Then
                        _Pg.Left = (_MDIParent.Width - _Pg.Width) / 2
                    Else
                        _Pg.Left = IIf(_Pg.Left + _Pg.Width > _MDIParent.Width, (_MDIParent.Width - _Pg.Width) / 2, _Pg.Left)
                    End If
                    _Pg.Text = _hDa._objDataReader.Item("opis")
                End If
            End Using

            _Nalozi_HiText("P_HiText", _Pg._sTabelaDic, _Pg, False, Nothing, _Pg._objPanelZgornji, Nothing)
            _Nalozi_Check("P_CheckBox1", _Pg._sTabelaDic, _Pg, "P_CheckBoxGroupBox1", _Pg._objPanelZgornji)
            _Nalozi_Command("P_Button", _Pg._sTabelaDic, _Pg, Nothing, _Pg._objPanelSpodnji)

            _Pocisti_Hitext(_Pg)
            _Pg._Preusmeritve()

            _Pg.ShowDialog()
            If Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "PREKINI" Then
                _Pg.Close()
                _Pg.Dispose()
            ElseIf Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "NAPREJ" Then
                _sDatumOd = _Vrni_IndexHItext(0, _Pg)._Vsebina
                _sDatumDo = _Vrni_IndexHItext(1, _Pg)._Vsebina
                Dim _ddoD As Date

                ' The end date is converted with the current culture and shown as "  dne:" plus
                ' that date. Without an end date, today's short date is shown. Text that is not a
                ' date throws on the conversion.
                If _sDatumDo <> "" Then
                    _ddoD = _sDatumDo
                    _sOpis = "  dne:" & _ddoD
                Else
                    _sOpis = "  dne:" & FormatDateTime(Now.Date, DateFormat.ShortDate)
                End If

                ' Same rule as in the sales charts: a checked box gives the chart a filter plus
                ' the _bPoPosolovalncah flag, and an unchecked box gives a query definition.
                If _VrniVred_ChekBox(0, "P_CheckBox1", _Pg) = True Then
                    _Gf._sWhere = ""
                    _Skupni_pogoj(_Pg, "<<>>", _Gf._sWhere, "", "")
                    If _Gf._sWhere <> "" Then
                        _Gf._sWhere = " and " & _Gf._sWhere
                    End If
                    _Gf._bPoPosolovalncah = True
                Else
                    _Naredi_Qdef(_Pg._sTabelaDic, _Pg, Nothing, "")
                End If

                _Gf._bZalPoMesecGrup = False
                ' The end date goes to the chart in SQL form. When the field is empty, an empty
                ' string is what gets converted.
                _Gf._sDoDatum = _PretvoriV_SQLDatum(_sDatumDo, False)
                _Gf.MdiParent = _MDIParent
                _Gf.Width = _MDIParent.Width
                _Gf.Height = _MDIParent.Height - 40
                _Gf.WindowState = FormWindowState.Maximized
                _Gf._sTabelaDic = _sDic
                _Gf._sOpis = _sOpis

                _Gf.Show()
            End If
        Catch ex As Exception
            _HisLog((ex.Message & "/" & ex.ToString), False)
        Finally
            _Pg.Close()
            _Pg.Dispose()
            _Pg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Handles the purchase charts from the P_PREJEMMOPT dictionary. The filter string is always
    ''' built, whatever the check box shows.
    ''' </summary>
    Public Sub _NabavaGrafi(ByVal _sDic As String)


        Dim _Gf As New GrafiForma
        Dim _Pg As New PreglediPogoji
        Dim _sDatumOd As String = ""
        Dim _sDatumDo As String = ""
        Dim _sOpis As String = ""

        Try
            _Pg._sTabelaDic = "P_PREJEMMOPT"


            Using _hDa As New HDABase("D", 120)
                _hDa._sSQL = "select * from " & _Pg._sTabelaDic & " where tip='P_Forma'"

                _hDa._FillDataReader()
                If _hDa._objDataReader.Read Then
                    _Pg.Width = IIf(_hDa._objDataReader.Item("Width") > _MDIParent.Width, _MDIParent.Width - 50, _hDa._objDataReader.Item("Width"))
                    _Pg.Height = IIf(_hDa._objDataReader.Item("Height") > _MDIParent.Height, _MDIParent.Height - 50, _hDa._objDataReader.Item("Height"))
                    ' The dialog is made 90 shorter after clamping. For example, stored 700 in an
                    ' 800-high parent gives 610.
                    _Pg.Height = _Pg.Height - 90
                    If _Pg.Top = 0 Then
                        _Pg.Top = (_MDIParent.Height - _Pg.Height) / 2
                    Else
                        _Pg.Top = If(_Pg.Top + _Pg.Height + _MDIParent.Height = 0, _Pg.Top + _Pg.StatusStrip1.Height, IIf(_Pg.Top - _Pg.Height < 0, (_MDIParent.Height - _Pg.Height) / 2, _Pg.Top - _Pg.Height))
                    End If
                    If _Pg.Left = 0 Then
                        _Pg.Left = (_MDIParent.Width - _Pg.Width) / 2
                    Else
                        _Pg.Left = IIf(_Pg.Left + _Pg.Width > _MDIParent.Width, (_MDIParent.Width - _Pg.Width) / 2, _Pg.Left)
                    End If
                    _Pg.Text = _hDa._objDataReader.Item("opis")
                End If
            End Using

            _Nalozi_HiText("P_HiText", _Pg._sTabelaDic, _Pg, False, Nothing, _Pg._objPanelZgornji, Nothing)
            ' P_PREJEMMOPTGRAF gets no check-box group, and every other value loads group 2.
            If _sDic = "P_PREJEMMOPTGRAF" Then
            Else
                _Nalozi_Check("P_CheckBoxGraf2", _Pg._sTabelaDic, _Pg, "P_CheckBoxGrafGroupBox2", _Pg._objPanelZgornji)
            End If

            _Nalozi_Command("P_Button", _Pg._sTabelaDic, _Pg, Nothing, _Pg._objPanelSpodnji)
            _Pocisti_Hitext(_Pg)
            _Pg._Preusmeritve()

            _Pg.ShowDialog()
            ' Tag is compared as written, without the upper-casing and '&' removal used in the
            ' other methods. Only the exact text "Naprej" continues, and every other value goes
            ' straight to Finally.
            If _Pg.Tag = "Naprej" Then
                _sDatumOd = _Vrni_IndexHItext(0, _Pg)._Vsebina
                _sDatumDo = _Vrni_IndexHItext(1, _Pg)._Vsebina
                If _sDatumOd <> "" And _sDatumDo <> "" Then
                    If Year(_sDatumOd) <> Year(_sDatumDo) Then
                        _sOpis = "  LETO: " & Year(_sDatumOd) & "-" & Year(_sDatumDo)
                    Else
                        _sOpis = "  LETO: " & Year(_sDatumOd)
                    End If
                ElseIf _sDatumOd <> "" Then
                    _sOpis = "  LETO: " & Year(_sDatumOd) & "-"
                ElseIf _sDatumDo <> "" Then
                    _sOpis = "  LETO: * do " & Year(_sDatumDo)
                End If


                ' Unlike the sales and stock charts, the filter is built before the check box is
                ' tested, so the chart receives it on both branches.
                _Gf._sWhere = ""
                _Skupni_pogoj(_Pg, "<<>>", _Gf._sWhere, "", "")
                If _Gf._sWhere <> "" Then
                    _Gf._sWhere = " and " & _Gf._sWhere
                End If
                If _VrniVred_ChekBox(0, "P_CheckBoxGraf2", _Pg) = True Then
                    _Gf._bPoPosolovalncah = True
                Else
                    ' The definitions are always written for the literal P_PREJEMMOPT table,
                    ' whatever _sDic is.
                    _Naredi_Qdef("P_PREJEMMOPT", _Pg, Nothing, "")
                    _Naredi_TabDef("P_PREJEMMOPT", _Pg, Nothing)
                End If

                _Gf.MdiParent = _MDIParent
                _Gf.Width = _MDIParent.Width
                _Gf.Height = _MDIParent.Height - 40
                _Gf.WindowState = FormWindowState.Maximized
                _Gf._sTabelaDic = _sDic
                _Gf._sOpis = _sOpis

                _Gf.Show()
            End If
        Catch ex As Exception
            _HisLog((ex.Message & "/" & ex.ToString), False)
        Finally
            _Pg.Close()
            _Pg.Dispose()
            _Pg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens a chart whose dialog dictionary is chosen by the caller. The parameter is untyped and
    ''' holds the table name used both for the dialog and for the chart.
    ''' </summary>
    Public Sub _GrafiKnj(ByVal _sImedica)


        Dim _Gf As New GrafiForma
        Dim _Pg As New PreglediPogoji
        Dim _sDatumOd As String = ""
        Dim _sDatumDo As String = ""
        Dim _sOpis As String = ""

        Dim _bPredano As Boolean = False

        Try
            _Pg._sTabelaDic = _sImedica

            Using _hDa As New HDABase("D", 120)
                _hDa._sSQL = "select * from " & _Pg._sTabelaDic & " where tip='P_Forma'"

                _hDa._FillDataReader()
                If _hDa._objDataReader.Read Then
                    _Pg.Width = IIf(_hDa._objDataReader.Item("Width") > _MDIParent.Width, _MDIParent.Width - 50, _hDa._objDataReader.Item("Width"))
                    _Pg.Height = IIf(_hDa._objDataReader.Item("Height") > _MDIParent.Height, _MDIParent.Height - 50, _hDa._objDataReader.Item("Height"))
                    If _Pg.Top = 0 Then
                        _Pg.Top = (_MDIParent.Height - _Pg.Height) / 2
                    Else
                        _Pg.Top = If(_Pg.Top + _Pg.Height + _MDIParent.Height = 0, _Pg.Top + _Pg.StatusStrip1.Height, IIf(_Pg.Top - _Pg.Height < 0, (_MDIParent.Height - _Pg.Height) / 2, _Pg.Top - _Pg.Height))
                    End If
                    If _Pg.Left = 0 Then
                        _Pg.Left = (_MDIParent.Width - _Pg.Width) / 2
                    Else
                        _Pg.Left = IIf(_Pg.Left + _Pg.Width > _MDIParent.Width, (_MDIParent.Width - _Pg.Width) / 2, _Pg.Left)
                    End If
                    _Pg.Text = _hDa._objDataReader.Item("opis")
                End If
            End Using

            _Nalozi_HiText("P_HiText", _Pg._sTabelaDic, _Pg, False, Nothing, _Pg._objPanelZgornji, Nothing)
            _Nalozi_Command("P_Button", _Pg._sTabelaDic, _Pg, Nothing, _Pg._objPanelSpodnji)

            _Pocisti_Hitext(_Pg)
            _Pg._Preusmeritve()
            ' Runs after the fields are cleared, so whatever it sets survives into the shown
            ' dialog.
            _PrivzeteVrednostiHiText(_Pg._sTabelaDic, _Pg)


            _Pg.ShowDialog()
            If Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "PREKINI" Then
                _Pg.Close()
                _Pg.Dispose()
            ElseIf Replace(_Pg.Tag.ToString.ToUpper, "&", "") = "NAPREJ" Then
                _Gf._sWhere = ""
                _Skupni_pogoj(_Pg, "<<>>", _Gf._sWhere, "", "")
                ' The "<<>>" separator markers are removed from the filter before the " and "
                ' prefix is added.
                _Gf._sWhere = Replace(_Gf._sWhere, "<<>>", "")
                If _Gf._sWhere <> "" Then
                    _Gf._sWhere = " and " & _Gf._sWhere
                End If
                _Gf._sTabelaDic = _sImedica
                _Gf.MdiParent = _MDIParent
                ' The chart keeps a reference to the filter dialog. Once the chart is shown, Finally
                ' leaves it, so the dialog is not closed or disposed on this path.
                _Gf._objPogForma = _Pg
                _Gf.Width = _MDIParent.Width
                _Gf.Height = _MDIParent.Height - 40
                _Gf.WindowState = FormWindowState.Maximized
                ' No period text is built here, so the chart receives an empty description.
                _Gf._sOpis = _sOpis

                _Gf.Show()
                ' The flag is set only after Show succeeds. If anything earlier throws, Finally
                ' still closes and disposes the dialog.
                _bPredano = True
            End If
        Catch ex As Exception
            _HisLog((ex.Message & "/" & ex.ToString), False)
        Finally
            ' The dialog is released only when the chart did not take it over, because the chart
            ' keeps using it.
            If Not _bPredano Then
                _Pg.Close()
                _Pg.Dispose()
                _Pg = Nothing
            End If
        End Try
    End Sub
End Module
