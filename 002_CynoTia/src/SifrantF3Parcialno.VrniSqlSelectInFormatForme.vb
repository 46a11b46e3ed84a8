' Builds the SELECT statement and the grid columns of a partial-search lookup form from definition
' rows stored in a table, and handles keys typed in its search box. VrniSqlSelectInFormatForme
' reads F3_Stolpec rows, and for each one adds a DataGridView column and a _cDBGStolpecALL entry
' while it composes the select list. An F3_Forma row can then resize the form and replace the
' whole statement. For the STRANKE and BLAGO tables it builds a WHERE filter from application
' settings in the shared _sWhere field and picks _sOrderBy, leaving both on the form. The KeyDown
' handler lets the search box move the grid and closes the form, with Me.Tag telling Enter from
' Escape apart.
Imports System.Collections
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.Data.SqlClient
Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Table named after From in the built statement; its upper-cased value STRANKE or BLAGO
    ''' selects which filter branch runs.
    ''' </summary>
    Public _sSifrant As String = ""
    ''' <summary>
    ''' When not empty, the definition rows are read from this table instead of _sSifrant.
    ''' </summary>
    Public _sSifrantDIC As String = ""
    Public _sVrniPolje As String = ""
    Public _sVrniOpis As String = ""
    Public _sTipVDicu As String = "F3_Stolpec"
    ''' <summary>
    ''' Chosen sort column; the select method sets it but never appends it to the statement, so
    ''' whoever runs the query must apply it.
    ''' </summary>
    Public _sOrderBy As String = ""
    Public _sIskaniNiz As String = ""
    Public _dF3Osvezen As DateTime = Nothing
    Public _sSql As String = ""
    Public _sLastSql As String = ""
    ''' <summary>
    ''' Filter text that the select method extends with " and " or starts with " WHERE ", depending
    ''' on whether it is already empty, and then appends to the statement.
    ''' </summary>
    Public _sWhere As String = ""
    Public _sImeSifre As String = "SIFRABLAGA"
    Public _sDetaljniUserStoredProcedure As String = ""
    Public _sDetaljniImeParametra As String = ""
    Public _sDetaljniTipParametra As String = ""
    Public _sDetaljniDolzinaParametra As String = ""
    Private _nLastValueScroll As Integer = 0
    Private _bBrezZaloge As Boolean = False

    ''' <summary>
    ''' Holds one _cDBGStolpecALL per F3_Stolpec row, added in ZapSt order.
    ''' </summary>
    Private _aDGVC As New ArrayList
    Private _sTOP As String = " TOP 50 "
    ''' <summary>
    ''' Set only by the Escape key, alongside Me.Tag = "ESC", so code holding the form can tell a
    ''' cancelled close.
    ''' </summary>
    Public _bEscPress As Boolean = False
    Private _bDetaljni As Boolean = False

    Private _sTipBazePod As String = "P"
    ''' <summary>
    ''' Checked as "K" or "D" when the STRANKE filter is built and UPORTIPSTR is on.
    ''' </summary>
    Public _sTipStranke As String = ""
    ''' <summary>
    ''' Drives the BLAGO filter: NALOG, NORMATIV or a DOKUMENTI table name.
    ''' </summary>
    Public _sImeDokument As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the statement for the lookup grid, and as a side effect adds grid columns and _aDGVC
    ''' entries and sets _sWhere, _sOrderBy and the form size. Any exception is shown in a message
    ''' box and the method returns an empty string, so callers must treat empty as failure.
    ''' </summary>
    Private Function VrniSqlSelectInFormatForme() As String
        Dim sSelect As String = "SELECT "
        Dim dtS As New DataTable
        Dim drsVseMarkice As DataRow()
        Dim iI As Integer
        ' Price columns keep their stored format unless the STDECZDDVHB setting asks for more than
        ' 2 decimals; a smaller setting never lowers this.
        Dim nDecimalke As Integer = 2
        Dim bOld As Boolean
        Dim bNew As Boolean = False

        Try
            Using oHDA As New HDABase("D", 120)
                ' Rows are sorted by ZapSt, so grid column order and select list order both follow
                ' that field.
                oHDA._sSQL = "SELECT * FROM " & IIf(_sSifrantDIC <> "", _sSifrantDIC, _sSifrant) & " WHERE tip='F3_Stolpec' ORDER BY ZapSt"
                oHDA._FillDataTable(dtS)
            End Using
            If CType(AppVars._VARGLOB("STDECZDDVHB", "N"), Double) > 2 Then
                nDecimalke = AppVars._VARGLOB("STDECZDDVHB", "N")
            End If
            ' Select with no filter returns every row; on an empty table UBound gives -1 and the
            ' else branch empties the statement.
            drsVseMarkice = dtS.Select
            If UBound(drsVseMarkice) >= 0 Then
                For iI = 0 To UBound(drsVseMarkice)
                    With drsVseMarkice(iI)
                        Dim _aDGVCItem As New _cDBGStolpecALL
                        _aDGVCItem._sDataField = .Item("datafield")
                        _aDGVCItem._nPoravnava = .Item("alignment")
                        _aDGVCItem._nSirina = .Item("width")
                        _aDGVCItem._sImeStolpca = .Item("opis")
                        _aDGVCItem._sGlobnast = .Item("globnast").ToString
                        ' Only these four price fields get the wider format, and only when
                        ' nDecimalke exceeds 2; the same rule is repeated for the grid column
                        ' further down.
                        If (.Item("datafield").ToString.ToUpper = "PRODCENAZDDV" Or .Item("datafield").ToString.ToUpper = "PRODCENADDV" Or .Item("datafield").ToString.ToUpper = "ZPRODCENADDV" Or .Item("datafield").ToString.ToUpper = "CENIK1ZDDV") And nDecimalke > 2 Then
                            _aDGVCItem._sNumberFormat = "###,##0." & SplosneFinP._Right("000000", nDecimalke)
                        Else
                            _aDGVCItem._sNumberFormat = .Item("numberformat").ToString
                        End If
                        ' Maximum length comes first from the setting named in NASTDOLZINA,
                        ' otherwise from a non-zero MAXDOLZINA, otherwise 0; the grid column Tag
                        ' below follows the same order.
                        If .Item("NASTDOLZINA").ToString <> "" Then
                            _aDGVCItem._nMaxDolzina = CInt(AppVars._VARGLOB(.Item("NASTDOLZINA").ToString, "N"))
                        Else
                            If mDic.JeNul(.Item("MAXDOLZINA"), 0) <> 0 Then
                                _aDGVCItem._nMaxDolzina = .Item("MAXDOLZINA")
                            Else
                                _aDGVCItem._nMaxDolzina = 0
                            End If
                        End If
                        _aDGVC.Add(_aDGVCItem)

                        ' A non-empty globnast names a logical setting; a false value later hides
                        ' the text column, while bOld stays False for rows without one.
                        If .Item("globnast").ToString <> "" Then
                            bOld = True
                            bNew = AppVars._VARGLOB(.Item("globnast").ToString, "L")
                        Else
                            bOld = False
                        End If
                    End With
                    ' YES/NO rows become checkbox columns named by the bare datafield, with Tag 0;
                    ' they are not frozen, formatted or hidden by the rules in the other branch.
                    If drsVseMarkice(iI).Item("numberformat").ToString.ToUpper = "YES/NO" Then
                        Dim objDGCb As New DataGridViewCheckBoxColumn
                        objDGCb.HeaderText = drsVseMarkice(iI).Item("opis").ToString
                        objDGCb.Name = drsVseMarkice(iI).Item("datafield").ToString
                        objDGCb.DataPropertyName = drsVseMarkice(iI).Item("datafield").ToString
                        objDGCb.Width = drsVseMarkice(iI).Item("width")
                        objDGCb.SortMode = DataGridViewColumnSortMode.Programmatic
                        objDGCb.FlatStyle = FlatStyle.Standard
                        objDGCb.Tag = 0
                        _objDataGridView.Columns.Add(objDGCb)
                    Else
                        ' Text columns are named datafield plus "DVG1", and every later lookup of
                        ' this column, including the fixed names under ALMALES, depends on that
                        ' suffix.
                        _objDataGridView.Columns.Add(drsVseMarkice(iI).Item("datafield") & "DVG1", drsVseMarkice(iI).Item("opis"))
                        _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DataPropertyName = drsVseMarkice(iI).Item("datafield")
                        _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").Width = drsVseMarkice(iI).Item("width")
                        _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").SortMode = DataGridViewColumnSortMode.Programmatic
                        _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DefaultCellStyle.Font = New System.Drawing.Font("Arial", 9)
                        If drsVseMarkice(iI).Item("NASTDOLZINA").ToString <> "" Then
                            _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").tag = AppVars._VARGLOB(drsVseMarkice(iI).Item("NASTDOLZINA").ToString, "N")
                        Else
                            If mDic.JeNul(drsVseMarkice(iI).Item("MAXDOLZINA"), 0) <> 0 Then
                                _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").tag = drsVseMarkice(iI).Item("MAXDOLZINA")
                            Else
                                _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").tag = 0
                            End If
                        End If
                        ' Only the first three definition rows can be frozen, and then only when
                        ' they are not checkbox columns.
                        If iI < 3 Then '' zato da drugi stolpci ne morejo na prvi mesto
                            _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").Frozen = True
                        End If
                        If drsVseMarkice(iI).Item("numberformat").ToString.ToUpper <> "" Then
                            _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DefaultCellStyle.Format = drsVseMarkice(iI).Item("numberformat").ToString
                        End If
                        ' For right-aligned columns (alignment 1), the format is set again, here
                        ' to the stored numberformat even when that is empty, unless the price
                        ' rule applies.
                        If drsVseMarkice(iI).Item("alignment") = 1 Then
                            _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            If (drsVseMarkice(iI).Item("datafield").ToString.ToUpper = "PRODCENAZDDV" Or drsVseMarkice(iI).Item("datafield").ToString.ToUpper = "PRODCENADDV" Or drsVseMarkice(iI).Item("datafield").ToString.ToUpper = "ZPRODCENADDV" Or drsVseMarkice(iI).Item("datafield").ToString.ToUpper = "CENIK1ZDDV") And nDecimalke > 2 Then
                                _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DefaultCellStyle.Format = "###,##0." & SplosneFinP._Right("000000", nDecimalke)
                            Else
                                _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").DefaultCellStyle.Format = drsVseMarkice(iI).Item("numberformat").ToString
                            End If
                        End If
                        If _bBrezZaloge Then
                            If _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").Name.ToString.ToUpper = "ZALOGACELA" Then
                                _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").Visible = False
                            End If
                        End If
                        ' Hidden only when the row names a globnast setting and that setting
                        ' evaluates False.
                        If bOld And Not bNew Then
                            _objDataGridView.Columns.Item(drsVseMarkice(iI).Item("datafield") & "DVG1").Visible = False
                        End If
                    End If
                    Dim sTmp1 As String
                    Dim sTmp3 As String
                    Dim sTmp4 As String
                    Dim sTmp2 As String
                    ' A formula is wrapped in parentheses and aliased to the datafield so that the
                    ' grid's DataPropertyName still matches. Example: rows (formula a+b, datafield
                    ' X) and (no formula, Y) give "SELECT (a+b) AS [X], Y, ", trimmed below.
                    If drsVseMarkice(iI).Item("formula").ToString <> String.Empty Then
                        sTmp1 = "(" & drsVseMarkice(iI).Item("formula") & ")"
                        sTmp2 = " AS [" & drsVseMarkice(iI).Item("DataField") & "]"
                    Else
                        sTmp1 = drsVseMarkice(iI).Item("DataField")
                        sTmp2 = String.Empty
                    End If
                    sTmp3 = ""
                    sTmp4 = ""
                    sSelect &= sTmp3 & sTmp1 & sTmp4 & sTmp2 & ", "
                Next
                ' Drops the trailing ", ", so the example becomes "SELECT (a+b) AS [X], Y From "
                ' followed by _sSifrant.
                sSelect = sSelect.Remove(sSelect.Length - 2, 2) ''nadaljujemo select
                sSelect &= " From " & _sSifrant
            Else
                sSelect = String.Empty
            End If
            ' The table is emptied so the same DataTable can be refilled with the F3_Forma rows.
            drsVseMarkice = Nothing
            dtS.Clear()


            ''FORMA GLEDE NA IZBRANI SLOG 
            Using oHDA As New HDABase("D", 120)
                ' Only the first F3_Forma row is used.
                oHDA._sSQL = "SELECT * FROM " & IIf(_sSifrantDIC <> "", _sSifrantDIC, _sSifrant) & " WHERE tip='F3_Forma' ORDER BY ZapSt"
                oHDA._FillDataTable(dtS)
            End Using
            drsVseMarkice = dtS.Select
            If UBound(drsVseMarkice) >= 0 Then
                With drsVseMarkice(0)
                    ' The form takes the primary screen's working area less 10 wide and 100 high;
                    ' a 1920 by 1040 area gives 1910 by 940.
                    Me.Size = New System.Drawing.Size(Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - 10, Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 100)
                    ' A non-empty c_select replaces the whole statement built from the columns,
                    ' but the filter below is still appended to it.
                    If .Item("c_select").ToString <> "" Then
                        sSelect = .Item("c_select")
                    End If
                End With
            End If

            ' Example for STRANKE on SQL with F3AKTIVSTR on and F3TIPSTRANK "KD": _sWhere becomes
            ' " WHERE aktivna<>0  and   charindex(tipstrank,'KD')<>0", keeping customers whose
            ' type occurs in that string.
            If _sSifrant.ToUpper = "STRANKE" Then
                If CBool(AppVars._VARGLOB("F3AKTIVSTR", "L")) Then
                    _sWhere = " WHERE aktivna<>0 "
                End If
                ' A non-empty F3TIPSTRANK takes precedence, and the UPORTIPSTR rule for K and D
                ' below is then skipped.
                If AppVars._VARGLOB("F3TIPSTRANK", "S") <> "" Then
                    If _sWhere.ToUpper <> "" Then
                        _sWhere &= " and "
                    Else
                        _sWhere = " WHERE "
                    End If
                    ' Quotes in the setting are doubled so that the value stays inside its string
                    ' literal.
                    If AppVars._gsProvider = "SQL" Then
                        _sWhere = _sWhere & "  charindex(tipstrank,'" & AppVars._VARGLOB("F3TIPSTRANK", "S").Replace("'", "''") & "')<>0"
                    Else
                        _sWhere = _sWhere & "  instr('" & AppVars._VARGLOB("F3TIPSTRANK", "S").Replace("'", "''") & "',TIPSTRANK)<>0"
                    End If
                Else

                    ' "K" keeps K and DK customers and "D" keeps D and DK; any other _sTipStranke
                    ' adds nothing.
                    If CBool(AppVars._VARGLOB("UPORTIPSTR", "L")) Then
                        If _sTipStranke = "K" Then
                            If _sWhere.ToUpper <> "" Then
                                _sWhere &= " and "
                            Else
                                _sWhere = " WHERE "
                            End If
                            _sWhere &= " (tipstrank='K' OR TIPSTRANK='DK')"
                        End If
                        If _sTipStranke = "D" Then
                            If _sWhere.ToUpper <> "" Then
                                _sWhere &= " and "
                            Else
                                _sWhere = " WHERE "
                            End If
                            _sWhere &= " (tipstrank='D' OR TIPSTRANK='DK')"
                        End If
                    End If
                End If
                sSelect &= _sWhere
                ' Sort is NASLOV when ISCISTR_PONASLOV is on, otherwise NAZIV1, which replaces any
                ' value set on entry.
                If CBool(AppVars._VARGLOB("ISCISTR_PONASLOV", "L")) Then
                    _sOrderBy = "NASLOV"
                Else
                    _sOrderBy = "NAZIV1"
                End If
            ElseIf _sSifrant.ToUpper = "BLAGO" Then
                If CBool(AppVars._VARGLOB("F3AKTIVBLAG", "L")) Then
                    _sWhere = " WHERE aktivna<>0 "
                End If
                If AppVars._VARGLOB("F3TIPBLAGA", "S") <> "" Then
                    If _sWhere.ToUpper <> "" Then
                        _sWhere &= " and "
                    Else
                        _sWhere = " WHERE "
                    End If
                    ' This check uses charindex on SQL Server and instr on other providers.
                    If AppVars._gsProvider = "SQL" Then
                        _sWhere = _sWhere & "  charindex(tipBLAGA,'" & AppVars._VARGLOB("F3TIPBLAGA", "S").Replace("'", "''") & "')<>0"
                    Else
                        _sWhere = _sWhere & "  instr('" & AppVars._VARGLOB("F3TIPBLAGA", "S").Replace("'", "''") & "',TIPBLAGA)<>0"
                    End If
                End If
                ' With FARMEX on, a NALOG document narrows the list to items whose tipBLAGA occurs
                ' in 'I'.
                If CBool(AppVars._VARGLOB("FARMEX", "L")) Then
                    If _sImeDokument = "NALOG" Then
                        If _sWhere.ToUpper <> "" Then
                            _sWhere &= " and "
                        Else
                            _sWhere = " WHERE "
                        End If
                        _sWhere &= IIf(AppVars._gsProvider = "SQL", "  charindex(tipBLAGA,'I')<>0", "  instr('I',TIPBLAGA)<>0")
                    End If
                End If
                If _sImeDokument <> "" Then
                    ' NORMATIV keeps only items whose tipBLAGA occurs in "MPSB"; other document
                    ' names exclude the types listed for them in DOKUMENTI.
                    If _sImeDokument = "NORMATIV" Then
                        Dim sTipUkrepi As String = "MPSB"
                        If sTipUkrepi <> "" Then
                            If _sWhere.ToUpper <> "" Then
                                _sWhere &= " and "
                            Else
                                _sWhere = " WHERE "
                            End If
                            _sWhere &= IIf(AppVars._gsProvider = "SQL", "  charindex(tipBLAGA,'" & sTipUkrepi & "')<>0", "  instr('" & sTipUkrepi & "',TIPBLAGA)<>0")
                        End If
                    Else
                        Dim sTipUkrepi As String
                        sTipUkrepi = ""
                        Using oHDA As New HDABase("P", 120)
                            ' MAX over the matching rows yields a single value; no match or a null
                            ' gives an empty string, and then no condition is added.
                            oHDA._sSQL = "SELECT max(NEPRIKAZI_TIPBLAGA)  FROM DOKUMENTI WHeRE tabela='" & _sImeDokument.Replace("'", "''") & "'"
                            oHDA._FillDataReader()
                            If oHDA._objDataReader.HasRows Then
                                oHDA._objDataReader.Read()
                                sTipUkrepi = oHDA._objDataReader(0).ToString
                            End If
                        End Using
                        If sTipUkrepi <> "" Then
                            If _sWhere.ToUpper <> "" Then
                                _sWhere &= " and "
                            Else
                                _sWhere = " WHERE "
                            End If
                            ' Note "=0" here versus "<>0" elsewhere: items whose tipBLAGA occurs
                            ' in NEPRIKAZI_TIPBLAGA are left out.
                            _sWhere &= IIf(AppVars._gsProvider = "SQL", "  charindex(tipBLAGA,'" & sTipUkrepi.Replace("'", "''") & "')=0", "  instr('" & sTipUkrepi.Replace("'", "''") & "',TIPBLAGA)=0")
                        End If
                    End If
                End If
                ' When the helper text field is bound to SIFRASERVISA, only items of tipBLAGA 'I'
                ' are offered.
                If Not _objTmpHiText Is Nothing Then
                    If _objTmpHiText._sDataField.ToUpper = "SIFRASERVISA" Then
                        If _sWhere.ToUpper <> "" Then
                            _sWhere &= " and "
                        Else
                            _sWhere = " WHERE "
                        End If
                        _sWhere &= "  tipBLAGA='I'"
                    End If
                End If
                sSelect &= _sWhere
                ' A KODA or EANKODA sort set on entry is kept; otherwise ISCIPOKODI gives KODA,
                ' and if ISCIPOSIFRI is also off the sort is NAZIV; with ISCIPOSIFRI on, the value
                ' set on entry stays.
                If _sOrderBy = "KODA" Or _sOrderBy.ToUpper = "EANKODA" Then
                Else
                    If CBool(AppVars._VARGLOB("ISCIPOKODI", "L")) Then
                        _sOrderBy = "KODA"
                    Else
                        If Not CBool(AppVars._VARGLOB("ISCIPOSIFRI", "L")) Then
                            _sOrderBy = "NAZIV"
                        End If
                    End If
                End If
            End If
            If _sSifrant.ToUpper = "BLAGO" Then
                ' These fixed column names must exist among the F3_Stolpec rows; a missing one
                ' gives Nothing, and the resulting exception ends in the Catch, which empties the
                ' result.
                If CBool(AppVars._VARGLOB("ALMALES", "L")) Then
                    _objDataGridView.Columns("EANKODADVG1").Visible = False
                    _objDataGridView.Columns("PIKTOGRAMDVG1").Visible = False
                    _objDataGridView.Columns("BARVADVG1").Visible = False
                    _objDataGridView.Columns("PLANCENADVG1").Visible = False
                    _objDataGridView.Columns("PKONTODVG1").Visible = False
                    _objDataGridView.Columns("EMBALAZADVG1").Visible = False
                    _objDataGridView.Columns("NETODVG1").Visible = False
                    _objDataGridView.Columns("PODPODGRUPADVG1").Visible = False
                    _objDataGridView.Columns("KODADVG1").Width = _objDataGridView.Columns("KODADVG1").Width - 20
                End If
            End If

        Catch ex As Exception
            ' The columns and _aDGVC entries added before the failure stay in place.
            MessageBox.Show(ex.Message, Application.ProductName)
            sSelect = String.Empty
        End Try
        Return sSelect
    End Function
    Private Sub ToolStripTextBox1_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripTextBox1.GotFocus

    End Sub

    Private Sub ToolStripTextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBox1.KeyDown
        ' Up and Down move the grid while focus stays in the text box; suppressing the key keeps
        ' the caret from moving.
        Select Case e.KeyValue
            Case Keys.Down 'spustica
                e.SuppressKeyPress = True
                _objDataGridView._Position += 1

            Case Keys.Up 'puscica
                e.SuppressKeyPress = True
                _objDataGridView._Position -= 1

            ' Paging needs the grid to have focus before SendKeys, so focus leaves the search box
            ' here.
            Case Keys.PageDown 'PageDown
                _objDataGridView.Focus()
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case Keys.PageUp 'PageUp
                _objDataGridView.Focus()
                My.Computer.Keyboard.SendKeys("{PGUP}")
            ' The caller reads Me.Tag after the close to tell "Enter" from "ESC".
            Case Keys.Enter ' Enter, samo zapre okno
                Me.Tag = "Enter"
                Me.Close()
                e.SuppressKeyPress = True
            Case Keys.F4 ' F4
                Exit Select
            ' Unlike Enter, this also sets _bEscPress before closing.
            Case Keys.Escape
                _bEscPress = True ' da se ksingvepodatke lahko poklice direkt 
                Me.Tag = "ESC"
                Me.Close()
                e.SuppressKeyPress = True
        End Select
    End Sub

End Class
