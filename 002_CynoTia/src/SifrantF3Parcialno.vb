' Implements a lookup form that lists the rows of a code table in a grid and hands values of the
' chosen row back to the caller through read-only properties and a default indexer. On load it
' reads global settings to pick the data target, decide whether a detail list is shown beside the
' grid, fill the filter-field combo with column names suited to the table, and build an extra view
' menu from rows of the same table. Moving the grid position updates the navigator's position box
' and reloads the detail list. Escape, or a user close with an empty Tag, sets _bEscPress, after
' which every value property returns an empty string.
Imports System.Data.SqlClient
Imports System.Windows
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Partial Public Class SifrantF3Parcialno
    Inherits System.Windows.Forms.Form

    Friend WithEvents _objBindingNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents _objMenu As System.Windows.Forms.ToolStripDropDownButton

    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents _objButtonExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBox2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents _objListView As System.Windows.Forms.ListView
    Friend WithEvents _objSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents _objDataGridView As HiDataGridView
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox

    ''' <summary>
    ''' When set and its parent form is named HitraBlagajnaGP, Load builds the STRANKE_GP data
    ''' target from the GPSTRANKEIP setting.
    ''' </summary>
    Public _objTmpHiText As HiText

    ''' <summary>
    ''' Writes straight into the search box, so a caller can preset the search text before showing
    ''' the form.
    ''' </summary>
    Public WriteOnly Property _sIskaniNizVpis As String
        Set(ByVal Value As String)
            ToolStripTextBox1.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Yields column _sVrniPolje of the grid's current data row as text, or an empty string after a
    ''' cancel or when no row is current.
    ''' </summary>
    Public ReadOnly Property _sVrniPoljeVrednost() As String
        Get
            Dim _sVrednost As String = ""
            If _bEscPress = False And _objDataGridView._CurrentRowDR IsNot Nothing Then
                _sVrednost = _objDataGridView._CurrentRowDR.Item(_sVrniPolje).ToString
            End If
            Return _sVrednost
        End Get


    End Property

    
    ''' <summary>
    ''' _sVrniOpis is a semicolon-separated list of column names whose values are joined with no
    ''' separator, e.g. "Naziv;Kraj" gives the Naziv text directly followed by the Kraj text. When
    ''' its first entry is XNAPOLNI (any case) the _sVrniPolje column is returned instead. The row
    ''' comes from _GetDataTableRow at the grid's _Position, not from CurrentRow.
    ''' </summary>
    Public ReadOnly Property _sVrniOpisVrednost() As String
        Get
            Dim _sVrednost As String = ""
            Dim _s() As String
            Dim i As Integer
            _s = Split(_sVrniOpis, ";")
            If _bEscPress = False And _objDataGridView.CurrentRow IsNot Nothing Then
                If _s(0).ToUpper = "XNAPOLNI" Then
                    Dim _r As DataRow
                    _r = _objDataGridView._GetDataTableRow(_objDataGridView._Position)
                    _sVrednost = _r.Item(_sVrniPolje).ToString
                Else
                    For i = 0 To _s.Length - 1
                        Dim _r As DataRow
                        _r = _objDataGridView._GetDataTableRow(_objDataGridView._Position)
                        ' A Nothing row adds nothing, so the result can stay empty even with a
                        ' current grid row.
                        If _r IsNot Nothing Then _sVrednost = _sVrednost & _r(_s(i)).ToString
                    Next
                End If
            End If
            Return _sVrednost
        End Get
    End Property

    ''' <summary>
    ''' Default indexer, so a caller can write form("Naziv") to get that column of the current row
    ''' as text; empty after a cancel or with no current row.
    ''' </summary>
    Default Public ReadOnly Property _sVrniVrednost(ByVal _sImePolja As String) As String
        Get
            Dim _sVrednost As String = ""

            If _bEscPress = False And _objDataGridView.CurrentRow IsNot Nothing Then
                _sVrednost = _objDataGridView._CurrentRowDR.Item(_sImePolja).ToString
            End If
            Return _sVrednost
        End Get
    End Property

    ''' <summary>
    ''' Focus goes to the filter box only for BLAGO with BLAGO_ISCIZFILTEROM on; in every other case
    ''' the search box gets it.
    ''' </summary>
    Private Sub SifrantF3Parcialno_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If _sSifrant = "BLAGO" Then
            If _VARGLOB("BLAGO_ISCIZFILTEROM", "L", Nothing, False) Then
                ToolStripTextBox2.Focus()
            Else
                ToolStripTextBox1.Focus()
            End If
        Else
            ToolStripTextBox1.Focus()
        End If
    End Sub
    Private Sub SifrantF3New_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close with an empty Tag counts as a cancel, so code that closes after a
        ' selection can set Tag first to keep _bEscPress False. A Tag of Nothing also compares
        ' equal to "" under VB string comparison.
        If e.CloseReason = CloseReason.UserClosing And Me.Tag = "" Then
            _bEscPress = True
        End If

    End Sub
    Private Sub SifrantF3New_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter has an empty case and does nothing here. Escape sets Tag before Close so
        ' FormClosing sees a non-empty Tag, and the key is suppressed so it goes no further.
        Select Case e.KeyValue
            Case Keys.Enter
            Case Keys.Escape
                _bEscPress = True
                Me.Tag = "Esc"
                Me.Close()
                e.SuppressKeyPress = True
        End Select
    End Sub

    Private Sub SifrantF3New_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim d5 As TimeSpan = DateTime.Now.TimeOfDay

        ' Cleared first so a target set by an earlier open does not carry over into this one.
        _gsCilj = ""
        _bBrezZaloge = JeNul(_VARGLOB("F3F6BREZZALOGE", "L", Nothing, False), 0)
        If _sSifrantDIC = "STRANKE_GP" Then
            If _VARGLOB("GPWIN", "L", Nothing, False) Then
                If _objTmpHiText IsNot Nothing Then
                    If _objTmpHiText.ParentForm.Name = "HitraBlagajnaGP" Then
                        If _VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                            ' The target is the setting value followed by the third and fourth
                            ' semicolon parts of _gsBaza, e.g. a _gsBaza of "a;b;c;d" gives
                            ' "<setting>;c;d". _gsBaza needs at least four parts or the index
                            ' throws.
                            _gsCilj = _VARGLOB("GPSTRANKEIP", "S", Nothing, False) & ";" & Split(_gsBaza, ";")(2) & ";" & Split(_gsBaza, ";")(3)
                            _sTipBazePod = "C"
                        End If
                    End If
                End If
                ' Doubled row height applies to STRANKE_GP whenever GPWIN is on, whatever form
                ' owns _objTmpHiText.
                With _objDataGridView.RowTemplate
                    .Height *= 2
                End With
            End If

        End If
        ' InStr also matches STRANKE_GP, so for that table a target already built above is kept
        ' and only an empty target takes the bare setting value.
        If InStr(_sSifrantDIC, "STRANKE") > 0 Then
            If _VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                If _gsCilj = "" Then _gsCilj = _VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                _objDataGridView._StipBazePod = "C"
            End If
        End If

        Me.Cursor = Cursors.WaitCursor

        If _sSifrantDIC.ToUpper = "STRANKE_GP" Then _sTOP = " TOP 5 "


        ' Detail mode is on only for BLAGO with PRIKAZNAZBLAG or STRANKE with PRIKAZDODPSTR. With
        ' ELROTIX the splitter moves up by 60 only when it is above 60, so its distance stays
        ' positive.
        If (_sSifrant.ToUpper = "BLAGO" And _VARGLOB("PRIKAZNAZBLAG", "L", Nothing, False) = True) Then
            _bDetaljni = True
            If _VARGLOB("ELROTIX", "L", Nothing, False) Then
                If _objSplitContainer.SplitterDistance > 60 Then _objSplitContainer.SplitterDistance = _objSplitContainer.SplitterDistance - 60
            End If
        ElseIf _sSifrant.ToUpper = "STRANKE" And _VARGLOB("PRIKAZDODPSTR", "L", Nothing, False) = True Then
            _bDetaljni = True
        Else
            _bDetaljni = False
        End If


        If _bDetaljni Then
            _objListView.Visible = True
        Else
            ' Without detail mode the splitter goes to the full container height, leaving the
            ' whole area to the grid.
            _objSplitContainer.SplitterDistance = _objSplitContainer.Height
            _objListView.Visible = False
        End If

        ' Columns are not generated from the data source, so only columns added explicitly appear.
        _objDataGridView.AutoGenerateColumns = False


        SelectInFormatForme()

        ' With no detail stored procedure name, the grid also takes over the list view's height.
        If _sDetaljniUserStoredProcedure = "" Then
            _objDataGridView.Size = New Size(_objDataGridView.Size.Width, _objDataGridView.Size.Height + _objListView.Size.Height)
        End If
        _objDataGridView.Visible = True

        Me.Cursor = Cursors.Arrow

        _NaloziMenuPogled()
        If _sSifrant = "BLAGO" Then Me.Text = "Šifrant blaga"
        If _sSifrant = "STRANKE" Then Me.Text = "Šifrant STRANK"
        If _sSifrant = "SERVIS" Then Me.Text = "Pregled servisa"
        ' POSTE gets a fixed smaller window and a narrower search box.
        If _sSifrant = "POSTE" Then
            Me.Height = 600
            Me.Width = 450
            ToolStripTextBox1.Width = 100
        End If
        ' Combo entries are the field names offered for filtering, starting with a blank entry;
        ' the list depends on the table.
        If _sSifrant.ToUpper = "BLAGO" Then
            ToolStripComboBox1.Items.Add("")
            ToolStripComboBox1.Items.Add("SifraBlaga")
            ToolStripComboBox1.Items.Add("Koda")
            ToolStripComboBox1.Items.Add("Naziv")
            ToolStripComboBox1.Items.Add("Dobavitelj")
            ToolStripComboBox1.Items.Add("Grupa")
            ToolStripComboBox1.Items.Add("PodGrupa")
            ToolStripComboBox1.Items.Add("PodPodGrupa")
            ToolStripComboBox1.Items.Add("TipBlaga")
            ToolStripComboBox1.Items.Add("TarifnaSt")
            ToolStripComboBox1.Items.Add("EANKODA")
            ToolStripComboBox1.Items.Add("STANDARD")
            ToolStripComboBox1.Items.Add("OPOMBA")
            ToolStripComboBox1.Items.Add("Dodaten opis")
            ToolStripComboBox1.Items.Add("Dodaten opis+Naziv")
            ToolStripComboBox1.Items.Add("Dodaten opis+Naziv+Šifra")
            ToolStripComboBox1.Items.Add("Dodaten opis+Naziv+Šifra+Koda")
            ToolStripComboBox1.Height = 120
            If _VARGLOB("ISCIPOSIFRI", "L", Nothing, False) Then
            Else
            End If
            ' The saved filter is split on the lowercase word "like": the part before it becomes
            ' the field and the part after, stripped of % and quotes, the filter text. E.g. "Naziv
            ' like '%vijak%'" gives field Naziv and text vijak. A saved value without lowercase
            ' "like" has no second part and the index throws.
            If _VARUserNast("F3FILTERBLAGA", "S") <> "" Then
                ToolStripComboBox1.Text = Trim(Split(_VARUserNast("F3FILTERBLAGA", "S"), "like")(0))
                ToolStripTextBox2.Text = Trim(Replace(Replace(Split(_VARUserNast("F3FILTERBLAGA", "S"), "like")(1), "%", ""), "'", ""))
            End If
        ElseIf _sSifrant.ToString.ToUpper = "SERVIS" Then
            ToolStripComboBox1.Items.Add("")
            ToolStripComboBox1.Items.Add("Datum")
            ToolStripComboBox1.Items.Add("Stranka")
            ToolStripComboBox1.Items.Add("Poslovalnica")
            ToolStripComboBox1.Items.Add("Zaposlen")
            ToolStripComboBox1.Items.Add("Program")
            ToolStripComboBox1.Items.Add("Sifradela")
            ToolStripComboBox1.Text = "Zaposlen"
            ToolStripTextBox2.Text = _gsUporabnik
            ToolStripTextBox1.Text = ""
        Else
            ToolStripComboBox1.Items.Add("")
            ToolStripComboBox1.Items.Add("Sifra")
            ToolStripComboBox1.Items.Add("Naziv1")
            ToolStripComboBox1.Items.Add("Naziv2")
            ToolStripComboBox1.Items.Add("Kraj")
            ToolStripComboBox1.Items.Add("Naslov")
            ToolStripComboBox1.Items.Add("Telefon")
            ToolStripComboBox1.Items.Add("Kontaktna oseba")
            ToolStripComboBox1.Items.Add("Dod_klasif")
        End If

        _objBindingNavigator.PositionItem.Enabled = True
        _objBindingNavigator.PositionItem.Visible = True
        _objBindingNavigator.MoveFirstItem.Enabled = True
        _objBindingNavigator.MoveLastItem.Enabled = True
        _objBindingNavigator.MoveNextItem.Enabled = True
        _objBindingNavigator.MovePreviousItem.Enabled = True
        _objBindingNavigator.CountItem.Enabled = True
        ' The count shows the grid's total row count, e.g. 250 rows gives " od 250".
        _objBindingNavigator.CountItem.Text = " od " & _objDataGridView._SteviloVsehVrstic
    End Sub

    Private Sub _objDataGridView__PositionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _objDataGridView._PositionChanged
        ' _Position is zero-based and shown one-based, so position 0 displays 1; the detail list
        ' is then reloaded for the new row.
        _objBindingNavigator.PositionItem.Text = _objDataGridView._Position + 1
        _NaloziListView()
    End Sub
    ''' <summary>
    ''' Attached to the view menu items in _NaloziMenuPogled; passes this form and the clicked
    ''' item's Tag, the c_select value of its row, to _PogSifBrowsfrm.
    ''' </summary>
    Public Sub _Moj_StripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim objKlik As ToolStripMenuItem
        objKlik = CType(sender, ToolStripMenuItem)

        _PogSifBrowsfrm(Me, objKlik.Tag)

    End Sub
    ''' <summary>
    ''' Builds the view menu from rows of the current table with tip F3_Pogled, in zapst order; an
    ''' opis of "-" gives a separator. The menu button is made visible only when such rows exist.
    ''' </summary>
    Private Sub _NaloziMenuPogled()
        Dim _rDR As DataRow
        Dim _Dt As New DataTable
        Dim _Sep As ToolStripSeparator
        Dim _menuItemNew As ToolStripMenuItem
        Dim i, j As Integer
        Dim _toolMenu As ToolStripMenuItem
        ' The Using block disposes the data access object as soon as the table is filled.
        Using _Hba As New HDABase("D", 120)
            _Hba._sSQL = "select * from " & _sSifrant & " where tip='F3_Pogled' order by zapst"
            _Hba._FillDataTable(_Dt)
        End Using

        If _Dt.Rows.Count > 0 Then
            _objMenu.Visible = True
            For Each _rDR In _Dt.Rows

                If _rDR("opis").ToString = "-" Then 'Add separator 
                    _Sep = New ToolStripSeparator()
                    _objMenu.DropDownItems.Add(_Sep)
                Else 'Add a menu item 
                    _menuItemNew = New ToolStripMenuItem
                    _menuItemNew.Text = _rDR("opis")
                    ' A null c_select becomes an empty Tag through JeNul, so a click then passes
                    ' an empty string.
                    _menuItemNew.Tag = JeNul(_rDR("c_select"), "")
                    _menuItemNew.Name = "Pogled"
                    _menuItemNew.Visible = True

                    ' Items tagged PODROBNOSTI are added disabled.
                    If _menuItemNew.Tag = "PODROBNOSTI" Then
                        _menuItemNew.Enabled = False
                    End If
                    _objMenu.DropDownItems.Add(_menuItemNew)
                End If
            Next
            ' Click handlers are wired in a second pass over every drop-down item; separators are
            ' skipped by the type-name check. An item with its own sub-items gets the handler on
            ' each child instead of itself, while the items built above have none and get it
            ' directly.
            For i = 0 To _objMenu.DropDownItems.Count - 1
                If _objMenu.DropDownItems.Item(i).GetType.Name = "ToolStripMenuItem" Then

                    _toolMenu = CType(_objMenu.DropDownItems.Item(i), ToolStripMenuItem)

                    If _toolMenu.DropDownItems.Count > 0 Then
                        For j = 0 To _toolMenu.DropDownItems.Count - 1
                            AddHandler _toolMenu.DropDownItems.Item(j).Click, AddressOf _Moj_StripMenuItem_Click
                        Next
                    Else
                        AddHandler _objMenu.DropDownItems.Item(i).Click, AddressOf _Moj_StripMenuItem_Click
                    End If
                End If
            Next

        End If
    End Sub


End Class
