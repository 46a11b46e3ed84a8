Imports System.Data.OleDb

''' <summary>
''' Wraps the shared OLE DB connections chosen by a one-letter database code. Each instance holds
''' one SQL text, command, adapter and reader at a time.
''' </summary>
Public Class HDABaseACC
    Implements IDisposable

    ''' <summary>
    ''' PUBlic
    ''' </summary>
    Public _sSQL As String

    ''' <summary>
    ''' PUBlic
    ''' </summary>
    Public _cobjComm As OleDbCommand

    ''' <summary>
    ''' PUBlic
    ''' </summary>
    Public _objDataAdap As OleDbDataAdapter

    ''' <summary>
    ''' PUBlic
    ''' </summary>
    Public _objDataReader As OleDbDataReader

    Private _sTipBaze As String

    ''' <summary>The main connection that a B or E instance puts back into the shared slot at dispose.</summary>
    Private _objConnGlavna As OleDbConnection

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Konstruktor razreda
    ''' </summary>
    ''' <param name="_sOznakaBaze">Oznaka baze ("", P - podatki, D - dictionary, I - IZPIS, B - DBF, E - EXCEL)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _sOznakaBaze As String)

        _sTipBaze = _sOznakaBaze
        If (_sTipBaze = "") Or (_sTipBaze = "P") Then
            If (AppVars._objConnBaza Is Nothing) Then
                AppVars._objConnBaza = New OleDbConnection("Provider=" & AppVars._gsProvider & ";Data Source=" & AppVars._gsBaza & ";")
            End If
        ElseIf (_sTipBaze = "D") Then
            If (AppVars._objConnDic Is Nothing) Then
                AppVars._objConnDic = New OleDbConnection("Provider=" & AppVars._gsProvider & ";Data Source=" & AppVars._gsDic & ";")
            End If
        ElseIf (_sTipBaze = "I") Then
            If (AppVars._objConnIzpisi Is Nothing) Then
                AppVars._objConnIzpisi = New OleDbConnection("Provider=" & AppVars._gsProvider & ";Data Source=" & AppVars._gsIzpisi & ";")
            End If
        ElseIf (_sTipBaze = "B") Then
            ' B and E build a new connection into the same shared slot the main data uses; the
            ' main connection is kept aside and goes back into the slot when this instance is
            ' disposed. The "" and P branch reuses any existing object in that slot.
            _objConnGlavna = AppVars._objConnBaza
            AppVars._objConnBaza = New OleDbConnection("Provider=" & AppVars._gsProvider & ";Data Source=" & AppVars._gsDBF & ";Extended Properties=dBase IV;User ID=;Password=;")
        ElseIf (_sTipBaze = "E") Then
            _objConnGlavna = AppVars._objConnBaza
            AppVars._objConnBaza = New OleDbConnection("Provider=" & AppVars._gsProvider & ";Data Source=" & AppVars._gsXLS & ";Extended Properties=Excel 8.0;")
        End If

    End Sub

    Private Sub _Dispose(ByVal disposing As Boolean)

        If Not Me._disposed Then
            If disposing Then
                ' Only per-instance objects are released. The shared AppVars connections stay open
                ' for other instances, except the DBF or Excel connection of a B or E instance,
                ' which is closed and replaced by the main connection it displaced.
                If Not _objDataReader Is Nothing Then
                    _objDataReader.Close()
                    _objDataReader = Nothing
                End If
                If Not _objDataAdap Is Nothing Then
                    _objDataAdap.Dispose()
                    _objDataAdap = Nothing
                End If
                If Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                End If
                If (_sTipBaze = "B") Or (_sTipBaze = "E") Then
                    AppVars._objConnBaza.Close()
                    AppVars._objConnBaza = _objConnGlavna
                End If
            End If
        End If
        Me._disposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        _Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Metoda odpre povezavo na bazo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _OpenConnection()

        Try
            If (_sTipBaze = "P") Or (_sTipBaze = "") Or (_sTipBaze = "B") Or (_sTipBaze = "E") Then
                If (AppVars._objConnBaza.State <> ConnectionState.Open) Then
                    AppVars._objConnBaza.Open()
                End If
            ElseIf (_sTipBaze = "D") Then
                If (AppVars._objConnDic.State <> ConnectionState.Open) Then
                    AppVars._objConnDic.Open()
                End If
            ElseIf (_sTipBaze = "I") Then
                If (AppVars._objConnIzpisi.State <> ConnectionState.Open) Then
                    AppVars._objConnIzpisi.Open()
                End If
            End If
        Catch ex1 As OleDbException
            ' The log gets the full text. The caller receives a plain Exception with the same
            ' message and the original's inner exception.
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        End Try

    End Sub

    ''' <summary>
    ''' Metoda inicializira komando
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _InitializeCommand()

        ' An existing command is kept as is, with its old text and parameters. This is what lets
        ' parameters added beforehand survive into the fill and execute methods.
        If _cobjComm Is Nothing Then
            Try
                If (_sTipBaze = "P") Or (_sTipBaze = "") Or (_sTipBaze = "B") Or (_sTipBaze = "E") Then
                    _cobjComm = New OleDbCommand(_sSQL, AppVars._objConnBaza)
                ElseIf (_sTipBaze = "D") Then
                    _cobjComm = New OleDbCommand(_sSQL, AppVars._objConnDic)
                ElseIf (_sTipBaze = "I") Then
                    _cobjComm = New OleDbCommand(_sSQL, AppVars._objConnIzpisi)
                End If
                ' Text not starting with SELECT, INSERT, UPDATE or DELETE plus a space, tab or line
                ' break, in any case and after any leading white space, is run as a stored
                ' procedure name.
                If Not HDABase._JeStavekSQL(_sSQL) Then
                    _cobjComm.CommandType = CommandType.StoredProcedure
                End If

            Catch ex1 As OleDbException
                HLovilecNapak._HisLog(ex1.ToString, False)
                Throw New Exception(ex1.Message, ex1.InnerException)
            Catch ex As Exception
                HLovilecNapak._HisLog(ex.ToString, False)
                Throw New Exception(ex.Message, ex.InnerException)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Metoda inicializira Data Adapter
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _InitializeDataAdapter()

        Try
            _objDataAdap = New OleDbDataAdapter()
            _objDataAdap.SelectCommand = _cobjComm
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        End Try

    End Sub

    ''' <summary>
    ''' Metoda izvede stored procedure ali sql ter napolni dataset
    ''' </summary>
    ''' <param name="oDataSet">DataSet, ki ga želimo napolniti</param>
    ''' <param name="TableName">Ime DataTable-a, ki ga želimo napolniti</param>
    ''' <remarks></remarks>
    Public Sub _FillDataSet(ByRef oDataSet As DataSet, ByVal TableName As String)

        ' The command is not discarded first, so one prepared with _AddParameter is used here. It
        ' is disposed afterwards in every case.
        Try
            _OpenConnection()
            _InitializeCommand()
            _InitializeDataAdapter()
            _objDataAdap.Fill(oDataSet, TableName)
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            If Not _objDataAdap Is Nothing Then
                _objDataAdap.Dispose()
                _objDataAdap = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metoda izvede stored procedure ali sql ter napolni data table
    ''' </summary>
    ''' <param name="_objDataTable"></param>
    ''' <remarks></remarks>
    Public Sub _FillDataTable(ByRef _objDataTable As DataTable)
        Try
            ' Any prepared command and its parameters are dropped, and the command is rebuilt from
            ' _sSQL.
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            _OpenConnection()
            _InitializeCommand()
            _InitializeDataAdapter()
            _objDataAdap.Fill(_objDataTable)
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            If Not _objDataAdap Is Nothing Then
                _objDataAdap.Dispose()
                _objDataAdap = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metoda izvede stored procedure ali sql ter napolni data table
    ''' </summary>
    ''' <param name="_objDataTable"></param>
    ''' <remarks></remarks>
    Public Sub _FillDataTableParm(ByRef _objDataTable As DataTable)
        Try
            _OpenConnection()
            ' Expects _InitializeCommand, _AddParameter and _InitializeDataAdapter to have been
            ' called already.
            _objDataAdap.Fill(_objDataTable)
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            _cobjComm.Dispose()
            _cobjComm = Nothing
            _objDataAdap.Dispose()
            _objDataAdap = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Metoda izvede stored procedure ali sql ter napolni data reader
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _FillDataReader()
        Try
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            _OpenConnection()
            _InitializeCommand()
            _objDataReader = _cobjComm.ExecuteReader()
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            ' Only the command is disposed. The reader stays in _objDataReader for the caller, and
            ' Dispose closes it.
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metoda vrne True/False glede na to, ali ima podano polje
    ''' </summary>
    ''' <param name="_sPolje"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _JePoljeDR(ByVal _sPolje As String) As Boolean

        Dim _bVrni As Boolean
        _bVrni = True
        Try
            Dim _sTemp As String
            ' Any failure gives False. That covers an unknown field name and a reader with no
            ' current row.
            _sTemp = _objDataReader(_sPolje).ToString
        Catch ex1 As OleDbException
            _bVrni = False
        Catch ex As Exception
            _bVrni = False
        End Try

        Return _bVrni

    End Function

    ''' <summary>
    ''' Metoda vrne true / false glede na to, ali obstaja tabela ali ne
    ''' </summary>
    ''' <param name="_sTabela">Ime tabele</param>
    ''' <param name="_sTip">Tip baze</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _JeTabela(ByVal _sTabela As String, ByVal _sTip As String) As Boolean

        Dim _tbTabele As DataTable
        Try
            _tbTabele = Nothing
            _OpenConnection()
            ' _sTip picks the connection independently of the instance type, but only the
            ' instance's own connection is opened above. The Columns schema is used, so a name
            ' with at least one column counts as present.
            If _sTip = "P" Then
                _tbTabele = AppVars._objConnBaza.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, _sTabela})
            ElseIf _sTip = "D" Then
                _tbTabele = AppVars._objConnDic.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, _sTabela})
            ElseIf _sTip = "I" Then
                _tbTabele = AppVars._objConnIzpisi.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, _sTabela})
            End If
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        End Try
        If _tbTabele.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Metoda vrne true / false glede na to, ali obstaja view ali ne
    ''' </summary>
    ''' <param name="_sQuery">Ime query-a</param>
    ''' <param name="_sTip">Tip baze</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _JeQuery(ByVal _sQuery As String, ByVal _sTip As String) As Boolean

        Dim _tbTabele As DataTable
        Try
            _tbTabele = Nothing
            _OpenConnection()
            If _sTip = "P" Then
                ' Views are checked first and procedures second, so a name found in either counts.
                _tbTabele = AppVars._objConnBaza.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Views, New Object() {Nothing, Nothing, _sQuery})
                If _tbTabele.Rows.Count = 0 Then
                    _tbTabele = AppVars._objConnBaza.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Procedures, New Object() {Nothing, Nothing, _sQuery})
                End If
            ElseIf _sTip = "D" Then
                _tbTabele = AppVars._objConnDic.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Views, New Object() {Nothing, Nothing, _sQuery})
                If _tbTabele.Rows.Count = 0 Then
                    _tbTabele = AppVars._objConnDic.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Procedures, New Object() {Nothing, Nothing, _sQuery})
                End If
            ElseIf _sTip = "I" Then
                _tbTabele = AppVars._objConnIzpisi.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Views, New Object() {Nothing, Nothing, _sQuery})
                If _tbTabele.Rows.Count = 0 Then
                    _tbTabele = AppVars._objConnIzpisi.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Procedures, New Object() {Nothing, Nothing, _sQuery})
                End If
            End If
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        End Try
        If _tbTabele.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Sub _BrisiTabelo(ByVal _sTabela As String, ByVal _sTip As String)
        Try
            ' This overwrites _sSQL, and every error is swallowed, so dropping a table that does
            ' not exist passes silently.
            _sSQL = "drop table " & _sTabela
            _ExecuteStoredProcedure()
        Catch ex1 As OleDbException
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Metoda izvede SELECT, UPDATE, INSERT ali DELETE stored procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Function _ExecuteStoredProcedure() As Long

        Dim lRet As Long
        lRet = Nothing
        Dim sSql() As String
        Dim nCntr As Integer
        Try
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
            ' An earlier reader is released before executing on the same shared connection.
            If Not _objDataReader Is Nothing Then
                _objDataReader.Dispose()
                _objDataReader = Nothing
            End If
            _OpenConnection()
            _InitializeCommand()
            ' Forces text mode even when the text was classified as a stored procedure above.
            _cobjComm.CommandType = CommandType.Text
            ' Splitting on ";" runs each non-empty piece as its own command whenever there is at
            ' least one separator. For example, "A;B;C" gives three ExecuteNonQuery calls, "A;B"
            ' gives two and "A;" gives one. The returned count always comes from the last call.
            sSql = Split(_cobjComm.CommandText, ";")
            If UBound(sSql) > 0 Then
                Dim sKos As String = ""
                For nCntr = 0 To UBound(sSql)
                    sKos &= sSql(nCntr)
                    ' A ";" inside a quoted value leaves an odd count of apostrophes: join the next piece.
                    If nCntr < UBound(sSql) AndAlso (Len(sKos) - Len(Replace(sKos, "'", ""))) Mod 2 = 1 Then
                        sKos &= ";"
                    Else
                        If sKos.Trim <> "" Then
                            _cobjComm.CommandText = sKos
                            lRet = _cobjComm.ExecuteNonQuery()
                        End If
                        sKos = ""
                    End If
                Next
            Else
                lRet = _cobjComm.ExecuteNonQuery()
            End If

        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally

        End Try

        Return lRet

    End Function

    Public Function _Izvedi_Sql() As Object

        Dim _objReturn As Object
        Try
            _OpenConnection()
            _InitializeCommand()
            _cobjComm.CommandType = CommandType.Text
            ' Returns the first column of the first row, or Nothing when there are no rows.
            _objReturn = _cobjComm.ExecuteScalar
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            If Not _cobjComm Is Nothing Then
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End If
        End Try

        Return _objReturn

    End Function

    ''' <summary>
    ''' Metoda doda parameter v procedure
    ''' </summary>
    ''' <param name="_sName">Ime parametra</param>
    ''' <param name="_sTipPolja">Tip polja</param>
    ''' <param name="_nSize">Velikost polja</param>
    ''' <param name="_objValue">Vrednost parametra</param>
    ''' <remarks></remarks>
    Public Sub _AddParameter(ByVal _sName As String, ByVal _sTipPolja As String, ByVal _nSize As Integer, ByVal _objValue As Object)

        Try
            ' The OLE DB provider binds parameters by position, so Add calls must follow the order
            ' of the placeholders. _InitializeCommand must run first so that _cobjComm exists.
            _cobjComm.Parameters.Add(_sName, VrniOleDBTip(_sTipPolja), _nSize).Value = _objValue
        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        End Try

    End Sub

    ''' <summary>
    ''' Metoda iz po meri napisanega tipa dobi ADO.NET tip
    ''' </summary>
    ''' <param name="_sImeTipa">Ime po meri narejenega tipa</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VrniOleDBTip(ByVal _sImeTipa As String) As OleDbType

        ' Only VARCHAR and DOUBLE, matched in any case, have a mapping here.
        Select Case _sImeTipa.ToUpper
            Case "VARCHAR"
                Return OleDbType.VarChar
            Case "DOUBLE"
                Return OleDbType.Double
        End Select

    End Function

    ''' <summary>
    ''' Metoda napolni data reader pri že odprtem data readerju
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _FillDataReaderAdd()

        Try
            ' Does not open the connection, so it relies on an earlier call having opened it.
            _InitializeCommand()
            _objDataReader = _cobjComm.ExecuteReader()
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            _cobjComm.Dispose()
            _cobjComm = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Metoda dovoljuje napolnitev data reader-ja brez razumevanja
    ''' parametra
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub _FillDataReaderParam()

        Try
            ' Requires a command already built, for example by _InitializeCommand plus
            ' _AddParameter.
            _objDataReader = _cobjComm.ExecuteReader()
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            _cobjComm.Dispose()
            _cobjComm = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Metoda osveži data table, ki ga ima data reader
    ''' </summary>
    ''' <param name="_objDataTable"></param>
    ''' <param name="_sKey"></param>
    ''' <remarks></remarks>
    Public Sub _OsveziDataTable(ByRef _objDataTable As DataTable, ByVal _sKey As String)

        Dim _rowDataTable() As DataRow
        Dim _rowAddDT As DataRow
        Dim _nCntrDR As Integer

        Try
            'postavi osnovne pogoje
            _InitializeCommand()
            _OpenConnection()
            _objDataReader = _cobjComm.ExecuteReader()

            'beri datareader 
            If _objDataReader.HasRows = True Then
                While _objDataReader.Read
                    'iščemo ali že obstaja zapis
                    _rowDataTable = _objDataTable.Select(_sKey & "='" & _objDataReader(_sKey).ToString.Replace("'", "''") & "'")
                    If _rowDataTable.Length > 0 Then
                        _rowAddDT = _rowDataTable(0)
                    Else
                        _rowAddDT = _objDataTable.NewRow()
                    End If
                    ' Reader column i is written to table column i, so the query's column order
                    ' must match the table's.
                    For _nCntrDR = 0 To _objDataReader.FieldCount - 1
                        ' Values are compared as text, so DBNull and an empty string count as
                        ' equal and that change is not written.
                        If _rowAddDT(_nCntrDR).ToString <> _objDataReader.GetValue(_nCntrDR).ToString Then 'Vrstico osvežimo le v primeru razlike
                            _rowAddDT(_nCntrDR) = _objDataReader.GetValue(_nCntrDR)
                        End If
                    Next
                    If _rowDataTable.Length = 0 Then
                        _objDataTable.Rows.Add(_rowAddDT) ' v primeru da ga ni v stari tabeli, ga dodamo v tabelo
                    End If

                End While
            End If
            ' Updated and added rows become Unchanged, so a later adapter Update will not send
            ' them. Rows missing from the reader are kept.
            _objDataTable.AcceptChanges()

        Catch ex1 As OleDbException
            HLovilecNapak._HisLog(ex1.ToString, False)
            Throw New Exception(ex1.Message, ex1.InnerException)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            If Not _objDataReader Is Nothing Then
                _objDataReader.Close()
                _objDataReader = Nothing
            End If
            _cobjComm.Dispose()
            _cobjComm = Nothing
        End Try

    End Sub

End Class
