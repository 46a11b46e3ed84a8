-- Company database ("P"): the code lists BLAGO and STRANKE with their side tables, the stock and
-- movement tables, envelopes, code-list print layouts and the procedures the SQL path calls.
-- Columns follow what the program reads and writes; positional INSERTs in the program
-- fix the column order of BLAGO, BLAGOLOC, BLAGNAZ (SifrantF3Parcialno.DataGridViewCMenuClick.vb, copy to a new code)
-- and STRNAZ (SifrantF4.GumbShrani.vb). Codes are right-aligned with spaces as the program proposes them:
-- items to 13 (DOLZINASIFREB), customers to 8, warehouses to 3.
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'NAZIV1')
ALTER TABLE PROGINF ADD NAZIV1 varchar(100) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'NASLOV')
ALTER TABLE PROGINF ADD NASLOV varchar(100) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'POSTA')
ALTER TABLE PROGINF ADD POSTA varchar(10) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'KRAJ')
ALTER TABLE PROGINF ADD KRAJ varchar(60) NULL
GO
UPDATE PROGINF SET NAZIV1 = 'Trgovina in storitve', NASLOV = 'Glavna cesta 1', POSTA = '1000', KRAJ = 'Ljubljana' WHERE NAZIV1 IS NULL
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'MAXSIFRABLAGA')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('MAXSIFRABLAGA', 'L', '1', 'Predlagaj naslednjo šifro blaga', 'C', '', '', 10)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'DOLZINASIFREB')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('DOLZINASIFREB', 'N', '13', 'Dolžina šifre blaga', 'H', '', '', 11)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'PRIKAZNAZBLAG')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('PRIKAZNAZBLAG', 'L', '1', 'Dodatni opisi blaga v šifrantu', 'C', '', '', 12)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'RTB_DGV_STOLPEC')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('RTB_DGV_STOLPEC', 'L', '1', 'Dodatni opis v RTF obliki', 'C', '', '', 13)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'BLAGOSHRANIFILTER')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('BLAGOSHRANIFILTER', 'L', '1', 'Shrani filter šifranta blaga', 'C', '', '', 14)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'TISK_OVOJ_SIFRA')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('TISK_OVOJ_SIFRA', 'S', '1', 'Ovojnica ali etiketa', 'H', '', '', 15)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'TISK_OVOJ_LEFTX')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('TISK_OVOJ_LEFTX', 'N', '110', 'Ovojnica odmik levo', 'H', '', '', 16)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'TISK_OVOJ_TOPY')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('TISK_OVOJ_TOPY', 'N', '60', 'Ovojnica odmik zgoraj', 'H', '', '', 17)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'TISK_OVOJ_FONTH')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('TISK_OVOJ_FONTH', 'N', '12', 'Ovojnica velikost pisave', 'H', '', '', 18)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'TISK_OVOJ_LANDSCAPE')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('TISK_OVOJ_LANDSCAPE', 'L', '0', 'Ovojnica ležeče', 'C', '', '', 19)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'OVOJ_LEFTX')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('OVOJ_LEFTX', 'N', '110', 'Ovojnica stranke odmik levo', 'H', '', '', 20)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'OVOJ_TOPY')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('OVOJ_TOPY', 'N', '60', 'Ovojnica stranke odmik zgoraj', 'H', '', '', 21)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'OVOJ_FONTH')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('OVOJ_FONTH', 'N', '12', 'Ovojnica stranke velikost pisave', 'H', '', '', 22)
GO
IF NOT EXISTS (SELECT * FROM GLOBNAST WHERE SPREMENLJIVKA = 'OVOJ_LANDSCAPE')
INSERT INTO GLOBNAST (SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, VRSTA, COLOR, ZAPOREDJE) VALUES ('OVOJ_LANDSCAPE', 'L', '0', 'Ovojnica stranke ležeče', 'C', '', '', 23)
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVE WHERE UPORABNIK = '001' AND SPREMENLJIVKA = 'ROB_LEVO')
INSERT INTO NASTAVITVE (UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA, COLOR) VALUES ('001', 'ROB_LEVO', 'N', '12', 'ROB_LEVO', 'H', 10, 'TISK', '')
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVE WHERE UPORABNIK = '001' AND SPREMENLJIVKA = 'ROB_DESNO')
INSERT INTO NASTAVITVE (UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA, COLOR) VALUES ('001', 'ROB_DESNO', 'N', '9', 'ROB_DESNO', 'H', 11, 'TISK', '')
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVE WHERE UPORABNIK = '001' AND SPREMENLJIVKA = 'ROB_ZGORAJ')
INSERT INTO NASTAVITVE (UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA, COLOR) VALUES ('001', 'ROB_ZGORAJ', 'N', '9', 'ROB_ZGORAJ', 'H', 12, 'TISK', '')
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVE WHERE UPORABNIK = '001' AND SPREMENLJIVKA = 'ROB_SPODAJ')
INSERT INTO NASTAVITVE (UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA, COLOR) VALUES ('001', 'ROB_SPODAJ', 'N', '9', 'ROB_SPODAJ', 'H', 13, 'TISK', '')
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVE WHERE UPORABNIK = '001' AND SPREMENLJIVKA = 'F3FILTERBLAGA')
INSERT INTO NASTAVITVE (UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA, COLOR) VALUES ('001', 'F3FILTERBLAGA', 'S', '', 'F3FILTERBLAGA', 'H', 14, '', '')
GO
-- BLAGO: every column of the copy in SifrantF3Parcialno.DataGridViewCMenuClick.vb (context menu 26), in its order.
IF OBJECT_ID('BLAGO') IS NULL
CREATE TABLE BLAGO (SIFRABLAGA nvarchar(30) NOT NULL PRIMARY KEY, KODA nvarchar(30), NAZIV nvarchar(100), TIPBLAGA nvarchar(1), ME nvarchar(5),
    SIFRADAVKA nvarchar(2), GRUPA nvarchar(7), PODGRUPA nvarchar(7), PODPODGRUPA nvarchar(7), DOBAVITELJ nvarchar(8),
    DOBAVITELJ2 nvarchar(8), EMBALAZA nvarchar(30), MASAEMBAL decimal(18,4), GRUPAEMBAL nvarchar(7), PAKIRANJE decimal(18,4),
    MEPAKIRANJA nvarchar(5), PAKIRANJE2 decimal(18,4), MEP2 nvarchar(5), MAXZALOGA decimal(18,2), ZPROCDAVKA decimal(5,2),
    PREDODVSTROS decimal(18,2), DSPREMCEN datetime, CENIK1 decimal(18,2), CENIK1ZDDV decimal(18,2), CENIK2 decimal(18,2),
    CENIKA decimal(18,2), IMEVALUTEA nvarchar(3), CENIKB decimal(18,2), IMEVALUTEB nvarchar(3), CENIKE decimal(18,2),
    IMEVALUTEE nvarchar(3), CENIKF decimal(18,2), IMEVALUTEF nvarchar(3), CENIKENOV decimal(18,2), CENIKFNOV decimal(18,2),
    KALKCENA decimal(18,2), PLANCENA decimal(18,2), PROCRABATA decimal(5,2), BRISI bit, BCENIK bit, BVNOS bit, BPRENOS bit,
    TARIFNAST nvarchar(10), POREKLO nvarchar(3), NETO decimal(18,3), BRUTO decimal(18,3), ADR nvarchar(10), RAZRED nvarchar(10),
    UNSTEVILKA nvarchar(10), TOVORKI nvarchar(10), PREVOZNASK nvarchar(10), SARZA nvarchar(20), BVNOSSARZE bit, KALO decimal(5,2),
    NNORMATIV decimal(18,4), SKLADISCE nvarchar(3), STROSEK nvarchar(10), KOLICINAP decimal(18,4), STATUS nvarchar(10),
    KPG nvarchar(10), DOKUMENTACIJA nvarchar(20), STANDARD nvarchar(30), KLASIFIKACIJA nvarchar(20), PKONTO nvarchar(8),
    DATVNOS datetime, AVTOR nvarchar(20), DEKNAV nvarchar(20), OPOMBA nvarchar(254), LOKACIJA nvarchar(20), AKTIVNA bit,
    DATSPREM datetime, KUPEC nvarchar(8), POPUST decimal(5,2), DISKONT decimal(5,2), PIKTOGRAM nvarchar(20), CS_NAZIV nvarchar(100),
    CS_DUVOZA datetime, STDNIIZD1 int, STDNIIZD2 int, TARIFA1 nvarchar(10), TARIFA2 nvarchar(10), TARIFA3 nvarchar(10),
    VZDRZEV nvarchar(20), IZDELAVA nvarchar(20), POPUSTE decimal(5,2), POPUSTNOV decimal(5,2), POPUSTENOV decimal(5,2),
    EANKODA nvarchar(20), BARVA nvarchar(20), NORMA_CAS decimal(18,4), OPISNATIPKGP nvarchar(30), SLIKAPOT nvarchar(254),
    VOLUMEN decimal(18,4), KOLIJEV decimal(18,4), PORABA decimal(18,4), SEDEZI int, ROKONASLON nvarchar(10), VEZNASIFRA nvarchar(30),
    JESLIKA int, UPOSTMINZAL bit, HOCKOLICINA decimal(18,4), CENA_TEZA decimal(18,2), DOLZINA decimal(18,4), NACRT nvarchar(30),
    PREMER decimal(18,4), CENIK3 decimal(18,2), CENIK4 decimal(18,2), CENIK5 decimal(18,2), CENIK6 decimal(18,2), BDIM1 decimal(18,4),
    BDIM2 decimal(18,4), BDIM3 decimal(18,4), KOLNARDOB decimal(18,4), BTEHTNICA bit, CASDOBAVE int, SPECTEZA decimal(18,4),
    OMEJITEVADR nvarchar(20))
