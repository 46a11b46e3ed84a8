-- Print-layout database ("I"): the layouts of the dictionary reports, as
-- HiBrowseIzpisPoDICu reads them (_Inicializacija, _IzpisiPoDicu, _Vrniobliko, _VrniNiz).
-- statusi: the text styles a column format names: IMEFONTA, VELIKOST (points), BARVA (RED or GREEN,
--   else black), OBLIKAT (letters B bold, I italic, U underline).
-- tab<report>: the sections. VRSTA is the kind the report prints them for: HEADER1 (first page),
--   HEADERN (top of every further page), VRSTICA (each row), KONEC (after the last row), FOOTER (foot of
--   every page); ZAP_TAB their order within the kind; IME names their lines; ST_STOLPCEV the number of
--   columns; Sto1..StoN the format of each column: "status;alignment (L, R, C);width in % of the
--   printable width;number format;option (0->'' blanks a zero);colour;type;text width"; OKVIR a rule
--   ABOVE, BELOW or on both sides (HSIDES), /D double; SIRINA the rule's width in %, PORAVNAVA its
--   alignment; VISINA the height of a picture cell; TAB_POGOJ CSV_/TXT_ export marks.
-- <report>: the lines of each section (IME, VRSTICA in order); Sto1..StoN the content of each column:
--   text (translated), !FIELD (the report row), #FIELD# (the header row: PTH_ITERACIJA), !PAR1 (the page
--   number), </HiText;n (the n-th condition field); L_D_S B drops a line whose cells are all blank.
IF OBJECT_ID('statusi') IS NULL
CREATE TABLE statusi (STATUS varchar(20) NOT NULL, IMEFONTA varchar(60), VELIKOST int, BARVA varchar(20), OBLIKAT varchar(10))
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'N')
INSERT INTO statusi (STATUS, IMEFONTA, VELIKOST, BARVA, OBLIKAT) VALUES ('N', 'Arial', 8, '', '')
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'B')
INSERT INTO statusi (STATUS, IMEFONTA, VELIKOST, BARVA, OBLIKAT) VALUES ('B', 'Arial', 8, '', 'B')
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'M')
INSERT INTO statusi (STATUS, IMEFONTA, VELIKOST, BARVA, OBLIKAT) VALUES ('M', 'Arial', 7, '', 'I')
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'NASLOV')
INSERT INTO statusi (STATUS, IMEFONTA, VELIKOST, BARVA, OBLIKAT) VALUES ('NASLOV', 'Arial', 14, '', 'B')
GO
-- P_SIFRBLAG: title, the conditions, column headers (repeated on every page), one line per item,
-- the totals and a footer with the page number.
IF OBJECT_ID('tabP_SIFRBLAG') IS NULL
CREATE TABLE tabP_SIFRBLAG (VRSTA varchar(30) NOT NULL, ZAP_TAB int NOT NULL, IME varchar(50) NOT NULL, ST_STOLPCEV int NOT NULL,
    OKVIR varchar(10), SIRINA int, PORAVNAVA varchar(1), VISINA decimal(9,2), TAB_POGOJ varchar(30), Sto1 nvarchar(254), Sto2 nvarchar(254), Sto3 nvarchar(254), Sto4 nvarchar(254), Sto5 nvarchar(254), Sto6 nvarchar(254), Sto7 nvarchar(254), Sto8 nvarchar(254), Sto9 nvarchar(254), Sto10 nvarchar(254), Sto11 nvarchar(254), Sto12 nvarchar(254))
