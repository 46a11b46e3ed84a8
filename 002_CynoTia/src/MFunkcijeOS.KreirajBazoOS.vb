' Creates two SQL Server databases when they are missing: the shared database KNJSKUPNA and a
' company database named by the caller. It then adds any missing tables to each, and seeds some
' lookup tables with fixed rows. The module-level string _gsBaza is split once, pointed at
' KNJSKUPNA for the shared tables, and rebuilt for the company database. _objConnBazaSQL is
' cleared before each HDABase is built. Each step checks sys.databases, sysobjects or sys.synonyms
' before creating anything, so a rerun only adds what is absent, and errors are shown in message
' boxes and never rethrown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Partial Module MFunkcijeOS

    '-(FUNC MFUNKCIJE._KreirajBazoOS)-------------------------------------------------
    '--------------------------------------------------------------------------------
    Public Sub _KreirajBazoOS(_ImeBaze As String)
        ' _gsBaza must hold at least four parts separated by semicolons, or the later index 3
        ' throws. Both rebuilds of _gsBaza below keep only parts 0 to 3, so any fifth or later
        ' part is lost. The array is taken before any change, so both rebuilds start from the
        ' caller's original value.
        Dim _ArrPoizvedba() As String = Split(_gsBaza, ";")
        ' The shared connection object is cleared before the first HDABase is built here, as it is
        ' again before each later HDABase.
        _objConnBazaSQL = Nothing
        'preverimo ali obstaja baza skupna
        Using cSQL As New HDABase("M", 120)
            ' Holds the server-side data folder used for every .mdf and .ldf path below. The file
            ' names are appended after a backslash, so the folder is expected without a trailing
            ' one.
            Dim _LokOSQL As String
            ' xp_instance_regread resolves the registry key for the current instance, named or
            ' default. The returned folder is a path on the SQL Server host, not on this client,
            ' and both databases place their .mdf and .ldf files in it. When the setting is absent
            ' or empty, the folder of the master data file is used instead.
            cSQL._sSQL = "declare @SmoDefaultFile nvarchar(512)  exec master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',  N'Software\Microsoft\MSSQLServer\MSSQLServer', N'DefaultData',@SmoDefaultFile OUTPUT " & _
                         " if ISNULL(@SmoDefaultFile,N'') = N'' select @SmoDefaultFile = LEFT(physical_name, LEN(physical_name) - CHARINDEX(N'\', REVERSE(physical_name))) from master.sys.master_files where database_id = 1 and file_id = 1 " & _
                         " select ISNULL(@SmoDefaultFile,N'') AS [DefaultFile] "
            ' With Option Strict Off the scalar returned by _Izvedi_Sql is converted to String
            ' implicitly. Fallback example: physical_name 'C:\Data\master.mdf' has length 18, and
            ' the first backslash in its reverse is at position 11, so LEFT keeps 18 - 11 = 7
            ' characters and gives 'C:\Data'.
            _LokOSQL = cSQL._Izvedi_Sql     'izvedemo SQL
            ' Each database gets its own Try. A failure while creating KNJSKUPNA is reported and
            ' the company database is still attempted.
            Try
                ' A count of 0 means no database with this exact name exists on the server.
                cSQL._sSQL = "SELECT count(*)  FROM sys.databases srv where srv.name='KNJSKUPNA'"
                ' The count comes back through the same late-bound call and is compared with 0
                ' after implicit conversion.
                If cSQL._Izvedi_Sql = 0 Then
                    ' KNJSKUPNA gets KNJSKUPNA.mdf and KNJSKUPNA_1.ldf in _LokOSQL, with a 50000KB
                    ' data file growing by 1024KB. No COLLATE step follows, so it keeps the
                    ' server's default collation, unlike the company database.
                    cSQL._sSQL = "CREATE DATABASE [KNJSKUPNA] ON  PRIMARY ( NAME = N'" & _
                                                 "KNJSKUPNA" & "', FILENAME = N'" & _
                                                 _LokOSQL & "\KNJSKUPNA.mdf' , SIZE = 50000KB , MAXSIZE = UNLIMITED, FILEGROWTH = 1024KB )" & _
                                                 " LOG ON ( NAME = N'" & "KNJSKUPNA" & "_log" & "', FILENAME = N'" & _LokOSQL & "\" & "KNJSKUPNA_1.ldf' " & _
                                                 ", SIZE = 1024KB , MAXSIZE = 2048GB , FILEGROWTH = 10%)"
                    cSQL._ExecuteStoredProcedure()
                End If
            Catch ex As Exception
                ' The error text is shown with _gsUporabnik as the caption. Execution then goes on
                ' with the company database, which runs as a separate step.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
            Try
                ' Single quotes in the name are doubled so it stays inside the string literal; for
                ' example O'Brien becomes 'O''Brien'.
                cSQL._sSQL = "SELECT count(*)  FROM sys.databases srv where srv.name='" & Replace(_ImeBaze, "'", "''") & "'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Inside the brackets a ] is doubled, so A]B becomes [A]]B]. Inside the
                    ' literals a ' is doubled. The files are <name>.mdf and <name>_1.ldf in
                    ' _LokOSQL. The ALTER DATABASE to Slovenian_CI_AI is in the same batch, so it
                    ' runs only when the database is created here. A database that already exists
                    ' keeps its collation.
                    cSQL._sSQL = "CREATE DATABASE [" & Replace(_ImeBaze, "]", "]]") & "] ON  PRIMARY ( NAME = N'" & _
                                                 Replace(_ImeBaze, "'", "''") & "', FILENAME = N'" & _
                                                 _LokOSQL & "\" & Replace(_ImeBaze, "'", "''") & ".mdf' , SIZE = 50000KB , MAXSIZE = UNLIMITED, FILEGROWTH = 10% )" & _
                                                 " LOG ON ( NAME = N'" & Replace(_ImeBaze, "'", "''") & "_log" & "', FILENAME = N'" & _LokOSQL & "\" & Replace(_ImeBaze, "'", "''") & "_1.ldf' " & _
                                                 ", SIZE = 1024KB , MAXSIZE = 2048GB , FILEGROWTH = 10%)" & _
                                                 ";ALTER DATABASE [" & Replace(_ImeBaze, "]", "]]") & "] COLLATE Slovenian_CI_AI"
                    cSQL._ExecuteStoredProcedure()
                End If
            Catch ex As Exception
                ' A failure here is reported, and the method still goes on to rewrite _gsBaza and
                ' work on KNJSKUPNA.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using


        'preverimo ali obstaja baza skupna
        _gsBaza = _ArrPoizvedba(0) & ";" & Replace(UCase(_ArrPoizvedba(1)), _ImeBaze.ToUpper, "KNJSKUPNA") & ";" & _ArrPoizvedba(2) & ";" & _ArrPoizvedba(3)
        ' _gsBaza has just been rebuilt with part 1 uppercased and every occurrence of the
        ' uppercased company name replaced by KNJSKUPNA. For example, "Initial Catalog=Firma1"
        ' becomes "INITIAL CATALOG=KNJSKUPNA". The shared connection object is cleared after that
        ' change, so the next HDABase starts without the object from before.
        _objConnBazaSQL = Nothing
        ' The HDABase built here is used for the shared tables VALUTA and POSTE, created after
        ' _gsBaza was switched.
        Using cSQL As New HDABase("P", 120)
            ' One Try covers both shared tables. If creating VALUTA fails, the POSTE step is
            ' skipped for this run.
            Try
                ' sysobjects lists every kind of object, so any object named VALUTA, not only a
                ' table, counts as present.
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='VALUTA'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' VALUTA gets no seed rows here. ENOTA keeps nine decimal places.
                    cSQL._sSQL = "CREATE TABLE [dbo].[VALUTA](" & _
                                         "[IMEVAL] [nvarchar](3) NULL," & _
                                         "[OPIS] [nvarchar](50) NULL," & _
                                         "[ENOTA] [decimal](18, 9) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._cobjComm = Nothing
                'ustvarimo tabelo POSTE ee ne obstaja
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='POSTE'"
                ' The same existence check for the postal table; the Excel import below depends on
                ' this branch.
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[POSTE](" & _
                                                    "[SIFRA] [nvarchar](10) NULL," & _
                                                    "[NAZIV] [nvarchar](34) NULL) ON [PRIMARY]"
                    ' The import from POSTE.xls sits inside the creation branch, so it runs only
                    ' in the run that creates POSTE. If the workbook is missing then, the table
                    ' stays empty on every later run, because the table already exists.
                    cSQL._ExecuteStoredProcedure()
                    'napolnimo tabelo iz excela
                    _gsXLS = CurDir() & "\POSTE.xls"
                    ' CurDir() is the process's current working directory, which need not be the
                    ' folder of the executable. _gsXLS is a shared field, set just before the
                    ' HDABase with "E" is built.
                    If File.Exists(_gsXLS) Then
                        ' A second HDABase reads the workbook while cSQL stays open on KNJSKUPNA
                        ' for the inserts.
                        Using cSQLe As New HDABase("E", 120)
                            ' The inner Try makes a read or insert failure end only the import.
                            ' Rows already inserted stay, because no transaction wraps the loop.
                            Try
                                Dim dTablePOSTE As New DataTable
                                ' The $ suffix is how Excel data providers address a worksheet,
                                ' here the sheet named poste.
                                cSQLe._sSQL = "SELECT * from [poste$]"
                                ' The sheet must have columns named stevilka and naziv.
                                ' DataRow.Item throws ArgumentException for a missing column, and
                                ' the inner Catch then reports it.
                                cSQLe._FillDataTable(dTablePOSTE)
                                '-> detajli
                                For Each drPODATKI As DataRow In dTablePOSTE.Rows
                                    '-> vstavimo glavo dokumenta
                                    cSQL._sSQL = "INSERT INTO POSTE(SIFRA,NAZIV) " & _
                               "VALUES('" & _
                                        _IsStevilka(drPODATKI.Item("stevilka").ToString, 10) & "','" & _
                                        _VrniSQLNiz(drPODATKI.Item("naziv").ToString) & "')"
                                    ' Each row is sent as its own INSERT through cSQL. SIFRA is
                                    ' built with _IsStevilka and a length of 10, which matches the
                                    ' nvarchar(10) column, and NAZIV is built with _VrniSQLNiz.
                                    cSQL._ExecuteStoredProcedure()
                                Next
                            Catch ex As Exception
                                ' Rows after the failing one are not inserted. The POSTE table
                                ' remains, so a rerun will not retry the import.
                                MessageBox.Show(ex.Message, _gsUporabnik)
                            End Try
                        End Using
                    End If
                End If
            Catch ex As Exception
                ' Reports a failure from either shared table. The method still continues with the
                ' company tables.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using
        ' This rebuild starts from the original split, not from the KNJSKUPNA version. With
        ' "Initial Catalog=Firma1", UCase gives "INITIAL CATALOG=FIRMA1", and Replace finds no
        ' KNJSKUPNA in it, so the result is the original with part 1 uppercased. After this
        ' method, _gsBaza holds only four parts.
        _gsBaza = _ArrPoizvedba(0) & ";" & Replace(UCase(_ArrPoizvedba(1)), "KNJSKUPNA", _ImeBaze.ToUpper) & ";" & _ArrPoizvedba(2) & ";" & _ArrPoizvedba(3)
        ' Cleared again, so the company-database HDABase below does not start from the connection
        ' object used for KNJSKUPNA.
        _objConnBazaSQL = Nothing
        Using cSQL As New HDABase("P", 120)
            ' A single Try covers every company table, seed and synonym below. The first exception
            ' skips everything after it in this run. A rerun resumes correctly because each step
            ' checks for its object first.
            Try
                ' The names are checked in lowercase while some tables are created in mixed case,
                ' such as KontoAmort or RegisterDI. In a database created above with
                ' Slovenian_CI_AI, identifier comparison ignores case, so these still match.
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='amskupine'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Stopnja, like every decimal column in these tables, is decimal(18, 9): nine
                    ' digits after the point and nine before it.
                    cSQL._sSQL = "CREATE TABLE [dbo].[amskupine](" & _
                                         "[SifraAM] [nvarchar](8) NULL," & _
                                         "[OpisAM] [nvarchar](40) NULL," & _
                                         "[Stopnja] [decimal](18, 9) NULL," & _
                                         "[KontoB] [nvarchar](8) NULL," & _
                                         "[KontoD] [nvarchar](8) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='globnast'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' globnast has the same six columns as nastavitve further down. nastavitve
                    ' adds UPORABNIK in front and VRSTA and COLOR at the end.
                    cSQL._sSQL = "CREATE TABLE [dbo].[globnast](" & _
                                         "[SPREMENLJIVKA] [nvarchar](255) NULL, " & _
                                         "[TIP] [nvarchar](1) NULL," & _
                                         "[VREDNOST] [nvarchar](255) NULL," & _
                                         "[OPIS] [nvarchar](255) NULL," & _
                                         "[LABELA] [nvarchar](1) NULL," & _
                                         "[ZAPOREDJE] [int] NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='grupeos'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[grupeos](" & _
                                                 "[SifraGR] [nvarchar](8) NULL," & _
                                                 "[OpisGR] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='grupes1'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[grupes1](" & _
                                                     "[Sifra] [nvarchar](7) NULL," & _
                                                     "[Naziv] [nvarchar](20) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='kjedi'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' kjedi links SifraDI to SifraSM and SifraNH codes, whose widths of 20, 8 and
                    ' 8 match RegisterDI, StroskovnaMesta and nahajalisca.
                    cSQL._sSQL = "CREATE TABLE [dbo].[kjedi](" & _
                                         "[SifraDI] [nvarchar](20) NULL," & _
                                         "[SifraSM] [nvarchar](8) NULL," & _
                                         "[SifraNH] [nvarchar](8) NULL," & _
                                         "[Tip] [nvarchar](1) NULL," & _
                                         "[Datum] [datetime] NULL," & _
                                         "[Kosi] [decimal](18, 9) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                ' The table name takes characters 3 and 4 of _gsLetoGK. For example, "2024" gives
                ' KONTO24. A value shorter than four characters throws
                ' ArgumentOutOfRangeException, and the outer Catch then skips every later table.
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='KONTO" & _gsLetoGK.Substring(2, 2) & "'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' The year suffix makes one chart table per year value. A run with a new
                    ' _gsLetoGK adds a new KONTOyy table and leaves the older ones in place.
                    cSQL._sSQL = "CREATE TABLE [dbo].[KONTO" & _gsLetoGK.Substring(2, 2) & "](" & _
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
                                         "[VrstaPosla] [nvarchar](5) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='kontoamort'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' The check uses 'kontoamort' while the table is created as KontoAmort. This
                    ' works only under a case-insensitive collation.
                    cSQL._sSQL = "CREATE TABLE [dbo].[KontoAmort](" & _
                                                 "[konto] [nvarchar](8) NULL," & _
                                                 "[kontoAM] [nvarchar](8) NULL," & _
                                                 "[KontoPopNab] [nvarchar](8) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='nacinkonta'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[nacinkonta](" & _
                                         "[Nacin] [nvarchar](10) NULL," & _
                                         "[Opis] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='nahajalisca'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[nahajalisca](" & _
                                         "[SifraNH] [nvarchar](8) NULL," & _
                                         "[OpisNH] [nvarchar](40) NULL," & _
                                         "[StrMes] [nvarchar](8) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='nastnaziva'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' VrednostSpr is ntext, so TEXTIMAGE_ON places its large-value data in the
                    ' PRIMARY filegroup as well.
                    cSQL._sSQL = "CREATE TABLE [dbo].[nastnaziva](" & _
                                         "[ImeSpr] [nvarchar](40) NULL," & _
                                         "[VrednostSpr] [ntext] NULL," & _
                                         "[Uporabnik] [nvarchar](10) NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='obros'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Holds twelve numbered Amort columns per Leto and SifraOS row, plus a
                    ' two-character TipAm.
                    cSQL._sSQL = "CREATE TABLE [dbo].[obros](" & _
                                                 "[Leto] [int] NULL," & _
                                                 "[SifraOS] [nvarchar](20) NULL," & _
                                                 "[Amort1] [decimal](18, 9) NULL," & _
                                                 "[Amort2] [decimal](18, 9) NULL," & _
                                                 "[Amort3] [decimal](18, 9) NULL," & _
                                                 "[Amort4] [decimal](18, 9) NULL," & _
                                                 "[Amort5] [decimal](18, 9) NULL," & _
                                                 "[Amort6] [decimal](18, 9) NULL," & _
                                                 "[Amort7] [decimal](18, 9) NULL," & _
                                                 "[Amort8] [decimal](18, 9) NULL," & _
                                                 "[Amort9] [decimal](18, 9) NULL," & _
                                                 "[Amort10] [decimal](18, 9) NULL," & _
                                                 "[Amort11] [decimal](18, 9) NULL," & _
                                                 "[Amort12] [decimal](18, 9) NULL," & _
                                                 "[TipAm] [nvarchar](2) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='obrdi'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Has twelve Amort and twelve Kosi columns per Leto and SifraDI. The tab
                    ' inside the literal is plain whitespace to SQL Server.
                    cSQL._sSQL = "CREATE TABLE [dbo].[obrdi](" & _
                                         "[Leto] [int] NULL," & _
                                         "	[SifraDI] [nvarchar](20) NULL," & _
                                         "[Amort1] [decimal](18, 9) NULL," & _
                                         "[Amort2] [decimal](18, 9) NULL," & _
                                         "[Amort3] [decimal](18, 9) NULL," & _
                                         "[Amort4] [decimal](18, 9) NULL," & _
                                         "[Amort5] [decimal](18, 9) NULL," & _
                                         "[Amort6] [decimal](18, 9) NULL," & _
                                         "[Amort7] [decimal](18, 9) NULL," & _
                                         "[Amort8] [decimal](18, 9) NULL," & _
                                         "[Amort9] [decimal](18, 9) NULL," & _
                                         "[Amort10] [decimal](18, 9) NULL," & _
                                         "[Amort11] [decimal](18, 9) NULL," & _
                                         "[Amort12] [decimal](18, 9) NULL," & _
                                         "[Kosi1] [decimal](18, 9) NULL," & _
                                         "[Kosi2] [decimal](18, 9) NULL," & _
                                         "[Kosi3] [decimal](18, 9) NULL," & _
                                         "[Kosi4] [decimal](18, 9) NULL," & _
                                         "[Kosi5] [decimal](18, 9) NULL," & _
                                         "[Kosi6] [decimal](18, 9) NULL," & _
                                         "[Kosi7] [decimal](18, 9) NULL," & _
                                         "[Kosi8] [decimal](18, 9) NULL," & _
                                         "[Kosi9] [decimal](18, 9) NULL," & _
                                         "[Kosi10] [decimal](18, 9) NULL," & _
                                         "[Kosi11] [decimal](18, 9) NULL," & _
                                         "[Kosi12] [decimal](18, 9) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='proginf'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' The vbCrLf and indentation are only whitespace in the batch and do not
                    ' change the table. proginf gets no seed row here.
                    cSQL._sSQL = "CREATE TABLE [dbo].[proginf](" & _
                                             "[Sifra] [smallint] NULL," & vbCrLf & _
                                             "                     [Naziv1] [nvarchar](55) NULL," & vbCrLf & _
                                             "                     [Naziv2] [nvarchar](55) NULL," & vbCrLf & _
                                             "                     [Naslov] [nvarchar](40) NULL," & vbCrLf & _
                                             "                    [Posta] [nvarchar](10) NULL," & vbCrLf & _
                                             "                     [Kraj] [nvarchar](20) NULL," & vbCrLf & _
                                             "                     [DUR] [nvarchar](30) NULL," & vbCrLf & _
                                             "                     [Davcna] [nvarchar](20) NULL," & vbCrLf & _
                                             "                     [Regst] [nvarchar](10) NULL," & vbCrLf & _
                                             "                     [Mat_st] [nvarchar](13) NULL," & vbCrLf & _
                                             "                     [EMSO] [nvarchar](13) NULL," & vbCrLf & _
                                             "                     [sifdejav] [nvarchar](8) NULL," & vbCrLf & _
                                             "                     [tel] [nvarchar](16) NULL," & vbCrLf & _
                                             "                     [fax] [nvarchar](16) NULL," & vbCrLf & _
                                             "                     [email] [nvarchar](40) NULL," & vbCrLf & _
                                             "                     [racun] [nvarchar](16) NULL," & vbCrLf & _
                                             "                     [sklic_racun] [nvarchar](28) NULL," & vbCrLf & _
                                             "                     [SifraDavcKontrol] [nvarchar](15) NULL," & vbCrLf & _
                                             "                     [elekt_pr] [nvarchar](50) NULL," & vbCrLf & _
                                             "                     [PotPrenos] [nvarchar](50) NULL," & vbCrLf & _
                                             "                     [Dodatno] [nvarchar](10) NULL," & vbCrLf & _
                                             "                    [test_najema] [nvarchar](100) NULL," & vbCrLf & _
                                             "                    [Verzija] [decimal](8,2) NULL," & vbCrLf & _
                                             "                    [TIP_BAZE] [nvarchar](10) NULL," & vbCrLf & _
                                             "	                [ZAD_NADGRADNJA] [datetime] NULL) " & _
                                             " ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='registerdi'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' SifraDI is nvarchar(20), matching kjedi, obrdi and ZgodovinaDI, which refer
                    ' to the same codes.
                    cSQL._sSQL = "CREATE TABLE [dbo].[RegisterDI](" & _
                                         "[SifraDI] [nvarchar](20) NULL," & _
                                         "[NazivDI1] [nvarchar](40) NULL," & _
                                         "[NazivDI2] [nvarchar](40) NULL," & _
                                         "[DatPridob] [datetime] NULL," & _
                                         "[DatAktiv] [datetime] NULL," & _
                                         "[Proizvajalec] [nvarchar](40) NULL," & _
                                         "[Stranka] [nvarchar](8) NULL," & _
                                         "[Racun] [nvarchar](20) NULL," & _
                                         "[GrupaDI] [nvarchar](8) NULL," & _
                                         "[Konto] [nvarchar](8) NULL," & _
                                         "[AMSkupina] [nvarchar](8) NULL," & _
                                         "[NabVrednost] [decimal](18, 9) NULL," & _
                                         "[Kosi] [decimal](18, 9) NULL," & _
                                         "[Enota] [nvarchar](3) NULL," & _
                                         "[Aktivno] [bit] NULL," & _
                                         "[StrMes] [nvarchar](8) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='registeros'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' SifraOS is nvarchar(20), matching obros and ZgodovinaOS. OsnovnaSifraOS has
                    ' the same width.
                    cSQL._sSQL = "CREATE TABLE [dbo].[RegisterOS](" & _
                                         "[SifraOS] [nvarchar](20) NULL," & vbCrLf & _
                                         "                     [NazivOS1] [nvarchar](40) NULL," & vbCrLf & _
                                         "                    [NazivOS2] [nvarchar](40) NULL," & vbCrLf & _
                                         "                    [DatPridob] [datetime] NULL," & vbCrLf & _
                                         "                    [DatAktiv] [datetime] NULL," & vbCrLf & _
                                         "                    [Proizvajalec] [nvarchar](40) NULL," & vbCrLf & _
                                         "                    [Stranka] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [Racun] [nvarchar](20) NULL," & vbCrLf & _
                                         "                    [GrupaOS] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [StrMes] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [Nahajalisce] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [Konto] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [AMSkupina] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [NabVrednost] [decimal](18, 9) NULL," & vbCrLf & _
                                         "                    [ProcPreostVred] [decimal](18, 9) NULL," & vbCrLf & _
                                         "                    [Aktivno] [bit] NULL," & vbCrLf & _
                                         "                    [SifPovezava] [nvarchar](12) NULL," & vbCrLf & _
                                         "                    [OsnovnaSifraOS] [nvarchar](20) NULL," & vbCrLf & _
                                         "                    [LetoIzdelave] [smallint] NULL," & vbCrLf & _
                                         "                    [SerijskaSt] [nvarchar](30) NULL," & vbCrLf & _
                                         "                    [SklicDK] [nvarchar](17) NULL," & vbCrLf & _
                                         "                    [Kreditodaj] [nvarchar](8) NULL," & vbCrLf & _
                                         "                    [NazivKreditodaj] [nvarchar](40) NULL," & vbCrLf & _
                                         "                    [StPogKredita] [nvarchar](30) NULL," & vbCrLf & _
                                         "                    [ProcZmanjsajAM] [decimal](18, 9) NULL," & vbCrLf & _
                                         "                    [OstVredOS] [decimal](18, 9) NULL" & vbCrLf & _
                                         "                    ) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='sektor'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[SEKTOR](" & _
                                                 "[Sifra] [nvarchar](7) NULL," & _
                                                 "[Naziv] [nvarchar](30) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='stranke'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Stranke.SIFRA is nvarchar(8), the same width as the Stranka columns in
                    ' RegisterOS and RegisterDI and as strnaz.SIFRA.
                    cSQL._sSQL = "CREATE TABLE [dbo].[Stranke](" & _
                                                     "[SIFRA] [nvarchar](8) NULL," & _
                                                     "[PLACNIK] [nvarchar](8) NULL," & _
                                                     "[NAZIV1] [nvarchar](40) NULL," & _
                                                     "[naziv2] [nvarchar](40) NULL," & _
                                                     "[Naslov] [nvarchar](40) NULL," & _
                                                     "[POSTA] [nvarchar](10) NULL," & _
                                                     "[KRAJ] [nvarchar](34) NULL," & _
                                                     "	[RACUN] [nvarchar](18) NULL," & _
                                                     "[Sklic] [nvarchar](28) NULL," & _
                                                     "[Valuta] [smallint] NULL," & _
                                                     "[Telefon] [nvarchar](40) NULL," & _
                                                     "[Fax] [nvarchar](40) NULL," & _
                                                     "[ProcRabata] [decimal](18, 9) NULL," & _
                                                     "[Dejavnost] [nvarchar](7) NULL," & _
                                                     "[Skupina] [nvarchar](2) NULL," & _
                                                     "[Opombe] [nvarchar](40) NULL," & _
                                                     "[Izjava] [nvarchar](26) NULL," & _
                                                     "[Pogodba] [nvarchar](20) NULL," & _
                                                     "[Davcnast] [nvarchar](20) NULL," & _
                                                     "[Drzava] [nvarchar](3) NULL," & _
                                                     "[Email] [nvarchar](40) NULL," & _
                                                     "[Kontaktna] [nvarchar](40) NULL," & _
                                                     "[Zavezanec] [nvarchar](1) NULL," & _
                                                     "[Cenik] [nvarchar](3) NULL," & _
                                                     "[Deviza] [nvarchar](3) NULL," & _
                                                     "[naziv3] [nvarchar](40) NULL," & _
                                                     "[oznaka] [bit] NULL," & _
                                                     "[provizija] [decimal](18, 9) NULL," & _
                                                     "[promet] [decimal](18, 9) NULL," & _
                                                     "[placano] [decimal](18, 9) NULL," & _
                                                     "[tipcene] [nvarchar](1) NULL," & _
                                                     "[potnik] [nvarchar](7) NULL," & _
                                                     "[www] [nvarchar](40) NULL," & _
                                                     "[Analitika] [nvarchar](7) NULL," & _
                                                     "[DZapPog] [datetime] NULL," & _
                                                     "[Banka] [nvarchar](40) NULL," & _
                                                     "[Aktivna] [bit] NULL," & _
                                                     "[Tipodpr] [nvarchar](1) NULL," & _
                                                     "[NacinPlaci] [nvarchar](1) NULL," & _
                                                     "[Rabat2] [decimal](18, 9) NULL," & _
                                                     "[TipStrank] [nvarchar](2) NULL," & _
                                                     "	[SifBan] [nvarchar](7) NULL," & _
                                                     "[VrstaPosla] [nvarchar](8) NULL," & _
                                                     "[Sektor] [nvarchar](7) NULL," & _
                                                     "[Opombe1] [nvarchar](40) NULL," & _
                                                     "	[Opombe2] [nvarchar](40) NULL," & _
                                                     "[SaldoOdp] [decimal](18, 9) NULL," & _
                                                     "[datsprem] [date] NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='strnaz'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' NAZIV is nvarchar(max), so names of any length fit, unlike the fixed widths
                    ' elsewhere.
                    cSQL._sSQL = "CREATE TABLE [dbo].[strnaz](" & _
                                                   "[SIFRA] [nvarchar](8) NULL," & _
                                                   "[NAZIV] [nvarchar](max) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='stroskovnamesta'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[StroskovnaMesta](" & _
                                                 "[SifraSM] [nvarchar](8) NULL," & _
                                                 "[OpisSM] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='tip'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[Tip](" & _
                                                     "[Tip] [nvarchar](50) NULL," & _
                                                     "[Naziv] [nvarchar](20) NULL," & _
                                                     "[Nacin] [nvarchar](10) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='tipcene'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[TIPCENE](" & _
                                                    "[TipCene] [nvarchar](1) NULL," & _
                                                    "[Opis] [nvarchar](20) NULL," & _
                                                    "[Tip] [nvarchar](1) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='tipkonta'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' TIPKONTA.Tip is one character, matching the Tip column of the KONTOyy table.
                    cSQL._sSQL = "CREATE TABLE [dbo].[TIPKONTA](" & _
                                                 "[Tip] [nvarchar](1) NULL," & _
                                                 "[Opis] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                ' The TIPKONTA seed is checked on its own, by row count instead of by table
                ' creation. An existing but empty TIPKONTA is therefore refilled on every run.
                cSQL._sSQL = "SELECT count(*) FROM TIPKONTA"
                If cSQL._Izvedi_Sql = 0 Then
                    ' The three INSERTs run as one batch. The values are positional, so adding a
                    ' column to TIPKONTA would make them fail. The literals have no N prefix, so
                    ' letters such as č go through the code page of the database collation.
                    cSQL._sSQL = "insert into TIPKONTA values('A','Konto ima analitiko');" & _
                                                "insert into TIPKONTA values('F','Finančni navadni konto');" & _
                                                "insert into TIPKONTA values('S','Odpira saldakonte')"
                    cSQL._ExecuteStoredProcedure()
                End If
                ' The seed for TIPSPREMEMBE lives inside the creation branch. If the insert batch
                ' fails after the table is created, the table stays empty on later runs.
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='tipspremembe'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[TIPSPREMEMBE](" & _
                                                   "[Tip] [nvarchar](1) NULL," & _
                                                   "[Opis] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                    ' Nine one-letter change types are inserted in a single batch. They fit the
                    ' nvarchar(1) Tip column used by ZgodovinaOS and ZgodovinaDI.
                    cSQL._sSQL = "insert into TIPSPREMEMBE values('I','Izločitev iz obr. amortizacije');" & _
                             "insert into TIPSPREMEMBE values('K','Končna vrednost');" & _
                             "insert into TIPSPREMEMBE values('L','Oslabitev');" & _
                             "insert into TIPSPREMEMBE values('O','Odpis');" & _
                             "insert into TIPSPREMEMBE values('P','Okrepitev');" & _
                             "insert into TIPSPREMEMBE values('S','Sprememba med letom');" & _
                             "insert into TIPSPREMEMBE values('V','Vrnitev v obr. amortizacije');" & _
                             "insert into TIPSPREMEMBE values('Z','Začetna vrednost');" & _
                             "insert into TIPSPREMEMBE values('D','Delni odpis, prodaja');"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='tipstrank'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' TIPSTRANK.Sifra is two characters, which allows the combined code DK.
                    cSQL._sSQL = "CREATE TABLE [dbo].[TIPSTRANK]([Sifra] [nvarchar](2) NULL," & _
                                               "[Naziv] [nvarchar](25) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                    ' Four rows, only in the run that creates the table; the two-letter code
                    ' matches Stranke.TipStrank nvarchar(2).
                    cSQL._sSQL = "insert into TIPSTRANK values('D','DOBAVITELJI');" & _
                             "insert into TIPSTRANK values('DK','DOBAVITELJI IN KUPCI');" & _
                             "insert into TIPSTRANK values('K','KUPCI');" & _
                             "insert into TIPSTRANK values('O','Ostalo');"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='uporabnik'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' The user table is created and seeded in the same branch, so an existing
                    ' Uporabnik table is never given a starting row.
                    cSQL._sSQL = "CREATE TABLE [dbo].[Uporabnik](" & _
                                         "[Uporabnik] [nvarchar](7) NULL," & _
                                         "[User] [nvarchar](50) NULL," & _
                                         "[Password] [nvarchar](50) NULL," & _
                                         "[Naziv] [nvarchar](50) NULL," & _
                                         "[Prijavljen] [bit] NULL," & _
                                         "[Skupina] [nvarchar](50) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                    ' Values map by position to the six columns in their declared order: Uporabnik
                    ' '001', then User, Password and Naziv, Prijavljen 0, and Skupina NULL.
                    cSQL._sSQL = "insert into UPORABNIK values('001','Admin','Admin','Admin',0,NULL);"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='vrstadavka'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' Vrsta is four characters, the length of the longest codes such as D20A.
                    cSQL._sSQL = "CREATE TABLE [dbo].[VRSTADAVKA](" & _
                                         "[Vrsta] [nvarchar](4) NULL," & _
                                         "	[Opis] [nvarchar](40) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                    ' Twenty-five tax kinds are inserted in one batch, only in the run that
                    ' creates the table. Any failing statement is reported by the outer Catch and
                    ' skips the tables that follow.
                    cSQL._sSQL = "insert into vrstadavka values('B','Neodbiti davek');" & _
                 "insert into vrstadavka values('D20','Domača nab. 22%');" & _
                 "insert into vrstadavka values('D20A','Domača nab. 22% (avansi)');" & _
                 "insert into vrstadavka values('D85','Domača nab. 9,5%');" & _
                 "insert into vrstadavka values('D85A','Domača nab. 9,5% (avansi)');" & _
                 "insert into vrstadavka values('E20','Obračunan DDV iz EU 22%');" & _
                 "insert into vrstadavka values('E85','Obračunan DDV iz EU 9,5%');" & _
                 "insert into vrstadavka values('I','Izvoz za tujino');" & _
                 "insert into vrstadavka values('K20','Končni potrošniki 22%');" & _
                 "insert into vrstadavka values('K20A','Končni potrošniki 22% (avansi)');" & _
                 "insert into vrstadavka values('K85','Končni potrošniki 9,5%');" & _
                 "insert into vrstadavka values('K85A','Končni potrošniki 9,5% (avansi)');" & _
                 "insert into vrstadavka values('N','Neobdavčeno');" & _
                 "insert into vrstadavka values('O','Ostale oprostitve');" & _
                 "insert into vrstadavka values('O20','Odbit DDV iz EU 22%');" & _
                 "insert into vrstadavka values('O85','Odbit DDV iz EU 9,5%');" & _
                 "insert into vrstadavka values('P','Pavšalni davek 4%');" & _
                 "insert into vrstadavka values('T20','Tuji zavezanci 22%');" & _
                 "insert into vrstadavka values('T85','Tuji zavezanci 9,5%');" & _
                 "insert into vrstadavka values('U20','Uvoz 22%');" & _
                 "insert into vrstadavka values('U85','Uvoz 9,5%');" & _
                 "insert into vrstadavka values('Z20','Domači zavezanci 22%');" & _
                 "insert into vrstadavka values('Z20A','Domači zavezanci 22% (avansi)');" & _
                 "insert into vrstadavka values('Z85','Domači zavezanci 9,5%');" & _
                 "insert into vrstadavka values('Z85A','Domači zavezanci 9,5% (avansi)');"
                    cSQL._ExecuteStoredProcedure()
                End If

                ' ZgodovinaDI is checked and created like the other company tables, with no seed
                ' rows.
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='zgodovinadi'"
                If cSQL._Izvedi_Sql = 0 Then
                    cSQL._sSQL = "CREATE TABLE [dbo].[ZgodovinaDI](" & _
                                                 "[SifraDI] [nvarchar](20) NULL," & _
                                                 "[DatSpremembe] [datetime] NULL," & _
                                                 "[Opis] [nvarchar](30) NULL," & _
                                                 "[Tip] [nvarchar](1) NULL," & _
                                                 "[Kosi] [decimal](18, 9) NULL," & _
                                                 "[Nabavna] [decimal](18, 9) NULL," & _
                                                 "[PopNabavna] [decimal](18, 9) NULL," & _
                                                 "[Uporabnik] [nvarchar](7) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='zgodovinaos'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' ZgodovinaOS has more value columns than ZgodovinaDI (impairment,
                    ' reinforcement, revaluation percent, end period and year), but no Kosi
                    ' column.
                    cSQL._sSQL = "CREATE TABLE [dbo].[ZgodovinaOS](" & _
                                             "[SifraOS] [nvarchar](20) NULL," & _
                                             "[DatSpremembe] [datetime] NULL," & _
                                             "[Opis] [nvarchar](30) NULL," & _
                                             "[Tip] [nvarchar](1) NULL," & _
                                             "[Nabavna] [decimal](18, 9) NULL," & _
                                             "[PopNabavna] [decimal](18, 9) NULL," & _
                                             "[Uporabnik] [nvarchar](7) NULL," & _
                                             "[StrMes] [nvarchar](8) NULL," & _
                                             "[NabavnaOslab] [decimal](18, 9) NULL," & _
                                             "[PopNabavnaOslab] [decimal](18, 9) NULL," & _
                                             "[NabavnaOkrep] [decimal](18, 9) NULL," & _
                                             "[PopNabavnaOkrep] [decimal](18, 9) NULL," & _
                                             "[ProcentPrevred] [decimal](18, 9) NULL," & _
                                             "[ObdKonecAm] [int] NULL," & _
                                             "[LetoKonecAm] [int] NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                cSQL._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='nastavitve'"
                If cSQL._Izvedi_Sql = 0 Then
                    ' nastavitve is created empty. UPORABNIK is three characters, matching the
                    ' '001' code seeded into Uporabnik.
                    cSQL._sSQL = "CREATE TABLE [dbo].[nastavitve](" & _
                                         "[UPORABNIK] [nvarchar](3) NULL," & _
                                         "[SPREMENLJIVKA] [nvarchar](255) NULL," & _
                                         "[TIP] [nvarchar](1) NULL," & _
                                         "[VREDNOST] [nvarchar](255) NULL," & _
                                         "[OPIS] [nvarchar](255) NULL," & _
                                         "[LABELA] [nvarchar](1) NULL," & _
                                         "[ZAPOREDJE] [int] NULL," & _
                                         "[VRSTA] [nvarchar](2) NULL," & _
                                         "[COLOR] [nvarchar](20) NULL) ON [PRIMARY]"
                    cSQL._ExecuteStoredProcedure()
                End If
                ' The synonyms let queries in the company database use POSTE and VALUTA without
                ' naming KNJSKUPNA. Each is created only when no synonym of that name exists. SQL
                ' Server resolves a synonym's target when it is used, not when it is created.
                cSQL._sSQL = " IF not EXISTS (SELECT * FROM sys.synonyms WHERE name = N'poste')  " & _
                              "CREATE SYNONYM [dbo].[POSTE] FOR [KNJSKUPNA].[dbo].[poste];  " & _
                              "IF not EXISTS (SELECT * FROM sys.synonyms WHERE name = N'valuta')  " & _
                              "CREATE SYNONYM [dbo].[VALUTA] FOR [KNJSKUPNA].[dbo].[valuta];"
                cSQL._ExecuteStoredProcedure()
            Catch ex As Exception
                ' Reports the first failure in the company block. All steps after it are skipped
                ' until the method is run again.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using

    End Sub

End Module
