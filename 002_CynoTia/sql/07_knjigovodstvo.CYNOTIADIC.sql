-- Dictionary database ("D"): the forms of the bookkeeping, in the columns of every
-- dictionary table (05_sifranti.CYNOTIADIC.sql). Reports (P_*, run by PreglediProcedure._pregled):
-- P_Forma, P_HiText (a datafield holding <<name>> is a condition: the field's value replaces the
-- token and the text joins the WHERE), P_Button, P1_Forma/P2_Forma (the FROM/WHERE part the
-- Knjigovodstvo routine puts after its own SELECT: "SELECT <<pogoj>>" with c_where "WHERE 1=1";
-- [[i;j]] leaves out the conditions of fields i and j), PTP_ITERACIJA/PTH_ITERACIJA (the header row: PROGINF)
-- and PTV_ITERACIJA (the report's rows). Defaults <<LETOGK>> are the working year. Dialogs of the
-- KnjSplosna/PreglediPogoji forms: the datafields are the names the code reads with _VAR; a
-- pressed button leaves its caption in Tag, which the code compares (Naprej, Prekini, Shrani,
-- Označi, Kopiraj). Grid forms (Virmani, Kompenzacije): F3_Forma (title, size, c_select, sifrant),
-- F3_Stolpec, F3_Button; the payment-order editor (mDic._SifgetNoviF4): F4_Forma, F4_Polje, F4_Button.
-- Book of received invoices: work table ODBDDVTXT<user> from Vhod (Knjigovodstvo._TabODBDDVTXT).
EXEC _NovaTabelaSlovarja 'P_ODBDDVTXT'
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'P_Forma')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Knjiga prejetih računov', 520, 260, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'P_HiText')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'OD.Kaj=''<<Kaj>>''', 'Vrsta (V, A, E, U):', 0, 10, 1, 160, 1, NULL, '>', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'OD.Leto=<<Leto>>', 'Leto:', 0, 10, 2, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'OdDavcnoObd', 'Od davčnega obdobja:', 0, 10, 3, 160, 2, NULL, NULL, NULL, '1', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'DoDavcnoObd', 'Do davčnega obdobja:', 0, 10, 4, 160, 2, NULL, NULL, NULL, '12', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'P_Button')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'P1_Forma')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('P1_Forma', 1, 'SELECT <<pogoj>>', 'WHERE 1=1', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'P2_Forma')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('P2_Forma', 1, 'SELECT <<pogoj>>', 'WHERE 1=1', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'PTP_ITERACIJA')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'PTH_ITERACIJA')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTH_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_ODBDDVTXT WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_ODBDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTV_ITERACIJA', 1, 'SELECT * FROM ODBDDVTXT<<uporabnik>> ORDER BY DavcnoObd, Dur, Sklic', NULL, NULL)
GO
-- Book of issued invoices: work table OBRDDVTXT<user> from Izhod and the self-taxed rows of Vhod (_TabOBRDDVTXT).
EXEC _NovaTabelaSlovarja 'P_OBRDDVTXT'
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'P_Forma')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Knjiga izdanih računov', 520, 260, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'P_HiText')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'OB.Kaj=''<<Kaj>>''', 'Vrsta (I, A, V, E):', 0, 10, 1, 160, 1, NULL, '>', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'OB.Leto=<<Leto>>', 'Leto:', 0, 10, 2, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'OB.Dur>=#<<OdDur>>#', 'Od datuma:', 0, 10, 3, 160, 10, NULL, 'dd.MM.yyyy', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'OB.Dur<=#<<DoDur>>#', 'Do datuma:', 0, 10, 4, 160, 10, NULL, 'dd.MM.yyyy', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'P_Button')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'P1_Forma')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('P1_Forma', 1, 'SELECT <<pogoj>>', 'WHERE 1=1', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'P2_Forma')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('P2_Forma', 1, 'SELECT <<pogoj>>', 'WHERE 1=1 [[2;3]]', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'PTP_ITERACIJA')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'PTH_ITERACIJA')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTH_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_OBRDDVTXT WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_OBRDDVTXT (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTV_ITERACIJA', 1, 'SELECT * FROM OBRDDVTXT<<uporabnik>> ORDER BY DavcnoObd, Dur, Sklic', NULL, NULL)
GO
-- The DDV-O form (Knjigovodstvo._KontroleDDV08): field n (ZAPST n, from 0) is the n-th box of the form; boxes 6-23 take c_select + " WHERE 1=1 AND " + c_where with the year and the months of the form.
EXEC _NovaTabelaSlovarja 'P_DDVIZP'
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP WHERE TIP = 'P_Forma')
INSERT INTO P_DDVIZP (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Obrazec DDV-O', 900, 520, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP WHERE TIP = 'P_HiText')
INSERT INTO P_DDVIZP (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 0, 'Leto', 'Leto:', 0, 10, 1, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 1, 'ZacMesec', 'Od meseca:', 0, 10, 2, 160, 2, NULL, NULL, NULL, '1', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'KonMesec', 'Do meseca:', 0, 10, 3, 160, 2, NULL, NULL, NULL, '3', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'DatumOddaje', 'Datum oddaje:', 0, 10, 4, 160, 10, NULL, 'dd.MM.yyyy', NULL, 'DATE', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'OdgOseba', 'Odgovorna oseba:', 0, 10, 5, 160, 25, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'Opomba', 'Opomba:', 0, 10, 6, 160, 40, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 6, 'DOBAVE', '11 Dobave blaga in storitev:', 1, 10, 8, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OsnZN+OsnZV+OsnKN+OsnKV) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 7, 'DOBAVEEU', '11a Dobave v druge države članice:', 1, 10, 9, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OproscenEU) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 8, 'IZVOZ', '12 Izvoz:', 1, 10, 10, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(Izvoz) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 9, 'OPROSCENE', '13 Oproščene dobave:', 1, 10, 11, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(Oprosti) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 10, 'OBR22', '21 Obračunani DDV 22 %:', 1, 10, 12, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(ZavV+KonV) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 11, 'OBR95', '22 Obračunani DDV 9,5 %:', 1, 10, 13, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(ZavN+KonN) As vsota FROM Izhod', '1=1'),
    ('P_HiText', 12, 'OBRPBS', '23 DDV od pridobitev blaga iz EU:', 1, 10, 14, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(EUN+EUV) As vsota FROM Vhod', 'Kaj=''E'''),
    ('P_HiText', 13, 'OBRDDVUVZ', '24 DDV od prejetih storitev (samoobdavčitev):', 1, 10, 15, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(TujN+TujV) As vsota FROM Vhod', 'Kaj<>''E'''),
    ('P_HiText', 14, 'PRIDOBBLGEU', '31 Pridobitve blaga iz EU:', 1, 10, 16, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(ZDDV) As vsota FROM Vhod', 'Kaj=''E'''),
    ('P_HiText', 15, 'NABBLGSTRUVZ', '32 Nabave blaga in storitev:', 1, 450, 8, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OsnN+OsnV) As vsota FROM Vhod', 'Kaj=''V'''),
    ('P_HiText', 16, 'NEPREMICNINE', '33 Nabave nepremičnin:', 1, 450, 9, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OsnN+OsnV) As vsota FROM Vhod', 'Info=''NE'''),
    ('P_HiText', 17, 'OS', '34 Nabave drugih osnovnih sredstev:', 1, 450, 10, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OsnN+OsnV) As vsota FROM Vhod', 'Info=''O'''),
    ('P_HiText', 18, 'OPROSCENENAB', '35 Oproščene nabave:', 1, 450, 11, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(BrezDDV) As vsota FROM Vhod', '1=1'),
    ('P_HiText', 19, 'ODB20', '41 Odbitni DDV 22 %:', 1, 450, 12, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(DomV) As vsota FROM Vhod', '1=1'),
    ('P_HiText', 20, 'ODB85', '42 Odbitni DDV 9,5 %:', 1, 450, 13, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(DomN) As vsota FROM Vhod', '1=1'),
    ('P_HiText', 21, 'ODBPAV', '43 Odbitni DDV od pavšalnega nadomestila:', 1, 450, 14, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(Pav) As vsota FROM Vhod', '1=1'),
    ('P_HiText', 22, 'EUN', '44 Odbitni DDV od pridobitev iz EU 9,5 %:', 1, 450, 15, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OdbEUN) As vsota FROM Vhod', 'Kaj=''E'''),
    ('P_HiText', 23, 'EUV', '45 Odbitni DDV od pridobitev iz EU 22 %:', 1, 450, 16, 290, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, 'SELECT SUM(OdbEUV) As vsota FROM Vhod', 'Kaj=''E''')
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP WHERE TIP = 'P_Button')
INSERT INTO P_DDVIZP (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP WHERE TIP = 'PTP_ITERACIJA')
INSERT INTO P_DDVIZP (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_DDVIZP WHERE TIP = 'PTH_ITERACIJA')
INSERT INTO P_DDVIZP (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTH_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
-- Payment-delay analysis (Knjigovodstvo._TabPMTZVALUTACIJO): P1_FORMA is the open-item query over Knj k; its WHERE part (conditions on k.) is reused for the per-customer sums; P_RadioButton2 picks all, open or overdue items.
EXEC _NovaTabelaSlovarja 'P_PMTZVALUTACIJO'
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P_Forma')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Analiza zamud plačil', 560, 330, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P_HiText')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'k.Leto=<<Leto>>', 'Leto:', 0, 10, 1, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'k.Konto LIKE ''<<Konto>>%''', 'Konto (začetek):', 0, 10, 2, 160, 8, NULL, NULL, NULL, '12', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'Saldo', 'Saldo najmanj:', 1, 10, 3, 160, 12, NULL, '###,##0.00', 2, '0', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'OdZamuda', 'Zamuda od dni:', 1, 10, 4, 160, 5, NULL, '###0', 0, '-999', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'DoZamuda', 'Zamuda do dni:', 1, 10, 5, 160, 5, NULL, '###0', 0, '9999', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P_RadioButtonGroupBox2')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, OPIS, [LEFT], [TOP]) VALUES
    ('P_RadioButtonGroupBox2', 1, 'Postavke', 10, 150)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P_RadioButton2')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, OPIS, DEFAULTVREDNOST) VALUES
    ('P_RadioButton2', 1, 'Vse postavke', NULL),
    ('P_RadioButton2', 2, 'Odprte postavke', '1'),
    ('P_RadioButton2', 3, 'Zapadle odprte postavke', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P_Button')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'P1_Forma')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('P1_Forma', 1, 'SELECT k.Stranka, k.Konto, k.Sklic, k.Breme, k.Dobro, k.Dur, k.Valuta FROM Knj k <<pogoj>>', 'WHERE k.Tip=''S''', NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'PTP_ITERACIJA')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'PTH_ITERACIJA')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTH_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PMTZVALUTACIJO WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_PMTZVALUTACIJO (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTV_ITERACIJA', 1, 'SELECT * FROM PMTZVALUTACIJO<<uporabnik>> ORDER BY Stranka', NULL, NULL)
GO
-- Financial statement from its definition (Knjigovodstvo.knj_IzracunKreiraneBilance): KreirajBil line Sifra, periods ZLeto/ZObdobje to KLeto/KObdobje; values into IzpBilance<user>.
EXEC _NovaTabelaSlovarja 'P_IZPBILANCE'
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'P_Forma')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Bilanca', 520, 330, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'P_HiText')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'Sifra=<<Sifra>>', 'Bilanca (šifra):', 0, 10, 1, 160, 3, NULL, NULL, NULL, '1', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'ZLeto', 'Od leta:', 0, 10, 2, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'ZObdobje', 'Od obdobja:', 0, 10, 3, 160, 2, NULL, NULL, NULL, '0', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'KLeto', 'Do leta:', 0, 10, 4, 160, 4, NULL, NULL, NULL, '<<LETOGK>>', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'KObdobje', 'Do obdobja:', 0, 10, 5, 160, 2, NULL, NULL, NULL, '12', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 6, 'A.Analitika>=''<<ZAnalitika>>''', 'Od analitike:', 0, 10, 6, 160, 7, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 7, 'A.Analitika<=''<<KAnalitika>>''', 'Do analitike:', 0, 10, 7, 160, 7, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 8, 'StDecMest', 'Decimalna mesta:', 0, 10, 8, 160, 1, NULL, NULL, NULL, '2', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 9, 'Faktor', 'Delitelj zneskov:', 0, 10, 9, 160, 6, NULL, NULL, NULL, '1', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'P_Button')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'PTP_ITERACIJA')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTP_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'PTH_ITERACIJA')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTH_ITERACIJA', 1, 'SELECT * FROM PROGINF', NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_IZPBILANCE WHERE TIP = 'PTV_ITERACIJA')
INSERT INTO P_IZPBILANCE (TIP, ZAPST, C_SELECT, C_WHERE, C_ORDERBY) VALUES
    ('PTV_ITERACIJA', 1, 'SELECT AOP, Besedilo, Vrednost, VrednostF FROM IzpBilance<<uporabnik>> ORDER BY AOP', NULL, NULL)
