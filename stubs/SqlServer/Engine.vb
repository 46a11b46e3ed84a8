' Runs T-SQL batches, procedures and RPC calls on MariaDB: splits statements, interprets the
' control flow (IF, WHILE, BEGIN/END, DECLARE, SET, cursors, EXEC, RETURN) with T-SQL local
' variables kept as MariaDB user variables, and sends the results back as TDS tokens.
' Scalar functions become MariaDB stored functions so that queries can call them.
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector

Public Class Node
    Public Kind As String, Toks As List(Of Tok), Body As New List(Of Node), Then_ As Node, Else_ As Node
End Class

Public Class SignalEx
    Inherits Exception
    Public What As String
    Sub New(w As String)
        What = w
    End Sub
End Class

Public Class TsqlError
    Inherits Exception
    Public Number As Integer
    Sub New(n As Integer, msg As String)
        MyBase.New(msg) : Number = n
    End Sub
End Class

Public Class Engine
    Public Conn As MySqlConnection, DbName As String = "master"
    Public DoneToken As Integer = &HFD
    Public LastCount As Long, NoCount As Boolean
    Private ReadOnly W As TdsWriter
    Public Vars As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)   ' declared T-SQL types, per batch
    Private ReadOnly Cursors As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)

    Sub New(w As TdsWriter)
        Me.W = w
    End Sub

    ReadOnly StmtWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "select", "insert", "update", "delete", "set", "declare", "if", "while", "begin", "end", "else", "exec", "execute",
        "return", "print", "fetch", "open", "close", "deallocate", "create", "drop", "alter", "truncate", "break", "continue",
        "use", "commit", "rollback", "raiserror", "grant"}

    ' ---------------------------------------------------------------- parsing
    Function ParseAll(t As List(Of Tok)) As List(Of Node)
        Dim r As New List(Of Node), i = 0
        While i < t.Count
            If t(i).Is(";") Then i += 1 : Continue While
            r.Add(ParseStmt(t, i))
        End While
        Return r
    End Function

    Private Function ParseStmt(t As List(Of Tok), ByRef i As Integer) As Node
        While i < t.Count AndAlso t(i).Is(";") : i += 1 : End While
        Dim n As New Node
        If i >= t.Count Then n.Kind = "B" : Return n
        Dim k = t(i)
        If k.Is("begin") AndAlso Not (i + 1 < t.Count AndAlso t(i + 1).Is("tran", "transaction", "distributed")) Then
            n.Kind = "B" : i += 1
            If i < t.Count AndAlso t(i).Is("try") Then i += 1
            Do
                While i < t.Count AndAlso t(i).Is(";") : i += 1 : End While
                If i >= t.Count OrElse t(i).Is("end") Then Exit Do
                n.Body.Add(ParseStmt(t, i))
            Loop
            i += 1
            If i < t.Count AndAlso t(i).Is("try") Then
                i += 1 ' BEGIN CATCH ... END CATCH is skipped: errors end the batch
                If i + 1 < t.Count AndAlso t(i).Is("begin") AndAlso t(i + 1).Is("catch") Then
                    Dim d = 0
                    While i < t.Count
                        If t(i).Is("begin") Then d += 1
                        If t(i).Is("end") Then d -= 1 : If d = 0 Then i += 2 : Exit While
                        i += 1
                    End While
                End If
            End If
            Return n
        End If
        If k.Is("if", "while") Then
            n.Kind = k.T.ToUpperInvariant() : i += 1
            n.Toks = ReadPart(t, i, True)
            n.Then_ = ParseStmt(t, i)
            Dim j = i
            While j < t.Count AndAlso t(j).Is(";") : j += 1 : End While
            If n.Kind = "IF" AndAlso j < t.Count AndAlso t(j).Is("else") Then i = j + 1 : n.Else_ = ParseStmt(t, i)
            Return n
        End If
        n.Kind = "S" : n.Toks = ReadPart(t, i, False)
        Return n
    End Function

    ''' <summary>Tokens up to where the next statement starts (T-SQL needs no semicolons).</summary>
    Private Function ReadPart(t As List(Of Tok), ByRef i As Integer, cond As Boolean) As List(Of Tok)
        Dim r As New List(Of Tok), d = 0, cs = 0
        Dim f = If(cond, "", t(i).T.ToLowerInvariant())
        While i < t.Count
            Dim k = t(i)
            If d = 0 AndAlso cs = 0 AndAlso r.Count > 0 Then
                If k.Is(";") Then
                    If Not cond Then i += 1
                    Exit While
                End If
                If k.K = "W"c AndAlso StmtWords.Contains(k.T) Then
                    Dim p = r(r.Count - 1), has = Function(w As String) r.Any(Function(x) x.Is(w))
                    Dim goOn = p.Is("union", "all", "except", "intersect") OrElse
                        (k.Is("select") AndAlso ((f = "insert" AndAlso Not has("select") AndAlso Not has("values")) OrElse (f = "create" AndAlso (has("view") OrElse has("table")) AndAlso Not has("select") AndAlso p.Is("as")) OrElse (f = "declare" AndAlso has("cursor") AndAlso Not has("select")))) OrElse
                        (k.Is("set") AndAlso ((f = "update" AndAlso Not has("set")) OrElse f = "alter" OrElse p.Is("delete", "update"))) OrElse
                        (k.Is("delete", "update") AndAlso p.Is("on")) OrElse
                        (k.Is("exec", "execute") AndAlso f = "insert") OrElse
                        (k.Is("drop", "alter") AndAlso f = "alter" AndAlso Not p.Is(";")) OrElse
                        (k.Is("if") AndAlso p.Is("table", "view", "procedure", "proc", "function", "database", "index", "synonym", "column", "constraint", "trigger"))
                    If Not goOn Then Exit While
                End If
            End If
            If k.Is("(") Then d += 1
            If k.Is(")") Then d -= 1
            If k.Is("case") Then cs += 1
            If k.Is("end") AndAlso cs > 0 Then cs -= 1
            r.Add(k) : i += 1
        End While
        Return r
    End Function

    ' ---------------------------------------------------------------- running
    Sub RunBatch(sql As String)
        Dim t = Lex(sql)
        If t.Count = 0 Then Return
        If t(0).Is("create", "alter") AndAlso t.Count > 2 AndAlso t(1).Is("proc", "procedure", "function") Then CreateModule(t) : Return
        Try
            For Each n In ParseAll(t) : RunNode(n) : Next
        Catch ex As SignalEx When ex.What = "return"
        End Try
    End Sub

    Sub RunNode(n As Node)
        Select Case n.Kind
            Case "B" : For Each c In n.Body : RunNode(c) : Next
            Case "IF"
                If Cond(n.Toks) Then
                    RunNode(n.Then_)
                ElseIf n.Else_ IsNot Nothing Then
                    RunNode(n.Else_)
                End If
            Case "WHILE"
                While Cond(n.Toks)
                    Try
                        RunNode(n.Then_)
                    Catch ex As SignalEx When ex.What = "break"
                        Exit While
                    Catch ex As SignalEx When ex.What = "continue"
                    End Try
                End While
            Case Else : RunSimple(n.Toks)
        End Select
    End Sub

    Function Sql(t As List(Of Tok)) As String
        ' date variables are kept as strings by MariaDB: read them back as dates
        Dim u As New List(Of Tok)
        For x = 0 To t.Count - 1
            Dim k = t(x), ty As String() = Nothing
            If k.K = "V"c AndAlso x > 0 AndAlso (t(x - 1).Is("top") OrElse (x > 1 AndAlso t(x - 1).Is("(") AndAlso t(x - 2).Is("top"))) Then
                u.Add(New Tok("N"c, CStr(Scalar("SELECT CAST(" & k.T & " AS SIGNED)")), k.Sp)) : Continue For   ' LIMIT takes no variable
            End If
            If k.K = "V"c AndAlso Vars.TryGetValue(k.T, ty) AndAlso ty(0).ToLowerInvariant().Contains("date") Then
                u.AddRange(Lex("CAST(" & k.T & " AS " & MapType(ty(0), ty(1), True) & ")"))
            Else
                u.Add(k)
            End If
        Next
        Return Render(Rewrite(u, Me), True)
    End Function

    Private Function Cond(t As List(Of Tok)) As Boolean
        Return CInt(Scalar("SELECT CASE WHEN " & Sql(t) & " THEN 1 ELSE 0 END")) = 1
    End Function

    Function Scalar(s As String, ParamArray vals As Object()) As Object
        Using cmd = Cmd_(s, vals)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Sub Exec(s As String, ParamArray vals As Object())
        Using cmd = Cmd_(s, vals)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Cmd_(s As String, vals As Object()) As MySqlCommand
        Dim cmd As New MySqlCommand(s, Conn)
        For x = 0 To vals.Length - 1
            cmd.Parameters.AddWithValue("@__p" & x, vals(x))
        Next
        Return cmd
    End Function

    Private Function Rows(s As String) As List(Of Object())
        Dim r As New List(Of Object())
        Using cmd As New MySqlCommand(s, Conn), rd = cmd.ExecuteReader()
            While rd.Read()
                Dim v(rd.FieldCount - 1) As Object : rd.GetValues(v) : r.Add(v)
            End While
        End Using
        Return r
    End Function

    ''' <summary>expr cast to the declared type of the variable.</summary>
    Private Function CastFor(var As String, expr As String) As String
        Dim ty As String() = Nothing
        If Not Vars.TryGetValue(var, ty) Then Return expr
        If ty(0).Equals("bit", StringComparison.OrdinalIgnoreCase) Then Return "((" & expr & ") <> 0)"
        Dim mt = MapType(ty(0), ty(1), True)
        Return If(mt Is Nothing, expr, CastTo(expr, mt))
    End Function

    Private Sub SetVar(var As String, value As Object)
        If TypeOf value Is DateTime AndAlso Not Vars.ContainsKey(var) Then Vars(var) = {"datetime", Nothing}
        If TypeOf value Is DateTime Then
            Exec("SET " & var & " = " & CastFor(var, "CAST(@__p0 AS DATETIME(3))"), value)
        Else
            Exec("SET " & var & " = " & CastFor(var, "@__p0"), If(value, DBNull.Value))
        End If
    End Sub

    ''' <summary>DECLARE list: @a [AS] type [= value], ... ; records the types.</summary>
    Private Function Declares(t As List(Of Tok), from As Integer) As List(Of String())
        Dim r As New List(Of String())
        For Each d In SplitTop(t, from, t.Count - 1)
            If d.Count < 2 OrElse d(0).K <> "V"c Then Continue For
            Dim j = 1
            If d(j).Is("as") Then j += 1
            Dim args As String = Nothing, e = j
            If j + 1 < d.Count AndAlso d(j + 1).Is("(") Then e = CloseOf(d, j + 1) : args = Render(Sub_(d, j + 2, e - 1))
            Vars(d(0).T) = {d(j).T, args}
            Dim eq = d.FindIndex(Function(x) x.Is("="))
            r.Add({d(0).T, If(eq > 0, Render(Sub_(d, eq + 1, d.Count - 1)), Nothing), d(j).T, args, String.Join(" ", Sub_(d, e + 1, d.Count - 1).Select(Function(x) x.T))})
        Next
        Return r
    End Function

    Private Sub RunSimple(t As List(Of Tok))
        If t.Count = 0 Then Return
        Dim f = t(0).T.ToLowerInvariant()
        Select Case f
            Case "declare"
                If t.Count > 2 AndAlso t(1).K <> "V"c Then
                    Dim fi = t.FindIndex(Function(x) x.Is("for"))
                    Cursors(t(1).T) = {Sub_(t, fi + 1, t.Count - 1), Nothing, 0}
                    Return
                End If
                For Each d In Declares(t, 1)
                    If d(2).Equals("table", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Exec("SET " & d(0) & " = " & CastFor(d(0), If(d(1) Is Nothing, "NULL", Sql(Lex(d(1))))))
                Next
            Case "set"
                ' Of the SET options only NOCOUNT is acted on; others, such as SET DATEFORMAT or
                ' SET XACT_ABORT, pass without effect here, while SQL Server applies them.
                If t.Count > 2 AndAlso t(1).K = "V"c Then
                    Dim op = t(2).T, e = Sub_(t, 3, t.Count - 1)
                    If op.Length = 2 Then e = Lex(t(1).T & " " & op(0) & " (" & Render(e) & ")")
                    Exec("SET " & t(1).T & " = " & CastFor(t(1).T, Sql(e)))
                ElseIf t.Count > 2 AndAlso t(1).Is("nocount") Then
                    NoCount = t(2).Is("on")
                End If
            Case "select"
                Dim a = Assignments(t)
                If a Is Nothing Then Send(Sql(t)) : Return
                Dim rs = Rows(Sql(a.Item2))
                If rs.Count > 0 Then
                    For x = 0 To a.Item1.Count - 1 : SetVar(a.Item1(x), rs(rs.Count - 1)(x)) : Next
                End If
                LastCount = rs.Count
            Case "exec", "execute" : ExecStmt(t)
            ' The value after RETURN is dropped, so a caller gets no return status, unlike SQL
            ' Server.
            Case "return" : Throw New SignalEx("return")
            Case "break", "continue" : Throw New SignalEx(f)
            ' PRINT sends nothing to the client, unlike SQL Server, which returns its text as an
            ' informational message; GRANT changes no permissions.
            Case "print", "grant" : Return
            Case "raiserror"
                Dim a = SplitTop(t, 2, CloseOf(t, 1) - 1)
                ' Only the message argument is evaluated: severity, state and any substitution
                ' arguments are ignored, the number is always 50000, and every RAISERROR ends the
                ' batch, whereas SQL Server fills in %-placeholders and treats severity 10 or
                ' lower as an informational message that lets the batch go on.
                Throw New TsqlError(50000, CStr(Scalar("SELECT " & Sql(a(0)))))
            Case "open"
                Dim c = Cursors(t(1).T)
                c(1) = Rows(Sql(CType(c(0), List(Of Tok)))) : c(2) = 0
            Case "fetch"
                Dim ii = t.FindIndex(Function(x) x.Is("into"))
                Dim fi = t.FindIndex(Function(x) x.Is("from"))
                Dim c = Cursors(t(If(fi > 0, fi + 1, If(t(1).Is("next"), 2, 1))).T)
                Dim rs = CType(c(1), List(Of Object())), pos = CInt(c(2))
                If pos < rs.Count Then
                    Dim vs = SplitTop(t, ii + 1, t.Count - 1)
                    For x = 0 To vs.Count - 1 : SetVar(vs(x)(0).T, rs(pos)(x)) : Next
                    c(2) = pos + 1 : Exec("SET @__fetch_status = 0")
                Else
                    Exec("SET @__fetch_status = -1")
                End If
            ' CLOSE does nothing here, so a FETCH after CLOSE still reads the buffered rows, where
            ' SQL Server raises an error for a cursor that is not open.
            Case "close" : Return
            Case "deallocate" : Cursors.Remove(t(1).T)
            Case "use"
                Dim db = t(1).T
                Conn.ChangeDatabase(db) : Exec("SET sql_mode='MSSQL'")
                If W IsNot Nothing Then W.EnvChange(1, db, DbName)
                DbName = db
            Case "begin", "commit", "rollback"
                ' MariaDB's START TRANSACTION commits any transaction already open, so a nested
                ' BEGIN TRAN does not nest as in SQL Server, where it only raises @@TRANCOUNT.
                Exec(If(f = "begin", "START TRANSACTION", f.ToUpperInvariant()))
            Case "insert" : Send(Sql(IdentityColumns(DmyDates(t))))
            Case "create" : Create(t)
            Case "alter"
                If t(1).Is("database") Then Return
                Send(Sql(t))
                If t(1).Is("table") Then RefreshSynonyms(t)
            Case "drop"
                If t(1).Is("proc", "procedure", "function", "synonym") Then
                    Dim nm = DottedLast(t, 2)
                    Dim cnt = Exec2("DELETE FROM master.standin_modules WHERE db=@__p0 AND name=@__p1", DbName, nm)
                    If t(1).Is("function") Then Exec("DROP FUNCTION IF EXISTS `" & nm & "`")
                    If t(1).Is("synonym") Then Exec("DROP VIEW IF EXISTS `" & nm & "`")
                    If cnt = 0 AndAlso Not t(2).Is("if") Then Throw New TsqlError(3701, "Cannot drop the object '" & nm & "', because it does not exist or you do not have permission.")
                    Return
                End If
                ' A dropped database takes its procedures, functions and synonyms along.
                If t(1).Is("database") Then Exec2("DELETE FROM master.standin_modules WHERE db=@__p0", DottedLast(t, 2))
                Send(Sql(t))
            Case Else
                If (t(0).K = "Q"c OrElse (t(0).K = "W"c AndAlso Not t(0).Is("with", "merge", "replace", "call", "do", "lock", "unlock", "start"))) AndAlso
                    (t.Count = 1 OrElse t(1).Is(".") OrElse "SNV".Contains(t(1).K)) Then
                    ' Any statement that starts with a bare name is run as a procedure here; SQL
                    ' Server lets EXEC be left out only on the first statement of a batch.
                    t.Insert(0, New Tok("W"c, "EXEC")) : ExecStmt(t) : Return   ' a procedure name alone runs it
                End If
                Send(Sql(t))
        End Select
    End Sub

    ''' <summary>INSERT [INTO] t VALUES/SELECT without a column list leaves out the IDENTITY column, as in SQL Server.</summary>
    Private Function IdentityColumns(t As List(Of Tok)) As List(Of Tok)
        Dim i = If(t.Count > 1 AndAlso t(1).Is("into"), 2, 1), e = i
        While e + 2 < t.Count AndAlso t(e + 1).Is(".") : e += 2 : End While
        If e + 1 < t.Count AndAlso t(e + 1).Is(".") Then e += 1
        If e + 1 >= t.Count OrElse Not t(e + 1).Is("values", "select", "exec", "execute") Then Return t
        Dim parts = Sub_(t, i, e).Where(Function(x) Not x.Is(".")).Select(Function(x) x.T).ToList()
        Dim db = If(parts.Count > 1 AndAlso e - i >= 3, parts(0), DbName), tb = parts.Last()
        Dim cols = Rows("SELECT COLUMN_NAME, EXTRA FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='" & db.Replace("'", "''") & "' AND TABLE_NAME='" & tb.Replace("'", "''") & "' ORDER BY ORDINAL_POSITION")
        If Not cols.Any(Function(c) CStr(c(1)).Contains("auto_increment")) Then Return t
        Dim r = Sub_(t, 0, e)
        r.AddRange(Lex("(" & String.Join(", ", cols.Where(Function(c) Not CStr(c(1)).Contains("auto_increment")).Select(Function(c) "`" & CStr(c(0)) & "`")) & ")"))
        r.AddRange(Sub_(t, e + 1, t.Count - 1))
        Return r
    End Function

    ''' <summary>INSERT ... VALUES reads a d.m.y string going into a date column as SQL Server does with a Slovenian login.</summary>
    Private Function DmyDates(t As List(Of Tok)) As List(Of Tok)
        Const Dmy = "^(\d{1,2})\.(\d{1,2})\.(\d{4})(\s.*)?$"
        Dim i = If(t.Count > 1 AndAlso t(1).Is("into"), 2, 1), e = i
        While e + 2 < t.Count AndAlso t(e + 1).Is(".") : e += 2 : End While
        Dim v = t.FindIndex(Function(x) x.Is("values"))
        If v < 0 OrElse Not t.Any(Function(x) x.K = "S"c AndAlso Regex.IsMatch(x.T, Dmy)) Then Return t
        Dim parts = Sub_(t, i, e).Where(Function(x) Not x.Is(".")).Select(Function(x) x.T).ToList()
        Dim types = Rows("SELECT COLUMN_NAME, DATA_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='" & If(parts.Count > 1, parts(0), DbName).Replace("'", "''") &
            "' AND TABLE_NAME='" & parts.Last().Replace("'", "''") & "' AND EXTRA NOT LIKE '%auto_increment%' ORDER BY ORDINAL_POSITION").ToDictionary(Function(c) CStr(c(0)), Function(c) CStr(c(1)), StringComparer.OrdinalIgnoreCase)
        Dim names = If(t(e + 1).Is("("), SplitTop(t, e + 2, CloseOf(t, e + 1) - 1).Select(Function(x) x(0).T).ToList(), types.Keys.ToList())
        Dim p = v + 1
        While p < t.Count AndAlso t(p).Is("(")
            Dim c = CloseOf(t, p), vals = SplitTop(t, p + 1, c - 1)
            For k = 0 To Math.Min(vals.Count, names.Count) - 1
                Dim m = Regex.Match(If(vals(k).Count = 1 AndAlso vals(k)(0).K = "S"c, vals(k)(0).T, ""), Dmy)
                If m.Success AndAlso types.ContainsKey(names(k)) AndAlso types(names(k)).StartsWith("date") Then vals(k)(0).T = m.Groups(3).Value & "-" & m.Groups(2).Value & "-" & m.Groups(1).Value & m.Groups(4).Value
            Next
            p = c + 1 : If p < t.Count AndAlso t(p).Is(",") Then p += 1
        End While
        Return t
    End Function

    ''' <summary>Synonyms are views: after CREATE/ALTER TABLE t they are made again over t's columns.</summary>
    Private Sub RefreshSynonyms(t As List(Of Tok))
        Dim p = Sub_(t, 2, t.Count - 1).TakeWhile(Function(x) x.Is(".") OrElse x.K = "W"c OrElse x.K = "Q"c).Where(Function(x) Not x.Is(".")).Take(3).ToList()
        If p.Count = 0 Then Return
        Dim db = If(p.Count >= 3, p(0).T, DbName), tb = p(p.Count - 1).T
        For Each sn In Rows("SELECT db, name FROM master.standin_modules WHERE kind='SN' AND params='" & ("[" & db & "].[dbo].[" & tb & "]").Replace("'", "''") & "'")
            Exec("CREATE OR REPLACE VIEW `" & CStr(sn(0)) & "`.`" & CStr(sn(1)) & "` AS SELECT * FROM `" & db & "`.`" & tb & "`")
        Next
    End Sub

    Private Function Exec2(s As String, ParamArray vals As Object()) As Integer
        Using cmd = Cmd_(s, vals)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function DottedLast(t As List(Of Tok), i As Integer) As String
        If t(i).Is("if") Then i += 2
        While i + 2 < t.Count AndAlso t(i + 1).Is(".") : i += 2 : End While
        Return t(i).T
    End Function

    ''' <summary>For SELECT @a = x, @b = y ...: the variables and the query without them.</summary>
    Private Function Assignments(t As List(Of Tok)) As Tuple(Of List(Of String), List(Of Tok))
        Dim s = 1
        If t.Count > s AndAlso t(s).Is("top") Then s = If(t(s + 1).Is("("), CloseOf(t, s + 1) + 1, s + 2)
        If t.Count <= s + 1 OrElse t(s).K <> "V"c OrElse Not t(s + 1).Is("=") Then Return Nothing
        Dim d = 0, e = t.Count
        For j = s To t.Count - 1
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1
            If d = 0 AndAlso t(j).Is("from", "where", "order", "group") Then e = j : Exit For
        Next
        Dim vars As New List(Of String), q = Sub_(t, 0, s - 1)
        For Each item In SplitTop(t, s, e - 1)
            If vars.Count > 0 Then q.Add(New Tok("O"c, ","))
            vars.Add(item(0).T)
            q.AddRange(Lex(CastFor(item(0).T, Render(Sub_(item, 2, item.Count - 1)))))
        Next
        q.AddRange(Sub_(t, e, t.Count - 1))
        Return Tuple.Create(vars, q)
    End Function

    Private Sub Create(t As List(Of Tok))
        If t(1).Is("database") Then
            Exec("CREATE DATABASE `" & t(2).T & "` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci")
        ElseIf t(1).Is("synonym") Then
            Dim fi = t.FindIndex(Function(x) x.Is("for"))
            Dim nm = DottedLast(t, 2)
            Dim parts As New List(Of String), cur = ""
            For j = fi + 1 To t.Count - 1
                If t(j).Is(".") Then parts.Add(cur) : cur = "" Else cur = t(j).T
            Next
            parts.Add(cur)
            Dim db = If(parts.Count >= 3, parts(0), DbName), tb = parts(parts.Count - 1)
            Try
                Exec("CREATE VIEW `" & nm & "` AS SELECT * FROM `" & db & "`.`" & tb & "`")
            Catch ex As MySqlException When ex.Number = MySqlErrorCode.NoSuchTable
                ' like SQL Server, a synonym may name a table that does not exist yet
            End Try
            Exec("REPLACE INTO master.standin_modules VALUES (@__p0, @__p1, 'SN', @__p2, NULL)", DbName, nm, "[" & db & "].[dbo].[" & tb & "]")
        Else
            Send(Sql(t))
            If t(1).Is("table") Then RefreshSynonyms(t)
        End If
    End Sub

    ' ---------------------------------------------------------------- results
    Sub Send(s As String)
        Dim fw = s.TrimStart().Split(" "c)(0).ToLowerInvariant()
        Dim counted = fw = "insert" OrElse fw = "update" OrElse fw = "delete" OrElse fw = "replace" OrElse s.Contains(" AS SELECT ") AndAlso fw = "create"
        Try
            Using cmd As New MySqlCommand(s, Conn), rd = cmd.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then
                        Dim n = If(W Is Nothing, Drain(rd), Results.Write(W, rd))
                        LastCount = n
                        If W IsNot Nothing Then W.Done(DoneToken, If(NoCount, 1, &H11), &HC1, n)
                    Else
                        LastCount = Math.Max(rd.RecordsAffected, 0)
                        If W IsNot Nothing AndAlso Not NoCount AndAlso counted Then W.Done(DoneToken, &H11, &HC3, LastCount)
                    End If
                Loop While rd.NextResult()
            End Using
        Catch ex As MySqlException
            Console.Error.WriteLine("MariaDB error " & ex.Number & ": " & ex.Message & vbLf & "  in: " & s)
            Throw
        End Try
    End Sub

    Private Shared Function Drain(rd As MySqlDataReader) As Long
        Dim n = 0L
        While rd.Read() : n += 1 : End While
        Return n
    End Function

    Sub SendError(ex As Exception)
        Dim num = 50000, msg = ex.Message
        Dim me_ = TryCast(ex, MySqlException)
        If me_ IsNot Nothing Then
            Select Case me_.Number
                Case MySqlErrorCode.NoSuchTable : num = 208 : msg = "Invalid object name '" & Text.RegularExpressions.Regex.Match(msg, "'(?:[^'.]*\.)?([^']*)'").Groups(1).Value & "'. (" & msg & ")"
                Case MySqlErrorCode.BadFieldError : num = 207
                Case MySqlErrorCode.DuplicateKeyEntry : num = 2627 : msg = "Violation of PRIMARY KEY constraint. Cannot insert duplicate key. (" & msg & ")"
                Case MySqlErrorCode.TableExists, MySqlErrorCode.DatabaseCreateExists : num = 2714 : msg = "There is already an object named in the database. (" & msg & ")"
                Case MySqlErrorCode.UnknownDatabase : num = 911
                Case MySqlErrorCode.BadTable : num = 3701
                Case MySqlErrorCode.ParseError : num = 102 : msg = "Incorrect syntax. (" & msg & ")"
                ' Other MariaDB errors are reported as 50000 plus MariaDB's error number rather
                ' than as a SQL Server error number.
                Case Else : num = 50000 + me_.Number
            End Select
        ElseIf TypeOf ex Is TsqlError Then
            num = CType(ex, TsqlError).Number
        Else
            Console.Error.WriteLine(ex.ToString())
        End If
        If W Is Nothing Then Throw ex
        W.Error(num, msg)
        W.Done(DoneToken, 3, 0, 0)
    End Sub

    ' ---------------------------------------------------------------- EXEC and modules
    Private Sub ExecStmt(t As List(Of Tok))
        Dim i = 1
        If t(i).Is("(") Then ' EXEC (@sql)
            ' The dynamic batch runs on the same session variables, so it can read and change the
            ' caller's variables, whereas in SQL Server EXEC(...) runs in its own scope that
            ' cannot see them.
            RunBatch(CStr(Scalar("SELECT " & Sql(Sub_(t, i + 1, CloseOf(t, i) - 1))))) : Return
        End If
        Dim retVar As String = Nothing
        ' The variable before = is skipped and never assigned, so EXEC @r = proc leaves @r as it
        ' was; SQL Server stores the procedure's return status in it.
        If t(i).K = "V"c AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("=") Then retVar = t(i).T : i += 2
        Dim e = i
        While e + 1 < t.Count AndAlso t(e + 1).Is(".") : e += 2 : End While
        If e + 1 < t.Count AndAlso t(e).Is(".") Then e += 1
        Dim nameToks = Sub_(t, i, e)
        Dim name = nameToks.Last().T
        Dim args As New List(Of KeyValuePair(Of String, Object)), outs As New List(Of String())
        If e + 1 < t.Count Then
            For Each a In SplitTop(t, e + 1, t.Count - 1)
                If a.Count = 0 Then Continue For
                Dim pn As String = Nothing, ex = a
                If a.Count > 2 AndAlso a(0).K = "V"c AndAlso a(1).Is("=") Then pn = a(0).T : ex = Sub_(a, 2, a.Count - 1)
                Dim isOut = ex.Count > 1 AndAlso ex.Last().Is("output", "out")
                If isOut Then ex = Sub_(ex, 0, ex.Count - 2) : outs.Add({If(pn, "#" & args.Count), ex(0).T})
                args.Add(New KeyValuePair(Of String, Object)(pn, Scalar("SELECT " & Sql(ex))))
            Next
        End If
        Select Case name.ToLowerInvariant()
            Case "xp_instance_regread", "xp_regread"
                ' The key and value names passed in are not looked at: every read gives the same
                ' value, written to the first OUTPUT argument, unlike SQL Server, which reads the
                ' named registry entry.
                If outs.Count > 0 Then SetVar(outs(0)(1), DataDir)
            Case "sp_rename"
                Dim o = CStr(args(0).Value).Replace("[", "").Replace("]", ""), nw = CStr(args(1).Value)
                If args.Count > 2 AndAlso CStr(args(2).Value).Equals("column", StringComparison.OrdinalIgnoreCase) Then
                    Dim p = o.Split("."c)
                    Exec("ALTER TABLE `" & p(p.Length - 2) & "` RENAME COLUMN `" & p(p.Length - 1) & "` TO `" & nw & "`")
                Else
                    Dim p = o.Split("."c)
                    Exec("RENAME TABLE " & If(p.Length > 2, "`" & p(0) & "`.", "") & "`" & p.Last() & "` TO " & If(p.Length > 2, "`" & p(0) & "`.", "") & "`" & nw & "`")
                End If
            Case Else
                Dim db = If(nameToks.Count >= 4 AndAlso Not nameToks(0).Is("."), nameToks(0).T, Nothing)
                RunRpc(name, args, db, outs)
        End Select
    End Sub

    Sub RunRpc(name As String, pars As List(Of KeyValuePair(Of String, Object)), Optional db As String = Nothing, Optional outs As List(Of String()) = Nothing)
        If Text.RegularExpressions.Regex.IsMatch(name.Trim(), "[\s(;]") AndAlso Not name.Trim().StartsWith("[") Then
            ' a whole statement sent as the procedure name (CommandType.StoredProcedure): run it as a batch
            For Each p In pars
                If p.Key IsNot Nothing AndAlso p.Key <> "" Then SetVar(If(p.Key.StartsWith("@"), p.Key, "@" & p.Key), p.Value)
            Next
            RunBatch(name)
            Return
        End If
        Dim nm = name.Replace("[", "").Replace("]", "").Split("."c).Last()
        If nm.Equals("sp_reset_connection", StringComparison.OrdinalIgnoreCase) Then Return
        If nm.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            For x = 2 To pars.Count - 1
                ' The parameter definition string in the second argument is not parsed; each named
                ' value is stored with no declared type beyond what SetVar infers from its .NET
                ' value, while SQL Server converts it to the declared type.
                If pars(x).Key IsNot Nothing Then Vars.Remove(pars(x).Key) : SetVar(pars(x).Key, pars(x).Value)
            Next
            RunBatch(CStr(pars(0).Value))
            Return
        End If
        Dim m = Rows("SELECT kind, params, body FROM master.standin_modules WHERE db='" & If(db, DbName).Replace("'", "''") & "' AND name='" & nm.Replace("'", "''") & "'")
        ' An sp_ or xp_ name with no stored module finishes without error or result, while SQL
        ' Server raises error 2812 for a procedure that does not exist.
        If m.Count = 0 AndAlso (nm.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) OrElse nm.StartsWith("xp_", StringComparison.OrdinalIgnoreCase)) Then Return   ' other system procedures: nothing to do here
        If m.Count = 0 OrElse CStr(m(0)(0)) <> "P" Then Throw New TsqlError(2812, "Could not find stored procedure '" & nm & "'.")
        ' Only the recorded types are restored afterward: T-SQL locals are MariaDB session
        ' variables, so values set inside the procedure, parameters included, stay visible to the
        ' caller, unlike SQL Server, where a procedure's variables end with it.
        Dim saved = New Dictionary(Of String, String())(Vars, StringComparer.OrdinalIgnoreCase)
        Dim savedNc = NoCount
        Try
            Dim decl = Declares(Lex(CStr(m(0)(1))), 0)
            For x = 0 To decl.Count - 1
                Dim pn = decl(x)(0)
                Dim hit = pars.FindIndex(Function(p) p.Key IsNot Nothing AndAlso p.Key.Equals(pn, StringComparison.OrdinalIgnoreCase))
                If hit < 0 AndAlso x < pars.Count AndAlso pars(x).Key Is Nothing Then hit = x
                If hit >= 0 Then
                    SetVar(pn, pars(hit).Value)
                Else
                    Exec("SET " & pn & " = " & CastFor(pn, If(decl(x)(1) Is Nothing, "NULL", Sql(Lex(decl(x)(1))))))
                End If
            Next
            RunBatch(CStr(m(0)(2)))
            If outs IsNot Nothing Then
                For Each o In outs
                    Dim x = If(o(0).StartsWith("#"), CInt(o(0).Substring(1)), decl.FindIndex(Function(d) d(0).Equals(o(0), StringComparison.OrdinalIgnoreCase)))
                    If x >= 0 AndAlso x < decl.Count AndAlso Not decl(x)(0).Equals(o(1), StringComparison.OrdinalIgnoreCase) Then Exec("SET " & o(1) & " = " & decl(x)(0))
                Next
            End If
        Finally
            Vars = saved : NoCount = savedNc
        End Try
    End Sub

    ''' <summary>CREATE/ALTER PROCEDURE keeps the T-SQL text; CREATE FUNCTION also becomes a MariaDB function.</summary>
    Private Sub CreateModule(t As List(Of Tok))
        Dim isAlter = t(0).Is("alter"), kind = If(t(1).Is("function"), "FN", "P")
        Dim i = 2
        While i + 2 < t.Count AndAlso t(i + 1).Is(".") : i += 2 : End While
        Dim nm = t(i).T
        Dim exists = CLng(Scalar("SELECT COUNT(*) FROM master.standin_modules WHERE db=@__p0 AND name=@__p1", DbName, nm)) > 0
        ' ALTER on a name that has no module creates it, whereas SQL Server's ALTER PROCEDURE and
        ' ALTER FUNCTION fail when the object does not exist.
        If exists AndAlso Not isAlter Then Throw New TsqlError(2714, "There is already an object named '" & nm & "' in the database.")
        Dim pStart = i + 1, d = 0, asI = -1
        For j = pStart To t.Count - 1
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1
            If d = 0 AndAlso t(j).Is("as") AndAlso t(j - 1).K <> "V"c Then asI = j : Exit For
        Next
        Dim head = Sub_(t, pStart, asI - 1), body = Sub_(t, asI + 1, t.Count - 1)
        Dim ret As List(Of Tok) = Nothing
        If kind = "FN" Then
            Dim ri = head.FindIndex(Function(x) x.Is("returns"))
            ret = Sub_(head, ri + 1, head.Count - 1) : head = Sub_(head, 0, ri - 1)
        End If
        If head.Count > 1 AndAlso head(0).Is("(") AndAlso CloseOf(head, 0) = head.Count - 1 Then head = Sub_(head, 1, head.Count - 2)
        If kind = "FN" Then CreateFunction(nm, head, ret, body)
        Exec("REPLACE INTO master.standin_modules VALUES (@__p0, @__p1, @__p2, @__p3, @__p4)", DbName, nm, kind, Render(head), Render(body))
    End Sub

    Private Sub CreateFunction(nm As String, head As List(Of Tok), ret As List(Of Tok), body As List(Of Tok))
        Dim saved = New Dictionary(Of String, String())(Vars, StringComparer.OrdinalIgnoreCase)
        Try
            Dim decl = Declares(head, 0)
            Dim sb As New StringBuilder("CREATE FUNCTION `" & nm & "`(")
            sb.Append(String.Join(", ", decl.Select(Function(p) "`p_" & p(0).TrimStart("@"c) & "` " & MapType(p(2), p(3)))))
            Dim rt = ret(0).T, ra = If(ret.Count > 1 AndAlso ret(1).Is("("), Render(Sub_(ret, 2, CloseOf(ret, 1) - 1)), Nothing)
            sb.Append(") RETURNS " & MapType(rt, ra) & " NOT DETERMINISTIC MODIFIES SQL DATA BEGIN DECLARE CONTINUE HANDLER FOR NOT FOUND BEGIN END; ")
            For Each p In decl : sb.Append("SET " & p(0) & " = `p_" & p(0).TrimStart("@"c) & "`; ") : Next
            For Each n In ParseAll(body) : sb.Append(Psm(n)) : Next
            sb.Append(" END")
            Exec("DROP FUNCTION IF EXISTS `" & nm & "`")
            Exec(sb.ToString())
        Finally
            Vars = saved
        End Try
    End Sub

    ''' <summary>A statement node as MariaDB stored-program text (for scalar functions).</summary>
    Private Function Psm(n As Node) As String
        Select Case n.Kind
            Case "B" : Return String.Join("", n.Body.Select(Function(c) Psm(c)))
            Case "IF" : Return "IF " & Sql(n.Toks) & " THEN " & Psm(n.Then_) & If(n.Else_ IsNot Nothing, " ELSE " & Psm(n.Else_), "") & " END IF; "
            Case "WHILE" : Return "WHILE " & Sql(n.Toks) & " DO " & Psm(n.Then_) & " END WHILE; "
        End Select
        Dim t = n.Toks
        If t.Count = 0 Then Return ""
        If t(0).Is("declare") Then
            Return String.Join("", Declares(t, 1).Select(Function(d) "SET " & d(0) & " = " & CastFor(d(0), If(d(1) Is Nothing, "NULL", Sql(Lex(d(1))))) & "; "))
        ElseIf t(0).Is("set") AndAlso t.Count > 2 AndAlso t(1).K = "V"c Then
            Return "SET " & t(1).T & " = " & CastFor(t(1).T, Sql(Sub_(t, 3, t.Count - 1))) & "; "
        ElseIf t(0).Is("set") Then
            Return ""
        ElseIf t(0).Is("select") Then
            Dim a = Assignments(t)
            If a IsNot Nothing Then
                Dim q = Rewrite(a.Item2, Me), d = 0, fi = q.Count
                For j = 0 To q.Count - 1
                    If q(j).Is("(") Then d += 1
                    If q(j).Is(")") Then d -= 1
                    If d = 0 AndAlso q(j).Is("from") Then fi = j : Exit For
                Next
                Return Render(Sub_(q, 0, fi - 1), True) & " INTO " & String.Join(", ", a.Item1) & " " & Render(Sub_(q, fi, q.Count - 1), True) & "; "
            End If
        ElseIf t(0).Is("return") Then
            Return "RETURN " & Sql(Sub_(t, 1, t.Count - 1)) & "; "
        End If
        Return Sql(t) & "; "
    End Function
End Class
