''' <summary>
''' Turns layout rows and data rows into positioned output rows. _Inicializacija reads the user's
''' margins, loads the data, layout and status tables and derives the printable width and Y limit,
''' then _CreateHiBROWTaBRAM prepares _objHiBrowseDT. Each _IzpisiPoDicu call appends the rows for
''' one section kind, with text, X positions, font strings and heights, and advances the shared Y
''' cursor _nKjesmoY. _VrniNiz resolves each cell's text, _Vrniobliko parses each column format,
''' _VrniBarvo picks background colours and IzlociMPiko shortens numbers. All measuring is done in
''' millimetres on a throwaway Graphics, and optional CSV or TXT lines go to _objFileTxt as sections
''' are built.
''' </summary>
Public Class HiBrowseIzpisPoDICu
    ''' <summary>
    ''' Output table that _IzpisiPoDicu fills, with one row per line, image, barcode or rule. It is
    ''' not created here, so the caller must assign it before _Inicializacija, whose call to
    ''' _CreateHiBROWTaBRAM clears it and adds its columns.
    ''' </summary>
    Public _objHiBrowseDT As DataTable
    ''' <summary>
    ''' Layout name. The three data queries are built from it when a criteria form is set, and the
    ''' layout tables "tab" + _sTabela and _sTabela itself are read by this name, inlined into the
    ''' SQL as it stands.
    ''' </summary>
    Public _sTabela As String = ""
    ''' <summary>
    ''' Criteria form. When it is set, _Inicializacija builds its queries from _sTabela through it,
    ''' and _VrniNiz can read its HiText, option, check and combo controls. When it is Nothing, the
    ''' queries come from _sImeGlave with _sVrednost filled in, and control tokens fall through to
    ''' the other _VrniNiz rules.
    ''' </summary>
    Public _objPogForma As PreglediPogoji = Nothing
    Public _nStevecPreview As Integer = 1
    ''' <summary>
    ''' Per-column measurement record for one line. The DIC members describe the text as the column
    ''' asked for it: resolved string, width, height and size at the layout font. The IZP members
    ''' describe what will be output after shrinking or wrapping. The passes after the column loop
    ''' compare the two to decide whether the original size can come back. nStartX is the text's
    ''' left edge, nSirinaStolpca the column width and nVisinaCRLFIZP the height of the first line
    ''' of wrapped text.
    ''' </summary>
    Public Structure POZICIJATEXTA
        Public nStartX As Single
        Public nKjeSmoXHB As Single
        Public cNizDIC As String
        Public nSirinaDIC As Single
        Public nVisinaDIC As Single
        Public nFSizeDIC As Single

        Public nSirinaIZP As Single
        Public nVisinaIZP As Single
        Public nFSizeIZP As Single
        Public nVisinaCRLFIZP As Single
        Public cNizIZP As String
        Public cPoravnava As String

        Public FontName As String
        Public FontSize As Single
        Public FontBold As Boolean
        Public FontItalic As Boolean
        Public FontUnderline As Boolean
        Public Poravnava As String
        Public lngBarvaOzadja As Long
        Public sOkvir As String
        Public nSirinaStolpca As Single

    End Structure
    Public _nStKopij As Integer = 1
    ''' <summary>
    ''' Set by _Vrniobliko when a column's alignment letter is "O". While it is true, a left-aligned
    ''' column that overflows is cut to one line ending in "»" instead of being wrapped. It holds
    ''' the value from the most recently parsed column.
    ''' </summary>
    Private _bOdseciNiz As Boolean = False
    ''' <summary>
    ''' "LEZECE" swaps page width and height in _Inicializacija; any other value keeps portrait.
    ''' </summary>
    Public _sOrientation As String = "POKONCNO"
    ''' <summary>
    ''' "A5" and "A5N" change the page geometry in _Inicializacija; any other value keeps the full
    ''' page size.
    ''' </summary>
    Public _sPaperSize As String = ""
    ''' <summary>
    ''' When true, _CreateHiBROWTaBRAM keeps the rows already in _objHiBrowseDT, so several
    ''' documents accumulate in one table.
    ''' </summary>
    Public _bSerijskiIzpis As Boolean = False
    ''' <summary>
    ''' Layout name used for the three data queries when no criteria form is set.
    ''' </summary>
    Public _sImeGlave As String = ""
    Public _sImePostavk As String = ""
    Public _bKumulativDok As Boolean = False
    Public _sOblikaIzpisa As String = ""
    ''' <summary>
    ''' Number of Col/CXC/PorC/FontC groups created in _objHiBrowseDT; _Inicializacija cuts it back
    ''' to 27. A layout row's st_stolpcev must not exceed it, since its columns are addressed by
    ''' name. The groups are created only while the table has no columns, so changing this value
    ''' later does not change an existing table.
    ''' </summary>
    Public _nStStolpcevVDICu As Byte = 27
    ''' <summary>
    ''' Page number stamped on every output row. _Inicializacija resets it to 1, and _IzpisiPoDicu
    ''' only reads it.
    ''' </summary>
    Public _nCurrPage As Integer = 1
    ''' <summary>
    ''' Vertical cursor in millimetres from the paper's top edge. _Inicializacija sets it to the top
    ''' margin. Each output row records it as CurrentY and then advances it by the row's height,
    ''' unless the call is only measuring.
    ''' </summary>
    Public _nKjesmoY As Single
    ''' <summary>
    ''' Horizontal cursor used while laying out one line. It is reset to the left margin for each
    ''' line row and moved right by each column's width.
    ''' </summary>
    Public _nKjeSmoX As Single
    ''' <summary>
    ''' Full page size on a new instance. _Inicializacija turns these into the printable width and
    ''' the Y limit; the full size held on its first call is kept and restored on later calls.
    ''' </summary>
    Public _nDolStrani As Single = 297 'mm
    Public _nSirStrani As Single = 210 'mm
    Private _nDolStraniPolna As Single = 0
    Private _nSirStraniPolna As Single = 0
    ''' <summary>
    ''' Height in millimetres gathered by the latest _IzpisiPoDicu call and returned by it. It is
    ''' counted even when _bBrezIzpisa suppresses output, so a section can be measured without being
    ''' placed.
    ''' </summary>
    Public _nVisina As Single
    ''' <summary>
    ''' Value put in place of the &lt;&lt;VREDNOST&gt;&gt; placeholder in the queries built from
    ''' _sImeGlave. Its single quotes are doubled before substitution.
    ''' </summary>
    Public _sVrednost As String
    ''' <summary>
    ''' Line data of the document, loaded by _Inicializacija from the PTV query. In the
    ''' criteria-form path a fresh DataTable replaces it first, so columns from an earlier query do
    ''' not stay behind.
    ''' </summary>
    Public _objVrsticaDT As New DataTable
    Public _objEnRecordDT As New DataTable
    Public _objProgInfDT As New DataTable
    ''' <summary>
    ''' Header row used by _VrniNiz for #FIELD# tokens. While it is Nothing, such tokens output the
    ''' translated text in front of the first "#" instead.
    ''' </summary>
    Public _objGlavaDR As DataRow
    ''' <summary>
    ''' Query text for the line data in the criteria-form path; when it comes back empty, no line
    ''' data is loaded.
    ''' </summary>
    Public _sVrsticaSELECT As String = ""
    ''' <summary>
    ''' Margins in millimetres. _Inicializacija restores these defaults on every call and then
    ''' overrides them with the user's ROB_LEVO, ROB_DESNO, ROB_ZGORAJ and ROB_SPODAJ rows in
    ''' nastavitve; A5 output widens the side margins further. T_PAPERSIZE is read into _nPaperSize
    ''' in the same way.
    ''' </summary>
    Public _nRobLevi As Single = 12 'mm ali 1.2 cm
    Public _nRobDesni As Single = 9 'mm ali 0.9 cm
    Public _nRobZgoraj As Single = 9 'mm ali 0.9 cm
    Public _nRobSpodaj As Single = 9 'mm ali 0.9 cm
    Public _nPaperSize As Single = 9 'mm ali 0.9 cm

    ''' <summary>
    ''' Prepares the object for a new document and must run before _IzpisiPoDicu. The order matters:
    ''' margins are read first, then the data and layout tables are loaded and the output table is
    ''' prepared, and only then is the page geometry derived, because that step subtracts the
    ''' margins just read. _nTimeOut applies only to the line query in the criteria-form path.
    ''' _bBrezPolnjenaPodatkov skips the three data queries but still reloads the layout and status
    ''' tables.
    ''' </summary>
    Public Sub _Inicializacija(Optional ByVal _nTimeOut As Integer = 120, Optional ByVal _bBrezPolnjenaPodatkov As Boolean = False)
        Dim dc As Single
        _nRobLevi = 12 'mm ali 1.2 cm
        _nRobZgoraj = 9 'mm ali 0.9 cm
        _nRobDesni = 9 'mm ali 0.9 cm
        _nRobSpodaj = 9 'mm ali 0.9 cm
        _nPaperSize = 9 'mm ali 0.9 cm

        ''PREBERI ROBOVE
        If _nStStolpcevVDICu > 27 Then
            _MojMsg("ŠTEVILO STOLPCEV V DICU NE SME BITI VEČJE OD 27!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "21", "")
            _nStStolpcevVDICu = 27
        End If
        Using _objHDABase As New HDABase("P", 120)
            Try
                ' The two statements differ only in the upper-case function: UPPER when the
                ' provider is "SQL", UCASE otherwise. This lets the setting names match whatever
                ' case they are stored in. The user code is quote-doubled before being inlined.
                If _gsProvider = "SQL" Then
                    _objHDABase._sSQL = "select * from nastavitve where uporabnik='" & Replace(_gsUporabnik, "'", "''") & "' and " & _
                    "(UPPER(spremenljivka)='ROB_LEVO' or UPPER(spremenljivka)='ROB_DESNO' or UPPER(spremenljivka)='ROB_ZGORAJ' " & _
                    "or UPPER(spremenljivka)='ROB_SPODAJ' or UPPER(spremenljivka)='T_PAPERSIZE' ) "
                Else
                    _objHDABase._sSQL = "select * from nastavitve where uporabnik='" & Replace(_gsUporabnik, "'", "''") & "' and " & _
                    "(ucase(spremenljivka)='ROB_LEVO' or ucase(spremenljivka)='ROB_DESNO' or ucase(spremenljivka)='ROB_ZGORAJ' " & _
                    "or ucase(spremenljivka)='ROB_SPODAJ' or ucase(spremenljivka)='T_PAPERSIZE' ) "
                End If

                _objHDABase._FillDataReader()

                If _objHDABase._objDataReader.HasRows Then
                    While _objHDABase._objDataReader.Read
                        ' Non-numeric values are ignored and leave the default. Numeric values are
                        ' converted to Integer, so a margin stored with a fraction ends up as
                        ' whole millimetres.
                        If IsNumeric(_objHDABase._objDataReader.Item("vrednost")) Then
                            If _objHDABase._objDataReader.Item("spremenljivka").ToString.ToUpper = "ROB_LEVO" Then
                                _nRobLevi = CType(_objHDABase._objDataReader.Item("vrednost"), Integer)
                            ElseIf _objHDABase._objDataReader.Item("spremenljivka").ToString.ToUpper = "ROB_DESNO" Then
                                _nRobDesni = CType(_objHDABase._objDataReader.Item("vrednost"), Integer)
                            ElseIf _objHDABase._objDataReader.Item("spremenljivka").ToString.ToUpper = "ROB_ZGORAJ" Then
                                _nRobZgoraj = CType(_objHDABase._objDataReader.Item("vrednost"), Integer)
                            ElseIf _objHDABase._objDataReader.Item("spremenljivka").ToString.ToUpper = "ROB_SPODAJ" Then
                                _nRobSpodaj = CType(_objHDABase._objDataReader.Item("vrednost"), Integer)
                            ElseIf _objHDABase._objDataReader.Item("spremenljivka").ToString.ToUpper = "T_PAPERSIZE" Then
                                _nPaperSize = CType(_objHDABase._objDataReader.Item("vrednost"), Integer)
                            End If
                        End If
                    End While
                Else
                    ' There are no settings rows for this user. User "001" is only warned, and the
                    ' method returns here, so none of the data, layout or page geometry below is
                    ' prepared for this call. Any other user gets a copy of user 001's rows of
                    ' kind 'T'. This call still carries on with the default margins, and the
                    ' copied values are read on the next call.
                    If _gsUporabnik = "001" Then
                        _MojMsg("Najprej nastavi tiskalnik! Menu: Nastavitve - Nastavitve tiskalnika in e-pošte", "", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                        Exit Sub
                    ElseIf _gsUporabnik <> "001" Then
                        Using _obdHDABase As New HDABase("P", 120)
                            ' The NOT IN subquery skips setting names the user already has, so
                            ' running the copy again does not create duplicates.
                            _obdHDABase._sSQL = "INSERT INTO NASTAVITVE SELECT '" & Replace(_gsUporabnik, "'", "''") & "' AS UPORABNIK, SPREMENLJIVKA, TIP, " & _
                            "VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA,COLOR FROM NASTAVITVE " & _
                            "WHERE UPORABNIK='001' AND " & _
                            "VRSTA='T' AND " & _
                            "SPREMENLJIVKA NOT IN (SELECT SPREMENLJIVKA FROM NASTAVITVE WHERE UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "' AND VRSTA='T')"

                            _obdHDABase._ExecuteStoredProcedure()
                        End Using
                    End If
                End If
            Catch ex As Exception
                ' Database errors are logged and shown, and initialisation then continues with
                ' whatever margins were read before the error.
                HLovilecNapak._HisLog(ex.ToString, False)
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using

        If Not _bBrezPolnjenaPodatkov Then
            If _objPogForma IsNot Nothing Then

                ' In the criteria-form path, three queries are built from _sTabela through the
                ' form: PTP fills _objProgInfDT, PTH fills _objEnRecordDT and PTV gives the line
                ' query.
                _MyFillDataTable(_objProgInfDT, "P", _VrniSQL(_sTabela.Trim, "PTP_ITERACIJA", _objPogForma, 0), 120)
                _MyFillDataTable(_objEnRecordDT, "P", _VrniSQL(_sTabela.Trim, "PTH_ITERACIJA", _objPogForma, 0), 120)

                _sVrsticaSELECT = _VrniSQL(_sTabela.Trim, "PTV_ITERACIJA", _objPogForma, 0)

                If _objVrsticaDT IsNot Nothing Then
                    _objVrsticaDT.Clear()
                    _objVrsticaDT = Nothing
                    _objVrsticaDT = New DataTable
                End If

                ' This layout always gets a 900-second line query timeout, whatever _nTimeOut the
                ' caller passed.
                If _sTabela.Trim = "PRENVKNJOPT" Then
                    _nTimeOut = 900 '900 sekund oz. 15 minut
                End If
                If _sVrsticaSELECT <> "" Then
                    _MyFillDataTable(_objVrsticaDT, "P", _sVrsticaSELECT, _nTimeOut)
                End If
            Else
                ' Without a criteria form the queries come from _sImeGlave. The <<VREDNOST>>
                ' placeholder is replaced by _sVrednost with its quotes doubled, but only in the
                ' all-upper or all-lower spelling. These queries always use a 120-second timeout.
                Dim _sp_tab As String
                _sp_tab = _VrniSQL(_sImeGlave, "PTP_ITERACIJA", Nothing, 0)
                _sp_tab = Replace(_sp_tab, "<<VREDNOST>>", Replace(_sVrednost, "'", "''"))
                _sp_tab = Replace(_sp_tab, "<<vrednost>>", Replace(_sVrednost, "'", "''"))

                _MyFillDataTable(_objProgInfDT, "P", _sp_tab, 120)

                _sp_tab = _VrniSQL(_sImeGlave, "PTH_ITERACIJA", Nothing, 0)
                _sp_tab = Replace(_sp_tab, "<<VREDNOST>>", Replace(_sVrednost, "'", "''"))
                _sp_tab = Replace(_sp_tab, "<<vrednost>>", Replace(_sVrednost, "'", "''"))

                _MyFillDataTable(_objEnRecordDT, "P", _sp_tab, 120)

                _sp_tab = _VrniSQL(_sImeGlave, "PTV_ITERACIJA", Nothing, 0)
                _sp_tab = Replace(_sp_tab, "<<VREDNOST>>", Replace(_sVrednost, "'", "''"))
                _sp_tab = Replace(_sp_tab, "<<vrednost>>", Replace(_sVrednost, "'", "''"))

                If Not IsNothing(_sp_tab) Then
                    _MyFillDataTable(_objVrsticaDT, "P", _sp_tab, 120)
                End If

            End If
        End If
        ' The layout tables are reloaded on every call from source "I". Status styles are ordered
        ' by status, section rows from "tab" + _sTabela by VRSTA and ZAP_TAB, and line rows from
        ' _sTabela by Ime and Vrstica. _IzpisiPoDicu later filters these tables by section kind
        ' and name.
        _MyFillDataTable(_objStatusiDT, "I", "select * from statusi ORDER BY status", 120)
        _MyFillDataTable(_objHIzpisiDT, "I", "select * from tab" & _sTabela & " ORDER BY VRSTA, ZAP_TAB", 120)
        _MyFillDataTable(_objVIzpisiDT, "I", "select * from " & _sTabela & " ORDER BY Ime,Vrstica", 120)

        _CreateHiBROWTaBRAM()

        ' The steps below overwrite _nSirStrani and _nDolStrani in place. Restoring the size saved
        ' on the first call is what stops repeated calls from subtracting the margins again and
        ' again.
        If _nSirStraniPolna = 0 Then
            _nSirStraniPolna = _nSirStrani
            _nDolStraniPolna = _nDolStrani
        Else
            _nSirStrani = _nSirStraniPolna
            _nDolStrani = _nDolStraniPolna
        End If

        ' A5 is tested first, so the orientation is ignored for it. A5 keeps the portrait width
        ' but adds an eighth of it to each side margin and uses three quarters of the height: from
        ' 210 by 297 mm, each side margin grows by 26.25 and the height becomes 222.75. LEZECE
        ' swaps width and height. A5N sets the height to 152.5 and is reached only in portrait.
        If _sPaperSize = "A5" Then
            _nRobDesni = _nRobDesni + _nSirStrani / 8
            _nRobLevi = _nRobLevi + _nSirStrani / 8
            _nDolStrani = (_nDolStrani / 2) + (_nDolStrani / 4)
        ElseIf _sOrientation = "LEZECE" Then
            dc = _nDolStrani
            _nDolStrani = _nSirStrani
            _nSirStrani = dc
        ElseIf _sPaperSize = "A5N" Then
            _nDolStrani = (297 / 2) + 4
        End If

        ' From here, _nSirStrani is the printable width and _nDolStrani the Y where the bottom
        ' margin begins. The top margin is not subtracted, because Y is measured from the paper's
        ' top edge. With the default margins, portrait gives a width of 210 - 21 = 189 and a limit
        ' of 297 - 9 = 288; LEZECE gives 276 and 201.
        _nSirStrani -= _nRobDesni + _nRobLevi
        _nDolStrani -= _nRobSpodaj

        ' The cursor starts at the top margin and the page counter restarts, so every
        ' _Inicializacija begins a new document on page 1.
        _nKjesmoY = _nRobZgoraj
        _nKjeSmoX = _nRobLevi
        _nCurrPage = 1
    End Sub
    ''' <summary>
    ''' Prepares _objHiBrowseDT. Rows are cleared unless _bSerijskiIzpis is set, so in serial mode
    ''' the rows of several documents accumulate. The column schema is added only when the table has
    ''' no columns yet.
    ''' </summary>
    Public Sub _CreateHiBROWTaBRAM()
        Dim _objNewColumn As DataColumn = Nothing

        If Not _bSerijskiIzpis Then
            _objHiBrowseDT.Clear()
        End If

        If _objHiBrowseDT.Columns.Count = 0 Then
            Dim _idx1 As Integer
            Dim _dtTypeString As System.Type = _
                System.Type.GetType("System.String")
            Dim _dtTypeSingle As System.Type = _
                System.Type.GetType("System.Single")
            Dim _dtTypeChar As System.Type = _
                System.Type.GetType("System.Char")
            Dim _dtTypeByte As System.Type = _
                System.Type.GetType("System.SByte")
            Dim _dtTypeInt As System.Type = _
                System.Type.GetType("System.Int16")
            Dim _dtTypeBool As System.Type = _
                System.Type.GetType("System.Boolean")
            Dim _dtTypeImage As System.Type = _
                System.Type.GetType("System.Byte[]")

            ' Each layout column n gets four columns. Coln holds the text or a marker such as
            ' /SLIKA/ or $EANCOL$, CXCn the X position (left, right or centre edge, depending on
            ' alignment), PorCn the alignment letter and FontCn the semicolon-separated font
            ' description. With 27 columns this gives 108 columns, followed by the ten row-level
            ' columns below.
            For _idx1 = 1 To _nStStolpcevVDICu
                _objNewColumn = New DataColumn("Col" & _idx1, _dtTypeString)
                _objHiBrowseDT.Columns.Add(_objNewColumn)

                _objNewColumn = New DataColumn("CXC" & _idx1, _dtTypeSingle) 'CurrX
                _objHiBrowseDT.Columns.Add(_objNewColumn)

                _objNewColumn = New DataColumn("PorC" & _idx1, _dtTypeChar) 'Poravnava Column
                _objHiBrowseDT.Columns.Add(_objNewColumn)

                _objNewColumn = New DataColumn("FontC" & _idx1, _dtTypeString) 'Font Parametri za column
                _objHiBrowseDT.Columns.Add(_objNewColumn)
            Next

            ' Row-level values: MaxCol is how many column groups the row uses, MaxHeight its
            ' height in mm, CurrentX2 a right end or width, CurrentY its top, Page its page,
            ' Oznaci the alternating-row flag, MaxHEightCRLF the first-line height of wrapped
            ' text, Status the section kind and slika image bytes. Other code writes Currenty and
            ' MaxHeightCRLF; DataTable column lookup ignores case, so these names resolve to the
            ' columns created here.
            _objNewColumn = New DataColumn("MaxCol", _dtTypeByte)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("MaxHeight", _dtTypeSingle)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("CurrentX2", _dtTypeSingle)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("CurrentY2", _dtTypeSingle)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("CurrentY", _dtTypeSingle)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("Page", _dtTypeInt)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("Oznaci", _dtTypeBool)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("MaxHEightCRLF", _dtTypeSingle)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("Status", _dtTypeString)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

            _objNewColumn = New DataColumn("slika", _dtTypeImage)
            _objHiBrowseDT.Columns.Add(_objNewColumn)

        End If

        If Not _objNewColumn Is Nothing Then
            _objNewColumn.Dispose()
            _objNewColumn = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Layout tables filled by _Inicializacija. _objStatusiDT holds the styles that _Vrniobliko
    ''' looks up. _objHIzpisiDT holds the section rows and _objVIzpisiDT the line rows, both of
    ''' which drive _IzpisiPoDicu.
    ''' </summary>
    Public _objStatusiDT As New DataTable
    Public _objGlavaDT As New DataTable
    Public _objHIzpisiDT As New DataTable
    Public _objVIzpisiDT As New DataTable
    ''' <summary>
    ''' Percentage points moved between columns of the DOK_HEADER layouts in _IzpisiPoDicu; 0 leaves
    ''' the layout widths as they are defined.
    ''' </summary>
    Public _nIzpDok_ZamikDesPodatkovGl As Integer = 0
    ''' <summary>
    ''' Set by _VrniNiz for the token it has just resolved, and read by _IzpisiPoDicu for the same
    ''' column.
    ''' </summary>
    Private _bNadaljujNiz As Boolean
    ''' <summary>
    ''' Writer for CSV or TXT output. _IzpisiPoDicu only calls WriteLine on it, and does so only
    ''' when it is not Nothing; opening and closing are left to the caller.
    ''' </summary>
    Public _objFileTxt As System.IO.StreamWriter = Nothing
    ''' <summary>
    ''' These flags choose which export rule _IzpisiPoDicu applies to sections marked for CSV or TXT
    ''' through tab_pogoj or vrsta. Both rules fill the same buffer and write to the same file.
    ''' </summary>
    Public _bCSV As Boolean = False
    Public _bTXT As Boolean = False

    ''' <summary>
    ''' Removes thousands separators from a comma-decimal number so that it fits a narrower column.
    ''' Strings shorter than 12 characters, or without both a dot and a comma, are returned
    ''' unchanged. Otherwise every dot before the last one is removed and the rest is kept:
    ''' "1.234.567,89" becomes "1234.567,89", so only the last separator survives.
    ''' </summary>
    Private Function IzlociMPiko(ByVal cNiz As String) As String
        Dim nZadnjaPika As Integer
        Dim cNizzSven As String = ""

        If Len(cNiz) < 12 Then

            cNizzSven = cNiz

        Else
            If InStr(1, cNiz, ".") > 0 And InStr(1, cNiz, ",") > 0 Then
                nZadnjaPika = InStrRev(cNiz, ".")
                cNizzSven = Replace(Left(cNiz, nZadnjaPika - 1), ".", "") + Right(cNiz, Len(cNiz) - nZadnjaPika + 1)
            Else
                cNizzSven = cNiz
            End If
        End If
        Return cNizzSven
    End Function
    ''' <summary>
    ''' Lays out one section kind against one data row and returns the height it used, in mm. Four
    ''' kinds are handled: page images, a strip of product pictures, a document barcode, and
    ''' everything else, which is driven by the layout tables. Up to 29 parameters feed !PARn
    ''' tokens, where "0." means not given. With _bBrezIzpisa true, the height is computed but no
    ''' rows are added and _nKjesmoY stays put, so a section can be measured without being placed.
    ''' </summary>
    Public Function _IzpisiPoDicu(ByVal _sVrstaIzpisa As String, ByVal _objZaPoljeDR As DataRow, _
                               Optional ByVal _sPAR1 As String = "0.", Optional ByVal _sPAR2 As String = "0.", Optional _
                               ByVal _sPAR3 As String = "0.", Optional ByVal _sPAR4 As String = "0.", Optional _
                               ByVal _sPAR5 As String = "0.", Optional ByVal _sPAR6 As String = "0.", Optional _
                               ByVal _sPAR7 As String = "0.", Optional ByVal _sPAR8 As String = "0.", Optional _
                               ByVal _sPAR9 As String = "0.", Optional ByVal _sPAR10 As String = "0.", Optional _
                               ByVal _sPAR11 As String = "0.", Optional ByVal _sPAR12 As String = "0.", Optional _
                               ByVal _sPAR13 As String = "0.", Optional ByVal _sPAR14 As String = "0.", Optional _
                               ByVal _sPAR15 As String = "0.", Optional ByVal _sPAR16 As String = "0.", Optional _
                               ByVal _sPAR17 As String = "0.", Optional ByVal _sPAR18 As String = "0.", Optional _
                               ByVal _sPAR19 As String = "0.", Optional ByVal _sPAR20 As String = "0.", Optional _
                               ByVal _sPAR21 As String = "0.", Optional ByVal _sPAR22 As String = "0.", Optional _
                               ByVal _sPAR23 As String = "0.", Optional ByVal _sPAR24 As String = "0.", Optional _
                               ByVal _sPAR25 As String = "0.", Optional ByVal _sPAR26 As String = "0.", Optional _
                               ByVal _sPAR27 As String = "0.", Optional ByVal _sPAR28 As String = "0.", Optional _
                               ByVal _sPAR29 As String = "0.", Optional ByVal _bBrezIzpisa As Boolean = False _
                               ) As Decimal

        ' Alternating-row flag. Because it is Static, it keeps its value between calls on this
        ' instance, so shading alternates across sections. It flips only when a line is actually
        ' output.
        Static _vRadek As Boolean
        Dim _objFilterDVR As DataRow()
        Dim _nIdxPOZ As Integer
        Dim _objHIzPopColl As Collection
        Dim _nIdxCTRL As Integer
        Dim _nStStolpcev As Integer
        Dim _objNIZ As System.Array
        Dim _nMaxHeight As Decimal
        Dim _nMaxHeightCRLF As Decimal
        Dim _nSirinaDIC As Single
        Dim _sNiz As String
        Dim _nVisina As Single
        Dim _sPoravnava As String
        Dim _nTekWidth, _nTekHeight As Single
        Dim _sFontString As System.Array
        Dim _nFSize As Single
        Dim _bNizzSeNatisne As Boolean
        Dim _oFooteLogoImage As System.Drawing.Image = Nothing
        Dim _bySlikaPodpis As SByte() = Nothing
        Dim _arPozOdseka_Text() As POZICIJATEXTA
        Dim _nBarvaOzadja As Long
        Dim _nIdx As Integer
        Dim _nSirinaZaOdbit As Single
        Dim _objZapWritHB As DataRow
        Dim _objGraphics As Graphics
        Dim _objFont As Font = Nothing
        Dim _ofontStyle As System.Drawing.FontStyle

        Dim _CSVName As String = ""

        Dim _bNOLit As Boolean = _VARGLOB("NOLIT", "L", Nothing, False)

        ' A hidden form provides a Graphics object for measuring. With PageUnit set to
        ' millimetres, every _TextWidth and _TextHeight result is in the same unit as the margins
        ' and page size. The form and the Graphics are disposed at the end of the call.
        Dim _objForm As New System.Windows.Forms.Form()
        _objGraphics = _objForm.CreateGraphics()

        _objGraphics.PageUnit = GraphicsUnit.Millimeter

        ' Page images. For HEADER/0_LOGO and KONEC/ZIG, a _sPAR1 other than "0." names the image;
        ' FOOTER/0_LOGO also needs it to be non-empty. Otherwise a fixed default file is used, and
        ' HEADER/ZNAK always uses its default. The image is loaded here only to work out its
        ' height.
        If UCase(_sVrstaIzpisa) = "HEADER/0_LOGO" Or UCase(_sVrstaIzpisa) = "FOOTER/0_LOGO" Or UCase(_sVrstaIzpisa) = "KONEC/ZIG" Or UCase(_sVrstaIzpisa) = "HEADER/ZNAK" Then

            If (_sPAR1 <> "0." And UCase(_sVrstaIzpisa) = "HEADER/0_LOGO") Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi(_sPAR1, False)
            ElseIf UCase(_sVrstaIzpisa) = "HEADER/0_LOGO" Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi("GLAVA.BMP", False)
            End If

            If (_sPAR1 <> "0." And _sPAR1 <> "" And UCase(_sVrstaIzpisa) = "FOOTER/0_LOGO") Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi(_sPAR1, False)
            ElseIf UCase(_sVrstaIzpisa) = "FOOTER/0_LOGO" Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi("NOGA.BMP", False)
            End If

            If _sPAR1 <> "0." And UCase(_sVrstaIzpisa) = "KONEC/ZIG" Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi(_sPAR1, False)
            ElseIf UCase(_sVrstaIzpisa) = "KONEC/ZIG" Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi("ZIG.BMP", False)
            End If

            If UCase(_sVrstaIzpisa) = "HEADER/ZNAK" Then
                _oFooteLogoImage = _VrniSlikoFromLogotipi("ZNAK.BMP", False)
            End If

            ' The row stores the image name after "/SLIKA/;" in Col1 rather than the picture
            ' itself. It starts at the left margin and spans the printable width, which is held in
            ' CurrentX2.
            _objZapWritHB = _objHiBrowseDT.NewRow

            If _sPAR1 <> "0." And UCase(_sVrstaIzpisa) = "HEADER/0_LOGO" Then
                _objZapWritHB("Col1") = "/SLIKA/;" & _sPAR1
            ElseIf _sPAR1 <> "0." And UCase(_sVrstaIzpisa) = "FOOTER/0_LOGO" Then
                _objZapWritHB("Col1") = "/SLIKA/;" & _sPAR1
            ElseIf _sPAR1 <> "0." And UCase(_sVrstaIzpisa) = "KONEC/ZIG" Then
                _objZapWritHB("Col1") = "/SLIKA/;" & _sPAR1
            ElseIf UCase(_sVrstaIzpisa) = "FOOTER/0_LOGO" Then
                _objZapWritHB("Col1") = "/SLIKA/;NOGA.BMP"
            ElseIf UCase(_sVrstaIzpisa) = "HEADER/0_LOGO" Then
                _objZapWritHB("Col1") = "/SLIKA/;GLAVA.BMP"
            ElseIf UCase(_sVrstaIzpisa) = "KONEC/ZIG" Then
                _objZapWritHB("Col1") = "/SLIKA/;ZIG.BMP"
            ElseIf UCase(_sVrstaIzpisa) = "HEADER/ZNAK" Then
                _objZapWritHB("Col1") = "/SLIKA/;ZNAK.BMP"
            End If
            _objZapWritHB("CXC1") = _nRobLevi
            _objZapWritHB("CurrentX2") = _nSirStrani

            _objZapWritHB("MaxCol") = 1
            ' The height keeps the aspect ratio at the full printable width: an 800 by 200 image
            ' on a width of 189 mm gives 200 * 189 / 800 = 47.25 mm. A missing image gives a
            ' height of 0 and leaves the cursor where it is.
            If Not _oFooteLogoImage Is Nothing Then
                _objZapWritHB("MaxHeight") = (_oFooteLogoImage.Height * _nSirStrani) / _oFooteLogoImage.Width
            Else
                _objZapWritHB("MaxHeight") = 0
            End If
            _objZapWritHB("Currenty") = _nKjesmoY
            _objZapWritHB("oznaci") = False

            _objZapWritHB("Page") = _nCurrPage

            If Not _bBrezIzpisa Then
                _objHiBrowseDT.Rows.Add(_objZapWritHB)
            End If

            _objZapWritHB = Nothing
            ' _nVisina is set even when only measuring; the cursor moves only when the row was
            ' really added.
            If Not _oFooteLogoImage Is Nothing Then
                _nVisina = (_oFooteLogoImage.Height() * _nSirStrani / _oFooteLogoImage.Width())
            Else
                _nVisina = 0
            End If
            If Not _bBrezIzpisa Then

                If Not _oFooteLogoImage Is Nothing Then
                    _nKjesmoY += (_oFooteLogoImage.Height() * _nSirStrani / _oFooteLogoImage.Width())
                End If
            End If
            If Not _oFooteLogoImage Is Nothing Then
                _oFooteLogoImage.Dispose()
                _oFooteLogoImage = Nothing
            End If
        ElseIf UCase(_sVrstaIzpisa) = "SLIKABLAGO" Then
            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
            '
            '   Tukaj tiskamo slike blaga. V tabeli DATOTEKE_BINARY lahko imamo za
            '   vsako šifro blaga do 3 slike.
            '
            Dim _sSifraBlaga As String

            ' Product pictures. The product code from the data row is brought to the configured
            ' length by _JeCifraSifra. The same code names the main picture and, with the suffixes
            ' _2 and _3, the extra ones.
            _sSifraBlaga = _JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False))
            _oFooteLogoImage = _VrniSlikoFromBlago(_sSifraBlaga, False)

            Dim _nImg As Integer
            Dim _nImgWidth As Integer = 60
            Using _odtImeDatoteke As New HDABase("P", 120)
                _odtImeDatoteke._sSQL = "SELECT COUNT(*) FROM DATOTEKE_BINARY WHERE sifrablaga='" & Replace(_sSifraBlaga, "'", "''") & "'"

                _nImg = _odtImeDatoteke._Izvedi_Sql
            End Using
            ' Only the number of stored pictures is counted, and at most three are placed. With
            ' three, the picture width drops from 60 to 59 mm so that each one fits its slot.
            If _nImg >= 3 Then
                _nImg = 3
                _nImgWidth = 59
            End If

            _objZapWritHB = _objHiBrowseDT.NewRow
            ' FontCn holds the picture height in mm here instead of a font description. MaxHeight
            ' becomes the tallest of the pictures, each scaled to the fixed width.
            If Not _oFooteLogoImage Is Nothing Then
                _objZapWritHB("Col1") = "/SLIKABLAGO/;" & _JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & ".JPG"
                _objZapWritHB("FontC1") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width 'MAX VISINA SLIKE
                _objZapWritHB("MaxHeight") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width
            Else
                'SLIKA NE OBSTAJA
                _objZapWritHB("Col1") = "/SLIKABLAGO/;" & _JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & ".JPG"
                _objZapWritHB("FontC1") = 0 'MAX VISINA SLIKE
                _objZapWritHB("MaxHeight") = 0
            End If
            ' Each picture gets an equal share of the printable width and is centred in it. With
            ' 189 mm and three pictures each slot is 63 mm wide, giving X positions 14, 77 and
            ' 140. With a single picture, the 60 mm image starts at 12 + (189 - 60) / 2 = 76.5.
            _objZapWritHB("CXC1") = _nRobLevi + (_nSirStrani / _nImg - _nImgWidth) / 2
            _objZapWritHB("CurrentX2") = _nImgWidth

            _objZapWritHB("MaxCol") = 1

            _objZapWritHB("Currenty") = _nKjesmoY
            _objZapWritHB("oznaci") = False

            _objZapWritHB("Page") = _nCurrPage

            ' The second and third pictures go into Col2/CXC2 and Col3/CXC3 only when that many
            ' are stored. A file that cannot be loaded still gets its column, with height 0.
            If _nImg > 1 Then
                If Not _oFooteLogoImage Is Nothing Then _oFooteLogoImage.Dispose()
                _oFooteLogoImage = _VrniSlikoFromBlago(_JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & "_2.JPG", False)
                _objZapWritHB("Col2") = "/SLIKABLAGO/;" & _JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & "_2.JPG"
                _objZapWritHB("CXC2") = _nRobLevi + (_nSirStrani / _nImg) + (_nSirStrani / _nImg - _nImgWidth) / 2
                _objZapWritHB("MaxCol") = 2
                If Not _oFooteLogoImage Is Nothing Then
                    _objZapWritHB("FontC2") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width 'MAX VISINA SLIKE
                    If (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width > _objZapWritHB("MaxHeight") Then
                        _objZapWritHB("MaxHeight") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width
                    End If
                Else
                    _objZapWritHB("FontC2") = 0 'MAX VISINA SLIKE
                End If
            End If

            If _nImg > 2 Then
                If Not _oFooteLogoImage Is Nothing Then _oFooteLogoImage.Dispose()
                _oFooteLogoImage = _VrniSlikoFromBlago(_JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & "_3.JPG", False)
                _objZapWritHB("Col3") = "/SLIKABLAGO/;" & _JeCifraSifra(_objZaPoljeDR("sifrablaga").ToString, _VARGLOB("DOLZINASIFREB", "N", Nothing, False)) & "_3.JPG"
                _objZapWritHB("CXC3") = _nRobLevi + 2 * (_nSirStrani / _nImg) + (_nSirStrani / _nImg - _nImgWidth) / 2
                _objZapWritHB("MaxCol") = 3
                If Not _oFooteLogoImage Is Nothing Then
                    _objZapWritHB("FontC3") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width 'MAX VISINA SLIKE
                    If (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width > _objZapWritHB("MaxHeight") Then
                        _objZapWritHB("MaxHeight") = (_nImgWidth * _oFooteLogoImage.Height) / _oFooteLogoImage.Width
                    End If
                Else
                    _objZapWritHB("FontC3") = 0 'MAX VISINA SLIKE
                End If
            End If


            If Not _bBrezIzpisa Then
                _objHiBrowseDT.Rows.Add(_objZapWritHB)
            End If
            ' The row's MaxHeight becomes the section height even when only measuring.
            _nVisina = _objZapWritHB("MaxHeight")
            _objZapWritHB = Nothing

            If Not _bBrezIzpisa Then

                _nKjesmoY += _nVisina
            End If
            If Not _oFooteLogoImage Is Nothing Then
                _oFooteLogoImage.Dispose()
                _oFooteLogoImage = Nothing
            End If
        ElseIf UCase(_sVrstaIzpisa) = "IZPISKODEDOK" Then
            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
            '
            '   Tukaj tiskamo EAN kodo dokumenta.
            '
            Dim _objFilterHIR As DataRow()

            ' The document barcode is placed only if the layout has a section row of this kind.
            ' The code text comes from _sPAR1, and the box is fixed at X 16 with a width of 45 and
            ' a height of 10 mm, whatever the margins are.
            _objFilterHIR = _objHIzpisiDT.Select("vrsta = '" & UCase(_sVrstaIzpisa) & "'")
            If Not _objFilterHIR Is Nothing Then
                If _objFilterHIR.Length > 0 Then

                    _objZapWritHB = _objHiBrowseDT.NewRow

                    _objZapWritHB("Col1") = "/EANKODADOKUMENTA/;" & _sPAR1
                    _objZapWritHB("CXC1") = 16
                    _objZapWritHB("CurrentX2") = 45
                    _objZapWritHB("MaxCol") = 1
                    _objZapWritHB("MaxHeight") = 10
                    _objZapWritHB("Currenty") = _nKjesmoY
                    _objZapWritHB("oznaci") = False
                    _objZapWritHB("Page") = _nCurrPage

                    If Not _bBrezIzpisa Then
                        _objHiBrowseDT.Rows.Add(_objZapWritHB)
                    End If

                    _objZapWritHB = Nothing

                    _nVisina = 10

                    If Not _bBrezIzpisa Then
                        _nKjesmoY += 10
                    End If

                End If
            End If
        Else
            Dim _objFilterHIR As DataRow()
            Dim _nZamikDesPoravn As Single

            ' Layout-driven sections. Each section row of this kind contributes an optional rule
            ' above, one output row per line row of the same IME, and an optional rule below.
            ' _nVisina sums all of their heights.
            _nVisina = 0 'reset visine

            _nZamikDesPoravn = 0

            _objFilterHIR = _objHIzpisiDT.Select("vrsta = '" & UCase(_sVrstaIzpisa) & "'")
            For Each _objZaIzpisHIR As DataRow In _objFilterHIR

                _CSVName = ""

                ' The section row's column formats Sto1..StoN are collected once, keyed by the
                ' column number as text, and reused for each of its line rows. The line rows' own
                ' Sto1..StoN fields hold the text tokens.
                _nStStolpcev = _objZaIzpisHIR("st_stolpcev")
                _objHIzPopColl = New Collection

                For _nIdxPOZ = 1 To _nStStolpcev
                    _objHIzPopColl.Add(_objZaIzpisHIR("Sto" & _nIdxPOZ).ToString, CType(_nIdxPOZ, String))
                Next

                ' An okvir of HSIDES or ABOVE draws a single rule 1 mm high above the lines, and
                ' ABOVE/D or HSIDES/D draws a double rule 1.5 mm high. The rule spans sirina
                ' percent of the printable width and is placed right, centred or left by
                ' Poravnava. With 189 mm and sirina 50, it is 94.5 mm long and starts at 106.5 for
                ' R or 59.25 for C.
                Select Case _objZaIzpisHIR("okvir").ToString.ToUpper
                    Case "HSIDES", "ABOVE"

                        If Not _bBrezIzpisa Then
                            _objZapWritHB = _objHiBrowseDT.NewRow

                            _objZapWritHB("Col1") = "/LINE/"
                            ' For DOK_HEADER/1LLB, the rule is shortened by
                            ' _nIzpDok_ZamikDesPodatkovGl percentage points.
                            If _nIzpDok_ZamikDesPodatkovGl <> 0 And UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/1LLB" Then
                                _nSirinaDIC = _nSirStrani * ((_objZaIzpisHIR("sirina") - _nIzpDok_ZamikDesPodatkovGl) / 100)
                            Else
                                _nSirinaDIC = (_nSirStrani * _objZaIzpisHIR("sirina")) / 100
                            End If
                            If UCase(_objZaIzpisHIR("Poravnava")) = "R" Then
                                _objZapWritHB("CXC1") = _nRobLevi + _nSirStrani - _nSirinaDIC
                            Else
                                If UCase(_objZaIzpisHIR("Poravnava")) = "C" Then
                                    _objZapWritHB("CXC1") = _nRobLevi + (_nSirStrani - _nSirinaDIC) / 2
                                Else
                                    _objZapWritHB("CXC1") = _nRobLevi
                                End If
                            End If
                            _objZapWritHB("CurrentX2") = _objZapWritHB("CXC1") + _nSirinaDIC

                            _objZapWritHB("MaxCol") = 1
                            _objZapWritHB("MaxHeight") = 1
                            _objZapWritHB("Currenty") = _nKjesmoY
                            _objZapWritHB("Oznaci") = False

                            _objZapWritHB("Page") = _nCurrPage

                            _objHiBrowseDT.Rows.Add(_objZapWritHB)
                            _objZapWritHB = Nothing
                            _nKjesmoY += 1
                        End If
                        _nVisina += 1
                    Case "ABOVE/D", "HSIDES/D"
                        If Not _bBrezIzpisa Then
                            _objZapWritHB = _objHiBrowseDT.NewRow

                            _objZapWritHB("Col1") = "/DLINE/"

                            _nSirinaDIC = (_nSirStrani * _objZaIzpisHIR("sirina")) / 100
                            If UCase(_objZaIzpisHIR("Poravnava")) = "R" Then
                                _objZapWritHB("CXC1") = _nRobLevi + _nSirStrani - _nSirinaDIC
                            Else
                                If UCase(_objZaIzpisHIR("Poravnava")) = "C" Then
                                    _objZapWritHB("CXC1") = _nRobLevi + (_nSirStrani - _nSirinaDIC) / 2
                                Else
                                    _objZapWritHB("CXC1") = _nRobLevi
                                End If
                            End If
                            _objZapWritHB("CurrentX2") = _objZapWritHB("CXC1") + _nSirinaDIC

                            _objZapWritHB("MaxCol") = 1
                            _objZapWritHB("MaxHeight") = 1.5
                            _objZapWritHB("Currenty") = _nKjesmoY
                            _objZapWritHB("Page") = _nCurrPage

                            _objZapWritHB("oznaci") = False

                            _nKjesmoY += 1.5

                            _objHiBrowseDT.Rows.Add(_objZapWritHB)

                            _objZapWritHB = Nothing
                        End If
                        _nVisina += 1.5
                End Select

                ' Line rows are those whose IME equals the section row's IME. Each one becomes one
                ' output row.
                _objFilterDVR = _objVIzpisiDT.Select("IME='" & UCase(_objZaIzpisHIR("IME").ToString) & "'")

                For Each _objZapOP As DataRow In _objFilterDVR

                    ' Per-line state: the X cursor goes back to the left margin, the heights are
                    ' reset, and a new output row and a fresh measurement array sized 0..N are
                    ' created; index 0 is never used. _sPoravnava remembers the previous column's
                    ' alignment.
                    _nIdxPOZ = 0
                    _nKjeSmoX = _nRobLevi
                    _nMaxHeight = 0
                    _nMaxHeightCRLF = 0
                    _objZapWritHB = _objHiBrowseDT.NewRow
                    _CSVName = ""
                    ReDim _arPozOdseka_Text(_nStStolpcev)
                    _sPoravnava = ""

                    For _nIdxCTRL = 1 To _nStStolpcev
                        ' For each column, the format is parsed (alignment, width percent, number
                        ' format, colour rule, font) and the width percent is turned into
                        ' millimetres; then the text is resolved by _VrniNiz. _VrniNiz also sets
                        ' _bNadaljujNiz for this column, so it has to run before the continuation
                        ' checks below.
                        _objNIZ = _Vrniobliko(_objHIzPopColl(CType(_nIdxCTRL, String)))
                        _nSirinaDIC = _nSirStrani * (_objNIZ(2) / 100)
                        _sNiz = _VrniNiz(_objZapOP("Sto" & _nIdxCTRL).ToString, _objZaPoljeDR, _
                            _sPAR1, _sPAR2, _
                            _sPAR3, _sPAR4, _
                            _sPAR5, _sPAR6, _
                            _sPAR7, _sPAR8, _
                            _sPAR9, _sPAR10, _
                            _sPAR11, _sPAR12, _
                            _sPAR13, _sPAR14, _
                            _sPAR15, _sPAR16, _
                            _sPAR17, _sPAR18, _
                            _sPAR19, _sPAR20, _
                            _sPAR21, _sPAR22, _
                            _sPAR23, _sPAR24, _
                            _sPAR25, _sPAR26, _
                            _sPAR27, _sPAR28, _
                            _sPAR29)

                        ' With a document header offset, width moves between columns while their
                        ' total stays the same. In the 1LL variants, column 2 gains the offset and
                        ' column 3 loses it. In the 2LL/3LL variants, column 3 gains it and
                        ' columns 4 and 5 each lose half. With an offset of 10 on 189 mm, column 3
                        ' grows by 18.9 mm and columns 4 and 5 shrink by 9.45 mm each.
                        If _nIzpDok_ZamikDesPodatkovGl <> 0 Then
                            Select Case True
                                Case UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/1LL", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/1LLB", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/1LLP"
                                    If _nIdxCTRL = 2 Then
                                        _nSirinaDIC = _nSirStrani * ((_objNIZ(2) + _nIzpDok_ZamikDesPodatkovGl) / 100)
                                    ElseIf _nIdxCTRL = 3 Then
                                        _nSirinaDIC = _nSirStrani * ((_objNIZ(2) - _nIzpDok_ZamikDesPodatkovGl) / 100)
                                    End If
                                Case UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/2LL", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LL", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LL2", _
                                     UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/2LLB", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LLB", UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LL2B"
                                    If _nIdxCTRL = 3 Then
                                        _nSirinaDIC = _nSirStrani * ((_objNIZ(2) + _nIzpDok_ZamikDesPodatkovGl) / 100)
                                    ElseIf _nIdxCTRL = 4 Or _nIdxCTRL = 5 Then
                                        _nSirinaDIC = _nSirStrani * ((_objNIZ(2) - _nIzpDok_ZamikDesPodatkovGl / 2) / 100)
                                    End If
                            End Select
                        End If

                        ' A left-aligned column that follows a right-aligned one gets a leading
                        ' space, so its text does not touch the neighbour's right-aligned text.
                        If UCase(_objNIZ(1)) = "L" And _sPoravnava = "R" Then
                            If _sNiz <> "" Then
                                _sNiz = " " & _sNiz
                            End If
                        End If

                        ' A continued column, whose token started with "_", also takes the space
                        ' left unused by the previous column's text, which is held in
                        ' _nZamikDesPoravn. For left alignment the X cursor is pulled back by the
                        ' same amount further down, so the text starts right after the previous
                        ' text.
                        If _bNadaljujNiz Then
                            _nSirinaDIC += _nZamikDesPoravn
                        End If

                        ' PorC stores "D" for right alignment and the upper-cased letter for any
                        ' other alignment.
                        _objZapWritHB("PORC" & _nIdxCTRL) = IIf(UCase(_objNIZ(1)) = "R", "D", UCase(_objNIZ(1)))
                        _sPoravnava = UCase(_objNIZ(1))

                        _ofontStyle = FontStyle.Regular
                        If _objNIZ(13) = True Then
                            _ofontStyle = _ofontStyle Or FontStyle.Bold
                        End If

                        If _objNIZ(14) = True Then
                            _ofontStyle = _ofontStyle Or FontStyle.Italic
                        End If

                        If _objNIZ(15) = True Then
                            _ofontStyle = _ofontStyle Or FontStyle.Underline
                        End If

                        ' The size comes from the status style. In the 2LL, 3LL and 3LL2 headers
                        ' with an offset, columns 4 and 5 are one point smaller, matching the
                        ' width they lost; the B variants keep their size.
                        _nFSize = _objNIZ(12)
                        If _nIzpDok_ZamikDesPodatkovGl <> 0 Then
                            If UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/2LL" Or UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LL" Or UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/3LL2" Then
                                If _nIdxCTRL = 4 Or _nIdxCTRL = 5 Then
                                    _nFSize = _nFSize - 1
                                End If
                            End If
                        End If
                        If Not _objFont Is Nothing Then _objFont.Dispose()
                        _objFont = New System.Drawing.Font(CType(_objNIZ(10), String), _nFSize, _ofontStyle)
                        _nBarvaOzadja = 16777215  ' -- white     RGB (&HFF, &HFF, &HFF)
                        ' A colour rule that does not start with "CS" is evaluated by _VrniBarvo
                        ' against the text. A rule starting with "F_" uses
                        ' _VrniBarvoPoZeljiStranke instead. In both paths, when a number format is
                        ' set and the text is not blank, numeric text is formatted with it, so
                        ' "1234.5" under "#,##0.00" becomes "1.234,50" in a comma-decimal culture.
                        If _objNIZ(5) <> "" Then
                            If (SplosneFinP._Left(CType(_objNIZ(5), String), 2) <> "CS") Then
                                _nBarvaOzadja = _VrniBarvo(_sNiz, CType(_objNIZ(5), String))
                            End If
                        End If

                        'DODANO ZARADI NEGATIVNIH TISKOV
                        Dim _sPluTmp As String = CType(JeNul(_objNIZ(5), ""), String)
                        If _sPluTmp Is Nothing Then _sPluTmp = ""
                        If _sPluTmp.ToString.StartsWith("F_") Then
                            _nBarvaOzadja = _VrniBarvoPoZeljiStranke(_sPluTmp)
                            'Na poseben način prikaži negativna števila
                            If Not ((JeNul(_objNIZ(3), "") = "") Or (Trim(_sNiz) = "")) Then
                                If IsNumeric(_sNiz) Then _sNiz = Format(CType(_sNiz, Double), _objNIZ(3))
                            End If
                        Else
                            If Not ((JeNul(_objNIZ(3), "") = "") Or (Trim(_sNiz) = "")) Then
                                ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
                                '
                                '   Tukaj oblikujemo pozitivno in negativno število
                                '
                                If Not _sPluTmp.StartsWith("CS") Then _nBarvaOzadja = _VrniBarvo(_sNiz, _objNIZ(5))
                                If IsNumeric(_sNiz) Then _sNiz = Format(CType(_sNiz, Double), _objNIZ(3))
                            End If
                        End If

                        ' After formatting, a zero shown as "0", or as 0 with two to six comma
                        ' decimals, is blanked when option field 4 is "0->''". A zero formatted
                        ' with a dot decimal or a single decimal place is not matched.
                        If (_sNiz = "0" Or _sNiz = "0,00" Or _sNiz = "0,000" Or _sNiz = "0,0000" Or _sNiz = "0,00000" Or _sNiz = "0,000000") And _objNIZ(4) = "0->''" Then
                            _sNiz = ""
                        End If

                        ' For CSV, the formatted values of qualifying sections are gathered into
                        ' _CSVName, each followed by ";". Semicolons inside values are removed so
                        ' that they cannot split fields. With the CSV_TXT option, the value is
                        ' written as ="value".
                        If _bCSV Then
                            If (_objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1" And _objZaIzpisHIR("tab_pogoj").ToString = "CSV_header") Or _objZaIzpisHIR("tab_pogoj").ToString = "CSV_vrstica" Or _objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER/CSV" Then
                                If _objNIZ(4) = "CSV_TXT" Then
                                    _CSVName &= Replace("=" & """" & _sNiz & """", ";", "") & ";"
                                Else
                                    _CSVName &= Replace(_sNiz, ";", "") & ";"
                                End If

                            End If
                        End If
                        ' TXT uses the same buffer but pads each value to the width in format
                        ' field 7: on the right for left-aligned columns and on the left
                        ' otherwise, still followed by ";". For example, "AB" at width 5,
                        ' left-aligned, becomes "AB   ;".
                        If _bTXT Then
                            If (_objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1" And _objZaIzpisHIR("tab_pogoj").ToString = "TXT_header") Or _objZaIzpisHIR("tab_pogoj").ToString = "TXT_vrstica" Or _objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1/TXT" Then
                                If _objNIZ(1).ToString.ToUpper = "L" Then
                                    _CSVName &= SplosneFinP._PADR(LTrim(RTrim(Replace(_sNiz, ";", ""))), CInt(_objNIZ(7)), " "c) & ";"
                                Else
                                    _CSVName &= SplosneFinP._PADL(LTrim(RTrim(Replace(_sNiz, ";", ""))), CInt(_objNIZ(7)), " "c) & ";"
                                End If

                            End If
                        End If


                        ' Measured at the layout font, the text's width and height fill both the
                        ' wanted (DIC) and the output (IZP) members. The IZP members change below
                        ' only when the text has to shrink or wrap.
                        _nTekWidth = _TextWidth(_objGraphics, _sNiz, _objFont)
                        If _sNiz <> Replace(_sNiz, "ßßß", "  .") Then
                        End If
                        _arPozOdseka_Text(_nIdxCTRL).cNizDIC = _sNiz
                        _arPozOdseka_Text(_nIdxCTRL).cPoravnava = UCase(_objNIZ(1))

                        _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC = _nTekWidth
                        _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC = _objNIZ(12)
                        _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC = _TextHeight(_objGraphics, _sNiz, _objFont)

                        _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _sNiz
                        _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _nTekWidth
                        _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _objNIZ(12)
                        _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC
                        _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC 'Za vecvrsticni izpis sproti dolocimo Visino pri CRLF

                        _arPozOdseka_Text(_nIdxCTRL).FontName = _objNIZ(10)
                        _arPozOdseka_Text(_nIdxCTRL).FontSize = _objNIZ(12)
                        _arPozOdseka_Text(_nIdxCTRL).FontBold = _objNIZ(13)
                        _arPozOdseka_Text(_nIdxCTRL).FontItalic = _objNIZ(14)
                        _arPozOdseka_Text(_nIdxCTRL).FontUnderline = _objNIZ(15)
                        _arPozOdseka_Text(_nIdxCTRL).Poravnava = UCase(_objNIZ(1))
                        _arPozOdseka_Text(_nIdxCTRL).sOkvir = UCase(_objNIZ(16))
                        If InStr(1, _sNiz, "/SLIKACOL/") = 0 Then
                            ' Picture columns are never fitted. Text without line breaks that is
                            ' wider than its column is first shrunk in half-point steps, never
                            ' below 8 points. Right-aligned text first loses its thousands dots
                            ' and starts half a point higher, so the original size is tried once
                            ' more without them. From 10 points, a left-aligned text tries 9.5, 9,
                            ' 8.5 and 8.
                            If (_nTekWidth > _nSirinaDIC) And (InStr(1, _sNiz, vbCrLf) = 0) Then

                                ' ***********************************************
                                '   Poskusi izpisati besedilo v eni vrstici z
                                '   zmanjsevanjem pisave
                                ' ***********************************************
                                _bNizzSeNatisne = False
                                Dim _nFontSize As Single
                                _nFontSize = _objFont.Size

                                If UCase(_objNIZ(1)) = "R" Then
                                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                                    '   Tukaj odstranimo locila tisocic
                                    '
                                    _sNiz = IzlociMPiko(_sNiz)
                                    _nFontSize = _nFontSize + 0.5
                                End If
                                Do While (_nFontSize - 0.5) >= 8
                                    _nFontSize = _nFontSize - 0.5
                                    Dim _objFont1 As New Font(_objFont.Name, _nFontSize, _ofontStyle)
                                    If _TextWidth(_objGraphics, _sNiz, _objFont1) <= _nSirinaDIC Then
                                        _bNizzSeNatisne = True

                                        _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _TextWidth(_objGraphics, _sNiz, _objFont1)
                                        _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _TextHeight(_objGraphics, _sNiz, _objFont1)
                                        _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP
                                        _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _objFont1.Size
                                        _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _sNiz
                                        _objFont1.Dispose()
                                        _objFont1 = Nothing
                                        Exit Do
                                    End If
                                    _objFont1.Dispose()
                                    _objFont1 = Nothing
                                Loop

                                ' Shrinking did not help, so the original text is wrapped at the
                                ' layout font. Characters are added while the line still fits. At
                                ' an overflow, a left-aligned line is cut back to its last space,
                                ' and a right-aligned line drops its last character and ends in
                                ' "»". With alignment "O", the text is cut to a single line ending
                                ' in "»". The first line's height is kept in nVisinaCRLFIZP.
                                If Not _bNizzSeNatisne Then
                                    Dim _bPrviVDF As Boolean
                                    Dim _sCRLF As String
                                    Dim _sNiz_2 As String
                                    Dim _nZadnjiSpace As Integer
                                    Dim _nZadnjiZacZgEnter As Integer

                                    _sNiz = _arPozOdseka_Text(_nIdxCTRL).cNizDIC
                                    _sCRLF = ""
                                    _sNiz_2 = ""
                                    _bPrviVDF = True
                                    _nZadnjiSpace = 0
                                    _nZadnjiZacZgEnter = 0
                                    _nIdx = 1

                                    For _nIdx = 1 To Len(_sNiz)

                                        If _TextWidth(_objGraphics, RTrim(_sCRLF & Mid(_sNiz, _nIdx, 1)), _objFont) <= _nSirinaDIC Then
                                            _sCRLF &= Mid(_sNiz, _nIdx, 1)

                                            If Mid(_sNiz, _nIdx, 1) = " " Then
                                                _nZadnjiSpace = _nIdx
                                            End If
                                        Else
                                            'Zacni nov niz
                                            If _bOdseciNiz And UCase(_objNIZ(1)) = "L" Then
                                                ' Samo v prvi vrstici podatke skrajsaj, ostali prikazi v celoti
                                                _sCRLF = SplosneFinP._Left(_sCRLF, _sCRLF.Length - 1) & "»"
                                                _sNiz_2 = ""
                                                Exit For
                                            End If

                                            If UCase(_objNIZ(1)) = "R" Then
                                                If Len(_sCRLF) > 0 Then
                                                    _nIdx -= 1
                                                    _sCRLF = Left(_sCRLF, Len(_sCRLF) - 1) & Chr(187)
                                                Else
                                                    _sCRLF = ""
                                                End If
                                            End If

                                            ' The loop index is moved to just past the last space,
                                            ' so the next line starts with the word that did not
                                            ' fit.
                                            If (UCase(_objNIZ(1)) = "L") And _nZadnjiSpace > 1 And _nZadnjiSpace - _nZadnjiZacZgEnter >= 0 And Right(_sCRLF, 1) <> " " Then
                                                _nIdx = _nZadnjiSpace + 1
                                                If _nZadnjiSpace - _nZadnjiZacZgEnter >= 0 Then
                                                    _sCRLF = Left(_sCRLF, _nZadnjiSpace - _nZadnjiZacZgEnter)
                                                Else
                                                    _sCRLF = ""
                                                End If
                                                _nZadnjiSpace = 0
                                            End If

                                            _sNiz_2 &= _sCRLF & vbCrLf
                                            If _bPrviVDF Then
                                                _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _TextHeight(_objGraphics, _sCRLF, _objFont)
                                                _bPrviVDF = False
                                            End If
                                            If _nIdx > 1 Then
                                                _sCRLF = Mid(_sNiz, _nIdx, 1)
                                                _nZadnjiZacZgEnter = _nIdx
                                            Else
                                                _sCRLF = ""
                                                _nZadnjiZacZgEnter = 0
                                            End If
                                        End If
                                    Next

                                    _sNiz_2 &= _sCRLF
                                    _sNiz = _sNiz_2
                                    _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _sNiz
                                    _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _TextWidth(_objGraphics, _sNiz, _objFont)
                                End If
                            ElseIf (InStr(1, _sNiz, vbCrLf) > 0) Then
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _TextHeight(_objGraphics, Left(_sNiz, InStr(1, _sNiz, vbCrLf) - 1), _objFont)
                                If (_TextHeight(_objGraphics, _sNiz, _objFont) + _nKjesmoY > _nDolStrani) Then
                                    Dim _nFontSize As Single
                                    _nFontSize = _objFont.Size

                                    Do While (_nFontSize - 0.5) >= 8
                                        _nFontSize = _nFontSize - 0.5
                                        Dim _objFont1 As New Font(_objFont.Name, _nFontSize, _ofontStyle)
                                        If (_TextHeight(_objGraphics, _sNiz, _objFont1) + _nKjesmoY <= _nDolStrani) Then
                                            _bNizzSeNatisne = True

                                            _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _TextWidth(_objGraphics, _sNiz, _objFont1)
                                            _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _TextHeight(_objGraphics, _sNiz, _objFont1)
                                            _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC = _TextHeight(_objGraphics, _sNiz, _objFont1)
                                            If (InStr(1, _sNiz, vbCrLf) > 0) Then
                                                _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _TextHeight(_objGraphics, Left(_sNiz, InStr(1, _sNiz, vbCrLf) - 1), _objFont1)
                                            Else
                                                _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP
                                            End If
                                            _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _objFont1.Size

                                            _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _sNiz
                                            _objFont1.Dispose()
                                            _objFont1 = Nothing
                                            Exit Do
                                        End If
                                        _objFont1.Dispose()
                                        _objFont1 = Nothing
                                    Loop
                                End If
                            End If
                        End If

                        ' Col gets the resolved and possibly wrapped text. The size chosen by the
                        ' fitting above is written into FontC further down.
                        _objZapWritHB("Col" & _nIdxCTRL) = _sNiz

                        ' CXC holds the right edge for R, the left edge for L and the centre for
                        ' C; the cursor always ends at the column's right edge. _nZamikDesPoravn
                        ' is what a following continued column can borrow. For L it is the gap
                        ' after the text (a 30 mm column with 20 mm of text gives 10), for C half
                        ' the gap, and for R nothing, unless the column is blank, in which case it
                        ' is the whole width.
                        Select Case UCase(_objNIZ(1))
                            Case "R"
                                _nKjeSmoX = _nKjeSmoX + _nSirinaDIC
                                _objZapWritHB("CXC" & _nIdxCTRL) = _nKjeSmoX
                                _arPozOdseka_Text(_nIdxCTRL).nStartX = _nKjeSmoX - _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP
                                If _TextWidth(_objGraphics, Trim(_sNiz), _objFont) = 0 Then
                                    _nZamikDesPoravn = _nSirinaDIC
                                Else
                                    _nZamikDesPoravn = 0
                                End If

                            Case "L", " "
                                If _bNadaljujNiz Then
                                    _nKjeSmoX = _nKjeSmoX - _nZamikDesPoravn
                                End If
                                _objZapWritHB("CXC" & _nIdxCTRL) = _nKjeSmoX
                                _arPozOdseka_Text(_nIdxCTRL).nStartX = _nKjeSmoX
                                _nKjeSmoX = _nKjeSmoX + _nSirinaDIC
                                _nZamikDesPoravn = _nSirinaDIC - _TextWidth(_objGraphics, _sNiz, _objFont)
                            Case "C"
                                _nKjeSmoX = _nKjeSmoX + (_nSirinaDIC / 2)
                                _objZapWritHB("CXC" & _nIdxCTRL) = _nKjeSmoX
                                _arPozOdseka_Text(_nIdxCTRL).nStartX = _nKjeSmoX - (_arPozOdseka_Text(_nIdxCTRL).nSirinaIZP / 2)
                                _nKjeSmoX = _nKjeSmoX + (_nSirinaDIC / 2)
                                If _TextWidth(_objGraphics, Trim(_sNiz), _objFont) = 0 Then
                                    _nZamikDesPoravn = _nSirinaDIC
                                Else
                                    _nZamikDesPoravn = (_nSirinaDIC - _TextWidth(_objGraphics, _sNiz, _objFont)) / 2
                                End If
                        End Select

                        _arPozOdseka_Text(_nIdxCTRL).nSirinaStolpca = _nSirinaDIC

                        ' This is the height, at the layout font, of the text as it will be output
                        ' after any wrapping. A "2" or a "4" in format field 16 adds 0.4 mm, and
                        ' both together add 0.8 mm, to both the wanted and the output heights.
                        ' Picture, EAN and QR columns get no extra.
                        _nTekHeight = _TextHeight(_objGraphics, _sNiz, _objFont)
                        _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _nTekHeight
                        If Not (_objNIZ(16) Is Nothing) Then
                            If Not _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/SLIKACOL/") And Not _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("$EANCOL$") And Not _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("$QR_CODE$") Then
                                If (InStr(_objNIZ(16).ToString, "2") <> 0) And (InStr(_objNIZ(16).ToString, "4") <> 0) Then
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _nTekHeight + 0.8
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC + 0.8
                                ElseIf InStr(_objNIZ(16).ToString, "2") <> 0 Then
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _nTekHeight + 0.4
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC + 0.4
                                ElseIf InStr(_objNIZ(16).ToString, "4") <> 0 Then
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _nTekHeight + 0.4
                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC + 0.4
                                End If
                            End If
                        End If

                        ' The text colour is black unless the style's colour name is RED or GREEN.
                        Dim _colorFonta As System.Drawing.Color = Drawing.Color.Black
                        If _objNIZ(11).ToString.ToUpper = "RED" Then
                            _colorFonta = Drawing.Color.Red
                        ElseIf _objNIZ(11).ToString.ToUpper = "GREEN" Then
                            _colorFonta = Drawing.Color.Green
                        End If

                        ' FontC is a semicolon list: font name with an optional leading "|", size,
                        ' bold, italic, underline, background colour, text colour (both as Win32
                        ' values, the text colour directly followed by an optional "|"), column
                        ' width in mm, and format field 6. The size is the shrunk size when one
                        ' was chosen, otherwise the font's size. The passes below rewrite only
                        ' this second field.
                        _objZapWritHB("FontC" & _nIdxCTRL) = _objNIZ(17) & _objNIZ(10).ToString & ";" & IIf(_arPozOdseka_Text(_nIdxCTRL).nFSizeIZP <> _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC, _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP, _objFont.Size) & ";" & _objNIZ(13) & ";" & _objNIZ(14) & ";" & _objNIZ(15) & ";" & _nBarvaOzadja & ";" & System.Drawing.ColorTranslator.ToWin32(_colorFonta) & _objNIZ(18) & ";" & _nSirinaDIC & ";" & _objNIZ(19)


                    Next  '_nIdxCTRL

                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    '
                    '   Levo poravnanim stolpcem, ki smo jim zmanjsali pisavo, vrnemo prvotno
                    '   pisavo, ce je do naslednjega stolpca dovolj prostora, sicer besedilo
                    '   prelomimo v vec vrstic.
                    '
                    For _nIdxCTRL = 1 To _nStStolpcev - 1

                        If ((_arPozOdseka_Text(_nIdxCTRL).nFSizeDIC <> _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP) Or (_arPozOdseka_Text(_nIdxCTRL).nVisinaDIC <> _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP)) And _arPozOdseka_Text(_nIdxCTRL).cPoravnava = "L" Then

                            ' The room ends at the column's own right edge when its frame field
                            ' contains "3". Otherwise it ends at the start of the next column with
                            ' output text, or at the start of the last column if all the following
                            ' ones are empty. The original text at the layout size is kept if its
                            ' start plus its width does not pass that point.
                            Dim _nStartDesna As Single = 0
                            If _arPozOdseka_Text(_nIdxCTRL).sOkvir.ToString.Contains("3") And Not _arPozOdseka_Text(_nIdxCTRL).cNizDIC.ToString.Contains("/SLIKACOL/") And Not _arPozOdseka_Text(_nIdxCTRL).cNizDIC.ToString.Contains("$EANCOL$") And Not _arPozOdseka_Text(_nIdxCTRL).cNizDIC.ToString.Contains("$QR_CODE$") Then
                                _nStartDesna = _arPozOdseka_Text(_nIdxCTRL).nStartX + _arPozOdseka_Text(_nIdxCTRL).nSirinaStolpca
                            Else
                                For _nIdx = _nIdxCTRL + 1 To _nStStolpcev

                                    If _arPozOdseka_Text(_nIdx).nSirinaIZP <> 0 Then
                                        _nStartDesna = _arPozOdseka_Text(_nIdx).nStartX
                                        Exit For
                                    End If

                                    _nStartDesna = _arPozOdseka_Text(_nIdx).nStartX

                                Next _nIdx
                            End If


                            _sNiz = _arPozOdseka_Text(_nIdxCTRL).cNizDIC

                            If (_arPozOdseka_Text(_nIdxCTRL).nStartX + _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC <= _nStartDesna) Then
                                'Povecaj pisavo
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC
                                _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _arPozOdseka_Text(_nIdxCTRL).cNizDIC
                                _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC
                                _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC

                            Else
                                'Zmanjsuj pisavo
                                _nSirinaZaOdbit = _nStartDesna - _arPozOdseka_Text(_nIdxCTRL).nStartX

                                _ofontStyle = FontStyle.Regular

                                If _arPozOdseka_Text(_nIdxCTRL).FontBold = True Then
                                    _ofontStyle = _ofontStyle Or FontStyle.Bold
                                End If
                                If _arPozOdseka_Text(_nIdxCTRL).FontItalic = True Then
                                    _ofontStyle = _ofontStyle Or FontStyle.Italic
                                End If
                                If _arPozOdseka_Text(_nIdxCTRL).FontUnderline = True Then
                                    _ofontStyle = _ofontStyle Or FontStyle.Underline
                                End If

                                Dim _objFont1 As New System.Drawing.Font(_arPozOdseka_Text(_nIdxCTRL).FontName, _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC, _ofontStyle)

                                Dim _bPrviVDF As Boolean
                                Dim _sCRLF As String
                                Dim _sNiz_2 As String
                                Dim _nZadnjiSpace As Integer
                                Dim _nZadnjiZacZgEnter As Integer

                                _sCRLF = ""
                                _sNiz_2 = ""
                                _bPrviVDF = True
                                _nZadnjiSpace = 0
                                _nZadnjiZacZgEnter = 0
                                _nIdx = 1

                                For _nIdx = 1 To Len(_sNiz)

                                    If _TextWidth(_objGraphics, _sCRLF & Mid(_sNiz, _nIdx, 1), _objFont1) <= _nSirinaZaOdbit Then
                                        _sCRLF &= Mid(_sNiz, _nIdx, 1)

                                        If Mid(_sNiz, _nIdx, 1) = " " Then
                                            _nZadnjiSpace = _nIdx
                                        End If
                                    Else

                                        If _bOdseciNiz And _arPozOdseka_Text(_nIdxCTRL).Poravnava = "L" Then
                                            ' Samo v prvi vrstici podatke skrajsaj, ostali prikazi v celoti
                                            _sNiz_2 = ""
                                            Exit For
                                        End If

                                        If _arPozOdseka_Text(_nIdxCTRL).Poravnava = "R" Then
                                            _nIdx -= 1
                                            _sCRLF = Left(_sCRLF, Len(_sCRLF) - 1) & Chr(187)
                                        End If

                                        If (_arPozOdseka_Text(_nIdxCTRL).Poravnava = "L") And _nZadnjiSpace > 1 And _nZadnjiSpace - _nZadnjiZacZgEnter >= 0 And Right(_sCRLF, 1) <> " " Then
                                            _nIdx = _nZadnjiSpace + 1
                                            _sCRLF = Left(_sCRLF, _nZadnjiSpace - _nZadnjiZacZgEnter)
                                            _nZadnjiSpace = 0
                                        End If

                                        _sNiz_2 &= _sCRLF & vbCrLf
                                        If _bPrviVDF Then
                                            _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = _TextHeight(_objGraphics, _sCRLF, _objFont1)
                                            _bPrviVDF = False
                                        End If
                                        _sCRLF = Mid(_sNiz, _nIdx, 1)
                                        _nZadnjiZacZgEnter = _nIdx
                                    End If
                                Next

                                _sNiz_2 &= _sCRLF
                                _sNiz = _sNiz_2

                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _TextHeight(_objGraphics, _sNiz, _objFont1)
                                _arPozOdseka_Text(_nIdxCTRL).cNizIZP = _sNiz

                                _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC
                                _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _TextWidth(_objGraphics, _sNiz, _objFont1)

                                _objFont1.Dispose()
                                _objFont1 = Nothing
                                _ofontStyle = FontStyle.Regular
                            End If
                            ' In both cases, the size field (index 1) of FontC is replaced by the
                            ' layout size and Col by the chosen text. A left-aligned column
                            ' handled here therefore never keeps its shrunk size.
                            Dim _sNovFontString As String
                            Dim _nIdxVAtr As Integer
                            _sFontString = Split(_objZapWritHB("FontC" & _nIdxCTRL).ToString, ";")
                            _sNovFontString = ""

                            For _nIdxVAtr = 0 To UBound(_sFontString)
                                If _nIdxVAtr = 1 Then
                                    _sNovFontString &= ";" & _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC
                                Else
                                    _sNovFontString = _sNovFontString & IIf(_sNovFontString = "", "", ";") & _sFontString(_nIdxVAtr)

                                End If
                            Next

                            _objZapWritHB("FontC" & _nIdxCTRL) = _sNovFontString
                            _objZapWritHB("Col" & _nIdxCTRL) = _arPozOdseka_Text(_nIdxCTRL).cNizIZP

                        End If

                    Next




                    ' Right-aligned columns get the mirror check, from column 2 on. The boundary
                    ' is the end of the nearest column to the left that has output text. If the
                    ' original text, right-aligned to the same right edge, would still start at or
                    ' after that boundary, the layout size and original text come back; otherwise
                    ' the shrunk version stays, and there is no wrapping here.
                    For _nIdxCTRL = 2 To _nStStolpcev
                        If ((_arPozOdseka_Text(_nIdxCTRL).nFSizeDIC <> _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP) Or (_arPozOdseka_Text(_nIdxCTRL).nVisinaDIC <> _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP)) And _arPozOdseka_Text(_nIdxCTRL).cPoravnava = "R" Then

                            Dim _nStartDesna As Single = 0
                            For _nIdx = _nIdxCTRL - 1 To 1 Step -1

                                If _arPozOdseka_Text(_nIdx).nSirinaIZP <> 0 Then
                                    _nStartDesna = _arPozOdseka_Text(_nIdx).nStartX + _arPozOdseka_Text(_nIdx).nSirinaIZP
                                    Exit For
                                End If

                                _nStartDesna = _arPozOdseka_Text(_nIdx).nStartX + _arPozOdseka_Text(_nIdx).nSirinaIZP

                            Next _nIdx

                            ' nStartX + nSirinaIZP is the fixed right edge, and subtracting the
                            ' original width gives where the original text would start. For
                            ' example, with a right edge of 100, an original width of 30 and a
                            ' boundary at 65, the start is 70 >= 65, so the original is restored.
                            If (_arPozOdseka_Text(_nIdxCTRL).nStartX + _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP - _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC >= _nStartDesna) Then
                                'Povecaj pisavo

                                Dim _sNovFontString As String
                                Dim _nIdxVAtr As Integer
                                _sFontString = Split(_objZapWritHB("FontC" & _nIdxCTRL).ToString, ";")
                                _sNovFontString = ""

                                For _nIdxVAtr = 0 To UBound(_sFontString)
                                    If _nIdxVAtr = 1 Then
                                        _sNovFontString &= ";" & _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC
                                    Else
                                        _sNovFontString = _sNovFontString & IIf(_sNovFontString = "", "", ";") & _sFontString(_nIdxVAtr)

                                    End If
                                Next

                                _objZapWritHB("FontC" & _nIdxCTRL) = _sNovFontString
                                _objZapWritHB("Col" & _nIdxCTRL) = _arPozOdseka_Text(_nIdxCTRL).cNizDIC
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _arPozOdseka_Text(_nIdxCTRL).nVisinaDIC
                                _arPozOdseka_Text(_nIdxCTRL).nStartX = _arPozOdseka_Text(_nIdxCTRL).nStartX + _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP - _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC
                                _arPozOdseka_Text(_nIdxCTRL).nFSizeIZP = _arPozOdseka_Text(_nIdxCTRL).nFSizeDIC
                                _arPozOdseka_Text(_nIdxCTRL).nSirinaIZP = _arPozOdseka_Text(_nIdxCTRL).nSirinaDIC

                            End If

                        End If

                        ' This loop also handles special markers, but only for columns 2 onward.
                        ' Picture columns get a height of 6 for /SLIKAEMAIL, 5 for /SLIKAPDF and
                        ' otherwise the section's visina. They also lose any line breaks that
                        ' wrapping inserted.
                        If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/SLIKACOL/") Then
                            'Za slike nastavi visino
                            If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/SLIKAEMAIL") Then
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = 6
                            ElseIf _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/SLIKAPDF") Then
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = 5
                            Else
                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _objZaIzpisHIR("visina")
                            End If
                            _objZapWritHB("Col" & _nIdxCTRL) = Replace(_objZapWritHB("Col" & _nIdxCTRL).ToString, vbCrLf, "")
                            ' For KONEC/PODPIS, the picture bytes are the signature found through
                            ' _sPAR1. Otherwise the data row field named after the second "/" is
                            ' copied, so "/SLIKACOL/FOTO" reads the field FOTO.
                            If UCase(_sVrstaIzpisa) = "KONEC/PODPIS" Then
                                If _sPAR1 <> "0." Then
                                    _oFooteLogoImage = _VrniSlikoFromStevilkaPodpis(_sPAR1, False, _bySlikaPodpis)
                                    If Not _oFooteLogoImage Is Nothing Then _oFooteLogoImage.Dispose()
                                    If Not _bySlikaPodpis Is Nothing Then

                                        _objZapWritHB("slika") = _bySlikaPodpis
                                    End If
                                End If
                            Else

                                _objZapWritHB("SLIKA") = _objZaPoljeDR(Split(_objZapWritHB("Col" & _nIdxCTRL).ToString, "/")(2).Trim)

                            End If
                        End If

                        ' Barcode and QR columns take the section's visina as their height. The
                        ' last five characters of the text, with line breaks removed, are resolved
                        ' again by _VrniNiz as a token and stored after the marker. Only
                        ' parameters 1 to 21 are passed on; the others are "0.".
                        If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("$EANCOL$") Then
                            _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _objZaIzpisHIR("visina")
                            Dim _sSifra As String
                            _sSifra = Right(Replace(_objZapWritHB("Col" & _nIdxCTRL).ToString, vbCrLf, ""), 5)
                            _objZapWritHB("Col" & _nIdxCTRL) = "$EANCOL$;" & _VrniNiz(_sSifra, _objZaPoljeDR, _
                                                                            _sPAR1, _sPAR2, _
                                                                            _sPAR3, _sPAR4, _
                                                                            _sPAR5, _sPAR6, _
                                                                            _sPAR7, _sPAR8, _
                                                                            _sPAR9, _sPAR10, _
                                                                            _sPAR11, _sPAR12, _
                                                                            _sPAR13, _sPAR14, _
                                                                            _sPAR15, _sPAR16, _
                                                                            _sPAR17, _sPAR18, _
                                                                            _sPAR19, _sPAR20, _
                                                                            _sPAR21, "0.", "0.", _
                                                                            "0.", "0.", "0.", _
                                                                            "0.", "0.", "0.")

                        End If

                        If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("$QR_CODE$") Then
                            _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = _objZaIzpisHIR("visina")
                            Dim _sSifra As String
                            _sSifra = Right(Replace(_objZapWritHB("Col" & _nIdxCTRL).ToString, vbCrLf, ""), 5)
                            _objZapWritHB("Col" & _nIdxCTRL) = "$QR_CODE$;" & _VrniNiz(_sSifra, _objZaPoljeDR, _
                                                                            _sPAR1, _sPAR2, _
                                                                            _sPAR3, _sPAR4, _
                                                                            _sPAR5, _sPAR6, _
                                                                            _sPAR7, _sPAR8, _
                                                                            _sPAR9, _sPAR10, _
                                                                            _sPAR11, _sPAR12, _
                                                                            _sPAR13, _sPAR14, _
                                                                            _sPAR15, _sPAR16, _
                                                                            _sPAR17, _sPAR18, _
                                                                            _sPAR19, _sPAR20, _
                                                                            _sPAR21, "0.", "0.", _
                                                                            "0.", "0.", "0.", _
                                                                            "0.", "0.", "0.")

                        End If

                        ' Delivery-note lines can carry a signature picture when PODPISNADOBAVNICI
                        ' is on. The key is the year of the date in the last eight characters,
                        ' then "A" and either two characters from offset 5 plus six from offset 8
                        ' when the text contains "/", or "00" plus six from offset 5. The picture
                        ' bytes are looked up in Datoteke_Binary by that key. Contains is
                        ' case-sensitive, so "Začasna dob.:" never enters this branch.
                        If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("Dob.:") Then
                            ' Prodaja mora prikazati sliko podpisa na dobavnici
                            If _VARGLOB("PODPISNADOBAVNICI", "L", Nothing, False) Then
                                Dim _sSTVILKA_PODPIS As String
                                _sSTVILKA_PODPIS = Year(CDate(_objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(_objZapWritHB("Col" & _nIdxCTRL).ToString.Length - 8, 8)))
                                If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/") Then
                                    _sSTVILKA_PODPIS += "A" + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(5, 2) + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(8, 6)
                                Else
                                    _sSTVILKA_PODPIS += "A00" + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(5, 6)
                                End If
                                Using _odHDABase As New HDABase("P", 120)
                                    Try
                                        _odHDABase._sSQL = "select slika from Datoteke_Binary where stevilka='" & Replace(_sSTVILKA_PODPIS, "'", "''") & "'"
                                        _odHDABase._FillDataReader()

                                        If _odHDABase._objDataReader.HasRows Then
                                            While _odHDABase._objDataReader.Read
                                                _objZapWritHB("SLIKA") = _odHDABase._objDataReader("slika")
                                            End While
                                        End If
                                    Catch ex As Exception
                                        MessageBox.Show(ex.Message, _gsUporabnik)
                                    End Try
                                End Using

                            End If
                        ElseIf _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("Začasna dob.:") Then
                            ' Temporary delivery notes use "U" and offsets 13 and 16. When a
                            ' picture is found, the column height becomes 10 mm and its first-line
                            ' height is raised to at least 10.
                            If _VARGLOB("PODPISNADOBAVNICI", "L", Nothing, False) Then
                                Dim _sSTVILKA_PODPIS As String
                                _sSTVILKA_PODPIS = Year(CDate(_objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(_objZapWritHB("Col" & _nIdxCTRL).ToString.Length - 8, 8)))
                                If _objZapWritHB("Col" & _nIdxCTRL).ToString.Contains("/") Then
                                    _sSTVILKA_PODPIS += "U" + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(13, 2) + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(16, 6)
                                Else
                                    _sSTVILKA_PODPIS += "U00" + _objZapWritHB("Col" & _nIdxCTRL).ToString.Substring(16, 6)
                                End If
                                Using _odHDABase As New HDABase("P", 120)
                                    Try
                                        _odHDABase._sSQL = "select slika from Datoteke_Binary where stevilka='" & Replace(_sSTVILKA_PODPIS, "'", "''") & "'"
                                        _odHDABase._FillDataReader()

                                        If _odHDABase._objDataReader.HasRows Then
                                            While _odHDABase._objDataReader.Read
                                                _objZapWritHB("SLIKA") = _odHDABase._objDataReader("slika")
                                                _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP = 10
                                                If _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP < 10 Then
                                                    _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP = 10
                                                End If
                                            End While
                                        End If
                                    Catch ex As Exception
                                        MessageBox.Show(ex.Message, _gsUporabnik)
                                    End Try
                                End Using

                            End If
                        End If
                    Next
                    ' The row height is the tallest output column, and MaxHeightCRLF the tallest
                    ' first line, both taken after all the passes above.
                    _nMaxHeight = 0
                    _nMaxHeightCRLF = 0
                    For _nIdxCTRL = 1 To _nStStolpcev
                        If _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP > _nMaxHeight Then
                            _nMaxHeight = _arPozOdseka_Text(_nIdxCTRL).nVisinaIZP
                        End If
                        If _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP > _nMaxHeightCRLF Then
                            _nMaxHeightCRLF = _arPozOdseka_Text(_nIdxCTRL).nVisinaCRLFIZP
                        End If
                    Next

                    _objZapWritHB("MaxCol") = _nStStolpcev
                    _objZapWritHB("MaxHeight") = _nMaxHeight
                    _objZapWritHB("MaxHeightCRLF") = _nMaxHeightCRLF
                    _objZapWritHB("Currenty") = _nKjesmoY
                    _objZapWritHB("Page") = _nCurrPage
                    _objZapWritHB("Status") = _sVrstaIzpisa

                    Dim _bIsBrezIzpisa As Boolean
                    _bIsBrezIzpisa = _bBrezIzpisa  'zapomnimo _bBrezIzpisa ce je bil vklopljen
                    If _nIdxPOZ > 0 Then
                        Dim _bVrsticaLezi As Boolean
                        _bVrsticaLezi = True
                        For _nIdxCTRL = 1 To _nStStolpcev

                            If _arPozOdseka_Text(_nIdxCTRL).cNizIZP.ToString.Trim <> "" And _nIdxCTRL <> _nIdxPOZ Then
                                _bVrsticaLezi = False
                            End If
                        Next
                        If _bVrsticaLezi = True And _bNOLit = False Then
                            _bBrezIzpisa = True
                        End If
                    End If

                    If Not _bBrezIzpisa Then
                        _vRadek = Not _vRadek
                    End If
                    ' Oznaci receives the alternating flag, which has been flipped only if the row
                    ' is to be output.
                    _objZapWritHB("Oznaci") = _vRadek

                    ' The height is counted even when the row is not added.
                    _nVisina += _nMaxHeight

                    If Not _bBrezIzpisa Then

                        ' A line marked with L_D_S "B" is dropped when every column is blank,
                        ' unless the global BLT is on. A dropped row neither moves the cursor nor
                        ' is added, but its height was already counted above and the shading flag
                        ' already flipped.
                        If JeNul(_objZapOP("L_D_S"), "") = "B" Then

                            'Glede na parameter se določi ali naj se prazna vrstica izpiše ali izpusti
                            Dim _bPrazna As Boolean = True
                            For _nIdxCTRL = 1 To _nStStolpcev
                                If _objZapWritHB("Col" & _nIdxCTRL).ToString.Trim <> "" Then
                                    _bPrazna = False
                                    Exit For
                                End If
                            Next
                            If (Not _bPrazna) Or (_VARGLOB("BLT", "L", Nothing, False)) Then
                                _nKjesmoY += _nMaxHeight

                                _objHiBrowseDT.Rows.Add(_objZapWritHB)
                            End If

                        Else
                            _nKjesmoY += _nMaxHeight
                            _objHiBrowseDT.Rows.Add(_objZapWritHB)
                        End If
                    End If

                    _bBrezIzpisa = _bIsBrezIzpisa 'ponovno nastavimo prvotni _bBrezIzpisa
                    _objZapWritHB = Nothing

                Next 'objZapOP

                ' Rules below the lines mirror those above: BELOW or HSIDES gives a single rule,
                ' BELOW/D or HSIDES/D a double one. HSIDES therefore draws both and frames the
                ' section.
                Select Case UCase(_objZaIzpisHIR("okvir"))
                    Case "HSIDES", "BELOW"
                        If Not _bBrezIzpisa Then
                            _objZapWritHB = _objHiBrowseDT.NewRow

                            _objZapWritHB("Col1") = "/LINE/"
                            If _nIzpDok_ZamikDesPodatkovGl <> 0 And UCase(_objZaIzpisHIR("IME").ToString) = "DOK_HEADER/1LLB" Then
                                _nSirinaDIC = _nSirStrani * ((_objZaIzpisHIR("sirina") - _nIzpDok_ZamikDesPodatkovGl) / 100)
                            Else
                                _nSirinaDIC = (_nSirStrani * _objZaIzpisHIR("sirina")) / 100
                            End If
                            If UCase(_objZaIzpisHIR("Poravnava")) = "R" Then
                                _objZapWritHB("CXC1") = _nRobLevi + _nSirStrani - _nSirinaDIC
                            Else
                                If UCase(_objZaIzpisHIR("Poravnava")) = "C" Then
                                    _objZapWritHB("CXC1") = _nRobLevi + (_nSirStrani - _nSirinaDIC) / 2
                                Else
                                    _objZapWritHB("CXC1") = _nRobLevi
                                End If
                            End If
                            _objZapWritHB("CurrentX2") = _objZapWritHB("CXC1") + _nSirinaDIC

                            _objZapWritHB("MaxCol") = 1
                            _objZapWritHB("MaxHeight") = 1
                            _objZapWritHB("Currenty") = _nKjesmoY
                            _objZapWritHB("Page") = _nCurrPage

                            _nKjesmoY += 1
                            _objZapWritHB("oznaci") = False

                            _objHiBrowseDT.Rows.Add(_objZapWritHB)
                            _objZapWritHB = Nothing

                        End If
                        _nVisina += 1


                    Case "BELOW/D", "HSIDES/D"
                        If Not _bBrezIzpisa Then
                            _objZapWritHB = _objHiBrowseDT.NewRow

                            _objZapWritHB("Col1") = "/DLINE/"

                            _nSirinaDIC = (_nSirStrani * _objZaIzpisHIR("sirina")) / 100
                            If UCase(_objZaIzpisHIR("Poravnava")) = "R" Then
                                _objZapWritHB("CXC1") = _nRobLevi + _nSirStrani - _nSirinaDIC
                            Else
                                If UCase(_objZaIzpisHIR("Poravnava")) = "C" Then
                                    _objZapWritHB("CXC1") = _nRobLevi + (_nSirStrani - _nSirinaDIC) / 2
                                Else
                                    _objZapWritHB("CXC1") = _nRobLevi
                                End If
                            End If
                            _objZapWritHB("CurrentX2") = _objZapWritHB("CXC1") + _nSirinaDIC

                            _objZapWritHB("MaxCol") = 1
                            _objZapWritHB("MaxHeight") = 1.5
                            _objZapWritHB("Currenty") = _nKjesmoY
                            _objZapWritHB("Page") = _nCurrPage
                            _nKjesmoY += 1.5
                            _objZapWritHB("oznaci") = False

                            _objHiBrowseDT.Rows.Add(_objZapWritHB)
                            _objZapWritHB = Nothing

                        End If
                        _nVisina += 1.5
                End Select

                ' After the section's line rows, the gathered CSV or TXT text is written as one
                ' line to _objFileTxt, if a file is open.
                If _bCSV Then
                    If (_objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1" And _objZaIzpisHIR("tab_pogoj").ToString = "CSV_header") Or _objZaIzpisHIR("tab_pogoj").ToString = "CSV_vrstica" Or _objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER/CSV" Then
                        If Not IsNothing(_objFileTxt) Then
                            _objFileTxt.WriteLine(_CSVName)
                        End If

                    End If
                End If

                If _bTXT Then
                    If (_objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1" And _objZaIzpisHIR("tab_pogoj").ToString = "TXT_header") Or _objZaIzpisHIR("tab_pogoj").ToString = "TXT_vrstica" Or _objZaIzpisHIR("vrsta").ToString.ToUpper = "HEADER1/TXT" Then
                        If Not IsNothing(_objFileTxt) Then
                            _objFileTxt.WriteLine(_CSVName)
                        End If

                    End If
                End If
            Next 'objZaIzpisHIR
        End If

        ' Only the last font created in the column loop is still alive here; the temporary fonts
        ' were disposed as they were used.
        If Not _objFont Is Nothing Then
            _objFont.Dispose()
        End If

        _objForm.Dispose()
        _objGraphics.Dispose()

        _objFont = Nothing
        _ofontStyle = Nothing
        _objForm = Nothing
        _objGraphics = Nothing

        ' The sum of the image, rule and line heights in mm, returned as Decimal.
        Return CDec(_nVisina)
    End Function
    ''' <summary>
    ''' Resolves one cell token to text. The prefixes "&amp;" (title case) and "_" (continue the
    ''' previous column) are stripped in that order. The rest is read as a form-control token, a
    ''' #FIELD# header field, a !PARn parameter, a !FIELD data field, or literal text that is
    ''' translated. Afterwards, placeholders for the two VAT rates and the domestic currency are
    ''' filled in.
    ''' </summary>
    Private Function _VrniNiz(ByVal niz As String, _
                             ByVal RsZaPolje As DataRow, _
                            Optional ByVal _sPAR1 As String = "0.", _
                            Optional ByVal _sPAR2 As String = "0.", _
                            Optional ByVal _sPAR3 As String = "0.", _
                            Optional ByVal _sPAR4 As String = "0.", _
                            Optional ByVal _sPAR5 As String = "0.", _
                            Optional ByVal _sPAR6 As String = "0.", _
                            Optional ByVal _sPAR7 As String = "0.", _
                            Optional ByVal _sPAR8 As String = "0.", _
                            Optional ByVal _sPAR9 As String = "0.", _
                            Optional ByVal _sPAR10 As String = "0.", _
                            Optional ByVal _sPAR11 As String = "0.", _
                            Optional ByVal _sPAR12 As String = "0.", _
                            Optional ByVal _sPAR13 As String = "0.", _
                            Optional ByVal _sPAR14 As String = "0.", _
                            Optional ByVal _sPAR15 As String = "0.", _
                            Optional ByVal _sPAR16 As String = "0.", _
                            Optional ByVal _sPAR17 As String = "0.", _
                            Optional ByVal _sPAR18 As String = "0.", _
                            Optional ByVal _sPAR19 As String = "0.", _
                            Optional ByVal _sPAR20 As String = "0.", _
                            Optional ByVal _sPAR21 As String = "0.", _
                            Optional ByVal _sPAR22 As String = "0.", _
                            Optional ByVal _sPAR23 As String = "0.", _
                            Optional ByVal _sPAR24 As String = "0.", _
                            Optional ByVal _sPAR25 As String = "0.", _
                            Optional ByVal _sPAR26 As String = "0.", _
                            Optional ByVal _sPAR27 As String = "0.", _
                            Optional ByVal _sPAR28 As String = "0.", _
                            Optional ByVal _sPAR29 As String = "0.") As String

        Dim _bVelikeZacetnice As Boolean = False
        Dim _sNiz As String, _sVALUE As String, _bDateVar As Boolean
        _sNiz = ""
        _bDateVar = False
        _sNiz = niz

        ' "&" must come before "_": "&_NAZIV" sets both flags, while "_&NAZIV" leaves the "&" in
        ' the token.
        If Left(_sNiz, 1) = "&" Then
            _bVelikeZacetnice = True
            _sNiz = Right(_sNiz, Len(_sNiz) - 1)
        Else
            _bVelikeZacetnice = False
        End If

        ' _bNadaljujNiz is a class field, not a return value. _IzpisiPoDicu reads it right after
        ' this call for the same column, so each call overwrites the previous column's flag.
        If Left(_sNiz, 1) = "_" Then
            _bNadaljujNiz = True
            _sNiz = Right(_sNiz, Len(_sNiz) - 1)
        Else
            _bNadaljujNiz = False
        End If

        _sVALUE = _sNiz

        ' Form tokens are resolved only when a criteria form is set; without one, they fall
        ' through to the rules further down.
        If (Left(_sNiz, 8) = "</HiText" Or Left(_sNiz, 8) = "</Option" Or Left(_sNiz, 7) = "</Check" Or Left(_sNiz, 7) = "</Combo") And Not _objPogForma Is Nothing Then
            Dim _objsControl As Control()
            Dim _objChkBox As CheckBox
            Dim _objRadioButton As RadioButton
            Dim _indeks As Integer
            Dim _objHiText As HiText
            Dim _objCombo As System.Windows.Forms.ComboBox
            _objsControl = Nothing
            _objHiText = Nothing
            _objRadioButton = Nothing
            _objChkBox = Nothing
            ' After "</HiText" and one separator character, HiText tokens come in three shapes:
            ' "OPIS_" with table and index fields, "OPIS" with the index at position 15, or just
            ' the index at position 10. One- and two-digit indexes are told apart by length:
            ' "</HiText;5" (10 characters) reads 5, and "</HiText;12" (11 characters) reads 12.
            If Left(_sNiz, 8) = "</HiText" And Not _objPogForma Is Nothing Then
                _objsControl = _objPogForma.Controls.Find("HiText", True)
                For _indeks = 0 To _objsControl.Length - 1
                    _objHiText = CType(_objsControl(_indeks), HiText)

                    If UCase(Mid(_sNiz, 10, 5)) = "OPIS_" Then
                        If _objHiText._Index = Split(_sNiz, ";")(2) Then
                            If _objHiText._Poravnava = HiText.Poravnave.CheckBox Then
                                If _objHiText._bCheckBox = True Then
                                    _sVALUE = _objHiText._uConCheckBox.Text
                                Else
                                    _sVALUE = ""
                                End If
                            Else
                                ' The field to read is the part of the second ";" field after its
                                ' first "_": for "</HiText;OPIS_NAZIV;3" it is NAZIV. It is looked
                                ' up in the control's code table by the control's current content,
                                ' and the result reads "content - description", cut to 25
                                ' characters. This local _sTabela hides the class field of the
                                ' same name.
                                Dim _sTabela As String
                                _sTabela = Split(_sNiz, ";")(1)
                                _sTabela = Right(_sTabela, Len(_sTabela) - InStr(_sTabela, "_"))

                                Using _objHDABase As New HDABase("P", 120)
                                    _objHDABase._sSQL = "select " & UCase(_sTabela) & " from " & _objHiText._Sifrant & " where " & _objHiText._VrniPolje & "='" & Replace(_objHiText._Vsebina, "'", "''") & "'"
                                    _objHDABase._FillDataReader()

                                    If _objHDABase._objDataReader.HasRows Then
                                        _objHDABase._objDataReader.Read()
                                        _sVALUE = Left(Trim(_objHiText._Vsebina) & " - " & _objHDABase._objDataReader.Item(0).ToString, 25)
                                    Else
                                        _sVALUE = ""
                                    End If
                                End Using

                            End If
                            Exit For
                        End If

                    ElseIf UCase(Mid(_sNiz, 10, 4)) = "OPIS" Then
                        ' With the OPIS shape, "</HiText;OPIS;3" (15 characters) reads index 3,
                        ' and a 16-character token reads a two-digit index.
                        If _objHiText._Index = CType(Mid(_sNiz, 15, IIf(Len(_sNiz) = 16, 2, 1)), Integer) Then
                            'Izpiši samo opis šifranta brez vsebine polja
                            If _objHiText._Poravnava = HiText.Poravnave.CheckBox Then
                                If _objHiText._bCheckBox = True Then
                                    _sVALUE = _objHiText._uConCheckBox.Text
                                Else
                                    _sVALUE = ""
                                End If
                            Else
                                _sVALUE = _objHiText._ulblOpisSifre.Text
                            End If
                            Exit For
                        End If
                    Else
                        If _objHiText._Index = CType(Mid(_sNiz, 10, IIf(Len(_sNiz) = 11, 2, 1)), Integer) Then
                            _sVALUE = _objHiText._Vsebina
                            Exit For
                        End If
                    End If
                Next
            ElseIf Left(_sNiz, 7) = "</Combo" And Not _objPogForma Is Nothing Then
                ' The second ";" field is an index into the list of controls named P_Combo found
                ' on the form, and that combo's displayed text is used.
                _objsControl = _objPogForma.Controls.Find("P_Combo", True)
                _objCombo = CType(_objsControl(_sNiz.Split(New Char() {";"c})(1)), System.Windows.Forms.ComboBox)
                _sVALUE = _objCombo.Text

            ElseIf Left(_sNiz, 9) = "</Option1" And Not _objPogForma Is Nothing Then
                ' Option groups 1 to 3 yield the text of the first checked radio button named
                ' P_RadioButtonN. If none is checked, the token text itself remains the value.
                _objsControl = _objPogForma.Controls.Find("P_RadioButton1", True)
                For _indeks = 0 To _objsControl.Length - 1
                    _objRadioButton = CType(_objsControl(_indeks), RadioButton)
                    If _objRadioButton.Checked = True Then
                        _sVALUE = _objRadioButton.Text
                        Exit For
                    End If
                Next
            ElseIf Left(_sNiz, 9) = "</Option2" And Not _objPogForma Is Nothing Then
                _objsControl = _objPogForma.Controls.Find("P_RadioButton2", True)
                For _indeks = 0 To _objsControl.Length - 1
                    _objRadioButton = CType(_objsControl(_indeks), RadioButton)
                    If _objRadioButton.Checked = True Then
                        _sVALUE = _objRadioButton.Text
                        Exit For
                    End If
                Next

            ElseIf Left(_sNiz, 9) = "</Option3" And Not _objPogForma Is Nothing Then
                _objsControl = _objPogForma.Controls.Find("P_RadioButton3", True)
                For _indeks = 0 To _objsControl.Length - 1
                    _objRadioButton = CType(_objsControl(_indeks), RadioButton)
                    If _objRadioButton.Checked = True Then
                        _sVALUE = _objRadioButton.Text
                        Exit For
                    End If
                Next
            ElseIf Left(_sNiz, 8) = "</Check1" And Not _objPogForma Is Nothing Then
                ' Check groups yield the captions of all ticked boxes joined by ", ", or an empty
                ' string when none is ticked.
                _objsControl = _objPogForma.Controls.Find("P_CheckBox1", True)
                _sVALUE = ""
                For _indeks = 0 To _objsControl.Length - 1
                    _objChkBox = CType(_objsControl(_indeks), CheckBox)
                    If _objChkBox.Checked = True Then
                        If Len(_sVALUE) > 0 Then
                            _sVALUE = _sVALUE & ", "
                        End If
                        _sVALUE = _sVALUE & _objChkBox.Text
                    End If
                Next

            ElseIf Left(_sNiz, 8) = "</Check2" And Not _objPogForma Is Nothing Then
                _objsControl = _objPogForma.Controls.Find("P_CheckBox2", True)
                _sVALUE = ""
                For _indeks = 0 To _objsControl.Length - 1
                    _objChkBox = CType(_objsControl(_indeks), CheckBox)
                    If _objChkBox.Checked = True Then
                        If Len(_sVALUE) > 0 Then
                            _sVALUE = _sVALUE & ", "
                        End If
                        _sVALUE = _sVALUE & _objChkBox.Text
                    End If
                Next
            ElseIf Left(_sNiz, 8) = "</Check3" And Not _objPogForma Is Nothing Then
                _objsControl = _objPogForma.Controls.Find("P_CheckBox3", True)
                _sVALUE = ""
                For _indeks = 0 To _objsControl.Length - 1
                    _objChkBox = CType(_objsControl(_indeks), CheckBox)
                    If _objChkBox.Checked = True Then
                        If Len(_sVALUE) > 0 Then
                            _sVALUE = _sVALUE & ", "
                        End If
                        _sVALUE = _sVALUE & _objChkBox.Text
                    End If
                Next
            End If
            ' Dates from plain-index HiText controls whose format is "dd.MM.yy" are rewritten by
            ' _PretvoriVSlovenskiDatum. OPIS tokens are not affected, because position 10 in them
            ' is not numeric.
            If IsDate(_sVALUE) And Left(_sNiz, 8) = "</HiText" And IsNumeric(Mid(_sNiz, 10, IIf(Len(_sNiz) = 11, 2, 1))) Then
                If _Vrni_IndexHItext(CType(Mid(_sNiz, 10, IIf(Len(_sNiz) = 11, 2, 1)), Integer), _objPogForma)._NumberFormat = "dd.MM.yy" Then
                    _sVALUE = _PretvoriVSlovenskiDatum(CDate(_sVALUE), False)
                End If
            End If

        ElseIf InStr(1, _sNiz, "#") > 0 Then
            ' With a header row, the text between the first and the last "#" names a field of
            ' _objGlavaDR, and DBNull comes out empty. Without a header row, the text before the
            ' first "#" is translated instead. A single "#" makes the whole token, "#" included,
            ' literal text to translate.
            Dim _nPrvi As Integer
            Dim _nZadnji As Integer
            _nPrvi = InStr(1, _sNiz, "#")
            _nZadnji = InStrRev(_sNiz, "#")

            If _nPrvi <> _nZadnji Then
                'Potem moramo prevesti še možen niz pred #
                If _objGlavaDR Is Nothing Then
                    _sVALUE = Prevodi._Prevedi(Left(_sNiz, _nPrvi - 1))
                Else
                    _sVALUE = JeNul(_objGlavaDR(Mid(_sNiz, _nPrvi + 1, (_nZadnji - (_nPrvi + 1)))), "")
                End If
            Else
                'Ni možnega niza pred znakom #
                _sVALUE = Prevodi._Prevedi(_sNiz)
            End If

        ElseIf Left(_sNiz, 1) = "!" Then
            ' !PAR1 to !PAR29 return the matching argument, which is "0." when it was not given.
            ' Any other "!" token names a field of RsZaPolje; the field name is the token with
            ' every "!" removed.
            Select Case True
                Case _sNiz = "!PAR1"
                    _sVALUE = _sPAR1
                Case _sNiz = "!PAR2"
                    _sVALUE = _sPAR2
                Case _sNiz = "!PAR3"
                    _sVALUE = _sPAR3
                Case _sNiz = "!PAR4"
                    _sVALUE = _sPAR4
                Case _sNiz = "!PAR5"
                    _sVALUE = _sPAR5
                Case _sNiz = "!PAR6"
                    _sVALUE = _sPAR6
                Case _sNiz = "!PAR7"
                    _sVALUE = _sPAR7
                Case _sNiz = "!PAR8"
                    _sVALUE = _sPAR8
                Case _sNiz = "!PAR9"
                    _sVALUE = _sPAR9
                Case _sNiz = "!PAR10"
                    _sVALUE = _sPAR10
                Case _sNiz = "!PAR11"
                    _sVALUE = _sPAR11
                Case _sNiz = "!PAR12"
                    _sVALUE = _sPAR12
                Case _sNiz = "!PAR13"
                    _sVALUE = _sPAR13
                Case _sNiz = "!PAR14"
                    _sVALUE = _sPAR14
                Case _sNiz = "!PAR15"
                    _sVALUE = _sPAR15
                Case _sNiz = "!PAR16"
                    _sVALUE = _sPAR16
                Case _sNiz = "!PAR17"
                    _sVALUE = _sPAR17
                Case _sNiz = "!PAR18"
                    _sVALUE = _sPAR18
                Case _sNiz = "!PAR19"
                    _sVALUE = _sPAR19
                Case _sNiz = "!PAR20"
                    _sVALUE = _sPAR20
                Case _sNiz = "!PAR21"
                    _sVALUE = _sPAR21
                Case _sNiz = "!PAR22"
                    _sVALUE = _sPAR22
                Case _sNiz = "!PAR23"
                    _sVALUE = _sPAR23
                Case _sNiz = "!PAR24"
                    _sVALUE = _sPAR24
                Case _sNiz = "!PAR25"
                    _sVALUE = _sPAR25
                Case _sNiz = "!PAR26"
                    _sVALUE = _sPAR26
                Case _sNiz = "!PAR27"
                    _sVALUE = _sPAR27
                Case _sNiz = "!PAR28"
                    _sVALUE = _sPAR28
                Case _sNiz = "!PAR29"
                    _sVALUE = _sPAR29
                Case Else
                    ' A continued field gets a leading space. A value whose runtime type name is
                    ' DateTime is marked for date formatting, and DBNull values come out empty.
                    If _bNadaljujNiz Then
                        _sVALUE = " " & RsZaPolje.Item(Replace(_sNiz, "!", "")).ToString
                        If _sVALUE <> "" Then
                            If RsZaPolje.Item(Replace(_sNiz, "!", "")).GetType().Name = DbType.DateTime.ToString Then
                                _bDateVar = True
                            End If
                        End If
                    Else
                        _sVALUE = RsZaPolje.Item(Replace(_sNiz, "!", "")).ToString
                        If _sVALUE <> "" Then
                            If RsZaPolje.Item(Replace(_sNiz, "!", "")).GetType().Name = DbType.DateTime.ToString Then
                                _bDateVar = True
                            End If
                        End If
                    End If
            End Select

            ' Dates are rewritten through _PretvoriVSlovenskiDatum. A continued value gets its
            ' leading space back, because the conversion replaces the whole string.
            If IsDate(_sVALUE) And _bDateVar Then
                _sVALUE = _PretvoriVSlovenskiDatum(CDate(_sVALUE), False)

                If _bNadaljujNiz Then
                    _sVALUE = " " & _sVALUE
                End If
            End If


        Else
            ' Plain text is translated; empty text stays empty.
            If _sVALUE <> "" Then
                _sVALUE = Prevodi._Prevedi(_sVALUE)
            End If
        End If

        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
        '
        '   Ob izpisu besedila naj se na podlagi osnovnih parametrov
        '   zamenjajo nekatere kratice z njihovimi vrednostmi.
        '
        If _sVALUE <> "" Then
            ' $DDV_NIZJI$ becomes the lower VAT rate with one decimal, $DDV_VISJI$ the higher rate
            ' with none, and $REF_VALUTA$ the domestic currency. FormatNumber uses the current
            ' culture's separators.
            _sVALUE = SplosneFinP._Replace(_sVALUE, "$DDV_NIZJI$", FormatNumber(_gnDdvN, 1))
            _sVALUE = SplosneFinP._Replace(_sVALUE, "$DDV_VISJI$", FormatNumber(_gnDdvV, 0))
            _sVALUE = SplosneFinP._Replace(_sVALUE, "$REF_VALUTA$", _gDomValuta)
        End If

        ' Title case is applied to the lower-cased value, so "GLAVNA CESTA" returns "Glavna
        ' Cesta".
        If _bVelikeZacetnice Then
            Return System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(_sVALUE.ToLower)
        Else
            Return _sVALUE
        End If

    End Function
    ''' <summary>
    ''' Parses a column format into a 20-slot array. Slot 0 is the status key, 1 the alignment, 2
    ''' the width percent, 3 the number format, 4 an option and 5 the colour rule; 7 is the text
    ''' width. Slots 10 to 15 hold font name, colour name, size, bold, italic and underline from the
    ''' statusi row. Slots 16 and 19 both hold format field 6, and 17 and 18 hold a leading or
    ''' trailing "|". Slots 6, 8 and 9 are empty.
    ''' </summary>
    Private Function _Vrniobliko(ByVal xvrednost As String) As System.Array
        Dim _cNiz() As String
        Dim _cNizc(19) As String
        _cNiz = Split(Replace(xvrednost, "|", ""), ";")
        ' Formats with fewer than eight fields are padded with Nothing entries, so the indexes
        ' below exist.
        While UBound(_cNiz) < 7
            ReDim Preserve _cNiz(UBound(_cNiz) + 1)
        End While

        _cNizc(0) = _cNiz(0)

        ' Alignment "O" is treated as left-aligned and sets _bOdseciNiz, so overflowing text is
        ' cut instead of wrapped; any other letter clears that flag.
        If _cNiz(1).ToString.ToUpper = "O" Then
            _cNizc(1) = "L"
            _bOdseciNiz = True
        Else
            _cNizc(1) = _cNiz(1)
            _bOdseciNiz = False
        End If

        ' Dots are turned into commas before CDbl, so widths are read as comma-decimal numbers:
        ' "12.5" becomes "12,5".
        _cNizc(2) = CDbl(Replace(_cNiz(2), ".", ","))
        _cNizc(3) = _cNiz(3)
        _cNizc(4) = _cNiz(4)
        _cNizc(5) = _cNiz(5)
        _cNizc(19) = _cNiz(6)
        _cNizc(6) = ""
        _cNizc(7) = _cNiz(7)
        _cNizc(8) = ""
        _cNizc(9) = ""

        Dim _objFilterROWS As DataRow()

        _objFilterROWS = _objStatusiDT.Select("STATUS='" & _cNiz(0) & "'")
        If _objFilterROWS.Length >= 1 Then

            If _gsImePisave <> "" Then
                _cNizc(10) = _gsImePisave
            Else
                _cNizc(10) = _objFilterROWS(0)("imefonta").ToString
            End If

            _cNizc(11) = _objFilterROWS(0)("BARVA").ToString
            _cNizc(12) = _objFilterROWS(0)("velikost")


            If InStr(1, _objFilterROWS(0)("oblikat").ToString.ToUpper, "B") <> 0 Then
                _cNizc(13) = True
            Else
                _cNizc(13) = False
            End If

            If InStr(1, UCase(_objFilterROWS(0)("oblikat").ToString), "I") <> 0 Then
                _cNizc(14) = True
            Else
                _cNizc(14) = False
            End If

            If InStr(1, UCase(_objFilterROWS(0)("oblikat").ToString), "U") <> 0 Then
                _cNizc(15) = True
            Else
                _cNizc(15) = False
            End If

        End If

        ' Field 6 also gives a value kind. C, V and Z take extra decimals from IZSTDECCENA,
        ' IZSTDECVRED and IZSTDECZALOGA: a setting above 2 appends that many zeros minus two, so
        ' "#,##0.00" with 4 becomes "#,##0.0000".
        _cNizc(16) = _cNiz(6)

        If _cNizc(16) = "C" Then
            If CType(_VARGLOB("IZSTDECCENA", "N", Nothing, False), Double) > 2 Then
                _cNizc(3) += Left("000000", CInt(CDbl(_VARGLOB("IZSTDECCENA", "N", Nothing, False)) - 2))
            End If
        End If

        If _cNizc(16) = "V" Then
            If CType(_VARGLOB("IZSTDECVRED", "N", Nothing, False), Double) > 2 Then
                _cNizc(3) += Left("000000", CInt(CDbl(_VARGLOB("IZSTDECVRED", "N", Nothing, False)) - 2))
            End If
        End If

        If _cNizc(16) = "Z" Then
            If CType(_VARGLOB("IZSTDECZALOGA", "N", Nothing, False), Double) > 2 Then
                _cNizc(3) += Left("000000", CInt(CDbl(_VARGLOB("IZSTDECZALOGA", "N", Nothing, False)) - 2))
            End If
        End If

        ' K applies from 2 upward. A format without a dot gets a dot and that many zeros ("0" with
        ' 3 gives "0.000"). A format with a dot gets the count minus two zeros, so a setting of 2
        ' adds nothing.
        If _cNizc(16) = "K" Then
            If CType(_VARGLOB("IZSTDECkolicina", "N", Nothing, False), Double) >= 2 Then
                If InStr(_cNizc(3), ".") = 0 Then
                    _cNizc(3) += Left(".000000", CInt(CDbl(_VARGLOB("IZSTDECkolicina", "N", Nothing, False)) + 1))
                Else
                    _cNizc(3) += Left("000000", CInt(CDbl(_VARGLOB("IZSTDECkolicina", "N", Nothing, False)) - 2))
                End If
            End If
        End If

        ' The "|" markers were removed before splitting. A leading or trailing one is remembered
        ' here and ends up in FontC, before the font name and after the text colour.
        If Left(xvrednost, 1) = "|" Then
            _cNizc(17) = "|"
        Else
            _cNizc(17) = ""
        End If
        If Right(xvrednost, 1) = "|" Then
            _cNizc(18) = "|"
        Else
            _cNizc(18) = ""
        End If



        Return _cNizc

    End Function

    ''' <summary>
    ''' Picks a background colour from a rule "(r,g,b)" or "(r,g,b):op:limit", where op is &lt;,
    ''' &lt;=, &gt;, &gt;=, &lt;&gt; or =. Without a condition the colour always applies; with one,
    ''' it applies only when the comparison holds, so "(255,0,0):&lt;:0" turns "-5" red and leaves
    ''' "5" white. The result is a Win32 colour, so white equals the value the caller starts from.
    ''' Both the value and the limit go through CDbl, so they must be numeric when there is a
    ''' condition.
    ''' </summary>
    Private Function _VrniBarvo(ByVal cNiz As String, ByVal _sBarvaPogoj As String) As Long
        Dim _cNizArr As String() = Split(_sBarvaPogoj, ":")
        Dim _cNizArgb As String()
        Dim _objNbarva As System.Drawing.Color
        _objNbarva = System.Drawing.Color.FromArgb(255, 255, 255)

        ' An empty colour part, or an operator not listed, leaves white. The parentheses are
        ' stripped from the first and third components before conversion.
        If _cNizArr(0) <> "" Then
            _cNizArgb = Split(_cNizArr(0), ",")
            _cNizArgb(0) = Replace(_cNizArgb(0), "(", "")
            _cNizArgb(2) = Replace(_cNizArgb(2), ")", "")
            If _cNizArr.Length = 1 Then
                _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                            CType(_cNizArgb(1), Integer),
                                                            CType(_cNizArgb(2), Integer))
            Else         'Potem moramo dolociti še interval

                Select Case _cNizArr(1)
                    Case "<"
                        If CDbl(cNiz) < CDbl(_cNizArr(2)) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                    Case "<="
                        If CDbl(cNiz) <= CDbl(_cNizArr(2)) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                    Case ">"
                        If CDbl(cNiz) > CDbl(_cNizArr(2)) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                    Case ">="
                        If (CDbl(cNiz) >= CDbl(_cNizArr(2))) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                    Case "<>"
                        If Not (CDbl(cNiz) = CDbl(_cNizArr(2))) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                    Case "="
                        If (CDbl(cNiz) = CDbl(_cNizArr(2))) Then
                            _objNbarva = System.Drawing.Color.FromArgb(CType(_cNizArgb(0), Integer),
                                                                      CType(_cNizArgb(1), Integer),
                                                                      CType(_cNizArgb(2), Integer))
                        End If
                End Select
            End If
        End If
        Return ColorTranslator.ToWin32(_objNbarva)
    End Function

End Class
