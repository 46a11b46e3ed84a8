-- Company database ("P"): exchange rates, the FIFO functions and rows, translations and the upgrade
-- tables. DATOTEKE_BINARY and _spShraniBinaryFiles are in 04.
-- TECAJ: daily rates. mDic._Tecaj and mDic._TecajiINTERNET insert without column names, so the
-- order is DEVIZA, ENOTA, DATUM, SREDNJI.
IF OBJECT_ID('TECAJ') IS NULL
CREATE TABLE TECAJ (DEVIZA nvarchar(3) NOT NULL, ENOTA int, DATUM datetime NOT NULL, SREDNJI decimal(18,6))
GO
IF NOT EXISTS (SELECT * FROM TECAJ)
INSERT INTO TECAJ (DEVIZA, ENOTA, DATUM, SREDNJI) VALUES
    ('USD', 1, '20261201', 1.0488),
    ('CHF', 1, '20261201', 0.9391),
    ('GBP', 1, '20261201', 0.8302)
GO
-- CS_TECAJCARINSKI: monthly customs rates; positional order IMEVAL, MESEC, LETO, ENOTA, SREDNJI.
IF OBJECT_ID('CS_TECAJCARINSKI') IS NULL
CREATE TABLE CS_TECAJCARINSKI (IMEVAL nvarchar(3) NOT NULL, MESEC int NOT NULL, LETO int NOT NULL, ENOTA int, SREDNJI decimal(18,6))
GO
IF NOT EXISTS (SELECT * FROM CS_TECAJCARINSKI)
INSERT INTO CS_TECAJCARINSKI (IMEVAL, MESEC, LETO, ENOTA, SREDNJI) VALUES
    ('USD', 12, 2026, 1, 1.0475),
    ('CHF', 12, 2026, 1, 0.9402)
GO
-- VALUTA: the currencies the rate list import takes (the columns MFunkcijeOS.KreirajBazoOS.vb creates).
IF OBJECT_ID('VALUTA') IS NULL
CREATE TABLE VALUTA (IMEVAL nvarchar(3), OPIS nvarchar(50), ENOTA decimal(18,9))
GO
IF NOT EXISTS (SELECT * FROM VALUTA)
INSERT INTO VALUTA (IMEVAL, OPIS, ENOTA) VALUES
    ('USD', 'Ameriški dolar', 1),
    ('CHF', 'Švicarski frank', 1),
    ('GBP', 'Britanski funt', 1)
GO
-- FIFO (Ostalo._TDEFifo): the item type (types N and S get no FIFO price) and the warehouse type
-- (the menu recalculates the warehouses of type '').
IF OBJECT_ID('_fnVrniTipblaga') IS NOT NULL DROP FUNCTION _fnVrniTipblaga
GO
CREATE FUNCTION _fnVrniTipblaga (@sSifraBlaga nvarchar(30))
RETURNS nvarchar(1)
AS
BEGIN
    RETURN (SELECT TIPBLAGA FROM BLAGO WHERE SIFRABLAGA = @sSifraBlaga)
END
GO
IF OBJECT_ID('_fnVrniTipSklad') IS NOT NULL DROP FUNCTION _fnVrniTipSklad
GO
CREATE FUNCTION _fnVrniTipSklad (@sSklad nvarchar(3))
RETURNS nvarchar(1)
AS
BEGIN
    RETURN ISNULL((SELECT TIP FROM SKLAD WHERE SIFRA = @sSklad), '')
END
GO
-- A warehouse of type '' with two receipts and one issue of item 2: 10 at 5.00, 10 at 5.50, then
-- 15 out, so the issue's FIFO price is (10*5.00 + 5*5.50)/15 = 5.1667.
IF NOT EXISTS (SELECT * FROM SKLAD WHERE SIFRA = '  3')
INSERT INTO SKLAD (SIFRA, NAZIV, TIP) VALUES ('  3', 'Veleprodajno skladišče', '')
GO
IF NOT EXISTS (SELECT * FROM SKUPAJ WHERE SKLAD1 = '  3')
INSERT INTO SKUPAJ (STEVILKA, ZAP_ST, TIPAKCIJE, OZNAKADOK, DATUM, SIFRABLAGA, SKLAD1, KOLICINA, NABCENA, PRODCENA, POPUST, VREDNOST, FIFOCENA, PROCDAVKA) VALUES
    ('2026D00000003', 1, 'D', 'D', '20260202', '            2', '  3', 10, 5.00, 0, 0, 50, 0, 22),
    ('2026D00000004', 1, 'D', 'D', '20260209', '            2', '  3', 10, 5.50, 0, 0, 55, 0, 22),
    ('2026N00000002', 1, 'P', 'N', '20260216', '            2', '  3', 15, 0, 12.90, 0, 193.50, 0, 22)
