-- Dictionary database ("D"): the dictionary reports and charts. Each report or chart
-- has its own table with the columns of every dictionary table (05_sifranti.CYNOTIADIC.sql); DATAFIELD
-- is longer here, as it holds the condition a field adds to the WHERE.
-- P_Forma: size and title of the conditions form (PreglediPogoji).
-- P_HiText: one condition field per row; DATAFIELD is the condition with <<vrednost>> for the typed
--   value (mDic._Skupni_pogoj); a date field (NUMBERFORMAT dd.MM.yyyy) puts its value in as 'yyyymmdd',
--   so its condition has no quotes; DEFAULTVREDNOST DATE = today, DATEPRVI = 1 January.
-- P_CheckBoxN / P_CheckBoxGroupBoxN: a checked box adds its DATAFIELD to the WHERE (an empty one adds
--   nothing and only serves as a flag for the chart launchers); P_RadioButtonN: DATAFIELD
--   "<<ORDER>> column" sets the order; DEFAULTVREDNOST marks the one checked.
-- P_Button: Naprej / Prekini (the launchers compare these captions).
-- PTP_ITERACIJA / PTH_ITERACIJA / PTV_ITERACIJA (HiBrowseIzpisPoDICu._Inicializacija): the program-info
--   row, the header row (#FIELD# in the layout; here the company and the totals) and the report rows
--   (!FIELD); <<Wpogoj>> takes the WHERE from the form, C_ORDERBY the order (<<BREZORDER>> none).
-- PQ: a per-user view OPIS+user (mDic._Naredi_Qdef); PT: a per-user table OPIS+user made by the
--   statement (mDic._Naredi_TabDef); PG: the chart's data (GrafiForma): ZAPST 1 the plain chart (it
--   reads the PQ view or PT table), ZAPST 2 the chart by warehouse (the check box of the launcher),
--   <<pogoj>> taking " and " + the WHERE; its first column labels the bars, a text second column
--   names the series of the third.
-- P_SIFRBLAG: items with price, stock and stock value (BLAGO, BLAGOLOC).
EXEC _NovaTabelaSlovarja 'P_SIFRBLAG'
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG WHERE TIP = 'P_Forma')
INSERT INTO P_SIFRBLAG (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Pregled blaga', 600, 330)
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG WHERE TIP = 'P_HiText')
INSERT INTO P_SIFRBLAG (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 'b.GRUPA=''<<vrednost>>''', 'Grupa:', 0, 10, 1, 130, 7, 200, '>', NULL, 'GRUPEB', 'SIFRA', 'NAZIV'),
    ('P_HiText', 2, 'b.NAZIV LIKE ''%<<vrednost>>%''', 'Naziv vsebuje:', 0, 10, 2, 130, 30, NULL, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG WHERE TIP = 'P_CheckBox1')
