-- Print layouts ("I", HiBrowseIzpisPoDICu) of the bookkeeping reports. statusi: a cell format's
-- first field names its font (IMEFONTA, BARVA, VELIKOST, OBLIKAT B/I/U). tab<report>: the sections
-- (VRSTA HEADER1 on the first page, HEADERN on the next ones, VRSTICA per row, KONEC after the
-- last), ST_STOLPCEV columns with the format "status;alignment;width %;number format" in STO1..n,
-- OKVIR ABOVE draws a rule above. <report>: the section's lines by IME: text, #FIELD# of the
-- header row (PROGINF), !FIELD of the report row, </HiText;n the n-th field of the conditions form.
IF OBJECT_ID('statusi') IS NULL
CREATE TABLE statusi (STATUS varchar(10) NOT NULL, IMEFONTA varchar(50), BARVA varchar(20), VELIKOST float, OBLIKAT varchar(10))
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'KN')
INSERT INTO statusi (STATUS, IMEFONTA, BARVA, VELIKOST, OBLIKAT) VALUES ('KN', 'Arial', 'Black', 9, '')
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'KB')
INSERT INTO statusi (STATUS, IMEFONTA, BARVA, VELIKOST, OBLIKAT) VALUES ('KB', 'Arial', 'Black', 9, 'B')
GO
IF NOT EXISTS (SELECT * FROM statusi WHERE STATUS = 'KT')
INSERT INTO statusi (STATUS, IMEFONTA, BARVA, VELIKOST, OBLIKAT) VALUES ('KT', 'Arial', 'Black', 12, 'B')
GO
-- Book of received invoices (rows of ODBDDVTXT<user>).
IF OBJECT_ID('tabP_ODBDDVTXT') IS NULL
CREATE TABLE tabP_ODBDDVTXT (VRSTA varchar(20) NOT NULL, ZAP_TAB int, IME varchar(30), ST_STOLPCEV int, STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100), OKVIR varchar(10),
    SIRINA float, PORAVNAVA varchar(1), TAB_POGOJ varchar(30), VISINA float)