GO
IF NOT EXISTS (SELECT * FROM BLAGO)
INSERT INTO BLAGO (SIFRABLAGA, KODA, NAZIV, TIPBLAGA, ME, SIFRADAVKA, GRUPA, DOBAVITELJ, ZPROCDAVKA, CENIK1, CENIK1ZDDV, PLANCENA, MAXZALOGA, TARIFNAST, POREKLO, NETO, BRUTO, SKLADISCE, EANKODA, OPOMBA, AKTIVNA, JESLIKA, DATVNOS, AVTOR, BRISI, BCENIK, BVNOS, BPRENOS, BVNOSSARZE, UPOSTMINZAL, BTEHTNICA) VALUES
    ('            1', '3830001000011', 'Vijak M8x40 pocinkan', 'M', 'KOS', '22', 'PIS', '       2', 22, 0.5, 0.61, 0.3, 500, '73181562', 'DE', 0.02, 0.025, '  1', '3830001000011', '', 1, 0, '20260102', 'Skrbnik', 0, 0, 0, 0, 0, 0, 0),
    ('            2', '3830001000028', 'Kladivo 500 g', 'M', 'KOS', '22', 'ORO', '       2', 22, 12.9, 15.74, 8.0, 50, '82052000', 'SI', 0.5, 0.6, '  1', '3830001000028', '', 1, 0, '20260102', 'Skrbnik', 0, 0, 0, 0, 0, 0, 0),
    ('            3', '3830001000035', 'Servis orodja', 'S', 'URA', '22', 'STO', '', 22, 35.0, 42.7, 0, 0, '', 'SI', 0, 0, '  1', '', 'Brez prometa', 1, 0, '20260102', 'Skrbnik', 0, 0, 0, 0, 0, 0, 0)
