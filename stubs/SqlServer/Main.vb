' Stand-in for Microsoft SQL Server: a small TDS server on 127.0.0.1:1433 that takes what
' System.Data.SqlClient sends (login, SQL batches, RPC sp_executesql and procedure calls,
' transaction requests) and hands every statement to MariaDB through MySqlConnector, rewriting
' only the T-SQL that MariaDB can't take (Rewrite.vb), with SQL Server's catalogs (Catalogs.vb)
' and T-SQL procedures, functions and cursors (Engine.vb). `--load FILE [DB]` runs a T-SQL
' script (batches separated by GO lines) through the same translator.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Text.RegularExpressions
Imports MySqlConnector

Module Program
    Public ReadOnly Sock As String = If(Environment.GetEnvironmentVariable("STANDIN_SOCKET"), "/tmp/cynotia-mariadb/mysqld.sock")
    Public ReadOnly DataDir As String = If(Environment.GetEnvironmentVariable("STANDIN_DATA"), "/tmp/cynotia-mariadb")

    Function Connect(db As String) As MySqlConnection
        Dim c As New MySqlConnection("Server=" & Sock & ";Protocol=Unix;User ID=root;AllowUserVariables=True;" &
            "ConvertZeroDateTime=True;AllowLoadLocalInfile=False;Pooling=False;DefaultCommandTimeout=0;Database=" & db)
        c.Open()
        Using cmd As New MySqlCommand("SET sql_mode='MSSQL', NAMES utf8mb4 COLLATE utf8mb4_general_ci, collation_connection=utf8mb4_general_ci, @__fetch_status=-1; SET SESSION TRANSACTION ISOLATION LEVEL READ COMMITTED", c)
            cmd.ExecuteNonQuery()
        End Using
        Return c
    End Function

    Function Main(args As String()) As Integer
        Using c = Connect("")
            Dim cmd As New MySqlCommand("CREATE DATABASE IF NOT EXISTS master CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci; " &
                "CREATE TABLE IF NOT EXISTS master.standin_modules (db VARCHAR(64), name VARCHAR(128), kind VARCHAR(2), params LONGTEXT, body LONGTEXT, PRIMARY KEY (db, name))", c)
            cmd.ExecuteNonQuery()
        End Using
        If args.Length >= 2 AndAlso args(0) = "--rewrite" Then
            Console.WriteLine(New Engine(Nothing).Sql(Rw.Lex(args(1)))) : Return 0
        End If
        If args.Length >= 2 AndAlso args(0) = "--load" Then Return Load(args(1), If(args.Length > 2, args(2), "master"))
        Dim nPort As Integer = CInt(If(Environment.GetEnvironmentVariable("STANDIN_PORT"), "1433"))
        Dim l As New TcpListener(IPAddress.Loopback, nPort)
        l.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & nPort)
        Do
            Dim client = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run())
            t.IsBackground = True : t.Start()
        Loop
    End Function

    Function Load(file As String, db As String) As Integer
        Dim eng As New Engine(Nothing) With {.Conn = Connect(db), .DbName = db}
        Dim failed = 0
        For Each batch In Regex.Split(IO.File.ReadAllText(file), "^\s*GO\s*;?\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim() = "" Then Continue For
            Try
                eng.RunBatch(batch)
            Catch ex As Exception
                failed += 1
                Console.Error.WriteLine("error: " & ex.Message & vbLf & "in batch: " & Left(batch.Trim(), 300))
            End Try
        Next
        Return If(failed = 0, 0, 1)
    End Function
End Module

''' <summary>One client connection.</summary>
Public Class Session
    Private ReadOnly _c As TcpClient
    Private W As TdsWriter, R As TdsReader, Eng As Engine
    Private _tranId As Long = 0, _loginDb As String

    Sub New(c As TcpClient)
        _c = c
    End Sub

    Sub Run()
        Try
            Dim s = _c.GetStream()
            W = New TdsWriter(s) : R = New TdsReader(s)
            Dim p As Byte() = Nothing
            Do
                Dim t = R.ReadMessage(p)
                ' Only the database is switched back; SQL Server's connection reset also rolls
                ' back an open transaction, drops temporary tables and restores SET options.
                If R.Reset AndAlso Eng IsNot Nothing AndAlso Not Eng.DbName.Equals(_loginDb, StringComparison.OrdinalIgnoreCase) Then
                    Eng.Conn.ChangeDatabase(_loginDb) : Eng.DbName = _loginDb   ' a pooled connection comes back to its own database
                End If
                Select Case t
                    Case -1 : Exit Do
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(p) Then Exit Do
                    Case &H1 : Batch(p)
                    Case &H3 : Rpc(p)
                    Case &HE : Tm(p)
                    ' An attention is read only after the running batch has ended, as messages are
                    ' handled one at a time, so unlike SQL Server it cancels nothing and only gets
                    ' its DONE.
                    Case &H6 : W.Done(&HFD, &H20, 0, 0) : W.Flush()
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If Eng IsNot Nothing AndAlso Eng.Conn IsNot Nothing Then Eng.Conn.Dispose()
            _c.Close()
        End Try
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator
        Dim opts As Integer()() = {New Integer() {0, 6}, New Integer() {1, 1}, New Integer() {2, 1}, New Integer() {3, 4}, New Integer() {4, 1}}
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            W.U8(o(0)) : W.U8(off >> 8) : W.U8(off And &HFF) : W.U8(0) : W.U8(o(1)) : off += o(1)
        Next
        W.U8(&HFF)
        W.Bytes(New Byte() {10, 50, 6, &H40, 0, 0, 2, 0, 0, 0, 0, 0, 0})
        W.Flush()
    End Sub

    ''' <summary>
    ''' Login name and password are never read, so any login succeeds, where SQL Server fails a bad
    ''' one with error 18456.
    ''' </summary>
    Private Function Login(p As Byte()) As Boolean
        Dim pkt = BitConverter.ToInt32(p, 8)
        Dim dbOff = BitConverter.ToUInt16(p, 68), dbLen = BitConverter.ToUInt16(p, 70)
        Dim db = If(dbLen = 0, "master", Encoding.Unicode.GetString(p, dbOff, dbLen * 2))
        Eng = New Engine(W)
        Try
            Eng.Conn = Connect(db) : Eng.DbName = db : _loginDb = db
        Catch ex As Exception
            W.Error(4060, "Cannot open database """ & db & """ requested by the login. The login failed.", 11)
            W.Done(&HFD, 2, 0, 0) : W.Flush()
            Return False
        End Try
        W.EnvChange(1, db, "master")
        W.EnvChangeBytes(7, TdsWriter.Collation, New Byte() {})
        If pkt >= 512 AndAlso pkt <= 32767 Then W.EnvChange(4, pkt.ToString(), "4096")
        W.LoginAck(New Byte() {&H73, &HB, 0, 3})
        W.Done(&HFD, 0, 0, 0)
        W.Flush()
        If pkt >= 512 AndAlso pkt <= 32767 Then W.PacketSize = pkt
        Return True
    End Function

    Private Sub Batch(p As Byte())
        Dim rd As New PayloadReader(p, 0)
        rd.SkipAllHeaders()
        Dim sql = Encoding.Unicode.GetString(p, rd.Pos, p.Length - rd.Pos)
        Eng.DoneToken = &HFD : Eng.Vars.Clear()
        Try
            Eng.RunBatch(sql)
        Catch ex As Exception
            Eng.SendError(ex)
        End Try
        W.Done(&HFD, 0, 0, 0)
        W.Flush()
    End Sub

    Private Sub Rpc(p As Byte())
        Dim rd As New PayloadReader(p, 0)
        rd.SkipAllHeaders()
        Eng.DoneToken = &HFF : Eng.Vars.Clear()
        Do While Not rd.AtEnd
            Dim n = rd.U16(), name As String
            If n = &HFFFF Then
                Dim id = rd.U16()
                name = If(id = 10, "sp_executesql", "sp_" & id)
            Else
                name = rd.UStr(n)
            End If
            rd.U16()
            Dim pars As New List(Of KeyValuePair(Of String, Object))
            Do While Not rd.AtEnd AndAlso rd.P(rd.Pos) <> &H80 AndAlso rd.P(rd.Pos) <> &HFF
                Dim pn = rd.UStr(rd.U8())
                rd.U8()
                pars.Add(New KeyValuePair(Of String, Object)(pn, rd.TypedValue()))
            Loop
            Dim status = 0
            Try
                Eng.RunRpc(name, pars)
            Catch ex As Exception
                Eng.SendError(ex) : status = 2
            End Try
            W.U8(&H79) : W.U32(0)
            W.Done(&HFE, status, 0, 0)
            If Not rd.AtEnd Then rd.U8()
        Loop
        W.Flush()
    End Sub

    Private Sub Tm(p As Byte())
        Dim rd As New PayloadReader(p, 0)
        rd.SkipAllHeaders()
        Dim req = rd.U16()
        Dim desc = Function(v As Long) BitConverter.GetBytes(v)
        Try
            Select Case req
                ' The isolation level that follows a begin request is not read, so the session
                ' stays READ COMMITTED.
                Case 5
                    Eng.Exec("START TRANSACTION")
                    _tranId += 1
                    W.EnvChangeBytes(8, desc(_tranId), New Byte() {})
                Case 7, 8
                    Eng.Exec(If(req = 7, "COMMIT", "ROLLBACK"))
                    W.EnvChangeBytes(If(req = 7, 9, 10), New Byte() {}, desc(_tranId))
                ' Other requests, a savepoint (request 9) among them, only run SELECT 1 and report
                ' success.
                Case Else
                    Eng.Exec("SELECT 1")
            End Select
            W.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            Eng.SendError(ex)
            W.Done(&HFD, 0, 0, 0)
        End Try
        W.Flush()
    End Sub
End Class
