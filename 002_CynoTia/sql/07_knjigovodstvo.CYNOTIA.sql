-- Company database ("P"): the bookkeeping. The column order of KNJ (and KNJX, which
-- the journal copy fills with INSERT INTO KnjX SELECT * FROM Knj) is the positional INSERT of the
-- carry-over (Knjigovodstvo.PrenosNL_NET.vb); Vhod follows the positional INSERT into ODBDDVTXT<user>
-- (Knjigovodstvo.vb) with the columns the other statements name after it; Izhod follows the INSERT
-- into OBRDDVTXT<user> (Knjigovodstvo.TabOBRDDVTXT.vb, empty Kaj); Uvoz, Mreza, Virmani and the chart KONTOyy
-- follow the program's own DDL (uvozOSfrm.vb, MFunkcijeOS.KreirajBazoOS.vb). Virmani.Vrednost is decimal, not
-- float: the edit dialog (mDic._SifgetNoviF4) writes only DECIMAL/SMALLINT columns as numbers.
-- Data: 2025 is the closed year (10-000 Breme 1500, Dobro 400 opens 2026 with Breme 1100), 2026
-- the working year (KONTO26). KNJX starts empty: the carry-over refuses to run over open journals.
IF OBJECT_ID('KNJ') IS NULL
CREATE TABLE KNJ (Obdobje smallint, Leto smallint, Temeljnica nvarchar(20), Knjizeno datetime, Zap int, Opis nvarchar(60),
    Dur datetime, Izstavljeno datetime, Valuta datetime, Konto nvarchar(8), Zapiranje int, Dzapiranje int, Stranka nvarchar(8),
    Analitika nvarchar(7), Sklic nvarchar(24), Racun nvarchar(20), Breme decimal(18,2), Dobro decimal(18,2), Bdevizno decimal(18,2),
    Ddevizno decimal(18,2), Tip nvarchar(1), Deviza nvarchar(3), Uporabnik nvarchar(10), Projekt nvarchar(13), Virman nvarchar(1),
    Zveza nvarchar(8), Sklic1 nvarchar(26), Namen nvarchar(44), Vrednost decimal(18,2), TRR nvarchar(18), NazivStrankeIzp nvarchar(100),
    TecajSitEur decimal(18,6), ZapKontov int, KodaNamena nvarchar(4), LetoDK smallint, KnjigaDK nvarchar(10), KajDK nvarchar(1),
    TipDK nvarchar(2), SklicDK nvarchar(24), Link_Vhod nvarchar(15))
GO
IF OBJECT_ID('KNJX') IS NULL
CREATE TABLE KNJX (Obdobje smallint, Leto smallint, Temeljnica nvarchar(20), Knjizeno datetime, Zap int, Opis nvarchar(60),
    Dur datetime, Izstavljeno datetime, Valuta datetime, Konto nvarchar(8), Zapiranje int, Dzapiranje int, Stranka nvarchar(8),
    Analitika nvarchar(7), Sklic nvarchar(24), Racun nvarchar(20), Breme decimal(18,2), Dobro decimal(18,2), Bdevizno decimal(18,2),
    Ddevizno decimal(18,2), Tip nvarchar(1), Deviza nvarchar(3), Uporabnik nvarchar(10), Projekt nvarchar(13), Virman nvarchar(1),
    Zveza nvarchar(8), Sklic1 nvarchar(26), Namen nvarchar(44), Vrednost decimal(18,2), TRR nvarchar(18), NazivStrankeIzp nvarchar(100),
    TecajSitEur decimal(18,6), ZapKontov int, KodaNamena nvarchar(4), LetoDK smallint, KnjigaDK nvarchar(10), KajDK nvarchar(1),
    TipDK nvarchar(2), SklicDK nvarchar(24), Link_Vhod nvarchar(15))
