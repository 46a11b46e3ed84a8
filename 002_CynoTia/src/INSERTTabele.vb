''' <summary>
''' Builds SQL INSERT statements that list no columns, from a list of name/value pairs. Each value
''' is formatted once, in _MojInsObj, and then pasted as text into the VALUES list. The table's own
''' column order comes from a query that returns no rows, "where 1=2". For each column, the matching
''' pair is looked up with ASCANclasses._ASCAN, and a column with no pair gets
''' mDic._INSERTVrniDefaultVrednost for its type. _MojINSERT runs the statement or queues it, while
''' _MojINSERTVrniNiz only returns it and caches one table's columns in static variables between
''' calls.
''' </summary>
Module INSERTTabele


    REM   _Sifra --> objekt ime. _Sifra kot objekt ime.
    REM   _Vrednost --> objekt vrednost.
    REM   _bOvejci --> NIZ=zapre z apostrofi, STEVILA POPRAVI 3,4 --> 3.4, DATUM=ne zapre z apostrofi, BREZ=ne zapre z apostrofi.
    Public Class _MojInsObj
        ''' <summary>
        ''' Field name; it is matched against table column names through ToUpper.
        ''' </summary>
        Public _sSifra As String
        ''' <summary>
        ''' Finished SQL literal, concatenated verbatim into VALUES, so any quoting must already be
        ''' applied here.
        ''' </summary>
        Public _sVrednost As String

        ''' <summary>
        ''' Formats the value by kind: Stevilo turns "3,4" into "3.4", and Niz wraps the result of
        ''' mDic._VrniSQLNiz in apostrophes.
        ''' </summary>
        Public Sub New(ByVal _Sifra As String, ByVal _Vrednost As String, Optional ByVal _bOvejci As TipOvejci = TipOvejci.Brez)
            Me._sSifra = _Sifra
            If _bOvejci = TipOvejci.Niz Then
                Me._sVrednost = "'" & mDic._VrniSQLNiz(_Vrednost) & "'"
            ElseIf _bOvejci = TipOvejci.Stevilo Then
                Me._sVrednost = Replace(_Vrednost, ",", ".")
            ElseIf _bOvejci = TipOvejci.Datum Then
                ' Datum and Brez keep the value exactly as given, so the caller supplies any
                ' quoting or date format.
                Me._sVrednost = _Vrednost
            Else
                Me._sVrednost = _Vrednost
            End If
        End Sub
    End Class

    REM   (Sifra je ime polja, Type je tip v bazi)
    Public Class _MojInsStruc
        Public _sSifra As String
        ''' <summary>
        ''' Column data type; the default value for a column with no pair is chosen from its Name.
        ''' </summary>
        Public _xType As System.Type

        Public Sub New(ByVal _Sifra As String, ByVal _Type As System.Type)
            Me._sSifra = _Sifra
            Me._xType = _Type
        End Sub
    End Class

    ''' <summary>
    ''' Selects the formatting branch in the _MojInsObj constructor; Brez is the default there.
    ''' </summary>
    Public Enum TipOvejci
        Stevilo = 0
        Niz = 1
        Datum = 2
        Brez = 3
    End Enum

    REM _objArrInsertSQL se uporablja tujši odvisnosti prihrane vrednosti,  se pravi če se updatira če se štava, se jo ne začno vpisovati savards.

    Public Function _MojINSERT(ByVal _sImeTabele As String, ByVal _aPolje As System.Collections.ArrayList, Optional ByVal _sTipBaze As String = "P", Optional ByRef _objArrInsertSQL() As String = Nothing) As Long
        ' Returns 1 when the statement is only appended to _objArrInsertSQL; otherwise returns the
        ' result of _ExecuteStoredProcedure. Duplicate names in _aPolje are removed first, so the
        ' caller's list is changed.
        Dim _sPrviDel As String = ""
        Dim i2 As Integer
        REM DOLOČANJE DATA SET
        Dim _DataTable As New DataTable
        REM DOLOČANJE SKALARJEV
        Dim _MojImePolja As String
        Dim _moXType As System.Type
        Dim _lVrn As Long

        REM če je polje dvakratiA, se izbriše eno, da vidva pri insertu ne bosta!!!
        Dim i As Integer, i3 As Integer, i4 As Integer
        Dim X3 As _MojInsObj
        Dim _pom1 As String
        Dim X4 As _MojInsObj
        Dim _pom2 As String

        ' VB evaluates For limits only once, so i3 and i4 track the shrinking count and the loops
        ' check them by hand.
        i3 = _aPolje.Count
        i4 = _aPolje.Count

        ' Walks from the end and, for each name, deletes earlier case-insensitive duplicates, so
        ' the last entry wins. Example: [A=1, B=2, a=3] gives [B=2, a=3].
        For i = _aPolje.Count - 1 To 0 Step -1
            If i > (i3 - 1) Then
                Exit For
            End If
            X3 = _aPolje(i)
            _pom1 = X3._sSifra
            For i2 = 0 To i4 - 1 Step 1
                If i2 > (i4 - 1) Then
                    Exit For
                End If
                X4 = _aPolje(i2)
                _pom2 = X4._sSifra
                ' i2 < i restricts removal to entries before the current one, so the current entry
                ' is never compared with itself.
                If _pom2.ToUpper = _pom1.ToUpper And i2 < i Then
                    _aPolje.RemoveAt(i2)
                    ' The removal shifts the current entry one slot left, and i2 is stepped back
                    ' so the element that moved into slot i2 is still checked.
                    i = i - 1
                    i3 = i3 - 1
                    i4 = i4 - 1
                    i2 = i2 - 1
                    If i2 > (i4 - 1) Then
                        Exit For
                    End If
                End If
            Next i2
            If i > (i3 - 1) Then
                Exit For
            End If
        Next i

        REM===================================================
        REM===================================================
        REM ----------------UGOTOVLJAVANJE VREDNOSTI SQL ARAH
        REM===================================================
        REM===================================================
        REM ----------------UGOTOVLJAVANJE VREDNOSTI SQL

        Using HDABaza As New HDABase(_sTipBaze, 120)
            REM DOLOČANJE TABELE
            If AppVars._gsProvider = "SQL" Then
                ' With the SQL provider, the schema query is passed as a VARCHAR(4000) parameter
                ' to _spDTVrniRecords instead of being run directly.
                HDABaza._sSQL = "_spDTVrniRecords"
                HDABaza._InitializeCommand()
                HDABaza._AddParameter("sSQL", "VARCHAR", 4000, "select * from " & _sImeTabele & " where 1=2")
                HDABaza._FillDataTableParm(_DataTable)
            Else
                HDABaza._sSQL = "select * from " & _sImeTabele & " where 1=2"
                HDABaza._FillDataTable(_DataTable)
            End If

            ' Values are emitted in the DataTable column order, because the INSERT has no column
            ' list.
            For i = 0 To _DataTable.Columns.Count - 1
                _MojImePolja = _DataTable.Columns(i).ColumnName
                _moXType = _DataTable.Columns(i).DataType

                If _sPrviDel <> "" Then
                    _sPrviDel &= ", "
                End If
                REM NAMESTO _Ascan je moje rešitev.
                i2 = ASCANclasses._ASCAN(_aPolje, _MojImePolja.ToUpper, 0)
                ' -1 means no pair exists for this column, and the else branch uses the type
                ' default.
                If i2 <> -1 Then
                    ' On the SQL provider, the texts "True" and "False" become -1 and 0; other
                    ' providers get the text as it is.
                    If _aPolje(i2)._sVrednost = "True" Or _aPolje(i2)._sVrednost = "False" Then
                        If _aPolje(i2)._sVrednost = "False" Then
                            If AppVars._gsProvider = "SQL" Then
                                _sPrviDel &= "0"
                            Else
                                _sPrviDel = _sPrviDel & _aPolje(i2)._sVrednost
                            End If

                        Else
                            If AppVars._gsProvider = "SQL" Then
                                _sPrviDel &= "-1"
                            Else
                                _sPrviDel = _sPrviDel & _aPolje(i2)._sVrednost
                            End If
                        End If
                    Else
                        _sPrviDel = _sPrviDel & _aPolje(i2)._sVrednost
                    End If
                Else
                    REM ----------------ugotavljanje defaultnih vrednosti

                    _sPrviDel &= mDic._INSERTVrniDefaultVrednost(_moXType.Name)
                End If
            Next i

            ' A supplied array means the statement is only queued. ReDim Preserve and UBound need
            ' an existing array, which is why Nothing selects immediate execution.
            If Not _objArrInsertSQL Is Nothing Then
                ReDim Preserve _objArrInsertSQL(UBound(_objArrInsertSQL) + 1)
                _objArrInsertSQL(UBound(_objArrInsertSQL)) = "insert into " & _sImeTabele & " values(" & _sPrviDel & ")"
                _lVrn = 1
            Else
                HDABaza._sSQL = "insert into  " & _sImeTabele & " values(" & _sPrviDel & ")"
                _lVrn = HDABaza._ExecuteStoredProcedure()
            End If

        End Using

        ' Released after the Using block, because the table is needed only for its column list.
        _DataTable.Clear()
        _DataTable.Dispose()
        _DataTable = Nothing

        _MojINSERT = _lVrn
    End Function

    ''' <summary>
    ''' Returns the INSERT text without running it. Unlike _MojINSERT, it neither removes duplicate
    ''' names nor converts "True"/"False".
    ''' </summary>
    Public Function _MojINSERTVrniNiz(ByVal _sImeTabele As String, ByVal _aPolje As System.Collections.ArrayList, Optional ByVal _sTipBaze As String = "P", Optional ByVal _bZaporedjeVBazi As Boolean = False) As String
        Dim _sPrviDel As String = ""
        Dim i2 As Integer
        Dim i As Integer
        REM DOLOČANJE SKALARJEV
        Dim _MojImePolja As String
        Dim _moXType As System.Type

        ' These statics persist across all calls and hold the column names and types of the last
        ' table queried.
        Static _sImeTabeleStatic As String = ""
        Static _xInfoStruc As New System.Collections.ArrayList

        ' Reuses the cached columns only when the table name equals the previous one; a different
        ' table clears and refills the cache.
        If _xInfoStruc.Count > 0 And _sImeTabeleStatic = _sImeTabele Then
            Dim _iPrejsnji As Integer = -1
            For i = 0 To _xInfoStruc.Count - 1
                _MojImePolja = _xInfoStruc(i)._sSifra
                _moXType = _xInfoStruc(i)._xType
                If _sPrviDel <> "" Then
                    _sPrviDel &= ", "
                End If
                REM NAMESTO _Ascan je moje rešitev.
                If _bZaporedjeVBazi = True Then
                    ' With _bZaporedjeVBazi, the search starts just after the previous match, so
                    ' pairs must follow the column order. A pair listed before the previous match
                    ' is not found and that column gets its default.
                    i2 = ASCANclasses._ASCAN(_aPolje, _MojImePolja.ToUpper, _iPrejsnji + 1)
                Else
                    i2 = ASCANclasses._ASCAN(_aPolje, _MojImePolja.ToUpper, 0)
                End If
                If i2 <> -1 Then
                    _sPrviDel = _sPrviDel & _aPolje(i2)._sVrednost
                    _iPrejsnji = i2
                Else
                    REM ----------------ugotavljanje defaultnih vrednosti
                    _sPrviDel &= mDic._INSERTVrniDefaultVrednost(_moXType.Name)
                End If
            Next i
            _MojINSERTVrniNiz = "insert into " & _sImeTabele & " values(" & _sPrviDel & ")"
        Else
            ' The name is stored before the columns are read, so the next call with the same table
            ' takes the cached branch.
            _sImeTabeleStatic = _sImeTabele
            _xInfoStruc.Clear()

            REM===================================================
            REM===================================================
            REM----------------UGOTOVLJAVANJE VREDNOSTI SQL
            REM===================================================
            REM===================================================
            Using HDABaza As Object = New HDABase(_sTipBaze, 120)
                REM DOLOČANJE TABELE
                HDABaza._sSQL = "select * from " & _sImeTabele & " where 1=2"
                HDABaza._FillDataReader()
                Dim _iPrejsnji As Integer = -1

                ' Each column is appended to the cache and used for the statement in the same
                ' pass.
                For i = 0 To CType(HDABaza._objDataReader.FieldCount - 1, Integer)
                    _xInfoStruc.Add(New _MojInsStruc(HDABaza._objDataReader.GetName(i), HDABaza._objDataReader.GetFieldType(i)))
                    _MojImePolja = HDABaza._objDataReader.GetName(i)
                    _moXType = HDABaza._objDataReader.GetFieldType(i)
                    If _sPrviDel <> "" Then
                        _sPrviDel &= ", "
                    End If
                    REM NAMESTO _Ascan je moje rešitev.
                    If _bZaporedjeVBazi = True Then
                        i2 = ASCANclasses._ASCAN(_aPolje, _MojImePolja.ToUpper, _iPrejsnji + 1)
                    Else
                        i2 = ASCANclasses._ASCAN(_aPolje, _MojImePolja.ToUpper, 0)
                    End If
                    If i2 <> -1 Then
                        _sPrviDel = _sPrviDel & _aPolje(i2)._sVrednost
                        _iPrejsnji = i2
                    Else
                        REM ----------------ugotavljanje defaultnih vrednosti
                        _sPrviDel &= mDic._INSERTVrniDefaultVrednost(_moXType.Name)
                    End If
                Next i
                ' Returning inside Using still disposes HDABaza.
                Return "insert into " & _sImeTabele & " values(" & _sPrviDel & ")"
            End Using
        End If
    End Function

End Module
