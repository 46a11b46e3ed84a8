Imports System.IO
Imports System.Data.OleDb
Imports HDataAccessLayer.HDABase
Partial Public Class uvozOSfrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This imports customers, the current and previous year's ledger, the outgoing and incoming
    ''' invoice books and partial payments. It then links, numbers and completes the rows in SQL
    ''' Server. Nothing is deleted before inserting, so a second run inserts everything again.
    ''' </summary>
    Private Sub Uvozi_EKizDBF()
        ' _gsDBF is also the folder that File.Exists checks for last year's ledger further down.
        ' That check appends "\knjiga" and the two-digit year itself, so TextBox1 must name the
        ' directory that holds the .dbf files, with no trailing backslash. With the load default
        ' "C:\ixdero\ek\ek.1", the file checked in 2024 is "C:\ixdero\ek\ek.1\knjiga23.dbf".
        _gsDBF = TextBox1.Text
        ' _gsBaza is assigned before the Using block below creates its HDABase objects. The server
        ' is the combo box text, so when the network scan found nothing it is whatever the user
        ' typed, possibly empty. The database is the name in TextBox2, the same name Button1
        ' passes to _KreirajBazo.
        _gsBaza = "server=" + _objServerjiCBox.Text + ";Database=" + TextBox2.Text + ";USER=YOUR_DB_USER;PWD=YOUR_DB_PASSWORD"
        ' The shared connection field is cleared once the server and database have been chosen, so
        ' it no longer holds the object from before this run.
        _objConnBazaSQL = Nothing
        ' Every table is read through _hdbcDBFJet and every statement runs through _hdbcSQL. The
        ' same reader object is reused, so it is closed before each new _FillDataReader.
        Using _hdbcDBFJet As New HDABase("B", 120), _hdbcSQL As New HDABase("P", 120)

            ' Any exception in the import steps below jumps to the Catch, which shows the message
            ' and returns, so the linking and numbering block after this Using never runs for a
            ' failed import. No transaction is opened in this method and each statement runs as
            ' soon as it is built, so rows inserted before the failure stay in the database.
            Try

                ' Customers are imported first. The Jet query names each table by its file name
                ' without the extension, the same form every later query uses.
                _hdbcDBFJet._sSQL = "SELECT * from stranke"

                ' _FillDataReader runs _sSQL and leaves the result in _objDataReaderOleDB, which
                ' every loop below walks with Read.
                _hdbcDBFJet._FillDataReader()

                ' An empty table skips the loop, but the reader is still open, so the Close after
                ' End If is needed on both paths.
                If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                    ' Each row's INSERT is built and executed before the next Read, so 500
                    ' customers mean 500 separate statements on the SQL Server side.
                    While _hdbcDBFJet._objDataReaderOleDB.Read()
                        ' Padding the name to 80 keeps both Substring calls valid for short names.
                        ' A 50-character name gives NAZIV1 its first 40 characters and NAZIV2 the
                        ' last 10. Text beyond 80 characters is dropped. The comma in procrabata
                        ' is replaced because a decimal comma would split the value into two SQL
                        ' values. DRZAVA is always written empty.
                        _hdbcSQL._sSQL = "INSERT INTO STRANKE(SIFRA,PLACNIK,NAZIV1,NAZIV2,NASLOV,POSTA,KRAJ,RACUN,SKLIC,VALUTA,TELEFON,FAX,PROCRABATA,DEJAVNOST,SKUPINA,OPOMBE,IZJAVA,POGODBA,DAVCNAST,DRZAVA,EMAIL,KONTAKTNA,ZAVEZANEC,CENIK,DEVIZA,NAZIV3) VALUES('" & _
                            SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "','" & _
                            SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_placn").ToString, 8) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("naz_stran").ToString.PadRight(80).Substring(0, 40).Trim()) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("naz_stran").ToString.PadRight(80).Substring(40, 40).Trim()) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("naslov_str").ToString) & "','" & _
                            SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("posta_str").ToString, 10) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("kraj_str").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("ziro_rac").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sklic").ToString) & "', " & _
                            mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dnevi_val"), 0).ToString & ",'" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("telefon").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("fax").ToString) & "', " & _
                            Replace(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("procrabata"), 0).ToString, ",", ".") & ",'" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("dejavnost").ToString) & "','" & _
                            SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("skupina").ToString, 2) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("izjava").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("pogodba").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("davcnast").ToString) & "','','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("email").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("kontaktna").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("zavezanec").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("cenik").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sif_valute").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("naziv1").ToString) & "')"
                        ' _ExecuteStoredProcedure is handed the plain INSERT text in _sSQL. The
                        ' same call runs every INSERT and UPDATE in this method, including the
                        ' statements that carry two INSERTs joined by a semicolon.
                        _hdbcSQL._ExecuteStoredProcedure()


                    End While
                End If
                ' This is closed unconditionally because _FillDataReader opened the reader whether
                ' or not stranke had rows.
                _hdbcDBFJet._objDataReaderOleDB.Close()
                ' Table names end in the last two digits of the clock year, so 2024 reads
                ' knjiga24. Substring(2,2) needs a four-digit year.
                _hdbcDBFJet._sSQL = "SELECT * from knjiga" + Now.Year.ToString.Substring(2, 2)
                ' The current-year ledger is read without the File.Exists test used for last
                ' year's. A missing file therefore makes this query fail, and the Catch ends the
                ' import with the customers already inserted.
                _hdbcDBFJet._FillDataReader()

                ' When this ledger is empty and knjigapoek had no rows before the run, nothing is
                ' inserted here. That later sends the invoice import into the branch that builds
                ' knjigapoek rows from the invoice files.
                If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                    While _hdbcDBFJet._objDataReaderOleDB.Read()
                        ' Values fill the columns by position. zap becomes zapstpo, d_knj
                        ' Knjizeno, d_dog Izstavljeno, stolpec Konto, stevilka Racun, d_valuta
                        ' Valuta, d_pla Placilo, ddv ddvpo and znesek znesekpo. zap is written
                        ' with no quotes and no JeNul, so an empty zap leaves two adjacent commas
                        ' and the statement fails into the Catch. The date results are also
                        ' unquoted, so _PretvoriV_SQLDatum has to return a complete SQL literal or
                        ' NULL.
                        _hdbcSQL._sSQL = "INSERT INTO knjigapoek(zapstpo,Knjizeno,Opis,Izstavljeno,Konto,Racun,Stranka,Valuta,Placilo,Tarifa,delno,pri_odh,nac_pla,sklic_dob,sif_zvez,Leto,ddvpo,znesekpo) VALUES( " & _
                            _hdbcDBFJet._objDataReaderOleDB("zap").ToString & "," & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_knj").ToString, False) & ",'" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opis").ToString) & "'," & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & ",'" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stolpec").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stevilka").ToString) & "','" & _
                            SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "'," & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_valuta").ToString, False) & "," & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla").ToString, False) & "," & _
                            mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tarifa"), 0), Decimal)) & ",'" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("delno").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("pri_odh").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("nac_pla").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sklic_dob").ToString) & "','" & _
                            mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sif_zvez").ToString) & "'," & _
                            Now.Year & "," & _
                            mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                            mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & ")"
                        ' The Konto, znesekpo, Izstavljeno and Leto written here are the values
                        ' the linking updates after this Using compare against izhod and vhod.
                        _hdbcSQL._ExecuteStoredProcedure()
                    End While
                End If
                ' Only last year's ledger is optional. Now.Year - 1 is computed before ToString,
                ' so in 2024 the text is "2023" and the suffix is "23".
                If File.Exists(_gsDBF + "\knjiga" + (Now.Year - 1).ToString.Substring(2, 2) + ".dbf") Then
                    ' This Close sits inside the If. When last year's file is missing, the
                    ' current-year ledger reader stays open until the Close at the start of
                    ' whichever invoice branch runs next.
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from knjiga" + (Now.Year - 1).ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' This is the same mapping as the current-year ledger, but Leto is the
                            ' previous year.
                            _hdbcSQL._sSQL = "INSERT INTO knjigapoek(zapstpo,Knjizeno,Opis,Izstavljeno,Konto,Racun,Stranka,Valuta,Placilo,Tarifa,delno,pri_odh,nac_pla,sklic_dob,sif_zvez,Leto,ddvpo,znesekpo) VALUES( " & _
                                _hdbcDBFJet._objDataReaderOleDB("zap").ToString & "," & _
                                mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_knj").ToString, False) & ",'" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opis").ToString) & "'," & _
                                mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & ",'" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stolpec").ToString) & "','" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stevilka").ToString) & "','" & _
                                SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "'," & _
                                mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_valuta").ToString, False) & "," & _
                                mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla").ToString, False) & "," & _
                                mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tarifa"), 0), Decimal)) & ",'" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("delno").ToString) & "','" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("pri_odh").ToString) & "','" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("nac_pla").ToString) & "','" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sklic_dob").ToString) & "','" & _
                                mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sif_zvez").ToString) & "'," & _
                                Now.Year - 1 & "," & _
                                mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                                mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & ")"
                            ' This run builds every izhod key from the current year, and the konto
                            ' '09' link requires Leto to equal the key's first four characters. So
                            ' among the izhod rows inserted now, last year's konto '09' rows find
                            ' no match and later get an XPO key.
                            _hdbcSQL._ExecuteStoredProcedure()

                        End While
                    End If
                End If
                ' The count includes rows that were already there before this run, because nothing
                ' is deleted first. If the ledger has any rows, the invoice books are imported on
                ' their own. If it is empty, each invoice row also adds its own knjigapoek row,
                ' built from the invoice file's columns.
                _hdbcSQL._sSQL = "select count(*) from knjigapoek"
                ' The value from _Izvedi_Sql is compared with 0 as the count(*) result. Both
                ' branches insert the same izhod, vhod and vhode rows. They differ only in the
                ' knjigapoek INSERT that the second branch appends to each statement.
                If _hdbcSQL._Izvedi_Sql() > 0 Then
                    ' The reader still open here is last year's ledger when that file existed, and
                    ' this year's ledger otherwise.
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from izhod" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        ' Columns fill by position, and several names cross over. Legacy tip goes
                        ' to info, likvi to infop, d_prej to dur, znesek to zddv, brezddv to
                        ' oprosti, valuta to deviza, namen1 to namen and legacy oprosti to
                        ' praveop. The z8/z19/p8/p19 tax amounts go to zavn, zavv, konn and konv,
                        ' and the matching bases go to osnzn, osnzv, osnkn and osnkv.
                        While _hdbcDBFJet._objDataReaderOleDB.Read()

                            ' The key zapstizhod is the year, the letter I, the type and zap
                            ' right-aligned in eight characters. For a blank tipd in 2024 with zap
                            ' 57, the type is IR and the key is "2024IIR      57": six spaces,
                            ' then 57. Trim is used only for the blank test, so a non-blank tipd
                            ' is uppercased but keeps its spaces, and "ir " gives "IR " in both
                            ' tip and the key. A zap longer than eight characters is not cut,
                            ' because PadLeft only pads.
                            _hdbcSQL._sSQL = "INSERT INTO izhod(kaj,tip,info,infop,zapstizhod,dur,zddv,oprosti,izvoz,deviza,dznesek,zavn,zavv,konn,konv,osnzn,osnzv,osnkn,osnkv,namen,vrednost,praveop,opombe) VALUES(" & _
                                                    "'I','" & _
                                                    IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "IR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("likvi").ToString) & "'," & _
                                                    "'" & Now.Year.ToString & "" & "I" & "" & _
                                                    IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "IR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                                                    _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                                                    mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej").ToString, False) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("izvoz"), 0), Decimal)) & "," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("valuta").ToString) & "'," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dznesek"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z8ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z19ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p8ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p19ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z8osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z19osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p8osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p19osn"), 0), Decimal)) & "," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("namen1").ToString) & "'," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("vrednost"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("oprosti"), 0), Decimal)) & "," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "')"
                            ' izhod.dur, zddv and the year at the start of zapstizhod are the
                            ' three values the konto '09' linking update matches against
                            ' knjigapoek.
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                    ' This is closed even when izhod was empty, because the reader was opened
                    ' either way.
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from vhod" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        ' As with izhod, columns fill by position. Legacy tip goes to info,
                        ' posebno to infop, d_prej to prejeto, dodatno to DavcnoObdOB, d_dog to
                        ' dur, legacy dur to dosdob and znesek to zddv. ecl8 and ecl19 fill osnn
                        ' and osnv, and kodanamena is always empty. The blank-tipd default here is
                        ' PR, so a 2024 row with zap 3 gets the key "2024VPR       3".
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' d_prej is passed to _PretvoriV_SQLDatum as the column value itself,
                            ' not as its text like the other dates, so the converter gets the
                            ' object the reader returns for that column.
                            _hdbcSQL._sSQL = "INSERT INTO vhod(kaj,tip,info,infop,zapstvhod,prejeto,DavcnoObdOB,dur,dosdob,zddv,brezddv,ddv,neodbit,domn,domv,uvozn,uvozv,tujn,tujv,pav,osnn,osnv,opombe,kodanamena) VALUES(" & _
                              "'V','" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("posebno").ToString) & "'," & _
                              "'" & Now.Year.ToString & "" & "V" & "" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej"), False) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dodatno"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & "," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("dur").ToString, False) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("neodbit"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom8"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom19"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("uvoz8"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("uvoz19"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj8"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj19"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("pavsal"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl8"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl19"), 0), Decimal)) & "," & _
              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "','')"
                            ' prejeto and dosdob feed later steps. The purchase linking matches
                            ' knjigapoek.izstavljeno against dosdob, and the tax period update
                            ' takes DavcnoObd and DavcnoLeto from prejeto.
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    ' vhode rows go into the same vhod table. A missing vhode file for this year
                    ' makes this query fail and ends the import in the Catch.
                    _hdbcDBFJet._sSQL = "SELECT * from vhode" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' vhode rows go into vhod with kaj 'E' and letter E in the key, so
                            ' they never share a key with a vhod row that has the same zap.
                            ' dom8/dom19 fill EUN/EUV and tuj8/tuj19 fill ODBEUN/ODBEUV. The uvoz
                            ' fields are not read.
                            _hdbcSQL._sSQL = "INSERT INTO vhod(kaj,tip,info,infop,zapstvhod,prejeto,DavcnoObdOB,dur,dosdob,zddv,brezddv,ddv,neodbit,EUN,EUV,ODBEUN,ODBEUV,pav,osnn,osnv,opombe,kodanamena) VALUES(" & _
                              "'E','" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("posebno").ToString) & "'," & _
                              "'" & Now.Year.ToString & "" & "E" & "" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej"), False) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dodatno"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("dur").ToString, False) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("neodbit"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("pavsal"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl19"), 0), Decimal)) & "," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "','')"
                            ' As with vhod, the key's year is the clock year. That lets the delno
                            ' join at the end rebuild the same key from tipd and zap alone.
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                Else
                    ' This branch runs when knjigapoek is empty, so each invoice row has to supply
                    ' its own ledger entry. The reader closed here is still the ledger reader from
                    ' above.
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from izhod" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' Each statement carries two INSERTs separated by a semicolon and runs
                            ' in one call. The first is the izhod row, exactly as in the first
                            ' branch, and the second is a knjigapoek row from the same invoice
                            ' record. That knjigapoek row takes zap as zapstpo and leaves
                            ' sklicnaknjigo unset, so the konto '09' update links it or it gets an
                            ' XPO key afterwards. Its delno comes from the file, so the final
                            ' placila step includes it unless delno is 'D'.
                            _hdbcSQL._sSQL = "INSERT INTO izhod(kaj,tip,info,infop,zapstizhod,dur,zddv,oprosti,izvoz,deviza,dznesek,zavn,zavv,konn,konv,osnzn,osnzv,osnkn,osnkv,namen,vrednost,praveop,opombe) VALUES(" & _
                                                    "'I','" & _
                                                    IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "IR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("likvi").ToString) & "'," & _
                                                    "'" & Now.Year.ToString & "" & "I" & "" & _
                                                    IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "IR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                                                    _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                                                    mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej").ToString, False) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("izvoz"), 0), Decimal)) & "," & _
                                                    "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("valuta").ToString) & "'," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dznesek"), 0), Decimal)) & "," & _
                                                    mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z8ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z19ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p8ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p19ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z8osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("z19osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p8osn"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("p19osn"), 0), Decimal)) & "," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("namen1").ToString) & "'," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("vrednost"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("oprosti"), 0), Decimal)) & "," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "');" & _
             "INSERT INTO knjigapoek(Knjizeno,Opis,Izstavljeno," & _
             "Konto,Racun,Stranka,Valuta,Placilo,Tarifa,delno,pri_odh,nac_pla," & _
             "sklic_dob,sif_zvez,Leto,ddvpo,znesekpo,zapstpo) VALUES(" & _
             mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_knj").ToString, False) & "," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opis").ToString) & "'," & _
             mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & ",'" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stolpec").ToString) & "'," & _
             "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stevilka").ToString) & "'," & _
             "'" & SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "'," & _
             mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_valuta").ToString, False) & "," & _
             mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla").ToString, False) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tarifa"), 0), Decimal)) & ",'" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("delno").ToString) & "','" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("pri_odh").ToString) & "','" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("nac_pla").ToString) & "','" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sklic_dob").ToString) & "','" & _
             mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("sif_zvez").ToString) & "'," & _
             Now.Year & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
             mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
             _hdbcDBFJet._objDataReaderOleDB("zap").ToString & ")"
                            ' Izstavljeno takes d_dog, while izhod.dur took d_prej. So the konto
                            ' '09' update pairs this ledger row with its own izhod row only when
                            ' the file's d_dog equals its d_prej. The amounts always agree,
                            ' because both come from znesek.
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from vhod" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' The second INSERT gives each purchase a knjigapoek row with pri_odh
                            ' 'O', Racun from st_racuna, and sklicnaknjigo already set to the
                            ' zapstvhod key, for example "2024VPR       3". Because the key is
                            ' filled, the linking updates and the XPO step skip these rows, and
                            ' zapstpo stays NULL until the renumbering gives it a number. delno is
                            ' not written, so the final placila step leaves these rows out.
                            _hdbcSQL._sSQL = "INSERT INTO vhod(kaj,tip,info,infop,zapstvhod,prejeto,DavcnoObdOB,dur,dosdob,zddv,brezddv,ddv,neodbit,domn,domv,uvozn,uvozv,tujn,tujv,pav,osnn,osnv,opombe,kodanamena) VALUES(" & _
                              "'V','" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("posebno").ToString) & "'," & _
                              "'" & Now.Year.ToString & "" & "V" & "" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej"), False) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dodatno"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("dur").ToString, False) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("neodbit"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("uvoz8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("uvoz19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("pavsal"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl19"), 0), Decimal)) & "," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "','');" & _
                              "INSERT INTO knjigapoek(Knjizeno,Opis,Izstavljeno," & _
                              "Konto,Racun,Stranka,Valuta,Placilo,pri_odh," & _
                              "Leto,ddvpo,znesekpo,sklicnaknjigo) VALUES(" & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_knj").ToString, False) & "," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opis").ToString) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & ",'" & _
                              mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stolpec").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("st_racuna").ToString) & "'," & _
                              "'" & SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_valuta").ToString, False) & "," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla").ToString, False) & "," & _
                              "'O'," & Now.Year.ToString & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                              "'" + Now.Year.ToString & "" & "V" & "" & _
                                IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "')"
                            ' Both INSERTs go in one call, and an exception from either one lands
                            ' in the Catch and ends the import.
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                    _hdbcDBFJet._objDataReaderOleDB.Close()
                    _hdbcDBFJet._sSQL = "SELECT * from vhode" + Now.Year.ToString.Substring(2, 2)
                    _hdbcDBFJet._FillDataReader()

                    If _hdbcDBFJet._objDataReaderOleDB.HasRows Then
                        While _hdbcDBFJet._objDataReaderOleDB.Read()
                            ' This is the same two-INSERT pattern as for vhod, with kaj 'E', the
                            ' EU columns, and the letter E in both zapstvhod and
                            ' knjigapoek.sklicnaknjigo.
                            _hdbcSQL._sSQL = "INSERT INTO vhod(kaj,tip,info,infop,zapstvhod,prejeto,DavcnoObdOB,dur,dosdob,zddv,brezddv,ddv,neodbit,EUN,EUV,ODBEUN,ODBEUV,pav,osnn,osnv,opombe,kodanamena) VALUES(" & _
                              "'E','" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tip").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("posebno").ToString) & "'," & _
                              "'" & Now.Year.ToString & "" & "E" & "" & _
                              IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_prej"), False) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dodatno"), 0), Decimal)) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & "," & _
              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("dur").ToString, False) & "," & _
              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("brezddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("neodbit"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("dom19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("tuj19"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("pavsal"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl8"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ecl19"), 0), Decimal)) & "," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opombe").ToString) & "','');" & _
                              "INSERT INTO knjigapoek(Knjizeno,Opis,Izstavljeno," & _
                              "Konto,Racun,Stranka,Valuta,Placilo,pri_odh," & _
                              "Leto,ddvpo,znesekpo,sklicnaknjigo) VALUES(" & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_knj").ToString, False) & "," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("opis").ToString) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_dog").ToString, False) & ",'" & _
                              mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("stolpec").ToString) & "'," & _
                              "'" & mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("st_racuna").ToString) & "'," & _
                              "'" & SplosneFinP._IsStevilka(_hdbcDBFJet._objDataReaderOleDB("sif_stran").ToString, 8) & "'," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_valuta").ToString, False) & "," & _
                              mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla").ToString, False) & "," & _
                              "'O'," & Now.Year.ToString & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("ddv"), 0), Decimal)) & "," & _
                              mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & "," & _
                                                            "'" + Now.Year.ToString & "" & "E" & "" & _
                                IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                              _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "')"
                            _hdbcSQL._ExecuteStoredProcedure()
                        End While
                    End If
                End If


                ' In both branches the reader closed here is the vhode reader.
                _hdbcDBFJet._objDataReaderOleDB.Close()
                ' This is a comma join. A delno row that matches two invoices is inserted twice,
                ' and one that matches none is dropped. Only the current-year delno and vhod files
                ' are read.
                _hdbcDBFJet._sSQL = "SELECT a.d_pla,a.znesek,b.tipd,b.zap from delno" + Now.Year.ToString.Substring(2, 2) + " as a,vhod" + Now.Year.ToString.Substring(2, 2) + " as b " & _
                    " WHERE a.sif_stran=b.sif_stran and a.stevilka=b.st_racuna"
                ' This join needs this year's delno file. If it is missing, the query fails after
                ' every invoice has been inserted, and the Catch then skips the final block.
                _hdbcDBFJet._FillDataReader()

                If _hdbcDBFJet._objDataReaderOleDB.HasRows Then

                    ' Each matched payment rebuilds the vhod key from b.tipd and b.zap with the
                    ' same year, V and PadLeft(8) rules. A payment on a 2024 invoice with blank
                    ' tipd and zap 3 gets sklicnaknjigo "2024VPR       3". That is the invoice's
                    ' zapstvhod and, in the second branch, also its knjigapoek key.
                    While _hdbcDBFJet._objDataReaderOleDB.Read()
                        ' The payment date d_pla is passed as the column value itself. The amount
                        ' is the delno row's znesek, not the invoice total.
                        _hdbcSQL._sSQL = "INSERT INTO placila(datum,znesek,sklicnaknjigo) VALUES(" & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla"), False) & "," & _
                            mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & ",'" + Now.Year.ToString & "" & "V" & "" & _
                            IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                            _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "')"
                        _hdbcSQL._ExecuteStoredProcedure()
                    End While
                End If
                _hdbcDBFJet._objDataReaderOleDB.Close()
                ' Same as above for vhode. Here both invoice numbers are trimmed before comparing.
                _hdbcDBFJet._sSQL = "SELECT a.d_pla,a.znesek,b.tipd,b.zap from delno" + Now.Year.ToString.Substring(2, 2) + " as a,vhode" + Now.Year.ToString.Substring(2, 2) + " as b " & _
                    " WHERE a.sif_stran=b.sif_stran and trim(a.stevilka)=trim(b.st_racuna)"
                ' Because both sides are trimmed, "12 " in delno and " 12" in vhode still pair up.
                _hdbcDBFJet._FillDataReader()

                If _hdbcDBFJet._objDataReaderOleDB.HasRows Then

                    While _hdbcDBFJet._objDataReaderOleDB.Read()
                        ' This is identical to the vhod payments except for the letter E, so each
                        ' payment points at the vhode-derived key.
                        _hdbcSQL._sSQL = "INSERT INTO placila(datum,znesek,sklicnaknjigo) VALUES(" & _
                            mDic._PretvoriV_SQLDatum(_hdbcDBFJet._objDataReaderOleDB("d_pla"), False) & "," & _
                            mDic._PretvoriV_SQLDbl(CType(mDic.JeNul(_hdbcDBFJet._objDataReaderOleDB("znesek"), 0), Decimal)) & ",'" + Now.Year.ToString & "" & "E" & "" & _
                            IIf(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.Trim = "", "PR", mDic._VrniSQLNiz(_hdbcDBFJet._objDataReaderOleDB("tipd").ToString.ToUpper)) & "" & _
                            _hdbcDBFJet._objDataReaderOleDB("zap").ToString.PadLeft(8) & "')"
                        _hdbcSQL._ExecuteStoredProcedure()
                    End While
                End If
                ' This is reached only when every step above finished without an exception.
                mDic._MojMsg("Baza je uspešno uvožena", "kreiranje baze", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            Catch ex As Exception
                ' The caption is _gsUporabnik, and the message is only the exception text, with no
                ' note of which table or row was being processed.
                MessageBox.Show(ex.Message, _gsUporabnik)
                ' Return leaves the rows inserted so far without keys, final numbers, analitika
                ' and tax periods, because only the block below sets those.
                Return
            End Try
        End Using

        ' This block runs only after a successful import, and the success message has already been
        ' shown, so an error here appears after that message. It uses its own HDABase and runs
        ' set-based statements on the SQL Server tables alone.
        Using _hdbc As New HDABase("P", 120)
            ' Later statements depend on the keys and numbers set by earlier ones, so they must
            ' stay in this order.
            Try
                ' This links ledger rows with konto '09' to outgoing invoices. The amount must
                ' equal zddv (legacy znesek), the year must equal the key's first four characters,
                ' and izstavljeno must equal izhod.dur (legacy d_prej). Rows that already have a
                ' key are left alone. When several invoices match, SQL Server takes one of them in
                ' no defined order.
                _hdbc._sSQL = "update knjigapoek set knjigapoek.sklicnaknjigo=izhod.zapstizhod " + _
                "from izhod where knjigapoek.konto='09' and " + _
                " knjigapoek.znesekpo=izhod.zddv and knjigapoek.leto=left(izhod.zapstizhod,4) and knjigapoek.izstavljeno=izhod.dur and isnull(knjigapoek.sklicnaknjigo,'')=''"

                ' This runs before the purchase linking, so a konto '09' row is linked to izhod
                ' first, and the next update also excludes '09' explicitly.
                _hdbc._ExecuteStoredProcedure()

                ' Purchases are linked for every konto except '10' and '09'. The ledger amount
                ' must equal zddv plus brezddv, that is the legacy znesek plus brezddv, and
                ' Izstavljeno must equal dosdob, the legacy dur. No year is compared. A row with
                ' NULL konto is not linked, because NOT IN with NULL is not true, and konto '10'
                ' rows fall through to the XPO key.
                _hdbc._sSQL = "update knjigapoek set knjigapoek.sklicnaknjigo=vhod.zapstvhod " + _
                "from vhod where knjigapoek.konto NOT in ('10','09') and " + _
                " knjigapoek.znesekpo=Vhod.zddv+Vhod.brezddv and knjigapoek.izstavljeno=vhod.dosdob and isnull(knjigapoek.sklicnaknjigo,'')=''"

                ' Rows that already have a key are skipped by the isnull test, including the '09'
                ' links and the knjigapoek rows built from vhod.
                _hdbc._ExecuteStoredProcedure()

                ' Each row still without a key gets the year, XPO and zapstpo right-aligned in
                ' eight characters, so Leto 2024 and zapstpo 57 give "2024XPO      57". If leto or
                ' zapstpo is NULL, the whole concatenation is NULL and the row stays without a
                ' key.
                _hdbc._sSQL = "update knjigapoek set knjigapoek.sklicnaknjigo=cast(leto as nvarchar(4)) + 'XPO' + right('        ' + cast(zapstpo as nvarchar(8)),8)" + _
                     " where isnull(knjigapoek.sklicnaknjigo,'')=''"
                ' This must run before the renumbering, which joins on sklicnaknjigo and does not
                ' update rows that are still without a key.
                _hdbc._ExecuteStoredProcedure()

                ' This renumbers the whole table 1..n by knjizeno. For example, rows booked on
                ' days 5, 2 and 9 get 2, 1 and 3. Rows with equal knjizeno get an undefined order.
                ' The join is on sklicnaknjigo, so the keys must be unique. Otherwise rows sharing
                ' a key all take one number from their group.
                _hdbc._sSQL = "update knjigapoek set zapstpo=a.rowid " + _
                " from (select ROW_NUMBER() OVER(order by knjizeno) as rowid,sklicnaknjigo " + _
                " from knjigapoek) a where knjigapoek.sklicnaknjigo=a.sklicnaknjigo"
                ' ROW_NUMBER counts every row, including those with NULL sklicnaknjigo. Those rows
                ' fail the join and keep their old zapstpo, so the numbers given out can have
                ' gaps. The XPO keys were built from the old zapstpo and are not rebuilt after
                ' this.
                _hdbc._ExecuteStoredProcedure()


                ' This sets the same value on every row in the table, including rows from before
                ' this run.
                _hdbc._sSQL = "update knjigapoek set knjigapoek.analitika='      1'"
                _hdbc._ExecuteStoredProcedure()
                ' Rows with delno NULL are also left out, since NULL<>'D' is not true. This runs
                ' after the key steps, so every payment carries the final sklicnaknjigo. The
                ' payment is dated Placilo and takes the whole znesekpo.
                _hdbc._sSQL = "insert into placila(sklicnaknjigo,datum,znesek) select sklicnaknjigo,placilo,znesekpo from knjigapoek where not placilo is null and delno<>'D'"
                _hdbc._ExecuteStoredProcedure()
                ' DavcnoObd and DavcnoLeto are the month and year of Prejeto, so a Prejeto in
                ' March gives DavcnoObd 3. A NULL Prejeto leaves both NULL. This updates every
                ' vhod row, not only the imported ones. The ISNULLs turn missing amounts into 0.
                _hdbc._sSQL = "update Vhod set DavcnoObd=MONTH(Prejeto),DavcnoLeto=YEAR(prejeto),TriStrDob=ISNULL(tristrdob,0),EUN=ISNULL(eun,0)," + _
                    "EUV=ISNULL(euv,0),OdbEUN=ISNULL(odbeun,0),OdbEUV=ISNULL(odbeuv,0),Odbitek=ISNULL(odbitek,0),ObrDomV=ISNULL(obrdomv,0)," + _
                    "ObrDomN=ISNULL(obrdomn,0),OsnPav=ISNULL(OsnPav,0),ObrTujN=ISNULL(obrtujn,0),ObrTujV=ISNULL(obrtujv,0)"
                _hdbc._ExecuteStoredProcedure()
                ' dur holds the legacy d_prej, so the tax period follows that date. This applies
                ' to every izhod row.
                _hdbc._sSQL = "update izhod set DavcnoLeto=YEAR(dur),DavcnoObd=MONTH(dur)"
                _hdbc._ExecuteStoredProcedure()
            Catch ex As Exception
                ' Only the message is shown. Statements before the failing one stay applied, and
                ' the ones after it are skipped.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using

    End Sub

End Class
