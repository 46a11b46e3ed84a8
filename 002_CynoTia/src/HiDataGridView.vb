Imports OSHKLib
Imports System.Data.SqlClient
Partial Public Class HiDataGridView

#Region " DefaultProperties    "
    ''' <summary>
    ''' Total row count from the last count(*) query, or -1 before a source is set or after a failed
    ''' load; RowCount is set from it, plus one when AllowUserToAddRows is on.
    ''' </summary>
    Private _SteviloVsehVrsticL As Integer = -1
    ''' <summary>
    ''' FROM source used by the count, schema and first-block queries: a plain name as given, or a
    ''' value containing SELECT wrapped as "(...) as xxx"; while empty, _Filter and _Osvezi do
    ''' nothing.
    ''' </summary>
    Private _ImeTabeleL As String = ""
    ''' <summary>
    ''' Value exactly as given to _ImeTabele, nested inside "SELECT * FROM (...)" by the ROW_NUMBER
    ''' paging queries; a " WHERE" inside it decides whether the filter is joined with AND or WHERE.
    ''' </summary>
    Public _ImeTabeleLOsnovni As String = ""
    Private _FilterL As String = ""
    ''' <summary>
    ''' Cache holding one window of rows; grid row i is cache row i - _PrvaVrstica, and Rows.Count =
    ''' 0 here means no window is loaded, which makes the read paths fetch again.
    ''' </summary>
    Public _objTabelaDT As New DataTable
    Private _SortOrderL As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending
    Private _SortedColumnL As DataGridViewColumn
    ''' <summary>
    ''' Grid row index of cache row 0. With _DolzinaBloka 50, a request for grid row 300 loads rows
    ''' with rowid &gt; 250, sets this to 250, and serves row 300 from cache row 50.
    ''' </summary>
    Private _PrvaVrstica As Integer
    ''' <summary>
    ''' Last row reported through _PositionChanged; the current-cell handler compares against it so
    ''' the event is raised only when the row really changes.
    ''' </summary>
    Private _PositionL As Integer
    ''' <summary>
    ''' Stored with the " order by " prefix, appended to every query and placed inside OVER(); it
    ''' stays empty until _Sort is set.
    ''' </summary>
    Private _SortL As String
    ''' <summary>
    ''' When not empty at the time _ImeTabele is set, the cache column of this name becomes the
    ''' DataTable primary key.
    ''' </summary>
    Public _KljucS As String
    Private _SelectedRowsL As New Collection
    Private _SelectedViewRowsL As New Collection
    ''' <summary>
    ''' True while a key is held down; the position and selection events are withheld while it is
    ''' set, so holding an arrow key raises them once on key up rather than once per row.
    ''' </summary>
    Private _KeyDownB As Boolean = False
    ''' <summary>
    ''' Rows per half window: each fetch reads 2 * this many rows, 100 with the default.
    ''' </summary>
    Public _DolzinaBloka As Integer = 50
    Public _aPobarvajPolje() As String
    ''' <summary>
    ''' Column name; when not empty, any row whose value there (read through mDic.JeNul with 0 as
    ''' default) is below zero gets a red background when its cells are served.
    ''' </summary>
    Public _PojezaNegativnoOznakoS As String = ""
    ''' <summary>
    ''' First argument of every HDABase created here, always paired with 120.
    ''' </summary>
    Public _StipBazePod As String = "P"

#End Region

#Region " Fields               "
#End Region

#Region " Events               "
    Public Event _PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event _SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event _EnterPress(ByVal sender As Object, ByVal e As KeyEventArgs)

#End Region

#Region " Constructor         "
    Sub New()
        InitializeComponent()
        ' Double buffering keeps repaints smooth while virtual cells are filled one by one.
        Me.DoubleBuffered = True
    End Sub
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Returns the cache row behind the current cell, first reloading a window around it when it
    ''' lies outside the cache; with no current cell it returns Nothing.
    ''' </summary>
    Public ReadOnly Property _CurrentRowDR() As DataRow
        Get
            If Not Me.CurrentCell Is Nothing Then
                If Me.CurrentCell.RowIndex > -1 Then
                    ' The current row lies outside the cache either past its last row or before
                    ' _PrvaVrstica; both cases need a new window.
                    If _objTabelaDT.Rows.Count - 1 < Me.CurrentCell.RowIndex - _PrvaVrstica Or (Me.CurrentCell.RowIndex - _PrvaVrstica < 0) Then
                        Using Baza As New HDABase(_StipBazePod, 120)

                            Try
                                ' Rows within the first two blocks get a plain top-N query from
                                ' the start, so the window begins at row 0.
                                If Me.CurrentCell.RowIndex < (2 * _DolzinaBloka) Then
                                    Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from " & _ImeTabeleL & IIf(_FilterL = "", "", " where " & _FilterL) & " " & _SortL
                                    _PrvaVrstica = 0
                                Else
                                    ' When the source text already holds a WHERE, the filter is
                                    ' joined with AND so the inner query stays valid; otherwise
                                    ' WHERE introduces it.
                                    If InStr(_ImeTabeleLOsnovni.ToUpper, " WHERE") <> 0 Then
                                        ' ROW_NUMBER numbers rows from 1 in sort order; rowid >
                                        ' RowIndex - block starts the window one block above the
                                        ' current row. Current row 500, block 50: rowid 451 to
                                        ' 550, which are grid rows 450 to 549.
                                        Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from ( select *,ROW_NUMBER() OVER(" & _SortL & ") as rowid  from (SELECT * FROM (" & _
                                                          _ImeTabeleLOsnovni & IIf(_FilterL = "", "", " AND " & _FilterL) & ") AS XXXX ) AS XX ) XXX " & _
                                                          " where rowid>" & (Me.CurrentCell.RowIndex - _DolzinaBloka) & IIf(_FilterL = "", "", " and " & _FilterL) & " " & _SortL
                                    Else
                                        Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from ( select *,ROW_NUMBER() OVER(" & _SortL & ") as rowid  from (SELECT * FROM (" & _
                                                        _ImeTabeleLOsnovni & IIf(_FilterL = "", "", " WHERE " & _FilterL) & ") AS XXXX ) AS XX ) XXX " & _
                                                        " where rowid>" & (Me.CurrentCell.RowIndex - _DolzinaBloka) & IIf(_FilterL = "", "", " and " & _FilterL) & " " & _SortL

                                    End If

                                    ' Whatever the sort direction, the window starts one block
                                    ' above the current row, matching the rowid bound of the
                                    ' query.
                                    If InStr(_SortL.ToUpper, "DESC") <> 0 Then
                                        If Me.CurrentCell.RowIndex - _DolzinaBloka + 1 > _SteviloVsehVrsticL Then
                                            _PrvaVrstica = Me.CurrentCell.RowIndex - _DolzinaBloka
                                        Else
                                            _PrvaVrstica = Me.CurrentCell.RowIndex - _DolzinaBloka
                                        End If
                                    Else
                                        _PrvaVrstica = Me.CurrentCell.RowIndex - _DolzinaBloka
                                    End If
                                End If


                                ' Clear removes rows but keeps the columns, so the fill lands in
                                ' the schema loaded by _ImeTabele or _Osvezi.
                                _objTabelaDT.Clear()
                                Baza._FillDataTable(_objTabelaDT)
                                ' The handlers are called directly so the position and selection
                                ' events fire for the newly loaded row; both check that the
                                ' current row lies inside the new window.
                                _ME_CurrentCellChanged(Me, New EventArgs)
                                _me_SelectionChanged(Me, New EventArgs)
                            Catch ex As Exception
                                HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
                            End Try
                        End Using
                    End If
                    ' Near the end of the data the window can hold fewer rows than asked for, so
                    ' an index past the cache yields Nothing.
                    If Me.CurrentCell.RowIndex - _PrvaVrstica < _objTabelaDT.Rows.Count Then
                        _CurrentRowDR = _objTabelaDT.Rows(Me.CurrentCell.RowIndex - _PrvaVrstica)
                    Else
                        _CurrentRowDR = Nothing
                    End If
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property _SteviloVsehVrstic() As Integer
        Get
            _SteviloVsehVrstic = _SteviloVsehVrsticL
        End Get
    End Property
    Public ReadOnly Property _SelectedDataRows() As Collection
        Get
            _SelectedDataRows = _SelectedRowsL
        End Get
    End Property
    ''' <summary>
    ''' The getter snaps a stored position beyond the last grid row back to 0, which happens after a
    ''' filter or refresh shrinks RowCount.
    ''' </summary>
    Public Property _Position() As Integer
        Get
            Try
                If _PositionL > RowCount - 1 Then
                    _PositionL = 0
                End If
                _Position = _PositionL
            Catch ex As Exception
                HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
            End Try
        End Get
        Set(ByVal value As Integer)
            Try

                ' Values outside 0 to RowCount - 1 are ignored; RowCount 10 with value 10 does
                ' nothing. Moving CurrentCell fires CurrentCellChanged, which updates _PositionL
                ' and raises _PositionChanged.
                If Me.RowCount > 0 And Me.RowCount > value And value > -1 Then
                    Me.CurrentCell = Me.Rows(value).Cells(0)
                    If _PositionL > RowCount - 1 Then
                        _PositionL = 0
                    End If
                End If
            Catch ex As Exception
                HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
            End Try
        End Set
    End Property
    Public ReadOnly Property SortOrder() As System.Windows.Forms.SortOrder
        Get
            SortOrder = _SortOrderL
        End Get
    End Property
    Public Property SortedColumn() As DataGridViewColumn
        Get
            SortedColumn = _SortedColumnL
        End Get
        Set(ByVal Value As DataGridViewColumn)
            _SortedColumnL = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting a source counts its rows, loads only its column schema and sizes the virtual grid;
    ''' cell values come later through CellValueNeeded. Nothing happens while AppVars._gsBaza or the
    ''' value is empty.
    ''' </summary>
    Public Property _ImeTabele() As String
        Get
            Return _ImeTabeleL
        End Get
        Set(ByVal Value As String)


            If AppVars._gsBaza <> "" And Value <> "" Then
                Using Baza As New HDABase(_StipBazePod, 120)
                    Try
                        ' Any value containing SELECT, in any case, is treated as a query and
                        ' wrapped as a derived table, so "select count(*) from (...) as xxx" stays
                        ' valid SQL.
                        If UCase(Value).Contains("SELECT") Then
                            _ImeTabeleL = "(" & Value & ") as xxx"
                            _ImeTabeleLOsnovni = If(Value, "")
                        Else
                            _ImeTabeleL = Value
                            _ImeTabeleLOsnovni = Value
                        End If

                        ' In virtual mode the grid stores no values and asks for each visible cell
                        ' through CellValueNeeded.
                        VirtualMode = True
                        Rows.Clear()
                        ' Reset drops columns and constraints as well as rows because the new
                        ' source may have a different shape; the top 0 query below then brings in
                        ' only the columns.
                        _objTabelaDT.Reset()

                        Baza._sSQL = "select count(*) from " & _ImeTabeleL & IIf(_FilterL = "", "", " where " & _FilterL)
                        _SteviloVsehVrsticL = Baza._Izvedi_Sql
                        Baza._sSQL = "select top 0 * from " & _ImeTabeleL
                        Baza._FillDataTable(_objTabelaDT)
                        If _KljucS <> "" Then
                            _objTabelaDT.PrimaryKey = New DataColumn() {_objTabelaDT.Columns(_KljucS)}
                        End If
                        ' The extra row is the grid's new-row placeholder; it lies past
                        ' _SteviloVsehVrstic, so CellValueNeeded serves it nothing.
                        If AllowUserToAddRows Then
                            RowCount = _SteviloVsehVrsticL + 1
                        Else
                            RowCount = _SteviloVsehVrsticL
                        End If

                    Catch ex As Exception
                        ' On failure the count goes back to -1 and the source is cleared, so
                        ' _Filter and _Osvezi turn into no-ops until a source is set again.
                        MessageBox.Show(ex.Message, AppVars._gsUporabnik)
                        _SteviloVsehVrsticL = -1
                        _ImeTabeleL = ""
                        VirtualMode = False
                    End Try
                End Using
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting a filter recounts the rows, empties the cache and resizes the grid, so every visible
    ''' row is fetched again under the new condition. The text is inserted into the SQL after WHERE
    ''' or AND as given.
    ''' </summary>
    Public Property _Filter() As String
        Get
            _Filter = _FilterL
        End Get
        Set(ByVal Value As String)
            ' A Nothing filter is stored as an empty string, which the query builders treat as no
            ' filter.
            _FilterL = CStr(IIf(IsNothing(Value), "", Value))
            If _ImeTabeleL <> "" Then
                If AppVars._gsBaza <> "" Then
                    Using Baza As New HDABase(_StipBazePod, 120)


                        Try
                            Baza._sSQL = "select count(*) from " & _ImeTabeleL & IIf(Value = "", "", " where " & Value)
                            _SteviloVsehVrsticL = Baza._Izvedi_Sql
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, AppVars._gsUporabnik)
                        End Try
                    End Using
                    If Not IsNothing(_objTabelaDT) Then
                        ' An empty cache fails the window test in CellValueNeeded, which forces a
                        ' fresh fetch for each visible row.
                        _objTabelaDT.Clear()
                    End If

                    Rows.Clear()
                    If AllowUserToAddRows Then
                        RowCount = _SteviloVsehVrsticL + 1
                    Else
                        RowCount = _SteviloVsehVrsticL
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter strips the prefix back off. Direction is found by "DESC" anywhere in the text,
    ''' any case: "col DESC" gives Descending and "col" gives Ascending.
    ''' </summary>
    Public Property _Sort() As String
        Get
            _Sort = Replace(_SortL, " order by ", "")
        End Get
        Set(ByVal Value As String)
            _SortL = " order by " & Value
            If InStr(UCase(Value), "DESC") <> 0 Then
                _SortOrderL = SortOrder.Descending
            Else
                _SortOrderL = SortOrder.Ascending
            End If
            ' Before any source is loaded the count is -1 and the sort is only stored; the first
            ' fetch uses it later.
            If _SteviloVsehVrsticL > 0 Then
                _objTabelaDT.Clear()
                If Not Me.CurrentCell Is Nothing Then
                    ' The current cell's column becomes SortedColumn, the column _Find searches
                    ' on.
                    SortedColumn = Columns(Me.CurrentCell.ColumnIndex)
                End If
                Rows.Clear()
                If AllowUserToAddRows Then
                    RowCount = _SteviloVsehVrsticL + 1
                Else
                    RowCount = _SteviloVsehVrsticL
                End If
            End If
        End Set
    End Property
#End Region

#Region " Private Functions     "

#End Region

#Region "  HandleEvent   "
    Private Sub HiDataGridView__EnterPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me._EnterPress
    End Sub
#End Region

#Region " PublicSub   "
    ''' <summary>
    ''' Serves a virtual cell from the cache when its row lies in the window, otherwise loads a new
    ''' window around the row and serves the cell from it.
    ''' </summary>
    Private Sub _me_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles MyBase.CellValueNeeded
        Dim Tmp As Integer
        Try
            ' Window test: row 130 with _PrvaVrstica 100 and block 50 lies inside [100, 200) and
            ' is cache row 30.
            If e.RowIndex >= _PrvaVrstica And e.RowIndex < _PrvaVrstica + 2 * _DolzinaBloka And _objTabelaDT.Rows.Count > 0 Then
                If e.RowIndex < _SteviloVsehVrstic Then

                    ' When the last window is shorter than two blocks, rows past its end are given
                    ' the values of the last cached row.
                    If Not _objTabelaDT.Rows.Count - 1 < e.RowIndex - _PrvaVrstica Then
                        e.Value = _objTabelaDT.Rows(e.RowIndex - _PrvaVrstica).Item(Me.Columns(e.ColumnIndex).DataPropertyName)
                        If _PojezaNegativnoOznakoS <> "" Then
                            If mDic.JeNul(_objTabelaDT.Rows(e.RowIndex - _PrvaVrstica).Item(_PojezaNegativnoOznakoS), 0) < 0 Then Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Red
                        End If
                    Else
                        If e.RowIndex < _SteviloVsehVrstic Then
                            e.Value = _objTabelaDT.Rows(_objTabelaDT.Rows.Count - 1).Item(Me.Columns(e.ColumnIndex).DataPropertyName)
                            If _PojezaNegativnoOznakoS <> "" Then
                                If mDic.JeNul(_objTabelaDT.Rows(_objTabelaDT.Rows.Count - 1).Item(_PojezaNegativnoOznakoS), 0) < 0 Then Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Red
                            End If
                        End If
                    End If
                End If
            Else
                ' Outside the window a fetch happens only for rows below the total count, so the
                ' new-row placeholder triggers no query.
                If AppVars._gsBaza <> "" And e.RowIndex < _SteviloVsehVrstic Then
                    Using Baza As New HDABase(_StipBazePod, 120)

                        Try

                            If _objTabelaDT.Rows.Count > 0 Then
                                _objTabelaDT.Clear()
                            End If

                            ' Rows within the first block load from the top, so the requested
                            ' row's cache index equals its grid index.
                            If e.RowIndex < _DolzinaBloka Then
                                Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from " & _ImeTabeleL & IIf(_FilterL = "", "", " where " & _FilterL) & " " & _SortL
                                _PrvaVrstica = 0
                                Tmp = e.RowIndex
                            Else
                                If InStr(_ImeTabeleLOsnovni.ToUpper, " WHERE") <> 0 Then
                                    Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from ( select *,ROW_NUMBER() OVER(" & _SortL & ") as rowid  from (SELECT * FROM (" & _
                                                    _ImeTabeleLOsnovni & IIf(_FilterL = "", "", " AND " & _FilterL) & ") AS XXXX ) AS XX ) XXX " & _
                                                     " where rowid>" & (e.RowIndex - _DolzinaBloka) & IIf(_FilterL = "", "", " and " & _FilterL) & " " & _SortL

                                Else
                                    Baza._sSQL = "select top " & CStr(2 * _DolzinaBloka) & " * from ( select *,ROW_NUMBER() OVER(" & _SortL & ") as rowid  from (SELECT * FROM (" & _
                                                     _ImeTabeleLOsnovni & IIf(_FilterL = "", "", " WHERE " & _FilterL) & ") AS XXXX ) AS XX ) XXX " & _
                                                     " where rowid>" & (e.RowIndex - _DolzinaBloka) & IIf(_FilterL = "", "", " and " & _FilterL) & " " & _SortL

                                End If
                                If InStr(_SortL.ToUpper, "DESC") <> 0 Then
                                    If e.RowIndex - _DolzinaBloka + 1 > _SteviloVsehVrsticL Then
                                        _PrvaVrstica = e.RowIndex - _DolzinaBloka
                                    Else
                                        _PrvaVrstica = e.RowIndex - _DolzinaBloka
                                    End If
                                Else
                                    ' The window begins one block above the row, so the requested
                                    ' row is always cache row _DolzinaBloka, which Tmp records.
                                    _PrvaVrstica = e.RowIndex - _DolzinaBloka
                                End If

                                Tmp = _DolzinaBloka
                            End If

                            Baza._FillDataTable(_objTabelaDT)
                        Catch ex As Exception
                            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)

                        End Try
                    End Using

                    ' When the query failed or returned nothing, e.Value is left unset and the
                    ' cell shows empty.
                    If _objTabelaDT.Rows.Count > 0 Then


                        ' A short result near the end of the data may not reach Tmp; the last
                        ' returned row is used instead.
                        If Tmp >= _objTabelaDT.Rows.Count Then
                            Tmp = _objTabelaDT.Rows.Count - 1
                        End If

                        e.Value = _objTabelaDT.Rows(Tmp).Item(Me.Columns(e.ColumnIndex).DataPropertyName)
                        If _PojezaNegativnoOznakoS <> "" Then
                            If mDic.JeNul(_objTabelaDT.Rows(Tmp).Item(_PojezaNegativnoOznakoS), 0) < 0 Then Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Red
                        End If
                        ' As in _CurrentRowDR, the events are raised after a reload so listeners
                        ' see the row now in the cache.
                        _ME_CurrentCellChanged(Me, New EventArgs)
                        _me_SelectionChanged(Me, New EventArgs)
                    End If
                End If
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the first row matching a typed value in SortedColumn by counting the rows that sort
    ''' before it and using that count as the grid index. SortedColumn must be set, normally through
    ''' _Sort, and must name a cache column.
    ''' </summary>
    Public Sub _Find(ByVal Vrednost As String)
        Dim Vrednost_ As String = ""
        Dim Where As String = ""
        Dim Odg As Integer
        Try
            Select Case _objTabelaDT.Columns(SortedColumn.DataPropertyName).DataType.Name
                Case "String", "Memo"
                    ' A number-like string with no leading zero and no dot is left-padded to the
                    ' width in SortedColumn.Tag, so "42" with Tag 6 compares as "    42"; Tag must
                    ' convert to an integer.
                    If IsNumeric(Vrednost) And SplosneFinP._Left(Vrednost, 1) <> "0" And InStr(Vrednost, ".") = 0 Then Vrednost = Vrednost.PadLeft(CInt(SortedColumn.Tag))
                    ' Doubling single quotes keeps the value a single SQL string literal.
                    Vrednost_ = "'" & Replace(Vrednost, "'", "''") & "'"
                    ' Ascending: the count of rows below the value, with NULL read as '', is the
                    ' index of the first row at or above it. Values a, b, c, d with "c" give 2,
                    ' the row holding c.
                    If SortOrder = SortOrder.Ascending Then
                        Where = " where ISNULL(" & SortedColumn.DataPropertyName & ",'') < " & Vrednost_
                    Else
                        Where = " where " & SortedColumn.DataPropertyName & " >= " & Vrednost_
                    End If

                Case "Boolean"
                    ' TRUE/1 and FALSE/0 map to bit values; any other text leaves Vrednost_ empty,
                    ' so no query runs.
                    If Vrednost.ToUpper() = "TRUE" Or Vrednost.ToUpper = "1" Then
                        Vrednost_ = 1
                    ElseIf Vrednost.ToUpper() = "FALSE" Or Vrednost.ToUpper = "0" Then
                        Vrednost_ = 0
                    Else
                        Vrednost_ = ""
                    End If
                    If SortOrder = SortOrder.Ascending Then
                        Where = " where ISNULL(" & SortedColumn.DataPropertyName & ",0) < " & Vrednost_
                    Else
                        Where = " where " & SortedColumn.DataPropertyName & " > " & Vrednost_
                    End If

                Case "DateTime"
                    If IsDate(Vrednost) Then
                        ' Dates are turned into SQL text by mDic._PretvoriV_SQLDatum; text that is
                        ' not a date leaves Vrednost_ empty and stops the search.
                        Vrednost_ = mDic._PretvoriV_SQLDatum(CDate(Vrednost), False)
                    Else
                        Vrednost_ = ""
                    End If
                    If SortOrder = SortOrder.Ascending Then
                        Where = " where " & SortedColumn.DataPropertyName & " < " & Vrednost_
                    Else
                        Where = " where " & SortedColumn.DataPropertyName & " > " & Vrednost_
                    End If
                Case Else
                    If IsNumeric(Vrednost) Then
                        ' A decimal comma becomes a dot so the number reads as a SQL literal.
                        Vrednost_ = Replace(Vrednost, ",", ".")
                    Else
                        Vrednost_ = ""
                    End If
                    If SortOrder = SortOrder.Ascending Then
                        Where = " where ISNULL(" & SortedColumn.DataPropertyName & ",0) < " & Vrednost_
                    Else
                        Where = " where " & SortedColumn.DataPropertyName & " >" & Vrednost_
                    End If
            End Select

            ' Only a value the column type could accept reaches the database; otherwise _Find does
            ' nothing.
            If AppVars._gsBaza <> "" And Vrednost_ <> "" Then
                Using Baza As New HDABase(_StipBazePod, 120)
                    Try
                        If SortOrder = SortOrder.Ascending Then
                            Baza._sSQL = "select count(*) from " & _ImeTabeleL & Where & IIf(_FilterL = "", "", " and " & _FilterL)
                        Else
                            If Vrednost.Length > 0 Then
                                If Vrednost(Vrednost.Length - 1) = "'" Then Vrednost_ = Vrednost_.Substring(1, Vrednost_.Length - 1) & "%'"
                            End If
                            Baza._sSQL = "select count(*) from " & _ImeTabeleL & Where & IIf(_FilterL = "", "", " and " & _FilterL)
                        End If
                        ' Clearing the key flag lets the CurrentCell change below raise position
                        ' and selection events.
                        _KeyDownB = False
                        Odg = Baza._Izvedi_Sql
                        ' With a descending sort and a count between 1 and one block, the target
                        ' steps back one row: a count of 3 moves to row 2.
                        If Odg < _DolzinaBloka And Odg > 0 And SortOrder = SortOrder.Descending Then
                            Odg = Odg - 1
                        End If

                        ' The found row becomes the top visible row; a count equal to the total
                        ' would point past the last row, so scrolling is skipped.
                        If Odg <> _SteviloVsehVrsticL Then
                            FirstDisplayedScrollingRowIndex = Odg
                        End If
                        If Odg > 0 Then
                            ' A count equal to the total is pulled back onto the last row before
                            ' it becomes the current cell.
                            If Odg = _SteviloVsehVrsticL Then
                                Odg = Odg - 1
                            End If
                        End If


                        ' Setting CurrentCell fetches the row's window through CellValueNeeded if
                        ' needed and fires the position handler.
                        If Rows.Count > 0 Then
                            CurrentCell = Rows(Odg).Cells(0)
                        End If
                    Catch ex As Exception
                        HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
                    End Try
                End Using
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' _PositionChanged is raised only when the row differs from _PositionL, no key is held, and
    ''' the row lies in the cached window or one row past it.
    ''' </summary>
    Private Sub _ME_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CurrentCellChanged
        Try
            If Not IsNothing(Me.CurrentCell) And Not _KeyDownB Then
                If Not Me.CurrentCell.RowIndex = _PositionL Then
                    If Me.CurrentCell.RowIndex >= _PrvaVrstica And Me.CurrentCell.RowIndex < _PrvaVrstica + 2 * _DolzinaBloka + 1 And _objTabelaDT.Rows.Count > 0 Then
                        _PositionL = Me.CurrentCell.RowIndex
                        RaiseEvent _PositionChanged(Me, e)
                    End If
                End If
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Recounts with the current source and filter, reloads the column schema, resizes the grid and
    ''' moves to the first row. Clear keeps the columns already loaded, unlike the Reset in
    ''' _ImeTabele; on failure it resets state as that setter does.
    ''' </summary>
    Public Sub _Osvezi()
        If AppVars._gsBaza <> "" And _ImeTabeleL <> "" Then
            Using Baza As New HDABase(_StipBazePod, 120)

                Try
                    Rows.Clear()
                    _objTabelaDT.Clear()
                    Baza._sSQL = "select count(*) from " & _ImeTabeleL & IIf(_FilterL = "", "", " where " & _FilterL)
                    _SteviloVsehVrsticL = Baza._Izvedi_Sql
                    Baza._sSQL = "select top 0 * from " & _ImeTabeleL & ""

                    Baza._FillDataTable(_objTabelaDT)
                    If AllowUserToAddRows Then
                        RowCount = _SteviloVsehVrsticL + 1
                    Else
                        RowCount = _SteviloVsehVrsticL
                    End If
                    If Rows.Count > 0 Then
                        CurrentCell = Rows(0).Cells(0)
                    End If


                Catch ex As Exception
                    MessageBox.Show(ex.Message, AppVars._gsUporabnik)
                    _SteviloVsehVrsticL = -1
                    _ImeTabeleL = ""
                    VirtualMode = False
                End Try
            End Using
        End If
    End Sub

    Private Sub _me_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

    End Sub
    ''' <summary>
    ''' Returns the cache row for a grid index without fetching: Nothing outside the window, and the
    ''' last cached row when the index is past a short window.
    ''' </summary>
    Public Function _GetDataTableRow(ByVal RowIndex As Integer) As DataRow

        If RowIndex >= _PrvaVrstica And RowIndex < _PrvaVrstica + 2 * _DolzinaBloka And _objTabelaDT.Rows.Count > 0 Then
            Try

                If RowIndex - _PrvaVrstica < _objTabelaDT.Rows.Count Then
                    _GetDataTableRow = _objTabelaDT.Rows(RowIndex - _PrvaVrstica)
                Else
                    _GetDataTableRow = _objTabelaDT.Rows(_objTabelaDT.Rows.Count - 1)
                End If


            Catch ex As Exception
                HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), False)
            End Try
        Else
            _GetDataTableRow = Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes the cached values of the row into its cells as strings and repaints; rows outside the
    ''' window are left as they are. Cell i is matched to Columns(i).
    ''' </summary>
    Public Sub _RowRefresh(ByRef Row As DataGridViewRow)
        Dim i As Integer
        Try
            If Row.Index >= _PrvaVrstica And Row.Index < _PrvaVrstica + 2 * _DolzinaBloka And _objTabelaDT.Rows.Count > 0 Then
                For i = 0 To Row.Cells.Count - 1
                    Row.Cells(i).Value = _objTabelaDT.Rows(Row.Index - _PrvaVrstica)(Me.Columns(i).DataPropertyName).ToString()
                Next
                Me.Refresh()
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString() & ex.StackTrace.ToString(), False)
        Finally
        End Try
    End Sub

#End Region

#Region "PrivateSub    "
    ''' <summary>
    ''' _SelectionChanged is raised only when the current row has cached data and no key is held.
    ''' </summary>
    Private Sub _me_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SelectionChanged
        Try
            If Not IsNothing(Me.CurrentCell) Then
                If Me.CurrentCell.RowIndex >= _PrvaVrstica And Me.CurrentCell.RowIndex < _PrvaVrstica + 2 * _DolzinaBloka And _objTabelaDT.Rows.Count > 0 And Not _KeyDownB Then
                    RaiseEvent _SelectionChanged(Me, e)
                End If
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString() & ex.StackTrace.ToString(), False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Holding a key sets the flag that withholds events. Enter is marked handled and suppressed so
    ''' the grid does not move down a row, then _EnterPress is raised; F4 releases the flag and
    ''' fires both events at once.
    ''' </summary>
    Private Sub _me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        _KeyDownB = True
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            RaiseEvent _EnterPress(sender, e)
            e = Nothing
            _KeyDownB = False

            Exit Sub
        End If
        If e.KeyCode = Keys.F4 Then
            _KeyDownB = False
            _ME_CurrentCellChanged(Me, New EventArgs)
            _me_SelectionChanged(Me, New EventArgs)
        End If

    End Sub

    ''' <summary>A key the KeyDown handler handled is not processed again: Mono's OnKeyDown processes it after the handler.</summary>
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Return e.Handled OrElse MyBase.ProcessDataGridViewKey(e)
    End Function

    ''' <summary>
    ''' Key up releases the flag; for keys other than Enter the events fire once for the row the key
    ''' left selected.
    ''' </summary>
    Private Sub _me_Keyup(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Try
            If e.KeyCode = Keys.Enter Then
                _KeyDownB = False
            Else
                _KeyDownB = False
                _ME_CurrentCellChanged(Me, New EventArgs)
                _me_SelectionChanged(Me, New EventArgs)
            End If
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString() & ex.StackTrace.ToString(), False)
        Finally

        End Try

    End Sub


    Private Sub HiDataGridView__PositionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me._PositionChanged

    End Sub

    Private Sub HiDataGridView__SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me._SelectionChanged

    End Sub

    Private Sub HiDataGridView_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellContentClick

    End Sub


#End Region
End Class