INSERT INTO P_SIFRBLAG (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_CheckBoxGroupBox1', 1, 'Izbor', NULL, 10, 70, NULL),
    ('P_CheckBox1', 1, 'Samo aktivni artikli', 'b.AKTIVNA<>0', 0, 0, NULL),
    ('P_CheckBox1', 2, 'Samo artikli z zalogo', 'COALESCE(l.ZALOGACELA,0)<>0', 0, 0, NULL),
    ('P_RadioButtonGroupBox1', 1, 'Razvrsti po', NULL, 280, 70, NULL),
    ('P_RadioButton1', 1, 'Šifri', '<<ORDER>> b.SIFRABLAGA', 0, 0, '1'),
    ('P_RadioButton1', 2, 'Nazivu', '<<ORDER>> b.NAZIV', 0, 0, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG WHERE TIP = 'P_Button')
INSERT INTO P_SIFRBLAG (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_SIFRBLAG WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_SIFRBLAG (TIP, ZAPST, OPIS, C_SELECT, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'Podjetje', 'SELECT NAZIV AS PODJETJE, NASLOV, POSTA, KRAJ FROM PROGINF', NULL),
    ('PTH_ITERACIJA', 1, 'Podjetje in skupaj',
     'SELECT p.NAZIV AS PODJETJE, p.KRAJ, t.STEVILO, t.ZALOGA, t.VREDNOST FROM PROGINF p CROSS JOIN (SELECT COUNT(*) AS STEVILO, SUM(COALESCE(l.ZALOGACELA,0)) AS ZALOGA, SUM(b.CENIK1*COALESCE(l.ZALOGACELA,0)) AS VREDNOST FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL=b.SIFRABLAGA WHERE 1=1 <<Wpogoj>>) t',
     '<<BREZORDER>>'),
    ('PTV_ITERACIJA', 1, 'Artikli',
     'SELECT LTRIM(b.SIFRABLAGA) AS SIFRA, b.NAZIV, b.ME, b.GRUPA, b.CENIK1, COALESCE(l.ZALOGACELA,0) AS ZALOGA, b.CENIK1*COALESCE(l.ZALOGACELA,0) AS VREDNOST FROM BLAGO b LEFT JOIN BLAGOLOC l ON l.SIFRABLAGAL=b.SIFRABLAGA WHERE 1=1 <<Wpogoj>>',
     'ORDER BY b.SIFRABLAGA')
GO
-- P_SUPERRABAT: the super rebates of customers (STRANKA_SUPERRABATI) against their delivered sales
-- in the rebate's period (DOBAVNICA, SKUPAJDOB): the rebate is PROCENT of the sales once they reach PRAG.
EXEC _NovaTabelaSlovarja 'P_SUPERRABAT'
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT WHERE TIP = 'P_Forma')
INSERT INTO P_SUPERRABAT (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Pregled obračuna super rabatov', 600, 330)
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT WHERE TIP = 'P_HiText')
INSERT INTO P_SUPERRABAT (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 'LTRIM(r.STRANKA)=LTRIM(''<<vrednost>>'')', 'Stranka (šifra):', 0, 10, 1, 150, 8, NULL, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'st.NAZIV1 LIKE ''%<<vrednost>>%''', 'Naziv stranke vsebuje:', 0, 10, 2, 150, 30, NULL, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'r.DATUMOD<=<<vrednost>> AND r.DATUMDO>=<<vrednost>>', 'Velja na dan:', 0, 10, 3, 150, 10, NULL, 'dd.MM.yy', NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT WHERE TIP = 'P_CheckBox1')
INSERT INTO P_SUPERRABAT (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_CheckBoxGroupBox1', 1, 'Izbor', NULL, 10, 90, NULL),
    ('P_CheckBox1', 1, 'Samo aktivne stranke', 'st.AKTIVNA<>0', 0, 0, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT WHERE TIP = 'P_Button')
INSERT INTO P_SUPERRABAT (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_SUPERRABAT WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_SUPERRABAT (TIP, ZAPST, OPIS, C_SELECT, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'Podjetje', 'SELECT NAZIV AS PODJETJE, NASLOV, POSTA, KRAJ FROM PROGINF', NULL),
    ('PTH_ITERACIJA', 1, 'Podjetje in skupaj',
     'SELECT p.NAZIV AS PODJETJE, p.KRAJ, t.PROMET, t.RABAT FROM PROGINF p CROSS JOIN (SELECT SUM(x.PROMET) AS PROMET, SUM(x.RABAT) AS RABAT FROM (SELECT r.SIFRA_RABATA, r.PRAG, r.PROCENT, COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0) AS PROMET, CASE WHEN COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0)>=r.PRAG THEN ROUND(COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0)*r.PROCENT/100,2) ELSE 0 END AS RABAT FROM STRANKA_SUPERRABATI r LEFT JOIN STRANKE st ON st.SIFRA=r.STRANKA LEFT JOIN DOBAVNICA d ON d.STRANKA=r.STRANKA AND d.DATUM>=r.DATUMOD AND d.DATUM<=r.DATUMDO LEFT JOIN SKUPAJDOB s ON s.STEVILKA=d.STEVILKA WHERE 1=1 <<Wpogoj>> GROUP BY r.SIFRA_RABATA, r.PRAG, r.PROCENT) x) t',
     '<<BREZORDER>>'),
    ('PTV_ITERACIJA', 1, 'Super rabati',
     'SELECT LTRIM(r.SIFRA_RABATA) AS SIFRA, LTRIM(r.STRANKA) AS STRANKA, st.NAZIV1, r.NAZIV, r.DATUMOD, r.DATUMDO, r.PRAG, r.PROCENT, COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0) AS PROMET, CASE WHEN COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0)>=r.PRAG THEN ROUND(COALESCE(SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100),0)*r.PROCENT/100,2) ELSE 0 END AS RABAT FROM STRANKA_SUPERRABATI r LEFT JOIN STRANKE st ON st.SIFRA=r.STRANKA LEFT JOIN DOBAVNICA d ON d.STRANKA=r.STRANKA AND d.DATUM>=r.DATUMOD AND d.DATUM<=r.DATUMDO LEFT JOIN SKUPAJDOB s ON s.STEVILKA=d.STEVILKA WHERE 1=1 <<Wpogoj>> GROUP BY r.SIFRA_RABATA, r.STRANKA, st.NAZIV1, r.NAZIV, r.DATUMOD, r.DATUMDO, r.PRAG, r.PROCENT',
     'ORDER BY r.STRANKA, r.SIFRA_RABATA')
GO
-- P_PRODAJEGRAF: the sales chart (Grafi._ProdajaGrafi): delivered sales (SKUPAJDOB, DOBAVNICA). The
-- first two fields are the date range the launcher reads; P_CheckBox2 is its "by warehouse" flag.
EXEC _NovaTabelaSlovarja 'P_PRODAJEGRAF'
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'P_Forma')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Graf prodaje', 560, 330)
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'P_HiText')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 's.DATUM>=<<vrednost>>', 'Datum od:', 0, 10, 1, 130, 10, NULL, 'dd.MM.yyyy', 'DATEPRVI', NULL, NULL, NULL),
    ('P_HiText', 2, 's.DATUM<=<<vrednost>>', 'Datum do:', 0, 10, 2, 130, 10, NULL, 'dd.MM.yyyy', 'DATE', NULL, NULL, NULL),
    ('P_HiText', 3, 'b.GRUPA=''<<vrednost>>''', 'Grupa:', 0, 10, 3, 130, 7, 200, '>', NULL, 'GRUPEB', 'SIFRA', 'NAZIV'),
    ('P_HiText', 4, 'LTRIM(d.STRANKA)=LTRIM(''<<vrednost>>'')', 'Stranka (šifra):', 0, 10, 4, 130, 8, NULL, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'P_CheckBox2')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_CheckBoxGroupBox2', 1, 'Prikaz', NULL, 10, 110, NULL),
    ('P_CheckBox2', 1, 'Po skladiščih', NULL, 0, 0, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'P_Button')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'PQ')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PQ', 1, 'QP_PRODAJA',
     'SELECT s.DATUM, s.SIFRABLAGA, b.NAZIV, b.GRUPA, s.SKLAD1, d.STRANKA, s.KOLICINA, s.PRODCENA, s.POPUST, s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100 AS VREDNOST FROM SKUPAJDOB s INNER JOIN DOBAVNICA d ON d.STEVILKA=s.STEVILKA LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA WHERE 1=1 <<Wpogoj>>')