GO
-- Write-off of small differences (Knjigovodstvo._Parske): the conditions; the code presets the years, periods and the IZR_BRM/IZR_DBR accounts of the chart.
EXEC _NovaTabelaSlovarja 'P_PARSKE'
GO
IF NOT EXISTS (SELECT * FROM P_PARSKE WHERE TIP = 'P_Forma')
INSERT INTO P_PARSKE (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Knjiženje parskih razlik', 620, 400, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PARSKE WHERE TIP = 'P_HiText')
INSERT INTO P_PARSKE (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'ZLeto', 'Od leta:', 0, 10, 1, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'ZObdobje', 'Od obdobja:', 0, 10, 2, 160, 2, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'KLeto', 'Do leta:', 0, 10, 3, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'KObdobje', 'Do obdobja:', 0, 10, 4, 160, 2, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'Konto', 'Konto:', 0, 10, 5, 160, 8, 220, NULL, NULL, NULL, 0, 'KONTO<<_gsLetoGK>>', 'KONTO', 'NAZIV', NULL, NULL),
    ('P_HiText', 6, 'ZStranka', 'Od stranke:', 0, 10, 6, 160, 8, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 7, 'KStranka', 'Do stranke:', 0, 10, 7, 160, 8, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 8, 'Znesek', 'Razlika manjša od:', 1, 10, 8, 160, 12, NULL, '###,##0.00', 2, '1', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 9, 'ProtiKontoBreme', 'Protikonto (stroški):', 0, 10, 9, 160, 8, 220, NULL, NULL, NULL, 0, 'KONTO<<_gsLetoGK>>', 'KONTO', 'NAZIV', NULL, NULL),
    ('P_HiText', 10, 'ProtiKontoDobro', 'Protikonto (prihodki):', 0, 10, 10, 160, 8, 220, NULL, NULL, NULL, 0, 'KONTO<<_gsLetoGK>>', 'KONTO', 'NAZIV', NULL, NULL),
    ('P_HiText', 11, 'Besedilo', 'Besedilo:', 0, 10, 11, 160, 30, NULL, NULL, NULL, 'Odpis parskih razlik', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM P_PARSKE WHERE TIP = 'P_Button')
INSERT INTO P_PARSKE (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
-- The journal the write-off is posted to (KnjSplosna in Knjigovodstvo._Parske; Tag "Naprej" goes on).
EXEC _NovaTabelaSlovarja 'OdpriTem'
GO
IF NOT EXISTS (SELECT * FROM OdpriTem WHERE TIP = 'P_Forma')
INSERT INTO OdpriTem (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Odpri temeljnico', 460, 240, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM OdpriTem WHERE TIP = 'P_HiText')
INSERT INTO OdpriTem (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'Leto', 'Leto:', 0, 10, 1, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'Obdobje', 'Obdobje:', 0, 10, 2, 160, 2, NULL, NULL, NULL, '12', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'OznakaTem', 'Oznaka temeljnice:', 0, 10, 3, 160, 2, NULL, '>', NULL, 'PA', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'StevilkaTem', 'Številka temeljnice:', 0, 10, 4, 160, 4, NULL, NULL, NULL, '1', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'Knjizeno', 'Datum knjiženja:', 0, 10, 5, 160, 10, NULL, 'dd.MM.yyyy', NULL, 'DATE', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM OdpriTem WHERE TIP = 'P_Button')
INSERT INTO OdpriTem (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
-- Carry-over into a new year (Knjigovodstvo._PrenosNL_NET): the new year.
EXEC _NovaTabelaSlovarja 'PRENOSNL_NET'
GO
IF NOT EXISTS (SELECT * FROM PRENOSNL_NET WHERE TIP = 'P_Forma')
INSERT INTO PRENOSNL_NET (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Prenos v novo leto', 420, 160, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM PRENOSNL_NET WHERE TIP = 'P_HiText')
INSERT INTO PRENOSNL_NET (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'Leto', 'Novo leto:', 0, 10, 1, 160, 4, NULL, NULL, NULL, NULL, 1, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM PRENOSNL_NET WHERE TIP = 'P_Button')
INSERT INTO PRENOSNL_NET (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Prekini')
GO
-- Rename, move, merge, copy or mark a journal (Knjigovodstvo._ZamenjajTemelj): the Stara fields name the source, the Nova fields the target; radio option 2 works on posted journals (Knj), option 1 on open ones (KnjX).
EXEC _NovaTabelaSlovarja 'ZamenjajTemelj'
GO
IF NOT EXISTS (SELECT * FROM ZamenjajTemelj WHERE TIP = 'P_Forma')
INSERT INTO ZamenjajTemelj (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Urejanje temeljnic', 760, 400, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM ZamenjajTemelj WHERE TIP = 'P_HiText')
INSERT INTO ZamenjajTemelj (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'LetoStaraT', 'Leto:', 0, 10, 1, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'ObdobjeStaraTZ', 'Obdobje:', 0, 10, 2, 160, 2, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'OznakaStaraT', 'Oznaka temeljnice:', 0, 10, 3, 160, 2, NULL, '>', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'StevilkaStaraT', 'Številka temeljnice:', 0, 10, 4, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'PrvaZapSt', 'Označi do zap. št.:', 0, 10, 5, 160, 5, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 6, 'LetoNovaT', 'Novo leto:', 0, 380, 1, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 7, 'ObdobjeNovaTZ', 'Novo obdobje:', 0, 380, 2, 160, 2, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 8, 'OznakaNovaT', 'Nova oznaka:', 0, 380, 3, 160, 2, NULL, '>', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 9, 'StevilkaNovaT', 'Nova številka:', 0, 380, 4, 160, 4, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 10, 'DatumKnjizenja', 'Datum knjiženja kopije:', 0, 380, 5, 160, 10, NULL, 'dd.MM.yyyy', NULL, 'DATE', 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 11, 'DatumDUR', 'Datum DUR kopije:', 0, 380, 6, 160, 10, NULL, 'dd.MM.yyyy', NULL, 'DATE', 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM ZamenjajTemelj WHERE TIP = 'P_RadioButtonGroupBox1')
INSERT INTO ZamenjajTemelj (TIP, ZAPST, OPIS, [LEFT], [TOP]) VALUES
    ('P_RadioButtonGroupBox1', 1, 'Temeljnice', 10, 170)
GO
IF NOT EXISTS (SELECT * FROM ZamenjajTemelj WHERE TIP = 'P_RadioButton1')
INSERT INTO ZamenjajTemelj (TIP, ZAPST, OPIS, DEFAULTVREDNOST) VALUES
    ('P_RadioButton1', 1, 'Odprte temeljnice (KnjX)', NULL),
    ('P_RadioButton1', 2, 'Knjižene temeljnice (Knj)', '1')
GO
IF NOT EXISTS (SELECT * FROM ZamenjajTemelj WHERE TIP = 'P_Button')
INSERT INTO ZamenjajTemelj (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Naprej'),
    ('P_Button', 2, 'Označi'),
    ('P_Button', 3, 'Kopiraj'),
    ('P_Button', 4, 'Prekini')
GO
-- Company data (Knjigovodstvo._Uporabnik -> knj_KlicSplosneKnjForme mode NAZIVI): each datafield is a column of the one PROGINF row; ELEKT_PR is read from the user's NastNaziva.
EXEC _NovaTabelaSlovarja 'NAZIVI'
GO
IF NOT EXISTS (SELECT * FROM NAZIVI WHERE TIP = 'P_Forma')
INSERT INTO NAZIVI (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('P_Forma', 1, 'Podatki o podjetju', 760, 420, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM NAZIVI WHERE TIP = 'P_HiText')
INSERT INTO NAZIVI (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('P_HiText', 1, 'NAZIV1', 'Naziv:', 0, 10, 1, 160, 55, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 2, 'NAZIV2', 'Naziv 2:', 0, 10, 2, 160, 55, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 3, 'NASLOV', 'Naslov:', 0, 10, 3, 160, 40, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 4, 'POSTA', 'Pošta:', 0, 10, 4, 160, 10, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 5, 'KRAJ', 'Kraj:', 0, 10, 5, 160, 30, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 6, 'DAVCNA', 'Davčna številka:', 0, 10, 6, 160, 20, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 7, 'MAT_ST', 'Matična številka:', 0, 10, 7, 160, 13, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 8, 'TEL', 'Telefon:', 0, 10, 8, 160, 16, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 9, 'EMAIL', 'E-pošta:', 0, 10, 9, 160, 40, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 10, 'RACUN', 'Transakcijski račun:', 0, 10, 10, 160, 20, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 11, 'MES_ZAVEZANEC', 'Mesecev obdobja DDV:', 0, 10, 11, 160, 1, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('P_HiText', 12, 'ELEKT_PR', 'E-pošta za e-račune:', 0, 10, 12, 160, 50, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM NAZIVI WHERE TIP = 'P_Button')
INSERT INTO NAZIVI (TIP, ZAPST, OPIS) VALUES
    ('P_Button', 1, 'Shrani'),
    ('P_Button', 2, 'Prekini')
GO
-- Payment orders (Virmani._Virmani over table Virmani; editor mDic._SifgetNoviF4 keyed on ZAPST).
EXEC _NovaTabelaSlovarja 'VIRMANI'
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F3_Forma')
INSERT INTO VIRMANI (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('F3_Forma', 1, 'Virmani', 980, 450, 'SELECT * FROM VIRMANI ORDER BY ZapSt', 'VIRMANI')
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F3_Stolpec')
INSERT INTO VIRMANI (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_Stolpec', 1, 'ZapSt', 'Št.', 50, 1, NULL),
    ('F3_Stolpec', 2, 'Dur', 'Datum', 85, 0, 'dd.MM.yyyy'),
    ('F3_Stolpec', 3, 'Stranka', 'Stranka', 70, 0, NULL),
    ('F3_Stolpec', 4, 'Konto', 'Konto', 65, 0, NULL),
    ('F3_Stolpec', 5, 'Namen', 'Namen', 230, 0, NULL),
    ('F3_Stolpec', 6, 'Sklic', 'Sklic', 100, 0, NULL),
    ('F3_Stolpec', 7, 'TRR', 'Račun prejemnika', 150, 0, NULL),
    ('F3_Stolpec', 8, 'Vrednost', 'Znesek', 90, 1, '###,##0.00'),
    ('F3_Stolpec', 9, 'Valuta', 'Rok plačila', 85, 0, 'dd.MM.yyyy')
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F3_Button')
INSERT INTO VIRMANI (TIP, ZAPST, OPIS) VALUES
    ('F3_Button', 1, 'Nov'),
    ('F3_Button', 2, 'Popravi'),
    ('F3_Button', 3, 'Konec')
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F4_Forma')
INSERT INTO VIRMANI (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('F4_Forma', 1, 'Virman', 640, 480, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F4_Polje')
INSERT INTO VIRMANI (TIP, ZAPST, DATAFIELD, OPIS, ALIGNMENT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA, SIRINAOPISAPOLJA, NUMBERFORMAT, STEVDEC, DEFAULTVREDNOST, OBVEZNO, SIFRANT, VRNIPOLJE, VRNIOPIS, C_SELECT, C_WHERE) VALUES
    ('F4_Polje', 1, 'ZAPST', 'Zaporedna številka:', 0, 10, 1, 160, 6, NULL, NULL, NULL, NULL, 1, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 2, 'DUR', 'Datum:', 0, 10, 2, 160, 10, NULL, 'dd.MM.yyyy', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 3, 'STRANKA', 'Stranka:', 0, 10, 3, 160, 8, 220, NULL, NULL, NULL, 0, 'STRANKE', 'SIFRA', 'NAZIV1', NULL, NULL),
    ('F4_Polje', 4, 'KONTO', 'Konto:', 0, 10, 4, 160, 8, 220, NULL, NULL, NULL, 0, 'KONTO<<_gsLetoGK>>', 'KONTO', 'NAZIV', NULL, NULL),
    ('F4_Polje', 5, 'NAMEN', 'Namen:', 0, 10, 5, 160, 44, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 6, 'KODANAMENA', 'Koda namena:', 0, 10, 6, 160, 4, NULL, '>', NULL, 'GDSV', 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 7, 'SKLICMODEL', 'Model sklica:', 0, 10, 7, 160, 2, NULL, NULL, NULL, '00', 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 8, 'SKLIC', 'Sklic:', 0, 10, 8, 160, 17, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 9, 'TRR', 'Račun prejemnika:', 0, 10, 9, 160, 18, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 10, 'VREDNOST', 'Znesek:', 1, 10, 10, 160, 12, NULL, '###,##0.00', 2, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 11, 'DEVIZA', 'Valuta:', 0, 10, 11, 160, 3, NULL, '>', NULL, 'EUR', 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 12, 'VALUTA', 'Rok plačila:', 0, 10, 12, 160, 10, NULL, 'dd.MM.yyyy', NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL),
    ('F4_Polje', 13, 'OPIS', 'Opis:', 0, 10, 13, 160, 30, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM VIRMANI WHERE TIP = 'F4_Button')
INSERT INTO VIRMANI (TIP, ZAPST, OPIS) VALUES
    ('F4_Button', 1, 'Shrani'),
    ('F4_Button', 2, 'Prekini')
GO
-- Compensations (Kompenzacije): partners of the latest year in KNJ with both an open receivable (12) and an open liability (22); Znesek is the amount the two can offset.
EXEC _NovaTabelaSlovarja 'KOMPENZACIJE'
GO
IF NOT EXISTS (SELECT * FROM KOMPENZACIJE WHERE TIP = 'F3_Forma')
INSERT INTO KOMPENZACIJE (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('F3_Forma', 1, 'Kompenzacije', 760, 400, 'SELECT t.Stranka, t.Naziv, t.Terjatve, t.Obveznosti, CASE WHEN t.Terjatve < t.Obveznosti THEN t.Terjatve ELSE t.Obveznosti END AS Znesek FROM (SELECT k.Stranka, s.NAZIV1 AS Naziv, SUM(CASE WHEN k.Konto LIKE ''12%'' THEN k.Breme - k.Dobro ELSE 0 END) AS Terjatve, SUM(CASE WHEN k.Konto LIKE ''22%'' THEN k.Dobro - k.Breme ELSE 0 END) AS Obveznosti FROM KNJ k LEFT JOIN STRANKE s ON s.SIFRA = k.Stranka WHERE k.Tip = ''S'' AND k.Leto = (SELECT MAX(Leto) FROM KNJ) GROUP BY k.Stranka, s.NAZIV1) t WHERE t.Terjatve > 0 AND t.Obveznosti > 0 ORDER BY t.Stranka', NULL)
GO
IF NOT EXISTS (SELECT * FROM KOMPENZACIJE WHERE TIP = 'F3_Stolpec')
INSERT INTO KOMPENZACIJE (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_Stolpec', 1, 'Stranka', 'Stranka', 70, 0, NULL),
    ('F3_Stolpec', 2, 'Naziv', 'Naziv', 250, 0, NULL),
    ('F3_Stolpec', 3, 'Terjatve', 'Terjatve', 100, 1, '###,##0.00'),
    ('F3_Stolpec', 4, 'Obveznosti', 'Obveznosti', 100, 1, '###,##0.00'),
    ('F3_Stolpec', 5, 'Znesek', 'Za kompenzacijo', 110, 1, '###,##0.00')
GO
IF NOT EXISTS (SELECT * FROM KOMPENZACIJE WHERE TIP = 'F3_Button')
INSERT INTO KOMPENZACIJE (TIP, ZAPST, OPIS) VALUES
    ('F3_Button', 1, 'Konec')
GO
-- The chart of the working year as a code list: the F3 picker of the account fields (their sifrant KONTO<<_gsLetoGK>>).
EXEC _NovaTabelaSlovarja 'KONTO26'
GO
IF NOT EXISTS (SELECT * FROM KONTO26 WHERE TIP = 'F3_Forma')
INSERT INTO KONTO26 (TIP, ZAPST, OPIS, WIDTH, HEIGHT, C_SELECT, SIFRANT) VALUES
    ('F3_Forma', 1, 'Kontni plan', 640, 420, 'SELECT * FROM KONTO26 ORDER BY Konto', 'KONTO26')
GO
IF NOT EXISTS (SELECT * FROM KONTO26 WHERE TIP = 'F3_Stolpec')
INSERT INTO KONTO26 (TIP, ZAPST, DATAFIELD, OPIS, WIDTH, ALIGNMENT, NUMBERFORMAT) VALUES
    ('F3_Stolpec', 1, 'KONTO', 'Konto', 70, 0, NULL),
    ('F3_Stolpec', 2, 'Naziv', 'Naziv', 260, 0, NULL),
    ('F3_Stolpec', 3, 'Tip', 'Tip', 40, 0, NULL),
    ('F3_Stolpec', 4, 'Nacin', 'Način', 80, 0, NULL),
    ('F3_Stolpec', 5, 'Prenos', 'Prenos', 50, 0, NULL)
GO
-- NASTAVITVEUPORABNIKA: the user's settings of VRSTA 'OFFICE' in NASTAVITVE (mDic._AZUR_NASTAVITEV,
-- menu NASTAVITVEUPORABNIKA): a check box a setting, its DATAFIELD the setting's name.
EXEC _NovaTabelaSlovarja 'NASTAVITVEUPORABNIKA'
GO
IF NOT EXISTS (SELECT * FROM NASTAVITVEUPORABNIKA)
INSERT INTO NASTAVITVEUPORABNIKA (TIP, ZAPST, OPIS, DATAFIELD, WIDTH, HEIGHT, [LEFT], [TOP], SIRINAOPISA, MAXDOLZINA) VALUES
    ('P_Forma', 1, 'Nastavitve uporabnika', NULL, 420, 260, 0, 0, NULL, NULL),
    ('P_HiText', 1, 'Uporabnik:', 'UPORABNIK', 0, 0, 10, 1, 130, 3),
    ('P_CheckBoxGroupBox1', 1, 'Pisarniški programi', NULL, 0, 0, 10, 40, NULL, NULL),
    ('P_CheckBox1', 1, 'Office 2007', 'OFFICE2007', 0, 0, 0, 0, NULL, NULL),
    ('P_CheckBox1', 2, 'OpenOffice', 'OPENOFFICE', 0, 0, 0, 0, NULL, NULL),
    ('P_CheckBox1', 3, 'Pošiljanje pošte z Outlookom', 'OFFICEOUTLOOK', 0, 0, 0, 0, NULL, NULL),
    ('P_Button', 1, 'Shrani', NULL, 0, 0, 0, 0, NULL, NULL),
    ('P_Button', 2, 'Prekini', NULL, 0, 0, 0, 0, NULL, NULL)
GO
IF NOT EXISTS (SELECT * FROM MENU WHERE IME = 'NASTAVITVEUPORABNIKA')
INSERT INTO MENU VALUES ('NASTAVITVEUPORABNIKA', 'Nastavitve uporabnika', 'KNJIGOVODSTVO', 14, '', 1, 0, 1, 0, 0)
GO