GO
-- BLAGOLOC: the column order of the copy in SifrantF3Parcialno.DataGridViewCMenuClick.vb; keyed on SIFRABLAGAL.
IF OBJECT_ID('BLAGOLOC') IS NULL
CREATE TABLE BLAGOLOC (SIFRABLAGAL nvarchar(30) NOT NULL, CENAVTOCKA decimal(18,2), IMEVALUTE nvarchar(3), DATUMPRVIP datetime, DATUMZNAB datetime,
    ZNABCENA decimal(18,4), ZODVSTROS decimal(18,2), ZALOGACELA decimal(18,4), DOBZALOGA decimal(18,4), ODPBLGSALDO decimal(18,4),
    NARZALOGA decimal(18,4), REZZALOGA decimal(18,4), MZNABCENA decimal(18,4), MZALOGA decimal(18,4), PRZNABCENA decimal(18,4),
    PRZALOGA decimal(18,4), VZNABCENA decimal(18,4), VZALOGA decimal(18,4), DZNABCENA decimal(18,4), DZALOGA decimal(18,4),
    REZNABCENA decimal(18,4), REZALOGA decimal(18,4), CS_ZNABCENA decimal(18,4), CS_ZALOGA decimal(18,4), CS_ZBTEZA decimal(18,4),
    CS_ZSTKOLET decimal(18,4), MINZALOGA decimal(18,4))
GO
-- Item 2's total: 50 in warehouse 1 (SBLAGD below) and 5 in warehouse 3 (09_ostalo).
IF NOT EXISTS (SELECT * FROM BLAGOLOC)
INSERT INTO BLAGOLOC (SIFRABLAGAL, IMEVALUTE, DATUMPRVIP, DATUMZNAB, ZNABCENA, ZALOGACELA, DOBZALOGA, ODPBLGSALDO, REZZALOGA, MINZALOGA) VALUES
    ('            1', 'EUR', '20260105', '20260112', 0.3, 90, 0, 0, 5, 20),
    ('            2', 'EUR', '20260112', '20260112', 8.0, 55, 0, 0, 0, 5),
    ('            3', 'EUR', NULL, NULL, 0, 0, 0, 0, 0, 0)
GO
-- BLAGNAZ and STRNAZ: extra descriptions; positional INSERTs in SifrantF4.GumbShrani.vb and SifrantF4.Nalozi_StrankoVOblak.vb fix the order.
IF OBJECT_ID('BLAGNAZ') IS NULL
CREATE TABLE BLAGNAZ (SIFRABLAGA nvarchar(30) NOT NULL, TIP nvarchar(3), NAZIV nvarchar(max), MERSKAENOT nvarchar(5), NASLOVNAZ nvarchar(60), VARIANTAS nvarchar(30))
GO
IF NOT EXISTS (SELECT * FROM BLAGNAZ)
INSERT INTO BLAGNAZ (SIFRABLAGA, TIP, NAZIV, MERSKAENOT, NASLOVNAZ, VARIANTAS) VALUES
    ('            1', '1', 'Vijak s šestrobo glavo, DIN 933, trdnost 8.8', 'KOS', 'Tehnični opis', ''),
    ('            2', '1', 'Kovano jeklo, lesen ročaj', 'KOS', 'Opis', '')