GO
IF NOT EXISTS (SELECT * FROM P_PRODAJEGRAF WHERE TIP = 'PG')
INSERT INTO P_PRODAJEGRAF (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PG', 1, 'Prodaja po mesecih',
     'SELECT MONTH(DATUM) AS MESEC, SUM(VREDNOST) AS PRODAJA FROM QP_PRODAJA<<uporabnik>> GROUP BY MONTH(DATUM) ORDER BY MONTH(DATUM)'),
    ('PG', 2, 'Prodaja po mesecih in skladiščih',
     'SELECT MONTH(s.DATUM) AS MESEC, k.NAZIV AS SKLADISCE, SUM(s.KOLICINA*s.PRODCENA*(100-s.POPUST)/100) AS PRODAJA FROM SKUPAJDOB s INNER JOIN DOBAVNICA d ON d.STEVILKA=s.STEVILKA LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA LEFT JOIN SKLAD k ON k.SIFRA=s.SKLAD1 WHERE 1=1 <<pogoj>> GROUP BY MONTH(s.DATUM), k.NAZIV ORDER BY MONTH(s.DATUM), k.NAZIV')
GO
-- ZALOGAGRAF: the stock chart (Grafi._ZalogaGrafi): stock value by item group on a day, from the
-- receipts and issues in SKUPAJ. The second field is the day the launcher reads.
EXEC _NovaTabelaSlovarja 'ZALOGAGRAF'
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'P_Forma')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Graf zaloge', 560, 300)
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'P_HiText')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 'b.GRUPA=''<<vrednost>>''', 'Grupa:', 0, 10, 1, 130, 7, 200, '>', NULL, 'GRUPEB', 'SIFRA', 'NAZIV'),
    ('P_HiText', 2, 's.DATUM<=<<vrednost>>', 'Zaloga na dan:', 0, 10, 2, 130, 10, NULL, 'dd.MM.yyyy', 'DATE', NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'P_CheckBox1')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_CheckBoxGroupBox1', 1, 'Prikaz', NULL, 10, 70, NULL),
    ('P_CheckBox1', 1, 'Po skladiščih', NULL, 0, 0, NULL)
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'P_Button')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'PQ')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PQ', 1, 'QZ_ZALOGA',
     'SELECT s.SIFRABLAGA, b.NAZIV, b.GRUPA, s.SKLAD1, (CASE WHEN s.TIPAKCIJE=''D'' THEN 1 ELSE -1 END)*s.KOLICINA AS KOLICINA, (CASE WHEN s.TIPAKCIJE=''D'' THEN 1 ELSE -1 END)*s.KOLICINA*s.NABCENA AS VREDNOST FROM SKUPAJ s LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA WHERE 1=1 <<Wpogoj>>')
