' T-SQL to MariaDB rewriting on tokens: names, functions, string concatenation with +, TOP,
' SELECT INTO, UPDATE ... FROM, DELETE without FROM, and SQL Server's DDL types and options.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Tok
    Public K As Char   ' W word, Q quoted name, S string, N number, O operator, V @variable
    Public T As String
    Public Sp As Boolean
    Sub New(k As Char, t As String, Optional sp As Boolean = True)
        Me.K = k : Me.T = t : Me.Sp = sp
    End Sub
    Function [Is](ParamArray words As String()) As Boolean
        If K <> "W"c AndAlso K <> "O"c Then Return False
        For Each w In words
            If String.Equals(T, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
    ReadOnly Property Name As String   ' a word or quoted name as a plain name
        Get
            Return If(K = "W"c OrElse K = "Q"c, T, Nothing)
        End Get
    End Property
    Function Out(final As Boolean) As String
        Select Case K
            Case "Q"c : Return "`" & T.Replace("`", "``") & "`"
            Case "S"c : Return "'" & If(final, T.Replace("\", "\\"), T).Replace("'", "''") & "'"
            Case Else : Return T
        End Select
    End Function
End Class

Public Module Rw
    Function Lex(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = sql.Length, sp = True
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                sp = True : i += 1 : Continue While
            End If
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                sp = True : Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2) : i = If(e < 0, n, e + 2) : sp = True : Continue While
            End If
            Dim st = i
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 1 : c = "'"c
            If c = "'"c Then
                Dim sb As New StringBuilder : i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1 : r.Add(New Tok("S"c, sb.ToString(), sp))
            ElseIf c = "["c OrElse c = """"c OrElse c = "`"c Then
                Dim close = If(c = "["c, "]"c, c), sb As New StringBuilder : i += 1
                While i < n
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then sb.Append(close) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1 : r.Add(New Tok("Q"c, sb.ToString(), sp))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c OrElse ((sql(i) = "-"c OrElse sql(i) = "+"c) AndAlso (sql(i - 1) = "e"c OrElse sql(i - 1) = "E"c) AndAlso Not sql.Substring(st, i - st).StartsWith("0x"))) : i += 1 : End While
                r.Add(New Tok("N"c, sql.Substring(st, i - st), sp))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".Contains(sql(i))) : i += 1 : End While
                Dim w = sql.Substring(st, i - st)
                r.Add(New Tok(If(c = "@"c, "V"c, If(c = "#"c, "Q"c, "W"c)), w, sp))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If {"<=", ">=", "<>", "!=", "!<", "!>", ":=", "+=", "-=", "*=", "/="}.Contains(two) Then i += 2 Else i += 1
                r.Add(New Tok("O"c, sql.Substring(st, i - st), sp))
            End If
            sp = False
        End While
        Return r
    End Function

    Function Render(t As IEnumerable(Of Tok), Optional final As Boolean = False) As String
        Dim sb As New StringBuilder
        For Each k In t
            If sb.Length > 0 AndAlso k.Sp Then sb.Append(" "c)
            sb.Append(k.Out(final))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Index of the parenthesis closing the one at i.</summary>
    Function CloseOf(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To t.Count - 1
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1 : If d = 0 Then Return j
        Next
        Return t.Count - 1
    End Function

    ''' <summary>Splits t(a..b) at commas outside parentheses.</summary>
    Function SplitTop(t As List(Of Tok), a As Integer, b As Integer, Optional sep As String = ",") As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}, d = 0
        For j = a To b
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1
            If d = 0 AndAlso t(j).Is(sep) Then r.Add(New List(Of Tok)) Else r(r.Count - 1).Add(t(j))
        Next
        Return r
    End Function

    Function Sub_(t As List(Of Tok), a As Integer, b As Integer) As List(Of Tok)
        Return If(b < a, New List(Of Tok), t.GetRange(a, b - a + 1))
    End Function

    ReadOnly Units As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"year", "YEAR"}, {"yy", "YEAR"}, {"yyyy", "YEAR"}, {"quarter", "QUARTER"}, {"qq", "QUARTER"}, {"q", "QUARTER"},
        {"month", "MONTH"}, {"mm", "MONTH"}, {"m", "MONTH"}, {"dayofyear", "DAY"}, {"dy", "DAY"}, {"y", "DAY"},
        {"day", "DAY"}, {"dd", "DAY"}, {"d", "DAY"}, {"week", "WEEK"}, {"wk", "WEEK"}, {"ww", "WEEK"}, {"weekday", "DAY"},
        {"dw", "DAY"}, {"hour", "HOUR"}, {"hh", "HOUR"}, {"minute", "MINUTE"}, {"mi", "MINUTE"}, {"n", "MINUTE"},
        {"second", "SECOND"}, {"ss", "SECOND"}, {"s", "SECOND"}, {"millisecond", "MICROSECOND"}, {"ms", "MICROSECOND"}}

    ReadOnly DateStyles As New Dictionary(Of Integer, String) From {
        {1, "%m/%d/%y"}, {101, "%m/%d/%Y"}, {2, "%y.%m.%d"}, {102, "%Y.%m.%d"}, {3, "%d/%m/%y"}, {103, "%d/%m/%Y"},
        {4, "%d.%m.%y"}, {104, "%d.%m.%Y"}, {5, "%d-%m-%y"}, {105, "%d-%m-%Y"}, {8, "%H:%i:%s"}, {108, "%H:%i:%s"},
        {10, "%m-%d-%y"}, {110, "%m-%d-%Y"}, {11, "%y/%m/%d"}, {111, "%Y/%m/%d"}, {12, "%y%m%d"}, {112, "%Y%m%d"},
        {20, "%Y-%m-%d %H:%i:%s"}, {120, "%Y-%m-%d %H:%i:%s"}, {21, "%Y-%m-%d %H:%i:%s.%f"}, {121, "%Y-%m-%d %H:%i:%s.%f"},
        {23, "%Y-%m-%d"}, {126, "%Y-%m-%dT%H:%i:%s"}, {127, "%Y-%m-%dT%H:%i:%s"}}

    ''' <summary>SQL Server column or CAST type to the MariaDB column type.</summary>
    Function MapType(name As String, args As String, Optional forCast As Boolean = False) As String
        Dim a = If(args Is Nothing, "", args.Trim())
        Dim isMax = a.Equals("max", StringComparison.OrdinalIgnoreCase)
        Select Case name.ToLowerInvariant()
            Case "varchar", "nvarchar", "char", "nchar", "sysname"
                If forCast Then Return If(a = "" OrElse isMax, "CHAR", "CHAR(" & a & ")")
                If isMax Then Return "LONGTEXT"
                Dim n = If(a = "", If(name.ToLower() = "sysname", 128, 1), CInt(Val(a)))
                Return If(name.ToLower().EndsWith("char") AndAlso name.ToLower().StartsWith("n") AndAlso name.Length = 5 OrElse name.ToLower() = "char", If(n <= 255, "CHAR(" & n & ")", "TEXT"), "VARCHAR(" & n & ")")
            Case "text", "ntext", "xml" : Return If(forCast, "CHAR", "LONGTEXT")
            Case "money" : Return "DECIMAL(19,4)"
            Case "smallmoney" : Return "DECIMAL(10,4)"
            Case "decimal", "numeric" : Return "DECIMAL(" & If(a = "", "18,0", a) & ")"
            Case "float" : Return "DOUBLE"
            Case "real" : Return If(forCast, "DOUBLE", "FLOAT")
            Case "int", "integer" : Return If(forCast, "SIGNED", "INT")
            Case "bigint" : Return If(forCast, "SIGNED", "BIGINT")
            Case "smallint" : Return If(forCast, "SIGNED", "SMALLINT")
            Case "tinyint" : Return If(forCast, "UNSIGNED", "TINYINT UNSIGNED")
            Case "bit" : Return If(forCast, "UNSIGNED", "BIT")
            ' datetime2 and datetimeoffset lose digits past milliseconds, datetimeoffset also
            ' loses its offset, and smalldatetime keeps seconds that SQL Server rounds to the
            ' minute.
            Case "datetime", "smalldatetime", "datetime2", "datetimeoffset" : Return "DATETIME(3)"
            Case "date" : Return "DATE"
            Case "time" : Return "TIME"
            Case "uniqueidentifier" : Return "CHAR(36)"
            Case "image" : Return If(forCast, "BINARY", "LONGBLOB")
            ' timestamp and rowversion become plain binary columns that no write fills in, unlike
            ' SQL Server, which sets a new value on every insert and update.
            Case "varbinary", "binary", "timestamp", "rowversion"
                If forCast Then Return "BINARY"
                Return If(isMax OrElse a = "", "LONGBLOB", "VARBINARY(" & a & ")")
        End Select
        Return Nothing
    End Function

    ' Words that end an operand when + chains are split.
    ReadOnly Bound As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "select", "from", "where", "and", "or", "not", "when", "then", "else", "end", "case", "as", "on", "by", "set",
        "values", "into", "between", "in", "is", "like", "having", "group", "order", "union", "join", "left", "right",
        "inner", "outer", "desc", "asc", "return", "top", "limit", "distinct", "exists", "if", "while", "begin",
        "update", "insert", "delete", "all", "null", "declare", "print", "exec", "execute", "over", "partition", "cross", "with", "for", "using"}

    ''' <summary>Runs every rewrite over one statement.</summary>
    Function Rewrite(t As List(Of Tok), eng As Engine) As List(Of Tok)
        t = Names(t, eng)
        t = Funcs(t)
        t = Top(t)
        t = Plus(t)
        t = Statement(t)
        Return t
    End Function

    ''' <summary>[db].[dbo].[t], db..t, dbo.t, @@variables, catalogs, OBJECT_ID.</summary>
    Function Names(t As List(Of Tok), eng As Engine) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < t.Count
            Dim k = t(i)
            ' BINARY is a type in T-SQL but an operator in MariaDB: where a name stands, it is a column
            If k.Is("binary") AndAlso i > 0 AndAlso t(i - 1).Is("select", ",", "distinct", "where", "and", "or", "by") AndAlso Not (i + 1 < t.Count AndAlso t(i + 1).Is("(")) Then k = New Tok("Q"c, k.T, k.Sp)
            If k.K = "V"c AndAlso k.T.StartsWith("@@") Then
                Dim v = k.T.Substring(2).ToLowerInvariant()
                ' @@VERSION and @@SERVERNAME are fixed texts, and any other @@ variable,
                ' @@TRANCOUNT and @@ERROR included, becomes 0; @@ROWCOUNT is the count as it stood
                ' when the statement was rewritten, not read when the statement runs as in SQL
                ' Server.
                Dim rep = If(v = "fetch_status", "@__fetch_status", If(v = "rowcount", eng.LastCount.ToString(), If(v = "identity", "LAST_INSERT_ID()",
                    If(v = "version", "'Microsoft SQL Server 2008 R2 (stand-in)'", If(v = "servername", "'STANDIN'", If(v = "spid", "CONNECTION_ID()", "0"))))))
                r.AddRange(Lex(rep)) : r(r.Count - 1).Sp = k.Sp : i += 1 : Continue While
            End If
            If k.Is("db_name") AndAlso i + 2 < t.Count AndAlso t(i + 1).Is("(") AndAlso t(i + 2).Is(")") Then
                r.Add(New Tok("S"c, eng.DbName, k.Sp)) : i += 3 : Continue While
            End If
            ' The argument is dropped, so IDENT_CURRENT('t') gives this connection's last inserted
            ' id for any table, where SQL Server gives the last identity of t from any session.
            If k.Is("scope_identity", "ident_current") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("(") Then
                r.Add(New Tok("W"c, "LAST_INSERT_ID", k.Sp)) : r.Add(New Tok("O"c, "(", False)) : i = CloseOf(t, i + 1) : r.Add(New Tok("O"c, ")", False)) : i += 1 : Continue While
            End If
            If k.Is("object_id") AndAlso i + 3 < t.Count AndAlso t(i + 1).Is("(") AndAlso t(i + 2).K = "S"c Then
                Dim c = CloseOf(t, i + 1)
                r.AddRange(Lex(Catalogs.ObjectId(t(i + 2).T, eng)))
                i = c + 1 : Continue While
            End If
            If (k.K = "W"c OrElse k.K = "Q"c) AndAlso Not (r.Count > 0 AndAlso r(r.Count - 1).Is(".")) Then
                ' gather a dotted name
                Dim parts As New List(Of String) From {k.T}, j = i + 1
                While j < t.Count AndAlso t(j).Is(".") AndAlso Not t(j).Sp
                    If j + 1 < t.Count AndAlso (t(j + 1).K = "W"c OrElse t(j + 1).K = "Q"c OrElse t(j + 1).Is("*")) AndAlso Not t(j + 1).Sp Then
                        parts.Add(t(j + 1).T) : j += 2
                    Else
                        parts.Add("") : j += 1
                    End If
                End While
                If parts.Count > 1 Then
                    Dim cat = Catalogs.Resolve(parts, eng)
                    If cat IsNot Nothing Then
                        Dim ct = Lex(cat) : ct(0).Sp = k.Sp : r.AddRange(ct)
                        ' an alias is needed after a derived table
                        If Not HasAlias(t, j) Then r.Add(New Tok("Q"c, parts(parts.Count - 1)))
                        i = j : Continue While
                    End If
                    ' Only dbo and empty parts are dropped: db..t becomes db.t, but sales.t keeps
                    ' sales, which MariaDB reads as a database rather than as a schema of the
                    ' current one.
                    Dim keep = parts.Where(Function(p, idx) idx = parts.Count - 1 OrElse (p <> "" AndAlso Not p.Equals("dbo", StringComparison.OrdinalIgnoreCase))).ToList()
                    For x = 0 To keep.Count - 1
                        If x > 0 Then r.Add(New Tok("O"c, ".", False))
                        r.Add(If(keep(x) = "*", New Tok("O"c, "*", False), New Tok(If(keep(x).StartsWith("#") OrElse Not Regex.IsMatch(keep(x), "^[A-Za-z_][A-Za-z0-9_]*$"), "Q"c, t(i).K), keep(x), x = 0 AndAlso k.Sp)))
                    Next
                    i = j : Continue While
                End If
                Dim single_ = Catalogs.Resolve(parts, eng)
                If single_ IsNot Nothing AndAlso Not (i > 0 AndAlso t(i - 1).Is("table", "into", "exists")) Then
                    Dim ct = Lex(single_) : ct(0).Sp = k.Sp : r.AddRange(ct)
                    If Not HasAlias(t, i + 1) Then r.Add(New Tok("Q"c, k.T))
                    i += 1 : Continue While
                End If
            End If
            r.Add(k) : i += 1
        End While
        Return r
    End Function

    Private Function HasAlias(t As List(Of Tok), j As Integer) As Boolean
        Return j < t.Count AndAlso (t(j).Is("as") OrElse ((t(j).K = "W"c OrElse t(j).K = "Q"c) AndAlso Not Bound.Contains(t(j).T)))
    End Function

    ''' <summary>SQL Server functions that MariaDB lacks or reads differently.</summary>
    Function Funcs(t As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < t.Count
            Dim k = t(i)
            If k.K = "W"c AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("(") AndAlso Not (i > 0 AndAlso t(i - 1).Is(".", "as")) Then
                Dim c = CloseOf(t, i + 1)
                Dim inner = Funcs(Sub_(t, i + 2, c - 1))
                Dim a = SplitTop(inner, 0, inner.Count - 1)
                Dim s = Function(x As Integer) If(x < a.Count, Render(a(x)), "")
                Dim rep As String = Nothing
                Select Case k.T.ToLowerInvariant()
                    Case "isnull" : rep = "IFNULL(" & s(0) & ", " & s(1) & ")"
                    Case "getdate", "sysdatetime" : rep = "NOW(3)"
                    Case "getutcdate" : rep = "UTC_TIMESTAMP(3)"
                    Case "len" : rep = "CHAR_LENGTH(RTRIM(" & s(0) & "))"
                    ' LENGTH counts utf8mb4 bytes, so DATALENGTH(N'abc') gives 3 here and 6 in SQL
                    ' Server.
                    Case "datalength" : rep = "LENGTH(" & s(0) & ")"
                    Case "charindex" : rep = "LOCATE(" & String.Join(", ", a.Select(Function(x) Render(x))) & ")"
                    ' Currency signs and commas fail this pattern, so ISNUMERIC('$1') and
                    ' ISNUMERIC('1,000') give 0 here and 1 in SQL Server.
                    Case "isnumeric" : rep = "(CAST(" & s(0) & " AS CHAR) REGEXP '^[[:space:]]*[-+]?([0-9]+[.]?[0-9]*|[.][0-9]+)([eE][-+]?[0-9]+)?[[:space:]]*$')"
                    ' When the number is wider than the length, LPAD cuts it, so STR(12345, 3)
                    ' gives '123' where SQL Server gives '***'.
                    Case "str" : rep = "LPAD(CAST(ROUND(" & s(0) & ", " & If(a.Count > 2, s(2), "0") & ") AS DECIMAL(38," & If(a.Count > 2, s(2), "0") & ")), " & If(a.Count > 1, s(1), "10") & ", ' ')"
                    Case "char", "nchar" : If a.Count = 1 AndAlso Not (i > 0 AndAlso t(i - 1).Is("as")) Then rep = "CHAR(" & s(0) & " USING utf8mb4)"
                    Case "space" : rep = "REPEAT(' ', " & s(0) & ")"
                    Case "replicate" : rep = "REPEAT(" & s(0) & ", " & s(1) & ")"
                    Case "substring" : rep = "SUBSTRING(" & s(0) & ", " & s(1) & ", " & s(2) & ")"
                    Case "newid" : rep = "UUID()"
                    ' Always the fixed 'dbo', where SQL Server gives the actual login or user
                    ' name.
                    Case "user_name", "suser_sname", "suser_name" : rep = "'dbo'"
                    ' Any argument is ignored: DB_NAME(id) gives the current database, not the
                    ' name of database id.
                    Case "db_name" : rep = "DATABASE()"
                    Case "square" : rep = "POW(" & s(0) & ", 2)"
                    Case "ceiling" : rep = "CEILING(" & s(0) & ")"
                    Case "dateadd"
                        ' A unit missing from Units, such as microsecond or nanosecond, throws on
                        ' this lookup, while SQL Server accepts it.
                        Dim u = Units(a(0)(0).T)
                        rep = If(u = "MICROSECOND", "DATE_ADD(" & s(2) & ", INTERVAL (" & s(1) & ")*1000 MICROSECOND)", "DATE_ADD(" & s(2) & ", INTERVAL (" & s(1) & ") " & u & ")")
                    Case "datediff"
                        Dim u = Units(a(0)(0).T), x = s(1), y = s(2)
                        Select Case u
                            Case "YEAR" : rep = "(YEAR(" & y & ") - YEAR(" & x & "))"
                            Case "QUARTER" : rep = "((YEAR(" & y & ")*4+QUARTER(" & y & ")) - (YEAR(" & x & ")*4+QUARTER(" & x & ")))"
                            Case "MONTH" : rep = "((YEAR(" & y & ")*12+MONTH(" & y & ")) - (YEAR(" & x & ")*12+MONTH(" & x & ")))"
                            Case "DAY" : rep = "(TO_DAYS(" & y & ") - TO_DAYS(" & x & "))"
                            ' TIMESTAMPDIFF counts whole units while SQL Server counts boundaries
                            ' crossed: from 10:59 to 11:00 is 1 hour there and 0 here, weeks are
                            ' whole 7-day spans, and millisecond gives microseconds, 1000 times
                            ' SQL Server's figure.
                            Case Else : rep = "TIMESTAMPDIFF(" & u & ", " & x & ", " & y & ")"
                        End Select
                    Case "datepart", "datename"
                        Dim p = a(0)(0).T.ToLowerInvariant()
                        ' DATENAME gives the same number as DATEPART here (3 for March, not
                        ' 'March'); WEEK uses MariaDB's default mode, so days before the year's
                        ' first Sunday are week 0 where SQL Server gives 1; millisecond maps to
                        ' MICROSECOND, giving 123000 for .123 where SQL Server gives 123.
                        Dim f = If(p = "dw" OrElse p = "weekday", "DAYOFWEEK", If(p = "dy" OrElse p = "dayofyear" OrElse p = "y", "DAYOFYEAR", If(p = "wk" OrElse p = "ww" OrElse p = "week", "WEEK", Units(p))))
                        rep = f & "(" & s(1) & ")"
                    Case "cast"
                        Dim ai = inner.FindLastIndex(Function(x) x.Is("as"))
                        If ai > 0 AndAlso inner(ai + 1).K = "W"c Then
                            Dim tn = inner(ai + 1).T, targ = If(ai + 2 < inner.Count AndAlso inner(ai + 2).Is("("), Render(Sub_(inner, ai + 3, CloseOf(inner, ai + 2) - 1)), Nothing)
                            Dim mt = MapType(tn, targ, True)
                            If mt IsNot Nothing Then rep = CastTo(Render(Sub_(inner, 0, ai - 1)), mt)
                        End If
                    Case "convert"
                        If a.Count >= 2 AndAlso a(0).Count > 0 AndAlso a(0)(0).K = "W"c Then
                            Dim tn = a(0)(0).T.ToLowerInvariant(), targ = If(a(0).Count > 2, Render(Sub_(a(0), 2, a(0).Count - 2)), Nothing)
                            Dim mt = MapType(tn, targ, True), style = If(a.Count > 2, CInt(Val(s(2))), -1)
                            If mt IsNot Nothing Then
                                ' Styles missing from DateStyles, 0 and 100 among them, fall
                                ' through to a plain cast, so a datetime converts as yyyy-mm-dd
                                ' hh:mi:ss.fff rather than SQL Server's mon dd yyyy hh:miAM.
                                If mt.StartsWith("CHAR") AndAlso DateStyles.ContainsKey(style) Then
                                    rep = "DATE_FORMAT(" & s(1) & ", '" & DateStyles(style) & "')"
                                    If targ IsNot Nothing AndAlso IsNumeric(targ) Then rep = "LEFT(" & rep & ", " & targ & ")"
                                ElseIf mt.StartsWith("DATE") AndAlso DateStyles.ContainsKey(style) Then
                                    rep = "CAST(STR_TO_DATE(" & s(1) & ", '" & DateStyles(style) & "') AS " & mt & ")"
                                Else
                                    rep = CastTo(s(1), mt)
                                End If
                            End If
                        End If
                End Select
                If rep IsNot Nothing Then
                    Dim rt = Lex(rep) : rt(0).Sp = k.Sp : r.AddRange(rt)
                Else
                    r.Add(k) : r.Add(t(i + 1)) : r.AddRange(inner) : r.Add(t(c))
                End If
                i = c + 1 : Continue While
            End If
            If k.Is("(") Then ' a parenthesised group without a function name
                Dim c = CloseOf(t, i)
                r.Add(k) : r.AddRange(Funcs(Sub_(t, i + 1, c - 1))) : If c > i Then r.Add(t(c))
                i = c + 1 : Continue While
            End If
            r.Add(k) : i += 1
        End While
        Return r
    End Function

    ''' <summary>CAST, reading d.m.y strings as SQL Server does with a Slovenian login.</summary>
    Function CastTo(x As String, mt As String) As String
        If mt = "SIGNED" OrElse mt = "UNSIGNED" Then Return "CAST(TRUNCATE(" & x & ", 0) AS " & mt & ")"   ' SQL Server truncates
        If Not mt.StartsWith("DATE") OrElse x.TrimStart().StartsWith("`") OrElse Regex.IsMatch(x.Trim(), "^[\w.`@]+$") Then Return "CAST(" & x & " AS " & mt & ")"
        Return "CAST(IF(CAST(" & x & " AS CHAR) REGEXP '^[0-9]{1,2}[.][0-9]{1,2}[.][0-9]{2,4}', STR_TO_DATE(" & x & ", IF(CAST(" & x & " AS CHAR) REGEXP '^[0-9]{1,2}[.][0-9]{1,2}[.][0-9]{4}', '%d.%m.%Y', '%d.%m.%y')), " & x & ") AS " & mt & ")"
    End Function

    ''' <summary>End index of the operand unit starting at i: a token, a call, a group, a dotted name, CASE..END.</summary>
    Private Function UnitEnd(t As List(Of Tok), i As Integer) As Integer
        Dim e = i
        If t(i).Is("case") Then
            Dim d = 0
            For j = i To t.Count - 1
                If t(j).Is("case") Then d += 1
                If t(j).Is("end") Then d -= 1 : If d = 0 Then Return j
            Next
            Return t.Count - 1
        End If
        If t(i).Is("(") Then e = CloseOf(t, i)
        While e + 2 < t.Count AndAlso t(e + 1).Is(".") AndAlso Not t(e + 1).Sp
            e += 2
        End While
        If e + 1 < t.Count AndAlso t(e + 1).Is("(") AndAlso (t(e).K = "W"c OrElse t(e).K = "Q"c) Then e = CloseOf(t, e + 1)
        Return e
    End Function

    Private Function Kind(term As List(Of Tok)) As Char ' S string, N number, ? unknown
        If term.Count = 0 Then Return "?"c
        If term.Count = 2 AndAlso term(0).Is("-", "+") AndAlso term(1).K = "N"c Then Return "N"c
        If term.Count = 1 Then Return If(term(0).K = "S"c, "S"c, If(term(0).K = "N"c, "N"c, "?"c))
        If term(0).Is("(") AndAlso CloseOf(term, 0) = term.Count - 1 Then Return Kind(Sub_(term, 1, term.Count - 2))
        If term.Any(Function(x) x.Is("*", "/", "%")) Then Return "N"c
        If term(0).K = "W"c AndAlso term(1).Is("(") AndAlso CloseOf(term, 1) = term.Count - 1 Then
            Select Case term(0).T.ToUpperInvariant()
                Case "CONCAT", "LEFT", "RIGHT", "SUBSTRING", "LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "REPLACE", "LPAD", "RPAD", "DATE_FORMAT", "REPEAT", "CHAR", "REVERSE"
                    Return "S"c
                Case "ROUND", "ABS", "SUM", "COUNT", "YEAR", "MONTH", "DAY", "CHAR_LENGTH", "LOCATE", "FLOOR", "CEILING", "TO_DAYS", "TIMESTAMPDIFF", "AVG", "POW", "LENGTH", "DAYOFWEEK", "DAYOFYEAR", "QUARTER", "WEEK"
                    Return "N"c
                Case "CAST"
                    Dim m = Render(term).ToUpperInvariant()
                    Return If(Regex.IsMatch(m, "AS CHAR(\(\d+\))?\)$"), "S"c, If(Regex.IsMatch(m, "AS (SIGNED|UNSIGNED|DECIMAL|DOUBLE)"), "N"c, "?"c))
                Case "IFNULL", "COALESCE"
                    Dim a = SplitTop(term, 2, term.Count - 2)
                    If a.Any(Function(x) Kind(x) = "S"c) Then Return "S"c
                    If a.Any(Function(x) Kind(x) = "N"c) Then Return "N"c
            End Select
        End If
        Return "?"c
    End Function

    ''' <summary>+ between strings becomes CONCAT; between numbers stays; unknown operands decide at run time.</summary>
    Function Plus(t As List(Of Tok)) As List(Of Tok)
        ' rewrite inside groups first
        Dim u As New List(Of Tok), i = 0
        While i < t.Count
            If t(i).Is("(") Then
                Dim c = CloseOf(t, i)
                u.Add(t(i)) : u.AddRange(Plus(Sub_(t, i + 1, c - 1))) : If c > i Then u.Add(t(c))
                i = c + 1
            ElseIf t(i).Is("case") Then
                ' rewrite pieces of CASE between its own keywords
                Dim e = UnitEnd(t, i)
                u.Add(t(i)) : u.AddRange(Plus(Sub_(t, i + 1, e - 1))) : u.Add(t(e))
                i = e + 1
            Else
                u.Add(t(i)) : i += 1
            End If
        End While
        If Not u.Any(Function(x) x.Is("+")) Then Return u
        ' split into segments at bounds, then into terms at + and -
        Dim r As New List(Of Tok), seg As New List(Of List(Of Tok)), ops As New List(Of String), cur As New List(Of Tok)
        Dim flush = Sub()
                        seg.Add(cur)
                        If ops.Count > 0 AndAlso ops.Contains("+") Then
                            Dim acc = seg(0), accK = Kind(seg(0))
                            For x = 1 To seg.Count - 1
                                Dim b = seg(x), bk = Kind(b)
                                Dim txt As String
                                If ops(x - 1) = "-" Then
                                    txt = Render(acc) & " - " & Render(b) : accK = "N"c
                                ElseIf accK = "N"c OrElse bk = "N"c Then
                                    txt = Render(acc) & " + " & Render(b) : accK = "N"c
                                ElseIf accK = "S"c OrElse bk = "S"c Then
                                    txt = "CONCAT(" & Render(acc) & ", " & Render(b) & ")" : accK = "S"c
                                Else
                                    txt = "CASE WHEN COLLATION(" & Render(acc) & ")='binary' OR COLLATION(" & Render(b) & ")='binary' THEN (" & Render(acc) & ") + (" & Render(b) & ") ELSE CONCAT(" & Render(acc) & ", " & Render(b) & ") END"
                                End If
                                acc = Lex(txt)
                            Next
                            If acc.Count > 0 Then acc(0).Sp = True
                            r.AddRange(acc)
                        Else
                            For x = 0 To seg.Count - 1
                                If x > 0 Then r.Add(New Tok("O"c, ops(x - 1)))
                                r.AddRange(seg(x))
                            Next
                        End If
                        seg = New List(Of List(Of Tok)) : ops = New List(Of String) : cur = New List(Of Tok)
                    End Sub
        i = 0
        While i < u.Count
            Dim k = u(i)
            If (k.K = "W"c AndAlso Bound.Contains(k.T) AndAlso Not k.Is("case") AndAlso Not (i + 1 < u.Count AndAlso u(i + 1).Is("("))) OrElse k.Is(",", "=", "<", ">", "<=", ">=", "<>", "!=", ";", ":=") Then
                flush() : r.Add(k) : i += 1 : Continue While
            End If
            If k.Is("+", "-") AndAlso cur.Count > 0 Then
                seg.Add(cur) : ops.Add(k.T) : cur = New List(Of Tok) : i += 1 : Continue While
            End If
            If cur.Count > 0 AndAlso Not cur(cur.Count - 1).Is("*", "/", "%", "||", "&", "|", "^", "~", "+", "-") AndAlso Not k.Is("*", "/", "%", "||", "&", "|", "^") Then
                flush() ' two operands in a row (an alias): a new segment
            End If
            Dim e = UnitEnd(u, i)
            cur.AddRange(Sub_(u, i, e)) : i = e + 1
        End While
        flush()
        Return r
    End Function

    ''' <summary>SELECT [DISTINCT] TOP n / TOP (n) [PERCENT] becomes LIMIT n at the end of that SELECT.</summary>
    Function Top(t As List(Of Tok)) As List(Of Tok)
        For i = 0 To t.Count - 2
            If t(i).Is("top") AndAlso i > 0 AndAlso t(i - 1).Is("select", "distinct", "update", "delete", "all") Then
                Dim nEnd = If(t(i + 1).Is("("), CloseOf(t, i + 1), i + 1)
                Dim n = Render(If(t(i + 1).Is("("), Sub_(t, i + 2, nEnd - 1), Sub_(t, i + 1, nEnd)))
                ' PERCENT drops the limit, so every row comes back, and WITH TIES is dropped, so
                ' exactly n rows come back without the tied ones SQL Server adds.
                Dim pct = nEnd + 1 < t.Count AndAlso t(nEnd + 1).Is("percent")
                If pct Then nEnd += 1
                Dim withTies = nEnd + 2 < t.Count AndAlso t(nEnd + 1).Is("with") AndAlso t(nEnd + 2).Is("ties")
                If withTies Then nEnd += 2
                ' the end of this SELECT: a closing parenthesis of an enclosing group or the end
                Dim d = 0, e = t.Count
                For j = nEnd + 1 To t.Count - 1
                    If t(j).Is("(") Then d += 1
                    If t(j).Is(")") Then d -= 1 : If d < 0 Then e = j : Exit For
                    If d = 0 AndAlso (t(j).Is("union", ";")) Then e = j : Exit For
                Next
                Dim r = Sub_(t, 0, i - 1)
                ' a LIMIT subquery after IN needs a derived table around it in MariaDB
                Dim st = t.FindLastIndex(i, Function(x) x.Is("select"))
                Dim wrap = st >= 2 AndAlso t(st - 1).Is("(") AndAlso t(st - 2).Is("in", "any", "all", "some") AndAlso Not pct
                If wrap Then r.InsertRange(st, Lex("SELECT * FROM ("))
                r.AddRange(Sub_(t, nEnd + 1, e - 1))
                If Not pct Then r.AddRange(Lex(" LIMIT " & n))
                If wrap Then r.AddRange(Lex(") AS _top" & i))
                r.AddRange(Sub_(t, e, t.Count - 1))
                Return Top(r)
            End If
        Next
        Return t
    End Function

    ''' <summary>Statement-level rewrites: SELECT INTO, DELETE t, UPDATE ... FROM, DDL.</summary>
    Function Statement(t As List(Of Tok)) As List(Of Tok)
        If t.Count = 0 Then Return t
        Dim f = t(0)
        If f.Is("select") Then
            Dim d = 0
            For i = 1 To t.Count - 2
                If t(i).Is("(") Then d += 1
                If t(i).Is(")") Then d -= 1
                If d = 0 AndAlso t(i).Is("into") AndAlso (t(i + 1).K = "W"c OrElse t(i + 1).K = "Q"c) Then
                    Dim e = i + 1
                    While e + 2 < t.Count AndAlso t(e + 1).Is(".") : e += 2 : End While
                    Dim r = Lex("CREATE TABLE") : r.AddRange(Sub_(t, i + 1, e)) : r.AddRange(Lex("AS"))
                    r.AddRange(Sub_(t, 0, i - 1)) : r.AddRange(Sub_(t, e + 1, t.Count - 1))
                    Return r
                End If
            Next
        ElseIf f.Is("delete") AndAlso t.Count > 1 AndAlso Not t(1).Is("from") Then
            Dim r = Sub_(t, 0, 0) : r.Add(New Tok("W"c, "FROM")) : r.AddRange(Sub_(t, 1, t.Count - 1)) : Return r
        ElseIf f.Is("update") Then
            Dim d = 0, setI = -1, fromI = -1, whereI = t.Count
            For i = 1 To t.Count - 1
                If t(i).Is("(") Then d += 1
                If t(i).Is(")") Then d -= 1
                If d = 0 AndAlso t(i).Is("set") AndAlso setI < 0 Then setI = i
                If d = 0 AndAlso t(i).Is("from") AndAlso setI > 0 AndAlso fromI < 0 Then fromI = i
                If d = 0 AndAlso t(i).Is("where") AndAlso fromI > 0 AndAlso whereI = t.Count Then whereI = i
            Next
            If fromI > 0 Then
                Dim target = Render(Sub_(t, 1, setI - 1)), fromPart = Sub_(t, fromI + 1, whereI - 1)
                Dim fromTxt = Render(fromPart)
                Dim mentions = False, fd = 0
                For Each x In fromPart
                    If x.Is("(") Then fd += 1
                    If x.Is(")") Then fd -= 1
                    If fd = 0 AndAlso (x.K = "W"c OrElse x.K = "Q"c) AndAlso x.T.Equals(target.Trim("`"c), StringComparison.OrdinalIgnoreCase) Then mentions = True
                Next
                Dim sets = SplitTop(t, setI + 1, fromI - 1)
                Dim setTxt = String.Join(", ", sets.Select(Function(s) If(s.Count > 1 AndAlso s(1).Is("="), target & "." & Render(s), Render(s))))
                Return Lex("UPDATE " & If(mentions, fromTxt, target & ", " & fromTxt) & " SET " & setTxt & " " & Render(Sub_(t, whereI, t.Count - 1)))
            End If
        ElseIf f.Is("create", "alter") AndAlso t.Count > 2 Then
            Return Ddl(t)
        ElseIf f.Is("drop") AndAlso t.Count > 2 AndAlso t(1).Is("index") Then
            ' DROP INDEX t.ix  /  DROP INDEX ix ON t
            If t.Count >= 5 AndAlso t(3).Is(".") Then Return Lex("DROP INDEX " & t(4).Out(False) & " ON " & t(2).Out(False))
            Return Clean(t)
        End If
        Return t
    End Function

    ''' <summary>A column definition list: types mapped, SQL Server's options removed.</summary>
    Private Function Columns(t As List(Of Tok), ByRef extra As String) As String
        Dim defs = SplitTop(t, 0, t.Count - 1)
        Dim out As New List(Of String), widths As New List(Of Integer)
        For Each d In defs
            Dim x = Clean(d)
            If x.Count = 0 Then Continue For
            If x(0).Is("constraint", "primary", "unique", "foreign", "check", "index", "key") Then
                out.Add(Render(x)) : widths.Add(0) : Continue For
            End If
            ' name type[(args)] rest
            Dim rest As New List(Of Tok), typ = ""
            Dim ti = 1
            If x.Count > 1 AndAlso x(1).Is("as") AndAlso Not (x.Count > 2 AndAlso x(2).K = "W"c AndAlso MapType(x(2).T, Nothing) IsNot Nothing) Then
                out.Add(x(0).Out(False) & " VARCHAR(255)") : widths.Add(1020) : Continue For   ' computed column: kept as a plain column
            End If
            If x.Count > 1 AndAlso (x(ti).K = "W"c OrElse x(ti).K = "Q"c) Then
                Dim args As String = Nothing, e = ti
                If ti + 1 < x.Count AndAlso x(ti + 1).Is("(") Then e = CloseOf(x, ti + 1) : args = Render(Sub_(x, ti + 2, e - 1))
                typ = If(MapType(x(ti).T, args), Render(Sub_(x, ti, e)))
                rest = Sub_(x, e + 1, x.Count - 1)
            End If
            Dim restTxt = Render(rest)
            ' The seed and step of IDENTITY(seed, step) are dropped, so numbering follows
            ' AUTO_INCREMENT's own start and step, where IDENTITY(100, 10) starts at 100 in SQL
            ' Server.
            Dim m = Regex.Match(restTxt, "\bidentity\s*(\([^)]*\))?", RegexOptions.IgnoreCase)
            If m.Success Then
                restTxt = restTxt.Remove(m.Index, m.Length) & " AUTO_INCREMENT"
                If Not extra.Contains("KEY (" & x(0).Out(False)) Then extra &= ", KEY (" & x(0).Out(False) & ")"
            End If
            restTxt = Regex.Replace(restTxt, "\bconstraint\s+\S+\s+(?=default\b)", "", RegexOptions.IgnoreCase)
            restTxt = Regex.Replace(restTxt, "\browguidcol\b|\bsparse\b", "", RegexOptions.IgnoreCase)
            Dim w = 0
            Dim vm = Regex.Match(typ, "^VARCHAR\((\d+)\)$")
            If vm.Success Then w = CInt(vm.Groups(1).Value) * 4
            out.Add(x(0).Out(False) & " " & typ & " " & restTxt) : widths.Add(w)
        Next
        ' keep the row under MariaDB's 64 KB: the widest varchars become TEXT
        While widths.Sum() > 60000
            Dim k = widths.IndexOf(widths.Max())
            out(k) = Regex.Replace(out(k), " VARCHAR\(\d+\)", " TEXT") : widths(k) = 0
        End While
        Return String.Join(", ", out)
    End Function

    ''' <summary>Removes CLUSTERED, WITH (...), ON [PRIMARY], TEXTIMAGE_ON, COLLATE x, ASC in keys stays.</summary>
    Function Clean(t As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < t.Count
            If t(i).Is("clustered", "nonclustered") Then i += 1 : Continue While
            If t(i).Is("collate") AndAlso i + 1 < t.Count Then i += 2 : Continue While
            If t(i).Is("with") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("(") Then i = CloseOf(t, i + 1) + 1 : Continue While
            If t(i).Is("textimage_on") AndAlso i + 1 < t.Count Then i += 2 : Continue While
            If t(i).Is("include") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("(") Then i = CloseOf(t, i + 1) + 1 : Continue While
            If t(i).Is("on") AndAlso i + 1 < t.Count AndAlso (t(i + 1).T.Equals("primary", StringComparison.OrdinalIgnoreCase) AndAlso (t(i + 1).K = "Q"c OrElse i + 2 >= t.Count OrElse Not t(i + 2).Is("key"))) Then i += 2 : Continue While
            If t(i).Is("not") AndAlso i + 2 < t.Count AndAlso t(i + 1).Is("for") AndAlso t(i + 2).Is("replication") Then i += 3 : Continue While
            r.Add(t(i)) : i += 1
        End While
        Return r
    End Function

    Private Function Ddl(t As List(Of Tok)) As List(Of Tok)
        Dim isCreate = t(0).Is("create")
        If isCreate AndAlso t(1).Is("table") Then
            Dim o = t.FindIndex(Function(x) x.Is("("))
            If o < 0 Then Return t
            Dim c = CloseOf(t, o), extra = ""
            Dim cols = Columns(Sub_(t, o + 1, c - 1), extra)
            Return Lex(Render(Sub_(t, 0, o - 1)) & " (" & cols & extra & ")")
        End If
        If isCreate AndAlso (t(1).Is("index") OrElse t(2).Is("index") OrElse (t.Count > 3 AndAlso t(3).Is("index"))) Then Return Clean(t)
        If t(0).Is("alter") AndAlso t(1).Is("table") Then
            Dim i = 3
            While i < t.Count AndAlso t(i).Is(".") : i += 2 : End While
            If i >= t.Count Then Return t
            Dim head = Render(Sub_(t, 0, i - 1))
            If t(i).Is("with") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("check", "nocheck") Then i += 2
            If t(i).Is("check", "nocheck") Then Return Lex("SELECT 0 FROM DUAL WHERE 1=0")   ' CHECK CONSTRAINT x: constraints are always checked
            Dim act = t(i)
            If act.Is("add") Then
                Dim body = Clean(Sub_(t, i + 1, t.Count - 1))
                ' ADD [CONSTRAINT x] DEFAULT v FOR col
                Dim fi = body.FindIndex(Function(x) x.Is("for"))
                Dim di = body.FindIndex(Function(x) x.Is("default"))
                If di >= 0 AndAlso fi > di AndAlso (di = 0 OrElse body(0).Is("constraint")) Then
                    Return Lex(head & " ALTER COLUMN " & body(fi + 1).Out(False) & " SET DEFAULT " & Render(Sub_(body, di + 1, fi - 1)))
                End If
                If body(0).Is("constraint", "primary", "unique", "foreign", "check") Then Return Lex(head & " ADD " & Render(body))
                If body(0).Is("column") Then body.RemoveAt(0)
                Dim extra = ""
                Dim cols = Columns(body, extra)
                Return Lex(head & " ADD (" & cols & ")" & extra.Replace(", KEY", ", ADD KEY"))
            ElseIf act.Is("alter") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("column") Then
                Dim body = Clean(Sub_(t, i + 2, t.Count - 1)), extra = ""
                Return Lex(head & " MODIFY COLUMN " & Columns(body, extra))
            ElseIf act.Is("drop") Then
                Dim body = Sub_(t, i + 1, t.Count - 1)
                If body.Count > 0 AndAlso body(0).Is("column") Then body.RemoveAt(0)
                ' Any named constraint is kept, not only defaults: dropping a foreign key or
                ' unique constraint does nothing here, while SQL Server removes it.
                If body.Count > 0 AndAlso body(0).Is("constraint") Then
                    ' a default constraint has no name here: nothing to drop
                    Return Lex("SELECT 0 FROM DUAL WHERE 1=0")
                End If
                Return Lex(head & " " & String.Join(", ", SplitTop(body, 0, body.Count - 1).Select(Function(x) "DROP COLUMN " & Render(x))))
            End If
        End If
        Return t
    End Function
End Module