GO
-- Journals (Temeljnica = mark_number). Tip F general, A by Analitika, S open items (Stranka+Sklic).
IF NOT EXISTS (SELECT * FROM KNJ WHERE Leto = 2025)
INSERT INTO KNJ (Obdobje, Leto, Temeljnica, Knjizeno, Zap, Opis, Dur, Valuta, Konto, Zapiranje, Dzapiranje, Stranka, Analitika, Sklic, Racun, Breme, Dobro, Bdevizno, Ddevizno, Tip, Deviza, Uporabnik, Projekt, ZapKontov, TecajSitEur) VALUES
    (3, 2025, 'TE_1', '20250315', 1, 'Vplačilo kapitala', '20250315', '20250315', '10-000', 0, 0, '', '', '', '', 1500, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (3, 2025, 'TE_1', '20250315', 2, 'Vplačilo kapitala', '20250315', '20250315', '90-000', 0, 0, '', '', '', '', 0, 1500, 0, 0, 'F', '', '001', '', 0, 1),
    (5, 2025, 'TE_2', '20250520', 1, 'Plačilo dobavitelju', '20250520', '20250520', '10-000', 0, 0, '', '', '', '', 0, 400, 0, 0, 'F', '', '001', '', 0, 1),
    (5, 2025, 'TE_2', '20250520', 2, 'Plačilo dobavitelju', '20250520', '20250520', '22-000', 0, 0, '       2', '', 'P25-7', 'P25-7', 400, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250615', 1, 'Račun 25-0101', '20250615', '20250715', '12-000', 0, 0, '       1', '', '25-0101', '25-0101', 1220, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250615', 2, 'Račun 25-0101', '20250615', '20250715', '76-000', 0, 0, '', '', '', '', 0, 1000, 0, 0, 'F', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250615', 3, 'Račun 25-0101', '20250615', '20250715', '26-000', 0, 0, '', '', '', '', 0, 220, 0, 0, 'F', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250616', 4, 'Račun 25-0102', '20250616', '20250716', '12-000', 0, 0, '       2', '', '25-0102', '25-0102', 500, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250616', 5, 'Račun 25-0102', '20250616', '20250716', '76-000', 0, 0, '', '', '', '', 0, 500, 0, 0, 'F', '', '001', '', 0, 1),
    (6, 2025, 'IR_1', '20250620', 6, 'Račun 25-0103', '20250620', '20250720', '12-100', 0, 0, '       3', '', '25-0103', '25-0103', 900, 0, 1000, 0, 'S', 'USD', '001', '', 0, 0.9),
    (6, 2025, 'IR_1', '20250620', 7, 'Račun 25-0103', '20250620', '20250720', '76-000', 0, 0, '', '', '', '', 0, 900, 0, 0, 'F', '', '001', '', 0, 1),
    (6, 2025, 'PR_1', '20250610', 1, 'Prejeti račun P25-7', '20250610', '20250710', '22-000', 0, 0, '       2', '', 'P25-7', 'P25-7', 0, 766, 0, 0, 'S', '', '001', '', 0, 1),
    (6, 2025, 'PR_1', '20250610', 2, 'Prejeti račun P25-7', '20250610', '20250710', '40-000', 0, 0, '', '', '', '', 766, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (8, 2025, 'IZ_1', '20250810', 1, 'Plačilo 25-0101', '20250810', '20250810', '12-000', 0, 0, '       1', '', '25-0101', '25-0101', 0, 1000, 0, 0, 'S', '', '001', '', 0, 1),
    (8, 2025, 'IZ_1', '20250810', 2, 'Plačilo 25-0102', '20250812', '20250812', '12-000', 0, 0, '       2', '', '25-0102', '25-0102', 0, 500, 0, 0, 'S', '', '001', '', 0, 1),
    (8, 2025, 'IZ_1', '20250810', 3, 'Plačilo 25-0103', '20250815', '20250815', '12-100', 0, 0, '       3', '', '25-0103', '25-0103', 0, 450, 0, 500, 'S', 'USD', '001', '', 0, 0.9),
    (8, 2025, 'IZ_1', '20250810', 4, 'Plačila kupcev', '20250810', '20250810', '11-000', 0, 0, '', '', '', '', 1950, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (9, 2025, 'OS_1', '20250905', 1, 'Nakup opreme', '20250905', '20250905', '02-000', 0, 0, '', 'PE1', '', '', 3000, 0, 0, 0, 'A', '', '001', '', 0, 1),
    (9, 2025, 'OS_1', '20250905', 2, 'Nakup opreme', '20250905', '20250905', '11-000', 0, 0, '', '', '', '', 0, 3000, 0, 0, 'F', '', '001', '', 0, 1)
GO
-- 2026: open items with small differences (26-0001 -0.25, 26-0003 0.37, P26-3 0.20), an overdue
-- invoice (26-0002), a partner who is both customer and supplier (2), and journal TE_5/3 to move
-- onto TE_1/2. Sales 5000, material 2000, other costs 300.
IF NOT EXISTS (SELECT * FROM KNJ WHERE Leto = 2026)
INSERT INTO KNJ (Obdobje, Leto, Temeljnica, Knjizeno, Zap, Opis, Dur, Valuta, Konto, Zapiranje, Dzapiranje, Stranka, Analitika, Sklic, Racun, Breme, Dobro, Bdevizno, Ddevizno, Tip, Deviza, Uporabnik, Projekt, ZapKontov, TecajSitEur) VALUES
    (1, 2026, 'IR_1', '20260110', 1, 'Račun 26-0001', '20260110', '20260209', '12-000', 0, 0, '       1', '', '26-0001', '26-0001', 610, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260110', 2, 'Račun 26-0001', '20260110', '20260209', '76-000', 0, 0, '', '', '', '', 0, 500, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260110', 3, 'Račun 26-0001', '20260110', '20260209', '26-000', 0, 0, '', '', '', '', 0, 110, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260115', 4, 'Račun 26-0002', '20260115', '20260130', '12-000', 0, 0, '       2', '', '26-0002', '26-0002', 300, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260115', 5, 'Račun 26-0002', '20260115', '20260130', '76-000', 0, 0, '', '', '', '', 0, 300, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260120', 6, 'Račun 26-0003', '20260120', '20260219', '12-000', 0, 0, '       1', '', '26-0003', '26-0003', 1220.37, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260120', 7, 'Račun 26-0003', '20260120', '20260219', '76-000', 0, 0, '', '', '', '', 0, 1000, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'IR_1', '20260120', 8, 'Račun 26-0003', '20260120', '20260219', '26-000', 0, 0, '', '', '', '', 0, 220.37, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'GO_1', '20260131', 1, 'Gotovinska prodaja', '20260131', '20260131', '10-000', 0, 0, '', '', '', '', 3200, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'GO_1', '20260131', 2, 'Gotovinska prodaja', '20260131', '20260131', '76-000', 0, 0, '', '', '', '', 0, 3200, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260112', 1, 'Prejeti račun P26-3', '20260112', '20260211', '22-000', 0, 0, '       2', '', 'P26-3', 'P26-3', 0, 2180, 0, 0, 'S', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260112', 2, 'Prejeti račun P26-3', '20260112', '20260211', '40-000', 0, 0, '', '', '', '', 2000, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260112', 3, 'Prejeti račun P26-3', '20260112', '20260211', '16-000', 0, 0, '', '', '', '', 180, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260125', 4, 'Prejeti račun P26-9', '20260125', '20260224', '22-000', 0, 0, '       2', '', 'P26-9', 'P26-9', 0, 122, 0, 0, 'S', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260125', 5, 'Prejeti račun P26-9', '20260125', '20260224', '48-000', 0, 0, '', '', '', '', 100, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (1, 2026, 'PR_1', '20260125', 6, 'Prejeti račun P26-9', '20260125', '20260224', '16-000', 0, 0, '', '', '', '', 22, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (2, 2026, 'IZ_1', '20260228', 1, 'Plačilo 26-0001', '20260215', '20260215', '12-000', 0, 0, '       1', '', '26-0001', '26-0001', 0, 610.25, 0, 0, 'S', '', '001', '', 0, 1),
    (2, 2026, 'IZ_1', '20260228', 2, 'Plačilo P26-3', '20260210', '20260210', '22-000', 0, 0, '       2', '', 'P26-3', 'P26-3', 2180.20, 0, 0, 0, 'S', '', '001', '', 0, 1),
    (2, 2026, 'IZ_1', '20260228', 3, 'Promet na računu', '20260228', '20260228', '10-000', 0, 0, '', '', '', '', 610.25, 2180.20, 0, 0, 'F', '', '001', '', 0, 1),
    (2, 2026, 'TE_1', '20260228', 1, 'Bančni stroški', '20260228', '20260228', '48-000', 0, 0, '', '', '', '', 200, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (2, 2026, 'TE_1', '20260228', 2, 'Bančni stroški', '20260228', '20260228', '10-000', 0, 0, '', '', '', '', 0, 200, 0, 0, 'F', '', '001', '', 0, 1),
    (3, 2026, 'IZ_2', '20260331', 1, 'Plačilo 26-0003', '20260301', '20260301', '12-000', 0, 0, '       1', '', '26-0003', '26-0003', 0, 1220, 0, 0, 'S', '', '001', '', 0, 1),
    (3, 2026, 'IZ_2', '20260331', 2, 'Plačilo 26-0003', '20260301', '20260301', '10-000', 0, 0, '', '', '', '', 1220, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (3, 2026, 'TE_5', '20260315', 1, 'Prenos med računi', '20260315', '20260315', '10-000', 0, 0, '', '', '', '', 50, 0, 0, 0, 'F', '', '001', '', 0, 1),
    (3, 2026, 'TE_5', '20260315', 2, 'Prenos med računi', '20260315', '20260315', '11-000', 0, 0, '', '', '', '', 0, 50, 0, 0, 'F', '', '001', '', 0, 1)
GO
-- The chart of accounts of each year (MFunkcijeOS.KreirajBazoOS.vb). Prenos 'P' is carried into the next year,
-- Deviza marks foreign-currency open items, Nacin IZR_BRM/IZR_DBR are the write-off accounts.
IF OBJECT_ID('KONTO25') IS NULL
CREATE TABLE KONTO25 (Konto nvarchar(8), Naziv nvarchar(40), Tip nvarchar(1), Nacin nvarchar(10), Prenos nvarchar(1), DDV nvarchar(4),
    Deviza nvarchar(3), Projekt nvarchar(1), Sektor nvarchar(7), KontrolnaSkupina nvarchar(8), FinancInstrument nvarchar(7),
    AktivniPasivni nchar(1), VrstaPosla nvarchar(5))
GO
IF OBJECT_ID('KONTO26') IS NULL
CREATE TABLE KONTO26 (Konto nvarchar(8), Naziv nvarchar(40), Tip nvarchar(1), Nacin nvarchar(10), Prenos nvarchar(1), DDV nvarchar(4),
    Deviza nvarchar(3), Projekt nvarchar(1), Sektor nvarchar(7), KontrolnaSkupina nvarchar(8), FinancInstrument nvarchar(7),
    AktivniPasivni nchar(1), VrstaPosla nvarchar(5))
GO
IF NOT EXISTS (SELECT * FROM KONTO25)
INSERT INTO KONTO25 (Konto, Naziv, Tip, Nacin, Prenos, Deviza, AktivniPasivni) VALUES
    ('02-000', 'Oprema', 'A', '', 'P', '', 'A'),
    ('10-000', 'Denarna sredstva na računu', 'F', '', 'P', '', 'A'),
    ('11-000', 'Drugi denarni računi', 'F', '', 'P', '', 'A'),
    ('12-000', 'Kupci v državi', 'S', '', 'P', '', 'A'),
    ('12-100', 'Kupci v tujini', 'S', '', 'P', 'USD', 'A'),
    ('16-000', 'Terjatve za vstopni DDV', 'F', '', 'P', '', 'A'),
    ('22-000', 'Dobavitelji v državi', 'S', '', 'P', '', 'P'),
    ('26-000', 'Obveznosti za DDV', 'F', '', 'P', '', 'P'),
    ('40-000', 'Stroški materiala', 'F', '', '', '', 'A'),
    ('48-000', 'Drugi stroški', 'F', '', '', '', 'A'),
    ('48-900', 'Odpis parskih razlik - stroški', 'F', 'IZR_BRM', '', '', 'A'),
    ('76-000', 'Prihodki od prodaje', 'F', '', '', '', 'P'),
    ('78-900', 'Odpis parskih razlik - prihodki', 'F', 'IZR_DBR', '', '', 'P'),
    ('90-000', 'Kapital', 'F', '', 'P', '', 'P')
GO
IF NOT EXISTS (SELECT * FROM KONTO26)
INSERT INTO KONTO26 SELECT * FROM KONTO25
GO
-- Izhod: issued invoices (Zav* VAT to taxable persons, Kon* to consumers, Osn* their bases).
IF OBJECT_ID('IZHOD') IS NULL
CREATE TABLE IZHOD (Kaj nvarchar(1), Tip nvarchar(2), Info nvarchar(2), Opis nvarchar(30), Sklic nvarchar(24), Knjizeno datetime,
    Izstavljeno datetime, Dur datetime, Valuta datetime, Placilo datetime, Konto nvarchar(8), Stranka nvarchar(8), Analitika nvarchar(7),
    Racun nvarchar(15), ZDDV decimal(12,6), Oprosti decimal(12,6), Izvoz decimal(12,6), PraveOp decimal(12,6), Deviza nvarchar(3),
    DZnesek decimal(12,6), ZavN decimal(12,6), ZavV decimal(12,6), KonN decimal(12,6), KonV decimal(12,6), OsnZN decimal(12,6),
    OsnZV decimal(12,6), OsnKN decimal(12,6), OsnKV decimal(12,6), Odbitek decimal(12,6), Prenos bit, Opombe nvarchar(60),
    Virman nvarchar(1), Zveza nvarchar(8), Sklic1 nvarchar(26), Namen nvarchar(44), Vrednost decimal(12,6), Uporabnik nvarchar(10),
    Projekt nvarchar(13), InfoP nvarchar(1), DavcnoObdP smallint, TRR nvarchar(18), OproscenEU decimal(12,6), Leto smallint,
    KontoProtiVknj nvarchar(8), ZnesekSamoGK decimal(12,6), KontoSamoGK nvarchar(8), DavcnoObd smallint, DavcnoLeto smallint)
GO
IF NOT EXISTS (SELECT * FROM IZHOD)
INSERT INTO IZHOD (Kaj, Tip, Info, Opis, Sklic, Knjizeno, Izstavljeno, Dur, Valuta, Konto, Stranka, Analitika, Racun, ZDDV, Oprosti, Izvoz, PraveOp, Deviza, DZnesek, ZavN, ZavV, KonN, KonV, OsnZN, OsnZV, OsnKN, OsnKV, Odbitek, Prenos, Uporabnik, Projekt, OproscenEU, Leto, DavcnoObd, DavcnoLeto) VALUES
    ('I', 'IR', '', 'Prodaja blaga', '26-0001', '20260110', '20260110', '20260110', '20260209', '12-000', '       1', '', '26-0001', 610, 0, 0, 0, '', 0, 0, 110, 0, 0, 0, 500, 0, 0, 0, 0, '001', '', 0, 2026, 1, 2026),
    ('I', 'IR', '', 'Oproščena prodaja', '26-0002', '20260115', '20260115', '20260115', '20260130', '12-000', '       2', '', '26-0002', 300, 300, 0, 0, '', 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, '001', '', 0, 2026, 1, 2026),
    ('I', 'IR', '', 'Prodaja blaga', '26-0003', '20260120', '20260120', '20260120', '20260219', '12-000', '       1', '', '26-0003', 1220.37, 0, 0, 0, '', 0, 0, 220.37, 0, 0, 0, 1000, 0, 0, 0, 0, '001', '', 0, 2026, 1, 2026),
    ('I', 'IR', '', 'Gotovinska prodaja', '26-G01', '20260131', '20260131', '20260131', '20260131', '10-000', '', '', '26-G01', 122, 0, 0, 0, '', 0, 0, 0, 0, 22, 0, 0, 0, 100, 0, 0, '001', '', 0, 2026, 1, 2026),
    ('I', 'IR', '', 'Dobava v EU', '26-0004', '20260205', '20260205', '20260205', '20260307', '12-100', '       3', '', '26-0004', 750, 0, 0, 0, 'EUR', 750, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, '001', '', 750, 2026, 2, 2026)
GO
-- Vhod: received invoices. Samoobdavcitev rows count in the period DavcnoObdOB/DavcnoLetoOB.
IF OBJECT_ID('VHOD') IS NULL
CREATE TABLE VHOD (Kaj nvarchar(1), Tip nvarchar(2), Info nvarchar(2), Sklic nvarchar(24), Opis nvarchar(30), Knjizeno datetime,
    Prejeto datetime, Izstavljeno datetime, Dur datetime, Valuta datetime, Placilo datetime, Konto nvarchar(8), Stranka nvarchar(8),
    Analitika nvarchar(7), Racun nvarchar(15), ZDDV decimal(12,6), BrezDDV decimal(12,6), DDV decimal(12,6), Deviza nvarchar(3),
    Dznesek decimal(12,6), Neodbit decimal(12,6), DomN decimal(12,6), DomV decimal(12,6), UvozN decimal(12,6), UvozV decimal(12,6),
    OsnN decimal(12,6), OsnV decimal(12,6), TujN decimal(12,6), TujV decimal(12,6), Pav decimal(12,6), OsnPav decimal(12,6),
    Odbitek decimal(12,6), Prenos bit, Opombe nvarchar(60), Virman nvarchar(1), Zveza nvarchar(8), Sklic1 nvarchar(26), Namen nvarchar(44),
    Vrednost decimal(12,6), Uporabnik nvarchar(10), Projekt nvarchar(13), Pregledan nvarchar(1), DosDob datetime, TriStrDob decimal(12,6),
    EUN decimal(12,6), EUV decimal(12,6), OdbEUN decimal(12,6), OdbEUV decimal(12,6), InfoP nvarchar(1), DavcnoObd smallint,
    DavcnoObdP smallint, DavcnoObdOB smallint, TRR nvarchar(18), Samoobdavcitev bit, DavcnoLetoOB smallint, Leto smallint,
    KontoProtiVknj nvarchar(8), DavcnoLeto smallint)
GO
IF NOT EXISTS (SELECT * FROM VHOD)
INSERT INTO VHOD (Kaj, Tip, Info, Sklic, Opis, Knjizeno, Prejeto, Izstavljeno, Dur, Valuta, Konto, Stranka, Analitika, Racun, ZDDV, BrezDDV, DDV, Deviza, Dznesek, Neodbit, DomN, DomV, UvozN, UvozV, OsnN, OsnV, TujN, TujV, Pav, OsnPav, Odbitek, Prenos, Uporabnik, Projekt, Pregledan, TriStrDob, EUN, EUV, OdbEUN, OdbEUV, DavcnoObd, DavcnoObdP, DavcnoObdOB, Samoobdavcitev, DavcnoLetoOB, Leto, DavcnoLeto) VALUES
    ('V', 'PR', '', 'P26-3', 'Material', '20260112', '20260112', '20260110', '20260110', '20260211', '22-000', '       2', '', 'P26-3', 1220, 0, 220, '', 0, 0, 0, 220, 0, 0, 0, 1000, 0, 0, 0, 0, 0, 0, '001', '', '0', 0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 2026, 2026),
    ('V', 'PR', '', 'P26-9', 'Storitve', '20260125', '20260125', '20260124', '20260124', '20260224', '22-000', '       2', '', 'P26-9', 219, 0, 19, '', 0, 0, 19, 0, 0, 0, 200, 0, 0, 0, 0, 0, 0, 0, '001', '', '0', 0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 2026, 2026),
    ('A', 'PR', 'O', 'P26-12', 'Oprema', '20260305', '20260305', '20260303', '20260303', '20260402', '22-000', '       3', '', 'P26-12', 3660, 0, 660, '', 0, 0, 0, 660, 0, 0, 0, 3000, 0, 0, 0, 0, 0, 0, '001', '', '0', 0, 0, 0, 0, 0, 3, 0, 0, 0, 0, 2026, 2026),
    ('E', 'PR', '', 'P26-E1', 'Blago iz EU', '20260210', '20260210', '20260205', '20260205', '20260307', '22-000', '       3', '', 'P26-E1', 500, 0, 0, 'EUR', 500, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, '001', '', '0', 0, 0, 110, 0, 110, 2, 0, 2, 1, 2026, 2026, 2026),
    ('V', 'PR', 'P', 'P26-S1', 'Storitev iz tujine', '20260215', '20260215', '20260212', '20260212', '20260314', '22-000', '       3', '', 'P26-S1', 200, 0, 44, 'EUR', 200, 0, 0, 0, 0, 0, 0, 200, 0, 44, 0, 0, 0, 0, '001', '', '0', 0, 0, 0, 0, 0, 2, 0, 2, 1, 2026, 2026, 2026)
GO
IF OBJECT_ID('UVOZ') IS NULL
CREATE TABLE UVOZ (Postopek nvarchar(4), Info nvarchar(2), Sklic nvarchar(10), Racun nvarchar(15), Analitika nvarchar(7), DatumECL datetime,
    DatumSped datetime, Knjizeno datetime, Prejeto datetime, Dobavitelj nvarchar(8), Spediter nvarchar(8), Listina nvarchar(10),
    Opis nvarchar(30), OsnN decimal(18,9), OsnV decimal(18,9), UvozN decimal(18,9), UvozV decimal(18,9), Carina decimal(18,9),
    Oprosti decimal(18,9), OdbitiDDV decimal(18,9), Neodbiti decimal(18,9), ZDDV decimal(18,9), BrezDDV decimal(18,9), DDV decimal(18,9),
    Dznesek decimal(18,9), PoTecaju decimal(18,9), Deviza nvarchar(3), Opombe nvarchar(60), Virman nvarchar(1), Zveza nvarchar(8),
    Sklic1 nvarchar(24), Namen nvarchar(44), Vrednost decimal(18,9), Uporabnik nvarchar(10), Projekt nvarchar(13), SklicUvoza nvarchar(10),
    InfoP nvarchar(1), DavcnoObd smallint, DavcnoObdP smallint, TRR nvarchar(18), Leto smallint, Kaj nchar(1), Tip nchar(10))
GO
IF NOT EXISTS (SELECT * FROM UVOZ)
INSERT INTO UVOZ (Postopek, Info, Sklic, Racun, DatumECL, Knjizeno, Prejeto, Dobavitelj, Opis, OsnN, OsnV, UvozN, UvozV, Carina, Oprosti, OdbitiDDV, Neodbiti, ZDDV, BrezDDV, DDV, Dznesek, Deviza, Uporabnik, DavcnoObd, DavcnoObdP, Leto, Kaj, Tip) VALUES
    ('4000', '', 'U26-1', 'ECL-1', '20260218', '20260220', '20260220', '       3', 'Uvoz orodja', 0, 800, 0, 176, 40, 0, 176, 0, 976, 0, 176, 800, 'USD', '001', 2, 0, 2026, 'U', 'UV')
GO
-- Period locks and the import-VAT mode are settings of NastNaziva (positional INSERT in
-- Knjigovodstvo.Nastavitve.vb: ImeSpr, VrednostSpr, Uporabnik); DDVuvoz other than UVOZNA keeps one declaration.
IF OBJECT_ID('NASTNAZIVA') IS NULL
CREATE TABLE NASTNAZIVA (ImeSpr nvarchar(40), VrednostSpr nvarchar(max), Uporabnik nvarchar(10))
GO
IF NOT EXISTS (SELECT * FROM NASTNAZIVA WHERE ImeSpr = 'ZAKLENIDK')
INSERT INTO NASTNAZIVA (ImeSpr, VrednostSpr, Uporabnik) VALUES
    ('ZAKLENIDK', '2024_12', ''),
    ('ZAKLENIGK', '2024_12', ''),
    ('DDVuvoz', 'ENOTNA', ''),
    ('LETOGLAVNA', '2026', '001'),
    ('LETODAVCNA', '2026', '001'),
    ('ELEKT_PR', 'racuni@podjetje.si', '001')
GO
IF OBJECT_ID('MREZA') IS NULL
CREATE TABLE MREZA (Uporabnik nvarchar(7), Tip nvarchar(max), Kaj nvarchar(max), UserX nvarchar(50), DatumUra nvarchar(25), OpisPotrebe nvarchar(max))
GO
IF OBJECT_ID('VIRMANI') IS NULL
CREATE TABLE VIRMANI (ZapSt int NOT NULL, Sklic nvarchar(17), Racun nvarchar(17), Opis nvarchar(30), Dur datetime, Stranka nvarchar(8),
    Konto nvarchar(8), Virman nvarchar(1), Zveza nvarchar(8), Sklic1 nvarchar(26), Namen nvarchar(44), Vrednost decimal(18,2),
    Valuta datetime, Preneseno datetime, Uporabnik nvarchar(10), Deviza nvarchar(3), TRR nvarchar(18), Analitika nvarchar(7),
    IzKnjige nvarchar(1), Projekt nvarchar(13), zdruz_sklic int, KodaEksterna nvarchar(4) NOT NULL DEFAULT 'GDSV',
    KategorijaNamena nvarchar(35) NOT NULL DEFAULT '', KodaNamena nvarchar(4) NOT NULL DEFAULT 'GDSV', sklicmodel nvarchar(2))
GO
IF NOT EXISTS (SELECT * FROM VIRMANI)
INSERT INTO VIRMANI (ZapSt, Sklic, Racun, Opis, Dur, Stranka, Konto, Virman, Zveza, Sklic1, Namen, Vrednost, Valuta, Uporabnik, Deviza, TRR, Analitika, IzKnjige, Projekt, zdruz_sklic, KodaEksterna, KategorijaNamena, KodaNamena, sklicmodel) VALUES
    (1, 'P26-9', 'P26-9', 'Plačilo P26-9', '20260220', '       2', '22-000', 'D', '', '', 'Plačilo računa P26-9', 122, '20260224', '001', 'EUR', 'SI5602010000000022', '', 'D', '', 0, 'GDSV', '', 'GDSV', '00'),
    (2, 'DDV-0126', '', 'DDV januar', '20260225', '', '26-000', 'D', '', '', 'Plačilo DDV za januar', 330.37, '20260302', '001', 'EUR', 'SI5601100000000999', '', 'D', '', 0, 'TAXS', '', 'TAXS', '19')
GO
-- The definition of a financial statement (knj_IzracunKreiraneBilance): a line sums an account
-- range (Sistem B debit side, D credit side) or evaluates a formula of other lines (A010 = AOP 10)
-- and of variables from VrednostiBil (V1); '-' in both range ends marks a heading or formula line.
IF OBJECT_ID('KREIRAJBIL') IS NULL
CREATE TABLE KREIRAJBIL (Sifra int, Skupina nvarchar(10), Besedilo nvarchar(100), OdKonto nvarchar(8), DoKonto nvarchar(8), AOP int,
    Formula nvarchar(254), Sistem nvarchar(10))
GO
IF NOT EXISTS (SELECT * FROM KREIRAJBIL)
INSERT INTO KREIRAJBIL (Sifra, Skupina, Besedilo, OdKonto, DoKonto, AOP, Formula, Sistem) VALUES
    (1, 'IPI', 'IZKAZ POSLOVNEGA IZIDA', '-', '-', 1, '', ''),
    (1, 'IPI', 'Prihodki od prodaje', '76-000', '76-999', 10, '', 'D'),
    (1, 'IPI', 'Stroški materiala', '40-000', '40-999', 20, '', 'B'),
    (1, 'IPI', 'Drugi stroški', '48-000', '48-999', 30, '', 'B'),
    (1, 'IPI', 'Poslovni izid pred davki', '-', '-', 40, 'A010-A020-A030', ''),
    (1, 'IPI', 'Davek od dohodkov', '-', '-', 50, 'A040*V1/100', ''),
    (1, 'IPI', 'Čisti poslovni izid', '-', '-', 60, 'A040-A050', '')
GO
IF OBJECT_ID('VREDNOSTIBIL') IS NULL
CREATE TABLE VREDNOSTIBIL (Sifra int, Leto int, ImeSpr nvarchar(10), Vrednost decimal(18,2))
GO
IF NOT EXISTS (SELECT * FROM VREDNOSTIBIL)
INSERT INTO VREDNOSTIBIL (Sifra, Leto, ImeSpr, Vrednost) VALUES (1, 2026, 'V1', 19)
GO
-- PROGINF: the company data the settings dialog NAZIVI edits and MES_ZAVEZANEC (months per VAT
-- period) that the DDV-O check reads.
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'NAZIV2')
ALTER TABLE PROGINF ADD NAZIV2 nvarchar(55) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'DAVCNA')
ALTER TABLE PROGINF ADD DAVCNA nvarchar(20) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'MAT_ST')
ALTER TABLE PROGINF ADD MAT_ST nvarchar(13) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'TEL')
ALTER TABLE PROGINF ADD TEL nvarchar(16) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'EMAIL')
ALTER TABLE PROGINF ADD EMAIL nvarchar(40) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'RACUN')
ALTER TABLE PROGINF ADD RACUN nvarchar(20) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'ELEKT_PR')
ALTER TABLE PROGINF ADD ELEKT_PR nvarchar(50) NULL
GO
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'PROGINF' AND COLUMN_NAME = 'MES_ZAVEZANEC')
ALTER TABLE PROGINF ADD MES_ZAVEZANEC nchar(1) NULL
GO
UPDATE PROGINF SET NAZIV2 = '', DAVCNA = 'SI99999999', MAT_ST = '1234567000', TEL = '01 123 45 67', EMAIL = 'info@podjetje.si',
    RACUN = 'SI5602010000000001', ELEKT_PR = 'racuni@podjetje.si', MES_ZAVEZANEC = '3' WHERE MES_ZAVEZANEC IS NULL