GO
IF NOT EXISTS (SELECT * FROM ZALOGAGRAF WHERE TIP = 'PG')
INSERT INTO ZALOGAGRAF (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PG', 1, 'Vrednost zaloge po grupah',
     'SELECT GRUPA, SUM(VREDNOST) AS ZALOGA FROM QZ_ZALOGA<<uporabnik>> GROUP BY GRUPA ORDER BY GRUPA'),
    ('PG', 2, 'Vrednost zaloge po grupah in skladiščih',
     'SELECT b.GRUPA, k.NAZIV AS SKLADISCE, SUM((CASE WHEN s.TIPAKCIJE=''D'' THEN 1 ELSE -1 END)*s.KOLICINA*s.NABCENA) AS ZALOGA FROM SKUPAJ s LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA LEFT JOIN SKLAD k ON k.SIFRA=s.SKLAD1 WHERE 1=1 <<pogoj>> GROUP BY b.GRUPA, k.NAZIV ORDER BY b.GRUPA, k.NAZIV')
GO
-- P_PREJEMMOPT: the purchase chart (Grafi._NabavaGrafi): receipts in SKUPAJ; unchecked, the launcher
-- builds the per-user table of the PT row, which the first chart reads.
EXEC _NovaTabelaSlovarja 'P_PREJEMMOPT'
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'P_Forma')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Graf nabave', 560, 390)
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'P_HiText')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 's.DATUM>=<<vrednost>>', 'Datum od:', 0, 10, 1, 130, 10, NULL, 'dd.MM.yyyy', 'DATEPRVI', NULL, NULL, NULL),
    ('P_HiText', 2, 's.DATUM<=<<vrednost>>', 'Datum do:', 0, 10, 2, 130, 10, NULL, 'dd.MM.yyyy', 'DATE', NULL, NULL, NULL),
    ('P_HiText', 3, 'b.GRUPA=''<<vrednost>>''', 'Grupa:', 0, 10, 3, 130, 7, 200, '>', NULL, 'GRUPEB', 'SIFRA', 'NAZIV')
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'P_CheckBoxGraf2')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, OPIS, DATAFIELD, [LEFT], [TOP], DEFAULTVREDNOST) VALUES
    ('P_CheckBoxGrafGroupBox2', 1, 'Prikaz', NULL, 10, 90, NULL),
    ('P_CheckBoxGraf2', 1, 'Po skladiščih', NULL, 0, 0, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'P_Button')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'PT')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PT', 1, 'TP_PREJEMM',
     'SELECT s.DATUM, s.SIFRABLAGA, b.GRUPA, s.SKLAD1, s.KOLICINA, s.NABCENA, s.KOLICINA*s.NABCENA AS VREDNOST INTO TP_PREJEMM<<uporabnik>> FROM SKUPAJ s LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA WHERE s.TIPAKCIJE=''D'' <<Wpogoj>>')
