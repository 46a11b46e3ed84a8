-- Dictionary database ("D"): the dictionary tables of the code lists. A dictionary table holds typed rows:
-- F3_Forma (the list's SELECT, c_select), F3_Stolpec (list columns: datafield, opis, width,
-- alignment 1 = right, numberformat, YES/NO = check box, formula = computed column, maxdolzina),
-- F3_Pogled (the views menu: opis, c_select = a SELECT or an action tag, "-" = separator), F4_Forma
-- (edit form: opis, width, height, sifrant), F4_TabControl (one tab page per row, tab = its index)
-- and F4_TabControlNast (alignment of the tabs), F4_Polje (one field per row: datafield, opis,
-- left, top = row, tab, sirinaopisa = caption width, maxdolzina = length and width, sirinavnosa,
-- sirinaopisapolja = width of the looked-up description, alignment 0 text/1 number/2 check box,
-- numberformat, stevdec, defaultvrednost, obvezno, visible, sifrant/vrnipolje/vrniopis = code-list
-- lookup, vrniopis XKEY = the record's own key), P_Combo (a drop-down: c_select "a#b;c#d" or a SELECT,
-- formula = the column stored, datafield), P_/Z_/V_ rows of the small forms. Every dictionary table
-- has the same columns: the program reads them with SELECT * into one DataTable.
-- No F4_Button rows: they would replace the form's own save, delete, cancel and print buttons.
-- BLAGO: the item list and item form.
EXEC _NovaTabelaSlovarja 'BLAGO'
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F3_Forma')
INSERT INTO BLAGO (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT b.*, COALESCE(l.ZALOGACELA, 0) AS ZALOGACELA FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL = b.SIFRABLAGA')
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F3_Stolpec')
INSERT INTO BLAGO (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRABLAGA', 'Šifra', 110, 0, NULL, 13, NULL),
    ('F3_Stolpec', 2, 'KODA', 'Koda', 110, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 3, 'NAZIV', 'Naziv', 300, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 4, 'ME', 'EM', 40, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 5, 'GRUPA', 'Grupa', 60, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 6, 'TIPBLAGA', 'Tip', 35, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 7, 'CENIK1', 'Cena', 90, 1, '###,##0.00', NULL, NULL),
    ('F3_Stolpec', 8, 'ZALOGACELA', 'Zaloga', 90, 1, '###,##0.00', NULL, 'COALESCE(l.ZALOGACELA, 0)'),
    ('F3_Stolpec', 9, 'AKTIVNA', 'Aktivna', 55, 0, 'YES/NO', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F3_Pogled')
INSERT INTO BLAGO (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Pogled', 1, 'Vsi artikli', 'SELECT * FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL = b.SIFRABLAGA'),
    ('F3_Pogled', 2, 'Aktivni artikli', 'SELECT * FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL = b.SIFRABLAGA WHERE b.AKTIVNA <> 0'),
    ('F3_Pogled', 3, 'Artikli na zalogi', 'SELECT * FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL = b.SIFRABLAGA WHERE l.ZALOGACELA <> 0'),
    ('F3_Pogled', 4, '-', NULL),
    ('F3_Pogled', 5, 'Zaloga po skladiščih', 'SBLAGD'),
    ('F3_Pogled', 6, 'Kartica artikla', 'KARTICE'),
    ('F3_Pogled', 7, 'Iskanje po dodatnem opisu', 'ISCIPOBLAGNAZ'),
    ('F3_Pogled', 8, '-', NULL),
    ('F3_Pogled', 9, 'Pregled blaga', 'P_SIFRBLAG'),
    ('F3_Pogled', 10, 'Izvoz v Excel', 'EXCEL')
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F4_Forma')
INSERT INTO BLAGO (TIP, ZAPST, OPIS, WIDTH, HEIGHT, SIFRANT) VALUES
    ('F4_Forma', 1, 'Šifrant blaga', 900, 600, 'BLAGO')
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F4_TabControl')
INSERT INTO BLAGO (TIP, ZAPST, TAB, OPIS) VALUES
    ('F4_TabControl', 1, 0, 'Osnovni podatki'),
    ('F4_TabControl', 2, 1, 'Cene in zaloga'),
    ('F4_TabControl', 3, 2, 'Dodatni opisi'),
    ('F4_TabControl', 4, 3, 'Datoteke')
GO
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F4_TabControlNast')
INSERT INTO BLAGO (TIP, ZAPST, ALIGNMENT) VALUES
    ('F4_TabControlNast', 1, 0)
GO
-- Y_ fields are not columns of BLAGO: SifrantF4 saves them to BLAGNAZ (Y_TIP, Y_NAZIV, ...) and
-- BLAGOLOC (Y_MINZALOGA). With RTB_DGV_STOLPEC set, Y_NAZIV is the rich-text field with its toolbar.
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F4_Polje')
INSERT INTO BLAGO (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], TAB, SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA, SIRINAOPISAPOLJA, HEIGHT, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, [VISIBLE], SIFRANT, VRNIPOLJE, VRNIOPIS, DOVOLINOVOSIFRO) VALUES
    ('F4_Polje', 1, 'SIFRABLAGA', 'Šifra:', 0, 10, 1, 0, 140, 13, NULL, 50, 0, NULL, NULL, NULL, 1, 1, 'BLAGO', 'SIFRABLAGA', 'XKEY', 1),
    ('F4_Polje', 2, 'KODA', 'Koda:', 0, 10, 2, 0, 140, 13, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 3, 'NAZIV', 'Naziv:', 0, 10, 3, 0, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 1, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 4, 'TIPBLAGA', 'Tip blaga:', 0, 10, 4, 0, 140, 1, NULL, NULL, 0, '>', NULL, 'M', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 5, 'ME', 'Merska enota:', 0, 10, 5, 0, 140, 3, NULL, NULL, 0, '>', NULL, 'KOS', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 6, 'GRUPA', 'Grupa:', 0, 10, 6, 0, 140, 7, NULL, 200, 0, NULL, NULL, NULL, 0, 1, 'GRUPEB', 'SIFRA', 'NAZIV', 0),
    ('F4_Polje', 7, 'SKLADISCE', 'Skladišče:', 0, 10, 7, 0, 140, 3, NULL, 200, 0, NULL, NULL, NULL, 0, 1, 'SKLAD', 'SIFRA', 'NAZIV', 0),
    ('F4_Polje', 8, 'DOBAVITELJ', 'Dobavitelj:', 0, 10, 8, 0, 140, 8, NULL, 250, 0, NULL, NULL, NULL, 0, 1, 'STRANKE', 'SIFRA', 'NAZIV1', 0),
    ('F4_Polje', 9, 'EANKODA', 'EAN koda:', 0, 10, 9, 0, 140, 13, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 10, 'TARIFNAST', 'Tarifna številka:', 0, 10, 10, 0, 140, 10, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 11, 'POREKLO', 'Poreklo:', 0, 10, 11, 0, 140, 3, NULL, 200, 0, '>', NULL, NULL, 0, 1, 'DRZAVE', 'SIFRA', 'NAZIV', 0),
    ('F4_Polje', 12, 'AKTIVNA', 'Aktivna:', 2, 10, 12, 0, 140, 1, NULL, NULL, 0, NULL, NULL, '1', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 13, 'OPOMBA', 'Opomba:', 0, 10, 13, 0, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 14, 'SIFRADAVKA', 'Šifra davka:', 0, 10, 1, 1, 140, 2, NULL, NULL, 0, NULL, NULL, '22', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 15, 'ZPROCDAVKA', 'Stopnja DDV %:', 1, 10, 2, 1, 140, 6, NULL, NULL, 0, '###,##0.00', 2, '22', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 16, 'CENIK1', 'Prodajna cena:', 1, 10, 3, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 17, 'CENIK1ZDDV', 'Cena z DDV:', 1, 10, 4, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 18, 'CENIK3', 'Cenik3:', 1, 10, 5, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 19, 'PLANCENA', 'Planska cena:', 1, 10, 6, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 20, 'MAXZALOGA', 'Največja zaloga:', 1, 10, 7, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 21, 'Y_MINZALOGA', 'Najmanjša zaloga:', 1, 10, 8, 1, 140, 12, NULL, NULL, 0, '###,##0.00', 2, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 22, 'NETO', 'Neto masa (kg):', 1, 10, 9, 1, 140, 10, NULL, NULL, 0, '###,##0.000', 3, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 23, 'BRUTO', 'Bruto masa (kg):', 1, 10, 10, 1, 140, 10, NULL, NULL, 0, '###,##0.000', 3, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 24, 'Y_TIP', 'Tip opisa:', 0, 10, 1, 2, 140, 3, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 25, 'Y_MERSKAENOT', 'Merska enota:', 0, 10, 2, 2, 140, 3, NULL, NULL, 0, '>', NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 26, 'Y_NASLOVNAZ', 'Naslov opisa:', 0, 10, 3, 2, 140, 40, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 27, 'Y_VARIANTAS', 'Varianta:', 0, 10, 4, 2, 140, 20, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 28, 'Y_NAZIV', 'Dodatni opis:', 0, 10, 6, 2, 0, NULL, 840, NULL, 300, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0)
GO
-- F6_SpecSklad: the stock-per-warehouse grid (Ostalo._SpecifikacijaBlagaSklad); data fields spelled as its query
-- writes them (Mono finds a grid column by its name with case).
IF NOT EXISTS (SELECT * FROM BLAGO WHERE TIP = 'F6_SpecSklad')
INSERT INTO BLAGO (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F6_SpecSklad', 1, 'skladisce', 'Skladišče', 70, 0, NULL),
    ('F6_SpecSklad', 2, 'naziv', 'Naziv skladišča', 200, 0, NULL),
    ('F6_SpecSklad', 3, 'saldoblaga', 'Zaloga', 90, 1, '###,##0.00'),
    ('F6_SpecSklad', 4, 'dobsaldo', 'Dobavljeno', 90, 1, '###,##0.00'),
    ('F6_SpecSklad', 5, 'odpblgsaldo', 'Odprto', 90, 1, '###,##0.00'),
    ('F6_SpecSklad', 6, 'ReZZaloga', 'Rezervirano', 90, 1, '###,##0.00')
GO
-- STRANKE: the customer list and customer form (no tab rows: the fields sit on the form's panel).
EXEC _NovaTabelaSlovarja 'STRANKE'
GO
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'F3_Forma')
INSERT INTO STRANKE (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM STRANKE')
GO
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'F3_Stolpec')
INSERT INTO STRANKE (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 70, 0, NULL, 8, NULL),
    ('F3_Stolpec', 2, 'NAZIV1', 'Naziv', 250, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 3, 'NAZIV2', 'Naziv 2', 150, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 4, 'NASLOV', 'Naslov', 180, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 5, 'POSTA', 'Pošta', 50, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 6, 'KRAJ', 'Kraj', 120, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 7, 'DRZAVA', 'Država', 45, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 8, 'TELEFON', 'Telefon', 100, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 9, 'TIPSTRANK', 'Tip', 35, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 10, 'AKTIVNA', 'Aktivna', 55, 0, 'YES/NO', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'F3_Pogled')
INSERT INTO STRANKE (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Pogled', 1, 'Vse stranke', 'SELECT * FROM STRANKE'),
    ('F3_Pogled', 2, 'Aktivne stranke', 'SELECT * FROM STRANKE WHERE AKTIVNA <> 0'),
    ('F3_Pogled', 3, 'Kupci', 'SELECT * FROM STRANKE WHERE TIPSTRANK = ''K'' OR TIPSTRANK = ''DK'''),
    ('F3_Pogled', 4, 'Dobavitelji', 'SELECT * FROM STRANKE WHERE TIPSTRANK = ''D'' OR TIPSTRANK = ''DK'''),
    ('F3_Pogled', 5, '-', NULL),
    ('F3_Pogled', 6, 'Tiskanje ovojnic', 'OVOJNICA'),
    ('F3_Pogled', 7, 'Izvoz v Excel', 'EXCEL')
GO
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'F4_Forma')
INSERT INTO STRANKE (TIP, ZAPST, OPIS, WIDTH, HEIGHT, SIFRANT) VALUES
    ('F4_Forma', 1, 'Šifrant strank', 780, 640, 'STRANKE')
GO
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'F4_Polje')
INSERT INTO STRANKE (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], TAB, SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA, SIRINAOPISAPOLJA, HEIGHT, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, [VISIBLE], SIFRANT, VRNIPOLJE, VRNIOPIS, DOVOLINOVOSIFRO) VALUES
    ('F4_Polje', 1, 'SIFRA', 'Šifra:', 0, 10, 1, NULL, 140, 8, NULL, 50, 0, NULL, NULL, NULL, 1, 1, 'STRANKE', 'SIFRA', 'XKEY', 1),
    ('F4_Polje', 2, 'NAZIV1', 'Naziv:', 0, 10, 2, NULL, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 1, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 3, 'NAZIV2', 'Naziv 2:', 0, 10, 3, NULL, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 4, 'NAZIV3', 'Naziv 3:', 0, 10, 4, NULL, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 5, 'NASLOV', 'Naslov:', 0, 10, 5, NULL, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 6, 'POSTA', 'Pošta:', 0, 10, 6, NULL, 140, 10, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 7, 'KRAJ', 'Kraj:', 0, 10, 7, NULL, 140, 40, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 8, 'DRZAVA', 'Država:', 0, 10, 8, NULL, 140, 3, NULL, 200, 0, '>', NULL, 'SI', 0, 1, 'DRZAVE', 'SIFRA', 'NAZIV', 0),
    ('F4_Polje', 9, 'DAVCNAST', 'Davčna številka:', 0, 10, 9, NULL, 140, 15, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 10, 'ZAVEZANEC', 'Zavezanec (D/N):', 0, 10, 10, NULL, 140, 1, NULL, NULL, 0, '>', NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 11, 'TELEFON', 'Telefon:', 0, 10, 11, NULL, 140, 30, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 12, 'EMAIL', 'E-pošta:', 0, 10, 12, NULL, 140, 60, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 13, 'KONTAKTNA', 'Kontaktna oseba:', 0, 10, 13, NULL, 140, 40, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 14, 'VALUTA', 'Valuta (dni):', 1, 10, 14, NULL, 140, 4, NULL, NULL, 0, '###0', 0, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 15, 'AKTIVNA', 'Aktivna:', 2, 10, 15, NULL, 140, 1, NULL, NULL, 0, NULL, NULL, '1', 0, 1, NULL, NULL, NULL, 0),
    ('F4_Polje', 16, 'Y_NAZIV', 'Dodatni opis:', 0, 10, 16, NULL, 0, NULL, 700, NULL, 120, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0)
GO
-- P_Combo TIPSTRANK: shows the code (the list's display column is its first part) and stores it.
IF NOT EXISTS (SELECT * FROM STRANKE WHERE TIP = 'P_Combo')
INSERT INTO STRANKE (TIP, ZAPST, DATAFIELD, OPIS, [LEFT], [TOP], SIRINAOPISA, SIRINAVNOSA, FORMULA, C_SELECT) VALUES
    ('P_Combo', 20, 'TIPSTRANK', 'Tip stranke:', 330, 14, 110, 60, 'ST1', 'K#Kupec;D#Dobavitelj;DK#Kupec in dobavitelj')
GO
-- Lists of the codes the item and customer fields look up.
EXEC _NovaTabelaSlovarja 'GRUPEB'
GO
IF NOT EXISTS (SELECT * FROM GRUPEB WHERE TIP = 'F3_Forma')
INSERT INTO GRUPEB (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM GRUPEB')
GO
IF NOT EXISTS (SELECT * FROM GRUPEB WHERE TIP = 'F3_Stolpec')
INSERT INTO GRUPEB (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 80, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 2, 'NAZIV', 'Naziv', 250, 0, NULL, NULL, NULL)
GO
EXEC _NovaTabelaSlovarja 'SKLAD'
GO
IF NOT EXISTS (SELECT * FROM SKLAD WHERE TIP = 'F3_Forma')
INSERT INTO SKLAD (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM SKLAD')
GO
IF NOT EXISTS (SELECT * FROM SKLAD WHERE TIP = 'F3_Stolpec')
INSERT INTO SKLAD (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 80, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 2, 'NAZIV', 'Naziv', 250, 0, NULL, NULL, NULL)
GO
EXEC _NovaTabelaSlovarja 'DRZAVE'
GO
IF NOT EXISTS (SELECT * FROM DRZAVE WHERE TIP = 'F3_Forma')
INSERT INTO DRZAVE (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM DRZAVE')
GO
IF NOT EXISTS (SELECT * FROM DRZAVE WHERE TIP = 'F3_Stolpec')
INSERT INTO DRZAVE (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 80, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 2, 'NAZIV', 'Naziv', 250, 0, NULL, NULL, NULL)
GO
EXEC _NovaTabelaSlovarja 'SIF_OVOJNIC'
GO
IF NOT EXISTS (SELECT * FROM SIF_OVOJNIC WHERE TIP = 'F3_Forma')
INSERT INTO SIF_OVOJNIC (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM SIF_OVOJNIC')
GO
IF NOT EXISTS (SELECT * FROM SIF_OVOJNIC WHERE TIP = 'F3_Stolpec')
INSERT INTO SIF_OVOJNIC (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT, MAXDOLZINA, FORMULA) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 80, 0, NULL, NULL, NULL),
    ('F3_Stolpec', 2, 'NAZIV', 'Naziv', 250, 0, NULL, NULL, NULL)
GO
-- KARTICE: the item card grid (Ostalo._Kartice_Grid); its columns are those of _spDTVrniKarticoRS.
EXEC _NovaTabelaSlovarja 'KARTICE'
GO
IF NOT EXISTS (SELECT * FROM KARTICE WHERE TIP = 'F3_KarticaBlago')
INSERT INTO KARTICE (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_KarticaBlago', 1, 'DATUM', 'Datum', 80, 0, 'dd.MM.yyyy'),
    ('F3_KarticaBlago', 2, 'STEVILKA1', 'Številka', 75, 0, NULL),
    ('F3_KarticaBlago', 3, 'DOKUMENT', 'Dok.', 40, 0, NULL),
    ('F3_KarticaBlago', 4, 'TIPAKCIJE1', 'Vrsta', 70, 0, NULL),
    ('F3_KarticaBlago', 5, 'STRANKAS', 'Stranka', 60, 0, NULL),
    ('F3_KarticaBlago', 6, 'NAZIVS', 'Naziv stranke', 150, 0, NULL),
    ('F3_KarticaBlago', 7, 'VSKLAD1', 'V skl.', 45, 0, NULL),
    ('F3_KarticaBlago', 8, 'IZSKLAD1', 'Iz skl.', 45, 0, NULL),
    ('F3_KarticaBlago', 9, 'PREJEM', 'Prejem', 80, 1, '###,##0.00'),
    ('F3_KarticaBlago', 10, 'IZDAJA', 'Izdaja', 80, 1, '###,##0.00'),
    ('F3_KarticaBlago', 11, 'SALDO', 'Saldo', 80, 1, '###,##0.00'),
    ('F3_KarticaBlago', 12, 'NABCENA', 'Nabavna cena', 90, 1, '###,##0.00'),
    ('F3_KarticaBlago', 13, 'PRODCENA', 'Prodajna cena', 90, 1, '###,##0.00'),
    ('F3_KarticaBlago', 14, 'POPUST', 'Popust', 60, 1, '###,##0.00')
GO
-- TISK_OVOJNICA: the envelope and label form (Ostalo._Tiskanje_Ovojnica). Offsets in millimetres go
-- unquoted into GLOBNAST, so they are whole numbers without grouping. The envelope code field has no
-- length, which HiText would pad SIF_OVOJNIC's plain codes to.
EXEC _NovaTabelaSlovarja 'TISK_OVOJNICA'
GO
IF NOT EXISTS (SELECT * FROM TISK_OVOJNICA WHERE TIP = 'P_Forma')
INSERT INTO TISK_OVOJNICA (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Tiskanje ovojnice in etikete', 860, 420)
GO
IF NOT EXISTS (SELECT * FROM TISK_OVOJNICA WHERE TIP = 'P_HiText')
INSERT INTO TISK_OVOJNICA (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], TAB, SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA, SIRINAOPISAPOLJA, HEIGHT, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, [VISIBLE], SIFRANT, VRNIPOLJE, VRNIOPIS, DOVOLINOVOSIFRO) VALUES
    ('P_HiText', 1, 'SIFRA_STR', 'Šifra stranke:', 0, 10, 1, NULL, 120, 8, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 2, 'NAZIVS', 'Naziv:', 0, 10, 2, NULL, 120, 35, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 3, 'NAZIVS2', 'Naziv 2:', 0, 10, 3, NULL, 120, 35, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 4, 'NASLOVS', 'Naslov:', 0, 10, 4, NULL, 120, 35, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 5, 'KRAJS', 'Pošta in kraj:', 0, 10, 5, NULL, 120, 35, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 6, 'DRZAVAS', 'Država:', 0, 10, 6, NULL, 120, 35, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 7, 'TISK_OVOJ_SIFRA', 'Ovojnica:', 0, 10, 8, NULL, 120, NULL, 36, 180, 0, NULL, NULL, NULL, 0, 1, 'SIF_OVOJNIC', 'SIFRA', 'NAZIV', 0),
    ('P_HiText', 8, 'TISK_OVOJ_LEFTX', 'Odmik levo (mm):', 1, 10, 9, NULL, 120, 5, NULL, NULL, 0, '####0', 0, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 9, 'TISK_OVOJ_TOPY', 'Odmik zgoraj (mm):', 1, 10, 10, NULL, 120, 5, NULL, NULL, 0, '####0', 0, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 10, 'TISK_OVOJ_FONTH', 'Velikost pisave:', 1, 10, 11, NULL, 120, 5, NULL, NULL, 0, '####0', 0, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 11, 'JEETIKETA', 'Etiketa:', 2, 450, 1, NULL, 160, 1, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 12, 'SIRINA_ETIKETE', 'Širina etikete:', 1, 450, 2, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 13, 'VISINA_ETIKETE', 'Višina etikete:', 1, 450, 3, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 14, 'ZGORNJIROB_ETIKETE', 'Zgornji rob:', 1, 450, 4, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 15, 'SPODNJIROB_ETIKETE', 'Spodnji rob:', 1, 450, 5, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 16, 'LEVIROB_ETIKETE', 'Levi rob:', 1, 450, 6, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 17, 'DESNIROB_ETIKETE', 'Desni rob:', 1, 450, 7, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 18, 'NAVPICNIRAZ_ETIKETE', 'Navpični razmik:', 1, 450, 8, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 19, 'VODORAVNIRAZ_ETIKETE', 'Vodoravni razmik:', 1, 450, 9, NULL, 160, 6, NULL, NULL, 0, '###0.0', 1, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 20, 'STOLPEC', 'Stolpec etikete:', 1, 450, 10, NULL, 160, 3, NULL, NULL, 0, '##0', 0, '1', 0, 1, NULL, NULL, NULL, 0),
    ('P_HiText', 21, 'VRSTICA', 'Vrstica etikete:', 1, 450, 11, NULL, 160, 3, NULL, NULL, 0, '##0', 0, '1', 0, 1, NULL, NULL, NULL, 0)
GO
IF NOT EXISTS (SELECT * FROM TISK_OVOJNICA WHERE TIP = 'P_CheckBox1')
INSERT INTO TISK_OVOJNICA (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP]) VALUES
    ('P_CheckBoxGroupBox1', 1, 'Usmeritev papirja', NULL, 10, 280),
    ('P_CheckBox1', 1, 'Ležeče', 'TISK_OVOJ_LANDSCAPE', 0, 0)
GO
IF NOT EXISTS (SELECT * FROM TISK_OVOJNICA WHERE TIP = 'P_Button')
INSERT INTO TISK_OVOJNICA (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Tiskaj'),
    ('P_Button', 2, 'Prekini')
GO
-- I_SIFRANT: the print-settings grid and its row editor (SifrantPrintanje._Nastavitev_SifrantPrintanje,
-- _Popravi_Nastavitev_SifrantPrintanje); IZPIS holds DA or NE there.
EXEC _NovaTabelaSlovarja 'I_SIFRANT'
GO
IF NOT EXISTS (SELECT * FROM I_SIFRANT WHERE TIP = 'P_Button')
INSERT INTO I_SIFRANT (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Shrani'),
    ('P_Button', 2, 'Prekini'),
    ('V_Button', 1, 'Shrani'),
    ('V_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM I_SIFRANT WHERE TIP = 'V_HiText')
INSERT INTO I_SIFRANT (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], TAB, SIRINAOPISA, MAXDOLZINA, SIRINAVNOSA, SIRINAOPISAPOLJA, HEIGHT, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, [VISIBLE], SIFRANT, VRNIPOLJE, VRNIOPIS, DOVOLINOVOSIFRO) VALUES
    ('V_HiText', 1, 'POLJE', 'Polje:', 0, 10, 1, NULL, 110, 30, NULL, NULL, 0, NULL, NULL, NULL, 0, 0, NULL, NULL, NULL, 0),
    ('V_HiText', 2, 'OPIS', 'Naslov stolpca:', 0, 10, 2, NULL, 110, 40, NULL, NULL, 0, NULL, NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('V_HiText', 3, 'IZPIS', 'Izpis (DA/NE):', 0, 10, 3, NULL, 110, 2, NULL, NULL, 0, '>', NULL, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('V_HiText', 4, 'PROCENT', 'Širina (%):', 1, 10, 4, NULL, 110, 3, NULL, NULL, 0, '##0', 0, NULL, 0, 1, NULL, NULL, NULL, 0),
    ('V_HiText', 5, 'I_ZAP', 'Zaporedje:', 1, 10, 5, NULL, 110, 3, NULL, NULL, 0, '##0', 0, NULL, 0, 1, NULL, NULL, NULL, 0)
GO
-- RTFDIC: the rich-text zoom (SifrantF4._objZoom_Click: Z_ rows; the text is the form's own rich-text box)
-- and the table picker Ostalo._VrniTabelo (P_ rows; the n-th option gives n columns).
EXEC _NovaTabelaSlovarja 'RTFDIC'
GO
IF NOT EXISTS (SELECT * FROM RTFDIC WHERE TIP = 'Z_Forma')
INSERT INTO RTFDIC (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('Z_Forma', 1, 'Urejanje besedila', 900, 600),
    ('P_Forma', 1, 'Vstavi tabelo', 420, 260)
GO
IF NOT EXISTS (SELECT * FROM RTFDIC WHERE TIP = 'Z_Button')
INSERT INTO RTFDIC (TIP, ZAPST, OPIS) VALUES
    ('Z_Button', 1, 'Shrani'),
    ('Z_Button', 2, 'Prekini'),
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM RTFDIC WHERE TIP = 'P_RadioButton1')
INSERT INTO RTFDIC (TIP, ZAPST, OPIS, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_RadioButtonGroupBox1', 1, 'Število stolpcev', 10, 10, NULL),
    ('P_RadioButton1', 1, '1 stolpec', 0, 0, '1'),
    ('P_RadioButton1', 2, '2 stolpca', 0, 0, NULL),
    ('P_RadioButton1', 3, '3 stolpci', 0, 0, NULL),
    ('P_RadioButton1', 4, '4 stolpci', 0, 0, NULL),
    ('P_CheckBoxGroupBox2', 1, 'Robovi', 200, 10, NULL),
    ('P_CheckBox2', 1, 'Sivi robovi', 0, 0, NULL)
GO
