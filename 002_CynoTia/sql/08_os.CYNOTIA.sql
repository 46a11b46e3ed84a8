-- Company database ("P"): fixed assets. The asset module builds its own database:
-- _KreirajBazoOS creates the tables it misses (OBROS, KONTO<yy>, GRUPEOS, NASTNAZIVA, ...),
-- _NadgradnjaBazeOS adds the later columns and OBRACUNOS, and Reindexiraj creates the function
-- _ObrAmortODDOMesec, the procedures _spObracunAM/_spObracunAMzaSifro and the indexes. Run
-- KREIRAJBAZOOS and then NADGRADNJABAZEOS once before OS_OBRACUNAM. Seeded here is only what holds
-- rows: the depreciation groups, three assets with their history and the label layout, in tables
-- made exactly as the program's DDL leaves them (column order included: _OS_ZakljuciLeto inserts
-- into ZGODOVINAOS by position), so the program's own existence checks find and keep them.
-- PROGINF: Verzija is decimal(8,2) in the program's DDL and _NadgradnjaBazeOS compares it with its
-- version steps as a number; 2.10 is its newest step, so the upgrade adds only what is missing.
IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'VERZIJA' AND DATA_TYPE <> 'decimal')
ALTER TABLE PROGINF DROP COLUMN VERZIJA
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'VERZIJA')
ALTER TABLE PROGINF ADD VERZIJA decimal(8,2) NULL
GO
UPDATE PROGINF SET VERZIJA = 2.10 WHERE VERZIJA IS NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'NAZIV2')
ALTER TABLE PROGINF ADD NAZIV2 nvarchar(55) NULL
GO
-- VALUTA lives in the shared database KNJSKUPNA, and a company database reaches it through a
-- synonym of that name: _KreirajBazoOS makes the synonym and stops at a real
-- table called VALUTA, and uvozOSfrm makes the same synonym for a new company. Made here before
-- 09_ostalo.CYNOTIA.sql, which fills VALUTA through the synonym.
IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'KNJSKUPNA') CREATE DATABASE KNJSKUPNA
GO
IF OBJECT_ID('KNJSKUPNA.dbo.VALUTA') IS NULL
CREATE TABLE KNJSKUPNA.dbo.VALUTA (IMEVAL nvarchar(3) NULL, OPIS nvarchar(50) NULL, ENOTA decimal(18,9) NULL)
GO
IF OBJECT_ID('VALUTA') IS NULL CREATE SYNONYM dbo.VALUTA FOR KNJSKUPNA.dbo.VALUTA
GO
-- Depreciation groups: 20 % a year.
IF OBJECT_ID('AMSKUPINE') IS NULL
CREATE TABLE AMSKUPINE (SIFRAAM nvarchar(8) NULL, OPISAM nvarchar(40) NULL, STOPNJA decimal(18,9) NULL, KONTOB nvarchar(8) NULL,
    KONTOD nvarchar(8) NULL)
GO
IF NOT EXISTS (SELECT * FROM AMSKUPINE)
INSERT INTO AMSKUPINE (SIFRAAM, OPISAM, STOPNJA, KONTOB, KONTOD) VALUES ('02', 'Oprema 20 %', 20, '0400', '0500')
GO
-- The asset register: the columns of _KreirajBazoOS, then those _NadgradnjaBazeOS adds.
IF OBJECT_ID('REGISTEROS') IS NULL
CREATE TABLE REGISTEROS (SIFRAOS nvarchar(20) NULL, NAZIVOS1 nvarchar(40) NULL, NAZIVOS2 nvarchar(40) NULL, DATPRIDOB datetime NULL,
    DATAKTIV datetime NULL, PROIZVAJALEC nvarchar(40) NULL, STRANKA nvarchar(8) NULL, RACUN nvarchar(20) NULL, GRUPAOS nvarchar(8) NULL,
    STRMES nvarchar(8) NULL, NAHAJALISCE nvarchar(8) NULL, KONTO nvarchar(8) NULL, AMSKUPINA nvarchar(8) NULL,
    NABVREDNOST decimal(18,9) NULL, PROCPREOSTVRED decimal(18,9) NULL, AKTIVNO bit NULL, SIFPOVEZAVA nvarchar(12) NULL,
    OSNOVNASIFRAOS nvarchar(20) NULL, LETOIZDELAVE int NULL, SERIJSKAST nvarchar(30) NULL, SKLICDK nvarchar(17) NULL,
    KREDITODAJ nvarchar(8) NULL, NAZIVKREDITODAJ nvarchar(40) NULL, STPOGKREDITA nvarchar(30) NULL, PROCZMANJSAJAM decimal(18,9) NULL,
    OSTVREDOS decimal(18,9) NULL DEFAULT 0, KOLICINA decimal(18,9) NULL, DROBNIINVENTAR bit NULL, OPOMBA nvarchar(1000) NULL)
