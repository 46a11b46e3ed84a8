' Filtering, searching and detail display for a code-list picker form that shows rows in
' _objDataGridView and details in _objListView. Typing in ToolStripTextBox2 builds a SQL-style
' filter on the column chosen in ToolStripComboBox1, then hands off to the ToolStripTextBox1
' handler, which runs one of the description or contact-person searches or a plain grid find. For
' BLAGO lists, description searches run on each keystroke when NOLIT is off and only on Enter when
' it is on. Key releases in the grid reload the detail list for the current row, and leaving the
' filter box can save the filter per user in the nastavitve table.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing

Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picks the search from the combo box text. The four description modes and the contact-person
    ''' mode read ToolStripTextBox2, while the fallback find reads ToolStripTextBox1. The
    ''' description modes run here only for BLAGO lists with NOLIT off. The two Boolean arguments
    ''' pick Šifra (True, False) or Koda (False, True), and (False, False) uses neither.
    ''' </summary>
    Private Sub ToolStripTextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles ToolStripTextBox1.TextChanged
        'DESNO FILTRIRANJE ; PO KOLONAH
        If ToolStripComboBox1.Text = "Dodaten opis" Then
            If CBool(AppVars._VARGLOB("NOLIT", "L")) = False And UCase(_sSifrant) = "BLAGO" Then
                _Iskanje_PoDodatnemOpisu(ToolStripTextBox2.Text)
            End If
        ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv" Then
            If CBool(AppVars._VARGLOB("NOLIT", "L")) = False And UCase(_sSifrant) = "BLAGO" Then
                _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, False)
            End If
        ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra" Then
            If CBool(AppVars._VARGLOB("NOLIT", "L")) = False And UCase(_sSifrant) = "BLAGO" Then
                _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, True, False)
            End If
        ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra+Koda" Then
            If CBool(AppVars._VARGLOB("NOLIT", "L")) = False And UCase(_sSifrant) = "BLAGO" Then
                _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, True)
            End If
        ElseIf ToolStripComboBox1.Text = "Kontaktna oseba" Then
            ' Runs for every code list, not just BLAGO, and does not depend on NOLIT.
            _Iskanje_PoKontaktnihOsebah(ToolStripTextBox2.Text, True)
        Else
            _objDataGridView._Find(ToolStripTextBox1.Text)
        End If


    End Sub

    ''' <summary>
    ''' Only these eight letters are appended to ToolStripTextBox1. Other key presses in the grid
    ''' leave the search text unchanged.
    ''' </summary>
    Private Sub _objDataGridView_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _objDataGridView.KeyPress
        Select Case e.KeyChar
            Case "Ć"c, "ć"c, "Č"c, "č"c, "Š"c, "š"c, "Ž"c, "ž"c
                ToolStripTextBox1.Text &= CStr(e.KeyChar)
        End Select

    End Sub

    ''' <summary>
    ''' Runs after each key release in the grid, including plain navigation keys, so the detail list
    ''' follows the current row.
    ''' </summary>
    Private Sub _objDataGridView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _objDataGridView.KeyUp
        _NaloziListView()
    End Sub


    ''' <summary>
    ''' Fills _objListView with the detail lines of the grid's current row. It does nothing unless
    ''' _bDetaljni is set, or when there is no current row.
    ''' </summary>
    Private Sub _NaloziListView()
        Dim _dr As DataRow = Nothing
        Dim _drLVItem As ListViewItem = Nothing
        Dim _iN, _iM As Integer
        Dim _iPosLegend As Integer = 0
        Dim _iPosSlika As Integer = 13
        If _bDetaljni = False Then Exit Sub
        ' The HDABase object is disposed when the Using block ends, which also releases the reader
        ' used below.
        Using _obj = New HDABase(_sTipBazePod, 120)
            Try
                _dr = _objDataGridView._CurrentRowDR
                If _dr IsNot Nothing Then
                    ' BLAGO rows are read through a stored procedure keyed on SifraBlaga with an
                    ' empty @_sTip. Other lists query STRNAZ by the row's Sifra, with single
                    ' quotes doubled.
                    If _sSifrant.ToUpper = "BLAGO" Then
                        _obj._sSQL = "_spDTVrniBlagNaz"
                        _obj._OpenConnection()
                        _obj._InitializeCommand()
                        _obj._AddParameter("@_sSifraBlaga", "nvarchar", 30, _dr.Item("SifraBlaga"))
                        _obj._AddParameter("@_sTip", "nvarchar", 3, "")
                        _obj._FillDataReaderParam()
                    Else
                        _obj._sSQL = "SELECT naziv FROM STRNAZ WHERE SIFRA='" & Replace(_dr.Item("Sifra").ToString, "'", "''") & "'"
                        _obj._FillDataReader()
                    End If
                    Dim dr = _obj._objDataReader
                    ' The list is hidden while it is cleared and refilled, and shown again both
                    ' after success and in the Catch block.
                    _objListView.Visible = False
                    _objListView.Items.Clear()
                    If dr.HasRows = True Then
                        ' Columns are built only once, from the first result that has rows. Later
                        ' calls reuse them, so the query must keep returning the same column
                        ' layout. NAZIV gets width 500 and every other column gets 70.
                        If _objListView.Columns.Count = 0 Then
                            For _iN = 0 To dr.FieldCount - 1
                                _objListView.Columns.Add(dr.GetName(_iN), IIf(dr.GetName(_iN).ToUpper = "NAZIV", 500, 70), HorizontalAlignment.Left)
                            Next
                        End If
                        For _iN = 0 To _objListView.Columns.Count - 1
                            _objListView.Columns(_iN).AutoResize(ColumnHeaderAutoResizeStyle.None)
                        Next
                        ' Finds the index of the NAZIV column. A NAZIV column at index 0 leaves
                        ' _iPosLegend at 0, so it is treated like no NAZIV column. That is the
                        ' case for the one-column STRNAZ query.
                        For _iN = 0 To dr.FieldCount - 1
                            If dr.GetName(_iN).ToUpper = "NAZIV" Then
                                _iPosLegend = _iN
                            End If
                        Next
                        Do While (dr.Read())
                            Using _objRichTextBox As New RichTextBox
                            Dim _sVsebina As String = ""
                            If _iPosLegend <> 0 Then
                                Dim _as As Array
                                ' RTF text is turned into plain text through a throwaway
                                ' RichTextBox, whose text is then split on line feeds. Plain text
                                ' is split on CR+LF instead.
                                If dr.Item(_iPosLegend).ToString.StartsWith("{\rtf") = True Then
                                    _sVsebina = dr.Item(_iPosLegend).ToString
                                    _objRichTextBox.Rtf = _sVsebina
                                    _sVsebina = _objRichTextBox.Text
                                    _as = Split(_sVsebina, vbLf)
                                Else
                                    _as = Split(dr.Item(_iPosLegend).ToString, vbCrLf)
                                End If
                                ' Each line of NAZIV becomes its own list item. The first item
                                ' carries column 0 and the other columns, and later items leave
                                ' them blank. For example, code A1 with NAZIV "x" CR LF "y" gives
                                ' the items (A1, x) and ("", y).
                                For _iN = 0 To _as.LongLength - 1
                                    _drLVItem = New ListViewItem
                                    If _iN = 0 Then _drLVItem.Text = dr.Item(0).ToString
                                    For _iM = 1 To dr.FieldCount - 1
                                        If _iM = _iPosLegend Then
                                            _drLVItem.SubItems.Add(_as(_iN).ToString)
                                        Else
                                            If _iN > 0 Then
                                                _drLVItem.SubItems.Add(String.Empty)
                                            Else
                                                _drLVItem.SubItems.Add(dr.Item(_iM).ToString)
                                            End If
                                        End If
                                    Next
                                    _objListView.Items.Add(_drLVItem)
                                Next
                            Else
                                ' Without a usable NAZIV column, each reader row becomes exactly
                                ' one item holding every field as text.
                                _drLVItem = New ListViewItem
                                _drLVItem.Text = dr.Item(0).ToString
                                For _iN = 1 To dr.FieldCount - 1
                                    _drLVItem.SubItems.Add(dr.Item(_iN).ToString)
                                Next
                                _objListView.Items.Add(_drLVItem)
                            End If
                            End Using
                        Loop
                    End If
                    _objListView.Visible = True
                    dr = Nothing
                End If
            Catch ex As Exception
                _objListView.Visible = True
                MessageBox.Show(ex.Message, Application.ProductName)
            End Try
        End Using
        _drLVItem = Nothing
        _dr = Nothing
    End Sub


    ''' <summary>
    ''' Reads the current grid row inside a Try and reports any error in a message box.
    ''' </summary>
    Private Sub _NaloziDodatneRecorde(ByVal _sKjeDodam As String)
        Dim _dr As DataRow = Nothing
        Dim _drLVItem As ListViewItem = Nothing
        Dim _iN, _iM As Integer
        Using _obj = New HDABase(_sTipBazePod)
            Try
                _dr = _objDataGridView._CurrentRowDR
            Catch ex As Exception
                MessageBox.Show(ex.Message, Application.ProductName)
            End Try
        End Using
        _drLVItem = Nothing
        _dr = Nothing
    End Sub 'NaloziDodatneRecorde

    Private Sub SifrantF3New_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick

    End Sub

    Private Sub _objDataGridView_MouseClick(sender As Object, e As MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Writes the grid's table to an .xls file in the current directory. The file is named from
    ''' _sSifrant followed by the user name, so each list and user gets one file, overwritten on
    ''' each export.
    ''' </summary>
    Private Sub _objButtonExcel_Click(sender As Object, e As EventArgs) Handles _objButtonExcel.Click

        Exporti_KNJ._IzvozExcelDT(CurDir.ToString & "\" & _sSifrant & AppVars._gsUporabnik & ".xls", _objDataGridView._objTabelaDT, "", 0.76D, Nothing)

    End Sub

    ''' <summary>
    ''' Lets the user keep typing in the filter box while steering the grid.
    ''' </summary>
    Private Sub ToolStripTextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBox2.KeyDown
        Select Case e.KeyValue
            ' Up and Down move the grid position by one row, and SuppressKeyPress stops the key
            ' from reaching the text box.
            Case Keys.Down
                e.SuppressKeyPress = True
                _objDataGridView._Position += 1
            Case Keys.Up
                e.SuppressKeyPress = True
                _objDataGridView._Position -= 1
            ' Page keys move focus to the grid and resend the key, so the grid's own paging
            ' handles them.
            Case Keys.PageDown
                _objDataGridView.Focus()
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case Keys.PageUp
                _objDataGridView.Focus()
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case Keys.Return
                ' For BLAGO lists with NOLIT on, Enter runs the description search, because the
                ' TextChanged path skips it in that case. Otherwise Enter closes the form.
                If CBool(AppVars._VARGLOB("NOLIT", "L")) And UCase(_sSifrant) = "BLAGO" Then
                    If ToolStripComboBox1.Text = "Dodaten opis" Then
                        _Iskanje_PoDodatnemOpisu(ToolStripTextBox2.Text)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, False)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, True, False)
                    ElseIf ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra+Koda" Then
                        _Iskanje_PoDodatnemOpisu_Naziv(ToolStripTextBox2.Text, False, True)
                    End If
                Else
                    ' Tag records how the form was closed, either Enter or ESC, and _bEscPress is
                    ' additionally set for Escape.
                    Me.Tag = "Enter"
                    Me.Close()
                    e.SuppressKeyPress = True
                End If
            ' F4 is caught but does nothing.
            Case Keys.F4
            Case Keys.Escape
                _bEscPress = True
                Me.Tag = "ESC"
                Me.Close()
                e.SuppressKeyPress = True
        End Select
    End Sub


    ''' <summary>
    ''' For BLAGO lists, keeps the user's current filter in the nastavitve row F3FILTERBLAGA. The
    ''' row is updated if it exists and inserted if not.
    ''' </summary>
    Private Sub ToolStripTextBox2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox2.LostFocus
        If _sSifrantDIC.ToUpper = "BLAGO" Then
            If ToolStripTextBox2.Text <> "" And ToolStripComboBox1.Text <> "" Then
                If CBool(AppVars._VARGLOB("BLAGOSHRANIFILTER", "L")) = True Then
                    Dim _sNovSQLNiz As String = "" 'doda v shranjen filter pojme za filtrirenje za teren
                    Dim _bSpremeni As Boolean
                    ' The column and the typed text are turned into a like '%text%' condition,
                    ' which mDic._VrniSQLNiz converts before storing.
                    _sNovSQLNiz = mDic._VrniSQLNiz(Trim(ToolStripComboBox1.Text & " like '%" & Replace(ToolStripTextBox2.Text, "'", "''") & "%' ")) 'vmesen sql - gre za vpisano iz sifranta na terenu, ki ga je potrebno dodati v obstojecega

                    _bSpremeni = False
                    Using _objEXIST = New HDABase("P", 120)
                        _objEXIST._sSQL = "select * from nastavitve where SPREMENLJIVKA='F3FILTERBLAGA' and uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' "
                        _objEXIST._FillDataReader()
                        If _objEXIST._objDataReader.HasRows = True Then
                            _bSpremeni = True
                        End If
                    End Using
                    ' Choosing NAZIV as the column blanks the stored filter instead of saving it.
                    ' If no row exists yet, nothing is inserted.
                    If Not (ToolStripComboBox1.Text.ToUpper = "NAZIV") Then
                        If _bSpremeni = True Then
                            Using _objNasitv = New HDABase("P", 120)
                                _objNasitv._sSQL = "update  nastavitve set vrednost='" & Replace(_sNovSQLNiz, "'", "''") & "'  where SPREMENLJIVKA='F3FILTERBLAGA' and uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "'"
                                _objNasitv._ExecuteStoredProcedure()
                            End Using
                        Else
                            Using _objNasitv = New HDABase("P", 120)
                                _objNasitv._sSQL = "insert into nastavitve values('" & Replace(AppVars._gsUporabnik, "'", "''") & "','F3FILTERBLAGA','S','" & Replace(_sNovSQLNiz, "'", "''") & "','F3FILTERBLAGA','','','','')"
                                _objNasitv._ExecuteStoredProcedure()
                            End Using
                        End If
                    Else
                        If _bSpremeni = True Then
                            Using _objNasitv = New HDABase("P", 120)
                                _objNasitv._sSQL = "update  nastavitve set vrednost=''  where SPREMENLJIVKA='F3FILTERBLAGA' and uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "'"
                                _objNasitv._ExecuteStoredProcedure()
                            End Using
                        End If
                    End If
                End If
            ElseIf ToolStripTextBox2.Text = "" And ToolStripComboBox1.Text <> "" Then
                Dim _sNovSQLNiz As String = ""
                Dim _bSpremeni As Boolean
                _bSpremeni = False
                Using _objEXIST = New HDABase("P", 120)
                    _objEXIST._sSQL = "select * from nastavitve where SPREMENLJIVKA='F3FILTERBLAGA' and uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' "
                    _objEXIST._FillDataReader()
                    If _objEXIST._objDataReader.HasRows = True Then
                        _bSpremeni = True
                    End If
                End Using
                If _bSpremeni = True Then
                    Using _objNasitv = New HDABase("P", 120)
                        _objNasitv._sSQL = "update  nastavitve set vrednost='" & _sNovSQLNiz & "'  where SPREMENLJIVKA='F3FILTERBLAGA' and uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "'"
                        _objNasitv._ExecuteStoredProcedure()
                    End Using
                Else
                    Using _objNasitv = New HDABase("P", 120)
                        _objNasitv._sSQL = "insert into nastavitve values('" & Replace(AppVars._gsUporabnik, "'", "''") & "','F3FILTERBLAGA','S','" & _sNovSQLNiz & "','F3FILTERBLAGA','','','','')"
                        _objNasitv._ExecuteStoredProcedure()
                    End Using
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid filter from the combo column and the typed text, then always passes
    ''' control to the ToolStripTextBox1 handler to run the matching search.
    ''' </summary>
    Private Sub ToolStripTextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox2.TextChanged
        If ToolStripTextBox2.Text <> "" And ToolStripComboBox1.Text <> "" Then
            ' The description modes are not column filters. They clear _Filter (only when NOLIT is
            ' off) and leave the lookup to the search routines.
            If ToolStripComboBox1.Text = "Dodaten opis" Or _
                ToolStripComboBox1.Text = "Dodaten opis+Naziv" Or _
                ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra" Or _
                ToolStripComboBox1.Text = "Dodaten opis+Naziv+Šifra+Koda" Then
                If Not (CBool(AppVars._VARGLOB("NOLIT", "L"))) Then
                    _objDataGridView._Filter = ""
                End If
            ElseIf ToolStripComboBox1.Text = "Kontaktna oseba" Then
                _objDataGridView._Filter = ""
            Else
                ' When F3TIPBLAGA is set for BLAGO lists, the CHARINDEX(TIPBLAGA condition is cut
                ' off both table expressions, together with a trailing AND. Both expressions end
                ' up upper-cased, and the first character of _ImeTabele is dropped.
                If _sSifrantDIC.ToUpper = "BLAGO" Then
                    If AppVars._VARGLOB("F3TIPBLAGA", "S") <> "" Then
                        If InStr(_objDataGridView._ImeTabeleLOsnovni.ToUpper, "CHARINDEX(TIPBLAGA") <> 0 Then
                            _objDataGridView._ImeTabeleLOsnovni = SplosneFinP._Left(_objDataGridView._ImeTabeleLOsnovni.ToUpper, InStr(_objDataGridView._ImeTabeleLOsnovni.ToUpper, "CHARINDEX(TIPBLAGA") - 1)
                            If SplosneFinP._Right(Trim(_objDataGridView._ImeTabeleLOsnovni), 3).ToUpper = "AND" Then
                                _objDataGridView._ImeTabeleLOsnovni = SplosneFinP._Left(Trim(_objDataGridView._ImeTabeleLOsnovni), Len(Trim(_objDataGridView._ImeTabeleLOsnovni)) - 3)
                            End If
                        End If
                        If InStr(_objDataGridView._ImeTabele.ToUpper, "CHARINDEX(TIPBLAGA") <> 0 Then
                            Dim _sImePoNovem As String = ""
                            _sImePoNovem = _objDataGridView._ImeTabele.ToUpper
                            _sImePoNovem = SplosneFinP._Left(_sImePoNovem, InStr(_sImePoNovem, "CHARINDEX(TIPBLAGA") - 1)
                            If SplosneFinP._Right(Trim(_sImePoNovem), 3).ToUpper = "AND" Then
                                _sImePoNovem = SplosneFinP._Left(Trim(_sImePoNovem), Len(Trim(_sImePoNovem)) - 3)
                            End If
                            _sImePoNovem = SplosneFinP._Right(_sImePoNovem, Len(_sImePoNovem) - 1)
                            _objDataGridView._ImeTabele = _sImePoNovem
                        End If
                    End If
                End If
                _objDataGridView._Filter = ToolStripComboBox1.Text & "='" & Replace(ToolStripTextBox2.Text, "'", "''") & "'"
                ' A * in the input becomes the SQL % wildcard and is used as typed. Otherwise the
                ' text is wrapped in % on both sides. For example, ABC* gives Col like 'ABC%' and
                ' ABC gives Col like '%ABC%'. Either result replaces the equality filter set just
                ' above.
                If ToolStripTextBox2.Text.Contains("*") Then
                    _objDataGridView._Filter = ToolStripComboBox1.Text & " like '" & Replace(Replace(ToolStripTextBox2.Text, "'", "''"), "*", "%") & "' "
                Else
                    _objDataGridView._Filter = ToolStripComboBox1.Text & " like '%" & Replace(ToolStripTextBox2.Text, "'", "''") & "%' "
                End If

            End If

        Else
            ' An empty box or an empty column choice removes the filter.
            _objDataGridView._Filter = ""
        End If
        ToolStripTextBox1_TextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Changing the column reruns the current search, but only when a column is actually selected.
    ''' </summary>
    Private Sub ToolStripComboBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.TextChanged
        If Me.ToolStripComboBox1.Text <> "" Then
            ToolStripTextBox1_TextChanged(sender, e)
        End If
    End Sub
End Class