GO
-- STRANKE: the columns of the import in MFunkcijeOS.UVOZI_IZ_MDB.vb, plus those the code lists read (no NAZIV: the
-- print joins STRNAZ.NAZIV).
IF OBJECT_ID('STRANKE') IS NULL
CREATE TABLE STRANKE (SIFRA nvarchar(8) NOT NULL PRIMARY KEY, PLACNIK nvarchar(8), NAZIV1 nvarchar(100), NAZIV2 nvarchar(100), NASLOV nvarchar(100),
    POSTA nvarchar(10), KRAJ nvarchar(60), RACUN nvarchar(40), SKLIC nvarchar(30), VALUTA int, TELEFON nvarchar(40), FAX nvarchar(40),
    PROCRABATA decimal(5,2), DEJAVNOST nvarchar(10), SKUPINA nvarchar(10), OPOMBE nvarchar(254), IZJAVA nvarchar(30), POGODBA nvarchar(30),
    DAVCNAST nvarchar(20), DRZAVA nvarchar(3), EMAIL nvarchar(100), KONTAKTNA nvarchar(60), ZAVEZANEC nvarchar(1), CENIK nvarchar(10),
    DEVIZA nvarchar(3), NAZIV3 nvarchar(100), OZNAKA int, PROVIZIJA decimal(5,2), PROMET decimal(18,2), PLACANO decimal(18,2),
    TIPCENE nvarchar(1), POTNIK nvarchar(8), WWW nvarchar(100), ANALITIKA nvarchar(10), DZAPPOG datetime, BANKA nvarchar(60), AKTIVNA bit,
    TIPODPR nvarchar(1), NACINPLACI nvarchar(10), RABAT2 decimal(5,2), TIPSTRANK nvarchar(2), SIFBAN nvarchar(10), VRSTAPOSLA nvarchar(10),
    SEKTOR nvarchar(10), OPOMBE1 nvarchar(254), OPOMBE2 nvarchar(254), SALDOODP decimal(18,2), DOD_KLASIF nvarchar(30), ZBIRNIRAC bit,
    DATSPREM datetime, EMAILRAC nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM STRANKE)
INSERT INTO STRANKE (SIFRA, NAZIV1, NAZIV2, NAZIV3, NASLOV, POSTA, KRAJ, DRZAVA, TELEFON, EMAIL, KONTAKTNA, DAVCNAST, ZAVEZANEC, VALUTA, TIPSTRANK, TIPCENE, AKTIVNA, ZBIRNIRAC, OZNAKA, DOD_KLASIF, EMAILRAC) VALUES
    ('       1', 'Gradnje Kovač d.o.o.', '', '', 'Tržaška cesta 12', '1000', 'Ljubljana', 'SI', '01 234 56 78', 'info@gradnje.si', 'Janez Kovač', 'SI12345678', 'D', 30, 'K', '', 1, 0, 0, 'GRADBENIŠTVO', ''),
    ('       2', 'Železnina Novak d.o.o.', 'Veleprodaja', '', 'Industrijska 5', '2000', 'Maribor', 'SI', '02 345 67 89', 'prodaja@novak.si', 'Ana Novak', 'SI87654321', 'D', 15, 'D', '', 1, 0, 0, '', ''),
    ('       3', 'Werkzeug GmbH', '', '', 'Hauptstrasse 7', '9020', 'Klagenfurt', 'AT', '+43 463 1234', 'office@werkzeug.at', '', 'ATU1234567', 'D', 30, 'DK', '', 1, 0, 0, '', '')
GO
IF OBJECT_ID('STRNAZ') IS NULL
CREATE TABLE STRNAZ (SIFRA nvarchar(8) NOT NULL, NAZIV nvarchar(max))
GO
IF NOT EXISTS (SELECT * FROM STRNAZ)
INSERT INTO STRNAZ (SIFRA, NAZIV) VALUES
    ('       1', 'Dostava samo ob delavnikih')
GO
-- STRAN_KONTAKT: the contact search of the customer list (SifrantF3Parcialno.Iskanje.vb).
IF OBJECT_ID('STRAN_KONTAKT') IS NULL
CREATE TABLE STRAN_KONTAKT (SIFRA_KONTAKTA nvarchar(8) NOT NULL, STRANKA nvarchar(8), IMEPRIIMEK nvarchar(60), TELEFONSL nvarchar(40), TELEFONPRIV nvarchar(40), EMAIL nvarchar(100), FAX nvarchar(40))
GO
IF NOT EXISTS (SELECT * FROM STRAN_KONTAKT)
INSERT INTO STRAN_KONTAKT (SIFRA_KONTAKTA, STRANKA, IMEPRIIMEK, TELEFONSL, TELEFONPRIV, EMAIL, FAX) VALUES
    ('       1', '       1', 'Marko Horvat', '01 234 56 79', '041 111 222', 'marko@gradnje.si', '')
GO
-- NORMATIV: the columns SifrantF4.GumbShrani.vb writes; an item used here may not be deleted (Ostalo.Kontrola_prometa.vb).
IF OBJECT_ID('NORMATIV') IS NULL
CREATE TABLE NORMATIV (SIFRABLAGA nvarchar(30) NOT NULL, PODSIFRA nvarchar(30), NAZIVN nvarchar(100), OPOMBAN nvarchar(254), ENOTAN nvarchar(5),
    STANDARDN nvarchar(30), ZAPSTN int, KOLICINA decimal(18,6), KALO decimal(5,2), VARIANTAK nvarchar(30), KOLICINA2 decimal(18,6),
    KONCAN bit, DAN int, DAN2 int, STROSEK1 nvarchar(10), STROSEK2 nvarchar(10))
