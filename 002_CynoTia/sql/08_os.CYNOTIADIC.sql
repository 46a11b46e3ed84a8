-- Dictionary database ("D"): the dialogs of the asset module, with the columns every dictionary
-- table has (see 05_sifranti.CYNOTIADIC.sql): P_Forma (size, title), P_HiText (fields; a negative
-- maxdolzina takes the width from sirinavnosa), Dok_Combo (drop-downs whose datafield names a
-- table; formula ST1 is the column of their empty list), P_Button (the pressed button's caption
-- goes to the dialog's Tag), F3_Forma/F3_Stolpec (a grid's SELECT and columns).
-- NastavitvePrograma: MFunkcijeOS._Nastavitve_programa. Each Dok_Combo lists the server's databases;
-- saving one turns the table its datafield names (<<GSLETOGK>> = the working year's two digits) into
-- a synonym of that table in the chosen database; the fields are NASTNAZIVA values (SQLSamoProg is
-- the one _NadgradnjaBazeOS adds). Shrani saves and runs _KreirajBazoOS.
EXEC _NovaTabelaSlovarja 'NASTAVITVEPROGRAMA'
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVEPROGRAMA WHERE TIP = 'P_Forma')
INSERT INTO NASTAVITVEPROGRAMA (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES ('P_Forma', 1, 'Nastavitve programa', 600, 320)
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVEPROGRAMA WHERE TIP = 'P_HiText')
INSERT INTO NASTAVITVEPROGRAMA (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA) VALUES
    ('P_HiText', 1, 'SQLSamoProg', 'Samo SQL program:', 0, 10, 1, 230, -50, 300)
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVEPROGRAMA WHERE TIP = 'Dok_Combo')
INSERT INTO NASTAVITVEPROGRAMA (TIP, ZAPST, DATAFIELD, OPIS, [LEFT], [TOP], SIRINAOPISA, SIRINAVNOSA, FORMULA) VALUES
    ('Dok_Combo', 2, 'KONTO<<GSLETOGK>>', 'Kontni plan iz baze:', 10, 3, 230, 250, 'ST1'),
    ('Dok_Combo', 3, 'STRANKE', 'Stranke iz baze:', 10, 4, 230, 250, 'ST1'),
    ('Dok_Combo', 4, 'UPORABNIK', 'Uporabniki iz baze:', 10, 5, 230, 250, 'ST1'),
    ('Dok_Combo', 5, 'AMSKUPINE', 'Amortizacijske skupine iz baze:', 10, 6, 230, 250, 'ST1')
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVEPROGRAMA WHERE TIP = 'P_Button')
INSERT INTO NASTAVITVEPROGRAMA (TIP, ZAPST, OPIS) VALUES ('P_Button', 1, 'Shrani'), ('P_Button', 2, 'Prekini')
GO
-- UVOZI_IZ_MDB: MFunkcijeOS.UVOZI_IZ_MDB asks for the Access file (FILEMDB, kept in NASTNAZIVA);
-- Naprej imports it.
EXEC _NovaTabelaSlovarja 'UVOZI_IZ_MDB'
GO
IF NOT EXISTS (SELECT * FROM UVOZI_IZ_MDB WHERE TIP = 'P_Forma')
INSERT INTO UVOZI_IZ_MDB (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES ('P_Forma', 1, 'Uvoz osnovnih sredstev iz Accessa', 640, 200)
GO
IF NOT EXISTS (SELECT * FROM UVOZI_IZ_MDB WHERE TIP = 'P_HiText')
INSERT INTO UVOZI_IZ_MDB (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA) VALUES
    ('P_HiText', 1, 'FILEMDB', 'Datoteka (.mdb):', 0, 10, 1, 140, -250, 440)
GO
IF NOT EXISTS (SELECT * FROM UVOZI_IZ_MDB WHERE TIP = 'P_Button')
INSERT INTO UVOZI_IZ_MDB (TIP, ZAPST, OPIS) VALUES ('P_Button', 1, 'Naprej'), ('P_Button', 2, 'Prekini')
GO
-- IZPISNALEPK: MFunkcijeOS._IzpisNalepk over SplosnaHiBrowseFrm: the assets (the SELECT must give
-- SIFRAOS and stay short: wrapped in the printed selection it goes to OBLIKEETIKET.VIRPODATKOV,
-- nvarchar(500)); the buttons whose caption holds "Tiskaj" print the chosen rows or all of them
-- with the layout NalepkaOS (08_os.CYNOTIA.sql).
EXEC _NovaTabelaSlovarja 'IZPISNALEPK'
GO
IF NOT EXISTS (SELECT * FROM IZPISNALEPK WHERE TIP = 'P_Forma')
INSERT INTO IZPISNALEPK (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES ('P_Forma', 1, 'Nalepke osnovnih sredstev', 760, 480)
GO
IF NOT EXISTS (SELECT * FROM IZPISNALEPK WHERE TIP = 'F3_Forma')
INSERT INTO IZPISNALEPK (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Osnovna sredstva', 'SELECT * FROM REGISTEROS')
GO
IF NOT EXISTS (SELECT * FROM IZPISNALEPK WHERE TIP = 'F3_Stolpec')
INSERT INTO IZPISNALEPK (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_Stolpec', 1, 'SIFRAOS', 'Šifra', 90, 0, NULL),
    ('F3_Stolpec', 2, 'NAZIVOS1', 'Naziv', 250, 0, NULL),
    ('F3_Stolpec', 3, 'NAZIVOS2', 'Naziv 2', 160, 0, NULL),
    ('F3_Stolpec', 4, 'DATAKTIV', 'Aktivirano', 90, 0, 'dd.MM.yyyy'),
    ('F3_Stolpec', 5, 'NABVREDNOST', 'Nabavna vrednost', 110, 1, '###,##0.00')
GO
IF NOT EXISTS (SELECT * FROM IZPISNALEPK WHERE TIP = 'P_Button')
INSERT INTO IZPISNALEPK (TIP, ZAPST, OPIS) VALUES ('P_Button', 1, 'Tiskaj označene'), ('P_Button', 2, 'Tiskaj vse'), ('P_Button', 3, 'Prekini')
GO
-- BLAGNAZ: the extra-description picker of MFunkcijeOS._VrniDodatenOpisBlago (SifrantF3All over
-- the item's BLAGNAZ rows; TIP is returned, NAZIV is its description).
EXEC _NovaTabelaSlovarja 'BLAGNAZ'
GO
IF NOT EXISTS (SELECT * FROM BLAGNAZ WHERE TIP = 'F3_Forma')
INSERT INTO BLAGNAZ (TIP, ZAPST, OPIS, C_SELECT) VALUES ('F3_Forma', 1, 'Dodatni opisi', 'SELECT * FROM BLAGNAZ')
GO
IF NOT EXISTS (SELECT * FROM BLAGNAZ WHERE TIP = 'F3_Stolpec')
INSERT INTO BLAGNAZ (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT) VALUES
    ('F3_Stolpec', 1, 'TIP', 'Tip', 50, 0),
    ('F3_Stolpec', 2, 'NAZIV', 'Opis', 300, 0),
    ('F3_Stolpec', 3, 'MERSKAENOT', 'EM', 50, 0),
    ('F3_Stolpec', 4, 'NASLOVNAZ', 'Naslov', 150, 0),
    ('F3_Stolpec', 5, 'VARIANTAS', 'Varianta', 100, 0)
GO
-- The item form's extra-description type (BLAGO F4_Polje Y_TIP) picks with F3 or its button
-- through MFunkcijeOS._VrniDodatenOpisBlago: HiText calls it for this code list.
UPDATE BLAGO SET SIFRANT = '_VrniDodatenOpisBlago' WHERE TIP = 'F4_Polje' AND DATAFIELD = 'Y_TIP' AND SIFRANT IS NULL
GO