GO
IF NOT EXISTS (SELECT * FROM tabP_ODBDDVTXT)
INSERT INTO tabP_ODBDDVTXT (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8, OKVIR, SIRINA, PORAVNAVA, TAB_POGOJ, VISINA) VALUES
    ('HEADER1', 1, 'ODB_NASLOV', 2, 'KT;L;60', 'KN;R;40', NULL, NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 2, 'ODB_GLAVA', 8, 'KB;L;6', 'KB;L;11', 'KB;L;12', 'KB;L;19', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'ABOVE', 100, 'L', '', 5),
    ('HEADERN', 1, 'ODB_GLAVA', 8, 'KB;L;6', 'KB;L;11', 'KB;L;12', 'KB;L;19', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'ABOVE', 100, 'L', '', 5),
    ('VRSTICA', 1, 'ODB_VRSTICA', 8, 'KN;L;6', 'KN;L;11', 'KN;L;12', 'KN;L;19', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', '', 100, 'L', '', 5),
    ('KONEC', 1, 'ODB_KONEC', 1, 'KN;L;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5)
GO
IF OBJECT_ID('P_ODBDDVTXT') IS NULL
CREATE TABLE P_ODBDDVTXT (IME varchar(30) NOT NULL, VRSTICA int, L_D_S varchar(1), STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT)
INSERT INTO P_ODBDDVTXT (IME, VRSTICA, L_D_S, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8) VALUES
    ('ODB_NASLOV', 1, '', 'Knjiga prejetih računov', '#NAZIV1#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('ODB_GLAVA', 1, '', 'Obd.', 'Datum', 'Račun', 'Opis', 'Z DDV', 'Osnova 22 %', 'Odbitni DDV', 'Neodbitni'),
    ('ODB_VRSTICA', 1, '', '!DavcnoObd', '!Dur', '!Sklic', '!Opis', '!ZDDV', '!OsnV', '!DDV', '!Neodbit')
GO
-- Book of issued invoices (rows of OBRDDVTXT<user>).
IF OBJECT_ID('tabP_OBRDDVTXT') IS NULL
CREATE TABLE tabP_OBRDDVTXT (VRSTA varchar(20) NOT NULL, ZAP_TAB int, IME varchar(30), ST_STOLPCEV int, STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100), OKVIR varchar(10),
    SIRINA float, PORAVNAVA varchar(1), TAB_POGOJ varchar(30), VISINA float)
GO
IF NOT EXISTS (SELECT * FROM tabP_OBRDDVTXT)
INSERT INTO tabP_OBRDDVTXT (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8, OKVIR, SIRINA, PORAVNAVA, TAB_POGOJ, VISINA) VALUES
    ('HEADER1', 1, 'OBR_NASLOV', 2, 'KT;L;60', 'KN;R;40', NULL, NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 2, 'OBR_GLAVA', 8, 'KB;L;6', 'KB;L;11', 'KB;L;12', 'KB;L;19', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'ABOVE', 100, 'L', '', 5),
    ('HEADERN', 1, 'OBR_GLAVA', 8, 'KB;L;6', 'KB;L;11', 'KB;L;12', 'KB;L;19', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'KB;R;13', 'ABOVE', 100, 'L', '', 5),
    ('VRSTICA', 1, 'OBR_VRSTICA', 8, 'KN;L;6', 'KN;L;11', 'KN;L;12', 'KN;L;19', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', 'KN;R;13;#,##0.00', '', 100, 'L', '', 5),
    ('KONEC', 1, 'OBR_KONEC', 1, 'KN;L;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5)
GO
IF OBJECT_ID('P_OBRDDVTXT') IS NULL
CREATE TABLE P_OBRDDVTXT (IME varchar(30) NOT NULL, VRSTICA int, L_D_S varchar(1), STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT)
INSERT INTO P_OBRDDVTXT (IME, VRSTICA, L_D_S, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8) VALUES
    ('OBR_NASLOV', 1, '', 'Knjiga izdanih računov', '#NAZIV1#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('OBR_GLAVA', 1, '', 'Obd.', 'Datum', 'Račun', 'Opis', 'Z DDV', 'Osnova 22 %', 'DDV 22 %', 'Oproščeno'),
    ('OBR_VRSTICA', 1, '', '!DavcnoObd', '!Dur', '!Sklic', '!Opis', '!ZDDV', '!OsnZV', '!ZavV', '!Oprosti')
GO
-- Payment-delay analysis (rows of PMTZVALUTACIJO<user>).
IF OBJECT_ID('tabP_PMTZVALUTACIJO') IS NULL
CREATE TABLE tabP_PMTZVALUTACIJO (VRSTA varchar(20) NOT NULL, ZAP_TAB int, IME varchar(30), ST_STOLPCEV int, STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100), OKVIR varchar(10),
    SIRINA float, PORAVNAVA varchar(1), TAB_POGOJ varchar(30), VISINA float)
GO
IF NOT EXISTS (SELECT * FROM tabP_PMTZVALUTACIJO)
INSERT INTO tabP_PMTZVALUTACIJO (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8, OKVIR, SIRINA, PORAVNAVA, TAB_POGOJ, VISINA) VALUES
    ('HEADER1', 1, 'PMT_NASLOV', 2, 'KT;L;60', 'KN;R;40', NULL, NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 2, 'PMT_GLAVA', 8, 'KB;L;9', 'KB;L;25', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'ABOVE', 100, 'L', '', 5),
    ('HEADERN', 1, 'PMT_GLAVA', 8, 'KB;L;9', 'KB;L;25', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'KB;R;11', 'ABOVE', 100, 'L', '', 5),
    ('VRSTICA', 1, 'PMT_VRSTICA', 8, 'KN;L;9', 'KN;L;25', 'KN;R;11;#,##0.00', 'KN;R;11;#,##0.00', 'KN;R;11;#,##0.00', 'KN;R;11;#,##0.00', 'KN;R;11;#,##0', 'KN;R;11;#,##0', '', 100, 'L', '', 5),
    ('KONEC', 1, 'PMT_KONEC', 1, 'KN;L;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5)
GO
IF OBJECT_ID('P_PMTZVALUTACIJO') IS NULL
CREATE TABLE P_PMTZVALUTACIJO (IME varchar(30) NOT NULL, VRSTICA int, L_D_S varchar(1), STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO)
INSERT INTO P_PMTZVALUTACIJO (IME, VRSTICA, L_D_S, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8) VALUES
    ('PMT_NASLOV', 1, '', 'Analiza zamud plačil', '#NAZIV1#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('PMT_GLAVA', 1, '', 'Stranka', 'Naziv', 'Otvoritev', 'Promet', 'Plačila', 'Saldo', 'Zamuda', 'Najv. zamuda'),
    ('PMT_VRSTICA', 1, '', '!Stranka', '!Naziv1', '!Otvoritev', '!Promet', '!Placila', '!Saldo', '!Zamuda', '!MaxZamuda')
GO
-- Financial statement (rows of IzpBilance<user>).
IF OBJECT_ID('tabP_IZPBILANCE') IS NULL
CREATE TABLE tabP_IZPBILANCE (VRSTA varchar(20) NOT NULL, ZAP_TAB int, IME varchar(30), ST_STOLPCEV int, STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100), OKVIR varchar(10),
    SIRINA float, PORAVNAVA varchar(1), TAB_POGOJ varchar(30), VISINA float)
GO
IF NOT EXISTS (SELECT * FROM tabP_IZPBILANCE)
INSERT INTO tabP_IZPBILANCE (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8, OKVIR, SIRINA, PORAVNAVA, TAB_POGOJ, VISINA) VALUES
    ('HEADER1', 1, 'BIL_NASLOV', 2, 'KT;L;60', 'KN;R;40', NULL, NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 2, 'BIL_GLAVA', 3, 'KB;L;10', 'KB;L;60', 'KB;R;30', NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5),
    ('HEADERN', 1, 'BIL_GLAVA', 3, 'KB;L;10', 'KB;L;60', 'KB;R;30', NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5),
    ('VRSTICA', 1, 'BIL_VRSTICA', 3, 'KN;L;10', 'KN;L;60', 'KN;R;30;#,##0.00', NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('KONEC', 1, 'BIL_KONEC', 1, 'KN;L;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5)
GO
IF OBJECT_ID('P_IZPBILANCE') IS NULL
CREATE TABLE P_IZPBILANCE (IME varchar(30) NOT NULL, VRSTICA int, L_D_S varchar(1), STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE)
INSERT INTO P_IZPBILANCE (IME, VRSTICA, L_D_S, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8) VALUES
    ('BIL_NASLOV', 1, '', 'Bilanca', '#NAZIV1#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('BIL_GLAVA', 1, '', 'AOP', 'Postavka', 'Znesek', NULL, NULL, NULL, NULL, NULL),
    ('BIL_VRSTICA', 1, '', '!AOP', '!Besedilo', '!VrednostF', NULL, NULL, NULL, NULL, NULL)
GO
-- The DDV-O form: the sums _KontroleDDV08 put into the fields of the conditions form.
IF OBJECT_ID('tabP_DDVIZP') IS NULL
CREATE TABLE tabP_DDVIZP (VRSTA varchar(20) NOT NULL, ZAP_TAB int, IME varchar(30), ST_STOLPCEV int, STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100), OKVIR varchar(10),
    SIRINA float, PORAVNAVA varchar(1), TAB_POGOJ varchar(30), VISINA float)
GO
IF NOT EXISTS (SELECT * FROM tabP_DDVIZP)
INSERT INTO tabP_DDVIZP (VRSTA, ZAP_TAB, IME, ST_STOLPCEV, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8, OKVIR, SIRINA, PORAVNAVA, TAB_POGOJ, VISINA) VALUES
    ('HEADER1', 1, 'DDV_NASLOV', 2, 'KT;L;60', 'KN;R;40', NULL, NULL, NULL, NULL, NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 2, 'DDV_OBDOBJE', 6, 'KN;L;15', 'KB;L;15', 'KN;L;15', 'KB;L;10', 'KN;L;15', 'KB;L;30', NULL, NULL, '', 100, 'L', '', 5),
    ('HEADER1', 3, 'DDV_POLJA', 2, 'KN;L;75', 'KN;R;25;#,##0.00', NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5),
    ('KONEC', 1, 'DDV_KONEC', 1, 'KN;L;100', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'ABOVE', 100, 'L', '', 5)
GO
IF OBJECT_ID('P_DDVIZP') IS NULL
CREATE TABLE P_DDVIZP (IME varchar(30) NOT NULL, VRSTICA int, L_D_S varchar(1), STO1 nvarchar(100), STO2 nvarchar(100), STO3 nvarchar(100), STO4 nvarchar(100), STO5 nvarchar(100), STO6 nvarchar(100), STO7 nvarchar(100), STO8 nvarchar(100))
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP)
INSERT INTO P_DDVIZP (IME, VRSTICA, L_D_S, STO1, STO2, STO3, STO4, STO5, STO6, STO7, STO8) VALUES
    ('DDV_NASLOV', 1, '', 'Obračun DDV (obrazec DDV-O)', '#NAZIV1#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_NASLOV', 2, '', '', '#DAVCNA#', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_OBDOBJE', 1, '', 'Leto:', '</HiText;0', 'Od meseca:', '</HiText;1', 'Do meseca:', '</HiText;2', NULL, NULL),
    ('DDV_POLJA', 1, '', '11 Dobave blaga in storitev', '</HiText;6', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 2, '', '11a Dobave v druge države članice', '</HiText;7', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 3, '', '12 Izvoz', '</HiText;8', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 4, '', '13 Oproščene dobave', '</HiText;9', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 5, '', '21 Obračunani DDV 22 %', '</HiText;10', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 6, '', '22 Obračunani DDV 9,5 %', '</HiText;11', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 7, '', '23 DDV od pridobitev blaga iz EU', '</HiText;12', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 8, '', '24 DDV od prejetih storitev (samoobdavčitev)', '</HiText;13', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 9, '', '31 Pridobitve blaga iz EU', '</HiText;14', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 10, '', '32 Nabave blaga in storitev', '</HiText;15', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 11, '', '33 Nabave nepremičnin', '</HiText;16', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 12, '', '34 Nabave drugih osnovnih sredstev', '</HiText;17', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 13, '', '35 Oproščene nabave', '</HiText;18', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 14, '', '41 Odbitni DDV 22 %', '</HiText;19', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 15, '', '42 Odbitni DDV 9,5 %', '</HiText;20', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 16, '', '43 Odbitni DDV od pavšalnega nadomestila', '</HiText;21', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 17, '', '44 Odbitni DDV od pridobitev iz EU 9,5 %', '</HiText;22', NULL, NULL, NULL, NULL, NULL, NULL),
    ('DDV_POLJA', 18, '', '45 Odbitni DDV od pridobitev iz EU 22 %', '</HiText;23', NULL, NULL, NULL, NULL, NULL, NULL)
GO
