Imports System.Net.Mail
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Data.SqlClient
Imports CynoTia.HDA

Partial Module MFunkcijeOS

    Public Sub UVOZI_IZ_MDB()
        ' dtMDB is the one buffer reused by every section. Each section fills it from an "A"
        ' connection, builds one INSERT per row from it, and then clears it before the next
        ' section reads into it.
        Dim dtMDB As New DataTable
        ' objTemp receives the list of source tables used by the KONTO section. If that listing
        ' fails, it stays this empty table and the KONTO loop runs zero times.
        Dim objTemp As New DataTable
        Dim OID As KnjSplosna
        ' objPosodobi is the progress window shown during the import. Its bar _objTrak is reset
        ' for each table to a range of 0 to that table's row count and moves up by one per
        ' inserted row. Its _objlblTekoce label names the table being copied.
        Dim objPosodobi As New PocakajTekst
        ' objTabele holds the result of each sys.synonyms check. It is replaced by a new DataTable
        ' before every check, so a check never sees columns or rows from an earlier query.
        Dim objTabele As New DataTable
        ' bBeriOK carries the outcome of the latest source read into the write block that follows.
        ' A failed read sets it False, so that block skips emptying its target. Each write block
        ' sets it back to True right after the check, so one failed read protects only its own
        ' table.
        Dim bBeriOK As Boolean = True
        ' The dialog object is created here and is closed and disposed near the end of the sub, on
        ' both the confirmed and the unconfirmed path.
        OID = New KnjSplosna
        OID._sTabelaDic = "UVOZI_IZ_MDB"
        ' Minimum is set once here. Each section afterwards only changes Value and Maximum.
        objPosodobi._objTrak.Minimum = 0
        objPosodobi._objTrak.Visible = True
        ' _Azuriraj runs after _sTabelaDic is assigned and before the "filemdb" field is
        ' prefilled, so the field value set next is not overwritten by this call.
        OID._Azuriraj()
        ' Prefills the "filemdb" field with what _NastNaziva returns for "BERI" under the key
        ' "FILEMDB" and the current user. This is the same key and user that the "PISI" call below
        ' passes the chosen value to.
        _VAR("filemdb", OID, _NastNaziva("BERI", "FILEMDB", _gsUporabnik, ""))
        ' ShowDialog is modal, so execution continues only after the dialog closes. Its Tag then
        ' tells how it was left.
        OID.ShowDialog()
        ' Only a Tag of "NAPREJ", in any letter case because of ToUpper, starts the import. Any
        ' other Tag skips to closing the windows and recomputing the year at the end of the sub.
        If OID.Tag.ToString.ToUpper = "NAPREJ" Then
            ' _VAR called with Nothing reads back the field as edited in the dialog. The result
            ' goes into the shared _gsACC.
            _gsACC = _VAR("filemdb", OID, Nothing)
            ' Hands the chosen value to _NastNaziva with "PISI" under the same "FILEMDB" key and
            ' user. It is the counterpart of the "BERI" call that prefilled the field.
            _NastNaziva("PISI", "FILEMDB", _gsUporabnik, _gsACC)
            objPosodobi._objlblOpis.Text = ""
            objPosodobi.Show()
            ' The shared connection object is cleared before the first "A" read. The KONTO section
            ' uses _objConnBaza only after objCom._OpenConnection, so it relies on that call
            ' assigning it again.
            _objConnBaza = Nothing
            'najprej uvozimo amortizacijske skupine
            objPosodobi._objlblTekoce.Text = "Uvažam amortizacijske skupine"
            ' Each section has this shape: one HDABase with "A" reads the whole source table into
            ' dtMDB, then a separate HDABase with "P" empties and refills the target table. The
            ' Using blocks dispose each object before the next one is created.
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from amskupine"
                    ' select * returns whatever columns the source table has. The loop below reads
                    ' columns by name, so a source table lacking one of them throws inside the
                    ' write Try, which ends that table's import after the delete has already run.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    ' A read error is shown and the import continues with the next step. Only in
                    ' this first section is dtMDB also cleared here, so the insert loop then has
                    ' no rows to process.
                    MessageBox.Show(ex.Message, _gsUporabnik)
                    bBeriOK = False
                    dtMDB.Clear()
                End Try
            End Using
            ' The bar goes back to zero with the row count as its maximum, so it reads full
            ' exactly when every row of this table has been inserted. An empty table gives a
            ' maximum of 0.
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    If bBeriOK Then
                        ' The target is emptied before inserting, so the import replaces rather
                        ' than merges rows. This happens only when the read succeeded, so the
                        ' target keeps its existing rows when the source could not be read.
                        objPisi._sSQL = "delete from amskupine"
                        objPisi._ExecuteStoredProcedure()
                    End If
                    ' bBeriOK is reset here so the next section's read starts from a clean state.
                    bBeriOK = True

                    ' All inserts of this table sit inside one Try. The first failing statement
                    ' shows its message and abandons the remaining rows, keeping those already
                    ' inserted, and the import moves on to the next table.
                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Text values are passed through _VrniSQLNiz and wrapped in single quotes.
                        ' Stopnja goes in unquoted as a number: JeNul supplies "0" as the
                        ' fallback, and a comma is turned into a point, so a value shown as 12,5
                        ' becomes the literal 12.5.
                        objPisi._sSQL = "INSERT INTO [amskupine] ([SifraAM], [OpisAM], [Stopnja],[KontoB],[KontoD]) " & _
                        " VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraAM.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!OpisAM.ToString) & "'," & _
                        JeNul(objVrstica!Stopnja, "0").ToString.Replace(",", ".") & "," & _
                        "'" & _VrniSQLNiz(objVrstica!KontoB.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!KontoD.ToString) & "')"
                        ' Each row is a separate statement executed on its own through
                        ' _ExecuteStoredProcedure.
                        objPisi._ExecuteStoredProcedure()
                        ' The bar advances only after the insert has run. After a failure it stops
                        ' short of Maximum for this table.
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            ' Clears the rows so the next fill does not add to this table's rows.
            dtMDB.Clear()
            'grupeos
            objPosodobi._objlblTekoce.Text = "Uvažam grupeos"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from grupeos"
                    ' grupeos follows the same read-then-replace pattern. From here on, a failed
                    ' read only sets bBeriOK False and does not clear dtMDB.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from grupeos"
                    ' Unlike the first section, the delete text is always assigned, but it is
                    ' executed only when the read succeeded.
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' The INTO keyword is left out here. T-SQL treats it as optional in
                        ' INSERT, so the statement has the same effect as the others.
                        objPisi._sSQL = "INSERT [grupeos]  ([SifraGR],[OpisGR]) " & _
                        " VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraGR.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!OpisGR.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            objPosodobi._objlblTekoce.Text = "Uvažam grupeos1"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from grupes1"
                    ' Source and target are both grupes1. Sifra and Naziv are copied as quoted
                    ' text.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from grupes1"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Both values pass through _VrniSQLNiz and are quoted, so every row
                        ' becomes a two-column text insert.
                        objPisi._sSQL = "INSERT INTO [grupes1]  ([Sifra],[Naziv]) " & _
                        "  VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Sifra.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'kjedi
            objPosodobi._objlblTekoce.Text = "Uvažam kjedi"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from kjedi"
                    ' kjedi is the first section with a date column. The read and the replace
                    ' rules are the same as above.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from kjedi"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Datum comes from _PretvoriV_SQLDatum(…, False) and is appended without
                        ' added quotes, so the helper's result must already be a valid SQL value.
                        ' Kosi gets the JeNul fallback of "0" and the comma-to-point conversion
                        ' used for every decimal in this sub.
                        objPisi._sSQL = "INSERT INTO [kjedi] ([SifraDI],[SifraSM],[SifraNH],[Tip],[Datum],[Kosi]) " & _
                        " VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraDI.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!SifraSM.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!SifraNH.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "'," & _
                        _PretvoriV_SQLDatum(objVrstica!Datum, False) & "," & _
                        JeNul(objVrstica!Kosi, "0").ToString.Replace(",", ".") & ")"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            objTabele.Clear()
            ' A fresh DataTable is used so the synonym query below starts with no columns or rows.
            objTabele = New DataTable
            'konte
            Using objTest As HDABase = New HDABase("P", 120)
                ' Looks for synonyms on the "P" side whose names begin with KONTO. The whole KONTO
                ' section runs only when none exists, so KONTO objects that are synonyms are left
                ' untouched. This query has no Catch here, so an error it raises propagates out of
                ' the sub.
                objTest._sSQL = "select * from sys.synonyms where left(name,5) =N'KONTO'"
                objTest._FillDataTable(objTabele)
            End Using
            If objTabele.Rows.Count = 0 Then
                ' The KONTO tables are not read by fixed name. Their names are discovered from the
                ' source's schema first.
                objPosodobi._objlblTekoce.Text = "Uvažam konte"
                Using objCom As HDABase = New HDABase("A", 120)
                    Try
                        'najprej preberem tabele iz mdb
                        objCom._OpenConnection()
                        ' GetOleDbSchemaTable with the Tables GUID and no restrictions returns one
                        ' row per source table or view, with TABLE_NAME and TABLE_TYPE columns. It
                        ' reads through _objConnBaza, which objCom._OpenConnection has just
                        ' opened, so these two calls must stay in this order.
                        objTemp = _objConnBaza.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik)
                    End Try
                End Using
                ' Each schema row is tested on its own. Several KONTO tables can be imported in
                ' one run, each into a target table of the same name.
                For Each objVrstica As DataRow In objTemp.Rows
                    'preden ju prebereer morem vedet da ko vstopam v prebivani tabel obstoja v mssql
                    If objVrstica("TABLE_TYPE").ToString = "TABLE" And objVrstica("TABLE_NAME").ToString.ToUpper.Contains("KONTO") And objVrstica("TABLE_NAME").ToString.Length = 7 Then
                        ' The buffer is cleared for each qualifying table so rows of one KONTO
                        ' table never reach another.
                        dtMDB.Clear()
                        Using objCom As HDABase = New HDABase("A", 120)
                            Try
                                'najprej preberem tabel iz mdb
                                objCom._sSQL = "select * from " & objVrstica("TABLE_NAME").ToString
                                ' The table name comes straight from the schema row, so the same
                                ' text is used for the read, the existence check, the CREATE, the
                                ' delete and the inserts.
                                objCom._FillDataTable(dtMDB)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                            End Try
                        End Using
                        Using objPisi As HDABase = New HDABase("P", 120)
                            Try
                                ' Counts objects of this name in sysobjects. _Izvedi_Sql returns
                                ' that count, and 0 means the target table must be created first.
                                objPisi._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='" & objVrstica("TABLE_NAME").ToString & "'"
                                If objPisi._Izvedi_Sql = 0 Then

                                    ' The created table has thirteen nullable columns. The insert
                                    ' below fills only the first seven, so Projekt through
                                    ' VrstaPosla stay NULL for imported rows.
                                    objPisi._sSQL = "CREATE TABLE [dbo].[" & objVrstica("TABLE_NAME").ToString & "](" & _
                                         "[Konto] [nvarchar](8) NULL," & _
                                         "[Naziv] [nvarchar](40) NULL," & _
                                         "[Tip] [nvarchar](1) NULL," & _
                                         "[Nacin] [nvarchar](10) NULL," & _
                                         "[Prenos] [nvarchar](1) NULL," & _
                                         "[DDV] [nvarchar](4) NULL," & _
                                         "[Deviza] [nvarchar](3) NULL," & _
                                         "[Projekt] [nvarchar](1) NULL," & _
                                         "[Sektor] [nvarchar](7) NULL," & _
                                         "[KontrolnaSkupina] [nvarchar](8) NULL," & _
                                         "[FinancInstrument] [nvarchar](7) NULL," & _
                                         "[AktivniPasivni] [nchar](1) NULL," & _
                                         "[VrstaPosla] [nvarchar](5) NULL" & _
                                         ") ON [PRIMARY]"
                                    objPisi._ExecuteStoredProcedure()
                                End If
                            Catch ex As Exception
                                ' A failed CREATE is only reported. The delete and inserts that
                                ' follow then fail on the missing table and are reported by their
                                ' own Catch.
                                MessageBox.Show(ex.Message, _gsUporabnik)
                            End Try
                        End Using
                        'počistim vse vrstce iz tabele ce ze so kaj zapisali
                        objPosodobi._objTrak.Value = 0
                        ' The progress range is set per KONTO table, so the bar restarts for each
                        ' one.
                        objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
                        Using objPisi As HDABase = New HDABase("P", 120)
                            Try
                                ' The same rule applies: the target is emptied only after a
                                ' successful read, and bBeriOK is reset before the inserts start.
                                objPisi._sSQL = "delete from [" & objVrstica("TABLE_NAME").ToString & "] "
                                If bBeriOK Then objPisi._ExecuteStoredProcedure()
                                bBeriOK = True
                                For Each objVrstica2 As DataRow In dtMDB.Rows
                                    ' All seven values are quoted text, including Tip and Prenos.
                                    ' The row variable is objVrstica2 because objVrstica still
                                    ' holds the schema row naming the table.
                                    objPisi._sSQL = "INSERT INTO [" & objVrstica("TABLE_NAME").ToString & "] ([Konto],[Naziv],[Tip],[Nacin],[Prenos],[DDV],[Deviza]) " & _
                                    " VALUES(" & _
                                    "'" & _VrniSQLNiz(objVrstica2!Konto.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!Naziv.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!Tip.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!Nacin.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!Prenos.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!DDV.ToString) & "'," & _
                                    "'" & _VrniSQLNiz(objVrstica2!Deviza.ToString) & "')"
                                    objPisi._ExecuteStoredProcedure()
                                    objPosodobi._objTrak.Value += 1

                                Next
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, _gsUporabnik)
                            End Try
                        End Using
                    End If
                Next
                ' Clears the last KONTO table's rows. When the synonym check skipped this block,
                ' dtMDB is already empty from the section before.
                dtMDB.Clear()
            End If
            'kontoamort
            objPosodobi._objlblTekoce.Text = "Uvažam KONTOAMORT"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from kontoamort"
                    ' KONTOAMORT is imported regardless of the KONTO synonym check above.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from kontoamort"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' konto, kontoAM and KontoPopNab are all copied as quoted text.
                        objPisi._sSQL = "INSERT INTO [KontoAmort]  ([konto],[kontoAM],[KontoPopNab]) " & _
                        " VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!konto.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!kontoAM.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!KontoPopNab.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'nacin konta
            objPosodobi._objlblTekoce.Text = "Uvažam NAČIN KONTA"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from nacinkonta"
                    ' nacinkonta follows the same pattern with two quoted text columns.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from nacinkonta"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Nacin and Opis are quoted text. A failing row ends this table, as
                        ' described for the first section.
                        objPisi._sSQL = "INSERT INTO [nacinkonta] ([Nacin],[Opis])  " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Nacin.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'nahajalisca
            objPosodobi._objlblTekoce.Text = "Uvažam NAHAJALIŠČA"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from nahajalisca"
                    ' nahajalisca is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from nahajalisca"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' SifraNH, OpisNH and StrMes all go in as quoted text.
                        objPisi._sSQL = "INSERT INTO [nahajalisca] ([SifraNH],[OpisNH],[StrMes]) " & _
                        " VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraNH.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!OpisNH.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!StrMes.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'obrdi
            objPosodobi._objlblTekoce.Text = "Uvažam obračun DI"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from obrdi"
                    ' obrdi holds twelve monthly pairs of values per year and code.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from obrdi"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Leto is appended as it is, without JeNul or quotes, so it must be a
                        ' non-null number for the statement to parse. The twelve Amort and twelve
                        ' Kosi values each default through JeNul to 0 and get the comma-to-point
                        ' conversion, giving 26 values for the 26 listed columns.
                        objPisi._sSQL = "INSERT INTO [obrdi]  ([Leto],[SifraDI],[Amort1],[Amort2],[Amort3],[Amort4],[Amort5],[Amort6],[Amort7],[Amort8]," & _
                        "[Amort9],[Amort10],[Amort11],[Amort12],[Kosi1],[Kosi2],[Kosi3],[Kosi4],[Kosi5],[Kosi6],[Kosi7],[Kosi8],[Kosi9],[Kosi10],[Kosi11],[Kosi12]) VALUES(" & _
                        objVrstica!Leto & "," & _
                        "'" & _VrniSQLNiz(objVrstica!SifraDI.ToString) & "'," & _
                        JeNul(objVrstica!Amort1, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort2, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort3, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort4, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort5, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort6, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort7, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort8, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort9, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort10, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort11, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort12, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi1, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi2, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi3, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi4, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi5, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi6, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi7, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi8, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi9, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi10, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi11, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi12, "0").ToString.Replace(",", ".") & ")"

                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'obros
            objPosodobi._objlblTekoce.Text = "Uvažam amortizacijske OBRAČUN OS"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from obros"
                    ' obros is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from obros"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' There are 15 columns: Leto unquoted as in obrdi, SifraOS quoted, twelve
                        ' converted Amort values, and TipAm as quoted text.
                        objPisi._sSQL = "INSERT INTO [obros]  ([Leto],[SifraOS],[Amort1],[Amort2],[Amort3],[Amort4],[Amort5],[Amort6]," & _
                        "[Amort7],[Amort8],[Amort9],[Amort10],[Amort11],[Amort12],[TipAm]) VALUES(" & _
                        objVrstica!Leto & "," & _
                        "'" & _VrniSQLNiz(objVrstica!SifraOS.ToString) & "'," & _
                        JeNul(objVrstica!Amort1, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort2, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort3, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort4, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort5, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort6, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort7, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort8, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort9, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort10, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort11, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Amort12, "0").ToString.Replace(",", ".") & "," & _
                        "'" & _VrniSQLNiz(objVrstica!TipAm.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'proginf
            objPosodobi._objlblTekoce.Text = "Uvažam PROGINF"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from proginf"
                    ' proginf is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from proginf"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Sifra is appended unquoted, so it must be a non-null number. The other
                        ' twenty columns are all quoted text through _VrniSQLNiz.
                        objPisi._sSQL = "INSERT INTO [proginf] ([Sifra],[Naziv1],[Naziv2],[Naslov],[Posta],[Kraj],[DUR],[Davcna]," & _
                        "[Regst],[Mat_st],[EMSO],[sifdejav],[tel],[fax],[email],[racun],[sklic_racun],[SifraDavcKontrol],[elekt_pr]," & _
                        "[PotPrenos],[Dodatno]) VALUES(" & _
                        objVrstica!Sifra & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv1.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv2.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naslov.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Posta.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Kraj.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!DUR.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Davcna.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Regst.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Mat_st.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!EMSO.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!sifdejav.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!tel.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!fax.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!email.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!racun.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!sklic_racun.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!SifraDavcKontrol.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!elekt_pr.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!PotPrenos.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Dodatno.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'registerdi
            objPosodobi._objlblTekoce.Text = "Uvažam REGISTER DI"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from registerdi"
                    ' registerdi feeds the RegisterOS and ZgodovinaOS copies made at the end, so
                    ' it must be imported before them.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from registerdi"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Two dates come from _PretvoriV_SQLDatum. NabVrednost and Kosi get the
                        ' comma-to-point conversion. Aktivno is multiplied by -1, so a stored -1
                        ' becomes 1 and 0 stays 0, which the final statements' aktivno=1 filter
                        ' depends on.
                        objPisi._sSQL = "INSERT INTO [RegisterDI] ([SifraDI],[NazivDI1],[NazivDI2],[DatPridob],[DatAktiv],[Proizvajalec]" & _
                        ",[Stranka],[Racun],[GrupaDI],[Konto],[AMSkupina],[NabVrednost],[Kosi],[Enota],[Aktivno],[StrMes]) " & _
                        "VALUES('" & _VrniSQLNiz(objVrstica!SifraDI.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!NazivDI1.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!NazivDI2.ToString) & "'," & _
                        _PretvoriV_SQLDatum(objVrstica!DatPridob, False) & "," & _
                        _PretvoriV_SQLDatum(objVrstica!DatAktiv, False) & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Proizvajalec.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Stranka.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Racun.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!GrupaDI.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Konto.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!AMSkupina.ToString) & "'," & _
                        JeNul(objVrstica!NabVrednost, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Kosi, "0").ToString.Replace(",", ".") & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Enota.ToString) & "'," & _
                        JeNul(objVrstica!Aktivno, 0) * (-1) & "," & _
                        "'" & _VrniSQLNiz(objVrstica!StrMes.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1

                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'registeros
            objPosodobi._objlblTekoce.Text = "Uvažam REGISTER OS"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from registeros"
                    ' registeros is read the same way, but its write block handles errors
                    ' differently.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count

            ' Here the delete has its own Try and each row has another. A failing row is reported
            ' and skipped while later rows still go in, every failure raises its own message box,
            ' and the bar advances for every row, failed or not.
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from registeros"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
                For Each objVrstica As DataRow In dtMDB.Rows
                    Try
                        ' There are 24 columns. Aktivno gets the same -1 to 1 sign flip as in
                        ' registerdi. letoizdelave uses JeNul with 0 and no comma conversion, and
                        ' NabVrednost and ProcPreostVred get the usual decimal conversion.
                        objPisi._sSQL = "INSERT INTO [RegisterOS] ([SifraOS],[NazivOS1],[NazivOS2],[DatPridob],[DatAktiv]," & _
                        "[Proizvajalec],[Stranka],[Racun],[GrupaOS],[StrMes],[Nahajalisce],[Konto],[AMSkupina],[NabVrednost]," & _
                        "[ProcPreostVred],[Aktivno],[SifPovezava],[OsnovnaSifraOS],[letoizdelave],[serijskast],[sklicdk],[kreditodaj]," & _
                    "[nazivkreditodaj],[stpogkredita]) " & _
                        " VALUES('" & _VrniSQLNiz(objVrstica!SifraOS.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!NazivOS1.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!NazivOS2.ToString) & "'," & _
                        _PretvoriV_SQLDatum(objVrstica!DatPridob, False) & "," & _
                        _PretvoriV_SQLDatum(objVrstica!DatAktiv, False) & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Proizvajalec.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Stranka.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Racun.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!GrupaOS.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!StrMes.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Nahajalisce.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Konto.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!AMSkupina.ToString) & "'," & _
                        JeNul(objVrstica!NabVrednost, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!ProcPreostVred, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Aktivno, 0) * (-1) & "," & _
                         "'" & _VrniSQLNiz(objVrstica!SifPovezava.ToString) & "'," & _
                         "'" & _VrniSQLNiz(objVrstica!osnovnasifraos.ToString) & "'," & _
                         JeNul(objVrstica!letoizdelave, 0) & "," & _
                         "'" & _VrniSQLNiz(objVrstica!serijskast.ToString) & "'," & _
                         "'" & _VrniSQLNiz(objVrstica!sklicdk.ToString) & "'," & _
                         "'" & _VrniSQLNiz(objVrstica!kreditodaj.ToString) & "'," & _
                         "'" & _VrniSQLNiz(objVrstica!nazivkreditodaj.ToString) & "'," & _
                         "'" & _VrniSQLNiz(objVrstica!stpogkredita.ToString) & "'" & _
                        ")"
                        objPisi._ExecuteStoredProcedure()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik)
                    End Try
                    objPosodobi._objTrak.Value += 1
                Next
            End Using
            dtMDB.Clear()
            'sektor
            objPosodobi._objlblTekoce.Text = "Uvažam SEKTOR"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from sektor"
                    ' sektor is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from sektor"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True
                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Sifra and Naziv are copied as quoted text.
                        objPisi._sSQL = "INSERT INTO [SEKTOR]([Sifra],[Naziv]) VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Sifra.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'stranke
            objTabele.Clear()
            objTabele = New DataTable
            Using objTest As HDABase = New HDABase("P", 120)
                ' The STRANKE section runs only when no synonym of exactly that name exists on the
                ' "P" side.
                objTest._sSQL = "select * from sys.synonyms where name =N'STRANKE'"
                objTest._FillDataTable(objTabele)
            End Using
            If objTabele.Rows.Count = 0 Then
                objPosodobi._objlblTekoce.Text = "Uvažam STRANKE"
                Using objCom As HDABase = New HDABase("A", 120)
                    Try
                        objCom._sSQL = "select * from stranke"
                        objCom._FillDataTable(dtMDB)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                    End Try
                End Using
                objPosodobi._objTrak.Value = 0
                objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
                Using objPisi As HDABase = New HDABase("P", 120)
                    Try
                        'ziherknet vse iz poprec. tabel
                        objPisi._sSQL = "delete from stranke"
                        If bBeriOK Then objPisi._ExecuteStoredProcedure()
                        bBeriOK = True
                        For Each objVrstica As DataRow In dtMDB.Rows
                            ' Most columns are quoted text. Valuta goes in as a bare number with 0
                            ' as the fallback. oznaka and Aktivna get the -1 to 1 sign flip, and
                            ' the remaining amounts get the comma-to-point conversion. DZapPog
                            ' comes from _PretvoriV_SQLDatum.
                            objPisi._sSQL = "INSERT INTO [Stranke] ([SIFRA],[PLACNIK],[NAZIV1],[naziv2],[Naslov],[POSTA],[KRAJ]," & _
                           "[RACUN],[Sklic],[Valuta],[Telefon],[Fax],[ProcRabata],[Dejavnost],[Skupina],[Opombe]," & _
                           "[Izjava],[Pogodba],[Davcnast],[Drzava],[Email],[Kontaktna],[Zavezanec],[Cenik],[Deviza]," & _
                           "[naziv3],[oznaka],[provizija],[promet],[placano],[tipcene],[potnik],[www],[Analitika]," & _
                           "[DZapPog],[Banka],[Aktivna],[Tipodpr],[NacinPlaci],[Rabat2],[TipStrank],[SifBan]," & _
                            "[VrstaPosla],[Sektor],[Opombe1],[Opombe2],[SaldoOdp]) " & _
                            "VALUES('" & _VrniSQLNiz(objVrstica!SIFRA.ToString) & "','" & _VrniSQLNiz(objVrstica!PLACNIK.ToString) & "','" & _
                               _VrniSQLNiz(objVrstica!NAZIV1.ToString) & "','" & _VrniSQLNiz(objVrstica!naziv2.ToString) & "','" & _
                               _VrniSQLNiz(objVrstica!Naslov.ToString) & "','" & _VrniSQLNiz(objVrstica!POSTA.ToString) & "','" & _
                               _VrniSQLNiz(objVrstica!KRAJ.ToString) & "','" & _VrniSQLNiz(objVrstica!RACUN.ToString) & "','" & _
                               _VrniSQLNiz(objVrstica!Sklic.ToString) & "'," & JeNul(objVrstica!Valuta, 0) & "," & _
                                "'" & _VrniSQLNiz(objVrstica!Telefon.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Fax.ToString) & "'," & _
                                JeNul(objVrstica!ProcRabata, "0").ToString.Replace(",", ".") & "," & _
                                "'" & _VrniSQLNiz(objVrstica!Dejavnost.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Skupina.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Opombe.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Izjava.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Pogodba.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Davcnast.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Drzava.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Email.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Kontaktna.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Zavezanec.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Cenik.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Deviza.ToString) & "'," & _
                               "'" & _VrniSQLNiz(objVrstica!naziv3.ToString) & "'," & JeNul(objVrstica!oznaka, 0) * (-1) & "," & _
                               JeNul(objVrstica!provizija, "0").ToString.Replace(",", ".") & "," & _
                               JeNul(objVrstica!promet, "0").ToString.Replace(",", ".") & "," & _
                               JeNul(objVrstica!placano, "0").ToString.Replace(",", ".") & "," & _
                               "'" & _VrniSQLNiz(objVrstica!tipcene.ToString) & "'," & _
                               "'" & _VrniSQLNiz(objVrstica!potnik.ToString) & "'," & _
                               "'" & _VrniSQLNiz(objVrstica!www.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Analitika.ToString) & "'," & _
                                 _PretvoriV_SQLDatum(objVrstica!DZapPog, False) & "," & _
                                "'" & _VrniSQLNiz(objVrstica!Banka.ToString) & "'," & _
                                JeNul(objVrstica!Aktivna, 0) * (-1) & "," & _
                                "'" & _VrniSQLNiz(objVrstica!Tipodpr.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!NacinPlaci.ToString) & "'," & _
                                JeNul(objVrstica!Rabat2, "0").ToString.Replace(",", ".") & "," & _
                                "'" & _VrniSQLNiz(objVrstica!TipStrank.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!SifBan.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!VrstaPosla.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Sektor.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Opombe1.ToString) & "'," & _
                                "'" & _VrniSQLNiz(objVrstica!Opombe2.ToString) & "'," & _
                                JeNul(objVrstica!SaldoOdp, "0").ToString.Replace(",", ".") & ")"
                            objPisi._ExecuteStoredProcedure()
                            objPosodobi._objTrak.Value += 1
                        Next
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik)
                    End Try
                End Using
                dtMDB.Clear()
            End If
            'STROSKOVNAMESTA
            objPosodobi._objlblTekoce.Text = "Uvažam STROŠKOVNA MESTA"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from stroskovnamesta"
                    ' stroskovnamesta is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from stroskovnamesta"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' SifraSM and OpisSM are copied as quoted text.
                        objPisi._sSQL = "INSERT INTO [StroskovnaMesta] ([SifraSM],[OpisSM]) " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraSM.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!OpisSM.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'tip
            objPosodobi._objlblTekoce.Text = "Uvažam TIP"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from tip"
                    ' tip is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from tip"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' Tip, Naziv and Nacin are all copied as quoted text.
                        objPisi._sSQL = "INSERT INTO [Tip] ([Tip],[Naziv],[Nacin]) " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Nacin.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'TIPCENE
            objPosodobi._objlblTekoce.Text = "Uvažam TIP CENE"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from tipcene"
                    ' tipcene is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from tipcene"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True
                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' TipCene, Opis and Tip are copied as quoted text.
                        objPisi._sSQL = "INSERT INTO [TIPCENE] ([TipCene],[Opis],[Tip]) " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!TipCene.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'TIPKONTA
            objPosodobi._objlblTekoce.Text = "Uvažam amortizacijske TIP KONTA"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from tipkonta"
                    ' tipkonta is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from tipkonta"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        objPisi._sSQL = "INSERT INTO [TIPKONTA] ([Tip],[Opis])  " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'tipstrank
            objPosodobi._objlblTekoce.Text = "Uvažam TIP STRANK"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from tipstrank"
                    ' tipstrank is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from tipstrank"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        objPisi._sSQL = "INSERT INTO [TIPSTRANK] ([Sifra],[Naziv])  " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Sifra.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Naziv.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            objTabele.Clear()
            objTabele = New DataTable
            Using objTest As HDABase = New HDABase("P", 120)
                ' The user table is imported only when no synonym named UPORABNIK exists, as with
                ' STRANKE.
                objTest._sSQL = "select * from sys.synonyms where name =N'UPORABNIK'"
                objTest._FillDataTable(objTabele)
            End Using
            If objTabele.Rows.Count = 0 Then
                'uporabnik
                objPosodobi._objlblTekoce.Text = "Uvažam UPORABNIKE"
                Using objCom As HDABase = New HDABase("A", 120)
                    Try
                        objCom._sSQL = "select * from uporabnik"
                        objCom._FillDataTable(dtMDB)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                    End Try
                End Using
                objPosodobi._objTrak.Value = 0
                objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
                Using objPisi As HDABase = New HDABase("P", 120)
                    Try
                        'ziherknet vse iz poprec. tabel
                        objPisi._sSQL = "delete from uporabnik"
                        If bBeriOK Then objPisi._ExecuteStoredProcedure()
                        bBeriOK = True

                        For Each objVrstica As DataRow In dtMDB.Rows
                            ' Values are copied as stored in the source, Password included.
                            ' prijavljen gets the -1 to 1 sign flip before insertion.
                            objPisi._sSQL = "INSERT INTO [Uporabnik] ([Uporabnik],[User],[Password],[Naziv],[Prijavljen],[Skupina]) " & _
                            " VALUES(" & _
                            "'" & _VrniSQLNiz(objVrstica!Uporabnik.ToString) & "'," & _
                            "'" & _VrniSQLNiz(objVrstica!User.ToString) & "'," & _
                            "'" & _VrniSQLNiz(objVrstica!Password.ToString) & "'," & _
                            "'" & _VrniSQLNiz(objVrstica!Naziv.ToString) & "'," & _
                            JeNul(objVrstica!prijavljen, 0) * (-1) & "," & _
                            "'" & _VrniSQLNiz(objVrstica!Skupina.ToString) & "')"
                            objPisi._ExecuteStoredProcedure()
                            objPosodobi._objTrak.Value += 1
                        Next
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _gsUporabnik)
                    End Try
                End Using
                dtMDB.Clear()
            End If
            'VRSTADAVKA
            objPosodobi._objlblTekoce.Text = "Uvažam VRSTA DAVKA"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from VRSTADAVKA"
                    ' VRSTADAVKA is read and replaced the same way.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from VRSTADAVKA"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        objPisi._sSQL = "INSERT INTO [VRSTADAVKA] ([Vrsta],[Opis])  " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!Vrsta.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'zgodovinadi
            objPosodobi._objlblTekoce.Text = "Uvažam ZGODOVINA DI"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from zgodovinadi"
                    ' zgodovinadi is copied here and copied again into ZgodovinaOS at the end.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from zgodovinadi"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' DatSpremembe comes from _PretvoriV_SQLDatum. Kosi, Nabavna and
                        ' PopNabavna get the comma-to-point conversion.
                        objPisi._sSQL = "INSERT INTO [ZgodovinaDI] ([SifraDI],[DatSpremembe],[Opis],[Tip],[Kosi],[Nabavna],[PopNabavna]," & _
                        "[Uporabnik]) VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraDI.ToString) & "'," & _
                         _PretvoriV_SQLDatum(objVrstica!DatSpremembe, False) & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "'," & _
                        JeNul(objVrstica!Kosi, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!Nabavna, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!PopNabavna, "0").ToString.Replace(",", ".") & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Uporabnik.ToString) & "')"
                        objPisi._ExecuteStoredProcedure()

                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            dtMDB.Clear()
            'zgodovinaos
            objPosodobi._objlblTekoce.Text = "Uvažam ZGODOVINA OS"
            Using objCom As HDABase = New HDABase("A", 120)
                Try
                    objCom._sSQL = "select * from zgodovinaos"
                    ' zgodovinaos is imported before the final batch, whose first statement looks
                    ' up which assets already have history.
                    objCom._FillDataTable(dtMDB)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik) : bBeriOK = False
                End Try
            End Using
            objPosodobi._objTrak.Value = 0
            objPosodobi._objTrak.Maximum = dtMDB.Rows.Count
            Using objPisi As HDABase = New HDABase("P", 120)
                Try
                    'ziherknet vse iz poprec. tabel
                    objPisi._sSQL = "delete from zgodovinaos"
                    If bBeriOK Then objPisi._ExecuteStoredProcedure()
                    bBeriOK = True

                    For Each objVrstica As DataRow In dtMDB.Rows
                        ' There are 15 columns. Seven amounts get the comma-to-point conversion,
                        ' while ObdKonecAm and LetoKonecAm use JeNul with "0" and no conversion.
                        objPisi._sSQL = "INSERT INTO [ZgodovinaOS] ([SifraOS],[DatSpremembe],[Opis],[Tip],[Nabavna],[PopNabavna]," & _
                        "[Uporabnik],[StrMes],[NabavnaOslab],[PopNabavnaOslab],[NabavnaOkrep],[PopNabavnaOkrep],[ProcentPrevred]," & _
                        "[ObdKonecAm],[LetoKonecAm]) " & _
                        "VALUES(" & _
                        "'" & _VrniSQLNiz(objVrstica!SifraOS.ToString) & "'," & _
                        _PretvoriV_SQLDatum(objVrstica!DatSpremembe, False) & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Opis.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!Tip.ToString) & "'," & _
                        JeNul(objVrstica!Nabavna, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!PopNabavna, "0").ToString.Replace(",", ".") & "," & _
                        "'" & _VrniSQLNiz(objVrstica!Uporabnik.ToString) & "'," & _
                        "'" & _VrniSQLNiz(objVrstica!StrMes.ToString) & "'," & _
                        JeNul(objVrstica!NabavnaOslab, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!PopNabavnaOslab, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!NabavnaOkrep, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!PopNabavnaOkrep, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!ProcentPrevred, "0").ToString.Replace(",", ".") & "," & _
                        JeNul(objVrstica!ObdKonecAm, "0") & "," & _
                        JeNul(objVrstica!LetoKonecAm, "0") & ")"
                        objPisi._ExecuteStoredProcedure()

                        ' This is the last per-row progress step. The batch below runs as a single
                        ' call with no progress.
                        objPosodobi._objTrak.Value += 1
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            ' Runs after every table above is copied, because its statements read registeros,
            ' amskupine, registerdi, zgodovinadi and zgodovinaos as they now stand on the "P"
            ' side. All four statements are sent as one text in one call.
            Using objpisi As HDABase = New HDABase("P", 120)
                ' First statement: each registeros row with aktivno=1 and no ZgodovinaOS row gets
                ' a tip 'Z' row dated on its datpridob, with nabavna equal to nabvrednost,
                ' Uporabnik '001' and zero adjustments. stopnja comes from amskupine through a
                ' left join, so an unmatched AMSkupina still gets a row. Because this runs before
                ' the DI rows are added, those get no 'Z' row.
                Try
                    'zacetno stanje za aktivna osnovna sredstva, ki se nimajo zgodovine
                    'nato drobni inventar vnesemo v register osnovnih sredstev
                    'in zgodovino drobnega inventarja prekopiramo v zgodovino osnovnih sredstev
                    objpisi._sSQL = "INSERT INTO [ZgodovinaOS]([SifraOS],[DatSpremembe],[Opis],[Tip],[Nabavna],[PopNabavna],[Uporabnik],[StrMes],[NabavnaOslab]," & _
                    "[PopNabavnaOslab],[NabavnaOkrep],[PopNabavnaOkrep],[ProcentPrevred],[ObdKonecAm],[LetoKonecAm],[stopnja],[konto],[AMSkupina],[Nahajalisce],[GrupaOS],[Kolicina])" & _
                    "Select  SifraOS,datpridob as DatSpremembe,'Začetno stanje' as opis,'Z' as tip,nabvrednost as nabavna,0 as popnabavna,'001' as Uporabnik, StrMes,0 As NabavnaOslab,0 as PopNabavnaOslab," & _
                    "0 as NabavnaOkrep,0 as PopNabavnaOkrep,0 as ProcentPrevred,0 as ObdKonecAm,0 as LetoKonecAm,amskupine.stopnja as stopnja,konto,AMSkupina,Nahajalisce,GrupaOS,Kolicina From registeros left join amskupine on " & _
                    "registeros.amskupina=amskupine.sifraam where aktivno=1 and sifraos not in (select sifraos from zgodovinaos);" & _
                    " INSERT INTO [RegisterOS] ([SifraOS] ,[NazivOS1] ,[NazivOS2] ,[DatPridob] ,[DatAktiv] ,[Proizvajalec] ,[Stranka] ,[Racun] ,[GrupaOS] ,[StrMes] ,[Nahajalisce] ,[Konto] ,[AMSkupina] ,[NabVrednost] ,[ProcPreostVred] ,[Aktivno] ,[SifPovezava] ,[OsnovnaSifraOS] ,[LetoIzdelave] ,[SerijskaSt] ,[SklicDK] ,[Kreditodaj] ,[NazivKreditodaj] ,[StPogKredita]" & _
                    " ,[ProcZmanjsajAM] ,[Kolicina] ,[DrobniInventar]) Select  'DI'+ ltrim(sifradi) as SifraOS ,nazivdi1 as NazivOS1 ,nazivdi2 as NazivOS2 ,DatPridob ,DatAktiv ,Proizvajalec ,Stranka ,Racun ," & _
                    "grupadi as GrupaOS ,StrMes ,'' as Nahajalisce ,Konto ,AMSkupina ,NabVrednost ,0 as ProcPreostVred ,Aktivno ,'' as SifPovezava ,'' as OsnovnaSifraOS ,0 as LetoIzdelave ,'' as SerijskaSt ,'' as SklicDK ,'' as Kreditodaj ,'' as NazivKreditodaj ,'' as StPogKredita ," & _
                    "0 as ProcZmanjsajAM ,kosi as Kolicina ,1 as DrobniInventar From registerdi" & _
                    " INSERT INTO [ZgodovinaOS]" & _
                    " ([SifraOS]" & _
                    " ,[DatSpremembe]" & _
                    " ,[Opis]" & _
                    " ,[Tip]" & _
                    " ,[Nabavna]" & _
                    " ,[PopNabavna]" & _
                    " ,[Uporabnik]" & _
                    " ,[StrMes]" & _
                    " ,[NabavnaOslab]" & _
                    " ,[PopNabavnaOslab]" & _
                    " ,[NabavnaOkrep]" & _
                    " ,[PopNabavnaOkrep]" & _
                    " ,[ProcentPrevred]" & _
                    " ,[ObdKonecAm]" & _
                    " ,[LetoKonecAm]" & _
                    " ,[stopnja]" & _
                    " ,[konto]" & _
                    " ,[AMSkupina]" & _
                    " ,[Nahajalisce]" & _
                    " ,[GrupaOS]" & _
                    " ,[Kolicina])" & _
                    " Select  'DI'+ ltrim(sifradi) as SifraOS" & _
                    " ,DatSpremembe" & _
                    " ,Opis" & _
                    " ,Tip" & _
                    " ,Nabavna" & _
                    " ,PopNabavna" & _
                    " ,Uporabnik" & _
                    " ,'' as StrMes" & _
                    " ,0 as NabavnaOslab" & _
                    " ,0 as PopNabavnaOslab" & _
                    " ,0 as NabavnaOkrep" & _
                    " ,0 as PopNabavnaOkrep" & _
                    " ,0 as ProcentPrevred" & _
                    " ,0 as ObdKonecAm" & _
                    " ,0 as LetoKonecAm" & _
                    " ,0 as stopnja" & _
                    " ,'' as konto" & _
                    " ,'' as AMSkupina" & _
                    " ,'' as Nahajalisce" & _
                    " ,'' as GrupaOS" & _
                    " ,kosi as Kolicina" & _
                    " From zgodovinadi;update ZgodovinaOS Set StrMes=isnull(registeros.strmes,''), stopnja = amskupine.Stopnja,konto = isnull(RegisterOS.Konto,''),amskupina = isnull(RegisterOS.amskupina,''),nahajalisce = isnull(RegisterOS.Nahajalisce,''),grupaos = isnull(RegisterOS.grupaos,'') From RegisterOS, amskupine Where Zgodovinaos.SifraOS = RegisterOS.SifraOS And RegisterOS.AMSkupina = amskupine.SifraAM;"
                    ' Next, each registerdi row is copied into RegisterOS keyed as 'DI' plus the
                    ' left-trimmed SifraDI (" 15" becomes "DI15"), with DrobniInventar 1.
                    ' zgodovinadi is copied into ZgodovinaOS with the same key. Finally, placement
                    ' fields in history rows are refilled from their RegisterOS row joined to
                    ' amskupine, so rows without a matching group keep their earlier values.
                    objpisi._ExecuteStoredProcedure()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
        End If
        ' Reached on both paths: closes and disposes the progress window, then the dialog.
        objPosodobi.Close()
        objPosodobi.Dispose()
        objPosodobi = Nothing
        OID.Close()
        OID.Dispose()
        OID = Nothing
        ' The year is recomputed whenever the sub ends, including when the dialog was not
        ' confirmed.
        Using objPisi As HDABase = New HDABase("P", 120)
            ' The IF selects the year of the newest DatSpremembe among tip 'Z' rows. With no such
            ' row, it selects the current _gsLetoGK, which is appended unquoted and so must hold a
            ' number. Because the 'Z' rows made above take datpridob as their date, a recently
            ' acquired active asset can set the year.
            objPisi._sSQL = " If EXISTS (Select * FROM ZgodovinaOS where tip='Z') " & _
            " SELECT top(1) year(datspremembe) FROM ZgodovinaOS where tip='Z' order by datspremembe DESC   else select " & _gsLetoGK
            ' _Izvedi_Sql returns the single value that query produces. For example, if the newest
            ' 'Z' row falls in year Y, _gsLetoGK becomes Y.
            _gsLetoGK = objPisi._Izvedi_Sql
            ' The second year always follows the first. Both are passed to _NastNaziva with "PISI"
            ' for the current user, each with _gsLetoGK as the value.
            _gsLetoDK = _gsLetoGK
            _NastNaziva("PISI", "LetoGlavna", _gsUporabnik, _gsLetoGK)
            _NastNaziva("PISI", "LetoDavcna", _gsUporabnik, _gsLetoGK)
        End Using
        ' Shows the resulting year in the main window's toolbar label right after it is stored.
        _MDIParent.ToolStripLabel1.Text = "Leto za vnos in pregled podatkov:" & _gsLetoGK

    End Sub

End Module
