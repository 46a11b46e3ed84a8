' SQL Server's catalogs as derived tables over MariaDB's information_schema and the stand-in's
' own list of procedures, functions and synonyms (master.standin_modules).
Public Module Catalogs
    Private Function Q(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Private Function Oid(schemaExpr As String, nameExpr As String) As String
        Return "(CRC32(CONCAT(LOWER(" & schemaExpr & "),'.',LOWER(" & nameExpr & "))) & 2147483647)"
    End Function

    Function Objects(db As String) As String
        ' Every row reports schema_id 1 and parent_object_id 0, foreign keys included, and
        ' modify_date only repeats create_date, which is NULL for procedures, functions and
        ' foreign keys; in SQL Server a foreign key's parent is its table and modify_date moves on
        ' ALTER.
        Return "(SELECT x.name, x.object_id, x.object_id AS id, x.type, x.type AS xtype, 1 AS schema_id, 0 AS parent_object_id, 0 AS parent_obj, 1 AS uid, " &
            "CASE x.type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' WHEN 'SN' THEN 'SYNONYM' WHEN 'P' THEN 'SQL_STORED_PROCEDURE' ELSE 'SQL_SCALAR_FUNCTION' END AS type_desc, " &
            "x.create_date, x.create_date AS modify_date, x.create_date AS crdate FROM (" &
            "SELECT COALESCE(s.name, t.TABLE_NAME) AS name, " & Oid("t.TABLE_SCHEMA", "t.TABLE_NAME") & " AS object_id, " &
            "CASE WHEN t.TABLE_TYPE='VIEW' THEN IF(s.name IS NULL,'V','SN') ELSE 'U' END AS type, t.CREATE_TIME AS create_date " &
            "FROM information_schema.TABLES t LEFT JOIN master.standin_modules s ON s.db=t.TABLE_SCHEMA AND s.name=t.TABLE_NAME AND s.kind='SN' WHERE t.TABLE_SCHEMA=" & Q(db) &
            " UNION ALL SELECT m.name, " & Oid("m.db", "m.name") & ", m.kind, NULL FROM master.standin_modules m WHERE m.db=" & Q(db) & " AND (m.kind<>'SN' OR NOT EXISTS (SELECT 1 FROM information_schema.TABLES v WHERE v.TABLE_SCHEMA=m.db AND v.TABLE_NAME=m.name))" &
            " UNION ALL SELECT f.CONSTRAINT_NAME, " & Oid("f.CONSTRAINT_SCHEMA", "f.CONSTRAINT_NAME") & ", 'F', NULL FROM information_schema.REFERENTIAL_CONSTRAINTS f WHERE f.CONSTRAINT_SCHEMA=" & Q(db) & ") x)"
    End Function

    Private Function SqlType() As String
        Return "CASE WHEN c.DATA_TYPE='varchar' THEN 'nvarchar' WHEN c.DATA_TYPE='char' THEN 'nchar' WHEN c.DATA_TYPE IN ('text','mediumtext','longtext') THEN 'nvarchar' " &
            "WHEN c.DATA_TYPE='decimal' AND c.NUMERIC_PRECISION=19 AND c.NUMERIC_SCALE=4 THEN 'money' WHEN c.DATA_TYPE='double' THEN 'float' WHEN c.DATA_TYPE='float' THEN 'real' " &
            "WHEN c.DATA_TYPE IN ('blob','mediumblob','longblob') THEN 'varbinary' WHEN c.DATA_TYPE='datetime' THEN 'datetime' ELSE c.DATA_TYPE END"
    End Function

    Function Columns(db As String, sys As Boolean) As String
        ' TABLE_SCHEMA is always 'dbo' and the MariaDB database name appears as TABLE_CATALOG,
        ' whereas SQL Server reports each column's real schema.
        Return "(SELECT c.TABLE_SCHEMA AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, c.TABLE_NAME, c.COLUMN_NAME, (c.ORDINAL_POSITION + 0) AS ORDINAL_POSITION, c.COLUMN_DEFAULT, c.IS_NULLABLE, " &
            SqlType() & " AS DATA_TYPE, CASE WHEN c.DATA_TYPE IN ('text','mediumtext','longtext','blob','mediumblob','longblob') THEN -1 ELSE CAST(c.CHARACTER_MAXIMUM_LENGTH AS SIGNED) END AS CHARACTER_MAXIMUM_LENGTH, " &
            "c.CHARACTER_OCTET_LENGTH, c.NUMERIC_PRECISION, c.NUMERIC_SCALE, c.DATETIME_PRECISION, c.CHARACTER_SET_NAME, c.COLLATION_NAME, " &
            "c.COLUMN_NAME AS name " & If(sys, ", " & Oid("c.TABLE_SCHEMA", "c.TABLE_NAME") & " AS object_id, " & Oid("c.TABLE_SCHEMA", "c.TABLE_NAME") & " AS id, c.ORDINAL_POSITION AS column_id, c.ORDINAL_POSITION AS colid, " &
            "COALESCE(c.CHARACTER_MAXIMUM_LENGTH, c.NUMERIC_PRECISION) AS max_length, COALESCE(c.CHARACTER_MAXIMUM_LENGTH, c.NUMERIC_PRECISION) AS length, c.NUMERIC_PRECISION AS `precision`, c.NUMERIC_SCALE AS scale, " &
            "(c.IS_NULLABLE='YES') AS isnullable, (c.EXTRA LIKE '%auto_increment%') AS is_identity ", "") & "FROM information_schema.COLUMNS c WHERE c.TABLE_SCHEMA=" & Q(db) & ")"
    End Function

    ''' <summary>A dotted catalog name (sysobjects, sys.objects, db..sysobjects, db.INFORMATION_SCHEMA.COLUMNS, ...) as a derived table.</summary>
    Function Resolve(parts As List(Of String), eng As Engine) As String
        Dim p = parts.Select(Function(x) x.ToLowerInvariant()).ToList()
        Dim db = eng.DbName
        Dim last = p(p.Count - 1), schema = If(p.Count > 1, p(p.Count - 2), "")
        If p.Count >= 3 AndAlso p(0) <> "" Then db = parts(0)
        If p.Count = 2 AndAlso schema <> "sys" AndAlso schema <> "information_schema" AndAlso schema <> "dbo" Then Return Nothing
        Select Case If(schema = "sys" OrElse schema = "information_schema", schema & ".", "") & last
            Case "sysobjects", "sys.objects", "sys.all_objects" : Return Objects(db)
            Case "sys.tables" : Return "(SELECT * FROM " & Objects(db) & " o WHERE o.type='U')"
            Case "sys.views" : Return "(SELECT * FROM " & Objects(db) & " o WHERE o.type='V')"
            Case "sys.procedures" : Return "(SELECT * FROM " & Objects(db) & " o WHERE o.type='P')"
            Case "sys.foreign_keys"
                Return "(SELECT f.CONSTRAINT_NAME AS name, " & Oid("f.CONSTRAINT_SCHEMA", "f.CONSTRAINT_NAME") & " AS object_id, " & Oid("f.CONSTRAINT_SCHEMA", "f.TABLE_NAME") & " AS parent_object_id, " &
                    Oid("f.CONSTRAINT_SCHEMA", "f.REFERENCED_TABLE_NAME") & " AS referenced_object_id, 'F' AS type FROM information_schema.REFERENTIAL_CONSTRAINTS f WHERE f.CONSTRAINT_SCHEMA=" & Q(db) & ")"
            Case "sys.synonyms"
                Return "(SELECT m.name, m.params AS base_object_name, " & Oid("m.db", "m.name") & " AS object_id, 'SN' AS type FROM master.standin_modules m WHERE m.db=" & Q(db) & " AND m.kind='SN')"
            Case "syscolumns", "sys.columns" : Return Columns(db, True)
            Case "information_schema.columns" : Return Columns(db, False)
            Case "information_schema.tables"
                Return "(SELECT TABLE_SCHEMA AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, TABLE_NAME, IF(TABLE_TYPE='VIEW','VIEW','BASE TABLE') AS TABLE_TYPE FROM information_schema.TABLES WHERE TABLE_SCHEMA=" & Q(db) & ")"
            Case "sys.indexes", "sysindexes"
                Return "(SELECT INDEX_NAME AS name, " & Oid("TABLE_SCHEMA", "TABLE_NAME") & " AS object_id, " & Oid("TABLE_SCHEMA", "TABLE_NAME") & " AS id, TABLE_NAME AS table_name, " &
                    "(INDEX_NAME='PRIMARY') AS is_primary_key, (MIN(NON_UNIQUE)=0) AS is_unique, IF(INDEX_NAME='PRIMARY',1,2) AS type, IF(INDEX_NAME='PRIMARY','CLUSTERED','NONCLUSTERED') AS type_desc " &
                    "FROM information_schema.STATISTICS WHERE TABLE_SCHEMA=" & Q(db) & " GROUP BY TABLE_SCHEMA, TABLE_NAME, INDEX_NAME)"
            Case "sys.databases", "sysdatabases"
                ' Every database reports the same collation and state ONLINE, and database_id
                ' comes from a hash of the name, so it need not match SQL Server's numbering and
                ' two names may share one id.
                Return "(SELECT SCHEMA_NAME AS name, (CRC32(LOWER(SCHEMA_NAME)) & 32767) AS database_id, (CRC32(LOWER(SCHEMA_NAME)) & 32767) AS dbid, 'Slovenian_CI_AS' AS collation_name, 0 AS state, 'ONLINE' AS state_desc " &
                    "FROM information_schema.SCHEMATA WHERE SCHEMA_NAME NOT IN ('mysql','performance_schema','information_schema','sys'))"
        End Select
        Return Nothing
    End Function

    ''' <summary>OBJECT_ID('[db].[dbo].[name]') as a scalar subquery.</summary>
    Function ObjectId(arg As String, eng As Engine) As String
        Dim parts = Rw.Lex(arg).Where(Function(t) t.K = "W"c OrElse t.K = "Q"c OrElse t.Is(".")).ToList()
        Dim names As New List(Of String), cur = ""
        For Each t In parts
            If t.Is(".") Then names.Add(cur) : cur = "" Else cur = t.T
        Next
        names.Add(cur)
        Dim db = If(names.Count >= 3 AndAlso names(0) <> "", names(0), eng.DbName)
        Return "(SELECT o.object_id FROM " & Objects(db) & " o WHERE o.name=" & Q(names(names.Count - 1)) & " LIMIT 1)"
    End Function
End Module
