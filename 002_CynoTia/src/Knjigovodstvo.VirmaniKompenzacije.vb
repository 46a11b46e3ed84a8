' Menu entry points for payment orders, compensations and small-balance write-offs. The first two
' only hand control to the Virmani module and the Kompenzacije form. _Parske collects a period
' range, an account, a customer range and an amount limit in one dialog. It finds open items in
' KNJ whose balance is below that limit and lets the user pick a target journal in a second
' dialog. For each item it writes two rows into KNJX: one clearing the item and one posting the
' difference to a counter account.
Imports HCORE.HUtils
Imports HCORE

Partial Module Knjigovodstvo


   Sub _VIRMANI()

      Virmani._Virmani()

   End Sub

#Region "Kompenzacije"

   Sub _KOMPENZACIJE()

      Kompenzacije.Show()

   End Sub

#End Region

#Region "Parske"

   ''' <summary>
   ''' Control passes through two modal dialogs in order: the criteria dialog, then the journal
   ''' dialog. Posting starts only when both close with Naprej.
   ''' </summary>
   Sub _Parske()

      Dim dPog As New PreglediPogoji

      dPog._sTabelaDic = "P_PARSKE"
      ' The preset tag is treated as cancel, so a dialog that closes without changing Tag posts
      ' nothing.
      dPog.Tag = "PREKINI"
      dPog._Azuriraj()

      'DODANO
      mDic._VAR("ProtiKontoBreme", dPog, _IsciPodatek("KONTO" & "<" & "<" & "_gsLetoGK" & ">" & ">", "Nacin='IZR_BRM'", "KONTO", ""))

      ' The debit-side counter account defaults to the chart account with Nacin IZR_BRM, and the
      ' credit side to IZR_DBR. Both are read back from the dialog after it closes.
      mDic._VAR("ProtiKontoDobro", dPog, _IsciPodatek("KONTO" & "<" & "<" & "_gsLetoGK" & ">" & ">", "Nacin='IZR_DBR'", "KONTO", ""))

      ' The default start year is the working year, unless KNJ has period-0 rows. In that case the
      ' latest such year is used instead.
      Dim Zleto As Integer = AppVars._gsLetoGK

      'Dodano 03.11.2009 za zagotovitev prvega leta delovanja podjetja
      Using AA As New HDABase("P", 120)

         AA._sSQL = "SELECT TOP 1 * FROM KNJ WHERE OBDOBJE=0 ORDER BY LETO DESC,OBDOBJE DESC"
         AA._FillDataReader()
         If AA._objDataReader.HasRows Then
            AA._objDataReader.Read()
            Zleto = AA._objDataReader("LETO")
         End If

      End Using


      mDic._VAR("ZLeto", dPog, Zleto)


      mDic._VAR("ZObdobje", dPog, 0)

      ' The default end of the range is the current calendar year and month.
      mDic._VAR("KLeto", dPog, Year(Now))
      mDic._VAR("KObdobje", dPog, Month(Now))


      dPog.ShowDialog()

      Dim sPogojZaTem As String
      Dim sPogojKonto As String
      Dim sPogojStranka As String
      Dim Znesek, ProtiKontoDobro, ProtiKontoBreme, Besedilo As String

      Dim DTTEm As DataTable
      Dim ivr As Integer

      ' Upper-casing and dropping "&" make a tag such as "&Naprej" match NAPREJ. Any other value
      ' skips straight to closing the dialog.
      If Replace(dPog.Tag.ToString.ToUpper, "&", "") = "PREKINI" Then
      ElseIf Replace(dPog.Tag.ToString.ToUpper, "&", "") = "NAPREJ" Then
         ' Year and two-digit period are joined into six-character strings and compared as text.
         ' For example, ZLeto 2022 with ZObdobje 0 gives "202200", and KLeto 2023 with KObdobje 5
         ' gives "202305". Rows from 202200 through 202305 inclusive pass.
         sPogojZaTem = " and ltrim(str(Leto)) + Right('0' + ltrim(str(Obdobje)),2)<='" & Replace(mDic._VAR("KLeto", dPog, Nothing), "'", "''") & Replace(Right("0" & mDic._VAR("KObdobje", dPog, Nothing), 2), "'", "''") & "'" & " and ltrim(str(Leto)) + Right('0' + ltrim(str(Obdobje)),2)>='" & Replace(mDic._VAR("ZLeto", dPog, Nothing), "'", "''") & Replace(Right("0" & mDic._VAR("ZObdobje", dPog, Nothing), 2), "'", "''") & "'"
         If mDic._VAR("Konto", dPog, Nothing) = "" Then
            sPogojKonto = ""
         Else
            sPogojKonto = "and konto='" & Replace(mDic._VAR("Konto", dPog, Nothing), "'", "''") & "'"
         End If
         ' The customer range is applied when either bound is filled. An empty account adds no
         ' account filter.
         If mDic._VAR("ZStranka", dPog, Nothing) = "" And mDic._VAR("KStranka", dPog, Nothing) = "" Then
            sPogojStranka = ""
         Else
            sPogojStranka = "and stranka<='" & Replace(mDic._VAR("KStranka", dPog, Nothing), "'", "''") & "' and stranka>='" & Replace(mDic._VAR("ZStranka", dPog, Nothing), "'", "''") & "'"
         End If

         ' A comma is accepted as the decimal mark. For example, "5,50" becomes Val 5.5 and then
         ' Str " 5.5". An empty field gives 0, so the HAVING test ABS(...)<0 matches nothing and
         ' the "no records" message follows.
         Znesek = Str(Val(Replace(mDic._VAR("Znesek", dPog, Nothing), ",", ".")))

         ProtiKontoDobro = mDic._VAR("ProtiKontoDobro", dPog, Nothing)
         ProtiKontoBreme = mDic._VAR("ProtiKontoBreme", dPog, Nothing)
         Besedilo = mDic._VAR("Besedilo", dPog, Nothing)
         DTTEm = New System.Data.DataTable

         ' The fixed LETO>= bounds use the local Zleto computed above, not a ZLeto edited in the
         ' dialog. The user's own start year takes effect only through sPogojZaTem.
         Using oHDBFjset As New HDABase("P", 120)
            ' Selects open items keyed by konto, stranka and sklic from year Zleto on, limited to
            ' the chosen period range (sPogojZaTem). The EXISTS keeps only keys whose Tip 'S' rows
            ' with Zapiranje=0 in that range have a rounded balance strictly between 0 and Znesek.
            ' The outer sums then take every row of those keys in the range. durracun is the
            ' smallest "yyyy-mm-dd racun" string, so the earliest due date comes with its own
            ' invoice.
            oHDBFjset._sSQL = "SELECT a.konto,a.stranka,a.sklic,max(a.analitika) as analitika, max(a.projekt) as projekt, min(CONVERT(NVARCHAR(10),a.dur,126)+' '+a.racun) as durracun, Round(SUM(a.Breme)-SUM(a.Dobro),2) as BMINUSD  FROM " & _
            "KNJ A WHERE A.LETO>=" & Zleto & sPogojZaTem & " AND  EXISTS( " & _
            "SELECT b.Konto , b.Stranka , b.Sklic,sum(breme),sum(dobro) " & _
            "FROM KNj b " & _
            "WHERE B.LETO>=" & Zleto & " AND A.konto+a.stranka+a.sklic=b.konto+b.stranka+b.sklic  AND b.Tip='S'  and Zapiranje=0 " & sPogojKonto & sPogojStranka & sPogojZaTem & " GROUP BY b.Konto, B.Stranka, B.Sklic HAVING (  ABS(Round(SUM(b.Breme)-SUM(b.Dobro),2))<" & Znesek & " and ABS(Round(SUM(b.Breme)-SUM(b.Dobro),2))>0) ) GROUP BY a.konto,a.stranka,a.sklic ORDER BY a.konto,a.stranka,a.sklic"

            oHDBFjset._FillDataTable(DTTEm)

         End Using

         Dim ParskaIzravnava As KnjSplosna

         If DTTEm.Rows.Count > 0 Then

            ParskaIzravnava = New KnjSplosna
            ParskaIzravnava._sTabelaDic = "OdpriTem"
            ParskaIzravnava._Azuriraj()
            'Dodano 03.11.2009
            mDic._VAR("LETO", ParskaIzravnava, AppVars._gsLetoGK)
            ParskaIzravnava.ShowDialog()

            ' Any tag other than Naprej cancels. Both dialogs are closed and disposed here,
            ' because the early exit skips the cleanup at the end.
            If ParskaIzravnava.Tag <> "Naprej" Then
               ParskaIzravnava.Close()
               dPog.Close()
               ParskaIzravnava.Dispose()
               dPog.Dispose()

               Exit Sub
            End If
            'DODANO 16.02.2009 ker je bil zapisan samo 1 zapis v tabelo
            Dim D2 As ArrayList
            Dim oMojCmd As INSERTTabele._MojInsObj

            'dodano za zaprte temeljnice
            Dim sTem, sLeto, sOznaka, sStevilka As String
            Dim dDatum As Date
            Dim iZapst As Integer
            Dim sSQL2, sKonto As String

            D2 = New ArrayList

            ' Period, year, journal label and number, and booking date all come from the journal
            ' dialog. The journal key is built as label_number.
            sTem = mDic._VAR("Obdobje", ParskaIzravnava, Nothing)
            sLeto = mDic._VAR("Leto", ParskaIzravnava, Nothing)
            sOznaka = mDic._VAR("OznakaTem", ParskaIzravnava, Nothing)
            sStevilka = mDic._VAR("StevilkaTem", ParskaIzravnava, Nothing)
            dDatum = mDic._VAR("Knjizeno", ParskaIzravnava, Nothing)

            ' The highest existing Zap in the chosen journal decides where numbering continues.
            sSQL2 = "SELECT MAX(Zap) as MAXZAP FROM knj WHERE leto=" & Str(sLeto) & " AND obdobje=" & Str(sTem) & " AND temeljnica='" & Replace(sOznaka & "_" & sStevilka, "'", "''") & "'"

            Using oHDB As New HDABase("P", 120)
               oHDB._sSQL = sSQL2
               oHDB._FillDataReader()

               ' With no rows or a null maximum, numbering starts at 1. Otherwise it continues
               ' after the maximum, and the user is told that a closed journal is being extended.
               If oHDB._objDataReader.Read Then
                  iZapst = JeNul(oHDB._objDataReader("MAXZAP"), 0)
                  If iZapst <> 0 Then
                     iZapst = iZapst + 1
                     mDic._MojMsg("Nadaljujem knjiženje zaprte temeljnice! Zaporedna št.vknjižbe je " & Str(iZapst), "Doknjiženje zaprte temeljnice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
                  Else
                     iZapst = 1
                  End If

               Else
                  iZapst = 1
               End If


            End Using

            Dim brojac As Integer = 0
            For ivr = 0 To DTTEm.Rows.Count - 1

               ' Items whose summed balance over all their rows in the range is zero are skipped
               ' and not counted.
               If DTTEm.Rows(ivr)("BMINUSD") <> 0 Then
                  ' A fresh column list per item keeps earlier items' values out of this item's
                  ' insert.
                  D2 = New ArrayList

                  oMojCmd = New INSERTTabele._MojInsObj("knjizeno", _PretvoriV_SQLDatum(dDatum, False), INSERTTabele.TipOvejci.Brez)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("leto", sLeto, INSERTTabele.TipOvejci.Stevilo)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("obdobje", sTem, INSERTTabele.TipOvejci.Stevilo)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("temeljnica", Trim(sOznaka) & "_" & Trim(sStevilka), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("uporabnik", AppVars._gsUporabnik, INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  sKonto = _IsciPodatek("KONTO" & "<" & "<" & "_gsLetoGK" & ">" & ">", "Konto='" & Replace(DTTEm.Rows(ivr)("Konto").ToString, "'", "''") & "'", "TIP", "")
                  oMojCmd = New INSERTTabele._MojInsObj("tip", sKonto, INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  'Leti dodam 1
                  oMojCmd = New INSERTTabele._MojInsObj("zap", CStr(iZapst), INSERTTabele.TipOvejci.Stevilo)
                  D2.Add(oMojCmd)
                  iZapst = iZapst + 1

                  oMojCmd = New INSERTTabele._MojInsObj("konto", DTTEm.Rows(ivr)("Konto"), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("Analitika", DTTEm.Rows(ivr)("analitika").ToString, INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("Projekt", DTTEm.Rows(ivr)("projekt").ToString, INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  ' The item account receives the opposite side of its balance. For example,
                  ' BMINUSD 3.20 gives dobro 3.20 and breme 0, while -1.50 gives breme 1.50 and
                  ' dobro 0.
                  If DTTEm.Rows(ivr)("bminusd") > 0 Then
                     oMojCmd = New INSERTTabele._MojInsObj("dobro", CStr(DTTEm.Rows(ivr)("bminusd")), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("breme", CStr(0), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)
                  Else
                     oMojCmd = New INSERTTabele._MojInsObj("breme", CStr(-1 * DTTEm.Rows(ivr)("bminusd")), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("dobro", CStr(0), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                  End If

                  oMojCmd = New INSERTTabele._MojInsObj("stranka", CStr(DTTEm.Rows(ivr)("stranka")), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("sklic", CStr(DTTEm.Rows(ivr)("sklic")), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  ' durracun holds "yyyy-mm-dd racun". For example, "2023-04-15 R123" yields dur
                  ' "20230415" and, from character 12 on (up to 20 characters), racun "R123".
                  oMojCmd = New INSERTTabele._MojInsObj("dur", Replace(Left(DTTEm.Rows(ivr)("durracun").ToString, 10), "-", ""), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("racun", Mid(DTTEm.Rows(ivr)("durracun").ToString, 12, 20), INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  oMojCmd = New INSERTTabele._MojInsObj("opis", Besedilo, INSERTTabele.TipOvejci.Niz)
                  D2.Add(oMojCmd)

                  INSERTTabele._MojINSERT("KNJX", D2, "P", Nothing)


                  ' D2 is not renewed here. The counter row's list still holds every column of the
                  ' item row, with tip, konto, breme, dobro and zap added again after them. The
                  ' other columns, such as date, period, journal, stranka, sklic, dur, racun and
                  ' opis, come only from the item row.
                  If DTTEm.Rows(ivr)("bminusd") > 0 Then

                     sKonto = _IsciPodatek("KONTO" & "<" & "<" & "_gsLetoGK" & ">" & ">", "Konto='" & Replace(ProtiKontoBreme, "'", "''") & "'", "TIP", "")
                     oMojCmd = New INSERTTabele._MojInsObj("tip", sKonto, INSERTTabele.TipOvejci.Niz)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("konto", ProtiKontoBreme, INSERTTabele.TipOvejci.Niz)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("breme", CStr(DTTEm.Rows(ivr)("bminusd")), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("dobro", CStr(0), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)
                  Else

                     sKonto = _IsciPodatek("KONTO" & "<" & "<" & "_gsLetoGK" & ">" & ">", "Konto='" & Replace(ProtiKontoDobro, "'", "''") & "'", "TIP", "")
                     oMojCmd = New INSERTTabele._MojInsObj("tip", sKonto, INSERTTabele.TipOvejci.Niz)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("konto", ProtiKontoDobro, INSERTTabele.TipOvejci.Niz)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("dobro", CStr(-1 * DTTEm.Rows(ivr)("bminusd")), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                     oMojCmd = New INSERTTabele._MojInsObj("breme", CStr(0), INSERTTabele.TipOvejci.Stevilo)
                     D2.Add(oMojCmd)

                  End If

                  'Leti dodam 1
                  oMojCmd = New INSERTTabele._MojInsObj("zap", CStr(iZapst), INSERTTabele.TipOvejci.Stevilo)
                  D2.Add(oMojCmd)
                  ' Each pair takes two consecutive Zap numbers. Starting at 1, the first item
                  ' gets 1 and its counter row 2, the next pair gets 3 and 4.
                  iZapst = iZapst + 1


                  INSERTTabele._MojINSERT("KNJX", D2, "P", Nothing)

                  ' brojac counts posted pairs, not rows, so the message reports half the number
                  ' of inserted rows.
                  brojac = brojac + 1
               End If

            Next

            mDic._MojMsg("Najdenih je " & Str(brojac) & " parskih izravnav. Zapri odprto temeljnico!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")


            ParskaIzravnava.Close()

            ParskaIzravnava.Dispose()
         Else
            mDic._MojMsg("Ni zapisov!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")

         End If

      End If
      ' Reached on cancel at the first dialog, after posting, and after the "no records" message.
      ' Only the early exit above skips it.
      dPog.Close()

      dPog.Dispose()

   End Sub

#End Region

End Module