GO
-- DATOTEKE_BINARY: files attached to an item or customer (ExportFileSQL_KNJ.vb, HiBrowseModul.vb).
IF OBJECT_ID('DATOTEKE_BINARY') IS NULL
CREATE TABLE DATOTEKE_BINARY ([FILE] nvarchar(100), [PATH] nvarchar(254), EXT varchar(10), [SIZE] bigint, [BINARY] varbinary(max), CREATED datetime,
    STRANKA nvarchar(8), SIFRABLAGA nvarchar(30), STEVILKA nvarchar(13), OPOMBA nvarchar(254), PROJEKT nvarchar(254), SLIKA varbinary(max))
GO
-- SKLAD and SBLAGD: warehouses and stock per warehouse (Ostalo._SpecifikacijaBlagaSklad).
IF OBJECT_ID('SKLAD') IS NULL
CREATE TABLE SKLAD (SIFRA nvarchar(3) NOT NULL PRIMARY KEY, NAZIV nvarchar(60), TIP nvarchar(1))
GO
IF NOT EXISTS (SELECT * FROM SKLAD)
INSERT INTO SKLAD (SIFRA, NAZIV, TIP) VALUES
    ('  1', 'Glavno skladišče', 'M'),
    ('  2', 'Skladišče Maribor', 'M')
GO
IF OBJECT_ID('SBLAGD') IS NULL
CREATE TABLE SBLAGD (SIFRABLAGA nvarchar(30) NOT NULL, SKLADISCE nvarchar(3) NOT NULL, SALDOBLAGA decimal(18,4), DOBSALDO decimal(18,4), ODPBLGSALDO decimal(18,4))
GO
IF NOT EXISTS (SELECT * FROM SBLAGD)
INSERT INTO SBLAGD (SIFRABLAGA, SKLADISCE, SALDOBLAGA, DOBSALDO, ODPBLGSALDO) VALUES
    ('            1', '  1', 70, 0, 0),
    ('            1', '  2', 20, 0, 0),
    ('            2', '  1', 50, 0, 0)
GO
-- SKUPAJ: the movement lines the item card and the turnover check read (Ostalo.Pregled_Saldakontov.vb, Ostalo.Kontrola_prometa.vb,
-- Ostalo.TDEFifo.vb). TIPAKCIJE D = receipt, P = issue; the fifth character of STEVILKA and OZNAKADOK
-- give the document type (N = invoice).
IF OBJECT_ID('SKUPAJ') IS NULL
CREATE TABLE SKUPAJ (STEVILKA nvarchar(13) NOT NULL, ZAP_ST int NOT NULL, TIPAKCIJE nvarchar(1), OZNAKADOK nvarchar(1), DATUM datetime,
    SIFRABLAGA nvarchar(30), SKLAD1 nvarchar(3), KOLICINA decimal(18,4), NABCENA decimal(18,4), PRODCENA decimal(18,4),
    POPUST decimal(5,2), VREDNOST decimal(18,2), FIFOCENA decimal(18,4), PROCDAVKA decimal(5,2))
GO
IF NOT EXISTS (SELECT * FROM SKUPAJ)
INSERT INTO SKUPAJ (STEVILKA, ZAP_ST, TIPAKCIJE, OZNAKADOK, DATUM, SIFRABLAGA, SKLAD1, KOLICINA, NABCENA, PRODCENA, POPUST, VREDNOST, FIFOCENA, PROCDAVKA) VALUES
    ('2026D00000001', 1, 'D', 'D', '20260105', '            1', '  1', 100, 0.3, 0, 0, 30, 0.3, 22),
    ('2026N00000001', 1, 'P', 'N', '20260110', '            1', '  1', 30, 0.3, 0.5, 0, 15, 0.3, 22),
    ('2026D00000002', 1, 'D', 'D', '20260112', '            1', '  2', 20, 0.3, 0, 0, 6, 0.3, 22),
    ('2026D00000002', 2, 'D', 'D', '20260112', '            2', '  1', 50, 8.0, 0, 0, 400, 8.0, 22)
