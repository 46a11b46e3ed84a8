' Prepares the SifrantF4 edit form for the table named in _sTabeladic before it is shown.
' _Azuriraj reads the form's size, title, code-list name and select text from the row with tip
' 'F4_Forma', then lays out and translates the four standard buttons. It has mDic build the field
' controls and combos from the 'F4_Polje' and 'P_Combo' rows. Per-table names and AppVars._VARGLOB
' flags then adjust field defaults, mandatory flags and read-only grids on the tab pages, and
' 'F4_Button' rows can replace the standard buttons. Last, it either loads the record in
' _sVrednost through _Napolni or clears the fields and proposes the next free key for a new
' record.
Imports HlidacShranjevanjaNamespace
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing
Imports System.Math
Imports System
Imports System.Windows.Forms
Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole form in a fixed order. Size comes first because the button layout uses
    ''' Me.Width. The fields must be loaded before any _VrniHitext lookup, because those lookups
    ''' expect the fields to exist. _Preusmeritve and the record load run only after every control
    ''' is in place. _sTabeladic, _sVrednost, _sVrniKey and _bNeDovoliShraniinBrisi must already be
    ''' set by the caller. _sSifrant, _sSql, _sRTZamenjava1 and the grid fields are written here for
    ''' the rest of the class to use.
    ''' </summary>
    Public Sub _Azuriraj()
        ' c, e and h are used only while the tab-page grids are built, to hold the found tab
        ' control and the page being filled.
        Dim c() As Control
        Dim e As TabControl
        ' dt is reused as the schema table for each grid that gets built. It is set to a new
        ' instance before each fill.
        Dim dt As DataTable = Nothing
        Dim h As TabPage
        Try
            Dim i As Integer
            Dim skl As String
            Dim s As DataTable
            ' Resetting _sSql to an empty string means that, when no 'F4_Forma' row exists, the
            ' placeholder substitution further down is skipped instead of running on text left
            ' over from an earlier call.
            _sSql = ""
            ' The form description is read from the table named by _sTabeladic on the "D"
            ' connection. Only the first matching row is used; any further rows are ignored.
            Using n As New HDABase("D", 120)
                n._sSQL = "select * from " & _sTabeladic & " where tip='F4_Forma'"
                n._FillDataReader()
                If n._objDataReader.Read Then
                    ' Stored sizes are scaled by the global font size factor. For example, a
                    ' stored Height of 400 with _gnVelikostFonta 1.25 gives a form 500 pixels
                    ' high.
                    Me.Height = n._objDataReader("Height") * AppVars._gnVelikostFonta
                    Me.Width = n._objDataReader("Width") * AppVars._gnVelikostFonta
                    Me.Text = Prevodi._Prevedi(n._objDataReader("opis"))
                    ' A NULL "sifrant" column becomes an empty string through DBNull.ToString, not
                    ' Nothing. That sends the code to the ElseIf branch below rather than the Is
                    ' Nothing branch.
                    _sSifrant = n._objDataReader("sifrant").ToString
                    _sSql = n._objDataReader("c_select").ToString
                Else
                    ' With no description row, the title falls back to the upper-cased table name.
                    ' _sSifrant keeps whatever value it already had, so it is Nothing unless set
                    ' earlier.
                    Me.Text = _sTabeladic.ToUpper
                End If
            End Using


            ' Only KONTO sets _sRTZamenjava1 here. For other tables the later <<RTZAMENJAVA1>>
            ' replacements use whatever value the field already holds.
            If _sTabeladic.ToUpper = "KONTO" Then
                ' _sRTZamenjava1 gets the trailing two characters of _gsLetoGK through _Right.
                _sRTZamenjava1 = _Right(AppVars._gsLetoGK, 2)
                ' The whole name is upper-cased before the replace, so the placeholder matches in
                ' any case and the result stays upper case. Substring(2, 2) takes the third and
                ' fourth characters of _gsLetoGK, e.g. "ABCD" gives "CD". A value shorter than
                ' four characters throws, and the Catch below logs it.
                If _sSifrant IsNot Nothing Then _sSifrant = _sSifrant.ToUpper.Replace("<<_GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2))
            End If

            ' With no description row, the code-list name is taken from the table name by removing
            ' known suffixes. The longer suffixes are removed before "_GP" and "_GR". Otherwise
            ' "BLAGO_HRANACENIK_GP" would lose only "_GP" and be left as "BLAGO_HRANACENIK"
            ' instead of "BLAGO".
            If _sSifrant Is Nothing Then
                ' VB Replace compares case-sensitively by default and removes a match anywhere in
                ' the string, not only at the end. A lower-case table name therefore keeps its
                ' suffix.
                _sSifrant = Replace(_sTabeladic, "_HRANACENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_PIJACABREZNORMCENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_HRANASUROVINEKUHINJE_GP", "")
                _sSifrant = Replace(_sSifrant, "_HRANAPAKIRANACENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_STORITVECENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_NOCITVECENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_PIJACAVNORMCENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_PIJACAZNORMCENIK_GP", "")
                _sSifrant = Replace(_sSifrant, "_CIGARETICENIK_GP", "")
                _sSifrant = _sSifrant.Replace("_STORRECEP_GP", "")
                _sSifrant = Replace(_sSifrant, "_GP", "")
                _sSifrant = Replace(_sSifrant, "_GR", "")
                _sSifrant = Replace(_sSifrant, "_4000", "")
                _sSifrant = Replace(_sSifrant, "_ENOST", "")
            Else
                ' The APARATI → VOZILA mapping applies only when a description row existed.
                ' Without one, APARATI simply passes through the suffix stripping above.
                If _sTabeladic = "APARATI" Then
                    _sSifrant = "VOZILA"
                ElseIf _sSifrant.ToString = "" Then
                    _sSifrant = Replace(_sTabeladic, "_HRANACENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_PIJACABREZNORMCENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_HRANASUROVINEKUHINJE_GP", "")
                    _sSifrant = Replace(_sSifrant, "_STORITVECENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_NOCITVECENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_HRANAPAKIRANACENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_PIJACAVNORMCENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_PIJACAZNORMCENIK_GP", "")
                    _sSifrant = Replace(_sSifrant, "_CIGARETICENIK_GP", "")
                    _sSifrant = _sSifrant.Replace("_STORRECEP_GP", "")
                    _sSifrant = Replace(_sSifrant, "_GP", "")
                    _sSifrant = Replace(_sSifrant, "_GR", "")
                    _sSifrant = Replace(_sSifrant, "_4000", "")
                    _sSifrant = Replace(_sSifrant, "_ENOST", "")
                    ' DOKUMENTI_N maps to DOKUMENTI only on this empty-column path. It is tested
                    ' after the stripping, so it overrides it.
                    If _sTabeladic.ToUpper = "DOKUMENTI_N" Then
                        _sSifrant = "DOKUMENTI"
                    End If


                End If
            End If

            ' The substitution runs on every path, so a <<RTZAMENJAVA1>> placeholder stored in the
            ' "sifrant" column is resolved as well.
            _sSifrant = Replace(_sSifrant, "<<RTZAMENJAVA1>>", _sRTZamenjava1)
            If _sSql.ToString <> "" Then
                _sSql = Replace(_sSql, "<<RTZAMENJAVA1>>", _sRTZamenjava1)
                ' Upper-casing the whole select text also upper-cases any string literals in it,
                ' not just the placeholder. The same four-character requirement on _gsLetoGK as
                ' above applies.
                _sSql = _sSql.ToUpper.Replace("<<_GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2))
            End If

            i = 0


            ' i becomes the free horizontal space left after four buttons as wide as _GumbShrani.
            ' The layout assumes all four buttons share that width.
            i = Me.Width - (4 * _GumbShrani.Width) - 1

            If i > 0 Then
                ' The free space is split into the three gaps between buttons, capped at 40
                ' pixels. Assigning the Double quotient to an Integer rounds it. Example: Width
                ' 800 and button width 100 give i = 800 − 400 − 1 = 399, and 399 / 3 = 133, which
                ' is capped to 40.
                i = i / 3
                If i > 40 Then i = 40
            Else
                i = 0
            End If
            _GumbBrisi.Text = Prevodi._Prevedi(_GumbBrisi.Text)
            _GumbShrani.Text = Prevodi._Prevedi(_GumbShrani.Text)
            _GumbPrekini.Text = Prevodi._Prevedi(_GumbPrekini.Text)
            _GumbTiskaj.Text = Prevodi._Prevedi(_GumbTiskaj.Text)

            ' The row of buttons is centred. Continuing the example: (800 − 400 − 120) / 2 = 140,
            ' so the buttons start at 140, 280, 420 and 560. The last one ends at 660, leaving 140
            ' pixels on each side. When i is 0 the buttons touch, and on a form narrower than the
            ' buttons Left becomes negative.
            _GumbShrani.Left = (Me.Width - (4 * _GumbShrani.Width) - (i * 3)) / 2
            _GumbBrisi.Left = _GumbShrani.Left + _GumbShrani.Width + i
            _GumbTiskaj.Left = _GumbBrisi.Left + _GumbBrisi.Width + i
            _GumbPrekini.Left = _GumbTiskaj.Left + _GumbTiskaj.Width + i

            ' Disabling only affects the standard buttons. If 'F4_Button' rows replace them later,
            ' this flag has no effect on the custom buttons.
            If _bNeDovoliShraniinBrisi = True Then
                _GumbShrani.Enabled = False
                _GumbBrisi.Enabled = False
            End If

            ' The field controls go into the upper panel. Every later _VrniHitext or _VAR call in
            ' this method depends on the fields created here and on the combos created on the next
            ' line.
            mDic._Nalozi_HiText("F4_Polje", _sTabeladic, Me, _bUporTab, Nothing, _objPanelZgornji, Nothing)
            mDic._Nalozi_Combo("P_Combo", _sTabeladic, Me, _objPanelZgornji)

            ' When both the NEZAVEZANEC and GPWIN flags are on, tables whose name contains both
            ' "BLAGO_" and "_GP" get the code "00" and the value 0 in the SIFRADAVKA and
            ' ZPROCDAVKA fields. Both the _Init and the _Vsebina value are set.
            If AppVars._VARGLOB("NEZAVEZANEC", "L", Nothing, False) = True And AppVars._VARGLOB("GPWIN", "L", Nothing, False) = True Then
                If _sTabeladic.ToUpper.Contains("BLAGO_") = True And _sTabeladic.ToUpper.Contains("_GP") = True Then
                    mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = "00"
                    mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Vsebina = "00"
                    mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Init = 0
                    mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Vsebina = 0
                End If

            Else

                ' With GPWIN on but NEZAVEZANEC off, the same tables have their default codes
                ' remapped. Code "85" is paired with 8.5 and "20" with 20. These pairs become
                ' "95"/9.5 when _gnDdvN is 9.5, and "22"/22 when _gnDdvV is 22.0.
                If AppVars._VARGLOB("GPWIN", "L", Nothing, False) = True And _sTabeladic.ToUpper.Contains("BLAGO_") = True And _sTabeladic.ToUpper.Contains("_GP") = True Then
                    Dim sifstand, sifred As String
                    Dim zprocstand, zprocred As Decimal
                    sifstand = "85"
                    sifred = "20"
                    zprocstand = 8.5D
                    zprocred = 20

                    If AppVars._gnDdvN = 9.5 Then sifstand = "95" : zprocstand = 9.5D
                    If AppVars._gnDdvV = 22.0 Then sifred = "22" : zprocred = 22.0

                    ' A field whose initial code is "20" takes the second pair. For example, with
                    ' _gnDdvV = 22 it becomes "22" and 22. sifred is always "20" or "22", so this
                    ' branch can never make the "85" check below fire as well.
                    If mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = "20" Then
                        mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = sifred
                        mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Vsebina = sifred

                        mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Init = zprocred
                        mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Vsebina = zprocred

                    End If


                    ' A field whose initial code is "85" takes the first pair. For example, with
                    ' _gnDdvN = 9.5 it becomes "95" and 9.5.
                    If mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = "85" Then
                        mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = sifstand
                        mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Vsebina = sifstand

                        mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Init = zprocstand
                        mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Vsebina = zprocstand


                    End If
                    ' Every occurrence of "20" in the form title is replaced with sifred, wherever
                    ' it appears in the text.
                    Me.Text = Replace(Me.Text, "20", sifred)



                End If

            End If

            ' With the AGRIMAR flag, plain BLAGO gets fixed defaults in six fields, as both _Init
            ' and _Vsebina. SKLADISCE and TARIFNAST keep the leading spaces exactly as written.
            If _sTabeladic = "BLAGO" And AppVars._VARGLOB("AGRIMAR", "L", Nothing, False) = True Then
                mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Init = "23"
                mDic._VrniHitext("SIFRADAVKA", Me, "HiText")._Vsebina = "23"

                mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Init = 22
                mDic._VrniHitext("ZPROCDAVKA", Me, "HiText")._Vsebina = 22
                mDic._VrniHitext("SKLADISCE", Me, "HiText")._Init = " 20"
                mDic._VrniHitext("SKLADISCE", Me, "HiText")._vsebina = " 20"

                mDic._VrniHitext("ME", Me, "HiText")._Init = "KOS"
                mDic._VrniHitext("ME", Me, "HiText")._Vsebina = "KOS"
                mDic._VrniHitext("TARIFNAST", Me, "HiText")._Init = "  87089997"
                mDic._VrniHitext("TARIFNAST", Me, "HiText")._vsebina = "  87089997"
                mDic._VrniHitext("POREKLO", Me, "HiText")._Vsebina = "IT"
                mDic._VrniHitext("POREKLO", Me, "HiText")._Init = "IT"

            End If

            ' Unless the LIPAR flag is on, the CENIK3 label is forced to "Cenik3:". It is
            ' translated only when a translation type is set in _gsTipPrevoda.
            If _sTabeladic = "BLAGO" And Not AppVars._VARGLOB("LIPAR", "L", Nothing, False) = True Then
                mDic._VrniHitext("CENIK3", Me, "HiText")._Opis = "Cenik3:"
                If AppVars._gsTipPrevoda <> "" Then
                    mDic._VrniHitext("CENIK3", Me, "HiText")._Opis = Prevodi._Prevedi("Cenik3:")
                End If

            End If


            ' Grids on the tab pages are built only for these six table names. The comparison is
            ' exact and case-sensitive.
            If _sTabeladic = "BLAGO" Or _sTabeladic = "BLAGO_GR" Or _sTabeladic = "BLAGO_ENOST" Or _sTabeladic = "BLAGO_4000" Or _sTabeladic = "BLAGO_GP" Or _sTabeladic = "STRANKE" Then

                ' Controls.Find with True also searches nested containers. Only the first control
                ' named HisTabControl is used, and nothing happens when none is found.
                c = Controls.Find("HisTabControl", True)
                If UBound(c) > -1 Then
                    e = CType(c(0), TabControl)
                    ' Each tab page is recognised by its exact caption, so renaming or translating
                    ' a caption stops its grid from being built. i, used above for the button gap,
                    ' is reused here as the page index.
                    For i = 0 To e.TabPages.Count - 1
                        If e.TabPages(i).Text = "Kartica" Or e.TabPages(i).Text = "Kartica artiklov za stranko" Then
                            h = e.TabPages(i)
                            ' The grid is created in code for each matching page, and the field is
                            ' overwritten each time. If two pages carried a "Kartica" caption, the
                            ' field would refer to the last one built.
                            _objKarticeDGV = New DataGridView
                            ' BeginInit and EndInit wrap the property setup so the grid applies it
                            ' as one batch. Every grid below uses the same pair.
                            CType(_objKarticeDGV,
                                       System.ComponentModel.ISupportInitialize).BeginInit()
                            _objKarticeDGV.AllowUserToAddRows = False
                            _objKarticeDGV.AllowUserToDeleteRows = False
                            _objKarticeDGV.AllowUserToOrderColumns = True
                            _objKarticeDGV.CausesValidation = False
                            _objKarticeDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
                            _objKarticeDGV.AllowUserToOrderColumns = True
                            _objKarticeDGV.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(192, 255, 192)
                            _objKarticeDGV.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
                            _objKarticeDGV.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
                            ' EditProgrammatically together with ReadOnly makes the grid
                            ' display-only. Rows can change only through its DataSource.
                            _objKarticeDGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
                            _objKarticeDGV.Location = New System.Drawing.Point(0, 1)
                            _objKarticeDGV.Name = "_objKarticeDGV"
                            _objKarticeDGV.ReadOnly = True
                            _objKarticeDGV.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.Blue
                            _objKarticeDGV.RowHeadersWidth = 15
                            _objKarticeDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                            ' Once Dock is Fill, the grid is sized to the whole tab page. The
                            ' Size, Height, Left and Top values set here and below are then
                            ' overridden by the docking.
                            _objKarticeDGV.Size = New System.Drawing.Size(848, 294)
                            _objKarticeDGV.Height = 17
                            _objKarticeDGV.Dock = System.Windows.Forms.DockStyle.Fill
                            _objKarticeDGV.StandardTab = True
                            _objKarticeDGV.TabIndex = 100
                            _objKarticeDGV.Left = 0
                            _objKarticeDGV.Top = 0


                            CType(_objKarticeDGV,
                                       System.ComponentModel.ISupportInitialize).EndInit()
                            h.Controls.Add(_objKarticeDGV)

                            dt = New DataTable


                            ' "where 1=2" returns no rows but does return the column set. This
                            ' gives the grid its empty columns before _NaloziDataGridView applies
                            ' the stored column layout, and the rows are filled elsewhere.
                            Using m As New HDABase("P", 120)

                                ' The customer version lists items per movement (Sifrablaga1,
                                ' NAZIVb). The item version lists customers and warehouses per
                                ' movement (STRANKAS, NAZIVS, VSKLAD1, IZSKLAD1).
                                If _sTabeladic = "STRANKE" Then
                                    m._sSQL = "select '' as POSLOV,'' AS DATUM, '' AS STEVILKA1,'' AS Sifrablaga1, '' AS NAZIVb,   0 AS IZDAJA,0 AS prejem, '' AS SKLAD1,0 AS ZALOGA,0 AS NABCENA, 0 AS PRODCENA, 0 AS POPUST, 0 AS RABAT1, 0 AS RABAT2, 0 AS SALDO, '' AS TIPAKCIJE1   from PROGINF where 1=2"
                                Else
                                    m._sSQL = "select '' as POSLOV,'' AS DATUM,'' as dokument, '' AS STEVILKA1,'' AS STRANKAS, '' AS NAZIVS,  '' AS VSKLAD1, 0 AS PREJEM, 0 AS IZDAJA, '' AS IZSKLAD1,0 AS NABCENA, 0 AS PRODCENA, 0 AS POPUST, 0 AS RABAT1, 0 AS RABAT2, 0 AS SALDO, '' AS TIPAKCIJE1   from PROGINF where 1=2"

                                End If

                                m._FillDataTable(dt)
                            End Using
                            ' The grid is bound before the layout is loaded, so that
                            ' _NaloziDataGridView finds the columns it configures.
                            Me._objKarticeDGV.DataSource = dt
                            Me._objKarticeDGV.Refresh()
                            If _sTabeladic = "STRANKE" Then
                                mDic._NaloziDataGridView("F3_KarticaStranke", "KARTICE", _objKarticeDGV, Nothing, Nothing, Nothing, "")
                            Else


                                mDic._NaloziDataGridView("F3_KarticaBlago", "KARTICE", _objKarticeDGV, Nothing, Nothing, Nothing, "")

                            End If
                            ' Sorting is switched on after the column layout is loaded, so it
                            ' covers every column the grid has at that point.
                            For j = 0 To _objKarticeDGV.ColumnCount - 1
                                _objKarticeDGV.Columns(j).SortMode = DataGridViewColumnSortMode.Automatic

                            Next
                        ElseIf e.TabPages(i).Text = "Popusti po grupah in posebne cene" Then
                            ' This page gets two grids: the group discounts fill the page, and the
                            ' customer's item prices sit docked along its bottom.
                            h = e.TabPages(i)
                            _objGrupaPopustDGV = New DataGridView
                            CType(_objGrupaPopustDGV,
                                       System.ComponentModel.ISupportInitialize).BeginInit()
                            _objGrupaPopustDGV.AllowUserToAddRows = False
                            _objGrupaPopustDGV.AllowUserToDeleteRows = False
                            _objGrupaPopustDGV.CausesValidation = False
                            _objGrupaPopustDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
                            _objGrupaPopustDGV.AllowUserToOrderColumns = True
                            _objGrupaPopustDGV.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(192, 255, 192)
                            _objGrupaPopustDGV.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
                            _objGrupaPopustDGV.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
                            _objGrupaPopustDGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
                            _objGrupaPopustDGV.Location = New System.Drawing.Point(0, 1)
                            ' The control's Name is "_objPopustDGV", not the field name. Any
                            ' lookup by name has to use this string.
                            _objGrupaPopustDGV.Name = "_objPopustDGV"
                            _objGrupaPopustDGV.ReadOnly = True
                            _objGrupaPopustDGV.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.Blue
                            _objGrupaPopustDGV.RowHeadersWidth = 15
                            _objGrupaPopustDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                            _objGrupaPopustDGV.Size = New System.Drawing.Size(848, 294)
                            _objGrupaPopustDGV.Height = 200
                            _objGrupaPopustDGV.Dock = System.Windows.Forms.DockStyle.Fill
                            _objGrupaPopustDGV.StandardTab = True
                            _objGrupaPopustDGV.TabIndex = 100
                            _objGrupaPopustDGV.Left = 0
                            _objGrupaPopustDGV.Top = 0


                            CType(_objGrupaPopustDGV,
                                       System.ComponentModel.ISupportInitialize).EndInit()
                            h.Controls.Add(_objGrupaPopustDGV)
                            ' The previous schema table is cleared and disposed before a new one
                            ' is created for this grid.
                            If Not dt Is Nothing Then
                                dt.Clear()
                                dt.Dispose()
                                dt = Nothing
                            End If

                            dt = New DataTable


                            Using m As New HDABase("P", 120)

                                ' The schema comes from grupproc joined with grupeb on the group
                                ' code, and again returns no rows.
                                m._sSQL = "select sifragrupe, naziv, popust, tipcene, kolicina, datums,NACINPLACI, kupec from grupproc a left join grupeb b  on a.sifragrupe=b.sifra where 1=2"

                                m._FillDataTable(dt)
                            End Using
                            Me._objGrupaPopustDGV.DataSource = dt
                            Me._objGrupaPopustDGV.Refresh()
                            mDic._NaloziDataGridView("F3_Stolpec", "GRUPPROC", _objGrupaPopustDGV, Nothing, Nothing, Nothing, "")

                            ' h still refers to the same page, so the second grid is added next to
                            ' the first one.
                            h = e.TabPages(i)
                            _objArtikliCeneDGV = New DataGridView
                            CType(_objArtikliCeneDGV,
                                       System.ComponentModel.ISupportInitialize).BeginInit()
                            _objArtikliCeneDGV.AllowUserToAddRows = False
                            _objArtikliCeneDGV.AllowUserToDeleteRows = False
                            _objArtikliCeneDGV.CausesValidation = False
                            _objArtikliCeneDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
                            _objArtikliCeneDGV.AllowUserToOrderColumns = True
                            _objArtikliCeneDGV.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(192, 255, 192)
                            _objArtikliCeneDGV.Anchor = System.Windows.Forms.AnchorStyles.None
                            _objArtikliCeneDGV.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
                            _objArtikliCeneDGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
                            _objArtikliCeneDGV.Location = New System.Drawing.Point(0, 1)
                            _objArtikliCeneDGV.Name = "_objCeneDGV"
                            _objArtikliCeneDGV.ReadOnly = True
                            _objArtikliCeneDGV.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.Blue
                            _objArtikliCeneDGV.RowHeadersWidth = 15
                            _objArtikliCeneDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                            _objArtikliCeneDGV.Size = New System.Drawing.Size(848, 294)
                            _objArtikliCeneDGV.Height = 270
                            ' This grid is added after the Fill grid. WinForms docks controls in
                            ' reverse order of their index, so this bottom grid takes its 270
                            ' pixels first and the discount grid fills the space above it.
                            _objArtikliCeneDGV.Dock = System.Windows.Forms.DockStyle.Bottom
                            _objArtikliCeneDGV.StandardTab = True
                            _objArtikliCeneDGV.TabIndex = 0
                            _objArtikliCeneDGV.Left = 0
                            _objArtikliCeneDGV.Top = 220


                            CType(_objArtikliCeneDGV,
                                       System.ComponentModel.ISupportInitialize).EndInit()
                            h.Controls.Add(_objArtikliCeneDGV)
                            If Not dt Is Nothing Then
                                dt.Clear()
                                dt.Dispose()
                                dt = Nothing
                            End If

                            dt = New DataTable


                            Using m As New HDABase("P", 120)

                                ' znabcena and marza are constant 0 columns. They exist only so
                                ' the grid has those columns.
                                m._sSQL = "select a.sifrablaga as sifrablaga, naziv, cena, val, datums, a.popust as popust,KOLICINA, a.opomba as opomba,0 as znabcena, 0 as marza, a.kupec as kupec, tip  from cenikkup a left join blago b on a.sifrablaga=b.sifrablaga where 1=2"

                                m._FillDataTable(dt)
                            End Using
                            Me._objArtikliCeneDGV.DataSource = dt
                            Me._objArtikliCeneDGV.Refresh()
                            mDic._NaloziDataGridView("F3_Stolpec", "cenikkup", _objArtikliCeneDGV, Nothing, Nothing, Nothing, "")
                        ElseIf e.TabPages(i).Text = "Odprte postavke" Then
                            ' Checks whether obrokiplac has any rows at all. That decides both
                            ' whether the open-items grid is built and which query shape it uses.
                            Dim bObrokiPlac As Boolean = False
                            Using m As New HDABase("P", 120)

                                ' COUNT(*) always returns exactly one row, so HasRows is true
                                ' whenever the query runs. The decision rests on the counted
                                ' value.
                                m._sSQL = "select count(*) from obrokiplac"
                                m._FillDataReader()

                                If m._objDataReader.HasRows = True Then
                                    m._objDataReader.Read()

                                    If JeNul(m._objDataReader(0), 0) > 0 Then bObrokiPlac = True

                                End If
                            End Using
                            ' The grid is built when the LETOVKNJ setting is non-empty or
                            ' obrokiplac has rows. Otherwise the page stays empty.
                            If AppVars._VARGLOB("LETOVKNJ", "S", Nothing, False) <> "" Or bObrokiPlac = True Then
                                ' The grid goes onto the page at index 9 rather than page i.
                                ' HisTabControl must keep its open-items page at that position.
                                h = e.TabPages(9)
                                _objOdprtePosDGV = New DataGridView
                                CType(_objOdprtePosDGV,
                                           System.ComponentModel.ISupportInitialize).BeginInit()
                                _objOdprtePosDGV.AllowUserToAddRows = False
                                _objOdprtePosDGV.AllowUserToDeleteRows = False
                                _objOdprtePosDGV.CausesValidation = False
                                _objOdprtePosDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
                                _objOdprtePosDGV.AllowUserToOrderColumns = True
                                _objOdprtePosDGV.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(192, 255, 192)
                                _objOdprtePosDGV.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
                                _objOdprtePosDGV.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
                                _objOdprtePosDGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
                                _objOdprtePosDGV.Location = New System.Drawing.Point(0, 1)
                                _objOdprtePosDGV.Name = "_objOdprtePosDGV"
                                _objOdprtePosDGV.ReadOnly = True
                                _objOdprtePosDGV.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.Blue
                                _objOdprtePosDGV.RowHeadersWidth = 15
                                _objOdprtePosDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                                _objOdprtePosDGV.Size = New System.Drawing.Size(848, 294)
                                _objOdprtePosDGV.Height = 17
                                _objOdprtePosDGV.Dock = System.Windows.Forms.DockStyle.Fill
                                _objOdprtePosDGV.StandardTab = True
                                _objOdprtePosDGV.TabIndex = 100
                                _objOdprtePosDGV.Left = 0
                                _objOdprtePosDGV.Top = 0
                                CType(_objOdprtePosDGV,
                                           System.ComponentModel.ISupportInitialize).EndInit()
                                h.Controls.Add(_objOdprtePosDGV)

                                If Not dt Is Nothing Then
                                    dt.Clear()
                                    dt.Dispose()
                                    dt = Nothing
                                End If


                                dt = New DataTable
                                ' With obrokiplac rows, the column shape comes from nracun with
                                ' its payments grouped per invoice. A row counts as open while the
                                ' charged amount and the summed payments differ. Otherwise the
                                ' shape comes from QOdprtePOstavkeTDE. Both return no rows.
                                If bObrokiPlac = True Then
                                    Using m As New HDABase("P", 120)
                                        m._sSQL = "select * from (SELECT R.STRANKA,month(r.datum) + '-'+ Right(r.Leto,2) As Obd,cast(r.zapobre as nvarchar(6)) +'/' + Right(r.Leto,2) as  Sklic,'' as  Temeljnica, 0 as Zap, r.dur,r.valuta,'' as Konto,  (CASE WHEN r.dznesek<>0  THEN r.dznesek ELSE  r.znesek END) as tabbreme, sum((CASE WHEN o.znesek IS NULL THEN 0 ELSE o.znesek END)) as tabdobro, o.dokument as opism  FROM  (nracun R  left join stranke s on r.STRANKA=s.sifra) left join obrokiplac o on r.stevilka=o.stevilka WHERE r.oznakadok='N' and 1=2  group by r.stevilka,r.datum,R.VALUTA,r.dur,r.STRANKA,r.dznesek,r.znesek,r.leto, r.zapobre, O.DOKUMENT) as x where TABBREME<>TABDOBRO ORDER BY X.DUR"
                                        m._FillDataTable(dt)
                                    End Using
                                    Me._objOdprtePosDGV.DataSource = dt


                                Else
                                    Using m As New HDABase("P", 120)

                                        m._sSQL = "SELECT Stranka, Obdobje + '-'+ Right(Leto,2) As Obd, Sklic, Temeljnica, Zap,  Dur, Valuta,Konto, Breme As TabBreme, Dobro As TabDobro,Upper(Racun + ', ' + Opis) As OpisM   FROM QOdprtePOstavkeTDE where 1=2  ORDER BY Stranka ASC, Sklic ASC, Obdobje ASC, Dur Asc"

                                        m._FillDataTable(dt)
                                    End Using
                                End If
                                ' This binding runs on both paths, so the obrokiplac path ends up
                                ' binding the same table twice.
                                Me._objOdprtePosDGV.DataSource = dt
                                Me._objOdprtePosDGV.Refresh()

                                mDic._NaloziDataGridView("F3_Stolpec", "ODPRTEPOSAVKE", _objOdprtePosDGV, Nothing, Nothing, Nothing, "")
                            End If

                        ElseIf e.TabPages(i).Text = "Datoteke" Then
                            ' The record's attached files (DATOTEKE_BINARY); _Napolni fills the grid.
                            _objDatotekeDGV = New DataGridView With {.Name = "_objDatotekeDGV", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
                            e.TabPages(i).Controls.Add(_objDatotekeDGV)
                        End If
                    Next
                End If
            End If

            ' Custom command rows for the form are read from the same table as the form
            ' description.
            s = New DataTable
            Using n As New HDABase("D", 120)
                n._sSQL = "select * from " & _sTabeladic & " where tip='F4_Button'"
                n._FillDataTable(s)
            End Using

            ' When at least one 'F4_Button' row exists, mDic puts those commands into the lower
            ' panel. The four standard buttons are hidden and removed from the tab order; the
            ' layout and translation done above still applied to them.
            If s.Rows.Count > 0 Then
                mDic._Nalozi_Command("F4_Button", _sTabeladic, Me, Nothing, _objPanelSpodnji)
                _GumbShrani.Visible = False
                _GumbShrani.TabStop = False
                _GumbPrekini.Visible = False
                _GumbPrekini.TabStop = False
                _GumbBrisi.Visible = False
                _GumbBrisi.TabStop = False
                _GumbTiskaj.Visible = False
                _GumbTiskaj.TabStop = False
            End If
            s.Dispose()
            s = Nothing

            ' _Preusmeritve runs only after all fields, grids and buttons exist.
            _Preusmeritve()

            ' With no EANKODAZAC setting, X_EANKODA is disabled and EANKODA enabled. Only
            ' X_EANKODA is checked for existence before the calls.
            If UCase(_sSifrant) = "BLAGO" Then
                If AppVars._VARGLOB("EANKODAZAC", "S", Nothing, False) = "" Then
                    If mDic._VrniHitext("X_EANKODA", Me, "HiText") IsNot Nothing Then
                        mDic._VrniHitext("X_EANKODA", Me, "HiText")._Enabled = False
                        mDic._VrniHitext("EANKODA", Me, "HiText")._Enabled = True
                    End If
                End If
            End If

            If UCase(_sSifrant) = "BLAGO" Then
                ' The LEDIKS flag makes four BLAGO fields mandatory through _bObvezno.
                If AppVars._VARGLOB("LEDIKS", "L", Nothing, False) = True Then

                    mDic._VrniHitext("SKLADISCE", Me, "HiText")._bObvezno = True

                    mDic._VrniHitext("DOBAVITELJ", Me, "HiText")._bObvezno = True
                    mDic._VrniHitext("GRUPA", Me, "HiText")._bObvezno = True
                    mDic._VrniHitext("ME", Me, "HiText")._bObvezno = True

                End If
            End If

            ' The labels of fields 25 to 40 inclusive (16 fields, by mDic index) are coloured
            ' green.
            If UCase(_sSifrant) = "KONTI_PRENOSIKNJ" Then
                For i = 25 To 40
                    mDic._Vrni_IndexHItext(i, Me)._ulblOpis.ForeColor = Drawing.Color.Green
                Next
            End If

            ' A non-empty _sVrednost opens an existing record, which _Napolni loads. An empty one
            ' starts a new record in the Else branch.
            If _sVrednost <> "" Then
                _Napolni(_sVrednost, Nothing)
                If UCase(_sSifrant) = "BLAGO" Then
                    ' This applies only when the caller looks up by KODA and MAXSIFRABLAGA is on.
                    ' If the record was not found, so sifrablaga is marked "NOV", the next numeric
                    ' code is proposed and the searched value is put into KODA.
                    If _sVrniKey.ToUpper = "KODA" Then

                        If AppVars._VARGLOB("MAXSIFRABLAGA", "L", Nothing, False) = True Then
                            If mDic._VrniHitext("sifrablaga", Me, "HiText")._OpisSifre = "NOV" Then
                                Using m As New HDABase("P", 120)
                                    ' The highest code is taken among numeric codes that do not
                                    ' start with '0'.
                                    m._sSQL = "SELECT MAX(SIFraBLAGA) FROM BLAGO where isnumeric(sifrablaga)=1 and left(sifrablaga,1)<>'0'"

                                    m._FillDataReader()

                                    If m._objDataReader.HasRows = True Then
                                        m._objDataReader.Read()
                                        skl = JeNul(m._objDataReader(0), 0)
                                    Else
                                        skl = "0"
                                    End If
                                End Using

                                If IsNumeric(skl) Then
                                    ' The next code is right-justified to the DOLZINASIFREB width.
                                    ' Example: max 1234 and width 8 give Space(40) & "1235", and
                                    ' the rightmost 8 characters are "    1235".
                                    mDic._VAR("sifrablaga", Me, _Right(Space(40) & (Val(skl) + 1), AppVars._VARGLOB("DOLZINASIFREB", "N", Nothing, False)))
                                    mDic._VrniHitext("sifrablaga", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                                    mDic._VAR("Y_TIP", Me, "")
                                End If
                            End If
                            If _sVrednost <> "" Then
                                mDic._VAR("KODA", Me, _sVrednost)
                            End If
                        End If
                    End If
                End If
            Else
                ' For a new record, all fields are cleared before a key is proposed. The ElseIf
                ' chain tests table names first and then code-list names, so the first match
                ' decides.
                mDic._Pocisti_Hitext(Me)


                ' Every branch below follows the same pattern: read MAX of the key column, add 1,
                ' write it to the key field and mark that field "NOV". An aggregate without GROUP
                ' BY always returns one row, so on an empty table the single value is NULL and is
                ' passed to JeNul with 0. The Else branches are kept as fallbacks.
                If UCase(_sTabeladic) = "BLAGO_RIP" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM BLAGO_RIP "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, JeNul(m._objDataReader(0), 0) + 1)
                        Else
                            mDic._VAR("ID", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "POTNIK_PROV" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM POTNIK_PROV "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, JeNul(m._objDataReader(0), 0) + 1)
                        Else
                            mDic._VAR("ID", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "POT" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(SIFRA) FROM POT "
                        m._FillDataReader()
                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            ' VB Str puts a leading space before a positive number, and _Right
                            ' keeps the last 7 characters. Example: max 41 gives Str(42) = " 42",
                            ' which is padded to "     42".
                            mDic._VAR("SIFRA", Me, _Right(Space(7) & Str(JeNul(m._objDataReader(0), 0) + 1), 7))
                        Else
                            mDic._VAR("SIFRA", Me, _Right(Space(7) & "1", 7))

                        End If
                    End Using
                    mDic._VrniHitext("SIFRA", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sTabeladic) = "PREJETE_FAKTURE" Then
                    Using m As New HDABase("P", 120)
                        ' ZAPOREDJE is cast to int, so MAX compares numbers rather than text. The
                        ' result is padded to 13 characters.
                        m._sSQL = "SELECT MAX(cast(ZAPOREDJE as int)) FROM PREJETE_FAKTURE "
                        m._FillDataReader()
                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("zaporedje", Me, _Right(Space(13) & Str(JeNul(m._objDataReader(0), 0) + 1), 13))
                        Else
                            mDic._VAR("zaporedje", Me, _Right(Space(13) & "1", 13))

                        End If
                    End Using
                    mDic._VrniHitext("zaporedje", Me, "HiText")._OpisSifre = "NOV"


                ElseIf UCase(_sTabeladic) = "CENIKDIM" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM CENIKDIM "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, _Right(Space(7) & (JeNul(m._objDataReader(0), 0) + 1), 7))
                        Else
                            mDic._VAR("ID", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "SIF_RAZVOZ" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM SIF_RAZVOZ "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, _Right(Space(7) & (JeNul(m._objDataReader(0), 0) + 1), 7))
                        Else
                            mDic._VAR("ID", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "ETDRPV" Then
                    Using m As New HDABase("P", 120)
                        ' Numbers with D, B, Z or N as their fifth character are excluded from the
                        ' maximum. The next number is padded to 13 characters.
                        m._sSQL = "SELECT MAX(STEVILKA) FROM ETDRPV WHERE SUBSTRING(STEVILKA,5,1)<>'D' and  SUBSTRING(STEVILKA,5,1)<>'B' AND SUBSTRING(STEVILKA,5,1)<>'Z' AND SUBSTRING(STEVILKA,5,1)<>'N' "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("STEVILKA", Me, _Right(Space(13) & (JeNul(m._objDataReader(0), 0) + 1), 13))
                        Else
                            mDic._VAR("STEVILKA", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("STEVILKA", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sTabeladic) = "NAROCANJE" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM NAROCANJE"
                        m._FillDataReader()
                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, (JeNul(m._objDataReader(0), 0) + 1))
                        Else
                            mDic._VAR("ID", Me, 1)
                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "BONI_DELAVCI" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(ZAP_ST) FROM BONI_DELAVCI "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ZAP_ST", Me, (JeNul(m._objDataReader(0), 0) + 1))
                        Else
                            mDic._VAR("ZAP_ST", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("ZAP_ST", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "PROJEKT" Then
                    ' With the BLT flag, only the last five characters of SIFRA are compared.
                    ' Example: "AB00017" gives "00017", and the next proposal is 18, padded to 13
                    ' characters.
                    If AppVars._VARGLOB("BLT", "L", Nothing, False) = True Then


                        Using m As New HDABase("P", 120)
                            m._sSQL = "SELECT MAX(RIGHT(SIFRA,5)) FROM PROJEKT WHERE ISNUMERIC(RIGHT(SIFRA,5))=1 "
                            m._FillDataReader()

                            If m._objDataReader.HasRows = True Then
                                m._objDataReader.Read()
                                mDic._VAR("SIFRA", Me, _Right(Space(13) & (JeNul(m._objDataReader(0), 0) + 1), 13))
                            Else
                                mDic._VAR("SIFRA", Me, 1)

                            End If
                        End Using
                    Else
                        Using m As New HDABase("P", 120)
                            m._sSQL = "SELECT MAX(SIFRA) FROM PROJEKT WHERE ISNUMERIC(SIFRA)=1 "
                            m._FillDataReader()

                            If m._objDataReader.HasRows = True Then
                                m._objDataReader.Read()
                                mDic._VAR("SIFRA", Me, _Right(Space(13) & (JeNul(m._objDataReader(0), 0) + 1), 13))
                            Else
                                mDic._VAR("SIFRA", Me, 1)

                            End If
                        End Using
                    End If
                    mDic._VrniHitext("SIFRA", Me, "HiText")._OpisSifre = "NOV"

                ElseIf UCase(_sTabeladic) = "CENIKDAT" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(ZAP) FROM CENIKDAT WHERE ISNUMERIC(ZAP)=1 "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ZAP", Me, _Right(Space(7) & (JeNul(m._objDataReader(0), 0) + 1), 7))
                        Else
                            mDic._VAR("ZAP", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("ZAP", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sTabeladic) = "STIZGLAVE" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(id) FROM STIZGLAVE "
                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            mDic._VAR("ID", Me, (JeNul(m._objDataReader(0), 0) + 1))
                        Else
                            mDic._VAR("ID", Me, 1)

                        End If
                    End Using
                    mDic._VrniHitext("id", Me, "HiText")._OpisSifre = "NOV"


                ElseIf UCase(_sSifrant) = "BLAGO" Then
                    If AppVars._VARGLOB("MAXSIFRABLAGA", "L", Nothing, False) = True Then

                        Using m As New HDABase("P", 120)
                            m._sSQL = "SELECT MAX(SIFraBLAGA) FROM BLAGO where isnumeric(sifrablaga)=1 and left(sifrablaga,1)<>'0'"

                            m._FillDataReader()


                            If m._objDataReader.HasRows = True Then
                                m._objDataReader.Read()
                                skl = JeNul(m._objDataReader(0), 0)
                            Else
                                skl = "0"
                            End If
                        End Using

                        If IsNumeric(skl) Then
                            ' This is the same right-justification as in the existing-record path
                            ' above, but padded from 50 spaces instead of 40.
                            mDic._VAR("sifrablaga", Me, _Right(Space(50) & (Val(skl) + 1), AppVars._VARGLOB("DOLZINASIFREB", "N", Nothing, False)))
                            mDic._VrniHitext("sifrablaga", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                            mDic._VAR("Y_TIP", Me, "")
                        End If

                    End If

                    mDic._VrniHitext("sifrablaga", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sSifrant) = "STRANKE" Then
                    ' When GPSTRANKEIP is set, its value is stored in the global AppVars._gsCilj
                    ' and the query runs on the "C" connection instead of "P". The global keeps
                    ' that value after this method.
                    Dim TipPov As String = "P"
                    If AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                        AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                        TipPov = "C"
                    End If
                    Using m As New HDABase(TipPov, 120)
                        m._sSQL = "SELECT MAX(SIFra) FROM stranke where SUBSTRING (sifra,1,1)<>'0' AND isnumeric(sifrA)=1"

                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            ' This branch reads ToString without JeNul. On an empty table the NULL
                            ' becomes "", IsNumeric fails and no code is proposed, but the field
                            ' is still marked "NOV".
                            skl = m._objDataReader(0).ToString
                        Else
                            skl = "0"
                        End If
                    End Using

                    If IsNumeric(skl) Then
                        ' The value is written straight to _Vsebina, right-justified to 8
                        ' characters. Example: max 120 gives "     121".
                        mDic._VrniHitext("sifra", Me, "HiText")._Vsebina = _Right(Space(8) & (Val(skl) + 1), 8)
                        mDic._VrniHitext("sifra", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                    End If

                    mDic._VrniHitext("sifra", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sSifrant) = "GOST" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(ID_GOST) FROM gost where SUBSTRING (ID_GOST,1,1)<>'0' AND isnumeric(ID_GOST)=1"

                        ' _Izvedi_Sql returns a single value here instead of a reader. Only the
                        ' label text is set to "NOV"; _OpisSifre is left unchanged, unlike in the
                        ' other branches.
                        skl = m._Izvedi_Sql().ToString

                    End Using

                    If IsNumeric(skl) Then
                        mDic._VrniHitext("ID_GOST", Me, "HiText")._Vsebina = _Right(Space(8) & (Val(skl) + 1), 8)
                    End If
                    mDic._VrniHitext("ID_GOST", Me, "HiText")._ulblOpisSifre.Text = "NOV"

                ElseIf UCase(_sTabeladic) = "SERVISKARTOTEKA" Then
                    Using m As New HDABase("P", 120)
                        m._sSQL = "SELECT MAX(ZAP_ST) FROM SERVISKARTOTEKA"

                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            ' ZAP_ST is padded to 10 characters in both the found and the fallback
                            ' case.
                            mDic._VAR("ZAP_ST", Me, _Right(Space(10) & (JeNul(m._objDataReader(0), 0) + 1), 10))
                        Else
                            mDic._VAR("ZAP_ST", Me, _Right(Space(10) & "1", 10))

                        End If
                    End Using
                    mDic._VrniHitext("ZAP_ST", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sSifrant) = "STRAN_KONTAKT" Then
                    ' Same connection choice and 8-character proposal as STRANKE, but through
                    ' JeNul, so an empty table proposes "       1".
                    Dim TipPov As String = "P"
                    If AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                        AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                        TipPov = "C"
                    End If
                    Using m As New HDABase(TipPov, 120)
                        m._sSQL = "SELECT MAX(SIFRA_KONTAKTA) FROM STRAN_KONTAKT where SUBSTRING (SIFRA_KONTAKTA,1,1)<>'0' AND isnumeric(SIFRA_KONTAKTA)=1"

                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            skl = JeNul(m._objDataReader(0), 0)
                        Else
                            skl = "0"
                        End If
                    End Using

                    If IsNumeric(skl) Then
                        mDic._VrniHitext("SIFRA_KONTAKTA", Me, "HiText")._Vsebina = _Right(Space(8) & (Val(skl) + 1), 8)
                        mDic._VrniHitext("SIFRA_KONTAKTA", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                    End If
                    mDic._VrniHitext("SIFRA_KONTAKTA", Me, "HiText")._OpisSifre = "NOV"
                ElseIf UCase(_sSifrant) = "STRANKA_SUPERRABATI" Then
                    ' Same pattern as the contacts branch, applied to SIFRA_RABATA.
                    Dim TipPov As String = "P"
                    If AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                        AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                        TipPov = "C"
                    End If
                    Using m As New HDABase(TipPov, 120)
                        m._sSQL = "SELECT MAX(SIFRA_RABATA) FROM STRANKA_SUPERRABATI where SUBSTRING (SIFRA_RABATA,1,1)<>'0' AND isnumeric(SIFRA_RABATA)=1"

                        m._FillDataReader()

                        If m._objDataReader.HasRows = True Then
                            m._objDataReader.Read()
                            skl = JeNul(m._objDataReader(0), 0)
                        Else
                            skl = "0"
                        End If
                    End Using

                    If IsNumeric(skl) Then
                        mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._Vsebina = _Right(Space(8) & (Val(skl) + 1), 8)
                        mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._ulblOpisSifre.Text = "NOV"
                    End If
                    mDic._VrniHitext("SIFRA_RABATA", Me, "HiText")._OpisSifre = "NOV"

                End If

            End If





            ' This test is case-sensitive, unlike the UCase tests above. It runs for both new and
            ' existing records.
            If _sSifrant = "STRANKE" Then
                Using m As New HDABase("P", 120)
                    ' Single quotes in the user name are doubled so that the name fits inside the
                    ' SQL string literal.
                    m._sSQL = "select vrednost from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' AND SPREMENLJIVKA='NEPOPR_ANALITIKE'"

                    m._FillDataReader()

                    If m._objDataReader.HasRows = True Then
                        m._objDataReader.Read()
                        ' A per-user NEPOPR_ANALITIKE value of 1 disables the ANALITIKA field.
                        If JeNul(m._objDataReader(0), 0) = 1 Then
                            mDic._VrniHitext("ANALITIKA", Me, "HiText").Enabled = False
                        End If

                    End If
                End Using
                ' Two global flags make ANALITIKA and VALUTA mandatory for customers.
                If AppVars._VARGLOB("STRANKE_OBVEZENVNOSANLITIKE", "L", Nothing, False) = True Then
                    mDic._VrniHitext("ANALITIKA", Me, "HiText")._bObvezno = True

                End If
                If AppVars._VARGLOB("STRANKE_OBVEZENVNOSVALUTE", "L", Nothing, False) = True Then
                    mDic._VrniHitext("VALUTA", Me, "HiText")._bObvezno = True

                End If


            End If


        Catch ex As Exception
            ' Any exception is logged with its message and full text, and the method returns
            ' normally. The form keeps whatever setup was completed before the failure.
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally

        End Try

    End Sub

End Class
