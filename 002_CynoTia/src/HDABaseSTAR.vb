Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Partial Public Class HDABaseSTAR
    Implements System.IDisposable

    ''' <summary>
    ''' Statement text; _BrisiTabelo writes its drop statement here before calling
    ''' _ExecuteStoredProcedure, overwriting any earlier text.
    ''' </summary>
    Public _sSQL As String
    Public _cobjComm As SqlCommand
    Public _objDataAdap As SqlDataAdapter
    Public _objDataReader As SqlDataReader
    Public _cobjCommOleDB As OleDbCommand
    Public _objDataAdapOleDB As OleDbDataAdapter
    Public _objDataReaderOleDB As OleDbDataReader
    ''' <summary>
    ''' One-letter code from the constructor that selects the connection both there and in
    ''' _ExecuteSqlTransaction.
    ''' </summary>
    Private _sTipBaze As String
    Private _disposed As Boolean = False

    ''' <summary>
    ''' Creates only the connection matching the code, and only if none exists yet, so instances
    ''' with the same code reuse one connection object. B and E always build a new OleDb connection
    ''' into the same field as A, replacing any already there. M fills the same field as P only when
    ''' it is empty, so an existing P connection is reused for M. An unknown code creates nothing.
    ''' </summary>
    Public Sub New(ByVal _sOznakaBaze As String)
        _sTipBaze = _sOznakaBaze
        If _sTipBaze = "" Or _sTipBaze = "P" Then
            If _objConnBazaSQL Is Nothing Then
                _objConnBazaSQL = New SqlConnection(_gsBaza)
            End If
        ElseIf _sTipBaze = "D" Then
            If _objConnDicSQL Is Nothing Then
                _objConnDicSQL = New SqlConnection(_gsDic)
            End If
        ElseIf _sTipBaze = "I" Then
            If _objConnIzpisiSQL Is Nothing Then
                _objConnIzpisiSQL = New SqlConnection(_gsIzpisi)
            End If
        ElseIf _sTipBaze = "A" Then
            If _objConnBaza Is Nothing Then
                _objConnBaza = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _gsBaza & ";")
            End If
        ElseIf _sTipBaze = "B" Then
            _objConnBaza = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _gsDBF & ";Extended Properties=dBase IV;User ID=;Password=;")
        ElseIf _sTipBaze = "E" Then
            _objConnBaza = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _gsXLS & ";" & "Extended Properties=Excel 8.0;")
        ElseIf _sTipBaze = "M" Then
            If _objConnBazaSQL Is Nothing Then
                _objConnBazaSQL = New SqlConnection(_gsMaster)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Only the SQL and OleDb readers, adapters and commands are released. Connections are not closed here
    ''' because other instances share them.
    ''' </summary>
    Private Sub _Dispose(ByVal disposing As Boolean)
        ' The flag is set even when disposing is False, so any later call does nothing.
        If Not Me._disposed Then
            If disposing Then
                If Not (_objDataReader Is Nothing) Then
                    _objDataReader.Close()
                    _objDataReader = Nothing
                End If
                If Not (_objDataAdap Is Nothing) Then
                    _objDataAdap.Dispose()
                    _objDataAdap = Nothing
                End If
                If Not (_cobjComm Is Nothing) Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                End If
                If Not (_objDataReaderOleDB Is Nothing) Then
                    _objDataReaderOleDB.Close()
                    _objDataReaderOleDB = Nothing
                End If
                If Not (_objDataAdapOleDB Is Nothing) Then
                    _objDataAdapOleDB.Dispose()
                    _objDataAdapOleDB = Nothing
                End If
                If Not (_cobjCommOleDB Is Nothing) Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                End If
            End If

        End If
        Me._disposed = True

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        _Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Opens the connection, builds a fresh command and adapter, and fills oDataSet under
    ''' TableName. Any error is logged in full, then rethrown as a plain Exception carrying the
    ''' original message and the original's inner exception, so the full detail is only in the log.
    ''' The Finally releases the command and adapter on success and failure alike, so the next call
    ''' rebuilds them.
    ''' </summary>
    Public Sub _FillDataSet(ByRef oDataSet As DataSet, ByVal TableName As String)

        Try
            _OpenConnection()
            _InitializeCommand()
            _InitializeDataAdapter()
            _objDataAdap.Fill(oDataSet, TableName)
        Catch sqlex As SqlException
            HLovilecNapak._HisLog(sqlex.ToString, False)
            Throw New Exception(sqlex.Message, sqlex.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            If _cobjComm IsNot Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            If _objDataAdap IsNot Nothing Then
                _objDataAdap.Dispose()
                _objDataAdap = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether the open _objDataReader has a column named _sPolje, ignoring case: with
    ''' columns ID and Naziv, "naziv" returns True. The reader must already be open, because
    ''' FieldCount and GetName are read from it.
    ''' </summary>
    Public Function _JePoljeDR(ByVal _sPolje As String) As Boolean
        Dim i As Integer
        _JePoljeDR = False 'da za zacetek vemo, da jo nismo nasli se :)
        For i = _objDataReader.FieldCount - 1 To 0 Step -1
            If _objDataReader.GetName(i).ToUpper = _sPolje.ToUpper Then
                _JePoljeDR = True
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Every exception is swallowed, so a missing table or a failed drop leaves the caller unable
    ''' to tell.
    ''' </summary>
    Public Sub _BrisiTabelo(ByVal _sTabela As String, ByVal _sTip As String)
        Try
            _sSQL = "drop table " & _sTabela
            _ExecuteStoredProcedure()
        Catch ex As SqlException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a parameter to the current _cobjComm, which must exist before the call. This check is
    ''' case-sensitive, unlike VrniSQLDBTip, so only "VARCHAR" gets every
    ''' "&lt;&lt;_gsLetoGK&gt;&gt;" replaced by the last two characters of _gsLetoGK: with _gsLetoGK
    ''' ending in "XY", "T&lt;&lt;_gsLetoGK&gt;&gt;" becomes "TXY". Only SqlException is logged and
    ''' rewrapped; other errors pass through unchanged.
    ''' </summary>
    Public Sub _AddParameter(ByVal _sName As String, ByVal _sTipPolja As String, ByVal _nSize As Int32, ByVal _objValue As Object)
        Try
            If _sTipPolja = "VARCHAR" Then
                _cobjComm.Parameters.Add(_sName, VrniSQLDBTip(_sTipPolja), _nSize).Value = Replace(_objValue, "<<_gsLetoGK>>", Microsoft.VisualBasic.Right(_gsLetoGK, 2))
            Else
                _cobjComm.Parameters.Add(_sName, VrniSQLDBTip(_sTipPolja), _nSize).Value = _objValue
            End If
        Catch sqlex As SqlException
            HLovilecNapak._HisLog(sqlex.ToString, False)
            Throw New Exception(sqlex.Message, sqlex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a type name, in any case, to OleDbType, covering VARCHAR and DOUBLE.
    ''' </summary>
    Private Function VrniOleDBTip(ByVal _sImeTipa As String) As System.Data.OleDb.OleDbType
        Select Case _sImeTipa.ToUpper
            Case "VARCHAR"
                VrniOleDBTip = System.Data.OleDb.OleDbType.VarChar
            Case "DOUBLE"
                VrniOleDBTip = System.Data.OleDb.OleDbType.Double
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Maps a type name, in any case, to SqlDbType; DOUBLE becomes Float, LOGICAL becomes Bit and
    ''' SMALLDATE becomes SmallDateTime.
    ''' </summary>
    Private Function VrniSQLDBTip(ByVal _sImeTipa As String) As System.Data.SqlDbType
        Select Case _sImeTipa.ToUpper
            Case "VARCHAR"
                VrniSQLDBTip = System.Data.SqlDbType.VarChar
            Case "NVARCHAR"
                VrniSQLDBTip = System.Data.SqlDbType.NVarChar
            Case "BIGINT"
                VrniSQLDBTip = System.Data.SqlDbType.BigInt
            Case "VARBINARY"
                VrniSQLDBTip = System.Data.SqlDbType.VarBinary
            Case "SMALLDATE"
                VrniSQLDBTip = System.Data.SqlDbType.SmallDateTime
            Case "LOGICAL"
                VrniSQLDBTip = System.Data.SqlDbType.Bit
            Case "DOUBLE"
                VrniSQLDBTip = System.Data.SqlDbType.Float
            Case Else

        End Select
    End Function

    ''' <summary>
    ''' Runs several statements as one unit and returns True on success. On SQL Server, a non-empty
    ''' _sSqlSkupaj is run as is and the array is ignored; otherwise the non-empty array items are
    ''' joined with semicolons. Errors from opening the connection or starting the transaction are
    ''' not caught and reach the caller.
    ''' </summary>
    Public Function _ExecuteSqlTransaction(ByRef _objArrSQL As String(), Optional ByVal _sSqlSkupaj As String = "") As Boolean
        Dim SqlTran As SqlClient.SqlTransaction
        Dim _sSQLizr As String
        Dim i As Long
        Dim nZaps As Integer

        _ExecuteSqlTransaction = False
        _OpenConnection()
        ' Earlier commands are released so each call starts with one new command bound to the
        ' selected connection.
        If _cobjComm IsNot Nothing Then
            _cobjComm.Dispose()
            _cobjComm = Nothing
        End If
        If _cobjCommOleDB IsNot Nothing Then
            _cobjCommOleDB.Dispose()
            _cobjCommOleDB = Nothing
        End If
        If _sTipBaze = "" Or _sTipBaze = "P" Or _sTipBaze = "M" Then
            ' _sSQLizr is still unset here; the real text is assigned just before execution.
            _cobjComm = New SqlCommand(_sSQLizr, _objConnBazaSQL)
        ElseIf _sTipBaze = "D" Then
            _cobjComm = New SqlCommand(_sSQLizr, _objConnDicSQL)
        ElseIf _sTipBaze = "I" Then
            _cobjComm = New SqlCommand(_sSQLizr, _objConnIzpisiSQL)
        ElseIf _sTipBaze = "C" Then
            _cobjComm = New SqlCommand(_sSQLizr, _objConnCiljSQL)
        ElseIf _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
            _cobjCommOleDB = New OleDB.oleDBCommand(_sSqlSkupaj, _objConnBaza)
        End If

        ' The dBase path runs each statement on its own, without a transaction: statements already
        ' run stay applied if a later one throws. _objArrSQL is ByRef,
        ' so the caller gets back the split array.
        If _sTipBaze = "B" Then
            _objArrSQL = Split(_sSqlSkupaj, ";")
            _cobjCommOleDB.CommandType = CommandType.Text
            For i = 0 To UBound(_objArrSQL)
                If _objArrSQL(i) IsNot Nothing Then
                    If _objArrSQL(i).ToString <> "" Then
                        _cobjCommOleDB.CommandText = _objArrSQL(i)
                        nZaps = _cobjCommOleDB.ExecuteNonQuery()
                    End If
                End If
            Next
            _ExecuteSqlTransaction = True
        Else
            If _sTipBaze = "C" Then
                SqlTran = _objConnCiljSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "D" Then
                SqlTran = _objConnDicSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "I" Then
                SqlTran = _objConnIzpisiSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            Else
                SqlTran = _objConnBazaSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            End If

            ' A command on a connection with an open local transaction must be enlisted in it, or
            ' ExecuteNonQuery fails.
            _cobjComm.Transaction = SqlTran
            ' True is set before the work, so only the Catch turns the result to False.
            _ExecuteSqlTransaction = True
            Try
                If _sSqlSkupaj <> "" Then
                    _sSQLizr = _sSqlSkupaj
                Else
                    Dim sb As New StringBuilder
                    ' Example: {"A", "", Nothing, "B"} joins to "A;B"; blanks and Nothing are
                    ' skipped, and no leading semicolon is written.
                    For i = 0 To UBound(_objArrSQL)
                        If _objArrSQL(i) IsNot Nothing Then
                            If _objArrSQL(i).ToString <> "" Then
                                If sb.ToString <> "" Then
                                    sb.Append(";")
                                End If
                                sb.Append(_objArrSQL(i).ToString)
                            End If
                        End If
                    Next
                    _sSQLizr = sb.ToString
                    sb = Nothing
                End If
                ' An empty batch skips execution but still commits and returns True.
                If _sSQLizr <> "" Then
                    _cobjComm.CommandText = _sSQLizr
                    _cobjComm.ExecuteNonQuery()
                End If
                SqlTran.Commit()
            Catch ex As Exception
                ' A failed rollback is reported to the console only while the transaction still
                ' has a connection, and the result stays False.
                Try
                    _ExecuteSqlTransaction = False
                    SqlTran.Rollback()
                    HLovilecNapak._HisLog("Napaka pri izvajanju paketa!" & vbLf & vbCr & ex.Message & "/" & ex.ToString, False)
                Catch exRollback As Exception
                    If Not SqlTran.Connection Is Nothing Then
                        Console.WriteLine("An exception of type " & exRollback.GetType().ToString() &
                            " was encountered while attempting to roll back the transaction.")
                    End If
                End Try
            Finally
                SqlTran = Nothing
            End Try

        End If
        Return _ExecuteSqlTransaction

    End Function
End Class