GO
-- The other movement tables the turnover check counts (Ostalo._Kontrola_prometa), in their plainest form.
IF OBJECT_ID('CS_SKUPAJ') IS NULL
CREATE TABLE CS_SKUPAJ (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJPRE') IS NULL
CREATE TABLE SKUPAJPRE (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJPON') IS NULL
CREATE TABLE SKUPAJPON (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJDOB') IS NULL
CREATE TABLE SKUPAJDOB (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJNARD') IS NULL
CREATE TABLE SKUPAJNARD (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJNARK') IS NULL
CREATE TABLE SKUPAJNARK (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJNAL') IS NULL
CREATE TABLE SKUPAJNAL (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJZAH') IS NULL
CREATE TABLE SKUPAJZAH (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJH') IS NULL
CREATE TABLE SKUPAJH (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
IF OBJECT_ID('SKUPAJINV') IS NULL
CREATE TABLE SKUPAJINV (STEVILKA nvarchar(13), ZAP_ST int, DATUM datetime, SIFRABLAGA nvarchar(30), KOLICINA decimal(18,4))
GO
-- The tables the turnover check of a customer counts (Ostalo._Kontrola_prometa; DOBAVNICA is in
-- 06_pregledi), in their plainest form: the customer's code in STRANKA, in GRUPPROC and CENIKKUP in KUPEC.
IF OBJECT_ID('AVANSI') IS NULL
CREATE TABLE AVANSI (STRANKA nvarchar(8))
GO
IF OBJECT_ID('NRACUN') IS NULL
CREATE TABLE NRACUN (STRANKA nvarchar(8))
GO
IF OBJECT_ID('HRACUN') IS NULL
CREATE TABLE HRACUN (STRANKA nvarchar(8))
GO
IF OBJECT_ID('IZDAJA') IS NULL
CREATE TABLE IZDAJA (STRANKA nvarchar(8))
GO
IF OBJECT_ID('IZDAJAPRO') IS NULL
CREATE TABLE IZDAJAPRO (STRANKA nvarchar(8))
GO
IF OBJECT_ID('NALOG') IS NULL
CREATE TABLE NALOG (STRANKA nvarchar(8))
GO
IF OBJECT_ID('OBRINT') IS NULL
CREATE TABLE OBRINT (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PREJEM') IS NULL
CREATE TABLE PREJEM (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PREJEMM') IS NULL
CREATE TABLE PREJEMM (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PREJEMPRO') IS NULL
CREATE TABLE PREJEMPRO (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PRENOS') IS NULL
CREATE TABLE PRENOS (STRANKA nvarchar(8))
GO
IF OBJECT_ID('ZAHTEVNICA') IS NULL
CREATE TABLE ZAHTEVNICA (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PREDRACUN') IS NULL
CREATE TABLE PREDRACUN (STRANKA nvarchar(8))
GO
IF OBJECT_ID('PONUDBA') IS NULL
CREATE TABLE PONUDBA (STRANKA nvarchar(8))
GO
IF OBJECT_ID('GRUPPROC') IS NULL
CREATE TABLE GRUPPROC (KUPEC nvarchar(8))
GO
IF OBJECT_ID('CENIKKUP') IS NULL
CREATE TABLE CENIKKUP (KUPEC nvarchar(8))
GO
-- DRZAVE: countries (envelopes, customer and item fields).
IF OBJECT_ID('DRZAVE') IS NULL
CREATE TABLE DRZAVE (SIFRA nvarchar(3) NOT NULL PRIMARY KEY, NAZIV nvarchar(60))
GO
IF NOT EXISTS (SELECT * FROM DRZAVE)
INSERT INTO DRZAVE (SIFRA, NAZIV) VALUES
    ('SI', 'Slovenija'),
    ('AT', 'Avstrija'),
    ('DE', 'Nemčija'),
    ('HR', 'Hrvaška'),
    ('IT', 'Italija')
GO
-- SIF_OVOJNIC: envelope and label sheets (Ostalo._Tiskanje_Ovojnica).
IF OBJECT_ID('SIF_OVOJNIC') IS NULL
CREATE TABLE SIF_OVOJNIC (SIFRA nvarchar(3) NOT NULL PRIMARY KEY, NAZIV nvarchar(60), JEETIKETA bit, SIRINA_ETIKETE decimal(9,1), VISINA_ETIKETE decimal(9,1),
    ZGORNJIROB_ETIKETE decimal(9,1), SPODNJIROB_ETIKETE decimal(9,1), LEVIROB_ETIKETE decimal(9,1), DESNIROB_ETIKETE decimal(9,1),
    NAVPICNIRAZ_ETIKETE decimal(9,1), VODORAVNIRAZ_ETIKETE decimal(9,1))
GO
IF NOT EXISTS (SELECT * FROM SIF_OVOJNIC)
INSERT INTO SIF_OVOJNIC (SIFRA, NAZIV, JEETIKETA, SIRINA_ETIKETE, VISINA_ETIKETE, ZGORNJIROB_ETIKETE, SPODNJIROB_ETIKETE, LEVIROB_ETIKETE, DESNIROB_ETIKETE, NAVPICNIRAZ_ETIKETE, VODORAVNIRAZ_ETIKETE) VALUES
    ('1', 'Ovojnica DL', 0, 220, 110, 0, 0, 0, 0, 0, 0),
    ('2', 'Etikete A4 70 x 37', 1, 70, 37, 5, 0, 5, 0, 0, 0)
GO
-- GRUPEB: item groups (context menu 18, the GRUPA field).
IF OBJECT_ID('GRUPEB') IS NULL
CREATE TABLE GRUPEB (SIFRA nvarchar(7) NOT NULL PRIMARY KEY, NAZIV nvarchar(60))
GO
IF NOT EXISTS (SELECT * FROM GRUPEB)
INSERT INTO GRUPEB (SIFRA, NAZIV) VALUES
    ('ORO', 'Orodje'),
    ('PIS', 'Pritrdilni material'),
    ('STO', 'Storitve')
GO
-- DOKUMENTI: document kinds; NEPRIKAZI_TIPBLAGA hides item types in the item list of a document.
IF OBJECT_ID('DOKUMENTI') IS NULL
CREATE TABLE DOKUMENTI (TABELA nvarchar(30) NOT NULL, NAZIV nvarchar(60), OZNAKASKUPAJ nvarchar(1), OBRE nvarchar(10), NEPRIKAZI_TIPBLAGA nvarchar(10))
GO
IF NOT EXISTS (SELECT * FROM DOKUMENTI)
INSERT INTO DOKUMENTI (TABELA, NAZIV, OZNAKASKUPAJ, OBRE, NEPRIKAZI_TIPBLAGA) VALUES
    ('NRACUN', 'Račun', 'N', '', ''),
    ('PREJEM', 'Prejem blaga', 'D', '', 'S')
GO
-- I_SIFRANT: the printed columns of a code list (SifrantPrintanje.vb); PROCENT of the printed ones adds to 100.
IF OBJECT_ID('I_SIFRANT') IS NULL
CREATE TABLE I_SIFRANT (SIFRANT nvarchar(30) NOT NULL, POLJE nvarchar(60) NOT NULL, IZPIS int, PROCENT int, PORAVNAVA nvarchar(1), OBLIKA nvarchar(100), I_ZAP int, ZAPST int, OPIS nvarchar(60))
GO
IF NOT EXISTS (SELECT * FROM I_SIFRANT WHERE SIFRANT = 'BLAGO')
INSERT INTO I_SIFRANT (SIFRANT, POLJE, IZPIS, PROCENT, PORAVNAVA, OBLIKA, I_ZAP, ZAPST, OPIS) VALUES
    ('BLAGO', 'SIFRABLAGA', 1, 15, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 1, 1, 'Šifra'),
    ('BLAGO', 'NAZIV', 1, 40, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 2, 3, 'Naziv'),
    ('BLAGO', 'ME', 1, 8, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 3, 5, 'EM'),
    ('BLAGO', 'GRUPA', 1, 10, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 4, 7, 'Grupa'),
    ('BLAGO', 'CENIK1', 1, 12, 'R', 'Arial;8;False;False;False;16777215;0;53,4;', 5, 23, 'Cena'),
    ('BLAGO', 'ZPROCDAVKA', 1, 15, 'R', 'Arial;8;False;False;False;16777215;0;53,4;', 6, 20, 'DDV %')
GO
IF NOT EXISTS (SELECT * FROM I_SIFRANT WHERE SIFRANT = 'STRANKE')
INSERT INTO I_SIFRANT (SIFRANT, POLJE, IZPIS, PROCENT, PORAVNAVA, OBLIKA, I_ZAP, ZAPST, OPIS) VALUES
    ('STRANKE', 'SIFRA', 1, 10, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 1, 1, 'Šifra'),
    ('STRANKE', 'NAZIV1', 1, 35, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 2, 3, 'Naziv'),
    ('STRANKE', 'NASLOV', 1, 25, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 3, 5, 'Naslov'),
    ('STRANKE', 'POSTA', 1, 8, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 4, 6, 'Pošta'),
    ('STRANKE', 'KRAJ', 1, 22, 'L', 'Arial;8;False;False;False;16777215;0;53,4;', 5, 7, 'Kraj')
GO
-- _spDTVrniRecords: runs the SELECT it is given and returns its rows (INSERTTabele._MojINSERT reads a
-- table's columns through it, Ostalo.TDEFifo.vb its rows).
IF OBJECT_ID('_spDTVrniRecords') IS NOT NULL DROP PROCEDURE _spDTVrniRecords
GO
CREATE PROCEDURE _spDTVrniRecords
    @sSQL varchar(4000)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sStavek nvarchar(4000)
    SET @sStavek = @sSQL
    EXEC sp_executesql @sStavek
END
GO
-- _spDTVrniSifrantRecords: the description of a code typed into a field (mDic._NapolniHitext): the
-- caller passes the code list, the column, the code and the finished SELECT, which is run.
IF OBJECT_ID('_spDTVrniSifrantRecords') IS NOT NULL DROP PROCEDURE _spDTVrniSifrantRecords
GO
CREATE PROCEDURE _spDTVrniSifrantRecords
    @sSifrant varchar(30),
    @sPolja varchar(30),
    @sKeyVred varchar(30),
    @sSQL varchar(4000)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sStavek nvarchar(4000)
    SET @sStavek = @sSQL
    EXEC sp_executesql @sStavek
END
GO
-- _spDTVrniBlagNaz: the extra descriptions of an item for the detail list of the item list
-- (SifrantF3Parcialno._NaloziListView); an empty type gives all of them.
IF OBJECT_ID('_spDTVrniBlagNaz') IS NOT NULL DROP PROCEDURE _spDTVrniBlagNaz
GO
CREATE PROCEDURE _spDTVrniBlagNaz
    @_sSifraBlaga nvarchar(30),
    @_sTip nvarchar(3)
AS
BEGIN
    SET NOCOUNT ON
    SELECT TIP, NAZIV, MERSKAENOT, NASLOVNAZ, VARIANTAS
    FROM BLAGNAZ
    WHERE SIFRABLAGA = @_sSifraBlaga AND (@_sTip = '' OR TIP = @_sTip)
    ORDER BY TIP
END
GO
-- _spDTVrniKarticoRS: the card of one item (Ostalo._Kartice_Grid), the columns of _VrniSQLKartic's SQL
-- Server text: receipts and issues by warehouse and the running balance after each line, in the
-- order date, document, line.
IF OBJECT_ID('_spDTVrniKarticoRS') IS NOT NULL DROP PROCEDURE _spDTVrniKarticoRS
GO
CREATE PROCEDURE _spDTVrniKarticoRS
    @_sWhere varchar(4000),
    @_sSifraBlaga varchar(40),
    @_sStaraBaza varchar(4000),
    @_bMat bit,
    @_bVse bit
AS
BEGIN
    SET NOCOUNT ON
    SELECT '' AS POSLOV, a.DATUM, RIGHT(a.STEVILKA, 8) AS STEVILKA1, a.OZNAKADOK AS DOKUMENT, '' AS STRANKAS, '' AS NAZIVS,
        b.SIFRABLAGA AS SIFRABLAGA1,
        (CASE WHEN a.TIPAKCIJE <> 'P' THEN a.SKLAD1 ELSE '' END) AS VSKLAD1,
        (CASE WHEN a.TIPAKCIJE = 'P' THEN a.SKLAD1 ELSE '' END) AS IZSKLAD1,
        (CASE WHEN a.TIPAKCIJE = 'D' THEN a.KOLICINA ELSE 0 END) AS PREJEM,
        (CASE WHEN a.TIPAKCIJE = 'P' THEN a.KOLICINA ELSE 0 END) AS IZDAJA,
        b.NAZIV AS NAZIVB, a.NABCENA, a.PRODCENA, a.POPUST, 0 AS RABAT1, 0 AS RABAT2,
        (SELECT SUM(d.KOLICINA * (CASE WHEN d.TIPAKCIJE = 'D' THEN 1 ELSE -1 END)) FROM SKUPAJ d
          WHERE d.SIFRABLAGA = a.SIFRABLAGA AND (d.DATUM < a.DATUM OR (d.DATUM = a.DATUM AND (d.STEVILKA < a.STEVILKA
            OR (d.STEVILKA = a.STEVILKA AND d.ZAP_ST <= a.ZAP_ST))))) AS SALDO,
        (CASE WHEN a.TIPAKCIJE = 'P' THEN (CASE WHEN a.OZNAKADOK = 'N' THEN 'RACUN' ELSE 'IZDAJA' END)
            ELSE (CASE WHEN a.TIPAKCIJE = 'D' THEN 'PREJEM' ELSE 'PREMIK' END) END) AS TIPAKCIJE1
    FROM SKUPAJ a INNER JOIN BLAGO b ON b.SIFRABLAGA = a.SIFRABLAGA
    WHERE a.SIFRABLAGA = @_sSifraBlaga
    ORDER BY a.DATUM, a.STEVILKA, a.ZAP_ST
END
GO
-- _spDTVrniKarticoPoPoslov: the card by branch; with no branches kept apart it is the card above.
IF OBJECT_ID('_spDTVrniKarticoPoPoslov') IS NOT NULL DROP PROCEDURE _spDTVrniKarticoPoPoslov
GO
CREATE PROCEDURE _spDTVrniKarticoPoPoslov
    @_sWhere varchar(4000),
    @_sSifraBlaga varchar(40),
    @_sStaraBaza varchar(4000),
    @_bMat bit,
    @_bVse bit
AS
BEGIN
    SET NOCOUNT ON
    EXEC _spDTVrniKarticoRS @_sWhere, @_sSifraBlaga, @_sStaraBaza, @_bMat, @_bVse
END
GO
-- _spShraniBinaryFiles: stores a file attached to an item, customer or document
-- (ExportFileSQL_KNJ._SaveDocumentToSQLServer).
IF OBJECT_ID('_spShraniBinaryFiles') IS NOT NULL DROP PROCEDURE _spShraniBinaryFiles
GO
CREATE PROCEDURE _spShraniBinaryFiles
    @FILE_NAME varchar(100),
    @FILE_EXT varchar(5),
    @FILE_PATH varchar(200),
    @FILE_DATA varbinary(max),
    @FILE_LENGTH bigint,
    @sStranka nvarchar(8),
    @sSifraBlaga nvarchar(40),
    @sStevilka nvarchar(13),
    @SOPOMBA nvarchar(256),
    @SProjekt nvarchar(256)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO DATOTEKE_BINARY ([FILE], [PATH], EXT, [SIZE], [BINARY], CREATED, STRANKA, SIFRABLAGA, STEVILKA, OPOMBA, PROJEKT)
    VALUES (@FILE_NAME, @FILE_PATH, @FILE_EXT, @FILE_LENGTH, @FILE_DATA, GETDATE(), @sStranka, @sSifraBlaga, @sStevilka, @SOPOMBA, @SProjekt)
END
GO
