' Brings an existing SQL Server database up to the tables, columns and data this program expects.
' Most changes are guarded, so a later run skips what is already in place. Each guard checks
' sys.columns, sys.tables or sys.objects before an ALTER or CREATE, and a new column is then
' backfilled so older rows get a value. After that, the single routine reads the version stored in
' proginf and works through a chain of version blocks, each doing its migration work and then
' writing its own version number. The order matters: columns must exist before the version blocks
' and the amortisation recalculations use them, and proginf must have a row before its version is
' read.
Imports CynoTia.MStandard
Imports CynoTia.HDA
Imports CynoTia.AppVars
Imports CynoTia.Nastavitve
Partial Module MFunkcijeOS
#Region "Nadgradnja baze"
    Public Sub _NadgradnjaBazeOS()
        ' Holds two kinds of value in turn: first the 0/1 "column is missing" flags, later the
        ' database version read from proginf, and then a flag again inside the version 2 block.
        Dim nJePolje As Decimal
        'preveri ali je polje ze dodano
        Using _SQL As New HDABase("P", 120)
            ' The query returns 1 when the column is absent and 0 when it exists, so the value
            ' read back is "needs adding"; every later check in this routine uses the same
            ' pattern.
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'OstVredOS' AND Object_ID = Object_ID(N'registeros')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then ' ce ne dodaj
            Using _SQL As New HDABase("P", 120)
                ' In SQL Server a nullable column added with a DEFAULT leaves existing rows NULL
                ' unless WITH VALUES is given, which is why the next statement sets every existing
                ' row to 0.
                _SQL._sSQL = "ALTER TABLE registeros ADD OstVredOS [decimal](18, 9) DEFAULT 0; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update registerOS set OstVredOS=0"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'stopnja' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                ' The new stopnja column is nullable, so rows that the backfill below cannot match
                ' keep NULL.
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD stopnja decimal(18,9) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Each history row gets the rate of its asset's depreciation group: the asset is
                ' matched on SifraOS, and its AMSkupina is looked up in amskupine.SifraAM. Rows
                ' whose asset or group has no match are not touched.
                _SQL._sSQL = "update ZgodovinaOS set stopnja=amskupine.Stopnja from RegisterOS,amskupine where Zgodovinaos.SifraOS=RegisterOS.SifraOS and RegisterOS.AMSkupina=amskupine.SifraAM "
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "If Not EXISTS(Select * FROM sys.columns  WHERE Name = N'konto' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD konto nvarchar(8) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Copies the asset's current konto onto every one of its history rows, so older
                ' history entries take today's register value. The AMSkupina, Nahajalisce and
                ' GrupaOS backfills below work the same way.
                _SQL._sSQL = "update ZgodovinaOS set konto=registeros.konto from RegisterOS where ZgodovinaOS.SifraOS=registeros.SifraOS"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'AMSkupina' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD AMSkupina nvarchar(8) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set AMSkupina=registeros.AMSkupina from RegisterOS where ZgodovinaOS.SifraOS=registeros.SifraOS"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Nahajalisce' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD Nahajalisce nvarchar(8) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set Nahajalisce=registeros.Nahajalisce from RegisterOS where ZgodovinaOS.SifraOS=registeros.SifraOS"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'GrupaOS' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD GrupaOS nvarchar(8) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set GrupaOS=registeros.GrupaOS from RegisterOS where ZgodovinaOS.SifraOS=registeros.SifraOS"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Kolicina' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE zgodovinaos ADD Kolicina decimal(18,9) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Existing history rows count as quantity 1, so older entries have a usable
                ' quantity once the column exists.
                _SQL._sSQL = "update ZgodovinaOS set kolicina=1"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            ' The same column name is checked a second time here, this time on the register table
            ' rather than the history table.
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Kolicina' AND Object_ID = Object_ID(N'registeros')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE registeros ADD Kolicina decimal(18,9) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update registerOS set kolicina=1"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        'DrobniInventar
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'DrobniInventar' AND Object_ID = Object_ID(N'registeros')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                ' After the column is added, existing assets are marked as not small inventory (0)
                ' by the update below.
                _SQL._sSQL = "ALTER TABLE registeros ADD DrobniInventar bit NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update registerOS set drobniinventar=0"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            ' Both label tables are created in one batch, and each IF NOT EXISTS guards only the
            ' CREATE directly after it. Either table can therefore be created on its own when only
            ' the other already exists.
            _SQL._sSQL = "IF  NOT EXISTS (SELECT * FROM  sys.tables WHERE name = N'oblikeetiket') " &
                " CREATE TABLE [dbo].[oblikeetiket]( " &
                " [OpisEtikete] [nvarchar](25) NULL, " &
                " [SirinaLista] [Int] NULL, " &
                " [VisinaLista] [Int] NULL, " &
                " [SirinaEtikete] [float] NULL, " &
                " [VisinaEtikete] [float] NULL, " &
                " [ZgornjiRob] [float] NULL, " &
                " [SpodnjiRob] [float] NULL, " &
                " [DesniRob] [float] NULL, " &
                " [LeviRob] [float] NULL, " &
                " [NavpicniRazmak] [Int] NULL, " &
                " [VodoravniRazmak] [Int] NULL, " &
                " [VirPodatkov] [nvarchar](500) NULL, " &
                " [ImeTiskalnika] [nvarchar](50) NULL, " &
                " [VirPapirja] [nvarchar](50) NULL, " &
                " [OpisRadioButton] [nvarchar](80) NULL, " &
                " [ZapStEtikete] [nvarchar](80) NULL " &
                " ) ON [PRIMARY]; " &
                " IF  NOT EXISTS (SELECT * FROM  sys.tables WHERE name = N'etikete') " &
                " CREATE TABLE [dbo].[etikete]( " &
                " [opisetikete] [nvarchar](25) NULL, " &
                " [vrh] [Int] NULL, " &
                " [levo] [Int] NULL, " &
                " [visina] [Int] NULL, " &
                " [sirina] [Int] NULL, " &
                " [tip] [nvarchar](20) NULL, " &
                " [vsebina] [nvarchar](100) NULL, " &
                " [Font] [nvarchar](50) NULL " &
                " ) " &
                "On [PRIMARY] "
            _SQL._ExecuteStoredProcedure()
        End Using

        Using _SQL As New HDABase("P", 120)
            ' The amortisation results table is created only when missing. The two columns added
            ' next are checked separately, so databases that already have the table also get them.
            _SQL._sSQL = "IF  NOT EXISTS (SELECT * FROM sys.tables WHERE NAME = N'ObracunOS') " &
                "CREATE TABLE [dbo].[ObracunOS](" &
            "[SifraOS] [nvarchar](20) NULL," &
            "[GrupaOS] [nvarchar](8) NULL," &
            "[StrMes] [nvarchar](8) NULL," &
            "[Nahajalisce] [nvarchar](8) NULL," &
            "[Konto] [nvarchar](8) NULL," &
            "[AMSkupina] [nvarchar](8) NULL," &
            "[AMStopnja] [decimal](18, 9) NULL," &
            "[Leto] [int] NULL," &
            " [Mesec] [int] NULL," &
            "[Amort] [decimal](18, 9) NULL" &
            ") ON [PRIMARY] "
            _SQL._ExecuteStoredProcedure()
        End Using
        Using _SQL As New HDABase("P", 120)
            ' Here the existence check and the ALTER run in one statement without a select, so no
            ' flag comes back to branch on. The register columns added below follow the same
            ' one-step form.
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Amort_oslab' AND Object_ID = Object_ID(N'obracunos')) " &
                                 " ALTER TABLE obracunos ADD [Amort_oslab] [decimal](18, 9) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Amort_okrep' AND Object_ID = Object_ID(N'obracunos')) " &
                                 " ALTER TABLE obracunos ADD [Amort_okrep] [decimal](18, 9) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        'LetoIzdelave
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'letoizdelave' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [letoizdelave] [int] NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using

        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'serijskast' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [serijskast] [nvarchar](30) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using

        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'sklicdk' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [sklicdk] [nvarchar](12) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using

        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'kreditodaj' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [kreditodaj] [nvarchar](8) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using

        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'nazivkreditodaj' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [nazivkreditodaj] [nvarchar](40) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'stpogkredita' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [stpogkredita] [nvarchar](30) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'opomba' AND Object_ID = Object_ID(N'registeros')) " &
                                 " ALTER TABLE registeros ADD [opomba] [nvarchar](1000) NULL; "
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        Using _SQL As New HDABase("P", 120)
            ' Type P or PC covers both SQL and CLR stored procedures. The query returns 1 when no
            ' procedure named _spObracunAM exists.
            _SQL._sSQL = "if Not EXISTS(SELECT * " &
   " FROM sys.objects" &
   " WHERE object_id = OBJECT_ID(N'[dbo].[_spObracunAM]') AND type in (N'P', N'PC')) " &
  " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            ' In this branch Reindexiraj runs before _spObracunAM is executed.
            Call Reindexiraj()
            Using _SQL As New HDABase("P", 120)
                ' The ledger year from _gsLetoGK is concatenated straight into the exec text as
                ' the procedure's argument.
                _SQL._sSQL = " exec _spObracunAM " & _gsLetoGK
                _SQL._ExecuteStoredProcedure()
            End Using
        End If

        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Verzija' AND Object_ID = Object_ID(N'proginf')) "
            _SQL._sSQL = _SQL._sSQL & " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                ' A newly added version column is set to 1.00 below, which places the database
                ' under every version threshold that follows.
                _SQL._sSQL = "ALTER TABLE proginf ADD Verzija decimal(8,2) NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set verzija=1.00"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "select count(*) from proginf"
            ' Counts the rows in proginf; zero means the table is empty and the version read below
            ' would have no row to read.
            nJePolje = JeNul(_SQL._Izvedi_Sql(), 1)
            If nJePolje = 0 Then
                ' Inserts a placeholder row so proginf has a record, then asks the user to fill in
                ' the basic data.
                _SQL._sSQL = "INSERT INTO Proginf (NAZIV1,NAZIV2,TIP_BAZE) " & "VALUES('TEST',''," & "'" & "OS" & "'" & ")"
                _SQL._ExecuteStoredProcedure()
                Call _MojMsg("Vpišite osnovne podatke pod Šifranti-Uporabnik!", "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
            End If
            _SQL._sSQL = "select verzija from proginf"
            ' From here on nJePolje holds the stored version. The blocks below compare against it
            ' without rereading it (until the version 2 block), so an old database passes through
            ' several blocks in one run.
            nJePolje = JeNul(_SQL._Izvedi_Sql(), 1)
        End Using
        ' Worked example: a database at 1.07 skips this block and the 1.07 block, then runs the
        ' 1.08, 2.0 and 2.1 blocks in turn.
        If nJePolje < 1.05 Then
            Using _SQL As New HDABase("P", 120)
                ' Before the data fix below, the current year's history and amortisation rows are
                ' copied into snapshot tables. The names contain a dot, so they are bracketed.
                ' Because of the NOT EXISTS guard, a later run keeps the first copy.
                _SQL._sSQL = "IF NOT EXISTS (SELECT * FROM sys.tables WHERE NAME = 'zgodovinaos1.04') " &
                     " select * into [zgodovinaos1.04] from zgodovinaos where year(datspremembe)=" & _gsLetoGK
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "If Not EXISTS (Select * FROM sys.tables WHERE NAME = 'obracunos1.04') " &
                     " select * into [obracunos1.04] from obracunos where leto=" & _gsLetoGK
                _SQL._ExecuteStoredProcedure()
            End Using

            Dim nPopraviti As Decimal
            Using _SQL As New HDABase("P", 120)
                ' Counts current-year history rows of tip 'Z' that have a rate of 100 or more, a
                ' nonzero popnabavna, and an asset activated in the current year. The count is
                ' taken before the update so it reflects the rows about to change.
                _SQL._sSQL = "select count(*) from zgodovinaos z left join registeros r on z.sifraos=r.sifraos where stopnja>=100 and year(datspremembe)=" & _gsLetoGK &
                " and tip='Z' and year(dataktiv)=" & AppVars._gsLetoGK & " and popnabavna<>0 "
                nPopraviti = JeNul(_SQL._Izvedi_Sql(), 0)
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Sets popnabavna to 0 on exactly the rows counted above; the WHERE clause matches
                ' the count query.
                _SQL._sSQL = "update zgodovinaos set popnabavna=0 from registeros r where " &
                " zgodovinaos.sifraos=r.sifraos and stopnja>=100 and year(datspremembe)=" & _gsLetoGK &
                " and tip='Z' and year(dataktiv)=" & AppVars._gsLetoGK & " and popnabavna<>0 "
                _SQL._ExecuteStoredProcedure()
            End Using
            ' The warning appears only when the count found at least one row, and the same update
            ' is then issued once more.
            If nPopraviti > 0 Then
                Call _MojMsg("POZOR! Šifram, ki imajo stopjo AM  100% in so bile nabavljene letos bom popravil zapis začetnem stanju in vpisal amortizacijo v mesec nabave.", "POZOR!", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                Using _SQL As New HDABase("P", 120)
                    _SQL._sSQL = "update zgodovinaos set popnabavna=0 from registeros r where " &
                    " zgodovinaos.sifraos=r.sifraos and stopnja>=100 and year(datspremembe)=" & _gsLetoGK &
                    " and tip='Z' and year(dataktiv)=" & AppVars._gsLetoGK & " and popnabavna<>0 "
                    _SQL._ExecuteStoredProcedure()
                End Using
            End If
            ' Indexes are rebuilt and both amortisation calculations rerun on the corrected data
            ' before 1.05 is written. If an earlier step throws, the stored version stays below
            ' 1.05 and this block runs again next time.
            Call Reindexiraj()
            Call _ObracunAmortOS()
            Call _ObracunAM()
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set verzija=1.05"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        ' This test still compares the version read before the 1.05 block, not the 1.05 just
        ' written.
        If nJePolje < 1.07 Then
            Call Reindexiraj()
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set verzija=1.07"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        If nJePolje < 1.08 Then
            ' Checks for the SQLSamoProg setting through Knjigovodstvo, using Upper so the
            ' comparison ignores case. The setting is inserted with an empty value only when no
            ' row exists.
            If JeNul(Knjigovodstvo._Izvedi_SQL("SELECT Count(*) FROM NastNaziva WHERE Upper(ImeSpr)='SQLSAMOPROG'"), 0) = 0 Then
                Using _SQL As New HDABase("P", 120)
                    _SQL._sSQL = "INSERT INTO NastNaziva (ImeSpr, VrednostSpr) VALUES('SQLSamoProg', '')"
                    _SQL._ExecuteStoredProcedure()
                End Using
            End If
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set verzija=1.08"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        If nJePolje < 2 Then
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Kolicina' AND Object_ID = Object_ID(N'zgodovinaos')) " &
                                 " select 1 else select 0"
                ' nJePolje is reused here for the column flag, so after this block it holds 0 or 1
                ' instead of the version. For example, starting from 1.08 with the column present,
                ' it becomes 0. The 2.1 test below then runs and the above-2.1 warning does not.
                nJePolje = _SQL._Izvedi_Sql()
            End Using
            If nJePolje = 1 Then
                Using _SQL As New HDABase("P", 120)
                    _SQL._sSQL = "ALTER TABLE zgodovinaos ADD Kolicina decimal(18,9) NULL; "
                    _SQL._ExecuteStoredProcedure()
                End Using
                Using _SQL As New HDABase("P", 120)
                    _SQL._sSQL = "update ZgodovinaOS set kolicina=1"
                    _SQL._ExecuteStoredProcedure()
                End Using
            End If
            Using _SQL As New HDABase("P", 120)
                ' Written only after the Kolicina check and backfill, so an interrupted run leaves
                ' the version below 2.0.
                _SQL._sSQL = "update proginf set verzija=2.0"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        If nJePolje < 2.1 Then
            Call Reindexiraj()
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set verzija=2.1"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        ' The warning appears when the value is above 2.1, the highest version this routine
        ' writes.
        If nJePolje > 2.1 Then
            Call _MojMsg("POZOR! Verzija programa ni enaka verziji baze. Obvezno pokličite IXDERO!", "POZOR!", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
        End If
        Using _SQL As New HDABase("P", 120)
            ' Only Izvajalec is checked; when it is missing, Nadgradnja and RacunNadgradnja are
            ' added with it, and they are not checked separately.
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'Izvajalec' AND Object_ID = Object_ID(N'ZgodovinaOS')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                ' A NOT NULL column added with a DEFAULT has that default filled into existing
                ' rows in SQL Server, so the ALTER succeeds on a table that already has data.
                _SQL._sSQL = "ALTER TABLE ZgodovinaOS ADD Izvajalec NVARCHAR(8) NOT NULL DEFAULT ''; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set Izvajalec=''"
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Nadgradnja follows the same NOT NULL with DEFAULT pattern, and the update below
                ' sets every existing row to 0.
                _SQL._sSQL = "ALTER TABLE ZgodovinaOS ADD Nadgradnja DECIMAL(18,9) NOT NULL DEFAULT 0; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set Nadgradnja=0"
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "ALTER TABLE ZgodovinaOS ADD RacunNadgradnja NVARCHAR(20) NOT NULL DEFAULT ''; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update ZgodovinaOS set RacunNadgradnja=''"
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
        Using _SQL As New HDABase("P", 120)
            _SQL._sSQL = "if Not EXISTS(SELECT * FROM sys.columns  WHERE Name = N'ZAD_NADGRADNJA' AND Object_ID = Object_ID(N'proginf')) " &
                                 " select 1 else select 0"
            nJePolje = _SQL._Izvedi_Sql()
        End Using
        If nJePolje = 1 Then
            Using _SQL As New HDABase("P", 120)
                ' ZAD_NADGRADNJA is nullable, and the update below gives the existing proginf row
                ' a fixed starting value.
                _SQL._sSQL = "ALTER TABLE proginf ADD ZAD_NADGRADNJA DATETIME NULL; "
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                _SQL._sSQL = "update proginf set ZAD_NADGRADNJA='20000101'"
                _SQL._ExecuteStoredProcedure()
            End Using
            Using _SQL As New HDABase("P", 120)
                ' Sifra is dropped and added again as nvarchar(100), so any values it held are
                ' lost. This runs only in the same pass that adds ZAD_NADGRADNJA, because that
                ' column's absence is the gate.
                _SQL._sSQL = "ALTER TABLE proginf DROP COLUMN Sifra; "
                _SQL._ExecuteStoredProcedure()
                _SQL._sSQL = "ALTER TABLE proginf ADD Sifra NVARCHAR(100); "
                _SQL._ExecuteStoredProcedure()
            End Using
        End If
    End Sub

#End Region

End Module