GO
-- 1: 12000 at 20 % from January: 200 a month, 2400 in 2026. 2: activated in March 2026: April to
-- December, 1800. 3: residual value 1000, 9000 written off by 2026: 200 a month until 11000 is
-- reached in October, 2000 in 2026.
IF NOT EXISTS (SELECT * FROM REGISTEROS)
INSERT INTO REGISTEROS (SIFRAOS, NAZIVOS1, NAZIVOS2, DATPRIDOB, DATAKTIV, PROIZVAJALEC, STRANKA, RACUN, GRUPAOS, STRMES,
    NAHAJALISCE, KONTO, AMSKUPINA, NABVREDNOST, PROCPREOSTVRED, AKTIVNO, SIFPOVEZAVA, OSNOVNASIFRAOS, LETOIZDELAVE, SERIJSKAST,
    SKLICDK, KREDITODAJ, NAZIVKREDITODAJ, STPOGKREDITA, PROCZMANJSAJAM, OSTVREDOS, KOLICINA, DROBNIINVENTAR, OPOMBA) VALUES
    ('1', 'Strežnik', 'Pisarna', '20251215', '20251215', 'Elektronika d.o.o.', '', 'R-2025-118', '01', '100', '01', '0400', '02',
        12000, 0, 1, '', '', 2025, 'SN-48213', '', '', '', '', 0, 0, 1, 0, ''),
    ('2', 'Stroj za pakiranje', 'Skladišče', '20260305', '20260310', 'Strojegradnja d.d.', '', 'R-2026-031', '01', '100', '01', '0400', '02',
        12000, 0, 1, '', '', 2026, 'SP-1107', '', '', '', '', 0, 0, 1, 0, ''),
    ('3', 'Dostavno vozilo', 'Prevozi', '20220310', '20220315', 'Avto d.o.o.', '', 'R-2022-007', '01', '100', '01', '0400', '02',
        12000, 0, 1, '', '', 2021, 'VIN-22715', '', '', '', '', 0, 1000, 1, 0, '')
GO
-- The history: 'Z' opening rows of 2026 (on 1 January, or on the acquisition date for an asset bought
-- in the year). The columns of _KreirajBazoOS, then those _NadgradnjaBazeOS adds, in its order.
IF OBJECT_ID('ZGODOVINAOS') IS NULL
CREATE TABLE ZGODOVINAOS (SIFRAOS nvarchar(20) NULL, DATSPREMEMBE datetime NULL, OPIS nvarchar(30) NULL, TIP nvarchar(1) NULL,
    NABAVNA decimal(18,9) NULL, POPNABAVNA decimal(18,9) NULL, UPORABNIK nvarchar(7) NULL, STRMES nvarchar(8) NULL,
    NABAVNAOSLAB decimal(18,9) NULL, POPNABAVNAOSLAB decimal(18,9) NULL, NABAVNAOKREP decimal(18,9) NULL,
    POPNABAVNAOKREP decimal(18,9) NULL, PROCENTPREVRED decimal(18,9) NULL, OBDKONECAM int NULL, LETOKONECAM int NULL,
    STOPNJA decimal(18,9) NULL, KONTO nvarchar(8) NULL, AMSKUPINA nvarchar(8) NULL, NAHAJALISCE nvarchar(8) NULL,
    GRUPAOS nvarchar(8) NULL, KOLICINA decimal(18,9) NULL, IZVAJALEC nvarchar(8) NOT NULL DEFAULT '',
    NADGRADNJA decimal(18,9) NOT NULL DEFAULT 0, RACUNNADGRADNJA nvarchar(20) NOT NULL DEFAULT '')
