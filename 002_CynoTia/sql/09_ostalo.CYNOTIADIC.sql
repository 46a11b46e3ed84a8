-- Dictionary database ("D"): the dictionary tables of the other menu items (columns and row types as in 05).
-- The rate dialog of mDic._Tecaj has no buttons of its own: its F4_Button rows give them (Shrani saves).
-- TECAJ: the rate list (mDic._Tecaj F3: F3_Forma size and title, F3_Stolpec columns) and the rate
-- dialog (F4_Forma, F4_Polje, F4_Button).
EXEC _NovaTabelaSlovarja 'TECAJ'
GO
IF NOT EXISTS (SELECT * FROM TECAJ WHERE TIP = 'F3_Forma')
INSERT INTO TECAJ (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('F3_Forma', 1, 'Tečajna lista', 560, 500),
    ('F4_Forma', 1, 'Tečaj', 420, 260)
GO
IF NOT EXISTS (SELECT * FROM TECAJ WHERE TIP = 'F3_Stolpec')
INSERT INTO TECAJ (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, FORMULA) VALUES
    ('F3_Stolpec', 1, 'DATUM', 'Datum', 90, 0, 'dd.MM.yyyy', NULL),
    ('F3_Stolpec', 2, 'DEVIZA', 'Valuta', 60, 0, NULL, NULL),
    ('F3_Stolpec', 3, 'ENOTA', 'Enota', 60, 1, '###0', NULL),
    ('F3_Stolpec', 4, 'SREDNJI', 'Srednji tečaj', 110, 1, '###,##0.0000', NULL)
GO
IF NOT EXISTS (SELECT * FROM TECAJ WHERE TIP = 'F4_Polje')
INSERT INTO TECAJ (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO) VALUES
    ('F4_Polje', 1, 'DATUM', 'Datum:', 0, 10, 1, 130, 10, 'dd.MM.yyyy', NULL, 'DATE', 1),
    ('F4_Polje', 2, 'DEVIZA', 'Valuta:', 0, 10, 2, 130, 3, '>', NULL, NULL, 1),
    ('F4_Polje', 3, 'ENOTA', 'Enota:', 1, 10, 3, 130, 6, '###0', 0, '1', 0),
    ('F4_Polje', 4, 'SREDNJI', 'Srednji tečaj:', 1, 10, 4, 130, 12, '###,##0.0000', 4, NULL, 1)
GO
IF NOT EXISTS (SELECT * FROM TECAJ WHERE TIP = 'F4_Button')
INSERT INTO TECAJ (TIP, ZAPST, OPIS) VALUES
    ('F4_Button', 1, 'Shrani'),
    ('F4_Button', 2, 'Prekini')
GO
-- CS_TECAJCARINSKI: the monthly customs rates in the same dialogs.
EXEC _NovaTabelaSlovarja 'CS_TECAJCARINSKI'
GO
IF NOT EXISTS (SELECT * FROM CS_TECAJCARINSKI WHERE TIP = 'F3_Forma')
INSERT INTO CS_TECAJCARINSKI (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('F3_Forma', 1, 'Carinski tečaji', 560, 500),
    ('F4_Forma', 1, 'Carinski tečaj', 420, 280)
GO
IF NOT EXISTS (SELECT * FROM CS_TECAJCARINSKI WHERE TIP = 'F3_Stolpec')
INSERT INTO CS_TECAJCARINSKI (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_Stolpec', 1, 'LETO', 'Leto', 60, 1, '###0'),
    ('F3_Stolpec', 2, 'MESEC', 'Mesec', 60, 1, '##0'),
    ('F3_Stolpec', 3, 'IMEVAL', 'Valuta', 60, 0, NULL),
    ('F3_Stolpec', 4, 'ENOTA', 'Enota', 60, 1, '###0'),
    ('F3_Stolpec', 5, 'SREDNJI', 'Srednji tečaj', 110, 1, '###,##0.0000')
GO
IF NOT EXISTS (SELECT * FROM CS_TECAJCARINSKI WHERE TIP = 'F4_Polje')
INSERT INTO CS_TECAJCARINSKI (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO) VALUES
    ('F4_Polje', 1, 'IMEVAL', 'Valuta:', 0, 10, 1, 130, 3, '>', NULL, NULL, 1),
    ('F4_Polje', 2, 'MESEC', 'Mesec:', 1, 10, 2, 130, 2, '##0', 0, NULL, 1),
    ('F4_Polje', 3, 'LETO', 'Leto:', 1, 10, 3, 130, 4, '###0', 0, NULL, 1),
    ('F4_Polje', 4, 'ENOTA', 'Enota:', 1, 10, 4, 130, 6, '###0', 0, '1', 0),
    ('F4_Polje', 5, 'SREDNJI', 'Srednji tečaj:', 1, 10, 5, 130, 12, '###,##0.0000', 4, NULL, 1)
GO
IF NOT EXISTS (SELECT * FROM CS_TECAJCARINSKI WHERE TIP = 'F4_Button')
INSERT INTO CS_TECAJCARINSKI (TIP, ZAPST, OPIS) VALUES
    ('F4_Button', 1, 'Shrani'),
    ('F4_Button', 2, 'Prekini')
GO
-- DATOTEKE_BINARY: the dialog of ExportFileSQL_KNJ._ShraniDatotekoNaServer. Naprej stores the file
-- (or only its path, SAMOLINK), Briši removes it, anything else ends the dialog.
EXEC _NovaTabelaSlovarja 'DATOTEKE_BINARY'
GO
IF NOT EXISTS (SELECT * FROM DATOTEKE_BINARY WHERE TIP = 'P_HiText')
INSERT INTO DATOTEKE_BINARY (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA, SIRINAOPISAPOLJA, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 'PATH', 'Datoteka:', 0, 10, 1, 120, -200, 520, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'SAMOLINK', 'Samo povezava:', 2, 10, 2, 120, 1, NULL, NULL, '0', NULL, NULL, NULL),
    ('P_HiText', 3, 'STRANKA', 'Stranka:', 0, 10, 3, 120, 8, NULL, 250, NULL, 'STRANKE', 'SIFRA', 'NAZIV1'),
    ('P_HiText', 4, 'SIFRABLAGA', 'Šifra blaga:', 0, 10, 4, 120, 13, NULL, 250, NULL, 'BLAGO', 'SIFRABLAGA', 'NAZIV'),
    ('P_HiText', 5, 'STEVILKA', 'Dokument:', 0, 10, 5, 120, 13, NULL, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 6, 'PROJEKT', 'Projekt:', 0, 330, 5, 70, -254, 220, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 7, 'OPOMBA', 'Opomba:', 0, 10, 6, 120, -254, 520, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM DATOTEKE_BINARY WHERE TIP = 'P_Button')
INSERT INTO DATOTEKE_BINARY (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Briši'),
    ('P_Button', 3, 'Prekini')
GO
-- POMOCDIC and POMOCTXT: the help window (mDic._Pomoc): KONEC is its rich-text box, the text is the
-- POMOCTXT row of the program type, form and object asked for.
EXEC _NovaTabelaSlovarja 'POMOCDIC'
GO
IF NOT EXISTS (SELECT * FROM POMOCDIC WHERE TIP = 'P_HiText')
INSERT INTO POMOCDIC (TIP, ZAPST, DATAFIELD, OPIS, [LEFT], [TOP], SIRINAOPISA, SIRINAVNOSA, HEIGHT) VALUES
    ('P_HiText', 1, 'KONEC', '', 10, 1, 0, 860, 330)
GO
IF NOT EXISTS (SELECT * FROM POMOCDIC WHERE TIP = 'P_Button')
INSERT INTO POMOCDIC (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Konec')
GO
IF OBJECT_ID('POMOCTXT') IS NULL
CREATE TABLE POMOCTXT (TIPPROGRAMA varchar(10) NOT NULL, FORMA varchar(50) NOT NULL, OBJEKT varchar(50) NOT NULL, POMOCRTF nvarchar(max))
GO
IF NOT EXISTS (SELECT * FROM POMOCTXT WHERE TIPPROGRAMA = 'TDE' AND FORMA = 'MDIParent' AND OBJEKT = '')
INSERT INTO POMOCTXT (TIPPROGRAMA, FORMA, OBJEKT, POMOCRTF) VALUES ('TDE', 'MDIParent', '',
    N'{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20\b Pomo\u269? - glavno okno\b0\par\par Ukaze izberete v meniju glavnega okna:\par - \u352?ifranti: blago, stranke in te\u269?ajna lista,\par - Pregledi: izpisi in grafi,\par - Knjigovodstvo in Osnovna sredstva: obra\u269?uni in nastavitve,\par - Ostalo: prera\u269?un FIFO cen, pla\u269?e, nadgradnja programa in pomo\u269?.\par\par V seznamu F3 izbere, F4 uredi zapis, Esc zapre okno.\par}')
GO
-- PLACE: the payroll dialog (Ostalo.od_KlicFormePlaceSplosna -> OSSplosna._Azuriraj): P_Forma, the
-- fields and the three buttons whose captions the caller reads back from Tag.
EXEC _NovaTabelaSlovarja 'PLACE'
GO
IF NOT EXISTS (SELECT * FROM PLACE WHERE TIP = 'P_Forma')
INSERT INTO PLACE (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Obračun plač', 560, 300)
GO
IF NOT EXISTS (SELECT * FROM PLACE WHERE TIP = 'P_HiText')
INSERT INTO PLACE (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO) VALUES
    ('P_HiText', 1, 'MESEC', 'Mesec obračuna:', 1, 10, 1, 150, 2, '##0', 0, NULL, 1),
    ('P_HiText', 2, 'LETO', 'Leto obračuna:', 1, 10, 2, 150, 4, '###0', 0, NULL, 1),
    ('P_HiText', 3, 'DATUMIZPLACILA', 'Datum izplačila:', 0, 10, 3, 150, 10, 'dd.MM.yyyy', NULL, 'DATE', 1),
    ('P_HiText', 4, 'URE', 'Fond ur:', 1, 10, 4, 150, 6, '###0', 0, '168', 0)
GO
IF NOT EXISTS (SELECT * FROM PLACE WHERE TIP = 'P_Button')
INSERT INTO PLACE (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Izracun_place'),
    ('P_Button', 2, 'Pregled'),
    ('P_Button', 3, 'Zapri')
GO
-- MENU rows: the customs rates beside the daily ones, and the file stored on the server.
IF NOT EXISTS (SELECT * FROM MENU WHERE IME = 'CS_TECAJCARINSKI')
INSERT INTO MENU VALUES ('CS_TECAJCARINSKI', 'Carinski tečaji', 'SIFRANTI', 5, '', 1, 0, 1, 0, 0)
GO
IF NOT EXISTS (SELECT * FROM MENU WHERE IME = 'SHRANIDATOTEKO')
INSERT INTO MENU VALUES ('SHRANIDATOTEKO', 'Shrani datoteko na server', 'OSTALO', 5, '', 1, 0, 1, 0, 0)
GO
