' Checks whether a goods code or a customer code still appears in any table from a fixed list, and
' builds a 13-digit EAN code from a 12-digit one. _Kontrola_prometa picks the table list from the
' upper-cased _sSifrant and runs one count query per table, each through its own HDABase. It stops
' at the first nonzero count. For customers it may end with a ledger query, which needs the global
' _gsCilj set before it and cleared after it. A False result from the checks shows a warning, but
' a False caused by an exception does not. _IzracunEan13Kode uses no database.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Excel
Partial Module Ostalo
    ''' <summary>
    ''' Returns True when _sSifra has a zero count in every table checked for _sSifrant. Returns
    ''' False when any count is nonzero or any step throws. The comparison with "BLAGO" and
    ''' "STRANKE" goes through UCase, so "blago" also selects the goods tables. Any other _sSifrant
    ''' runs no query and returns True. Apart from the return value, a nonzero count leads to a call
    ''' to _MojMsg.
    ''' </summary>
    Public Function _Kontrola_prometa(ByVal _sSifra As String, ByVal _sSifrant As String) As Boolean

        ' Holds the count from the latest query. Each branch of the chains below goes deeper only
        ' while this is 0, so every next query starts from 0 and keeps 0 if its reader has no
        ' rows.
        Dim _iStevilo As Integer
        ' Set to True inside the Try before any branch. After that, only a nonzero count or the
        ' Catch turns it back to False.
        Dim _bVrni As Boolean = False
        Dim _sBaza As String = ""
        ' Filled only in the customer branch, from _VARGLOB. When it stays empty, the ledger table
        ' KNJ is not checked.
        Dim _sBazaBU As String = ""
        ' Every query below puts the code between single quotes. Doubling each quote keeps a code
        ' that contains an apostrophe from ending the SQL literal early. Without this, such a code
        ' would make the query fail, and the Catch would then return False.
        Dim _sSifraSql As String = Replace(_sSifra, "'", "''")
        ' All the work, including the message box, sits inside the Try. An error in any query, in
        ' the Split of _gsBaza or in _MojMsg therefore ends in the Catch with a False result.
        Try

            If _sBaza <> "" And _sSifrant = "STRANKE" Then

            End If

            ' This default is what an unknown _sSifrant returns: neither If below matches, no
            ' table is read, and the caller gets True.
            _bVrni = True
            ' Goods branch. Twelve tables are checked in this order: CS_skupaj, skupaj, skupajpre,
            ' skupajpon, skupajdob, skupajnard, skupajnark, skupajnal, skupajzah, skupajh,
            ' skupajinv and normativ. Each check is nested in the Else of the one before. A table
            ' added to the list must go into the innermost Else so that it runs only after all
            ' earlier counts were 0.
            If UCase(_sSifrant) = "BLAGO" Then
                ' Set to 0 before the first goods query, so a reader with no row leaves a zero
                ' count.
                _iStevilo = 0
                _bVrni = True
                ' Every query gets a fresh HDABase("P", 120) in its own Using block, so each
                ' helper is disposed before the next table is queried. Every goods and customer
                ' table uses these same arguments, except KNJ.
                Using _HdaPomozna As New HDABase("P", 120)
                    ' count(*) yields one row holding the number of matching rows. In every goods
                    ' table the code is compared on sifrablaga.
                    _HdaPomozna._sSQL = "select count(*) from CS_skupaj where sifrablaga='" & _sSifraSql & "'"
                    _HdaPomozna._FillDataReader()
                    ' With no row, _iStevilo keeps the 0 it had, and the table counts as unused.
                    If _HdaPomozna._objDataReader.HasRows = True Then
                        _HdaPomozna._objDataReader.Read()
                        ' The reader value is an Object and is converted to Integer implicitly.
                        ' The same conversion repeats in every block.
                        _iStevilo = _HdaPomozna._objDataReader(0)
                    End If
                End Using
                ' Example: a count of 3 in CS_skupaj sets the result to False and skips the other
                ' 11 goods tables. Only a 0 leads into the Else and on to the next query.
                If _iStevilo <> 0 Then
                    _bVrni = False
                Else
                    ' The later goods queries repeat the same pattern. Each one runs only after
                    ' the table before it had a zero count.
                    Using _HdaPomozna As New HDABase("P", 120)
                        _HdaPomozna._sSQL = "select count(*) from skupaj where sifrablaga='" & _sSifraSql & "'"
                        _HdaPomozna._FillDataReader()
                        If _HdaPomozna._objDataReader.HasRows = True Then
                            _HdaPomozna._objDataReader.Read()
                            _iStevilo = _HdaPomozna._objDataReader(0)
                        End If
                    End Using
                    If _iStevilo <> 0 Then
                        _bVrni = False
                    Else
                        Using _HdaPomozna As New HDABase("P", 120)
                            _HdaPomozna._sSQL = "select count(*) from skupajpre where sifrablaga='" & _sSifraSql & "'"
                            _HdaPomozna._FillDataReader()
                            If _HdaPomozna._objDataReader.HasRows = True Then
                                _HdaPomozna._objDataReader.Read()
                                _iStevilo = _HdaPomozna._objDataReader(0)
                            End If
                        End Using
                        If _iStevilo <> 0 Then
                            _bVrni = False
                        Else
                            Using _HdaPomozna As New HDABase("P", 120)
                                _HdaPomozna._sSQL = "select count(*) from skupajpon where sifrablaga='" & _sSifraSql & "'"
                                _HdaPomozna._FillDataReader()
                                If _HdaPomozna._objDataReader.HasRows = True Then
                                    _HdaPomozna._objDataReader.Read()
                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                End If
                            End Using
                            If _iStevilo <> 0 Then
                                _bVrni = False
                            Else
                                Using _HdaPomozna As New HDABase("P", 120)
                                    _HdaPomozna._sSQL = "select count(*) from skupajdob where sifrablaga='" & _sSifraSql & "'"
                                    _HdaPomozna._FillDataReader()
                                    If _HdaPomozna._objDataReader.HasRows = True Then
                                        _HdaPomozna._objDataReader.Read()
                                        _iStevilo = _HdaPomozna._objDataReader(0)
                                    End If
                                End Using
                                If _iStevilo <> 0 Then
                                    _bVrni = False
                                Else
                                    Using _HdaPomozna As New HDABase("P", 120)
                                        _HdaPomozna._sSQL = "select count(*) from skupajnard where sifrablaga='" & _sSifraSql & "'"
                                        _HdaPomozna._FillDataReader()
                                        If _HdaPomozna._objDataReader.HasRows = True Then
                                            _HdaPomozna._objDataReader.Read()
                                            _iStevilo = _HdaPomozna._objDataReader(0)
                                        End If
                                    End Using
                                    If _iStevilo <> 0 Then
                                        _bVrni = False
                                    Else
                                        Using _HdaPomozna As New HDABase("P", 120)
                                            _HdaPomozna._sSQL = "select count(*) from skupajnark where sifrablaga='" & _sSifraSql & "'"
                                            _HdaPomozna._FillDataReader()
                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                _HdaPomozna._objDataReader.Read()
                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                            End If
                                        End Using
                                        If _iStevilo <> 0 Then
                                            _bVrni = False
                                        Else
                                            Using _HdaPomozna As New HDABase("P", 120)
                                                _HdaPomozna._sSQL = "select count(*) from skupajnal where sifrablaga='" & _sSifraSql & "'"
                                                _HdaPomozna._FillDataReader()
                                                If _HdaPomozna._objDataReader.HasRows = True Then
                                                    _HdaPomozna._objDataReader.Read()
                                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                                End If
                                            End Using
                                            If _iStevilo <> 0 Then
                                                _bVrni = False
                                            Else
                                                Using _HdaPomozna As New HDABase("P", 120)
                                                    _HdaPomozna._sSQL = "select count(*) from skupajzah where sifrablaga='" & _sSifraSql & "'"
                                                    _HdaPomozna._FillDataReader()
                                                    If _HdaPomozna._objDataReader.HasRows = True Then
                                                        _HdaPomozna._objDataReader.Read()
                                                        _iStevilo = _HdaPomozna._objDataReader(0)
                                                    End If
                                                End Using
                                                If _iStevilo <> 0 Then
                                                    _bVrni = False
                                                Else
                                                    Using _HdaPomozna As New HDABase("P", 120)
                                                        _HdaPomozna._sSQL = "select count(*) from skupajh where sifrablaga='" & _sSifraSql & "'"
                                                        _HdaPomozna._FillDataReader()
                                                        If _HdaPomozna._objDataReader.HasRows = True Then
                                                            _HdaPomozna._objDataReader.Read()
                                                            _iStevilo = _HdaPomozna._objDataReader(0)
                                                        End If
                                                    End Using
                                                    If _iStevilo <> 0 Then
                                                        _bVrni = False
                                                    Else
                                                        Using _HdaPomozna As New HDABase("P", 120)
                                                            _HdaPomozna._sSQL = "select count(*) from skupajinv where sifrablaga='" & _sSifraSql & "'"
                                                            _HdaPomozna._FillDataReader()
                                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                                _HdaPomozna._objDataReader.Read()
                                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                                            End If
                                                        End Using
                                                        If _iStevilo <> 0 Then
                                                            _bVrni = False
                                                        Else
                                                            Using _HdaPomozna As New HDABase("P", 120)
                                                                ' normativ is matched on two columns. A code that
                                                                ' appears only as PODSIFRA therefore still gives a
                                                                ' nonzero count and blocks deletion.
                                                                _HdaPomozna._sSQL = "select count(*) from normativ where sifrablaga='" & _sSifraSql & "'" + "  OR PODSIFRA='" & _sSifraSql & "'"
                                                                _HdaPomozna._FillDataReader()
                                                                If _HdaPomozna._objDataReader.HasRows = True Then
                                                                    _HdaPomozna._objDataReader.Read()
                                                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                                                End If
                                                            End Using
                                                            ' This is the last goods check. A 0 here keeps the
                                                            ' True from above, which means all twelve tables had
                                                            ' no rows for this code.
                                                            If _iStevilo <> 0 Then
                                                                _bVrni = False
                                                            End If
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


            End If


            ' Customer branch. Seventeen tables are checked in this order: AVANSI, dobavnica,
            ' nracun, GRUPPROC, CENIKKUP, HRACUN, IZDAJA, izdajapro, nalog, OBRINT, prejem,
            ' prejemm, prejempro, prenos, ZAHTEVNICA, pREDRACUN and PONUDBA. The chain stops at
            ' the first nonzero count. KNJ follows under the condition at the end of the branch.
            If UCase(_sSifrant) = "STRANKE" Then
                ' Read before any query, but the value is used only after all seventeen counts
                ' came back 0.
                _sBazaBU = _VARGLOB("BAZAKNJ", "S", Nothing, False)
                ' This reset makes the first customer query start from 0, which the no-row case
                ' relies on.
                _iStevilo = 0
                _bVrni = True
                Using _HdaPomozna As New HDABase("P", 120)
                    ' Most customer tables compare the code on stranka. GRUPPROC and CENIKKUP
                    ' below use kupec instead.
                    _HdaPomozna._sSQL = "select count(*) from AVANSI where stranka='" & _sSifraSql & "'"
                    _HdaPomozna._FillDataReader()
                    If _HdaPomozna._objDataReader.HasRows = True Then
                        _HdaPomozna._objDataReader.Read()
                        _iStevilo = _HdaPomozna._objDataReader(0)
                    End If
                End Using
                If _iStevilo <> 0 Then
                    _bVrni = False
                Else
                    Using _HdaPomozna As New HDABase("P", 120)
                        _HdaPomozna._sSQL = "select count(*) from  dobavnica where stranka='" & _sSifraSql & "'"
                        _HdaPomozna._FillDataReader()
                        If _HdaPomozna._objDataReader.HasRows = True Then
                            _HdaPomozna._objDataReader.Read()
                            _iStevilo = _HdaPomozna._objDataReader(0)
                        End If
                    End Using
                    If _iStevilo <> 0 Then
                        _bVrni = False
                    Else
                        Using _HdaPomozna As New HDABase("P", 120)
                            _HdaPomozna._sSQL = "select count(*) from  nracun where stranka='" & _sSifraSql & "'"
                            _HdaPomozna._FillDataReader()
                            If _HdaPomozna._objDataReader.HasRows = True Then
                                _HdaPomozna._objDataReader.Read()
                                _iStevilo = _HdaPomozna._objDataReader(0)
                            End If
                        End Using
                        If _iStevilo <> 0 Then
                            _bVrni = False
                        Else
                            Using _HdaPomozna As New HDABase("P", 120)
                                ' The column here is kupec, not stranka, and the same holds for
                                ' CENIKKUP next.
                                _HdaPomozna._sSQL = "select count(*) from  GRUPPROC where kupec='" & _sSifraSql & "'"
                                _HdaPomozna._FillDataReader()
                                If _HdaPomozna._objDataReader.HasRows = True Then
                                    _HdaPomozna._objDataReader.Read()
                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                End If
                            End Using
                            If _iStevilo <> 0 Then
                                _bVrni = False
                            Else
                                Using _HdaPomozna As New HDABase("P", 120)
                                    _HdaPomozna._sSQL = "select count(*) from  CENIKKUP where kupec='" & _sSifraSql & "'"
                                    _HdaPomozna._FillDataReader()
                                    If _HdaPomozna._objDataReader.HasRows = True Then
                                        _HdaPomozna._objDataReader.Read()
                                        _iStevilo = _HdaPomozna._objDataReader(0)
                                    End If
                                End Using
                                If _iStevilo <> 0 Then
                                    _bVrni = False
                                Else
                                    Using _HdaPomozna As New HDABase("P", 120)
                                        _HdaPomozna._sSQL = "select count(*) from  HRACUN where stranka='" & _sSifraSql & "'"
                                        _HdaPomozna._FillDataReader()
                                        If _HdaPomozna._objDataReader.HasRows = True Then
                                            _HdaPomozna._objDataReader.Read()
                                            _iStevilo = _HdaPomozna._objDataReader(0)
                                        End If
                                    End Using
                                    If _iStevilo <> 0 Then
                                        _bVrni = False
                                    Else
                                        Using _HdaPomozna As New HDABase("P", 120)
                                            _HdaPomozna._sSQL = "select count(*) from  IZDAJA where stranka='" & _sSifraSql & "'"
                                            _HdaPomozna._FillDataReader()
                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                _HdaPomozna._objDataReader.Read()
                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                            End If
                                        End Using
                                        If _iStevilo <> 0 Then
                                            _bVrni = False
                                        Else
                                            Using _HdaPomozna As New HDABase("P", 120)
                                                _HdaPomozna._sSQL = "select count(*) from  izdajapro where stranka='" & _sSifraSql & "'"
                                                _HdaPomozna._FillDataReader()
                                                If _HdaPomozna._objDataReader.HasRows = True Then
                                                    _HdaPomozna._objDataReader.Read()
                                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                                End If
                                            End Using
                                            If _iStevilo <> 0 Then
                                                _bVrni = False
                                            Else
                                                Using _HdaPomozna As New HDABase("P", 120)
                                                    _HdaPomozna._sSQL = "select count(*) from  nalog where stranka='" & _sSifraSql & "'"
                                                    _HdaPomozna._FillDataReader()
                                                    If _HdaPomozna._objDataReader.HasRows = True Then
                                                        _HdaPomozna._objDataReader.Read()
                                                        _iStevilo = _HdaPomozna._objDataReader(0)
                                                    End If
                                                End Using
                                                If _iStevilo <> 0 Then
                                                    _bVrni = False
                                                Else
                                                    Using _HdaPomozna As New HDABase("P", 120)
                                                        _HdaPomozna._sSQL = "select count(*) from  OBRINT where stranka='" & _sSifraSql & "'"
                                                        _HdaPomozna._FillDataReader()
                                                        If _HdaPomozna._objDataReader.HasRows = True Then
                                                            _HdaPomozna._objDataReader.Read()
                                                            _iStevilo = _HdaPomozna._objDataReader(0)
                                                        End If
                                                    End Using
                                                    If _iStevilo <> 0 Then
                                                        _bVrni = False
                                                    Else
                                                        Using _HdaPomozna As New HDABase("P", 120)
                                                            _HdaPomozna._sSQL = "select count(*) from  prejem where stranka='" & _sSifraSql & "'"
                                                            _HdaPomozna._FillDataReader()
                                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                                _HdaPomozna._objDataReader.Read()
                                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                                            End If
                                                        End Using
                                                        If _iStevilo <> 0 Then
                                                            _bVrni = False
                                                        Else
                                                            Using _HdaPomozna As New HDABase("P", 120)
                                                                _HdaPomozna._sSQL = "select count(*) from  prejemm where stranka='" & _sSifraSql & "'"
                                                                _HdaPomozna._FillDataReader()
                                                                If _HdaPomozna._objDataReader.HasRows = True Then
                                                                    _HdaPomozna._objDataReader.Read()
                                                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                                                End If
                                                            End Using
                                                            If _iStevilo <> 0 Then
                                                                _bVrni = False
                                                            Else
                                                                Using _HdaPomozna As New HDABase("P", 120)
                                                                    _HdaPomozna._sSQL = "select count(*) from  prejempro where stranka='" & _sSifraSql & "'"
                                                                    _HdaPomozna._FillDataReader()
                                                                    If _HdaPomozna._objDataReader.HasRows = True Then
                                                                        _HdaPomozna._objDataReader.Read()
                                                                        _iStevilo = _HdaPomozna._objDataReader(0)
                                                                    End If
                                                                End Using
                                                                If _iStevilo <> 0 Then
                                                                    _bVrni = False
                                                                Else
                                                                    Using _HdaPomozna As New HDABase("P", 120)
                                                                        _HdaPomozna._sSQL = "select count(*) from  prenos where stranka='" & _sSifraSql & "'"
                                                                        _HdaPomozna._FillDataReader()
                                                                        If _HdaPomozna._objDataReader.HasRows = True Then
                                                                            _HdaPomozna._objDataReader.Read()
                                                                            _iStevilo = _HdaPomozna._objDataReader(0)
                                                                        End If
                                                                    End Using
                                                                    If _iStevilo <> 0 Then
                                                                        _bVrni = False
                                                                    Else
                                                                        Using _HdaPomozna As New HDABase("P", 120)
                                                                            _HdaPomozna._sSQL = "select count(*) from  ZAHTEVNICA where stranka='" & _sSifraSql & "'"
                                                                            _HdaPomozna._FillDataReader()
                                                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                                                _HdaPomozna._objDataReader.Read()
                                                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                                                            End If
                                                                        End Using
                                                                    End If
                                                                    ' This test sits after the End If of the prenos
                                                                    ' Else, so it also runs when the prenos count was
                                                                    ' nonzero. In that case _iStevilo still holds the
                                                                    ' prenos count, so _bVrni is set False again and the
                                                                    ' remaining queries are skipped. The result is the
                                                                    ' same as with full nesting.
                                                                    If _iStevilo <> 0 Then
                                                                        _bVrni = False
                                                                    Else
                                                                        Using _HdaPomozna As New HDABase("P", 120)
                                                                            _HdaPomozna._sSQL = "select count(*) from  pREDRACUN where stranka='" & _sSifraSql & "'"
                                                                            _HdaPomozna._FillDataReader()
                                                                            If _HdaPomozna._objDataReader.HasRows = True Then
                                                                                _HdaPomozna._objDataReader.Read()
                                                                                _iStevilo = _HdaPomozna._objDataReader(0)
                                                                            End If
                                                                        End Using
                                                                        If _iStevilo <> 0 Then
                                                                            _bVrni = False
                                                                        Else
                                                                            Using _HdaPomozna As New HDABase("P", 120)
                                                                                _HdaPomozna._sSQL = "select count(*) from  PONUDBA where stranka='" & _sSifraSql & "'"
                                                                                _HdaPomozna._FillDataReader()
                                                                                If _HdaPomozna._objDataReader.HasRows = True Then
                                                                                    _HdaPomozna._objDataReader.Read()
                                                                                    _iStevilo = _HdaPomozna._objDataReader(0)
                                                                                End If
                                                                            End Using
                                                                            If _iStevilo <> 0 Then
                                                                                _bVrni = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' The ledger check runs only when a ledger value was configured and all seventeen
                ' counts were zero. _iStevilo is therefore 0 on entry, and it stays 0 if the
                ' reader returns no row.
                If _sBazaBU <> "" And _bVrni = True Then
                    ' The ledger target is _sBazaBU followed by the third and fourth ';'-separated
                    ' parts of _gsBaza. _gsBaza must have at least four parts. With fewer,
                    ' Split(...)(3) throws, the Catch below logs it, and the function returns False
                    ' without the ledger check.
                    _gsCilj = _sBazaBU + ";" + Split(_gsBaza, ";")(2) + ";" + Split(_gsBaza, ";")(3)
                    ' _ZapriConnectionBaza is called after _gsCilj is set and before the "C"
                    ' helper is built. This is the only query in the function that uses "C"
                    ' instead of "P", so keep this order when editing the block.
                    _ZapriConnectionBaza()
                    Using _HdaPomozna As New HDABase("C", 120)
                        ' KNJ is compared on stranka, like most customer tables.
                        _HdaPomozna._sSQL = "select count(*) from  KNJ where stranka='" & _sSifraSql & "'"
                        _HdaPomozna._FillDataReader()
                        If _HdaPomozna._objDataReader.HasRows = True Then
                            _HdaPomozna._objDataReader.Read()
                            _iStevilo = _HdaPomozna._objDataReader(0)
                        End If
                    End Using
                    ' On the normal path, _gsCilj is empty again before the function returns. It
                    ' holds the ledger target only while the KNJ query runs.
                    _gsCilj = ""
                    ' A nonzero KNJ count is the last way the customer result can turn False.
                    If _iStevilo <> 0 Then
                        _bVrni = False

                    End If
                End If

            End If

            ' Reached only when no exception occurred, so a False here always comes from a nonzero
            ' count.
            If Not _bVrni Then
                ' The text is built from two _Prevedi pieces with the raw _sSifra between them,
                ' not the quote-doubled copy. _sSifra is also passed again as a later argument to
                ' _MojMsg.
                _MojMsg(_Prevedi("Šifre ") & _sSifra & _Prevedi(" ne smeš brisati, ker ima promet!"), "Opozorilo!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, _sSifra, "")
            End If
        Catch ex As Exception
            ' Exceptions are logged and never rethrown. The caller gets False, and no warning is
            ' shown. A failure therefore returns False, the same as "use found", because the
            ' checks could not be completed.
            _HisLog(ex.Message + "/" + ex.ToString, False)
            _bVrni = False
        Finally

        End Try
        ' True means no use was found in the tables checked and no exception occurred.
        Return _bVrni
    End Function

    ''' <summary>
    ''' Appends one check digit to _sKoda12 and returns the longer string. For a 12-digit input, the
    ''' result is a 13-digit EAN-13 code. Example with "400638133393": the digits at odd positions
    ''' sum to 4+0+3+1+3+9 = 20, and those at even positions to 0+6+8+3+3+3 = 23. Then 23 * 3 + 20 =
    ''' 89, 89 Mod 10 = 9 and 10 - 9 = 1, so the function returns "4006381333931".
    ''' </summary>
    Public Function _IzracunEan13Kode(ByVal _sKoda12 As String) As String
        ' VB sets these locals to 0, so both sums start at zero without an explicit assignment.
        ' _iVsota1 collects the digits at odd positions and _iVsota2 those at even positions,
        ' counting from the left and starting at 1.
        Dim _iVsota1 As Integer, _iVsota2 As Integer, _i As Integer
        Dim _iZadnja As Integer
        ' Len of an empty string, or of Nothing, is 0. The loop then never runs, _iZadnja stays 0,
        ' and the result is "0".
        Dim _iDolzina As Integer = Len(_sKoda12)
        ' The loop walks from the last character to the first. The weight depends on the absolute
        ' position _i, not on the direction, so the sums equal those of a forward walk.
        For _i = _iDolzina To 1 Step -1
            ' Even positions get weight 3 in the formula below. For a 12-digit input these are the
            ' 2nd, 4th and so on up to the 12th digit.
            If _i Mod 2 = 0 Then
              ' CInt throws on a character that is not numeric. Nothing in this function catches
              ' it, so the exception reaches the caller.
              _iVsota2 = _iVsota2 + CInt((Mid(_sKoda12, _i, 1)))
            Else
                _iVsota1 = _iVsota1 + CInt(Mid(_sKoda12, _i, 1))
            End If
            ' Mod binds tighter than the minus, so this is 10 minus the remainder of the weighted
            ' sum, a value from 1 to 10. It is recomputed on every pass, but only the value after
            ' the last pass is used, when both sums are complete.
            _iZadnja = 10 - (_iVsota2 * 3 + _iVsota1) Mod 10
        Next
        ' A weighted sum that is a multiple of 10 gives 10. For example, "000000000000" sums to 0
        ' and 10 - 0 = 10, which becomes check digit 0 and gives the result "0000000000000".
        If _iZadnja = 10 Then
            _iZadnja = 0
        End If
        ' Str gives a leading space for a non-negative number, so Trim is needed for exactly one
        ' character to be appended.
        Return _sKoda12 & Trim(Str(_iZadnja))

    End Function


End Module