GO
IF NOT EXISTS (SELECT * FROM P_PREJEMMOPT WHERE TIP = 'PG')
INSERT INTO P_PREJEMMOPT (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PG', 1, 'Nabava po mesecih in grupah',
     'SELECT MONTH(DATUM) AS MESEC, GRUPA, SUM(VREDNOST) AS NABAVA FROM TP_PREJEMM<<uporabnik>> GROUP BY MONTH(DATUM), GRUPA ORDER BY MONTH(DATUM), GRUPA'),
    ('PG', 2, 'Nabava po mesecih in skladiščih',
     'SELECT MONTH(s.DATUM) AS MESEC, k.NAZIV AS SKLADISCE, SUM(s.KOLICINA*s.NABCENA) AS NABAVA FROM SKUPAJ s LEFT JOIN BLAGO b ON b.SIFRABLAGA=s.SIFRABLAGA LEFT JOIN SKLAD k ON k.SIFRA=s.SKLAD1 WHERE s.TIPAKCIJE=''D'' <<pogoj>> GROUP BY MONTH(s.DATUM), k.NAZIV ORDER BY MONTH(s.DATUM), k.NAZIV')
GO
-- GRUPEB: the picker of the item-group condition fields (HiText opens SifrantF3All over it).
EXEC _NovaTabelaSlovarja 'GRUPEB'
GO
IF NOT EXISTS (SELECT * FROM GRUPEB WHERE TIP = 'F3_Forma')
INSERT INTO GRUPEB (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('F3_Forma', 1, 'Pregled', 'SELECT * FROM GRUPEB')
GO
IF NOT EXISTS (SELECT * FROM GRUPEB WHERE TIP = 'F3_Stolpec')
INSERT INTO GRUPEB (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT) VALUES
    ('F3_Stolpec', 1, 'SIFRA', 'Šifra', 80, 0),
    ('F3_Stolpec', 2, 'NAZIV', 'Naziv', 250, 0)
GO
-- P_KNJGRAF: the bookkeeping chart (Grafi._GrafiKnj, menu GRAFIKNJ): debit and credit of the
-- journal (KNJ) by period for the accounts and year typed in; no check box, the PG row reads KNJ.
EXEC _NovaTabelaSlovarja 'P_KNJGRAF'
GO
IF NOT EXISTS (SELECT * FROM P_KNJGRAF WHERE TIP = 'P_Forma')
INSERT INTO P_KNJGRAF (TIP, ZAPST, OPIS, WIDTH, HEIGHT) VALUES
    ('P_Forma', 1, 'Promet kontov po obdobjih', 560, 260)
GO
IF NOT EXISTS (SELECT * FROM P_KNJGRAF WHERE TIP = 'P_HiText')
INSERT INTO P_KNJGRAF (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, DEFAULTVREDNOST, SIFRANT, VRNIPOLJE, VRNIOPIS) VALUES
    ('P_HiText', 1, 'k.Konto LIKE ''<<vrednost>>%''', 'Konto se začne z:', 0, 10, 1, 130, 8, NULL, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'k.Leto=<<vrednost>>', 'Leto:', 0, 10, 2, 130, 4, NULL, NULL, '<<LETOGK>>', NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_KNJGRAF WHERE TIP = 'P_Button')
INSERT INTO P_KNJGRAF (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_KNJGRAF WHERE TIP = 'PG')
INSERT INTO P_KNJGRAF (TIP, ZAPST, OPIS, C_SELECT) VALUES
    ('PG', 1, 'Promet kontov po obdobjih',
     'SELECT k.Obdobje AS OBDOBJE, SUM(k.Breme) AS BREME, SUM(k.Dobro) AS DOBRO FROM KNJ k WHERE 1=1 <<pogoj>> GROUP BY k.Obdobje ORDER BY k.Obdobje')
GO
IF NOT EXISTS (SELECT * FROM MENU WHERE IME = 'GRAFIKNJ')
INSERT INTO MENU VALUES ('GRAFIKNJ', 'Graf knjigovodstva', 'PREGLEDI', 6, '', 1, 0, 1, 0, 0)
GO