GO
IF NOT EXISTS (SELECT * FROM ZGODOVINAOS)
INSERT INTO ZGODOVINAOS (SIFRAOS, DATSPREMEMBE, OPIS, TIP, NABAVNA, POPNABAVNA, UPORABNIK, STRMES, NABAVNAOSLAB, POPNABAVNAOSLAB,
    NABAVNAOKREP, POPNABAVNAOKREP, PROCENTPREVRED, OBDKONECAM, LETOKONECAM, STOPNJA, KONTO, AMSKUPINA, NAHAJALISCE, GRUPAOS,
    KOLICINA, IZVAJALEC, NADGRADNJA, RACUNNADGRADNJA) VALUES
    ('1', '20260101', 'Začetna vrednost', 'Z', 12000, 0, '001', '100', 0, 0, 0, 0, 0, 0, 0, 20, '0400', '02', '01', '01', 1, '', 0, ''),
    ('2', '20260305', 'Začetno stanje', 'Z', 12000, 0, '001', '100', 0, 0, 0, 0, 0, 0, 0, 20, '0400', '02', '01', '01', 1, '', 0, ''),
    ('3', '20260101', 'Začetna vrednost', 'Z', 12000, 9000, '001', '100', 0, 0, 0, 0, 0, 0, 0, 20, '0400', '02', '01', '01', 1, '', 0, '')
GO
-- Label layout NalepkaOS (MFunkcijeOS._IzpisNalepk, _IzpisEtiket), as _NadgradnjaBazeOS creates the
-- tables: sizes in mm, A4 sheets of 3 x 8 labels of 70 x 37; no printer name = the default printer
-- (cups-pdf). VIRPODATKOV is replaced by the rows chosen in the label dialog.
IF OBJECT_ID('OBLIKEETIKET') IS NULL
CREATE TABLE OBLIKEETIKET (OPISETIKETE nvarchar(25) NULL, SIRINALISTA int NULL, VISINALISTA int NULL, SIRINAETIKETE float NULL,
    VISINAETIKETE float NULL, ZGORNJIROB float NULL, SPODNJIROB float NULL, DESNIROB float NULL, LEVIROB float NULL,
    NAVPICNIRAZMAK int NULL, VODORAVNIRAZMAK int NULL, VIRPODATKOV nvarchar(500) NULL, IMETISKALNIKA nvarchar(50) NULL,
    VIRPAPIRJA nvarchar(50) NULL, OPISRADIOBUTTON nvarchar(80) NULL, ZAPSTETIKETE nvarchar(80) NULL)
GO
IF NOT EXISTS (SELECT * FROM OBLIKEETIKET WHERE OPISETIKETE = 'NalepkaOS')
INSERT INTO OBLIKEETIKET (OPISETIKETE, SIRINALISTA, VISINALISTA, SIRINAETIKETE, VISINAETIKETE, ZGORNJIROB, SPODNJIROB, DESNIROB,
    LEVIROB, NAVPICNIRAZMAK, VODORAVNIRAZMAK, VIRPODATKOV, IMETISKALNIKA, VIRPAPIRJA, OPISRADIOBUTTON, ZAPSTETIKETE) VALUES
    ('NalepkaOS', 210, 297, 70, 37, 0, 0, 0, 0, 0, 0, 'SELECT * FROM REGISTEROS', '', '', '', '')
GO
-- The label's fields (mm from its corner): TEKST prints vsebina, EAN a bar code of the field, other
-- tips the field's value; Font "name;size;style".
IF OBJECT_ID('ETIKETE') IS NULL
CREATE TABLE ETIKETE (OPISETIKETE nvarchar(25) NULL, VRH int NULL, LEVO int NULL, VISINA int NULL, SIRINA int NULL, TIP nvarchar(20) NULL,
    VSEBINA nvarchar(100) NULL, FONT nvarchar(50) NULL)
GO
IF NOT EXISTS (SELECT * FROM ETIKETE WHERE OPISETIKETE = 'NalepkaOS')
INSERT INTO ETIKETE (OPISETIKETE, VRH, LEVO, VISINA, SIRINA, TIP, VSEBINA, FONT) VALUES
    ('NalepkaOS', 3, 4, 4, 62, 'TEKST', 'Osnovno sredstvo', 'Arial;7;'),
    ('NalepkaOS', 7, 4, 5, 62, 'POLJE', 'SIFRAOS', 'Arial;10;B'),
    ('NalepkaOS', 13, 4, 5, 62, 'POLJE', 'NAZIVOS1', 'Arial;9;'),
    ('NalepkaOS', 19, 4, 14, 50, 'EAN', 'SIFRAOS', '')
GO