GO
-- The database the archive of 2025 is copied into (Knjigovodstvo._PrenosNL_DRUGABAZA proposes the
-- company database name with the year's last two digits and needs it to exist).
IF NOT EXISTS (SELECT name FROM sys.databases WHERE name = 'CYNOTIA25') CREATE DATABASE CYNOTIA25
GO
-- Automatic matching (Knjigovodstvo._AVTZAPIRANJE, after the carry-over): from year @sLeto on, an
-- open item (Tip 'S', key Konto+Stranka+Sklic) is closed (Zapiranje 1) when its rounded balance
-- is zero, else open (0); Dzapiranje does the same with the foreign-currency balance.
IF OBJECT_ID('AvtomatskoZapiranje') IS NOT NULL DROP PROCEDURE AvtomatskoZapiranje
GO
CREATE PROCEDURE AvtomatskoZapiranje @sLeto varchar(4)
AS
UPDATE KNJ SET Zapiranje = CASE WHEN EXISTS (SELECT b.Konto FROM KNJ b WHERE b.Tip = 'S' AND b.Leto >= CAST(@sLeto AS int)
        AND b.Konto = KNJ.Konto AND b.Stranka = KNJ.Stranka AND b.Sklic = KNJ.Sklic
        GROUP BY b.Konto, b.Stranka, b.Sklic HAVING ROUND(SUM(b.Breme) - SUM(b.Dobro), 2) = 0) THEN 1 ELSE 0 END,
    Dzapiranje = CASE WHEN EXISTS (SELECT b.Konto FROM KNJ b WHERE b.Tip = 'S' AND b.Leto >= CAST(@sLeto AS int)
        AND b.Konto = KNJ.Konto AND b.Stranka = KNJ.Stranka AND b.Sklic = KNJ.Sklic
        GROUP BY b.Konto, b.Stranka, b.Sklic HAVING ROUND(SUM(ISNULL(b.Bdevizno, 0)) - SUM(ISNULL(b.Ddevizno, 0)), 2) = 0) THEN 1 ELSE 0 END
WHERE Tip = 'S' AND Leto >= CAST(@sLeto AS int)
GO