GO
IF NOT EXISTS (SELECT * FROM tabP_SIFRBLAG)
INSERT INTO tabP_SIFRBLAG (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, OKVIR, SIRINA, PORAVNAVA, VISINA, TAB_POGOJ, Sto1, Sto2, Sto3, Sto4, Sto5, Sto6, Sto7) VALUES
    ('HEADER1', 1, 'GLAVA', 2, '', 100, 'L', 0, '', 'B;L;60', 'N;R;40', NULL, NULL, NULL, NULL, NULL),
    ('HEADER1', 2, 'NASLOV', 1, '', 100, 'L', 0, '', 'NASLOV;C;100', NULL, NULL, NULL, NULL, NULL, NULL),
    ('HEADER1', 3, 'POGOJI', 4, '', 100, 'L', 0, '', 'N;L;15', 'B;L;35', 'N;L;20', 'B;L;30', NULL, NULL, NULL),
    ('HEADER1', 4, 'STOLPCI', 7, 'HSIDES', 100, 'L', 0, '', 'B;L;14', 'B;L;36', 'B;L;7', 'B;L;8', 'B;R;11', 'B;R;11', 'B;R;13'),
    ('HEADERN', 1, 'GLAVA', 2, '', 100, 'L', 0, '', 'B;L;60', 'N;R;40', NULL, NULL, NULL, NULL, NULL),
    ('HEADERN', 2, 'STOLPCI', 7, 'HSIDES', 100, 'L', 0, '', 'B;L;14', 'B;L;36', 'B;L;7', 'B;L;8', 'B;R;11', 'B;R;11', 'B;R;13'),
    ('VRSTICA', 1, 'VRSTICA', 7, '', 100, 'L', 0, '', 'N;L;14', 'N;L;36', 'N;L;7', 'N;L;8', 'N;R;11;#,##0.00', 'N;R;11;#,##0.00', 'N;R;13;#,##0.00'),
    ('KONEC', 1, 'SKUPAJ', 7, 'ABOVE', 100, 'L', 0, '', 'B;L;14', 'B;L;36;#,##0', 'B;L;7', 'B;L;8', 'B;R;11', 'B;R;11;#,##0.00', 'B;R;13;#,##0.00'),
    ('FOOTER', 1, 'NOGA', 3, 'ABOVE', 100, 'L', 0, '', 'M;L;60', 'M;R;30', 'M;R;10', NULL, NULL, NULL, NULL)
GO
IF OBJECT_ID('P_SIFRBLAG') IS NULL
CREATE TABLE P_SIFRBLAG (IME varchar(50) NOT NULL, VRSTICA int NOT NULL, L_D_S varchar(1), Sto1 nvarchar(254), Sto2 nvarchar(254), Sto3 nvarchar(254), Sto4 nvarchar(254), Sto5 nvarchar(254), Sto6 nvarchar(254), Sto7 nvarchar(254), Sto8 nvarchar(254), Sto9 nvarchar(254), Sto10 nvarchar(254), Sto11 nvarchar(254), Sto12 nvarchar(254))
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG)
INSERT INTO P_SIFRBLAG (IME, VRSTICA, L_D_S, Sto1, Sto2, Sto3, Sto4, Sto5, Sto6, Sto7) VALUES
    ('GLAVA', 1, '', '#PODJETJE#', '#KRAJ#', NULL, NULL, NULL, NULL, NULL),
    ('NASLOV', 1, '', 'PREGLED BLAGA', NULL, NULL, NULL, NULL, NULL, NULL),
    ('POGOJI', 1, '', 'Grupa:', '</HiText;0', 'Naziv vsebuje:', '</HiText;1', NULL, NULL, NULL),
    ('STOLPCI', 1, '', 'Šifra', 'Naziv', 'EM', 'Grupa', 'Cena', 'Zaloga', 'Vrednost'),
    ('VRSTICA', 1, '', '!SIFRA', '!NAZIV', '!ME', '!GRUPA', '!CENIK1', '!ZALOGA', '!VREDNOST'),
    ('SKUPAJ', 1, '', 'Število artiklov:', '#STEVILO#', '', '', 'Skupaj:', '#ZALOGA#', '#VREDNOST#'),
    ('NOGA', 1, '', 'Pregled blaga', 'Stran:', '!PAR1', NULL, NULL, NULL, NULL)
GO
-- P_SUPERRABAT: the same frame for the super rebates: one line per rebate, totals of sales and rebates.
IF OBJECT_ID('tabP_SUPERRABAT') IS NULL
CREATE TABLE tabP_SUPERRABAT (VRSTA varchar(30) NOT NULL, ZAP_TAB int NOT NULL, IME varchar(50) NOT NULL, ST_STOLPCEV int NOT NULL,
    OKVIR varchar(10), SIRINA int, PORAVNAVA varchar(1), VISINA decimal(9,2), TAB_POGOJ varchar(30), Sto1 nvarchar(254), Sto2 nvarchar(254), Sto3 nvarchar(254), Sto4 nvarchar(254), Sto5 nvarchar(254), Sto6 nvarchar(254), Sto7 nvarchar(254), Sto8 nvarchar(254), Sto9 nvarchar(254), Sto10 nvarchar(254), Sto11 nvarchar(254), Sto12 nvarchar(254))
