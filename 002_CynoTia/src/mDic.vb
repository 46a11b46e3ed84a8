' Builds a form's input layout at run time from definition rows. Rows of type F4_TabControl become
' tab pages, the first F4_TabControlNast row sets where the tabs sit, and rows matching the
' caller's filter type become HiText input controls or, for a few data fields, RichTextBox
' editors. Rows come either from a query on the named table or from a DataTable the caller already
' loaded. Each row's TOP, LEFT and width columns, multiplied by _gnVelikostFonta, give position
' and size, and global settings read through _VARGLOB decide which rows are built, decimal counts
' and field lengths. Form layout is suspended for the whole build and resumed in Finally, and any
' exception is only logged.
Imports System.Net.WebClient
Imports System.Drawing
Imports Microsoft.Office.Interop

Partial Module mDic


    ''' <summary>
    ''' Builds the controls for one filter type on _objForma. _sTipFiltra selects field rows by
    ''' their tip column, and _sTabela names the table queried when _objDicDT is Nothing. bUporTab
    ''' chooses tab-page placement. When tabs are wanted and _objTabConP is Nothing, a new
    ''' TabControl is made and added to _objPanel or the form; a passed _objTabConP is reused with
    ''' its existing pages. Nothing is returned, so the caller sees the result only as controls
    ''' added to its form, panel or tab pages.
    ''' </summary>
    Public Sub _Nalozi_HiText(ByVal _sTipFiltra As String, _
                          ByVal _sTabela As String, ByVal _objForma As Object, ByVal bUporTab As Boolean, _
                          Optional ByRef _objTabConP As TabControl = Nothing, _
                          Optional ByRef _objPanel As Panel = Nothing, _
                          Optional ByRef _objDicDT As DataTable = Nothing)

        'pred manj ali enako tabov uporabi to rutino
        Dim _oTabControl As System.Windows.Forms.TabControl
        Dim _oTabPage As System.Windows.Forms.TabPage
        ' Tab pages in creation order, or the passed control's pages in their order. A field row's
        ' tab value is used directly as an index into this list, so tab 2 means the third page.
        Dim _aTabPages As New ArrayList()

        Dim objHiText As HiText
        Dim rtbRtbOpombe As RichTextBox
        ' Every control built in this call, in row order. A row is either skipped before anything
        ' is added, or it adds exactly one control and then advances _nIndexTab, so
        ' _aKontrole(_nIndexTab) is always the control just added.
        Dim _aKontrole As New ArrayList

        ' Holds the row's globnast setting. True means the row is built; False with a non-empty
        ' globnast means the row is skipped.
        Dim _bSkrito As Boolean

        Dim dLeft As Integer
        Dim dTop As Integer

        Dim _FORMAT_ARRAY As Array

        Dim y As Integer
        Dim _nIndexTab As Integer

        ' First ';'-separated part of a row's NumberFormat; _oTmpNumberFormatDec holds the second.
        ' The variable is also reused for the default text of date and time fields.
        Dim _oTmpNumberFormat As String

        Dim _oTmpNumberFormatDec As String
        ' Length override read from the global setting named in NASTDOLZINA; zero means no
        ' override.
        Dim _izstalce As Integer

        Dim _NAST As DataRow()
        Dim _DT As New DataTable
        ' Decimal count for the price fields special-cased below; it stays 2 unless STDECZDDVHB is
        ' greater than 2.
        Dim _gnDecNumber As Integer = 2

        Try

            ' _objForma is declared Object, so this and every other call on it are late bound. It
            ' must expose SuspendLayout, ResumeLayout, Controls, Height and Width. The matching
            ' ResumeLayout sits in Finally, so layout is resumed even when the build fails.
            _objForma.SuspendLayout()

            _nIndexTab = 0

            ' With STDECZDDVHB at 4, the later formats become "###,##0." & Right("000000", 4) =
            ' "###,##0.0000". Values of 2 or less leave the default 2.
            If _VARGLOB("STDECZDDVHB", "N", Nothing, False) > 2 Then _gnDecNumber = _VARGLOB("STDECZDDVHB", "N", Nothing, False)
            ' Decimal count used for fields marked with the C option in NumberFormat; a zero
            ' setting falls back to 2.
            Dim _STEVDEC_0_7 As Integer = _VARGLOB("IZSTDECCENA", "N", Nothing, False)
            If _STEVDEC_0_7 = 0 Then _STEVDEC_0_7 = 2

            ' A new TabControl is built only when tabs are wanted and the caller passed none.
            ' Otherwise the passed control is used, or no tab control at all.
            If bUporTab = True And _objTabConP Is Nothing Then
                _oTabControl = New System.Windows.Forms.TabControl
                _oTabControl.SuspendLayout()

                If bUporTab = True And _objTabConP Is Nothing Then
                    If Not _objPanel Is Nothing Then
                        _objPanel.Controls.Add(_oTabControl)
                    Else
                        _objForma.Controls.Add(_oTabControl)
                    End If
                End If
                ' Definition rows are read from the database only when the caller gave no
                ' DataTable; with _objDicDT the same filters are applied in memory. In that case
                ' rows come in table order, because Select is called without a sort expression,
                ' while the query sorts by tab and zapst.
                If _objDicDT Is Nothing Then
                    Using _hda = New HDABase("D", 120)

                        _hda._sSQL = "select * from " & _sTabela & " where " & _
                               " tip='F4_TabControl' order by tab,zapst"
                        _hda._FillDataTable(_DT)
                    End Using
                    _NAST = _DT.Select()
                Else
                    _NAST = _objDicDT.Select("tip='F4_TabControl'")
                End If
                _nIndexTab = 0


                'kreiraj vse tab-e
                For y = 0 To UBound(_NAST, 1)

                    ' One page per F4_TabControl row. With no such rows the new control has no
                    ' pages, and any field row placed on a tab then throws on the page index,
                    ' which the Catch logs.
                    _oTabPage = New System.Windows.Forms.TabPage
                    _oTabPage.Name = "HisTabPage"
                    _oTabPage.Padding = New System.Windows.Forms.Padding(3)
                    _oTabPage.TabIndex = _nIndexTab
                    ' The tab caption is the OPIS text passed through _Prevedi.
                    _oTabPage.Text = _Prevedi(_NAST(y).Item("OPIS").ToString)
                    _oTabPage.UseVisualStyleBackColor = True
                    _aTabPages.Add(_oTabPage)
                    ' Adds the page just appended, since _nIndexTab equals its position in
                    ' _aTabPages.
                    _oTabControl.Controls.Add(_aTabPages(_nIndexTab))
                    _nIndexTab = _nIndexTab + 1

                Next
                _NAST = Nothing
                If _objDicDT Is Nothing Then
                    ' Clear drops the rows but keeps the columns, so the same DataTable can be
                    ' refilled by the next query on the same table.
                    _DT.Clear()
                    Using _hda = New HDABase("D", 120)

                        _hda._sSQL = "select * from " & _sTabela & " where " & _
                               " tip='F4_TabControlNast' order by zapst"
                        _hda._FillDataTable(_DT)
                    End Using
                    _NAST = _DT.Select()
                Else
                    _NAST = _objDicDT.Select("tip='F4_TabControlNast'")
                End If


                ' Alignment is read from the first row when at least one row exists. With
                ' none, the tabs stay at the top.
                If UBound(_NAST, 1) >= 0 Then
                    _oTabControl.Location = New System.Drawing.Point(0, 0)
                    ' Height leaves 90 pixels of the form below the tabs: a 600-pixel form gives
                    ' 490.
                    _oTabControl.Height = _objForma.Height - 90
                    _oTabControl.Width = _objForma.Width


                    ' 1 gives Bottom, 2 Left and 3 Right; any other value keeps the default Top.
                    ' Only the first row is read, even when more exist.
                    If _NAST(0).Item("alignment") = 1 Then
                        _oTabControl.Alignment = System.Windows.Forms.TabAlignment.Bottom
                    ElseIf _NAST(0).Item("alignment") = 2 Then
                        _oTabControl.Alignment = System.Windows.Forms.TabAlignment.Left
                    ElseIf _NAST(0).Item("alignment") = 3 Then
                        _oTabControl.Alignment = System.Windows.Forms.TabAlignment.Right
                    End If
                Else
                    _oTabControl.Location = New System.Drawing.Point(0, 0)
                    _oTabControl.Height = _objForma.Height - 90
                    _oTabControl.Width = _objForma.Width

                End If
                _oTabControl.Width = _objForma.Width

                _oTabControl.Name = "HisTabControl"
                _oTabControl.SelectedIndex = 0

                ' Inside a panel the control fills it. On the form it is anchored only to the left
                ' edge, so it keeps its size when the form is resized.
                If Not _objPanel Is Nothing Then
                    _oTabControl.Dock = System.Windows.Forms.DockStyle.Fill
                Else
                    _oTabControl.Anchor = System.Windows.Forms.AnchorStyles.Left
                End If
                _oTabControl.TabIndex = 0
                _oTabControl.AllowDrop = True
                _oTabControl.CausesValidation = False
                _oTabControl.Cursor = System.Windows.Forms.Cursors.Default
                _oTabControl.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                _oTabControl.Multiline = True
                _oTabControl.ShowToolTips = True
                _oTabControl.TabStop = False
                _oTabControl.Visible = True
                ' Fixed tab header size of 300 by 30 pixels; with Multiline set, tabs that do not
                ' fit wrap into further rows.
                _oTabControl.ItemSize = New System.Drawing.Size(300, 30)
                _oTabControl.ResumeLayout()
            Else
                ' A passed TabControl's pages are collected so that field rows can address them by
                ' index. When bUporTab is False, placement later ignores these pages. When none is
                ' passed and tabs are not wanted, _aTabPages stays empty.
                If Not _objTabConP Is Nothing Then
                    _oTabControl = _objTabConP
                    For _nIndexTab = 0 To _objTabConP.TabPages.Count - 1
                        _aTabPages.Add(_objTabConP.TabPages.Item(_nIndexTab))
                    Next
                Else
                    _oTabControl = Nothing
                End If
            End If

            ' Field rows for the requested type, sorted by zapst when they come from the query.
            _NAST = Nothing
            If _objDicDT Is Nothing Then
                _DT.Clear()
                Using _hda = New HDABase("D", 120)

                    ' Single quotes in the filter value are doubled so it stays one SQL string
                    ' literal: a filter O'X becomes 'O''X'. The table name is inserted as given.
                    _hda._sSQL = "select * from " & _sTabela & " where " & _
                           " tip='" & Replace(_sTipFiltra, "'", "''") & "' " & _
                           " order by zapst"
                    _hda._FillDataTable(_DT)
                End Using
                _NAST = _DT.Select()
            Else
                ' The DataTable filter expression also uses quoted literals, so the same quote
                ' doubling applies here.
                _NAST = _objDicDT.Select("tip='" & Replace(_sTipFiltra, "'", "''") & "'")
            End If

            _nIndexTab = 0

            ' One control per row, unless its globnast setting is off.
            For y = 0 To UBound(_NAST, 1)

                ' globnast names a logical global setting; an empty column means the row is always
                ' built.
                If _NAST(y).Item("globnast").ToString <> "" Then
                    _bSkrito = _VARGLOB(_NAST(y).Item("globnast").ToString, "L", Nothing, False)
                Else
                    _bSkrito = False
                End If

                ' Skipped rows jump past both adding a control and advancing _nIndexTab, which
                ' keeps _aKontrole and _nIndexTab in step.
                If _NAST(y).Item("globnast").ToString <> "" And _bSkrito = False Then
                    GoTo skip
                End If
                ' And binds tighter than Or. KONEC and KONEC_MAIL therefore always get a
                ' RichTextBox, and Y_NAZIV gets one only when RTB_DGV_STOLPEC is on; every other
                ' field becomes a HiText.
                If _NAST(y).Item("DataField").ToString = "KONEC" Or _NAST(y).Item("DataField").ToString = "KONEC_MAIL" Or _
                    _NAST(y).Item("DataField").ToString = "Y_NAZIV" And _VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False) Then
                    rtbRtbOpombe = New System.Windows.Forms.RichTextBox()
                    Dim contextMenu1 As System.Windows.Forms.ContextMenu
                    Dim menuItem1 As System.Windows.Forms.MenuItem
                    Dim menuItem2 As System.Windows.Forms.MenuItem
                    Dim menuItem3 As System.Windows.Forms.MenuItem
                    Dim menuItem4 As System.Windows.Forms.MenuItem
                    ' Names differ only for KONEC_MAIL; a KONEC box and a Y_NAZIV box on one form
                    ' would share the name RichTextBox.
                    If _NAST(y).Item("DataField").ToString = "KONEC_MAIL" Then rtbRtbOpombe.Name = "RichTextBox2" Else rtbRtbOpombe.Name = "RichTextBox"

                    rtbRtbOpombe.Multiline = True
                    rtbRtbOpombe.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                    Or System.Windows.Forms.AnchorStyles.Left) _
                                    Or System.Windows.Forms.AnchorStyles.Right

                    rtbRtbOpombe.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
                    contextMenu1 = New System.Windows.Forms.ContextMenu()
                    menuItem1 = New System.Windows.Forms.MenuItem("Izreži")
                    menuItem2 = New System.Windows.Forms.MenuItem("Kopiraj-SAMO TEXT")
                    menuItem3 = New System.Windows.Forms.MenuItem("Kopiraj-OBLIKOVANO")
                    menuItem4 = New System.Windows.Forms.MenuItem("Prilepi")

                    ' The same CMenuRTBClick handler serves all four menu items.
                    AddHandler menuItem1.Click, AddressOf CMenuRTBClick
                    AddHandler menuItem2.Click, AddressOf CMenuRTBClick
                    AddHandler menuItem3.Click, AddressOf CMenuRTBClick
                    AddHandler menuItem4.Click, AddressOf CMenuRTBClick

                    contextMenu1.MenuItems.Add(menuItem1)
                    contextMenu1.MenuItems.Add(menuItem2)
                    contextMenu1.MenuItems.Add(menuItem3)
                    contextMenu1.MenuItems.Add(menuItem4)
                    rtbRtbOpombe.ContextMenu = contextMenu1

                    With rtbRtbOpombe
                        .TabStop = True
                        .TabIndex = _NAST(y).Item("ZAPST")
                        ' Height and width come from the row's Height and sirinavnosa columns
                        ' times the _gnVelikostFonta scale.
                        .Height = _NAST(y).Item("Height") * _gnVelikostFonta
                        .Width = _NAST(y).Item("sirinavnosa") * _gnVelikostFonta
                        .Visible = True
                        ' The box starts after the description column: LEFT 10 and sirinaopisa 100
                        ' at scale 1 give 110.
                        dLeft = (_NAST(y).Item("LEFT") + _NAST(y).Item("sirinaopisa")) * _gnVelikostFonta
                        ' Rows are 24 pixels apart before scaling: TOP 1 gives 2, TOP 2 gives 26,
                        ' TOP 3 gives 50.
                        dTop = (22 * (_NAST(y).Item("TOP") - 1) + (2 * _NAST(y).Item("TOP")))
                        dTop = dTop * _gnVelikostFonta
                        ' The box sits 35 pixels below the scaled row top and loses 35 pixels of
                        ' height. For the listed tables the form's toolstrip is placed at the row
                        ' top, inside that gap.
                        .Location = New System.Drawing.Point(dLeft, dTop + 35)
                        .Height = .Height - 35
                    End With

                    ' For these tables the form's toolstrip is placed at the row position above
                    ' the box. A SifrantF4 form uses _objTS2 for KONEC_MAIL and _objTS otherwise,
                    ' and moves it onto the row's tab page when tabs are used; without tabs it
                    ' always moves _objTS. Any other form is cast to SplosnaRTF, and a form of
                    ' another type makes the cast throw, ending the build in the Catch.
                    If _sTabela = "GLAVA" Or _sTabela = "BLAGO" Or _sTabela = "BLAGO_GR" Or _sTabela = "BLAGO_ENOST" Then
                        If _objForma.GetType.Name = "SifrantF4" Then
                            If bUporTab = True Then
                                If _NAST(y).Item("DataField").ToString = "KONEC_MAIL" Then
                                    ' On a tab page the box is anchored only top-left. This
                                    ' replaces the four-side anchor set above, so the box no
                                    ' longer stretches with its page.
                                    rtbRtbOpombe.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                                    DirectCast(_objForma, SifrantF4)._objTS2.Visible = True
                                    DirectCast(_objForma, SifrantF4)._objTS2.Location = New System.Drawing.Point(dLeft, dTop)
                                    _aTabPages(_NAST(y).Item("tab")).Controls.Add(DirectCast(_objForma, SifrantF4)._objTS2)
                                Else
                                    rtbRtbOpombe.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                                    DirectCast(_objForma, SifrantF4)._objTS.Visible = True
                                    DirectCast(_objForma, SifrantF4)._objTS.Location = New System.Drawing.Point(dLeft, dTop)
                                    _aTabPages(_NAST(y).Item("tab")).Controls.Add(DirectCast(_objForma, SifrantF4)._objTS)
                                End If
                            Else
                                DirectCast(_objForma, SifrantF4)._objTS.Visible = True
                                DirectCast(_objForma, SifrantF4)._objTS.Location = New System.Drawing.Point(dLeft, dTop)
                            End If
                        Else
                            DirectCast(_objForma, SplosnaRTF)._objTS.Location = New System.Drawing.Point(dLeft, dTop)
                        End If
                    End If

                    ' Added before placement, so that _aKontrole(_nIndexTab) below refers to this
                    ' box.
                    _aKontrole.Add(rtbRtbOpombe)
                    If bUporTab = True Then
                        ' An empty tab or "0" puts the control on the first page; other values
                        ' index _aTabPages directly. A value past the last page throws into the
                        ' Catch, leaving the remaining rows unbuilt.
                        If _NAST(y).Item("tab").ToString <> "" And _NAST(y).Item("tab").ToString <> "0" Then
                            _aTabPages(_NAST(y).Item("tab")).Controls.Add(_aKontrole(_nIndexTab))
                        Else
                            _aTabPages(0).Controls.Add(_aKontrole(_nIndexTab))
                        End If

                    Else
                        If Not _objPanel Is Nothing Then
                            Call _objPanel.Controls.Add(_aKontrole(_nIndexTab))
                        Else
                            Call _objForma.Controls.Add(_aKontrole(_nIndexTab))
                        End If

                    End If
                Else
                    objHiText = New HiText
                    With objHiText
                        ' _Index is the control's position among the controls built in this call,
                        ' matching its slot in _aKontrole.
                        ._Index = _nIndexTab
                        ._Poravnava = _NAST(y).Item("Alignment")
                        ' Alignment 2 also marks the field as a check box.
                        If _NAST(y).Item("Alignment") = 2 Then ._CheckBox = True Else ._CheckBox = False
                        .TabIndex = _NAST(y).Item("ZAPST")
                        ._sDataField = _NAST(y).Item("datafield").ToString
                        ' With UPORTIPSTR on, a STRANKA field gets type K on the first list of
                        ' tables and D on the second; on other tables it stays unset. Only
                        ' HitraBlagajna is compared ignoring case.
                        If ._sDataField.ToUpper = "STRANKA" Then
                            If _VARGLOB("UPORTIPSTR", "L", Nothing, False) = True Then
                                If _sTabela = "HRACUN" Or _sTabela.ToUpper = "HITRABLAGAJNA" Or _sTabela = "NRACUN" Or _sTabela = "PREDRACUN" _
                                    Or _sTabela = "PONUDBA" Or _sTabela = "DOBAVNICA" Or _sTabela = "NAROCILOK" Then
                                    ._sTipStrankePolje = "K"
                                ElseIf _sTabela = "NAROCILOD" Or _sTabela = "PREJEMM" Or _sTabela = "PREJEM" Then
                                    ._sTipStrankePolje = "D"
                                End If

                            End If

                        End If
                        ._Opis = _Prevedi(_NAST(y).Item("opis").ToString)
                        If _NAST(y).Item("sirinaopisa").ToString <> "" Then
                            ._SirinaOpisa = _NAST(y).Item("sirinaopisa") * _gnVelikostFonta
                        End If
                        ' obvezno can only turn _bObvezno on; a false value leaves the control's
                        ' own default.
                        If _NAST(y).Item("obvezno") Then
                            ._bObvezno = True
                        End If
                        ._VrniPolje = _NAST(y).Item("vrnipolje").ToString
                        ._VrniOpis = _NAST(y).Item("vrniopis").ToString
                        ._F3Orderby = _NAST(y).Item("F3_ORDERBY").ToString
                        ._bJePregled = JeNul(_NAST(y).Item("PREGLED"), False)

                        ' NumberFormat holds a format and an optional option after ";".
                        ' "###,##0.00;C" gives format "###,##0.00" and option "C", while a value
                        ' without ";" gives an empty option.
                        _oTmpNumberFormat = Split(_NAST(y).Item("NumberFormat").ToString, ";")(0)
                        If _oTmpNumberFormat <> "" Then


                            If UBound(Split(_NAST(y).Item("NumberFormat").ToString, ";")) > 0 Then
                                _oTmpNumberFormatDec = Split(_NAST(y).Item("NumberFormat").ToString, ";")(1)
                            Else
                                _oTmpNumberFormatDec = ""
                            End If

                            ' The first character picks the field kind: D for date, H for time, >
                            ' for upper-case text, and anything else for a number or text pattern.
                            ' Date and time fields keep the whole string as their format.
                            If _oTmpNumberFormat.Substring(0, 1).ToUpper = "D" Then
                                ._NumberFormat = _oTmpNumberFormat.ToString
                                ._JeDatum = True
                                ._JeUra = False
                                ._uGumb.Visible = True


                                ' For dates, default DATE fills today's date and DATEPRVI fills
                                ' the text "01/01/" followed by _MyYear of today. Other defaults
                                ' leave _Init and _Vsebina unset here.
                                _oTmpNumberFormat = _NAST(y).Item("defaultvrednost").ToString
                                If _oTmpNumberFormat.ToUpper = "DATE" Then
                                    ._Init = "DATE"
                                    ._Vsebina = Now.Date
                                ElseIf _oTmpNumberFormat.ToUpper = "DATEPRVI" Then

                                    ._Init = "DATEPRVI"
                                    ._Vsebina = "01/01/" & _MyYear(Now.Date)
                                End If

                            ElseIf _oTmpNumberFormat.Substring(0, 1).ToUpper = "H" Then
                                ._NumberFormat = _oTmpNumberFormat.ToString
                                ._JeUra = True
                                ._JeDatum = False
                                _oTmpNumberFormat = _NAST(y).Item("defaultvrednost").ToString
                                ' Any non-empty default on a time field means the current time in
                                ' short-time format; the default's own text is not used.
                                If _oTmpNumberFormat <> "" Then
                                    ._Init = "TIME"
                                    ._Vsebina = FormatDateTime(Now, DateFormat.ShortTime)
                                End If

                            ElseIf _oTmpNumberFormat.Substring(0, 1) = ">" Then
                                ' A bare ">" only forces upper case and keeps the control's own
                                ' format; anything longer also becomes the format. The default
                                ' text is copied only to _Init.
                                If _oTmpNumberFormat.ToString <> ">" Then ._NumberFormat = _oTmpNumberFormat.ToString
                                ._uTextBox.CharacterCasing = CharacterCasing.Upper 'velike crke
                                If _NAST(y).Item("defaultvrednost").ToString <> "" Then
                                    ._Init = _NAST(y).Item("defaultvrednost").ToString
                                End If

                            ElseIf _oTmpNumberFormat.Substring(0, 1).ToString <> "" Then
                                ' Three table and field pairs use _gnDecNumber decimals when it
                                ' exceeds 2, ignoring the row's own format: 3 gives "###,##0.000".
                                ' Right returns the whole "000000" for counts of 6 or more, so the
                                ' format has at most six decimals.
                                If _sTabela = "HRACUN" And _NAST(y).Item("datafield").ToString.ToUpper = "PRODCENAZDDV" And _gnDecNumber > 2 Then
                                    ._NumberFormat = "###,##0." & Right("000000", _gnDecNumber)
                                    ._SteviloDecimalk = _gnDecNumber

                                ElseIf _sTabela = "PREJEM" And (_NAST(y).Item("datafield").ToString.ToUpper = "PRODCENADDV" Or _NAST(y).Item("datafield").ToString.ToUpper = "ZPRODCENADDV") And _gnDecNumber > 2 Then
                                    ._NumberFormat = "###,##0." & Right("000000", _gnDecNumber)
                                    ._SteviloDecimalk = _gnDecNumber
                                ElseIf _sTabela = "NRACUN" And (_NAST(y).Item("datafield").ToString.ToUpper = "CENAZDDV" Or _NAST(y).Item("datafield").ToString.ToUpper = "ZPRODCENADDV") And _gnDecNumber > 2 Then
                                    ._NumberFormat = "###,##0." & Right("000000", _gnDecNumber)
                                    ._SteviloDecimalk = _gnDecNumber
                                Else
                                    ' With the C option, a row decimal count at or below
                                    ' _STEVDEC_0_7 is raised to that setting. Stevdec 2 with the
                                    ' setting 4 gives "###,##0.0000" and 4 decimals, while stevdec
                                    ' 5 keeps the row format with 5 decimals. An empty stevdec
                                    ' leaves the row format and the control's own decimal count.
                                    If _oTmpNumberFormatDec.ToString.ToUpper = "C" Then
                                        ._NumberFormat = _oTmpNumberFormat.ToString
                                        If _NAST(y).Item("stevdec").ToString <> "" Then
                                            If _NAST(y).Item("stevdec") <= _STEVDEC_0_7 Then
                                                ._NumberFormat = "###,##0." & Right("000000", _STEVDEC_0_7)
                                                ._SteviloDecimalk = _STEVDEC_0_7
                                            Else
                                                ._SteviloDecimalk = _NAST(y).Item("stevdec")
                                            End If
                                        End If

                                    Else
                                        ' Without the C option the row format is kept, and
                                        ' stevdec, when given, sets only the decimal count.
                                        ._NumberFormat = _oTmpNumberFormat.ToString
                                        If _NAST(y).Item("stevdec").ToString <> "" Then
                                            ._SteviloDecimalk = _NAST(y).Item("stevdec")
                                        End If
                                    End If


                                End If

                                ' A default is converted with CDbl, so it must parse as a number
                                ' in the current culture or the Catch ends the build. Formats
                                ' starting "!@" never take the default. With no default, a field
                                ' with an empty SIFRANT and no "@" in its format starts at zero,
                                ' e.g. 0.00 for 2 decimals, using the current culture's separator.
                                If _NAST(y).Item("defaultvrednost").ToString <> "" And _
                                    Not Left(._NumberFormat, 2) = "!@" Then
                                    ._Init = CDbl(_NAST(y).Item("defaultvrednost").ToString)
                                ElseIf _NAST(y).Item("SIFRANT").ToString = "" And InStr(._NumberFormat, "@") = 0 Then
                                    ._Init = FormatNumber(0, ._SteviloDecimalk)
                                ElseIf Left(._NumberFormat, 2) = "!@" Then
                                    ._Init = ""
                                End If

                                ' The shown content follows the same zero and "!@" rules but never
                                ' takes the default value, so a numeric default reaches only
                                ' _Init.
                                If _NAST(y).Item("SIFRANT").ToString = "" And InStr(._NumberFormat, "@") = 0 Then
                                    ._Vsebina = FormatNumber(0, ._SteviloDecimalk)
                                ElseIf Left(._NumberFormat, 2) = "!@" Then
                                    ._Vsebina = ""
                                End If
                            Else
                                If ._Poravnava = HiText.Poravnave.Right Then
                                    If _NAST(y).Item("SIFRANT").ToString = "" Then
                                        ._Init = FormatNumber(0, ._SteviloDecimalk)
                                    End If
                                    If _NAST(y).Item("SIFRANT").ToString = "" Then
                                        ._Vsebina = FormatNumber(0, ._SteviloDecimalk)
                                    End If
                                Else
                                    ._Init = _NAST(y).Item("defaultvrednost").ToString
                                    ._Vsebina = ""
                                End If
                            End If
                        Else
                            ' Without a NumberFormat, a default is also copied to the content
                            ' unless it contains "</HiText". For check boxes the content becomes
                            ' "True" for any default except "0".
                            If _NAST(y).Item("defaultvrednost").ToString <> "" Then
                                ._Init = _NAST(y).Item("defaultvrednost").ToString
                                If InStr(objHiText._Init, "</HiText") = 0 Then
                                    ._Vsebina = ._Init
                                End If
                                If _NAST(y).Item("Alignment") = 2 Then
                                    If Not ._Init = "0" And Not ._Init = "" Then
                                        ._Vsebina = "True"
                                    Else
                                        ._Vsebina = "False"
                                    End If
                                End If
                            End If
                        End If

                        ' Keeps a copy of the starting content alongside _Vsebina.
                        ._sTmpVsebina = ._Vsebina

                        _izstalce = 0

                        ' With maxdolzina set and alignment not Full, the length is the absolute
                        ' value of maxdolzina. The global setting named in NASTDOLZINA replaces it
                        ' when that setting is nonzero.
                        If _NAST(y).Item("maxdolzina").ToString <> "" And Not ._Poravnava = HiText.Poravnave.Full Then
                            If _NAST(y).Item("NASTDOLZINA").ToString <> "" Then
                                _izstalce = _VARGLOB(_NAST(y).Item("NASTDOLZINA").ToString, "N", Nothing, False)
                            Else
                                _izstalce = 0

                            End If

                            ._NajvecjaDolzina = (Math.Abs(_NAST(y).Item("maxdolzina")))
                            If _izstalce <> 0 Then
                                ._NajvecjaDolzina = _izstalce
                            End If

                            ' A negative maxdolzina takes the width from sirinavnosa. The sign is
                            ' read from the row, not from the override.
                            If _NAST(y).Item("maxdolzina") < 0 Then

                                ._SirinaVnosa = _NAST(y).Item("sirinavnosa") * _gnVelikostFonta
                            Else
                                ' Otherwise width follows length, at scale 1: length 1 gives 23,
                                ' length 5 gives 60, length 8 with a lookup gives 74, and length
                                ' 20 gives 160. NASTDOLZINA set to DOLZINANAZIVAB forces 640.
                                If ._NajvecjaDolzina = 1 Then
                                    ._SirinaVnosa = 23 * _gnVelikostFonta
                                ElseIf ._NajvecjaDolzina < 7 Then
                                    ._SirinaVnosa = ._NajvecjaDolzina * 12 * _gnVelikostFonta
                                Else
                                    If ._NajvecjaDolzina < 9 And _NAST(y).Item("SIFRANT").ToString <> "" Then
                                        ._SirinaVnosa = (._NajvecjaDolzina * 8 * _gnVelikostFonta) + 10
                                    Else
                                        ._SirinaVnosa = ._NajvecjaDolzina * 8 * _gnVelikostFonta
                                        If _NAST(y).Item("NASTDOLZINA").ToString.ToUpper = "DOLZINANAZIVAB" Then
                                            ._SirinaVnosa = 640 * _gnVelikostFonta
                                        End If
                                    End If

                                End If
                            End If
                        Else
                            ' Full-aligned fields take their height from the row, and their width
                            ' is scaled by screen width against 1024: sirinavnosa 500 on a
                            ' 1920-pixel screen at scale 1 gives 937.5.
                            If ._Poravnava = HiText.Poravnave.Full Then
                                .Height = _NAST(y).Item("Height")


                                ._SirinaVnosa = ((_NAST(y).Item("sirinavnosa") * _gnVelikostFonta * Screen.PrimaryScreen.Bounds.Width) / 1024)


                                ' Only ZADEVA fields, or any field on PREJETA_IZDANAPOSTA, get a
                                ' length limit in this case.
                                If ._sDataField.ToUpper = "ZADEVA" Or _sTabela.ToUpper = "PREJETA_IZDANAPOSTA" Then
                                    ._NajvecjaDolzina = (Math.Abs(_NAST(y).Item("maxdolzina")))
                                End If
                            Else
                                ' Other fields without maxdolzina keep the control's default width
                                ' unless sirinavnosa is given.
                                If _NAST(y).Item("sirinavnosa").ToString <> "" Then
                                    ._SirinaVnosa = _NAST(y).Item("sirinavnosa") * _gnVelikostFonta
                                End If
                            End If

                        End If

                        ' The sign of sirinaopisapolja carries a second meaning: the width is its
                        ' absolute value, and a negative value sets _bLblSpodaj. An empty column
                        ' hides the code description label and gives it zero width.
                        If _NAST(y).Item("sirinaopisapolja").ToString <> "" Then
                            ._SirinaOpisaPolja = (Math.Abs(_NAST(y).Item("sirinaopisapolja"))) * _gnVelikostFonta


                            If _NAST(y).Item("sirinaopisapolja") < 0 Then
                                ._bLblSpodaj = True
                            End If
                        Else
                            ._SirinaOpisaPolja = 0
                            ._ulblOpisSifre.Visible = False

                        End If


                        ._OpisSifre = ""

                        ' After upper-casing, <<_GSLETOGK>> is replaced by the third and fourth
                        ' characters of _gsLetoGK, so "ABCD" gives "CD". A _gsLetoGK shorter than
                        ' four characters makes Substring throw.
                        ._Sifrant = _NAST(y).Item("SIFRANT").ToString.ToUpper.Replace("<<_GSLETOGK>>", _gsLetoGK.Substring(2, 2))

                        If ._JeDatum = True Then

                            ._uGumb.Visible = True
                            Dim BtnImage As Object

                            ' BtnImage is Object, so MakeTransparent is called late bound; magenta
                            ' pixels of the resource image become transparent.
                            BtnImage = My.Resources.Calendar_schedule

                            BtnImage.MakeTransparent(Color.Magenta)
                            ._uGumb.BackgroundImage = BtnImage
                            ._uGumb.BackgroundImageLayout = ImageLayout.Stretch
                            BtnImage = Nothing
                        End If
                        ._Pomoc = _Prevedi(_NAST(y).Item("pomoc").ToString)

                        ' A zero input width disables any field that is not a check box and resets
                        ' its TabIndex to 0. #PREDOGLED# fields stay enabled, but their text box
                        ' is disabled.
                        If ._SirinaVnosa = 0 And ._CheckBox = False Then
                            ._Enabled = False
                            .TabIndex = 0
                        ElseIf ._VrniPolje = "#PREDOGLED#" Then

                            ._uTextBox.Enabled = False

                        End If

                        ' BACKCOLOR only changes the description label's text colour, for FORE.RED
                        ' and FORE.GREEN; other values are ignored.
                        If _NAST(y).Item("BACKCOLOR").ToString <> "" Then
                            Select Case _NAST(y).Item("BACKCOLOR").ToString.ToUpper
                                Case "FORE.RED"
                                    ._ulblOpis.ForeColor = Color.Red

                                Case "FORE.GREEN"
                                    ._ulblOpis.ForeColor = Color.Green

                            End Select

                        End If

                        ' Lookup fields read their return columns again and show NOV when VrniOpis
                        ' is XKEY. They also get their own select text, upper-cased and with the
                        ' same <<_GSLETOGK>> substitution.
                        If _NAST(y).Item("SIFRANT").ToString <> "" Then

                            ._VrniPolje = _NAST(y).Item("VRNIPOLJE").ToString
                            ._VrniOpis = _NAST(y).Item("VRNIOPIS").ToString

                            If ._VrniOpis.ToString.ToUpper = "XKEY" Then
                                ._OpisSifre = "NOV"
                            End If
                            ._bDovoliNovoSifro = _NAST(y).Item("DOVOLINOVOSIFRO")

                            If _NAST(y).Item("c_select").ToString <> "" Then
                                ._Select = _NAST(y).Item("c_select").ToString.ToUpper.Replace("<<_GSLETOGK>>", _gsLetoGK.Substring(2, 2)) 'dodan sqlstring
                            End If
                        Else

                            ' Fields with neither a lookup nor a date get a zero-width button and
                            ' code label, which later keeps both out of the total width.
                            If ._JeDatum = False Then

                                ._uGumb.Width = 0
                                ._ulblOpisSifre.Width = 0
                            End If

                        End If
                        ' Scaling a width already set to zero keeps it zero.
                        ._uGumb.Height = ._uGumb.Height * _gnVelikostFonta
                        ._uGumb.Width = ._uGumb.Width * _gnVelikostFonta

                        ' A visible value of 0 still leaves the control shown; it is only
                        ' disabled, and the tab stop below follows _Enabled.
                        If _NAST(y).Item("visible") = 0 Then
                            ._Enabled = False
                        End If
                        .Visible = True
                        If ._Enabled = True Then
                            .TabStop = True
                        Else
                            .TabStop = False
                        End If

                        ' Full fields are 5 pixels taller than their text box. Both values are
                        ' unscaled here, and the outer height is scaled below.
                        If ._Poravnava = HiText.Poravnave.Full Then 'FULL ALIGN rtb
                            .Height = _NAST(y).Item("Height") + 5
                            ._uTextBox.Height = _NAST(y).Item("Height")

                        Else

                        End If

                        ' Several ';'-separated return descriptions get a label 22 pixels high per
                        ' part, except for XNAPOLNI and XVECPOLJ lists. "A;B;C" gives 66, and the
                        ' control grows by the difference from the old label height.
                        If InStr(._VrniOpis, ";") <> 0 And InStr(._VrniOpis.ToUpper, "XNAPOLNI") = 0 And InStr(._VrniOpis.ToUpper, "XVECPOLJ") = 0 Then
                            _FORMAT_ARRAY = Split(._VrniOpis, ";")
                            If _FORMAT_ARRAY.Length > 1 Then
                                ._ulblOpisSifre.TextAlign = System.Drawing.ContentAlignment.TopLeft
                                .Height = (.Height - ._ulblOpisSifre.Height) + (_FORMAT_ARRAY.Length * 22)
                                ._ulblOpisSifre.Height = 22 * _FORMAT_ARRAY.Length
                            End If
                        End If

                        ' Every outer height set above is unscaled; this is the single point where
                        ' the control height is scaled.
                        .Height = .Height * _gnVelikostFonta

                        ' These checks set unused parts to zero width. The running total they
                        ' build is replaced by the sum of part widths after them.
                        If ._SirinaVnosa Then
                            .Width = ._SirinaVnosa
                        Else
                            ._uTextBox.Width = 0
                        End If

                        If ._SirinaOpisaPolja Then
                            .Width = .Width + ._SirinaOpisaPolja
                        Else
                            ._ulblOpisSifre.Width = 0
                        End If

                        If ._SirinaOpisa Then
                            .Width = .Width + ._SirinaOpisa
                        Else
                            ._ulblOpis.Width = 0
                        End If

                        If ._uGumb.Width And ._uGumb.Visible = True Then
                            .Width = .Width + ._uGumb.Width + 25
                        Else
                            ._uGumb.Width = 0
                            .Width = .Width + 30 'samo zato da olepša potrebno bi bilo dodati sriko glede nato, da gumb samo pri datumih velja
                        End If

                        If ._uConCheckBox.Width <> 0 And ._bCheckBox = True Then
                            .Width = .Width + ._uConCheckBox.Width
                        Else
                            ._uConCheckBox.Width = 0
                        End If

                        ' The final width is the sum of the label, text box, button and code label
                        ' widths, plus the check box when it is visible.
                        .Width = ._ulblOpis.Width + ._uTextBox.Width + ._uGumb.Width + _
                                    ._ulblOpisSifre.Width + (IIf(._uConCheckBox.Visible, ._uConCheckBox.Width, 0))
                        ' Records the scaled height as _originalVisina.
                        ._originalVisina = .Height
                    End With

                    ' Every branch gives LEFT times the scale. Unlike the rich text box, the
                    ' description width is not added, since the HiText width includes its own
                    ' label.
                    If _izstalce Then
                        If _NAST(y).Item("LEFT") < 100 Then
                            dLeft = (_NAST(y).Item("LEFT") * _gnVelikostFonta)
                        Else
                            dLeft = (_NAST(y).Item("LEFT") * _gnVelikostFonta)
                        End If
                    Else
                        dLeft = (_NAST(y).Item("LEFT") * _gnVelikostFonta)
                    End If


                    ' Dok_Polje2 rows all go 22 pixels above the panel's bottom before scaling.
                    ' This needs _objPanel; without it the null reference ends the build in the
                    ' Catch.
                    If _sTipFiltra = "Dok_Polje2" Then 'spodnja vrstica
                        dTop = (_objPanel.Height - 22)
                    Else
                        If objHiText._Poravnava = HiText.Poravnave.Full Then
                            ' Both alignments use the same 24-pixel row spacing as the rich text
                            ' boxes.
                            dTop = (22 * (_NAST(y).Item("TOP") - 1) + (2 * _NAST(y).Item("TOP")))
                        Else
                            dTop = (22 * (_NAST(y).Item("TOP") - 1) + (2 * _NAST(y).Item("TOP")))

                        End If

                    End If


                    dTop = (dTop * _gnVelikostFonta)


                    objHiText.Location = New System.Drawing.Point(dLeft, dTop)

                    ' And binds tighter than Or: the first three tables are always enlarged,
                    ' CENIK_GP only for P_HiText_Prenos, and HitraBlagajna_GP only for
                    ' P_PoljeSpodaj. Size, text box font and width grow by half. The top is
                    ' multiplied too, so a control at 26 moves to 39.
                    If _sTabela.ToString = "HitraBlagajna_GPF5" Or _sTabela.ToString = "HitraBlagajna_TPF5" Or _
                        _sTabela.ToString = "Prenos_Blagajne_Na_Upravo_GP" Or _
                        _sTabela.ToString = "CENIK_GP" And _sTipFiltra = "P_HiText_Prenos" Or _
                        _sTabela.ToString = "HitraBlagajna_GP" And _sTipFiltra = "P_PoljeSpodaj" Then
                        objHiText.Size = New System.Drawing.Size(objHiText.Size.Width * 1.5, objHiText.Size.Height * 1.5)
                        objHiText.Location = New System.Drawing.Point(objHiText.Location.X, objHiText.Location.Y * 1.5)
                        objHiText._uGumb.Height = objHiText._uGumb.Height * 1.5
                        objHiText._uGumb.Width = objHiText._uGumb.Width * 1.5
                        objHiText._uTextBox.Font = New Font(objHiText._uTextBox.Font.Name, CSng(objHiText._uTextBox.Font.Size * 1.5), objHiText._uTextBox.Font.Style)
                        objHiText._uTextBox.Width = objHiText._uTextBox.Width * 1.5
                    End If


                    ' BESEDILO fields stretch in all directions with the form; the whole-control
                    ' anchor is applied both before and after _PremakniElemente.
                    If _NAST(y).Item("DataField").ToString = "BESEDILO" Then
                        objHiText._uTextBox.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                    Or System.Windows.Forms.AnchorStyles.Right

                        objHiText.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                   Or System.Windows.Forms.AnchorStyles.Left) _
                                    Or System.Windows.Forms.AnchorStyles.Right
                    End If

                    ' _PremakniElemente is called once sizes, fonts and location are final.
                    objHiText._PremakniElemente()

                    If _NAST(y).Item("DataField").ToString = "BESEDILO" Then
                        objHiText.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                    Or System.Windows.Forms.AnchorStyles.Left) _
                                    Or System.Windows.Forms.AnchorStyles.Right
                    End If

                    ' Placement follows the same rules as the rich text boxes: tab index first,
                    ' then panel, then form.
                    _aKontrole.Add(objHiText)

                    If bUporTab = True Then
                        If _NAST(y).Item("tab").ToString <> "" And _NAST(y).Item("tab").ToString <> "0" Then
                            _aTabPages(_NAST(y).Item("tab")).Controls.Add(_aKontrole(_nIndexTab))
                        Else
                            _aTabPages(0).Controls.Add(_aKontrole(_nIndexTab))
                        End If

                    Else
                        If Not _objPanel Is Nothing Then
                            Call _objPanel.Controls.Add(_aKontrole(_nIndexTab))
                        Else
                            Call _objForma.Controls.Add(_aKontrole(_nIndexTab))
                        End If

                    End If

                End If
                ' Reached only by built rows, so the counter equals the number of controls in
                ' _aKontrole.
                _nIndexTab = _nIndexTab + 1
skip:
            Next y


            If bUporTab = True Then
            End If
        Catch ex As Exception
            ' Any exception is logged with its full text and not rethrown. Controls added before
            ' it stay on the form, and the caller gets no signal.
            _HisLog(ex.ToString, False)
        Finally
            ' Only the local DataTable is cleared and disposed; a DataTable passed in _objDicDT is
            ' left as it was.
            _NAST = Nothing
            _DT.Clear()
            _DT.Dispose()
            _DT = Nothing
            _oTabControl = Nothing
            objHiText = Nothing
            _oTabPage = Nothing
            ' Resumes the layout suspended at the start, so the form lays out all added controls
            ' in one pass.
            _objForma.ResumeLayout()
        End Try

    End Sub



End Module
