Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.IO


Partial Public Class uvozOSfrm
    Inherits Form

    ''' <summary>
    ''' Creates the company database named in TextBox2, with its files in the folder in TextBox3, on
    ''' the server chosen in _objServerjiCBox. The steps run in this order: on master, KNJSKUPNA is
    ''' created if it is missing, then the company database is created. Next, in KNJSKUPNA, each
    ''' shared lookup table is created and seeded if it is missing. Last, in the company database,
    ''' the ledger tables are created and seeded, and synonyms are added to the shared tables. Each
    ''' stage has its own try block, which shows the error and then lets the method continue.
    ''' </summary>
    Private Sub _KreirajBazo(ByVal _ImeBaze As String)

        ' CREATE DATABASE is run from master, because neither target database may exist yet.
        AppVars._gsMaster = "server=" & _objServerjiCBox.Text & ";Database=master;USER=appuser;PWD=YOUR_PASSWORD"
        ' The shared connection object is cleared here, and again before each later HDABase, each
        ' time the target database changes.
        AppVars._objConnBazaSQL = Nothing
        ' The first HDABase is built with "M" right after _gsMaster has been pointed at master.
        ' Both CREATE DATABASE statements below go through this one instance, and the Using block
        ' disposes it before _gsBaza is switched to KNJSKUPNA.
        Using myApp As New HDABase("M", 120)
            ' Only the KNJSKUPNA count and its CREATE DATABASE are inside this try, so an error in
            ' either ends here and control moves on to the company database step.
            Try


                ' sys.databases is a server-wide catalog view, so the count can be taken from
                ' master. Database names are unique on a server, so the result is either 0 or 1.
                myApp._sSQL = "SELECT count(*)  FROM sys.databases srv where srv.name='KNJSKUPNA'"
                ' _Izvedi_Sql returns the count from the query above. KNJSKUPNA is created only
                ' when no database of that name exists, so it is shared by every company created
                ' later on the same server.
                If myApp._Izvedi_Sql = 0 Then
                    ' The statement is built in three appends: the PRIMARY file clause, the LOG ON
                    ' keyword and the log file clause. Each later piece begins with a space so the
                    ' pieces do not run together.
                    myApp._sSQL = "CREATE DATABASE [KNJSKUPNA] ON  PRIMARY "
                    ' The data file starts at 50000 KB and grows by 1024 KB each time. The log
                    ' starts at 1024 KB and grows by 10% up to 2048 GB, so its first growth adds
                    ' about 102 KB.
                    myApp._sSQL = myApp._sSQL & "( NAME = N'KNJSKUPNA', FILENAME = N'" & TextBox3.Text & "\KNJSKUPNA.mdf' , SIZE = 50000KB , MAXSIZE = UNLIMITED, FILEGROWTH = 1024KB ) "
                    ' Naming the log file explicitly keeps it next to the data file in the folder
                    ' from TextBox3. Without LOG ON, SQL Server would choose a log file of its
                    ' own.
                    myApp._sSQL = myApp._sSQL & " LOG ON "
                    ' With D:\Data in TextBox3 the log file is D:\Data\KNJSKUPNA_1.ldf and its
                    ' logical name is KNJSKUPNA_log. The data and log logical names therefore
                    ' differ, as SQL Server requires within one database.
                    myApp._sSQL = myApp._sSQL & "( NAME = N'KNJSKUPNA_log', FILENAME = N'" & TextBox3.Text & "\KNJSKUPNA_1.ldf' , SIZE = 1024KB , MAXSIZE = 2048GB , FILEGROWTH = 10%)"
                    ' _ExecuteStoredProcedure sends whatever text is in _sSQL at the moment of the
                    ' call, so each statement is fully built in _sSQL before the call is made.
                    myApp._ExecuteStoredProcedure()
                End If

            Catch ex As Exception
                ' Showing the message is the only handling. Nothing is returned or rethrown, so
                ' the caller of _KreirajBazo cannot tell that this step failed.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try


            ' This try block is separate from the one above, so a failure to create KNJSKUPNA, or
            ' to count it, does not stop the company database from being created. A failure here
            ' is only shown, and the method goes on to the shared tables and the company tables.
            Try

                ' If a database with this name already exists, this statement fails, the catch
                ' shows the server's message, and the method still goes on to the shared tables.
                ' The name is wrapped in brackets, so it is used as typed even when it contains
                ' spaces.
                myApp._sSQL = "CREATE DATABASE [" & TextBox2.Text & "] ON  PRIMARY "
                ' The files are named after the database. For example, with D:\Data and FIRMA1
                ' they are D:\Data\FIRMA1.mdf and D:\Data\FIRMA1_1.ldf. SQL Server resolves
                ' FILENAME on the server machine, so the folder must exist there.
                myApp._sSQL = myApp._sSQL & "( NAME = N'" & TextBox2.Text & "', FILENAME = N'" & TextBox3.Text & "\" & TextBox2.Text & ".mdf' , SIZE = 50000KB , MAXSIZE = UNLIMITED, FILEGROWTH = 1024KB ) "
                ' The logical names follow the same pattern as for KNJSKUPNA: FIRMA1 for the data
                ' file and FIRMA1_log for the log.
                myApp._sSQL = myApp._sSQL & " LOG ON "
                ' The sizes and growth settings are the same as for KNJSKUPNA, so both databases
                ' start with a 50000 KB data file and a 1024 KB log.
                myApp._sSQL = myApp._sSQL & "( NAME = N'" & TextBox2.Text & "_log', FILENAME = N'" & TextBox3.Text & "\" & TextBox2.Text & "_1.ldf' , SIZE = 1024KB , MAXSIZE = 2048GB , FILEGROWTH = 10%)"
                ' As for KNJSKUPNA, the whole text in _sSQL is a single CREATE DATABASE statement
                ' sent in one call.
                myApp._ExecuteStoredProcedure()
            Catch ex As Exception
                ' As above, the error is shown and not rethrown. The Using block then ends and the
                ' master instance is disposed.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using

        ' From here on the statements run in KNJSKUPNA. If KNJSKUPNA could not be created, each
        ' statement fails and the outer catch shows the error.
        AppVars._gsBaza = "server=" & _objServerjiCBox.Text & ";Database=KNJSKUPNA;USER=appuser;PWD=YOUR_PASSWORD"
        AppVars._objConnBazaSQL = Nothing
        ' This second instance, built with "P", runs every KNJSKUPNA statement: each existence
        ' check, each CREATE TABLE and seed batch, and the POSTE inserts in the loop further down.
        ' It stays open while a third instance reads the post-code file.
        Using myApp As New HDABase("P", 120)

            ' The shared tables are handled in a fixed order: KodeNamena, VrstaPosla, SIFBANK,
            ' VALUTA, OBRESTI and POSTE. An error in one leaves every table after it untouched for
            ' this run.
            Try
                ' The name is compared in upper case while the table is created as KodeNamena. The
                ' check therefore finds the table only under a case-insensitive collation;
                ' otherwise it returns 0 on every run and CREATE TABLE is attempted again.
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='KODENAMENA'"
                ' The table is created and seeded in the same branch, so the seed runs only right
                ' after creation. A table that exists but is empty is left as it is.
                If myApp._Izvedi_Sql = 0 Then
                    ' No column has a key or a NOT NULL rule, so the table itself accepts
                    ' duplicate or empty codes. The one-time seed is what keeps the list unique.
                    myApp._sSQL = "CREATE TABLE [dbo].[KodeNamena]("
                    ' Koda is four characters wide. So are STRANKE.KODANAMENA, Vhod.KodaNamena and
                    ' the KodaEksterna and KodaNamena columns in Virmani, so a code stored in any
                    ' of them fits here, and the reverse.
                    myApp._sSQL = myApp._sSQL & "[Koda] [nvarchar](4) NULL,"
                    ' vbTab is only whitespace inside the statement text and has no effect on the
                    ' table.
                    myApp._sSQL = myApp._sSQL & vbTab & "[Opis] [nvarchar](100) NULL"
                    ' ON [PRIMARY] puts the table in the primary filegroup, the only filegroup the
                    ' CREATE DATABASE statements above define.
                    myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"


                    ' The table is created in a call of its own. The seed batch is built and sent
                    ' only after that call returns.
                    myApp._ExecuteStoredProcedure()
                    ' All codes are four characters, the full width of Koda nvarchar(4), and each
                    ' description must fit in 100 characters. The whole list is sent as one batch.
                    myApp._sSQL = "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ACCT','Prenos sredstev med računi stranke znotraj banke');"
                    ' Each further row is appended as a separate INSERT ended by a semicolon, so
                    ' the batch is a run of independent statements. The codes are in alphabetical
                    ' order, 125 rows from ACCT to WTER.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ADVA','Plačilo avansa/predplačilo');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('AGRT','Plačilo subvencij v kmetijstvu');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('AIRB','Plačilo letalsekga prevoza');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ALMY','Plačilo preživnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ANNI','Plačilo anuitet, obrokov kredita');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ANTS','Plačilo storitve anestezije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('AREN','Plačilo povezano z vnosom /vpisom  terjatev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BECH','Plačilo pomoči staršem/skrbnikom za vzdrževanje otrok');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BENE','Plačila za brezposelne/ invalidne osebe');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BEXP','Plačilo poslovnih izdatkov/stroškov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BOCE','plačlilo povezano z vnosom konverzije  v zaledju');"
                    ' This description has 80 characters, among the longest in the list and within
                    ' the 100 that Opis nvarchar(100) allows.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BONU','Plačilo regresa,odpravnin,jubilejne nagrade,rente,pogodbeno delo,podjemna pogodba');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('BUSB','Plačilo avtobusnega prevoza');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CASH','Upravljanje z denarnimi sredstvi - splošni nalog');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CBFF','Plačila za dodatne ugodnosti po upokojitvi');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CBTV','Plačilo računa za kabelsko TV');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CCRD','Plačilo s kreditno kartico');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CDBL','Plačilo računa za kreditno kartico');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CDCB','Kartična plačila z gotovinskim vračilom');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CDCD','Dvig govotine na bankomatih,okenncih,POS');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CDOC','Plačlia s kartico/igre na srečo');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CDQC','Plačila s kartico v igralnicah');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CFEE','Plačilo stroškov preklica/odpovedi');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CHAR','Plačilo v dobrodelne namene');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CLPR','Plačilo avtomobilskega posojila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CMDT','Plačilo blaga/izdelkov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('COLL','Zbiranje sredstev na podlagi kreditnih/debetnih plačil');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('COMC','Plačilo komercialnega kredita');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('COMM','Plačilo provizije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('COMT','Plačilo tretje osebe v imenu potrošnika');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('COST','Plačilo stroškov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CPYR','Plačilo avtorske pravice');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CSDB','Dvig gotovine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CSLP','Plačilo podjeta banki za financiranje socialnih posoji uslužbencem');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('CVCF','Plačilo pripomočkov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DBTC','Plačilo na podlagi debetnega naloga');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DCRD','Plačilo z debetno kartico');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DEPT','Polog denarnih sredstev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DERI','Plačilo storitev poslovanja z izpeljanimi finančnimi instrumenti');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DIVD','Izplačilo dividend');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DMEQ','Plačilo medicinske opreme');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('DNTS','Plačilo zobozdravstvih storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ELEC','Plačilo električne energije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ENRG','Plačilo javnim gospodarskim službam');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ESTX','Plačilo davka na nepremičnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('FERB','Plačilo ladijskega prevoza');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('FREX','Plačilo menjalniških in deviznih poslov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GASB','Plačilo računa za plin');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GDDS','Plačilo nakupa in prodaje blaga');"
                    ' Keep this row. The Virmani defaults for KodaEksterna and KodaNamena are
                    ' 'GDSV', so removing it would leave those defaults naming a code that is not
                    ' in this list.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GDSV','Plačilo blaga in storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GOVI','Plačilo državnega zavarovanja');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GOVT','Plačila državnemu organu ali s strani državnega organa');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GSCB','Gotovinsko plačilo blaga in storitev');"
                    ' The four rows GVEA to GVED differ only in their last letter and in the
                    ' category letter at the end of the description.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GVEA','Avstrijski vladni uslužbenci kategorije A');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GVEB','Avstrijski vladni uslužbenci kategorije B');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GVEC','Avstrijski vladni uslužbenci kategorije C');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('GVED','Avstrijski vladni uslužbenci kategorije D');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HEDG','Plačilo hedgin poslov (zaščita pred tveganji)');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HLRP','Plačilo stanovanjskega posojila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HLTC','Plačilo zdravstvene oskrbe na domu');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HLTI','Plačilo zdravstvenega zavarovanja');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HSPC','Plačilo oskrbe v bolnici');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('HSTX','Plačilo stanovanjskega davka');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ICCP','Nakazilo kritja za plačilo s kreditno kartico');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ICRF','Plačilo oskrbe nujne/prve pomoči');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('IDCP','Nakazilo kritja za plačilo z debetno kartico');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('IHRP','Plačilo  obroka najemnine po pogodbi');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INPC','Premija avtomobilskega zavarovanja');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INSM','Plačilo  obroka');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INSU','Plačilo zavarovalne premije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INTC','Interno plačilo');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INTE','Plačilo obresti');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('INTX','Plačilo davka na dobiček');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LBRI','Plačilo zavarovanja delavca');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LICF','Licenčna provizija/licenčnina');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LIFI','Plačilo življenjskega zavarovanja');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LIMA','Prenos sredstev - upravljanje z likvidnostjo');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LOAN','Nakazilo posojila posojilojemalcu');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LOAR','Plačilo posojila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('LTCF','Plačilo dolgotrajne bolnišnične oskrbe');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('MDCS','Plačilo zdravstveih storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('MSVC','Večnamenske storitve (študentsko delo,rejnine,nerezidentom)');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('NETT','Pobot/neto izravnava');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('NITX','Davek na čisti dobiček');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('NOWS','Plačilo ostalih storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('NWCH','Plačilo omrežnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('NWCM','Plačilo mrežnih povezav');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('OFEE','Plačilo otvoritvene provizije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('OTHR','Druga plačila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('OTLC','Plačilo drugi računi-telekomunikacije');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PADD','Plačila vnaprej odobrenih obremenitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PAYR','Plačilo javnih del in nadomestil (po plačilni listi)');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PENS','Izplačilo pokojnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PHON','Plačilo telefonskega računa');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('POPE','Plačilo na prodajnem mestu');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PPTI','Plačilo zavarovanja lastnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PRCP','Izplačilo potnih/materialnih stroškov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PRME','Plačilo plemenitih kovin');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('PTSP','Plačilni specifikacije pogojev plačila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('RCKE','Plačilo s ponovno predložitvijo čeka');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('RCPT','Plačilo izdaje  potrdila o izvršenem plačilu');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('REFU','Povračilo denarnih sredstev/dohodnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('RENT','Plačilo najemnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('RINP','Plačilo trajnika');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('RLWY','Plačilo želežniškega prevoza');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('ROYA','Plačila iz naslova avtorskih pravic');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SALA','Izplačilo plač,porodniške');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SAVG','Varčevanje');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SCVE','Plačilo nakupa in prodaje storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SECU','Plačilo poslov z vrednostnimi papirji');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SSBE','Plačilo socialne pomoči');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('STDY','Plačilo študija/šolnine');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SUBS','Plačilo  zabavnih/info storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('SUPP','Plačilo dobaviteljem');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('TAXS','Plačilo davkov');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('TELI',' Plačilo storitev izvedenih prek telefona');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('TRAD','Plačilo trgovinskih storitev');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('TREA','Plačilo poslov zakladniškega poslovanja');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('TRFD','Plačilo jamstvenega sklada');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('VATX','Plačilo davka na dodano vrednost');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('VIEW','Plačilo storitev oskrbe vida');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('WEBI','Plačilo nakupov izvedenih preko interneta');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('WHLD','Plačilo akontacije davka na kapitalski dobiček');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[kodenamena](koda,opis) VALUES('WTER','Plačilo računa za vodo');"

                    ' All 125 INSERTs go to the server in one call, one round trip instead of one
                    ' per code.
                    myApp._ExecuteStoredProcedure()
                End If


                ' As with KodeNamena, the upper-case name matches VrstaPosla only under a
                ' case-insensitive collation.
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='VRSTAPOSLA'"
                ' The check and the create follow the same pattern as for KodeNamena. A count of 0
                ' leads to CREATE TABLE and the seed; any other count skips both.
                If myApp._Izvedi_Sql = 0 Then
                    ' Sifra is eight characters wide, the same as STRANKE.VRSTAPOSLA, so every
                    ' seeded code can be stored in a customer row.
                    myApp._sSQL = "CREATE TABLE [dbo].[VrstaPosla]("
                    myApp._sSQL = myApp._sSQL & "[Sifra] [nvarchar](8) NULL,"
                    ' Naziv is nvarchar(max), so the length of a multi-line description in the
                    ' seed below is not bounded by the column.
                    myApp._sSQL = myApp._sSQL & "[Naziv] [nvarchar](max) NULL"
                    myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                    ' As with KodeNamena, the table exists before the seed batch is built and
                    ' sent.
                    myApp._ExecuteStoredProcedure()
                    ' CHAR(13)+CHAR(10) puts line breaks into naziv, so each description is stored
                    ' as several lines. Each sifra is exactly 8 characters, for example
                    ' 'A__33_11', which is the full width of the column.
                    myApp._sSQL = "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__33_11','Izdatki za plačila po pogodbah o delu in po avtorskih pogodbah:'+ CHAR(13)+ CHAR(10) + '- odtegljaji za vračila potrošniških posojil, vključno z obrestmi,'+ CHAR(13)+ CHAR(10) + '- odtegljaji za članarine,'+ CHAR(13)+ CHAR(10) + '- odtegljaji za plačila vseh vrst zavarovanj itd.');"
                    ' Rows are not sorted by code: this A__33_29 row comes right after A__33_11,
                    ' while A__00_11 comes much later. The table has no key, so a reader that
                    ' needs an order must use ORDER BY sifra.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__33_29','Izdatki za plačila po pogodbah o delu in po avtorskih pogodbah:'+ CHAR(13)+ CHAR(10) + '- nakazila plačil po pogodbah o delu in po avtorskih pogodbah na račune pri izvajalcih plač. prometa'+ CHAR(13)+ CHAR(10) + '- nakazila avtorskih agencij za delo po avtorskih pogodbah na račune fizičnih oseb pri iz');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_00','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač:'+ CHAR(13)+ CHAR(10) + '- izplačila v gotovini čistih plač in nadomestil čistih plač zaposlencem,'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za nakazila samoprispevkov na račune javnofinančnih prihodkov,'+ CHAR(13)+ CHAR(10) + '- nakazila dajatev in kazni i');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_11','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač:'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za vračila potrošniških posojil, vključno z obrestmi,'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za članarine,'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za plačila vseh vrst zavarovanj itd.');"
                    ' Continuation lines start with two spaces, so a wrapped bullet stays indented
                    ' under its dash when the text is shown.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_17','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za vračila kreditov, razen potrošniških posojil, vključno z obrestmi (npr. vračila'+ CHAR(13)+ CHAR(10) + '  stanovanjskih kreditov, vračila delodajalcem za plačilo prostovoljnega zdravstvenega');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_29','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač:'+ CHAR(13)+ CHAR(10) + '- izplačila čistih plač in nadomestil čistih plač na račune zaposlencev pri izvajalcih plač. prometa itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__43_00','Izdatki za socialno varnost:'+ CHAR(13)+ CHAR(10) + '- izplačila v gotovini,'+ CHAR(13)+ CHAR(10) + '- odtegljaji od samoprispevkov na račune javnofinančnih prihodkov,'+ CHAR(13)+ CHAR(10) + '- nakazila dajatev in kazni iz prisilnih poravnav na račune javnofinančnih prihodkov.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__43_11','Izdatki za socialno varnost:'+ CHAR(13)+ CHAR(10) + '- odtegljaji od pokojnin za vračila potrošniških posojil, vključno z obrestmi,'+ CHAR(13)+ CHAR(10) + '- odtegljaji za članarine,'+ CHAR(13)+ CHAR(10) + '- odtegljaji za plačila vseh vrst zavarovanj itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__43_15','Izdatki za socialno varnost:'+ CHAR(13)+ CHAR(10) + '- odtegljaji za plačila kupnine za odkup stanovanj po stanovanjskem zakonu.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__43_17','Izdatki za socialno varnost:'+ CHAR(13)+ CHAR(10) + '- odtegljaji za vračila kreditov, razen potrošniških posojil, vključno z obrestmi (npr. vračila'+ CHAR(13)+ CHAR(10) + '  stanovanjskih kreditov).');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__43_29','Izdatki za socialno varnost:'+ CHAR(13)+ CHAR(10) + '- izplačila za socialno varnost, ki ne bremenijo delodajalcev, na račune pri izvajalcih plač. prometa'+ CHAR(13)+ CHAR(10) + '- izplačila upravičencem iz tujine itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__50_00','Izdatki za dajatve in takse:'+ CHAR(13)+ CHAR(10) + '- nakazila na račune javnofinančnih prihodkov.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__50_11','Izdatki za dajatve in takse:'+ CHAR(13)+ CHAR(10) + '- nakazila članarin (npr. GZS, obrtnim zbornicam itd.,'+ CHAR(13)+ CHAR(10) + '- nakazila taks,'+ CHAR(13)+ CHAR(10) + '- plačani prispevki za prostovoljno pokojninsko zavarovanje zaposlencev, ki jih plačujejo delodajalci.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__50_12','Izdatki za dajatve in takse'+ CHAR(13)+ CHAR(10) + '- obračunani in neplačani prispevki poslovnih subjektov, ki zaposlujejo invalide.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__51_00','Izdatki za davek na dodano vrednost, trošarine in prometni davki:'+ CHAR(13)+ CHAR(10) + '- nakazila na račune javnofinančnih prihodkov.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__52_00','Izdatki za akontacijo dohodnine:'+ CHAR(13)+ CHAR(10) + '- nakazila akontacije dohodnine na račune javnofinančnih prihodkov za dohodnino.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__70_00','Izdatki za pridobitev opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakazila na račune javnofinančnih prihodkov (carina, carinske takse itd.)'+ CHAR(13)+ CHAR(10) + '- nakup opredmetenih osnovnih sredstev v tujini itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__82_29','Izdatki za izplačila dividend in drugih deležev lastnikov iz dobička:'+ CHAR(13)+ CHAR(10) + '- izplačila fizičnim osebam na račune pri izvajalcih plačilnega prometa itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__89_11','Drugi izdatki:'+ CHAR(13)+ CHAR(10) + '- nakazila fizičnih oseb in samostojnih podjetnikov poslovnim subjektom za nakup materiala, blaga in storitev');"
                    ' Every code has the shape of a letter, two underscores, two digits, an
                    ' underscore and two more digits. As text, A__00_11 sorts before A__30_00, so
                    ' ORDER BY sifra groups the codes by their first digit pair.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_11','Prejemki od prodaje proizvodov in storitev:'+ CHAR(13)+ CHAR(10) + '- nakazila od prodaje proizvodov, blaga in storitev v tujino (plačila tujih poslovnih partnerjev poslovnim subjektom) itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__70_11','Izdatki za pridobitev opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakupi novih opredmetenih osnovnih sredstev pri proizvajalcih oziroma prodajalcih,'+ CHAR(13)+ CHAR(10) + '- finančni najem opredmetenih osnovnih sredstev (poslovni najem se označuje s šifro izdatka 30) itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__70_12','Izdatki za pridobitev opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- plačila prispevkov za izgradnjo infrastrukturnih objektov (npr.prispevek za priključitev na'+ CHAR(13)+ CHAR(10) + '  komunalno infrastrukturo) itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__70_15','Izdatki za pridobitev opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakupi opredmetenih osnovnih sredstev od drugih poslovnih subjektov, ki imajo ta sredstva'+ CHAR(13)+ CHAR(10) + '  evidentirana v svojih poslovnih knjigah itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__70_29','Izdatki za pridobitev opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakazila fizičnim osebam in samostojnim podjetnikom na račune pri izvajalcih plačilnega prometa'+ CHAR(13)+ CHAR(10) + '  za nakupe opredmetenih osnovnih sredstev itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__71_00','Izdatki za pridobitev neopredmetenih dolgoročnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakup patentov, licenc, blagovnih znamk in drugih neopredmetenih dolgoročnih sredstev v tujini itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__71_16','Izdatki za pridobitev neopredmetenih dolgoročnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakupi patentov,'+ CHAR(13)+ CHAR(10) + '- nakupi licenc,'+ CHAR(13)+ CHAR(10) + '- nakupi blagovnih znamk itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__71_29','Izdatki za pridobitev neopredmetenih dolgoročnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakazila fizičnim osebam in samostojnim podjetnikom na račune pri izvajalcih plačilnega prometa'+ CHAR(13)+ CHAR(10) + '  za nakupe patentov, licenc in blagovnih znamk itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_00','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila kreditov, odobrenih v tujino itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_11','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila sredstev dobaviteljem blaga, proizvajalcem opreme, izvajalcem gradbenih del, zavodom'+ CHAR(13)+ CHAR(10) + '  oziroma njihovim delom (npr. za dodatna zavarovanja) itd. iz odobrenih kreditov poslovni');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_15','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila sredstev iz odobrenih kreditov za nakupe opredmetenih osnovnih sredstev od drugih'+ CHAR(13)+ CHAR(10) + '  poslovnih subjektov, ki imajo ta sredstva evidentirana v svojih poslovnih knjigah itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_16','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila sredstev iz odobrenih kreditov za nakupe patentov, licenc, blagovnih znamk itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_17','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila za pridobitev lastniških vrednostnih papirjev drugih (delnic) pravnim osebam, ki te'+ CHAR(13)+ CHAR(10) + '  vrednostne papirje prodajajo (ne gre za nakupe vrednostnih papirjev neposredno od njihovi');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_20','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- Izdatki za pridobitev lastniških vrednostnih papirjev (delnic),'+ CHAR(13)+ CHAR(10) + '- Izdatki za pridobitev deležev in celote kapitala drugih (tudi lastna dokapitalizacija) itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_21','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- Izdatki za pridobitev dolžniških vrednostnih papirjev (obveznic, blagajniških zapisov in certifikatov),'+ CHAR(13)+ CHAR(10) + '- nakazila kreditov poslovnim subjektom,'+ CHAR(13)+ CHAR(10) + '- Izdatki za dane depozite itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__72_29','Izdatki za pridobitev dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- Izdatki za pridobitev lastniških in dolžniških vrednostnih papirjev prek pooblaščenih udeležencev'+ CHAR(13)+ CHAR(10) + '  trga vrednostnih papirjev,'+ CHAR(13)+ CHAR(10) + '- nakazila kreditov fizičnim osebam in samostojnim podje');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__80_00','Izdatki za vračilo kapitala:'+ CHAR(13)+ CHAR(10) + '- nakazila za odkup lastnih delnic od njihovih imetnikov iz tujine,'+ CHAR(13)+ CHAR(10) + '- nakazila za vračilo deležev, vlog in drugih vračil kapitala v tujino itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__82_00','Izdatki za izplačila dividend in drugih deležev lastnikov iz dobička:'+ CHAR(13)+ CHAR(10) + '- izplačila fizičnim osebam v gotovini,'+ CHAR(13)+ CHAR(10) + '- izplačila dividend in drugih deležev iz dobička v tujino itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__82_13','Izdatki za izplačila dividend in drugih deležev lastnikov iz dobička:'+ CHAR(13)+ CHAR(10) + '- izplačila poslovnim subjektom.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__80_17','Izdatki za vračilo kapitala:'+ CHAR(13)+ CHAR(10) + '- Izdatki za odkup lastnih delnic od njihovih imetnikov (poslovni subjekti),'+ CHAR(13)+ CHAR(10) + '- Izdatki za vračilo deležev,'+ CHAR(13)+ CHAR(10) + '- Izdatki za vračilo vlog,'+ CHAR(13)+ CHAR(10) + '- Izdatki za druga vračila kapitala poslovnim subjektom itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__80_29','Izdatki za vračilo kapitala:'+ CHAR(13)+ CHAR(10) + '- Izdatki za odkup lastnih delnic od njihovih imetnikov (fizične osebe),'+ CHAR(13)+ CHAR(10) + '- Izdatki za vračilo deležev, vlog in drugih vračil kapitala fizičnim osebam na račune pri izvajalcih plač. prometa,'+ CHAR(13)+ CHAR(10) + '- Izdatki za odkup lastnih delnic');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__81_00','Izdatki za vračila oziroma odplačila dolgoročnih in kratkoročnih kreditov in depozitov:'+ CHAR(13)+ CHAR(10) + '- vračila oziroma odplačila kreditov, danih fizičnim osebam in samostojnim podjetnikom v gotovini,'+ CHAR(13)+ CHAR(10) + '- vračila kreditov, prejetih iz tujine itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__81_17','Izdatki za vračila oziroma odplačila dolgoročnih in kratkoročnih posojil, kreditov in depozitov:'+ CHAR(13)+ CHAR(10) + '-Izdatki za vračila kreditov, vključno z obrestmi,'+ CHAR(13)+ CHAR(10) + '- vračila depozitov,'+ CHAR(13)+ CHAR(10) + '-Izdatki za odkup lastnih zadolžnic, obveznic itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__81_29','Izdatki za vračila oziroma odplačila dolgoročnih in kratkoročnih posojil, kreditov in depozitov:'+ CHAR(13)+ CHAR(10) + '- vračila oziroma odplačila kreditov fizičnim osebam in samostojnim podjetnikom, vključno z'+ CHAR(13)+ CHAR(10) + '  obrestmi, na račune pri izvajalcih plačilnega prometa itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__88_28','Izdatki od pobota:'+ CHAR(13)+ CHAR(10) + '- poravnava medsebojnih obveznosti in terjatev s pobotom,'+ CHAR(13)+ CHAR(10) + '- obračun gotovinskih vplačil in gotovinskih izplačil imetnikov transakcijskih računov z izvajalcem plač. prometa');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__89_00','Drugi izdatki:'+ CHAR(13)+ CHAR(10) + '- dvigi gotovine z računov fizičnih oseb in samostojnih podjetnikov,'+ CHAR(13)+ CHAR(10) + '- dvigi gotovine z računov poslovnih subjektov za vzdrževanje blagajniškega maksimuma,'+ CHAR(13)+ CHAR(10) + '- vračila plačanega davka na dodano vrednost tujcem itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__89_12','Drugi izdatki:'+ CHAR(13)+ CHAR(10) + '- nakazila dotacij z računov fizičnih oseb in samostojnih podjetnikov pri izvajalcih plač. prometa'+ CHAR(13)+ CHAR(10) + '- nakazila predpisanega deleža obračunane amort. javnih zavodov ministrstvom za investicije v javne zavode.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__89_29','Drugi izdatki:'+ CHAR(13)+ CHAR(10) + '- vračila nadomestil čistih plač za čas odsotnosti z dela in drugih nadomestil, ki ne bremenijo delodajalca,'+ CHAR(13)+ CHAR(10) + '- popravki, ki se nanašajo na prejemke oziroma izdatke v preteklem letu itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_12','Prejemki od subvencij, dotacij in od drugih nevračljivih virov:'+ CHAR(13)+ CHAR(10) + '- nakazila poslovnim subjektom iz naslova prejetih dotacij iz tujine itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_13','Prejemki od dividend in deležev iz dobička drugih:'+ CHAR(13)+ CHAR(10) + '- nakazila poslovnim subjektom iz naslova deležev iz dobička drugih iz tujine.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_15','Prejemki od odtujitve opredmetenih osnovnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakazila poslovnim subjektom iz naslova odtujitve opredmetenih osnovnih sredstev v tujino.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_16','Prejemki od odtujitve neopredmetenih dolgoročnih sredstev:'+ CHAR(13)+ CHAR(10) + '- nakazila poslovnim subjektom iz naslova odtujitve neopredmetenih dolgoročnih sredstev v tujino'+ CHAR(13)+ CHAR(10) + '  (patentov, licenc, blagovnih znamk itd..');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_17','Prejemki od odtujitve dolgoročnih in kratkoročnih finančnih naložb:'+ CHAR(13)+ CHAR(10) + '- nakazila poslovnim subjektom iz prodaje deležev in celote kapitala v tujino,'+ CHAR(13)+ CHAR(10) + '- nakazila tolarske protivrednosti deviz poslovnim subjektom za vračila kreditov, odobrenih v tujino,'+ CHAR(13)+ CHAR(10) + '  vklj');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_20','Prejemki od vplačanega kapitala:'+ CHAR(13)+ CHAR(10) + '- nakazila za vplačilo kapitala iz tujine,'+ CHAR(13)+ CHAR(10) + '- nakazila za vplačilo deležev iz tujine,'+ CHAR(13)+ CHAR(10) + '- nakazila za izdane delnice iz tujine itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__00_21','Prejemki od dobljenih dolgoročnih in kratkoročnih posojil, kreditov in depozitov:'+ CHAR(13)+ CHAR(10) + '- nakazila prejetih dolgoročnih in kratkoročnih kreditov in depozitov iz tujine itd.');"
                    ' The four codes with the S prefix, S__32_40 to S__43_40, have texts that
                    ' describe correcting a wrongly used code rather than a kind of payment.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('S__32_40','Popravek nepravilno uporabljene šifre za izplačilo čistih plač zaposlencev in nadomestil čistih plač');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('S__32_43','Popravek nepravilno uporabljene šifre izdatkov za socialno varnost');"
                    ' This row and the next split their text with one CHAR(13)+CHAR(10). S__32_40
                    ' and S__32_43 are stored as a single line.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('S__33_40','Popravek nepravilno uporabljene šifre izdatkov za izplačilo čistih plač zaposlencev'+ CHAR(13)+ CHAR(10) + 'in nadomestil čistih plač');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('S__43_40','Popravek nepravilno uporabljene šifre izdatkov za izplačilo čistih plač zaposlencev'+ CHAR(13)+ CHAR(10) + 'in nadomestil čistih plač.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__30_00','Izdatki za nakup materiala in storitev:'+ CHAR(13)+ CHAR(10) + '- plačila z gotovino (vnovčenje čeka),'+ CHAR(13)+ CHAR(10) + '- plačila na račune javnofinančnih prihodkov (carina, carinske takse itd..');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__30_11','Izdatki za nakup materiala in storitev:'+ CHAR(13)+ CHAR(10) + '-Izdatki za nakup materiala in blaga,'+ CHAR(13)+ CHAR(10) + '-Izdatki za opravljene storitve,'+ CHAR(13)+ CHAR(10) + '-Izdatki za vzdrževanje (razen investicijskega vzdrževanja),'+ CHAR(13)+ CHAR(10) + '-Izdatki za obveznosti iz poslovnega najema najemodajalcem,'+ CHAR(13)+ CHAR(10) + '-Izdatki za od');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__30_12','Izdatki za nakup materiala in storitev:'+ CHAR(13)+ CHAR(10) + '- Izdatki za sponzorstvo poslovnim subjektom itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__30_29','Izdatki za nakup materiala in storitev:'+ CHAR(13)+ CHAR(10) + '- nakazila fizičnim osebam in samostojnim podjetnikom na račune pri izvajalcih plačilnega prometa'+ CHAR(13)+ CHAR(10) + '  za nakup materiala, blaga in storitev,'+ CHAR(13)+ CHAR(10) + '- plačila najemnin fizičnim osebam in samostojnim podjetnikom na račune pr')"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__31_00','Izdatki za subvencije, dotacije in za druge istovrstne namene:'+ CHAR(13)+ CHAR(10) + '- izplačila fizičnim osebam in samostojnim podjetnikom v gotovini itd.,'+ CHAR(13)+ CHAR(10) + '- nakazila na račune javnofinančnih prihodkov (carina, carinske takse itd.,'+ CHAR(13)+ CHAR(10) + '- nakazila dotacij, subvencij v tujino it');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__31_11','Izdatki za subvencije, dotacije in za druge istovrstne namene:'+ CHAR(13)+ CHAR(10) + '- nakazila za nakup materiala, blaga in storitev z namenom donatorstva itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__31_12','Izdatki za subvencije, dotacije in za druge istovrstne namene:'+ CHAR(13)+ CHAR(10) + '- nakazila nevračljivih sredstev proračunskim uporabnikom za izvajanje njihove dejavnosti,'+ CHAR(13)+ CHAR(10) + '- nakazila nevračljivih sredstev drugim poslovnim subjektom v skladu z odobrenimi programi,'+ CHAR(13)+ CHAR(10) + '- nakaz');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__31_29','Izdatki za subvencije, dotacije in za druge istovrstne namene:'+ CHAR(13)+ CHAR(10) + '- nakazila fizičnim osebam in samostojnim podjetnikom na račune pri izvajalcih plačilnega prometa itd.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__32_00','Izdatki za povračila stroškov v zvezi z delom in drugimi osebnimi prejemki:'+ CHAR(13)+ CHAR(10) + '- izplačila v gotovini za službena potovanja (dnevnice, kilometrina, vključno s stroški cestnine,nočitve, itd.,'+ CHAR(13)+ CHAR(10) + '- nakazila povračil stroškov v zvezi z delom v tujino,'+ CHAR(13)+ CHAR(10) + '- izplači');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__32_29','Izdatki za povračila stroškov v zvezi z delom in drugimi osebnimi prejemki:'+ CHAR(13)+ CHAR(10) + '- nakazila za izplačila osebnih prejemkov zaposlencem na račune pri izvajalcih plačilnega prometa,'+ CHAR(13)+ CHAR(10) + '- nakazila študentskih servisov učencem, dijakom in študentom za opravljeno del');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__33_00','Izdatki za plačila po pogodbah o delu in po avtorskih pogodbah:'+ CHAR(13)+ CHAR(10) + '- izplačila v gotovini po pogodbah o delu in po avtorskih pogodbah domačim fizičnim osebam,'+ CHAR(13)+ CHAR(10) + '- izplačila po pogodbah o delu in po avtorskih pogodbah tujim fizičnim osebam,'+ CHAR(13)+ CHAR(10) + '- odtegljaji za na');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_15','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač:'+ CHAR(13)+ CHAR(10) + '- odtegljaji od plač za plačilo kupnine za odkup stanovanj po stanovanjskem zakonu.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[vrstaposla](sifra,naziv) VALUES('A__40_21','Izdatki za čiste plače zaposlencev in za nadomestila čistih plač:'+ CHAR(13)+ CHAR(10) + '- nakazila posojil poslovnim subjektom iz čistih plač zaposlencev itd.');"
                    ' All 71 rows go to the server in one call: 67 with the A prefix and 4 with S.
                    myApp._ExecuteStoredProcedure()
                End If

                ' Here the name searched for is the same as the name created, SIFBANK, so the
                ' check finds the table under a case-sensitive collation too. The same holds for
                ' VALUTA, OBRESTI and POSTE.
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='SIFBANK'"
                If myApp._Izvedi_Sql = 0 Then
                    myApp._sSQL = "CREATE TABLE [dbo].[SIFBANK]("
                    ' SIFRA allows 50 characters, though every seeded code has two.
                    ' STRANKE.SIFBAN, at nvarchar(10), still holds any of the seeded codes.
                    myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](50) NULL,"
                    myApp._sSQL = myApp._sSQL & "[NAZIV] [nvarchar](150) NULL"
                    myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                    myApp._ExecuteStoredProcedure()
                    ' Bank codes are stored as two-character text, so the leading zero of codes
                    ' such as '05' and '02' is kept.
                    myApp._sSQL = "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('05','ABANKA Vipa d.d., Ljubljana');"
                    ' Codes are not in numeric order ('05', '29', '06' and so on), so a sorted
                    ' list must be ordered by SIFRA. As two-digit text, string order and numeric
                    ' order agree.
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('29','UniCredit banka Slovenija d.d.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('06','Banka Celje d.d., Celje');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('10','Banka Koper d.d., Koper');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('61','Delavska hranilnica d.d., Ljubljana');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('19','Deželna banka Slovenije d.d., Ljubljana*****');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('27','Factor banka d.d., Ljubljana');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('07','Gorenjska banka d.d., Kranj');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('60','Hranilnica LON d.d., Kranj');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('33','Hypo Alpe-Adria-bank d.d., Ljubljana');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('34','Sparkasse d.d.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('04','NKBM d.d., Maribor');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('02','NLB(d.d, Ljubljana)');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('90','Poštna banka Slovenije d.d., Maribor');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('25','Probanka d.d.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('24','Raiffeisen banka d.d.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('03','SKB banka d.d., Ljubljana');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('30','Volksbank-Ljudska banka d.d., Ljubljana');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('99','Uprava republike Slovenije za javna plačila');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('64','Hranilnica Vipava  d.d.');"
                    myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[sifbank](sifra,naziv) VALUES('35','BKS BANK AG, BANČNA PODRUŽNICA');"
                    ' The 21 bank rows go to the server in one call.
                    myApp._ExecuteStoredProcedure()
                End If

                ' VALUTA and OBRESTI are only created here, never seeded. The company database
                ' reaches them through synonyms.
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='VALUTA'"
                If myApp._Izvedi_Sql = 0 Then
                    ' VALUTA, like OBRESTI below, has no key and no NOT NULL column.
                    myApp._sSQL = "CREATE TABLE [dbo].[VALUTA]("
                    ' IMEVAL is three characters wide, the same as VALUTA.IMEVAL's counterparts:
                    ' the Deviza columns in izhod, Vhod, Uvoz and Virmani, and STRANKE.DEVIZA. A
                    ' currency code stored in any of them fits here.
                    myApp._sSQL = myApp._sSQL & "[IMEVAL] [nvarchar](3) NULL,"
                    myApp._sSQL = myApp._sSQL & "[OPIS] [nvarchar](50) NULL,"
                    ' ENOTA uses decimal(18, 9), the same type the company tables use for their
                    ' wider amounts.
                    myApp._sSQL = myApp._sSQL & "[ENOTA] [decimal](18, 9) NULL"
                    myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                    myApp._ExecuteStoredProcedure()

                End If
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='OBRESTI'"
                If myApp._Izvedi_Sql = 0 Then
                    myApp._sSQL = "CREATE TABLE [dbo].[OBRESTI]("
                    myApp._sSQL = myApp._sSQL & "[ZacDatum] [datetime] NULL,"
                    ' LOM is float, an approximate binary type, so a value such as 0.1 is not
                    ' stored exactly, and a test with = on it may find no match.
                    myApp._sSQL = myApp._sSQL & "[LOM] [float] NULL,"
                    myApp._sSQL = myApp._sSQL & "[TipObr] [nvarchar](2) NULL,"
                    myApp._sSQL = myApp._sSQL & "[Sifra] [nvarchar](10) NULL"
                    myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                    myApp._ExecuteStoredProcedure()

                End If
                ' POSTE is the only shared table whose rows come from outside this method, so it
                ' is the only step that asks the user for input.
                myApp._sSQL = "SELECT count(*) FROM sysobjects WHERE NAME ='POSTE'"
                If myApp._Izvedi_Sql = 0 Then
                    ' InputBox returns an empty string on Cancel, and File.Exists is then False.
                    ' In that case KNJSKUPNA gets no POSTE table, and the path is asked for again
                    ' on the next run because the count is still 0.
                    AppVars._gsDBF = InputBox("VNESI POT DO DATOTEKE S POŠTAMI", "POŠTE", "C:\IXDERO\IXDERO\POSTE.DBF")
                    ' File.Exists is checked in this process, and the OleDB read below also runs
                    ' here. The path is therefore one on the client machine, unlike the FILENAME
                    ' paths in CREATE DATABASE, which the server resolves.
                    If File.Exists(AppVars._gsDBF) = True Then


                        ' POSTE is created before the file is read. If reading fails, the empty
                        ' table stays, and the existence check on the next run skips the import,
                        ' so the table is not refilled.
                        myApp._sSQL = "CREATE TABLE [dbo].[POSTE]("
                        ' SIFRA is ten characters wide, the width of STRANKE.POSTA and
                        ' ProgInf.posta, so a post code read from here fits those columns.
                        myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](10) NULL,"
                        ' NAZIV has 34 characters, the same as STRANKE.KRAJ.
                        myApp._sSQL = myApp._sSQL & "[NAZIV] [nvarchar](34) NULL"
                        myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                        myApp._ExecuteStoredProcedure()
                        ' Only the folder is kept in _gsDBF, because the query below names the
                        ' table POSTE after the file. The file must therefore be called POSTE.DBF,
                        ' in any letter case since the path is upper-cased first. For example,
                        ' C:\Data\poste.dbf becomes C:\DATA. A file with another name is left as a
                        ' full path.
                        AppVars._gsDBF = Replace(UCase(AppVars._gsDBF), "\POSTE.DBF", "")


                        ' This third HDABase, built with "B", reads the file while myApp stays
                        ' open for the inserts. Each turn of the loop reads one row through
                        ' _objData and writes it through myApp.
                        Using _objData As New HDABase("B", 120)
                            ' The inner catch takes read and insert errors, so the outer catch is
                            ' not reached for them. POSTE is the last shared table, so no other
                            ' table is skipped either way.
                            Try

                                ' SELECT * reads every column of the file, but only stevilka and
                                ' naziv are used below.
                                _objData._sSQL = "SELECT * from POSTE"
                                ' _FillDataReader runs the query and leaves the reader in
                                ' _objDataReaderOleDB, which HasRows and Read use next.
                                _objData._FillDataReader()
                                ' An empty file inserts nothing and leaves POSTE empty.
                                If _objData._objDataReaderOleDB.HasRows = True Then
                                    ' Read moves to the next row and returns False after the last
                                    ' one, which ends the loop.
                                    Do While _objData._objDataReaderOleDB.Read()
                                        ' One INSERT is sent per DBF row. The DBF must have the
                                        ' columns stevilka and naziv, and the values must fit
                                        ' SIFRA nvarchar(10) and NAZIV nvarchar(34).
                                        myApp._sSQL = "INSERT INTO POSTE(SIFRA,NAZIV) VALUES('" & SplosneFinP._IsStevilka(_objData._objDataReaderOleDB.Item("stevilka").ToString, 10) & "','" & mDic._VrniSQLNiz(_objData._objDataReaderOleDB.Item("naziv").ToString) & "')"
                                        ' Each INSERT is its own call, so a file of N rows costs N
                                        ' round trips to the server.
                                        myApp._ExecuteStoredProcedure()
                                    Loop
                                End If

                            Catch ex As Exception
                                ' An error stops the loop, and rows inserted before it stay in the
                                ' table.
                                MessageBox.Show(ex.Message, _gsUporabnik)
                            End Try
                        End Using



                    End If

                End If

            Catch ex As Exception
                ' Any failure here skips the remaining shared tables for this run. Each one is
                ' checked again on the next run, but a table that was created and whose seed then
                ' failed stays empty.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

        End Using

        ' From here on the statements run in the new company database.
        AppVars._gsBaza = "server=" & _objServerjiCBox.Text & ";Database=" & TextBox2.Text & ";USER=appuser;PWD=YOUR_PASSWORD"

        AppVars._objConnBazaSQL = Nothing
        ' This instance, built with "P" like the KNJSKUPNA one, runs every statement against the
        ' new company database: 23 CREATE TABLE calls, 7 seed calls and 6 synonyms.
        Using myApp As New HDABase("P", 120)

            ' Nothing below checks whether a table already exists. If any statement fails, for
            ' example when this runs against a database that already has these tables, the rest of
            ' the block is skipped. That includes the seeds and the synonyms, and the error is
            ' shown in the catch.
            Try

                ' Amounts in the ledger tables are decimal(12, 6), with 6 digits before the point
                ' and 6 after. The largest value is 999999.999999. Tables using decimal(18, 9)
                ' hold up to 999999999.999999999.
                myApp._sSQL = "CREATE TABLE [dbo].[knjigapoek]("
                ' zapstpo is bigint, so it holds whole numbers up to 9223372036854775807. The
                ' zapstizhod and zapstvhod columns in izhod and Vhod are nvarchar(15) instead.
                myApp._sSQL = myApp._sSQL & "[zapstpo] [bigint] NULL,"
                myApp._sSQL = myApp._sSQL & "[Knjizeno] [datetime] NULL,"
                ' Opis has 30 characters, the same as Uvoz.Opis and Virmani.Opis.
                myApp._sSQL = myApp._sSQL & "[Opis] [nvarchar](30) NULL,"
                myApp._sSQL = myApp._sSQL & "[Izstavljeno] [datetime] NULL,"
                ' Konto is eight characters wide. So are Virmani.Konto, every KontoProtiVknj and
                ' KontoSamoGK column, and the PROTIKONTO columns in STRANKE.
                myApp._sSQL = myApp._sSQL & "[Konto] [nvarchar](8) NULL,"
                ' Racun has 15 characters here and in Uvoz, while Virmani.Racun has 17 and
                ' STRANKE.RACUN has 18.
                myApp._sSQL = myApp._sSQL & "[Racun] [nvarchar](15) NULL,"
                ' Stranka is eight characters wide, matching STRANKE.SIFRA. A customer code from
                ' STRANKE fits here, in Virmani.Stranka and in Banke.Stranka.
                myApp._sSQL = myApp._sSQL & "[Stranka] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Valuta] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Placilo] [datetime] NULL,"
                ' znesekpo and ddvpo are decimal(12, 6). A value with more than six digits before
                ' the point, such as 1234567.5, is rejected with an arithmetic overflow error.
                myApp._sSQL = myApp._sSQL & "[znesekpo] [decimal](12, 6) NULL,"
                ' Tarifa is smallint, so it ranges from -32768 to 32767.
                myApp._sSQL = myApp._sSQL & "[Tarifa] [smallint] NULL,"
                ' delno is a one-character text column with no default, so it stays NULL until a
                ' statement writes it.
                myApp._sSQL = myApp._sSQL & "[delno] [nvarchar](1) NULL,"
                ' pri_odh has the same one-character width as stolpci.pri_odh, whose seeded rows
                ' use 'P' and 'O'.
                myApp._sSQL = myApp._sSQL & "[pri_odh] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[nac_pla] [nvarchar](10) NULL,"
                ' sklic_dob has 24 characters, the width of STRANKE.SKLIC.
                myApp._sSQL = myApp._sSQL & "[sklic_dob] [nvarchar](24) NULL,"
                myApp._sSQL = myApp._sSQL & "[sif_zvez] [nvarchar](6) NULL,"
                ' Analitika is seven characters wide. So are Analitike.SIFRA and the Analitika
                ' columns in Uvoz and Virmani.
                myApp._sSQL = myApp._sSQL & "[Analitika] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[ddvpo] [decimal](12, 6) NULL,"
                ' Leto is smallint, which holds any four-digit year.
                myApp._sSQL = myApp._sSQL & "[Leto] [smallint] NULL,"
                ' sklicnaknjigo has 15 characters, the width of placila.sklicnaknjigo, so a value
                ' written in one table can be matched in the other.
                myApp._sSQL = myApp._sSQL & "[sklicnaknjigo] [nvarchar](15) NULL,"
                ' zapstdolznik and zapstupnik have the same width, 15, as izhod.zapstizhod and
                ' Vhod.zapstvhod.
                myApp._sSQL = myApp._sSQL & "[zapstdolznik] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[zapstupnik] [nvarchar](15) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"

                ' Each company table is created in its own call, in the order written here.
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[izhod]("
                ' Kaj is one character and Tip two, the same widths as Kaj and Tip in Vhod. Tip
                ' also matches the two-character codes seeded into the Tip table.
                myApp._sSQL = myApp._sSQL & "[Kaj] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Tip] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[Info] [nvarchar](2) NULL,"
                ' zapstizhod is text, so '10' sorts before '9' unless the values are padded to a
                ' fixed width.
                myApp._sSQL = myApp._sSQL & "[zapstizhod] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dur] [datetime] NULL,"
                ' zddv and the other amount columns of izhod are decimal(12, 6), as in knjigapoek.
                myApp._sSQL = myApp._sSQL & "[zddv] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Oprosti] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Izvoz] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[PraveOp] [decimal](12, 6) NULL,"
                ' Deviza holds a three-character code, the width of VALUTA.IMEVAL in KNJSKUPNA.
                myApp._sSQL = myApp._sSQL & "[Deviza] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dznesek] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZavN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZavV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[KonN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[KonV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnZN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnZV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnKN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnKV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Odbitek] [decimal](12, 6) NULL,"
                ' Prenos is bit, so it stores 1, 0 or NULL. A NULL is neither true nor false in a
                ' WHERE test, so Prenos = 0 does not find rows where it was never set.
                myApp._sSQL = myApp._sSQL & "[Prenos] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[Opombe] [nvarchar](60) NULL,"
                ' Virman, Zveza, Sklic1 and Namen have widths 1, 8, 26 and 44 here, in Vhod and in
                ' Virmani. Uvoz has the same four columns, but its Sklic1 is 24.
                myApp._sSQL = myApp._sSQL & "[Virman] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Zveza] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic1] [nvarchar](26) NULL,"
                myApp._sSQL = myApp._sSQL & "[Namen] [nvarchar](44) NULL,"
                myApp._sSQL = myApp._sSQL & "[Vrednost] [decimal](12, 6) NULL,"
                ' Uporabnik here has ten characters, wider than the seven of Uporabnik.Uporabnik
                ' and Mreza.Uporabnik, so any value from those columns fits.
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Projekt] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[InfoP] [nvarchar](1) NULL,"
                ' DavcnoObdP, DavcnoObd and DavcnoLeto are smallint, like Leto in knjigapoek.
                myApp._sSQL = myApp._sSQL & "[DavcnoObdP] [smallint] NULL,"
                ' TRR has 18 characters, the width of STRANKE.RACUN and of TRR in Vhod, Uvoz and
                ' Virmani.
                myApp._sSQL = myApp._sSQL & "[TRR] [nvarchar](18) NULL,"
                myApp._sSQL = myApp._sSQL & "[OproscenEU] [decimal](12, 6) NULL,"
                ' KontoProtiVknj and KontoSamoGK are eight characters wide, like Konto in
                ' knjigapoek.
                myApp._sSQL = myApp._sSQL & "[KontoProtiVknj] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZnesekSamoGK] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[KontoSamoGK] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObd] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoLeto] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[PraveOpDk] [decimal](12, 6) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()


                ' Vhod starts with the same Kaj, Tip and Info columns as izhod. Its 15-character
                ' text column is zapstvhod instead of zapstizhod.
                myApp._sSQL = "CREATE TABLE [dbo].[Vhod]("
                myApp._sSQL = myApp._sSQL & "[Kaj] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Tip] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[Info] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[zapstvhod] [nvarchar](15) NULL,"
                ' Vhod has both Prejeto and Dur as datetime columns, where izhod has only Dur.
                myApp._sSQL = myApp._sSQL & "[Prejeto] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Dur] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[zddv] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[BrezDDV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ddv] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dznesek] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Neodbit] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[DomN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[DomV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[UvozN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[UvozV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[TujN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[TujV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Pav] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnPav] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Odbitek] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[Prenos] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[Opombe] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Projekt] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[Pregledan] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[DosDob] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[TriStrDob] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[EUN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[EUV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OdbEUN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[OdbEUV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[InfoP] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObd] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoLeto] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObdP] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObdOB] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoLetoOB] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[KontoProtiVknj] [nvarchar](8) NULL,"
                ' The three picture paths are nvarchar(max), so a path of any length can be
                ' stored.
                myApp._sSQL = myApp._sSQL & "[Picture1Path] [nvarchar](max) NULL,"
                myApp._sSQL = myApp._sSQL & "[Picture2Path] [nvarchar](max) NULL,"
                myApp._sSQL = myApp._sSQL & "[Picture3Path] [nvarchar](max) NULL,"
                ' Samoobdavcitev is bit and has no default, so it holds 1, 0 or NULL.
                myApp._sSQL = myApp._sSQL & "[Samoobdavcitev] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[ObrDomV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ObrDomN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ObrTujV] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[ObrTujN] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[DatLikv] [datetime] NULL,"
                ' Likvidiral and PoslSporoc are varchar, not nvarchar, so they hold only
                ' characters of the database's code page.
                myApp._sSQL = myApp._sSQL & "[Likvidiral] [varchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[PoslSporoc] [varchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[DatumSporoc] [datetime] NULL,"
                ' KodaNamena is NOT NULL and, unlike in Virmani, has no default. Every insert into
                ' Vhod must supply it.
                myApp._sSQL = myApp._sSQL & "[KodaNamena] [nvarchar](4) NOT NULL,"
                myApp._sSQL = myApp._sSQL & "[DatumPobot] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[DatumZavPlac] [datetime] NULL,"
                ' obroki is smallint, so it ranges from -32768 to 32767.
                myApp._sSQL = myApp._sSQL & "[obroki] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[Zamuda] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Virman] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Deviza] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[namen] [nvarchar](44) NULL,"
                myApp._sSQL = myApp._sSQL & "[Zveza] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic1] [nvarchar](26) NULL,"
                ' Vrednost is decimal(12, 6) here, while Virmani.Vrednost is float.
                myApp._sSQL = myApp._sSQL & "[Vrednost] [decimal](12, 6) NULL,"
                myApp._sSQL = myApp._sSQL & "[TRR] [nvarchar](18) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' stolpci gets its rows from the 22 codes seeded further down, which are inserted
                ' after all 23 tables exist.
                myApp._sSQL = "CREATE TABLE [dbo].[stolpci]("
                ' stolpec allows four characters, though every seeded code uses two.
                myApp._sSQL = myApp._sSQL & "[stolpec] [nvarchar](4) NULL,"
                myApp._sSQL = myApp._sSQL & "[naziv] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[pri_odh] [nvarchar](1) NULL,"
                ' maksi is decimal(15, 2), with 13 digits before the point and 2 after, so its
                ' largest value is 9999999999999.99.
                myApp._sSQL = myApp._sSQL & "[maksi] [decimal](15, 2) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' None of STRANKE's 60 columns is NOT NULL, so a row can be inserted with only
                ' some of them given.
                myApp._sSQL = "CREATE TABLE [dbo].[STRANKE]("
                ' SIFRA has eight characters, the same as the Stranka columns in other tables.
                ' PLACNIK has the same width.
                myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[PLACNIK] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[NAZIV1] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[NAZIV2] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[NASLOV] [nvarchar](40) NULL,"
                ' POSTA and KRAJ have 10 and 34 characters, the widths of SIFRA and NAZIV in the
                ' POSTE table in KNJSKUPNA.
                myApp._sSQL = myApp._sSQL & "[POSTA] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[KRAJ] [nvarchar](34) NULL,"
                myApp._sSQL = myApp._sSQL & "[RACUN] [nvarchar](18) NULL,"
                myApp._sSQL = myApp._sSQL & "[SKLIC] [nvarchar](24) NULL,"
                ' VALUTA is int here, while knjigapoek.Valuta and Virmani.Valuta are datetime, so
                ' values do not carry over between them without conversion.
                myApp._sSQL = myApp._sSQL & "[VALUTA] [int] NULL,"
                myApp._sSQL = myApp._sSQL & "[TELEFON] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[FAX] [nvarchar](40) NULL,"
                ' PROCRABATA, PROVIZIJA, PROMET, PLACANO, RABAT2, SALDOODP and VREDPOP all use
                ' decimal(18, 9), the wider of the two amount types described above knjigapoek.
                myApp._sSQL = myApp._sSQL & "[PROCRABATA] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[DEJAVNOST] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[SKUPINA] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[OPOMBE] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[IZJAVA] [nvarchar](26) NULL,"
                myApp._sSQL = myApp._sSQL & "[POGODBA] [nvarchar](20) NULL,"
                myApp._sSQL = myApp._sSQL & "[DAVCNAST] [nvarchar](20) NULL,"
                ' DRZAVA has three characters, like KvartalnoP.Drzava and Banke.DrzavaB.
                myApp._sSQL = myApp._sSQL & "[DRZAVA] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[EMAIL] [nvarchar](100) NULL,"
                myApp._sSQL = myApp._sSQL & "[KONTAKTNA] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZAVEZANEC] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[CENIK] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[DEVIZA] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[NAZIV3] [nvarchar](40) NULL,"
                ' OZNAKA, AKTIVNA and ZBIRNIRAC are bit columns with no default. A new customer
                ' row leaves them NULL unless the insert sets them.
                myApp._sSQL = myApp._sSQL & "[OZNAKA] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[PROVIZIJA] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[PROMET] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[PLACANO] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[TIPCENE] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[POTNIK] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[WWW] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[ANALITIKA] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[DZAPPOG] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[BANKA] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[AKTIVNA] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[TIPODPR] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[NACINPLACI] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[RABAT2] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[TIPSTRANK] [nvarchar](2) NULL,"
                ' SIFBAN has ten characters, enough for the two-character codes in SIFBANK.
                myApp._sSQL = myApp._sSQL & "[SIFBAN] [nvarchar](10) NULL,"
                ' VRSTAPOSLA has eight characters, the width of VrstaPosla.Sifra, so a code such
                ' as A__33_11 fills it exactly.
                myApp._sSQL = myApp._sSQL & "[VRSTAPOSLA] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[SEKTOR] [nvarchar](7) NULL,"
                ' OPOMBE1, OPOMBE2 and opombe3 have 255 characters each, while OPOMBE has 40.
                myApp._sSQL = myApp._sSQL & "[OPOMBE1] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[OPOMBE2] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[SALDOODP] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[VREDPOP] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZBIRNIRAC] [bit] NULL,"
                myApp._sSQL = myApp._sSQL & "[DATSPREM] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[OKRAJSAVA] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[opombe3] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[emailrac] [nvarchar](100) NULL,"
                myApp._sSQL = myApp._sSQL & "[TPPOT] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[EAN_STRANKE] [nvarchar](35) NULL,"
                myApp._sSQL = myApp._sSQL & "[PROTIKONTOIR] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[PROTIKONTOPR] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[SIFRAKNJ] [nvarchar](8) NULL,"
                ' KODANAMENA has four characters, the width of KodeNamena.Koda.
                myApp._sSQL = myApp._sSQL & "[KODANAMENA] [nvarchar](4) NULL,"
                myApp._sSQL = myApp._sSQL & "[REGIJA] [nvarchar](15) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[Tip]("
                ' Tip is NOT NULL but has no key, so only the seed below keeps the codes unique.
                myApp._sSQL = myApp._sSQL & "[Tip] [nvarchar](2) NOT NULL,"
                ' The longest seeded name, 'DDV PO OBRAČUNU', uses 15 of the 20 characters.
                myApp._sSQL = myApp._sSQL & "[Naziv] [nvarchar](20) NULL,"
                myApp._sSQL = myApp._sSQL & "[Nacin] [nvarchar](10) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[VrstaDok]("
                ' Vrsta is NOT NULL with no key, so duplicates are kept out only by the seed
                ' below.
                myApp._sSQL = myApp._sSQL & "[Vrsta] [nvarchar](2) NOT NULL,"
                ' The longest seeded description, at 'T', uses 42 of the 45 characters.
                myApp._sSQL = myApp._sSQL & "[Opis] [nvarchar](45) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[VrstaDokP]("
                ' VrstaDokP.Vrsta is one character wide and nullable, narrower than
                ' VrstaDok.Vrsta. Each of its seeded codes is a single letter.
                myApp._sSQL = myApp._sSQL & "[Vrsta] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Opis] [nvarchar](45) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()


                ' GLOBNAST and NASTAVITVE share eight columns. NASTAVITVE adds UPORABNIK, and its
                ' VRSTA and COLOR have 2 and 20 characters against 7 and 15 here.
                myApp._sSQL = "CREATE TABLE [dbo].[GLOBNAST]("
                myApp._sSQL = myApp._sSQL & "[SPREMENLJIVKA] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[TIP] [nvarchar](1) NULL,"
                ' VREDNOST is text, so numbers or flags kept here are stored and read back as
                ' strings.
                myApp._sSQL = myApp._sSQL & "[VREDNOST] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[OPIS] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[LABELA] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[VRSTA] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[COLOR] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZAPOREDJE] [int] NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"

                myApp._ExecuteStoredProcedure()


                ' ImeSpr has 40 characters and VrednostSpr is nvarchar(max), so a value of any
                ' length fits.
                myApp._sSQL = "CREATE TABLE [dbo].[NastNaziva]("
                myApp._sSQL = myApp._sSQL & "[ImeSpr] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[VrednostSpr] [nvarchar](max) NULL,"
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()


                myApp._sSQL = "CREATE TABLE [dbo].[Uporabnik]("
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](7) NULL,"
                ' USER is a reserved word in T-SQL, so the column name must stay in brackets here
                ' and in every statement that uses it, as in the seed insert below.
                myApp._sSQL = myApp._sSQL & "[USER] [nvarchar](50) NULL,"
                myApp._sSQL = myApp._sSQL & "[password] [nvarchar](50) NULL,"
                myApp._sSQL = myApp._sSQL & "[naziv] [nvarchar](50) NULL,"
                ' prijavljen is NOT NULL with no default, so the seeded user below sets it
                ' explicitly to 0.
                myApp._sSQL = myApp._sSQL & "[prijavljen] [bit] NOT NULL,"
                ' skupina has 50 characters; the seeded user gets 'KNJ'.
                myApp._sSQL = myApp._sSQL & "[skupina] [nvarchar](50) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' Tip and Kaj are nvarchar(max) here, unlike the one- and two-character Kaj and
                ' Tip columns in the ledger tables.
                myApp._sSQL = "CREATE TABLE [dbo].[Mreza]( "
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[Tip] [nvarchar](max) NULL,"
                myApp._sSQL = myApp._sSQL & "[Kaj] [nvarchar](max) NULL,"
                myApp._sSQL = myApp._sSQL & "[UserX] [nvarchar](50) NULL,"
                ' DatumUra is text, not datetime, so sorting it orders characters rather than
                ' moments, unless every value is written in a sortable form.
                myApp._sSQL = myApp._sSQL & "[DatumUra] [nvarchar](25) NULL,"
                myApp._sSQL = myApp._sSQL & "[OpisPotrebe] [nvarchar](max) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[ProgInf]("
                myApp._sSQL = myApp._sSQL & "[sifra] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[naziv1] [nvarchar](55) NULL,"
                myApp._sSQL = myApp._sSQL & "[naziv2] [nvarchar](55) NULL,"
                myApp._sSQL = myApp._sSQL & "[naslov] [nvarchar](40) NULL,"
                ' posta has ten characters, like STRANKE.POSTA, while PostaZastopnik further down
                ' has five.
                myApp._sSQL = myApp._sSQL & "[posta] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Kraj] [nvarchar](30) NULL,"
                myApp._sSQL = myApp._sSQL & "[DUR] [nvarchar](30) NULL,"
                myApp._sSQL = myApp._sSQL & "[Davcna] [nvarchar](20) NULL,"
                myApp._sSQL = myApp._sSQL & "[regst] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[mat_st] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[EMSO] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[sifdejav] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[tel] [nvarchar](16) NULL,"
                myApp._sSQL = myApp._sSQL & "[fax] [nvarchar](16) NULL,"
                myApp._sSQL = myApp._sSQL & "[email] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[racun] [nvarchar](16) NULL,"
                myApp._sSQL = myApp._sSQL & "[sklic_racun] [nvarchar](28) NULL,"
                myApp._sSQL = myApp._sSQL & "[SifraDavcKontrol] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[elekt_pr] [nvarchar](50) NULL,"
                myApp._sSQL = myApp._sSQL & "[PotPrenos] [nvarchar](50) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dodatno] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[PotPrenosOD] [nvarchar](50) NULL,"
                ' mes_zavezanec is nchar(1), a fixed-width column. A single character fills it, so
                ' no padding is added.
                myApp._sSQL = myApp._sSQL & "[mes_zavezanec] [nchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[OdgOseba] [nvarchar](25) NULL,"
                myApp._sSQL = myApp._sSQL & "[KontaktOseba] [nvarchar](25) NULL,"
                myApp._sSQL = myApp._sSQL & "[SifraRMC] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnaZastopnik] [nvarchar](20) NULL,"
                myApp._sSQL = myApp._sSQL & "[NazivZastopnik] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[NaslovZastopnik] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[KrajZastopnik] [nvarchar](40) NULL,"
                myApp._sSQL = myApp._sSQL & "[PostaZastopnik] [nvarchar](5) NULL,"
                myApp._sSQL = myApp._sSQL & "[KrajPostaZastopnik] [nvarchar](40) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[NASTAVITVE]("
                ' UPORABNIK has three characters. That is enough for the seeded user code '001'
                ' but narrower than Uporabnik.Uporabnik nvarchar(7), so a longer user code would
                ' not fit here.
                myApp._sSQL = myApp._sSQL & "[UPORABNIK] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[SPREMENLJIVKA] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[TIP] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[VREDNOST] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[OPIS] [nvarchar](255) NULL,"
                myApp._sSQL = myApp._sSQL & "[LABELA] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZAPOREDJE] [int] NULL,"
                myApp._sSQL = myApp._sSQL & "[VRSTA] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[COLOR] [nvarchar](20) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[KvartalnoP]("
                ' Leto and Kvartal are smallint.
                myApp._sSQL = myApp._sSQL & "[Leto] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[Kvartal] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[ObdobjePop] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Drzava] [nvarchar](3) NULL,"
                ' Davcna has 20 characters, like ProgInf.Davcna and STRANKE.DAVCNAST.
                myApp._sSQL = myApp._sSQL & "[Davcna] [nvarchar](20) NULL,"
                ' Dobava and TriStrDobava are float, unlike the decimal amounts in the ledger
                ' tables, so sums of them can carry small rounding differences.
                myApp._sSQL = myApp._sSQL & "[Dobava] [float] NULL,"
                myApp._sSQL = myApp._sSQL & "[TriStrDobava] [float] NULL,"
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[Analitike]("
                ' SIFRA has seven characters, matching the Analitika columns in knjigapoek, Uvoz
                ' and Virmani and STRANKE.ANALITIKA.
                myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[NAZIV] [nvarchar](35) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[UrnikEPobot]("
                ' SIFRA has six characters, the length of the year-and-month codes seeded below.
                myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](6) NOT NULL,"
                ' Both columns are NOT NULL.
                myApp._sSQL = myApp._sSQL & "[DATUMPOBOT] [datetime] NOT NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()


                ' Uvoz keeps its amounts in decimal(18, 9), while izhod and Vhod use decimal(12,
                ' 6). An amount copied from Uvoz into those tables must have at most six digits
                ' before the point.
                myApp._sSQL = "CREATE TABLE [dbo].[Uvoz]("
                myApp._sSQL = myApp._sSQL & "[Postopek] [nvarchar](4) NULL,"
                myApp._sSQL = myApp._sSQL & "[Info] [nvarchar](2) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Racun] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[Analitika] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[DatumECL] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[DatumSped] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Knjizeno] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Prejeto] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Dobavitelj] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Spediter] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Listina] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Opis] [nvarchar](30) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnN] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[OsnV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[UvozN] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[UvozV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Carina] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Oprosti] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[OdbitiDDV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Neodbiti] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[ZDDV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[BrezDDV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[DDV] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dznesek] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[PoTecaju] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Deviza] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[Opombe] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Virman] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Zveza] [nvarchar](8) NULL,"
                ' Sklic1 has 24 characters here, 2 fewer than in izhod, Vhod and Virmani, so a
                ' longer value copied from them does not fit.
                myApp._sSQL = myApp._sSQL & "[Sklic1] [nvarchar](24) NULL,"
                myApp._sSQL = myApp._sSQL & "[Namen] [nvarchar](44) NULL,"
                myApp._sSQL = myApp._sSQL & "[Vrednost] [decimal](18, 9) NULL,"
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Projekt] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[SklicUvoza] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[InfoP] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObd] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[DavcnoObdP] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[TRR] [nvarchar](18) NULL,"
                myApp._sSQL = myApp._sSQL & "[Leto] [smallint] NULL,"
                ' Kaj and Tip are nchar here, which is fixed width: a Tip of 'IR' is stored as
                ' 'IR' followed by eight spaces. SQL Server ignores trailing spaces when comparing
                ' with =, but client code that reads the value gets the padded string.
                myApp._sSQL = myApp._sSQL & "[Kaj] [nchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Tip] [nchar](10) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()


                myApp._sSQL = "CREATE TABLE [dbo].[placila]("
                ' placila has no key, so several rows can share one sklicnaknjigo value.
                myApp._sSQL = myApp._sSQL & "[sklicnaknjigo] [nvarchar](15) NULL,"
                myApp._sSQL = myApp._sSQL & "[datum] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[znesek] [decimal](18, 9) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                myApp._sSQL = "CREATE TABLE [dbo].[TipPobota]("
                myApp._sSQL = myApp._sSQL & "[sifra] [smallint] NULL,"
                myApp._sSQL = myApp._sSQL & "[naziv] [nvarchar](50) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' Virmani is the only table here that gets column defaults. It has four NOT NULL
                ' columns: ZapSt, KodaEksterna, KategorijaNamena and KodaNamena.
                myApp._sSQL = "CREATE TABLE [dbo].[Virmani]("
                ' ZapSt is NOT NULL with no default, so every insert must supply it.
                myApp._sSQL = myApp._sSQL & "[ZapSt] [int] NOT NULL,"
                ' Sklic and Racun have 17 characters, while TRR below has 18.
                myApp._sSQL = myApp._sSQL & "[Sklic] [nvarchar](17) NULL,"
                myApp._sSQL = myApp._sSQL & "[Racun] [nvarchar](17) NULL,"
                myApp._sSQL = myApp._sSQL & "[Opis] [nvarchar](30) NULL,"
                myApp._sSQL = myApp._sSQL & "[Dur] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Stranka] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Konto] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Virman] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Zveza] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic1] [nvarchar](26) NULL,"
                myApp._sSQL = myApp._sSQL & "[Namen] [nvarchar](44) NULL,"
                ' Vrednost is float here, while izhod, Vhod and Uvoz keep Vrednost as decimal, so
                ' copying between them converts between an approximate and an exact type.
                myApp._sSQL = myApp._sSQL & "[Vrednost] [float] NULL,"
                myApp._sSQL = myApp._sSQL & "[Valuta] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Preneseno] [datetime] NULL,"
                myApp._sSQL = myApp._sSQL & "[Uporabnik] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Deviza] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[TRR] [nvarchar](18) NULL,"
                myApp._sSQL = myApp._sSQL & "[Analitika] [nvarchar](7) NULL,"
                myApp._sSQL = myApp._sSQL & "[IzKnjige] [nvarchar](1) NULL,"
                myApp._sSQL = myApp._sSQL & "[Projekt] [nvarchar](13) NULL,"
                myApp._sSQL = myApp._sSQL & "[zdruz_sklic] [int] NULL,"
                myApp._sSQL = myApp._sSQL & "[KodaEksterna] [nvarchar](4) NOT NULL,"
                ' Because its default is '', a row that leaves KategorijaNamena out holds a
                ' zero-length string, not NULL.
                myApp._sSQL = myApp._sSQL & "[KategorijaNamena] [nvarchar](35) NOT NULL,"
                myApp._sSQL = myApp._sSQL & "[KodaNamena] [nvarchar](4) NOT NULL,"
                ' sklicmodel has two characters.
                myApp._sSQL = myApp._sSQL & "[sklicmodel] [nvarchar](2) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY];"
                ' These defaults are added in the same batch, right after CREATE TABLE.
                ' KodaEksterna, KategorijaNamena and KodaNamena are NOT NULL, and an INSERT that
                ' leaves them out gets 'GDSV', '' and 'GDSV'. 'GDSV' is one of the codes seeded
                ' into KodeNamena.
                myApp._sSQL = myApp._sSQL & "ALTER TABLE [dbo].[Virmani] ADD  DEFAULT ('GDSV') FOR [KodaEksterna];"
                ' ADD DEFAULT without a CONSTRAINT name lets SQL Server generate the constraint
                ' name. Dropping or changing one of these defaults later needs its name looked up
                ' in the catalog first.
                myApp._sSQL = myApp._sSQL & "ALTER TABLE [dbo].[Virmani] ADD  DEFAULT ('') FOR [KategorijaNamena];"
                myApp._sSQL = myApp._sSQL & "ALTER TABLE [dbo].[Virmani] ADD  DEFAULT ('GDSV') FOR [KodaNamena];"

                ' One call creates Virmani and adds all three defaults.
                myApp._ExecuteStoredProcedure()

                ' Most Banke text columns have 60 characters. MatStBan has 13, like
                ' ProgInf.mat_st, and Stranka has 8, like STRANKE.SIFRA.
                myApp._sSQL = "CREATE TABLE [dbo].[Banke]("
                myApp._sSQL = myApp._sSQL & "[Sifra] [nvarchar](10) NULL,"
                myApp._sSQL = myApp._sSQL & "[Naziv] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Naslov] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Racun] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Sklic] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Iban] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[Swift] [nvarchar](60) NULL,"
                myApp._sSQL = myApp._sSQL & "[MatStBan] [nvarchar](13) NULL,"
                ' DrzavaB has three characters, like STRANKE.DRZAVA.
                myApp._sSQL = myApp._sSQL & "[DrzavaB] [nvarchar](3) NULL,"
                myApp._sSQL = myApp._sSQL & "[Stranka] [nvarchar](8) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' SIFRA has eight characters, the width of STRANKE.SIFRA, and NAZIV is
                ' nvarchar(max).
                myApp._sSQL = "CREATE TABLE [dbo].[STRNAZ]("
                myApp._sSQL = myApp._sSQL & "[SIFRA] [nvarchar](8) NULL,"
                myApp._sSQL = myApp._sSQL & "[NAZIV] [nvarchar](max) NULL"
                myApp._sSQL = myApp._sSQL & ") ON [PRIMARY]"
                myApp._ExecuteStoredProcedure()

                ' Vrsta is nvarchar(2), so these codes are one or two characters long.
                myApp._sSQL = "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('NE','Nepremičnine');"
                ' Only 'NE' and 'DP' use both characters of Vrsta. The other 11 of the 13 codes
                ' are single letters.
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('X','Ni za davčno knjigo');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('O','Os');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('N','Neposlovno');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('L','Lastna raba');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('I','Izvoz');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('T','Tristranska dobava blaga znotraj Skupnosti');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('F','Druga dob. blaga znotraj EU (do 01.01.08)');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('E','Oproščena dobava blaga znotraj Skupnosti');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('M','Montaža blaga v EU');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('DP','Dobropis');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('D','Prodaja blaga na daljavo v EU.');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDok]([Vrsta],[Opis]) VALUES('Y','Ni za DDV-O,je za davčno knjigo.');"

                ' The VrstaDok seed runs only after all 23 tables exist, so the seeds do not
                ' depend on the order in which the tables were created.
                myApp._ExecuteStoredProcedure()


                ' The five VrstaDokP codes are single letters, fitting its nvarchar(1) Vrsta. Some
                ' letters, such as T, also appear in VrstaDok with another description; the two
                ' tables are separate lists.
                myApp._sSQL = "INSERT INTO [dbo].[VrstaDokP]([Vrsta],[Opis])VALUES('P','Posebna faktura');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDokP]([Vrsta],[Opis])VALUES('S','Samoobdavčitev - storitve EU');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDokP]([Vrsta],[Opis])VALUES('G','Samoobdavčitev - dobave 76.a člen');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDokP]([Vrsta],[Opis])VALUES('T','Samoobdavčitev - tujina brez EU');"
                ' The last INSERT has no trailing semicolon. T-SQL does not require one, so the
                ' batch runs the same.
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[VrstaDokP]([Vrsta],[Opis])VALUES('U','Samoobdavčitev - uvoz')"

                myApp._ExecuteStoredProcedure()

                ' Tip is NOT NULL; Nacin is left NULL for every seeded row.
                myApp._sSQL = "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('OD','PLAČE');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('TR','TRANS.RAČUN');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('AH','avt.honorar');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('NJ','najemnine');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('DV','DDV PO OBRAČUNU');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('OT','Otvoritev');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('KO','kompenzacija');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('TE','Temeljnica');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('IN','inkaso');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('PO','popravki');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('DP','DOBROPIS');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('LR','Lastna raba');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('BL','BLAGAJNA');"
                ' 'B1' gets an empty Naziv, which is stored as a zero-length string, so a filter
                ' on Naziv IS NULL does not find it.
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('B1','');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('IR','Izdani računi');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[Tip]([Tip],[Naziv]) VALUES('PR','Prejeti računi');"

                myApp._ExecuteStoredProcedure()

                ' Column codes are two-digit text, so they keep their order when sorted as
                ' strings. Written as '9', the first code would sort after '30'; written as '09',
                ' it sorts first. maksi starts at 0 for every column.
                myApp._sSQL = "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('09','Prihodki od prodaje','P',0);"
                ' Codes '09' and '10' get 'P' in pri_odh, and codes '11' to '30' get 'O'.
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('10','Drugi prihodki - OBRESTI','P',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('11','Skupni znesek odhodkov','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('12','Blago in material','O',0);"
                ' This name has 58 characters, the longest in the list, within the 60 that naziv
                ' allows.
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('13','Pomožni material, energija, drobni inv., embalaža, avtogume','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('14','Proizvodne storitve drugih, prevozi, PTT stroški, vzdrž.','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('15','Nadomestila stroškov delavcev.','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('16','Reprezentanca','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('17','Plače, nadomestila plač in drugi prejemki','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('18','Prispevki na plače za socialno varnost delavcev','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('19','Pogodbe o delu, avtorski honorarji in drugi stroški dela','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('20','Obresti','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('21','Zamudne obresti od nepravočasno plačanih davkov in pris.','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('22','Drugi stroški in odhodki','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('23','PRISPEVKI PIZ','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('24','Druga nadomestila stroškov zasebnika','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('25','Izplačila za humanitarne, kulturne, športne, .... namene','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('26','PRISPEVKI ZDRAVSTVO','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('27','OSTALI PRISPEVKI','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('28','ČLANARINA OZ','O',0);"
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('29','AČR','O',0);"
                ' The 22 rows run from '09' to '30' without a gap.
                myApp._sSQL = myApp._sSQL & "INSERT INTO stolpci(stolpec,naziv,pri_odh,maksi) VALUES('30','V. dodatni stolpec','O',0)"

                myApp._ExecuteStoredProcedure()

                ' This is the only user created with the database. The code '001' fits Uporabnik
                ' nvarchar(7).
                myApp._sSQL = "INSERT INTO Uporabnik(Uporabnik,[USER],[password],naziv,prijavljen,skupina) VALUES('001','ADMIN','','ADMIN',0,'KNJ')"
                myApp._ExecuteStoredProcedure()


                ' SIFRA is the year and month of DATUMPOBOT as six digits. The date is written as
                ' eight unseparated digits, a form SQL Server reads the same way under any
                ' language or DATEFORMAT setting. Both columns are NOT NULL.
                myApp._sSQL = "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201104','20110415');"
                ' Each row's SIFRA is the year and month of its own DATUMPOBOT, and the rows cover
                ' nine consecutive months in order.
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201105','20110520');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201106','20110610');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201107','20110722');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201108','20110819');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201109','20110923');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201110','20111021');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201111','20111125');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO UrnikEPobot(SIFRA,DATUMPOBOT) VALUES('201112','20111223') "
                ' The nine rows go to the server in one call.
                myApp._ExecuteStoredProcedure()

                ' The three payment-offset types are numbered 1 to 3.
                myApp._sSQL = "INSERT INTO [dbo].[TipPobota](sifra,naziv) VALUES(1,'Obvezni');"
                ' The table has no key, so the sifra values are unique only because each seeded
                ' row gets its own number.
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[TipPobota](sifra,naziv) VALUES(2,'Prostovoljni nezapadle');"
                myApp._sSQL = myApp._sSQL & "INSERT INTO [dbo].[TipPobota](sifra,naziv) VALUES(3,'Prostovoljni zapadle')"

                myApp._ExecuteStoredProcedure()

                ' The company database reaches the shared tables in KNJSKUPNA through synonyms
                ' with the same names, so its queries need no database prefix. SQL Server binds a
                ' synonym only when it is used, so these are created even when the target table is
                ' absent. POSTE is absent, for example, when no post-code file was given.
                myApp._sSQL = "CREATE SYNONYM [dbo].[POSTE] FOR [KNJSKUPNA].[dbo].[POSTE]"
                ' Each synonym is created in its own call. CREATE SYNONYM fails if an object named
                ' POSTE already exists in the dbo schema of the company database.
                myApp._ExecuteStoredProcedure()

                ' The targets are named in upper case, while KNJSKUPNA created KodeNamena and
                ' VrstaPosla in mixed case. These two synonyms therefore resolve only under a
                ' case-insensitive collation in KNJSKUPNA.
                myApp._sSQL = "CREATE SYNONYM [dbo].[KODANAMENA] FOR [KNJSKUPNA].[dbo].[KODANAMENA]"
                myApp._ExecuteStoredProcedure()
                myApp._sSQL = "CREATE SYNONYM [dbo].[VRSTAPOSLA] FOR [KNJSKUPNA].[dbo].[VRSTAPOSLA]"
                myApp._ExecuteStoredProcedure()
                ' SIFBANK, VALUTA and OBRESTI match their KNJSKUPNA names exactly, so their
                ' synonyms resolve under either kind of collation.
                myApp._sSQL = "CREATE SYNONYM [dbo].[SIFBANK] FOR [KNJSKUPNA].[dbo].[SIFBANK]"
                myApp._ExecuteStoredProcedure()
                myApp._sSQL = "CREATE SYNONYM [dbo].[VALUTA] FOR [KNJSKUPNA].[dbo].[VALUTA]"
                myApp._ExecuteStoredProcedure()
                myApp._sSQL = "CREATE SYNONYM [dbo].[OBRESTI] FOR [KNJSKUPNA].[dbo].[OBRESTI]"
                myApp._ExecuteStoredProcedure()
                ' Reached only when every statement in this try block succeeded.
                mDic._MojMsg("Baza je uspešno kreirana", "kreiranje baze", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
            Catch ex As Exception
                ' A failure anywhere in the company block ends here, so the success message above
                ' is not shown.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

        End Using

    End Sub

End Class