GO
IF NOT EXISTS (SELECT * FROM tabP_SUPERRABAT)
INSERT INTO tabP_SUPERRABAT (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, OKVIR, SIRINA, PORAVNAVA, VISINA, TAB_POGOJ, Sto1, Sto2, Sto3, Sto4, Sto5, Sto6, Sto7, Sto8, Sto9) VALUES
    ('HEADER1', 1, 'GLAVA', 2, '', 100, 'L', 0, '', 'B;L;60', 'N;R;40', NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    ('HEADER1', 2, 'NASLOV', 1, '', 100, 'L', 0, '', 'NASLOV;C;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    ('HEADER1', 3, 'POGOJI', 4, '', 100, 'L', 0, '', 'N;L;15', 'B;L;35', 'N;L;20', 'B;L;30', NULL, NULL, NULL, NULL, NULL),
    ('HEADER1', 4, 'STOLPCI', 9, 'HSIDES', 100, 'L', 0, '', 'B;L;6', 'B;L;8', 'B;L;26', 'B;L;10', 'B;L;10', 'B;R;11', 'B;R;6', 'B;R;12', 'B;R;11'),
    ('HEADERN', 1, 'GLAVA', 2, '', 100, 'L', 0, '', 'B;L;60', 'N;R;40', NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    ('HEADERN', 2, 'STOLPCI', 9, 'HSIDES', 100, 'L', 0, '', 'B;L;6', 'B;L;8', 'B;L;26', 'B;L;10', 'B;L;10', 'B;R;11', 'B;R;6', 'B;R;12', 'B;R;11'),
    ('VRSTICA', 1, 'VRSTICA', 9, '', 100, 'L', 0, '', 'N;L;6', 'N;L;8', 'N;L;26', 'N;L;10', 'N;L;10', 'N;R;11;#,##0.00', 'N;R;6;#,##0.00', 'N;R;12;#,##0.00', 'N;R;11;#,##0.00'),
    ('KONEC', 1, 'SKUPAJ', 9, 'ABOVE', 100, 'L', 0, '', 'B;L;6', 'B;L;8', 'B;L;26', 'B;L;10', 'B;L;10', 'B;R;11', 'B;R;6', 'B;R;12;#,##0.00', 'B;R;11;#,##0.00'),
    ('FOOTER', 1, 'NOGA', 3, 'ABOVE', 100, 'L', 0, '', 'M;L;60', 'M;R;30', 'M;R;10', NULL, NULL, NULL, NULL, NULL, NULL)
GO
IF OBJECT_ID('P_SUPERRABAT') IS NULL
CREATE TABLE P_SUPERRABAT (IME varchar(50) NOT NULL, VRSTICA int NOT NULL, L_D_S varchar(1), Sto1 nvarchar(254), Sto2 nvarchar(254), Sto3 nvarchar(254), Sto4 nvarchar(254), Sto5 nvarchar(254), Sto6 nvarchar(254), Sto7 nvarchar(254), Sto8 nvarchar(254), Sto9 nvarchar(254), Sto10 nvarchar(254), Sto11 nvarchar(254), Sto12 nvarchar(254))
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT)
INSERT INTO P_SUPERRABAT (IME, VRSTICA, L_D_S, Sto1, Sto2, Sto3, Sto4, Sto5, Sto6, Sto7, Sto8, Sto9) VALUES
    ('GLAVA', 1, '', '#PODJETJE#', '#KRAJ#', NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    ('NASLOV', 1, '', 'OBRAČUN SUPER RABATOV', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    ('POGOJI', 1, '', 'Stranka:', '</HiText;0', 'Velja na dan:', '</HiText;2', NULL, NULL, NULL, NULL, NULL),
    ('STOLPCI', 1, '', 'Šifra', 'Stranka', 'Naziv', 'Od', 'Do', 'Prag', '%', 'Promet', 'Rabat'),
    ('VRSTICA', 1, '', '!SIFRA', '!STRANKA', '!NAZIV1', '!DATUMOD', '!DATUMDO', '!PRAG', '!PROCENT', '!PROMET', '!RABAT'),
    ('SKUPAJ', 1, '', '', '', 'Skupaj:', '', '', '', '', '#PROMET#', '#RABAT#'),
    ('NOGA', 1, '', 'Obračun super rabatov', 'Stran:', '!PAR1', NULL, NULL, NULL, NULL, NULL, NULL)
GO
