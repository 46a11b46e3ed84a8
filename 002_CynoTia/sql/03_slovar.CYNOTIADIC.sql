-- Dictionary database ("D"): the main menu. A row's IME is the Tag MDIParent dispatches on.
IF OBJECT_ID('MENU') IS NULL
CREATE TABLE MENU (IME varchar(50) NOT NULL, OZNAKA varchar(100), NADREJENI varchar(50), ZAPOREDJE int, GLOBNAST varchar(50),
    VKLJUCEN bit, PODMENU bit, TDE int, FAM int, GP int)
GO
IF NOT EXISTS (SELECT * FROM MENU)
INSERT INTO MENU VALUES
    ('SIFRANTI', 'Šifranti', '', 1, '', 1, 1, 1, 0, 0),
    ('BLAGO', 'Blago', 'SIFRANTI', 1, '', 1, 0, 1, 0, 0),
    ('STRANKE', 'Stranke', 'SIFRANTI', 2, '', 1, 0, 1, 0, 0),
    ('TECAJ', 'Tečajna lista', 'SIFRANTI', 3, '', 1, 0, 1, 0, 0),
    ('TECAJIINTERNET', 'Tečaji z interneta', 'SIFRANTI', 4, '', 1, 0, 1, 0, 0),
    ('PREGLEDI', 'Pregledi', '', 2, '', 1, 1, 1, 0, 0),
    ('P_SIFRBLAG', 'Pregled blaga', 'PREGLEDI', 1, '', 1, 0, 1, 0, 0),
    ('P_SUPERRABAT', 'Rabati', 'PREGLEDI', 2, '', 1, 0, 1, 0, 0),
    ('PRODAJAGRAFI', 'Graf prodaje', 'PREGLEDI', 3, '', 1, 0, 1, 0, 0),
    ('ZALOGAGRAFI', 'Graf zaloge', 'PREGLEDI', 4, '', 1, 0, 1, 0, 0),
    ('NABAVAGRAFI', 'Graf nabave', 'PREGLEDI', 5, '', 1, 0, 1, 0, 0),
    ('KNJIGOVODSTVO', 'Knjigovodstvo', '', 3, '', 1, 1, 1, 0, 0),
    ('P_ODBDDVTXT', 'Knjiga prejetih računov', 'KNJIGOVODSTVO', 1, '', 1, 0, 1, 0, 0),
    ('P_OBRDDVTXT', 'Knjiga izdanih računov', 'KNJIGOVODSTVO', 2, '', 1, 0, 1, 0, 0),
    ('P_DDVIZP', 'Obrazec DDV-O', 'KNJIGOVODSTVO', 3, '', 1, 0, 1, 0, 0),
    ('P_PMTZVALUTACIJO', 'Analiza zamud plačil', 'KNJIGOVODSTVO', 4, '', 1, 0, 1, 0, 0),
    ('P_IZPBILANCE', 'Bilanca', 'KNJIGOVODSTVO', 5, '', 1, 0, 1, 0, 0),
    ('PARSKE', 'Knjiženje parskih razlik', 'KNJIGOVODSTVO', 6, '', 1, 0, 1, 0, 0),
    ('PRENOSNL_NET', 'Prenos v novo leto', 'KNJIGOVODSTVO', 7, '', 1, 0, 1, 0, 0),
    ('AVTZAPIRANJE', 'Avtomatsko zapiranje', 'KNJIGOVODSTVO', 8, '', 1, 0, 1, 0, 0),
    ('PRENOSNL_DRUGABAZA', 'Arhiv leta v drugo bazo', 'KNJIGOVODSTVO', 9, '', 1, 0, 1, 0, 0),
    ('ZAMENJAJTEMELJ', 'Urejanje temeljnic', 'KNJIGOVODSTVO', 10, '', 1, 0, 1, 0, 0),
    ('UPORABNIK', 'Nastavitve', 'KNJIGOVODSTVO', 11, '', 1, 0, 1, 0, 0),
    ('VIRMANI', 'Virmani', 'KNJIGOVODSTVO', 12, '', 1, 0, 1, 0, 0),
    ('KOMPENZACIJE', 'Kompenzacije', 'KNJIGOVODSTVO', 13, '', 1, 0, 1, 0, 0),
    ('OSNOVNASREDSTVA', 'Osnovna sredstva', '', 4, '', 1, 1, 1, 0, 0),
    ('KREIRAJBAZOOS', 'Kreiranje baze', 'OSNOVNASREDSTVA', 1, '', 1, 0, 1, 0, 0),
    ('NADGRADNJABAZEOS', 'Nadgradnja baze', 'OSNOVNASREDSTVA', 2, '', 1, 0, 1, 0, 0),
    ('REINDEXIRAJ', 'Reindeksiranje', 'OSNOVNASREDSTVA', 3, '', 1, 0, 1, 0, 0),
    ('OS_OBRACUNAM', 'Obračun amortizacije', 'OSNOVNASREDSTVA', 4, '', 1, 0, 1, 0, 0),
    ('OS_ZAKLJUCILETO', 'Zaključek leta', 'OSNOVNASREDSTVA', 5, '', 1, 0, 1, 0, 0),
    ('NASTAVITVE_PROGRAMA', 'Nastavitve programa', 'OSNOVNASREDSTVA', 6, '', 1, 0, 1, 0, 0),
    ('IZBIRALETA', 'Izbira leta', 'OSNOVNASREDSTVA', 7, '', 1, 0, 1, 0, 0),
    ('IZPISNALEPK', 'Nalepke', 'OSNOVNASREDSTVA', 8, '', 1, 0, 1, 0, 0),
    ('UVOZI_IZ_MDB', 'Uvoz iz Accessa', 'OSNOVNASREDSTVA', 9, '', 1, 0, 1, 0, 0),
    ('UVOZOS', 'Baza podjetja in uvoz EK', 'OSNOVNASREDSTVA', 10, '', 1, 0, 1, 0, 0),
    ('OSTALO', 'Ostalo', '', 5, '', 1, 1, 1, 0, 0),
    ('FIFO', 'Preračun FIFO cen', 'OSTALO', 1, '', 1, 0, 1, 0, 0),
    ('PLACE', 'Plače', 'OSTALO', 2, '', 1, 0, 1, 0, 0),
    ('NADGRADI', 'Nadgradnja programa', 'OSTALO', 3, '', 1, 0, 1, 0, 0),
    ('POMOC', 'Pomoč', 'OSTALO', 4, '', 1, 0, 1, 0, 0),
    ('ZIP', 'Arhiviranje datotek (zip)', 'OSTALO', 6, '', 1, 0, 1, 0, 0),
    ('UNZIP', 'Razpakiranje arhiva (zip)', 'OSTALO', 7, '', 1, 0, 1, 0, 0),
    ('ORODJA', 'Orodna vrstica', 'ToolStrip', 1, '', 1, 0, 1, 0, 0)
