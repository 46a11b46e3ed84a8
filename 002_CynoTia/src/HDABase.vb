' Gives the program one way to run SQL against several databases, picked by a one-letter code
' passed to the constructor. The SQL letters are "", "P", "M", "D", "I", "C", "O" and "N"; the
' OleDb letters are "A", "B" and "E". The connections live in shared AppVars fields, so every
' instance with the same letter uses the same connection object. An instance owns only its
' commands, adapters and readers, and _Dispose releases those. The usual call path is to set _sSQL
' and call a fill or execute method. That method opens the letter's connection through
' _OpenConnection, builds a command through _InitializeCommand and, for fills, an adapter through
' _InitializeDataAdapter. Most methods wrap their work in a loop that shows a Retry/Cancel prompt
' through mDic._MojMsg on failure, repeats the whole attempt on Retry, and on Cancel throws a new
' plain Exception that does not carry the original one.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.text

''' <summary>
''' The connections in AppVars are shared and stay open after Dispose; only the per-instance
''' command, adapter and reader fields below are released.
''' </summary>
Public Class HDABase
    Implements IDisposable

    ''Dont't forget to add Strict Off if you are gonna need this!
    Public _sSQL As String
    ''' <summary>
    ''' The SQL command in use. Many methods dispose it and set it to Nothing when they finish. For
    ''' a parameterised call the order is: set _sSQL, call _InitializeCommand, call _AddParameter
    ''' for each value, then call one of the Parm methods, which use this command as it is.
    ''' </summary>
    Public _cobjComm As SqlCommand
    ''' <summary>
    ''' Rebuilt by _InitializeDataAdapter on each fill around whatever _cobjComm holds at that
    ''' moment.
    ''' </summary>
    Public _objDataAdap As SqlDataAdapter
    ''' <summary>
    ''' Left open for the caller by _FillDataReader, _FillDataReaderAdd, _FillDataReaderParam and
    ''' _OsveziDataTable. It is closed by _Dispose, or disposed when _ExecuteStoredProcedure next
    ''' runs on this instance.
    ''' </summary>
    Public _objDataReader As SqlDataReader

    'OleDb Implementation
    Public _cobjCommOleDB As OleDbCommand
    ''' <summary>
    ''' The OleDb fields mirror the SQL ones and are used only for the letters "A", "B" and "E".
    ''' </summary>
    Public _objDataAdapOleDB As OleDbDataAdapter
    Public _objDataReaderOleDB As OleDbDataReader
    ''' <summary>
    ''' The letter from the constructor, compared case-sensitively everywhere. A letter that matches
    ''' no branch creates no connection and no command, so later calls fail and end in the retry
    ''' prompt.
    ''' </summary>
    Private _sTipBaze As String

    ''' <summary>
    ''' Makes a second _Dispose call skip the release step.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Given to SqlCommand.CommandTimeout in seconds; the default is 120. OleDb commands never
    ''' receive it.
    ''' </summary>
    Private _nTimeOut As Integer 'Cas cakanja nad SQL-om pred exception
    ''' <summary>
    ''' Placed after USER= in the connection strings built for "O".
    ''' </summary>
    Private _sPwdTemp As String = "Oblak"

    ''' <summary>
    ''' Creates the shared connection object for the letter when AppVars has none, but never opens
    ''' it, so _OpenConnection still has to run before any command. Nothing here talks to the
    ''' server; the prompt can only come from building the object, for example from a malformed
    ''' connection string.
    ''' </summary>
    Public Sub New(ByVal _sOznakaBaze As String, Optional ByVal _TimeOut As Integer = 120)
        Do
            Try
                _sTipBaze = _sOznakaBaze
                _nTimeOut = _TimeOut

                ' "" and "P" both use the main database connection built from AppVars._gsBaza.
                If _sTipBaze = "" Or _sTipBaze = "P" Then
                    If AppVars._objConnBazaSQL Is Nothing Then
                        AppVars._objConnBazaSQL = New SqlConnection(AppVars._gsBaza)
                    End If

                ElseIf _sTipBaze = "D" Then
                    If AppVars._objConnDicSQL Is Nothing Then
                        AppVars._objConnDicSQL = New SqlConnection(AppVars._gsDic)
                    End If

                ElseIf _sTipBaze = "I" Then
                    If AppVars._objConnIzpisiSQL Is Nothing Then
                        AppVars._objConnIzpisiSQL = New SqlConnection(AppVars._gsIzpisi)
                    End If

                ElseIf _sTipBaze = "C" Then
                    If AppVars._objConnCiljSQL Is Nothing Then
                        AppVars._objConnCiljSQL = New SqlConnection(AppVars._gsCilj)
                    End If
                ElseIf _sTipBaze = "O" Then
                    ' The "O" connection is reused only when its Database is EXCHANGE, compared
                    ' without regard to case. Otherwise it is closed, disposed and replaced, and
                    ' any command still bound to the old object loses its connection.
                    If Not AppVars._objConnOblakSQL Is Nothing Then
                        If AppVars._objConnOblakSQL.Database.ToUpper <> "EXCHANGE" Then
                            AppVars._objConnOblakSQL.Close()
                            AppVars._objConnOblakSQL.Dispose()
                            AppVars._objConnOblakSQL = Nothing
                        End If
                    End If
                    If AppVars._objConnOblakSQL Is Nothing Then
                        AppVars._objConnOblakSQL = New SqlConnection("server=db.example,56733;Database=EXCHANGE;USER=" & _sPwdTemp & ";PWD=<password>")
                    End If
                ElseIf _sTipBaze = "N" Then
                    If Not AppVars._objConnNadgradiSQL Is Nothing Then
                        If AppVars._objConnNadgradiSQL.Database.ToUpper <> "EXCHANGE" Then
                            AppVars._objConnNadgradiSQL.Close()
                            AppVars._objConnNadgradiSQL.Dispose()
                            AppVars._objConnNadgradiSQL = Nothing
                        End If
                    End If
                    If AppVars._objConnNadgradiSQL Is Nothing Then
                        ' Takes the second ";"-separated entry of _gsBaza as the database part.
                        ' For example "server=s;Database=X;uid=u" gives "Database=X", which
                        ' becomes "Database=EXCHANGE". A string with fewer than two entries throws
                        ' and leads to the prompt.
                        Dim _SqlBaza As String = Split(AppVars._gsBaza, ";")(1)
                        AppVars._objConnNadgradiSQL = New SqlConnection(AppVars._gsBaza.Replace(_SqlBaza, "Database=EXCHANGE"))
                    End If
                ElseIf _sTipBaze = "A" Then
                    ' IntPtr.Size is 8 in a 64-bit process, which gets the ACE provider; a 32-bit
                    ' process gets Jet. The data source is _gsACC when it is set, otherwise
                    ' _gsBaza.
                    If IntPtr.Size = 8 Then
                        'Do it in new way :-) (Not possible with Jet...:-)
                        If AppVars._objConnBaza Is Nothing Then
                            AppVars._objConnBaza = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IIf(AppVars._gsACC <> "", AppVars._gsACC, AppVars._gsBaza) & ";")
                        End If
                    Else
                        If AppVars._objConnBaza Is Nothing Then
                            AppVars._objConnBaza = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IIf(AppVars._gsACC <> "", AppVars._gsACC, AppVars._gsBaza) & ";")
                        End If

                    End If
                ElseIf _sTipBaze = "B" Then
                    ' "B" and "E" replace AppVars._objConnBaza on every construction, while "A"
                    ' keeps whatever object it finds there. An "A" instance created after a "B" or
                    ' "E" one therefore uses that dBase or Excel connection.
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsDBF & ";" & "Extended Properties=dBase IV;User ID=;Password=;")
                ElseIf _sTipBaze = "E" Then
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsXLS & ";" & "Extended Properties=Excel 8.0;")
                ElseIf _sTipBaze = "M" Then
                    ' "M" fills the same _objConnBazaSQL slot as "P", and only when the slot is
                    ' empty. Whichever of the two letters creates it first decides the database
                    ' both of them use.
                    If AppVars._objConnBazaSQL Is Nothing Then
                        AppVars._objConnBazaSQL = New SqlConnection(AppVars._gsMaster)
                    End If

                End If

            Catch ex As System.Data.SqlClient.SqlException
                ' Retry starts the Do body again from the top. Cancel throws a new Exception with
                ' a fixed text, so the caller never sees the original exception or its details.
                If mDic._MojMsg("NAPAKA NA MREŽI: New (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: New", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Same as the first constructor, except that "O" and "N" connect to the database named by
    ''' _sImeBaze instead of EXCHANGE. This constructor has no "M" branch, so an "M" instance built
    ''' with it relies on _objConnBazaSQL having been created earlier.
    ''' </summary>
    Public Sub New(ByVal _sOznakaBaze As String, ByVal _sImeBaze As String, Optional ByVal _TimeOut As Integer = 120)
        Do
            Try
                _sTipBaze = _sOznakaBaze
                _nTimeOut = _TimeOut

                If _sTipBaze = "" Or _sTipBaze = "P" Then
                    If AppVars._objConnBazaSQL Is Nothing Then
                        AppVars._objConnBazaSQL = New SqlConnection(AppVars._gsBaza)
                    End If

                ElseIf _sTipBaze = "D" Then
                    If AppVars._objConnDicSQL Is Nothing Then
                        AppVars._objConnDicSQL = New SqlConnection(AppVars._gsDic)
                    End If

                ElseIf _sTipBaze = "I" Then
                    If AppVars._objConnIzpisiSQL Is Nothing Then
                        AppVars._objConnIzpisiSQL = New SqlConnection(AppVars._gsIzpisi)
                    End If

                ElseIf _sTipBaze = "C" Then
                    If AppVars._objConnCiljSQL Is Nothing Then
                        AppVars._objConnCiljSQL = New SqlConnection(AppVars._gsCilj)
                    End If
                ElseIf _sTipBaze = "O" Then
                    If Not AppVars._objConnOblakSQL Is Nothing Then
                        ' Both names are upper-cased before comparing, so "Arhiv" matches a
                        ' connection to ARHIV and the connection is kept. A Nothing _sImeBaze
                        ' throws here and goes to the prompt.
                        If AppVars._objConnOblakSQL.Database.ToUpper <> _sImeBaze.ToUpper Then
                            AppVars._objConnOblakSQL.Close()
                            AppVars._objConnOblakSQL.Dispose()
                            AppVars._objConnOblakSQL = Nothing
                        End If
                    End If
                    If AppVars._objConnOblakSQL Is Nothing Then
                        AppVars._objConnOblakSQL = New SqlConnection("server=db.example,56733;Database=" & _sImeBaze & ";USER=" & _sPwdTemp & ";PWD=<password>")
                    End If
                ElseIf _sTipBaze = "N" Then
                    If Not AppVars._objConnNadgradiSQL Is Nothing Then
                        If AppVars._objConnNadgradiSQL.Database.ToUpper <> _sImeBaze.ToUpper Then
                            AppVars._objConnNadgradiSQL.Close()
                            AppVars._objConnNadgradiSQL.Dispose()
                            AppVars._objConnNadgradiSQL = Nothing
                        End If
                    End If
                    If AppVars._objConnNadgradiSQL Is Nothing Then
                        Dim _SqlBaza As String = Split(AppVars._gsBaza, ";")(1)
                        ' Swaps the second ";" entry of _gsBaza for "Database=" plus the given
                        ' name. For example "server=s;Database=X" with "ARHIV" gives
                        ' "server=s;Database=ARHIV".
                        AppVars._objConnNadgradiSQL = New SqlConnection(AppVars._gsBaza.Replace(_SqlBaza, "Database=" & _sImeBaze))
                    End If
                ElseIf _sTipBaze = "A" Then
                    If IntPtr.Size = 8 Then
                        If AppVars._objConnBaza Is Nothing Then
                            AppVars._objConnBaza = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IIf(AppVars._gsACC <> "", AppVars._gsACC, AppVars._gsBaza) & ";")
                        End If
                    Else
                        If AppVars._objConnBaza Is Nothing Then
                            AppVars._objConnBaza = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IIf(AppVars._gsACC <> "", AppVars._gsACC, AppVars._gsBaza) & ";")
                        End If

                    End If
                ElseIf _sTipBaze = "B" Then
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsDBF & ";" & "Extended Properties=dBase IV;User ID=;Password=;")
                ElseIf _sTipBaze = "E" Then
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsXLS & ";" & "Extended Properties=Excel 8.0;")

                End If

            Catch exSql As System.Data.SqlClient.SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: New (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: New", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Releases the SQL and OleDb readers, adapters and commands. The transaction and the shared
    ''' connections are left alone, so connections stay open for other instances. A second call
    ''' does nothing.
    ''' </summary>
    Private Sub _Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                ''Close all our resources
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

                If Not _objDataReaderOleDB Is Nothing Then
                    _objDataReaderOleDB.Close()
                    _objDataReaderOleDB = Nothing
                End If
                If Not _objDataAdapOleDB Is Nothing Then
                    _objDataAdapOleDB.Dispose()
                    _objDataAdapOleDB = Nothing
                End If
                If Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                End If

            End If
        End If
        _disposed = True
    End Sub

    Overloads Sub Dispose() Implements IDisposable.Dispose
        _Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''Helpers
    Public Sub _OpenConnection()
        ' Opens only the connection for this instance's letter and returns at once when it is
        ' already Open. Any other state leads to Open(), and a failure there lands in the prompt.
        ' If the letter's connection was never created, the call throws NullReferenceException and
        ' the general catch turns it into the prompt.
        Do
            Try
                If _sTipBaze = "P" Or _sTipBaze = "" Or _sTipBaze = "M" Then
                    'Ce je Master ali izbran je tip P potem je nasa baza
                    If AppVars._objConnBazaSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnBazaSQL.Open()
                ElseIf _sTipBaze = "D" Then
                    If AppVars._objConnDicSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnDicSQL.Open()
                ElseIf _sTipBaze = "I" Then
                    If AppVars._objConnIzpisiSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnIzpisiSQL.Open()
                ElseIf _sTipBaze = "C" Then
                    If AppVars._objConnCiljSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnCiljSQL.Open()
                ElseIf _sTipBaze = "O" Then
                    If AppVars._objConnOblakSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnOblakSQL.Open()
                ElseIf _sTipBaze = "N" Then
                    If AppVars._objConnNadgradiSQL.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnNadgradiSQL.Open()
                ElseIf _sTipBaze = "A" Then
                    If AppVars._objConnBaza.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnBaza.Open()
                ElseIf _sTipBaze = "E" Or _sTipBaze = "B" Then
                    If AppVars._objConnBaza.State = ConnectionState.Open Then Exit Sub
                    AppVars._objConnBaza.Open()
                End If
            Catch exSql As System.Data.SqlClient.SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _OpenConnection (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch exOleDb As System.Data.OleDb.OleDbException
                ' For "B" an OleDb failure first rebuilds the dBase connection, then asks like the
                ' other letters.
                If _sTipBaze = "B" Then
                    AppVars._objConnBaza.Dispose()
                    AppVars._objConnBaza = Nothing
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsDBF & ";" & "Extended Properties=dBase IV;User ID=;Password=;")
                End If
                If mDic._MojMsg("NAPAKA NA MREŽI: _OpenConnection (OleDb)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                ' The same rebuild for "B" on any other exception, with the old connection
                ' closed before it is disposed, followed by the prompt.
                If _sTipBaze = "B" Then
                    AppVars._objConnBaza.Close()
                    AppVars._objConnBaza.Dispose()
                    AppVars._objConnBaza = Nothing
                    AppVars._objConnBaza = New OleDbConnection("Provider=" & IIf(IntPtr.Size = 8, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0") & ";" & "Data Source=" & AppVars._gsDBF & ";" & "Extended Properties=dBase IV;User ID=;Password=;")
                End If
                If mDic._MojMsg("NAPAKA NA MREŽI: _OpenConnection", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>True for text that starts, after any leading white space, with SELECT, INSERT, UPDATE or DELETE and a space, tab or line break.</summary>
    Friend Shared Function _JeStavekSQL(ByVal _sSQL As String) As Boolean
        ' Example: "  select * from t" trims to "select * from t", whose first seven characters
        ' upper-case to "SELECT ". Its length is 7 and character 6 is a space, so the result is
        ' True. "exec p" gives "EXEC P", only 6 long, so False. "SELECTED" gives "SELECTE", whose
        ' last character is not white space, so False. A Nothing argument throws.
        Dim _sZacetek As String = Left(_sSQL.TrimStart(), 7).ToUpper
        Return _sZacetek.Length = 7 AndAlso (" " & vbCr & vbLf & vbTab).Contains(_sZacetek(6)) AndAlso
            (_sZacetek.StartsWith("SELECT") Or _sZacetek.StartsWith("INSERT") Or _sZacetek.StartsWith("UPDATE") Or _sZacetek.StartsWith("DELETE"))
    End Function

    ''' <summary>
    ''' Builds a command on this instance's connection only when none exists. "" shares the "P"
    ''' branch. For "A", "B" and "E" the OleDb command is built on every
    ''' call.
    ''' </summary>
    Public Sub _InitializeCommand()
        ' <<_gsLetoGK>> in the SQL stands for the working year's last two digits (KONTO<<_gsLetoGK>>).
        _sSQL = Replace(_sSQL, "<<_gsLetoGK>>", Microsoft.VisualBasic.Right(AppVars._gsLetoGK, 2))
        ' Only _cobjComm is tested. When it exists, only CommandText changes, and its parameters,
        ' CommandType and timeout stay as they were from the earlier build.
        If _cobjComm Is Nothing Then
            Do
                Try

                    If _sTipBaze = "P" Or _sTipBaze = "" Or _sTipBaze = "M" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnBazaSQL)
                    ElseIf _sTipBaze = "D" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnDicSQL)
                    ElseIf _sTipBaze = "I" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnIzpisiSQL)
                    ElseIf _sTipBaze = "C" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnCiljSQL)
                    ElseIf _sTipBaze = "O" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnOblakSQL)
                    ElseIf _sTipBaze = "N" Then
                        _cobjComm = New SqlCommand(_sSQL, AppVars._objConnNadgradiSQL)
                    ElseIf _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                        ' The OleDb command is built afresh here each time because _cobjComm stays
                        ' Nothing for these letters. It receives neither a timeout nor the
                        ' existing OleDb command's settings.
                        _cobjCommOleDB = New OleDbCommand(_sSQL, AppVars._objConnBaza)
                    End If

                    ' A statement that does not start, after any leading white space, with one of
                    ' these four words followed by a space, tab or line break is taken as a stored
                    ' procedure name ("exec p", "WITH ..."). Methods that need plain text set
                    ' CommandType again after this call.
                    If Not _JeStavekSQL(_sSQL) Then
                        'Ce vsebuje SELECT ali INSERT ali UPDATE ali DELETE
                        'je potrebno najprej napisat "exec stroredprocedure"
                        If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                            _cobjCommOleDB.CommandType = CommandType.StoredProcedure
                        Else
                            ' The SQL branches get _nTimeOut whether the text is a statement or a
                            ' procedure name.
                            _cobjComm.CommandTimeout = _nTimeOut
                            _cobjComm.CommandType = CommandType.StoredProcedure
                        End If
                    ElseIf Not _cobjComm Is Nothing Then
                        _cobjComm.CommandTimeout = _nTimeOut
                    End If
                Catch ex As System.Data.SqlClient.SqlException
                    If mDic._MojMsg("NAPAKA NA MREŽI: _InitializeCommand (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                Catch ex As Exception
                    If mDic._MojMsg("NAPAKA NA MREŽI: _InitializeCommand", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                End Try
                Exit Do
            Loop
        Else
            ' CommandType is not re-evaluated on this path. A command first built for a procedure
            ' name keeps StoredProcedure even when the new text is a SELECT, unless the calling
            ' method sets Text itself.
            _cobjComm.CommandText = _sSQL
        End If

    End Sub
    ''' <summary>
    ''' Builds a new adapter on each call and only links it to the current command. If the command
    ''' is Nothing, the later Fill is what fails.
    ''' </summary>
    Public Sub _InitializeDataAdapter()
        Do
            Try
                If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                    _objDataAdapOleDB = New OleDbDataAdapter
                    _objDataAdapOleDB.SelectCommand = _cobjCommOleDB

                Else
                    _objDataAdap = New SqlDataAdapter
                    _objDataAdap.SelectCommand = _cobjComm

                End If
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _InitializeDataAdapter (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _InitializeDataAdapter", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop

    End Sub

    ''' <summary>
    ''' Drops any existing command first, so _InitializeCommand builds a new one from _sSQL and
    ''' earlier parameters are lost. The order is open, command, adapter, Fill. Fill adds the result
    ''' to oDataSet under TableName, merging into that table when it already exists.
    ''' </summary>
    Public Sub _FillDataSet(ByRef oDataSet As DataSet, ByVal TableName As String)
        Do
            Try
                Try
                    If Not _cobjComm Is Nothing Then
                        _cobjComm.Dispose()
                        _cobjComm = Nothing
                    End If

                    If Not _cobjCommOleDB Is Nothing Then
                        _cobjCommOleDB.Dispose()
                        _cobjCommOleDB = Nothing
                    End If

                    ' The connection is opened before the adapter fills. Because Fill finds it
                    ' already open, it leaves the shared connection open afterwards.
                    _OpenConnection()
                    _InitializeCommand()
                    _InitializeDataAdapter()

                    If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                        _objDataAdapOleDB.Fill(oDataSet, TableName)
                    Else
                        _objDataAdap.Fill(oDataSet, TableName)
                    End If

                Catch ex As SqlException
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataSet (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                Catch ex As Exception
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataSet", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                End Try
            Finally
                ' Finally also runs when a Catch leaves through Continue Do or Throw, so each
                ' retry starts with no command or adapter and rebuilds both from _sSQL.
                If Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                    _objDataAdap.Dispose()
                    _objDataAdap = Nothing
                End If
                If Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                    _objDataAdapOleDB.Dispose()
                    _objDataAdapOleDB = Nothing
                End If


            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Fills _objDataTable from _sSQL on this instance's connection, as _FillDataSet does: any
    ''' earlier command (and its parameters) is dropped and a new one built from _sSQL.
    ''' </summary>
    Public Sub _FillDataTable(ByRef _objDataTable As DataTable)
        Do
            Try
                Try
                    If Not _cobjComm Is Nothing Then
                        _cobjComm.Dispose()
                        _cobjComm = Nothing
                    End If

                    If Not _cobjCommOleDB Is Nothing Then
                        _cobjCommOleDB.Dispose()
                        _cobjCommOleDB = Nothing
                    End If

                    _OpenConnection()
                    _InitializeCommand()
                    _InitializeDataAdapter()

                    If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                        _objDataAdapOleDB.Fill(_objDataTable)
                    Else
                        _objDataAdap.Fill(_objDataTable)
                    End If

                Catch ex As SqlException
                    ' The error is logged before the prompt, so it is recorded even when the user
                    ' then chooses Retry.
                    HLovilecNapak._HisLog(ex.Number.ToString & "-error number:" & ex.Message & "/" & ex.ToString(), False)
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataTable (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                Catch ex As Exception
                    HLovilecNapak._HisLog(ex.ToString, False)
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataTable", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                End Try
            Finally
                If Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                    _objDataAdap.Dispose()
                    _objDataAdap = Nothing
                End If
                If Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                    _objDataAdapOleDB.Dispose()
                    _objDataAdapOleDB = Nothing
                End If
            End Try
            Exit Do
        Loop
    End Sub

    'Metoda, ki polni podani DataTable
    Public Sub _FillDataTableParm(ByRef _objDataTable As DataTable)
        ' Uses the command the caller prepared, with its parameters, and never calls
        ' _InitializeCommand. _cobjComm, or _cobjCommOleDB for the OleDb letters, must already
        ' exist, otherwise Fill fails and the prompt appears.
        Dim bRetry As Boolean
        Do
            bRetry = False
            Try
                Try
                    _OpenConnection()
                    ' The adapter is created fresh around the existing command, which keeps the
                    ' CommandType that _InitializeCommand gave it.
                    _InitializeDataAdapter()
                    If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                        _objDataAdapOleDB.Fill(_objDataTable)
                    Else
                        _objDataAdap.Fill(_objDataTable)
                    End If
                Catch ex As SqlException
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataTableParm (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        bRetry = True
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                Catch ex As Exception
                    If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataTableParm", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        bRetry = True
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                    End If
                End Try
            Finally
                ' bRetry keeps the command and its parameters alive across a Retry. After success
                ' or Cancel they are disposed, so running the same parameters again needs a new
                ' _InitializeCommand and _AddParameter round.
                If Not bRetry AndAlso Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                    If Not _objDataAdap Is Nothing Then _objDataAdap.Dispose()
                    _objDataAdap = Nothing
                End If
                If Not bRetry AndAlso Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                    If Not _objDataAdapOleDB Is Nothing Then _objDataAdapOleDB.Dispose()
                    _objDataAdapOleDB = Nothing
                End If

            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Builds a new command from _sSQL, executes it and leaves the reader in _objDataReader or
    ''' _objDataReaderOleDB for the caller to read and close. Unless the connection allows multiple
    ''' active result sets, the shared SQL connection cannot run another reader while this one is
    ''' open.
    ''' </summary>
    Public Sub _FillDataReader()
        Do
            Try
                Try
                    If Not _cobjComm Is Nothing Then
                        _cobjComm.Dispose()
                        _cobjComm = Nothing
                    End If

                    If Not _cobjCommOleDB Is Nothing Then
                        _cobjCommOleDB.Dispose()
                        _cobjCommOleDB = Nothing
                    End If

                    _OpenConnection()
                    _InitializeCommand()

                    If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                        _objDataReaderOleDB = _cobjCommOleDB.ExecuteReader()

                    Else
                        _objDataReader = _cobjComm.ExecuteReader()

                    End If
                Catch ex As System.Data.SqlClient.SqlException
                    ' SQL error numbers 1231, 10054, 64 and 53 each get their own prompt text,
                    ' translated through Prevodi._Prevedi. Any other number is logged first and
                    ' then prompted for.
                    If ex.Number = 1231 Then
                        If mDic._MojMsg(Prevodi._Prevedi("NAPAKA: _FillDataReader (SQL): Ni povezave s serverjem, poskušam znova?"), "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                            Continue Do
                        Else
                            Throw New System.Exception("NAPAKA na povezavi s serverjem!")
                        End If
                    ElseIf ex.Number = 10054 Then
                        If mDic._MojMsg(Prevodi._Prevedi("NAPAKA: _FillDataReader (SQL)"), "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                            Continue Do
                        Else
                            Throw New System.Exception("NAPAKA _FillDataReader (SQL)!")
                        End If
                    ElseIf ex.Number = 64 Then
                        If mDic._MojMsg(Prevodi._Prevedi("NAPAKA: _FillDataReader (SQL)"), "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                            Continue Do
                        Else
                            Throw New System.Exception("NAPAKA _FillDataReader (SQL)!")
                        End If
                    ElseIf ex.Number = 53 Then
                        If mDic._MojMsg(Prevodi._Prevedi("NAPAKA: _FillDataReader (SQL): Ni povezave s odaljenim serverjem poskušam znova?"), "NAPAKA!", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                            Continue Do
                        Else
                            Throw New System.Exception("NAPAKA _FillDataReader (SQL)!")
                        End If
                    Else
                        HLovilecNapak._HisLog(ex.Number.ToString & "-error number:" & ex.Message & "/" & ex.ToString(), False)
                        If mDic._MojMsg("NAPAKA: _FillDataReader (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                            Continue Do
                        Else
                            Throw New System.Exception("NAPAKA _FillDataReader (SQL)!")
                        End If
                    End If
                Catch ex As Exception
                    HLovilecNapak._HisLog(ex.ToString, False)

                    If mDic._MojMsg(Prevodi._Prevedi("NAPAKA: _FillDataReader"), "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                        Continue Do
                    Else
                        Throw New System.Exception("NAPAKA _FillDataReader (SQL)!")
                    End If
                End Try
            Finally
                ' The command is disposed after every pass, while the reader it produced stays in
                ' its field.
                If Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                End If
                If Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''Preveri se je odprt Datareader
    'JE ODPRT Datareader vrne vrednost obratno
    Public Function _JePoljeDR(ByVal _sPolje As String) As Boolean

        Dim bPolje As Boolean = True

        Try
            Dim Aa As String = _objDataReader(_sPolje).ToString

        Catch ex As System.Data.SqlClient.SqlException
            bPolje = False
        Catch ex As Exception
            bPolje = False
        End Try

        Return bPolje

    End Function

    'Preveri, ali obstaja TABELA v ZBIRKI!
    Public Function _JeTabela(ByVal _sTabela As String, ByVal _sTip As String) As Boolean
        ' _sTip picks the query, but the query runs through _Izvedi_Sql on this instance's own
        ' letter and connection, and it overwrites _sSQL. Letters outside "P", "N", "O", "D", "I"
        ' and "A" leave "0" and return False.
        Dim objDataTable As DataTable = Nothing
        Dim _sNumObj As String = "0"
        Do
            Try
                objDataTable = Nothing
                _OpenConnection()
                If _sTip = "P" Or _sTip = "N" Or _sTip = "O" Then
                    ' Single quotes are doubled, so O'Neil becomes 'O''Neil'. sysobjects counts
                    ' objects of any type, so a view or procedure with that name also gives True.
                    ' The Integer count becomes a String such as "2" when it is assigned.
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "D" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "I" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "A" Then
                    ' For Access, the table counts as present when the schema lists at least one
                    ' column for that table name.
                    objDataTable = AppVars._objConnBaza.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, _sTabela})
                    If objDataTable.Rows.Count <> 0 Then
                        _sNumObj = 1
                    Else
                        _sNumObj = 0
                    End If
                End If
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeTabela (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeTabela", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
        ' Any count other than "0" means present, for example "1" or "2".
        If _sNumObj <> "0" Then
            Return True
        Else
            Return False
        End If
    End Function

    'Preveri, ali obstaja QUERY v ZBIRKI!
    Public Function _JeQuery(ByVal _sQuery As String, ByVal _sTip As String) As Boolean
        ' Only "P", "D" and "I" run the sysobjects count here, by name and of any object type.
        ' Every other letter returns False.
        Dim objDataTable As DataTable = Nothing
        Dim _sNumObj As String = "0"
        Do
            Try
                objDataTable = Nothing
                _OpenConnection()
                If _sTip = "P" Or _sTip = "D" Or _sTip = "I" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE name ='" & Replace(_sQuery, "'", "''") & "'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "D" Then
                    objDataTable = AppVars._objConnDic.GetSchema("IXDERO")
                    If objDataTable.Rows.Count = 0 Then
                        objDataTable = AppVars._objConnDic.GetSchema("IXDERO")
                    End If
                ElseIf _sTip = "I" Then
                    objDataTable = AppVars._objConnIzpisi.GetSchema("IXDERO")
                    If objDataTable.Rows.Count = 0 Then
                        objDataTable = AppVars._objConnIzpisi.GetSchema("IXDERO")
                    End If
                End If
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeQuery (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeQuery", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop

        If _sNumObj <> "0" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The view name is appended as given, without quoting. _ExecuteStoredProcedure prompts by
    ''' itself; if the user cancels there, the exception it throws lands in this loop and a second
    ''' prompt offers another round.
    ''' </summary>
    Public Sub _BrisiQuery(ByVal _sQuery As String)
        _sSQL = "drop view " & _sQuery
        Do
            Try
                _ExecuteStoredProcedure()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _BrisiQuery (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _BrisiQuery", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Example: _sIme "V1" and _sSqlStavek "SELECT 1" give "create  view  V1 as  SELECT 1  ".
    ''' _InitializeCommand would mark that text as a procedure, but _ExecuteStoredProcedure sets
    ''' CommandType back to Text before running it.
    ''' </summary>
    Public Sub _KreirajQuery(ByVal _sIme As String, ByVal _sSqlStavek As String)
        Do
            Try
                _sSQL = "create  view  " & _sIme & " as  " & _sSqlStavek & "  "
                _ExecuteStoredProcedure()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _KreirajQuery (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _KreirajQuery", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Runs "drop table" on this instance's own letter through _ExecuteStoredProcedure, with the
    ''' same double prompt as _BrisiQuery.
    ''' </summary>
    Public Sub _BrisiTabelo(ByVal _sTabela As String, ByVal _sTip As String)
        Do
            Try
                _sSQL = "drop table " & _sTabela
                _ExecuteStoredProcedure()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _BrisiTabelo (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _BrisiTabelo", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' _ExecuteTransaction begins a transaction only while this field is Nothing. After committing
    ''' or rolling back through it, the caller has to set it back to Nothing before a new
    ''' transaction can start.
    ''' </summary>
    Public _cobjTrans As SqlTransaction

    ''' <summary>
    ''' Runs _sSQL inside a transaction kept in _cobjTrans across calls. The first call begins it on
    ''' the connection of this instance's command, and later calls join it. The caller commits
    ''' or rolls back through _cobjTrans. Failures are logged and thrown with no prompt.
    ''' </summary>
    Public Function _ExecuteTransaction() As Integer

        Dim intRet As Integer
        Try
            _OpenConnection()
            ' A command that is missing gets built with CommandType Text. An existing command is
            ' reused as it is, including its CommandType.
            If _cobjComm Is Nothing Then
                _InitializeCommand()
                _cobjComm.CommandType = CommandType.Text
            End If
            ' The transaction is attached only when it is first begun. If another method disposed
            ' _cobjComm between calls, the rebuilt command does not get _cobjTrans again, and
            ' SqlClient refuses to run a command on a connection with a pending transaction unless
            ' the command is enlisted in it.
            If _cobjTrans Is Nothing Then
                _cobjTrans = _cobjComm.Connection.BeginTransaction
                _cobjComm.Transaction = _cobjTrans
            End If
            _cobjComm.CommandText = _sSQL

            intRet = _cobjComm.ExecuteNonQuery()

        Catch ex As SqlException

            HLovilecNapak._HisLog(ex.ToString, False)
            ' Logs, then throws a new Exception carrying the original message and the original
            ' inner exception, not the original exception itself. There is no prompt, and the
            ' transaction is left for the caller.
            Throw New Exception(ex.Message, ex.InnerException)

        Catch ex As Exception

            HLovilecNapak._HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)

        Finally

        End Try

        ' The number of rows affected as ExecuteNonQuery reports it, which is -1 for statements
        ' that return no count.
        Return intRet

    End Function

    'Transakcija preko niza
    Public Function _ExecuteSqlTransaction(ByRef _objArrSQL() As String, Optional ByVal _sSqlSkupaj As String = "") As Boolean

        ' For the SQL letters, joins the non-empty array entries with ";" into one batch and runs
        ' it once inside a ReadCommitted transaction. It returns True after commit and False after
        ' rollback; the error is logged, not thrown. A non-empty _sSqlSkupaj replaces the array as
        ' the batch.
        Dim oTrans As SqlTransaction

        Dim _sSqlNiz As String
        Dim nIndex As Long
        Dim nRes As Integer
        Dim bExe As Boolean = False

        Dim _Sb As StringBuilder
        _OpenConnection()
        ' Any earlier command is dropped, so this method always starts from a new command on the
        ' letter's connection.
        If Not _cobjComm Is Nothing Then
            _cobjComm.Dispose()
            _cobjComm = Nothing
        End If
        If Not _cobjCommOleDB Is Nothing Then
            _cobjCommOleDB.Dispose()
            _cobjCommOleDB = Nothing
        End If
        If _sTipBaze = "P" Or _sTipBaze = "" Or _sTipBaze = "M" Then
            ' The SQL command starts without text; the joined batch is put into CommandText just
            ' before it runs.
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnBazaSQL)
        ElseIf _sTipBaze = "D" Then
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnDicSQL)
        ElseIf _sTipBaze = "I" Then
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnIzpisiSQL)
        ElseIf _sTipBaze = "C" Then
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnCiljSQL)
        ElseIf _sTipBaze = "O" Then
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnOblakSQL)
        ElseIf _sTipBaze = "N" Then
            _cobjComm = New SqlCommand(_sSqlNiz, AppVars._objConnNadgradiSQL)
        ElseIf _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
            _cobjCommOleDB = New OleDbCommand(_sSqlSkupaj, AppVars._objConnBaza)
        End If

        ' The OleDb letters run without a transaction. When _sSqlSkupaj is given it is split at
        ' every ";" into the caller's array, which is overwritten because it is passed ByRef, and
        ' each non-empty entry runs in order. Any failure here goes straight to the caller.
        If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
            If _sSqlSkupaj <> "" Then _objArrSQL = Split(_sSqlSkupaj, ";")
            _cobjCommOleDB.CommandType = CommandType.Text
            For nIndex = 0 To UBound(_objArrSQL)
                If Not _objArrSQL(nIndex) Is Nothing Then
                    If _objArrSQL(nIndex).ToString <> "" Then
                        _cobjCommOleDB.CommandText = _objArrSQL(nIndex)
                        nRes = _cobjCommOleDB.ExecuteNonQuery()
                    End If
                End If

            Next
            bExe = True
        Else
            ' "C", "O", "N", "D" and "I" begin on their own connection; every other letter begins
            ' on the main SQL connection.
            If _sTipBaze = "C" Then
                oTrans = AppVars._objConnCiljSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "O" Then
                oTrans = AppVars._objConnOblakSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "N" Then
                oTrans = AppVars._objConnNadgradiSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "D" Then
                oTrans = AppVars._objConnDicSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            ElseIf _sTipBaze = "I" Then
                oTrans = AppVars._objConnIzpisiSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            Else
                oTrans = AppVars._objConnBazaSQL.BeginTransaction(IsolationLevel.ReadCommitted)
            End If

            ' The command and the transaction come from the same letter mapping, so both sit on
            ' one connection, which SqlClient requires.
            _cobjComm.Transaction = oTrans
            bExe = True
            Try

                If _sSqlSkupaj <> "" Then
                    _sSqlNiz = _sSqlSkupaj
                Else
                    _Sb = New StringBuilder()
                    ' Example: {"INSERT a", "", Nothing, "UPDATE b"} becomes "INSERT a;UPDATE b".
                    ' Nothing and empty entries are skipped, and ";" goes only between kept
                    ' entries.
                    For nIndex = 0 To UBound(_objArrSQL)
                        If Not _objArrSQL(nIndex) Is Nothing Then
                            If _objArrSQL(nIndex).ToString <> "" Then
                                If _Sb.ToString <> "" Then
                                    _Sb.Append(";")
                                End If
                                _Sb.Append(_objArrSQL(nIndex).ToString)
                            End If
                        End If
                    Next
                    _sSqlNiz = _Sb.ToString
                    _Sb = Nothing
                End If
                If _sSqlNiz <> "" Then
                    _cobjComm.CommandTimeout = _nTimeOut
                    _cobjComm.CommandText = _sSqlNiz
                    _cobjComm.ExecuteNonQuery()
                End If
                ' Commit also runs when the batch is empty, which ends an empty transaction.
                oTrans.Commit()
            Catch exSql As Exception
                Try
                    bExe = False
                    oTrans.Rollback()


                    HLovilecNapak._HisLog("Napaka pri izvajanju paketa!" & vbLf & vbCr & exSql.Message & "/" & exSql.ToString(), False)
                Catch exRol As Exception
                    ' A failed rollback is only written to the console, and only while the
                    ' transaction still has a connection; the method still returns False.
                    If Not (oTrans.Connection Is Nothing) Then
                        System.Console.WriteLine("An exception of type " & exRol.GetType().ToString() & _
                            " was encountered while attempting to roll back the transaction.")

                    End If
                End Try

            Finally
                oTrans = Nothing
            End Try

        End If

        ' For the OleDb letters this is True once every statement has run; a failure there is
        ' thrown before this point.
        Return bExe

    End Function

    ''' <summary>
    ''' Runs _sSQL as a plain text command with ExecuteNonQuery and returns the affected row count,
    ''' or 0 when nothing ran. Any earlier command, parameters and readers of this instance are
    ''' dropped first.
    ''' </summary>
    Public Function _ExecuteStoredProcedure() As Long
        Dim _lRetour As Long
        Do
            'initialize variables with default values so we can just return 0 (i.e. a close....)
            _lRetour = 0
            Try
                If Not _cobjComm Is Nothing Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                End If
                If Not _objDataReader Is Nothing Then
                    _objDataReader.Dispose()
                    _objDataReader = Nothing
                End If

                If Not _cobjCommOleDB Is Nothing Then
                    _cobjCommOleDB.Dispose()
                    _cobjCommOleDB = Nothing
                End If

                If Not _objDataReaderOleDB Is Nothing Then
                    _objDataReaderOleDB.Dispose()
                    _objDataReaderOleDB = Nothing
                End If

                ' These two shared connections are closed whatever this instance's letter is. That
                ' ends open readers, and pending transactions on them are rolled back, for every
                ' other instance using them. Only this letter's connection is reopened below.
                If Not AppVars._objConnBazaSQL Is Nothing Then
                    AppVars._objConnBazaSQL.Close()
                End If
                If Not AppVars._objConnBaza Is Nothing Then
                    AppVars._objConnBaza.Close()
                End If


                ' _InitializeCommand may mark the text as a procedure and set a timeout; both are
                ' overridden below.
                _OpenConnection()
                _InitializeCommand()

                ' OleDb commands still get no timeout; the SQL path sets _nTimeOut again.
                If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                    _cobjCommOleDB.CommandType = CommandType.Text
                    _lRetour = _cobjCommOleDB.ExecuteNonQuery()
                Else
                    _cobjComm.CommandTimeout = _nTimeOut 'Poveca timeout zaradi dolgih querijev
                    _cobjComm.CommandType = CommandType.Text
                    _lRetour = _cobjComm.ExecuteNonQuery()
                End If

            Catch ex As SqlException

                If _sTipBaze = "B" Then
                    HLovilecNapak._HisLog(ex.Number.ToString & "-error number:" & ex.Message & "/" & ex.ToString(), True)
                Else
                    HLovilecNapak._HisLog(ex.Number.ToString & "-error number:" & ex.Message & "/" & ex.ToString(), True)
                End If

                ' The prompt shows the failing command text and the server's message.
                If mDic._MojMsg("NAPAKA NA MREŽI: _ExecuteStoredProcedure (SQL)" & vbCr & _cobjComm.CommandText & vbCr & ex.Message, "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                'Izlusci Error SQL-a
                HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString(), True)
                If mDic._MojMsg("NAPAKA NA MREŽI: _ExecuteStoredProcedure", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Finally
            End Try
            Exit Do
        Loop
        Return _lRetour
    End Function

    'Polni parametre in izvede EXECUTE
    Public Function _ExecuteStoredProcedurePARM() As Long
        ' Executes the command the caller prepared with _InitializeCommand and _AddParameter, and
        ' returns the affected row count. The command is not disposed, so its parameters remain
        ' for a later call.
        Dim _lRetour As Long

        Do

            'initialize variables with default values so we can just return 0 (i.e. a close....)
            _lRetour = 0

            Try
                _OpenConnection()
                _InitializeDataAdapter()

                If _sTipBaze = "A" Or _sTipBaze = "B" Or _sTipBaze = "E" Then
                    _cobjCommOleDB.CommandType = CommandType.Text
                    _lRetour = _cobjCommOleDB.ExecuteNonQuery()
                Else
                    ' On SQL the command runs as a stored procedure regardless of what
                    ' _InitializeCommand decided, so _sSQL must be a procedure name. OleDb runs as
                    ' text.
                    _cobjComm.CommandType = CommandType.StoredProcedure
                    _lRetour = _cobjComm.ExecuteNonQuery()
                End If

            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _ExecuteStoredProcedurePARM (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _ExecuteStoredProcedurePARM", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Finally

            End Try
            Exit Do
        Loop
        Return _lRetour
    End Function

    'gets the dataobject of the type
    Public Function _Izvedi_Sql() As Object

        ' Returns the first column of the first row from ExecuteScalar. The result is Nothing when
        ' there are no rows and DBNull when that value is NULL.
        Dim _objRetour As Object

        Do
            Try
                _OpenConnection()
                _InitializeCommand()

                _cobjComm.CommandType = CommandType.Text

                ' Works only with the SQL letters: for "A", "B" and "E" _cobjComm stays Nothing,
                ' so each attempt fails into the prompt. The command is kept, so the next
                ' _InitializeCommand reuses it and changes only its text.
                _objRetour = _cobjComm.ExecuteScalar()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _Izvedi_Sql (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _Izvedi_Sql", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Finally
            End Try
            Exit Do
        Loop
        Return _objRetour
    End Function


    ''Adds a parameter with the builtin types (if known)
    Public Sub _AddParameter(ByVal _sName As String, ByVal _sTipPolja As String, ByVal _nSize As Integer, ByVal _objValue As Object)
        ' Adds a parameter to _cobjComm, which must already exist from _InitializeCommand. The
        ' type name goes through VrniSQLDBTip.
        Do
            Try
                ' -1 means no size is given, as with ("@id", "BIGINT", -1, 5). Any other value
                ' becomes the parameter size, for example 50 for a VARCHAR.
                If _nSize = -1 Then
                    _cobjComm.Parameters.Add(_sName, VrniSQLDBTip(_sTipPolja)).Value = _objValue
                Else
                    _cobjComm.Parameters.Add(_sName, VrniSQLDBTip(_sTipPolja), _nSize).Value = _objValue
                End If
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _AddParameter (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _AddParameter", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Maps VARCHAR, DOUBLE and DECIMAL to OleDb types without regard to case.
    ''' </summary>
    Private Function VrniOleDBTip(ByVal _sImeTipa As String) As OleDbType
        Select Case _sImeTipa.ToUpper
            Case "VARCHAR"
                Return OleDbType.VarChar
            Case "DOUBLE"
                Return OleDbType.Double
            Case "DECIMAL"
                Return OleDbType.Decimal
            Case Else
                ''Gets into the case where the name is unknown so we have to give it
        End Select
    End Function

    ''' <summary>
    ''' Names are upper-cased first, so "varchar" matches. LOGICAL maps to Bit, DOUBLE to Float and
    ''' SMALLDATE to SmallDateTime.
    ''' </summary>
    Private Function VrniSQLDBTip(ByVal _sImeTipa As String) As SqlDbType
        Select Case _sImeTipa.ToUpper
            Case "VARCHAR"
                Return SqlDbType.VarChar
            Case "NVARCHAR"
                Return SqlDbType.NVarChar
            Case "BIGINT"
                Return SqlDbType.BigInt
            Case "VARBINARY"
                Return SqlDbType.VarBinary
            Case "SMALLDATE"
                Return SqlDbType.SmallDateTime
            Case "DATETIME"
                Return SqlDbType.DateTime
            Case "LOGICAL"
                Return SqlDbType.Bit
            Case "DOUBLE"
                Return SqlDbType.Float
            Case "DECIMAL"
                Return SqlDbType.Decimal
            Case "IMAGE"
                Return SqlDbType.Image
            Case Else
                ''Gets into the case where the name is unknown so we have to give it
        End Select
    End Function

    'Metoda filla Reader, ki ostane ODPRT  PAZI zapreti SPREMENLJIVKO
    Public Sub _FillDataReaderAdd()
        ' Builds the command first and opens the connection second, then leaves the reader open in
        ' _objDataReader for the caller. This method is SQL only, because it uses _cobjComm.
        Do
            Try

                _InitializeCommand()
                _OpenConnection()
                _objDataReader = _cobjComm.ExecuteReader()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataReaderAdd (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataReaderAdd", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Finally
                ' Runs after every pass, so a retry builds a new command from _sSQL and any
                ' parameters added beforehand are gone.
                _cobjComm.Dispose()
                _cobjComm = Nothing

            End Try
            Exit Do

        Loop

    End Sub

    'Metoda fila Reader, ki ostane ODPRT
    Public Sub _FillDataReaderParam()
        ' Executes the caller's prepared _cobjComm with its parameters and leaves the reader open
        ' in _objDataReader.
        Dim bRetry As Boolean
        Do
            bRetry = False
            Try
                _OpenConnection()
                _objDataReader = _cobjComm.ExecuteReader()

            Catch ex As SqlException
                If mDic._MojMsg(ex.Number.ToString & "-error number:" & ex.Message & "/" & ex.ToString() & " NAPAKA NA MREŽI: _FillDataReaderParam (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    bRetry = True
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception

                If mDic._MojMsg("NAPAKA NA MREŽI: _FillDataReaderParam", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    bRetry = True
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If

            Finally
                ' The command survives a Retry so its parameters can be used again; otherwise it
                ' is disposed while the reader stays open.
                If Not bRetry Then
                    _cobjComm.Dispose()
                    _cobjComm = Nothing
                End If

            End Try
            Exit Do
        Loop

    End Sub

    'Ce ze ima vrstice jih osvezi, PAZI zapreti SPREMENLJIVKO po klicu
    Public Sub _OsveziDataTable(ByRef _objDataTable As DataTable, ByVal _sKey As String)
        ' Merges the query result into _objDataTable by the column named _sKey, then leaves
        ' _objDataReader open. Reader columns are copied by position, so the first FieldCount
        ' columns of the table must be in the reader's order.
        Do
            Try
                _InitializeCommand()
                _OpenConnection()
                ' Closing the old reader first lets the shared connection run the new one.
                If Not _objDataReader Is Nothing Then _objDataReader.Close()
                _objDataReader = _cobjComm.ExecuteReader()

                If _objDataReader.HasRows Then
                    Dim drRows() As DataRow
                    Dim drNew As DataRow
                    Dim nCol As Integer
                    Do While _objDataReader.Read()
                        ' Example: key ID with value 7 gives the filter ID='7'. A DBNull key
                        ' becomes '', and quotes in the value are doubled. Only the first match is
                        ' updated.
                        drRows = _objDataTable.Select(_sKey & "='" & Replace(CStr(_objDataReader(_sKey) & ""), "'", "''") & "'")

                        If drRows.Length > 0 Then
                            drNew = drRows(0)
                        Else
                            drNew = _objDataTable.NewRow
                        End If
                        For nCol = 0 To _objDataReader.FieldCount - 1
                            ' Cells are compared as strings, so a value whose text is unchanged is
                            ' not written and the row is left as it was.
                            If drNew(nCol).ToString <> _objDataReader.GetValue(nCol).ToString Then
                                drNew(nCol) = _objDataReader.GetValue(nCol)
                            End If
                        Next
                        ' A new row is added only after all its cells are filled.
                        If drRows.Length = 0 Then
                            _objDataTable.Rows.Add(drNew)
                        End If

                    Loop

                End If
                ' Marks every row in the table as Unchanged, including edits the caller made
                ' before this call.
                _objDataTable.AcceptChanges()
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _OsveziDataTable (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _OsveziDataTable", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Finally
                _cobjComm.Dispose()
                _cobjComm = Nothing
            End Try
            Exit Do
        Loop
    End Sub

    'Preveri, ali obstaja SINONIM V ZBIRKI!
    Public Function _JeSinonim(ByVal _sTabela As String, ByVal _sTip As String) As Boolean
        ' Works like _JeTabela, but for SQL it counts only objects of type 'SN'. The "A" branch
        ' counts table columns exactly as _JeTabela does.
        Dim objDataTable As DataTable = Nothing
        Dim _sNumObj As String = "0"
        Do
            Try
                objDataTable = Nothing
                _OpenConnection()
                ' _sTip picks the text, but it runs on this instance's own letter through
                ' _Izvedi_Sql and overwrites _sSQL.
                If _sTip = "P" Or _sTip = "N" Or _sTip = "O" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "' and [type]='SN'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "D" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "' " & " and [type]='SN'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "I" Then
                    _sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & Replace(_sTabela, "'", "''") & "' " & " and [type]='SN'"
                    _sNumObj = _Izvedi_Sql()
                ElseIf _sTip = "A" Then
                    objDataTable = AppVars._objConnBaza.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, _sTabela})
                    If objDataTable.Rows.Count <> 0 Then
                        _sNumObj = 1
                    Else
                        _sNumObj = 0
                    End If
                End If
            Catch ex As SqlException
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeTabela (SQL)", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            Catch ex As Exception
                If mDic._MojMsg("NAPAKA NA MREŽI: _JeTabela", "NAPAKA", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    Continue Do
                Else
                    Throw New System.Exception("NAPAKA NA MREŽI (VB)!")
                End If
            End Try
            Exit Do
        Loop
        If _sNumObj <> "0" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