GO
-- The stock these leave in warehouse 3 (10 + 10 - 15 = 5; BLAGOLOC's total counts it).
IF NOT EXISTS (SELECT * FROM SBLAGD WHERE SKLADISCE = '  3')
INSERT INTO SBLAGD (SIFRABLAGA, SKLADISCE, SALDOBLAGA, DOBSALDO, ODPBLGSALDO) VALUES ('            2', '  3', 5, 0, 0)
GO
-- SLOVAR: an English translation (setting TipPrevoda = EN) of the menu (Prevodi._Prevedi).
IF NOT EXISTS (SELECT * FROM SLOVAR WHERE TIP = 'EN' AND PREBESEDA <> '')
INSERT INTO SLOVAR (SLOBESEDA, TIP, PREBESEDA) VALUES
    ('Šifranti', 'EN', 'Code lists'),
    ('Blago', 'EN', 'Items'),
    ('Stranke', 'EN', 'Customers'),
    ('Tečajna lista', 'EN', 'Exchange rates'),
    ('Tečaji z interneta', 'EN', 'Rates from the internet'),
    ('Pregledi', 'EN', 'Reports'),
    ('Knjigovodstvo', 'EN', 'Bookkeeping'),
    ('Osnovna sredstva', 'EN', 'Fixed assets'),
    ('Ostalo', 'EN', 'Other'),
    ('Preračun FIFO cen', 'EN', 'FIFO price recalculation'),
    ('Plače', 'EN', 'Payroll'),
    ('Nadgradnja programa', 'EN', 'Program upgrade'),
    ('Pomoč', 'EN', 'Help'),
    ('Tečaj', 'EN', 'Exchange rate')
GO
-- NADGRADI and APLIKACIJE: the upgrade tables. Nadgradi._Nadgradi reads them through the cloud
-- connection "O" only after the licence code in PROGINF has passed its check, which stays in force
-- (no valid code is seeded): these rows show what that check would look up. The five columns after
-- DATUM_AKTIVNA are those SifrantF4.Nalozi_StrankoVOblak.vb inserts as null.
IF OBJECT_ID('NADGRADI') IS NULL
CREATE TABLE NADGRADI (SIFRA nvarchar(20) NOT NULL, TIP_BAZE nvarchar(20) NOT NULL, UPORABNIK nvarchar(3), SPOROCILO nvarchar(254),
    DATUM_AKTIVNA datetime, DATUM_CEKIRANJA datetime, ZACETEK_NALAGANJA datetime, KONEC_NALAGANJA datetime,
    SPOROCILO_LOG nvarchar(254), SPOROCILO_TB nvarchar(max))
GO
IF NOT EXISTS (SELECT * FROM NADGRADI)
INSERT INTO NADGRADI (SIFRA, TIP_BAZE, UPORABNIK, SPOROCILO) VALUES ('00000001', 'TDE', '001', 'Nova verzija programa.')
GO
IF OBJECT_ID('APLIKACIJE') IS NULL
CREATE TABLE APLIKACIJE (IMEDATOTEKE nvarchar(100) NOT NULL, TIPBAZE nvarchar(20) NOT NULL, DATUM_NALAGANJA datetime, BINARNO varbinary(max))
GO
IF NOT EXISTS (SELECT * FROM APLIKACIJE)
INSERT INTO APLIKACIJE (IMEDATOTEKE, TIPBAZE, DATUM_NALAGANJA, BINARNO) VALUES ('CynoTia.exe', 'TDE', '20261201', NULL)
GO
-- The menu items added in 09_ostalo.CYNOTIADIC.sql, in English too.
IF NOT EXISTS (SELECT * FROM SLOVAR WHERE TIP = 'EN' AND SLOBESEDA = 'Carinski tečaji' AND PREBESEDA <> '')
INSERT INTO SLOVAR (SLOBESEDA, TIP, PREBESEDA) VALUES ('Carinski tečaji', 'EN', 'Customs rates'), ('Shrani datoteko na server', 'EN', 'Store a file on the server')
GO