GO
-- A dictionary table (the rows of a form, a code list, a report or a grid: F3_Forma, F4_Polje, P_HiText, ...);
-- every one has these columns. The later scripts create theirs through it.
IF OBJECT_ID('_NovaTabelaSlovarja') IS NOT NULL DROP PROCEDURE _NovaTabelaSlovarja
GO
CREATE PROCEDURE _NovaTabelaSlovarja @sIme varchar(60)
AS
IF NOT EXISTS (SELECT * FROM sysobjects WHERE name = @sIme)
EXEC ('CREATE TABLE [' + @sIme + '] (TIP varchar(30) NOT NULL, ZAPST int NOT NULL DEFAULT 0, OPIS nvarchar(100), DATAFIELD varchar(254),
    ALIGNMENT int NOT NULL DEFAULT 0, WIDTH int NOT NULL DEFAULT 0, HEIGHT int NOT NULL DEFAULT 0, [LEFT] int NOT NULL DEFAULT 0,
    [TOP] int NOT NULL DEFAULT 0, TAB int, SIRINAOPISA int, SIRINAVNOSA int, SIRINAOPISAPOLJA int, MAXDOLZINA int,
    NASTDOLZINA varchar(30), NUMBERFORMAT varchar(40), STEVDEC int, DEFAULTVREDNOST nvarchar(100), OBVEZNO bit NOT NULL DEFAULT 0,
    [VISIBLE] int NOT NULL DEFAULT 1, SIFRANT varchar(60), VRNIPOLJE varchar(60), VRNIOPIS varchar(100),
    DOVOLINOVOSIFRO bit NOT NULL DEFAULT 0, F3_ORDERBY varchar(60), PREGLED bit, POMOC nvarchar(254), BACKCOLOR varchar(20),
    GLOBNAST varchar(50), FORMULA nvarchar(254), C_SELECT nvarchar(max), C_WHERE nvarchar(max), C_ORDERBY nvarchar(254))')
GO
