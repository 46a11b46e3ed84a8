''' <summary>
''' Prints a code list as a paged layout table and lets the user choose which of its fields are
''' printed. _TiskajSifrant may first ask for filter criteria, then loads the records and asks for
''' the number of copies. It turns each record into a row of positioned text cells in a table built
''' by _CreateHiBROWTaBRAM, calls _SifrantHeaderPrintanje at the top of every page, and hands the
''' finished table to HiBrowsePreview. Which fields appear, and their order, width share, alignment
''' and font, come from the I_SIFRANT rows with izpis=1. _Nastavitev_SifrantPrintanje rewrites those
''' rows from an editable grid, and _Popravi_Nastavitev_SifrantPrintanje edits one of them at a
''' time. All positions and sizes are millimetres on an A4 page less the user's margins.
''' </summary>
Module SifrantPrintanje

   ''' <summary>
   ''' Copy count read from the print dialog's numeric field on each _TiskajSifrant call; kept at
   ''' module level rather than in the method.
   ''' </summary>
   Private _nStCopyDok As Integer

   ''' <summary>
   ''' Builds the print layout for the code list named in _sSifrant and opens it in the preview
   ''' window. It returns without output if the criteria form is not confirmed or the copy dialog
   ''' reports 0 copies. Any exception is only logged through _HisLog. The Finally block runs on
   ''' every exit path, including the early Return and Exit Sub, and releases the font, graphics
   ''' object and both forms.
   ''' </summary>
   Sub _TiskajSifrant(ByVal _sSifrant As String)

      Dim _objSplosna As New Splosna

      Dim _nStCopy, _nStrIn As Integer
      Dim _sTitle As String = ""
      Dim _sBesedilo As String
      Dim _objSetPosDT As New DataTable
      Dim _sPrnName As String
      Dim _objSifPosDT As New DataTable
      Dim _objTmpDT As New DataTable
      Dim _objFindDT As New DataTable
      Dim _objFindDR As DataRow
      Dim _objHiBrowseDT As New DataTable
      Dim _objHiBrowseDR, _objSifPosDR As DataRow
      Dim _objForm As New Form
      Dim _objGraphics As Graphics
      Dim _objFont As Font
      ' _nMaxHeight collects the tallest cell of the current record and becomes the row height;
      ' _nMax is the width in millimetres given to the current field.
      Dim _nMaxHeight, _nMax As Double
      Dim _nSirinaTeksta As Double
      Dim _nFontStyle As FontStyle
      ' Margin defaults in millimetres; the user's settings read from nastavitve further down can
      ' replace each of them.
      Dim _nRobLevi As Single = 12.0
      Dim _nRobVrh As Single = 9.0
      Dim _nRobSpodnji As Single = 9.0
      Dim _nRobDesni As Single = 9.0
      Dim _nSirStrani As Double = 210 'A4 format papirja;
      Dim _nDolStrani As Single = 297 'A4 format papirja;
      ' Page counter shared with _SifrantHeaderPrintanje, which stamps it on every header row it
      ' writes, just as the data rows here are stamped.
      Dim _nPage As Integer = 1
      ' _nCurrentYsir is the vertical position where the next row starts; _nCurrentX2sir is the
      ' left edge of the next cell within the current row.
      Dim _nCurrentYsir, _nCurrentX2sir As Double
      ' Filter and sort text filled by _Skupni_pogoj; both stay empty when no criteria form is
      ' shown, and only the BLAGO and STRANKE queries use them.
      Dim _sPogoj As String = ""
      Dim _sOrder As String = ""
      ' Font name, size and alignment code of the current cell; index 2 holds the PORAVNAVA code
      ' that the wrapping rules test.
      Dim _sOblikaArray(2) As String
      Dim _objHiBrowsePreview As HiBrowsePreview
      Dim _nYsir As Single
      ' Set once a multi-line cell had to be given a smaller font. Because it is declared at
      ' method level, it stays set for the rest of this call, and word wrapping of later over-wide
      ' cells is then skipped.
      Dim _bVečVrstic As Boolean
      Try

         _sTitle = _sSifrant

         ' Looks on the "D" connection for P_HiText entries of this list; any rows mean a filter
         ' form is defined for it.
         Using _objHDA As New HDABase("D", 120)
            _objHDA._sSQL = "SELECT * FROM " & _sSifrant & " WHERE TIP='P_HiText'"
            _objHDA._FillDataTable(_objSetPosDT)
         End Using

         If _objSetPosDT.Rows.Count > 0 Then

            ' The criteria dialog is sized, then filled with text inputs, two radio-button groups
            ' and buttons loaded from the definitions for this list, and shown modally.
            _objSplosna.Height = 410
            _objSplosna.Width = 720
            _objSplosna.Text = "Kriterij tiskanja šifranta - " & _sSifrant.ToUpper
            _Nalozi_HiText("P_HiText", _sSifrant, _objSplosna, False, Nothing, _objSplosna._objPanelZgornji, Nothing)
            _Nalozi_Option("P_RadioButton1", _sSifrant, _objSplosna, "P_RadioButtonGroupBox1", _objSplosna._objPanelZgornji)
            _Nalozi_Option("P_RadioButton2", _sSifrant, _objSplosna, "P_RadioButtonGroupBox2", _objSplosna._objPanelZgornji)
            _Nalozi_Command("P_Button", _sSifrant, _objSplosna, Nothing, _objSplosna._objPanelSpodnji)
            _Pocisti_Hitext(_objSplosna)
            _objSplosna._Preusmeritve()
            _objSplosna.ShowDialog()
            ' The dialog reports its outcome through Tag. Only "Naprej" continues, and
            ' _Skupni_pogoj then derives _sPogoj and _sOrder from the dialog's inputs.
            If _objSplosna.Tag = "Naprej" Then
               _Skupni_pogoj(_objSplosna, "<<>>", _sPogoj, _sOrder, "")
            Else
               ' Leaving here still runs the Finally block, so the criteria dialog is disposed.
               Return
            End If

         End If

         ' Each known list gets a readable title and its own query. The comparison goes through
         ' UCase, so the case of the passed name does not matter in this chain.
         If UCase(_sSifrant) = "BLAGO" Then
            _sTitle = "Šifrant ARTIKLOV"
            Using _objHDA As New HDABase("P", 120)
               ' With a condition "x=1" and no order, the text becomes "select * from blago  where
               ' x=1 order by sifrablaga"; a user order replaces the default sorting by
               ' sifrablaga.
               _objHDA._sSQL = "select * from blago " & IIf(Trim(_sPogoj) <> "", " where ", "") & _sPogoj & IIf(Trim(_sOrder) <> "", " ORDER BY " & _sOrder, " order by sifrablaga")
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "SKLAD" Then
            _sTitle = "Šifrant SKLADIŠČ"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from sklad order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "ANALITIKE" Then
            _sTitle = "Šifrant ANALITIK"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from analitike order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "DAVKI" Then
            _sTitle = "Šifrant DAVKOV"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from davki order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "GRUPEB" Then
            _sTitle = "Šifrant GRUP blaga"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from GRUPEB order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "GRUPEPB" Then
            _sTitle = "Šifrant PODGRUP blaga"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from GRUPEPB order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "GRUPEPPB" Then
            _sTitle = "Šifrant POD PODGRUP blaga"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from GRUPEPPB order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "GRUPES1" Then
            _sTitle = "Šifrant DEJAVNOSTI STRANK"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from grupes1 order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "GRUPES2" Then
            _sTitle = "Šifrant SKUPIN STRANK"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from grupes2 order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "NACPLAC" Then
            _sTitle = "Šifrant NAČINOV PLAČILA"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from nacplac order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "OBRENOTA" Then
            _sTitle = "Šifrant OBRAČUNSKIH ENOT"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from obrenota order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "STRANKE" Then
            _sTitle = "Šifrant STRANK"
            Using _objHDA As New HDABase("P", 120)
               ' Customers are left-joined to STRNAZ so NAZIV is available as a printable field; a
               ' customer with no STRNAZ row gets a null NAZIV, which later prints as an empty
               ' string.
               _objHDA._sSQL = "select ST.*, STN.NAZIV from stranke ST LEFT JOIN STRNAZ STN ON ST.SIFRA=STN.SIFRA " & IIf(Trim(_sPogoj) <> "", " where ", "") & _sPogoj & IIf(Trim(_sOrder) <> "", " ORDER BY " & _sOrder, " order by ST.sifra")
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "ODVSTR" Then
            _sTitle = "ODVISNIH STROŠKOV"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from odvstr order by sifra"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "POSTE" Then
            _sTitle = "Šifrant POŠT"
            Using _objHDA As New HDABase("P", 120)
               ' "order by 1" sorts by the table's first column, whatever it is named.
               _objHDA._sSQL = "select * from poste order by 1"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "VALUTA" Then
            _sTitle = "Šifrant VALUT"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from valuta order by 1"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         ElseIf UCase(_sSifrant) = "VOZILA" Then
            _sTitle = "Šifrant VOZIL"
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from vozila order by 1"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         Else
            ' Lists not named above print under their upper-case name and are sorted by their
            ' first column.
            _sTitle = UCase(_sSifrant)
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select * from " & UCase(_sSifrant) & " order by 1"
               _objHDA._FillDataTable(_objFindDT)
            End Using
         End If

         ' The copy dialog is used through a shared instance, so these values are cleared before
         ' each showing.
         DokumentIzbTisk._sTabelaGlava = ""
         DokumentIzbTisk._sObrenota = ""
         DokumentIzbTisk.ShowDialog()
         ' ShowDialog is modal, so these values are read after the user closes it. Tag carries the
         ' number of copies chosen, and 0 is treated as cancel below.
         _nStCopy = DokumentIzbTisk.Tag
         _nStCopyDok = Convert.ToInt32(DokumentIzbTisk.NumericUpDown1.Value)

         _sPrnName = DokumentIzbTisk._objPrintersCB.Text
         DokumentIzbTisk.Close()
         DokumentIzbTisk.Dispose()
         ' Disposing the shared instance and setting it to Nothing makes the next use start from a
         ' new dialog.
         DokumentIzbTisk = Nothing

         If _nStCopy = 0 Then Exit Sub

         ' The layout table gets 17 cell groups, so the printed field list for a row may hold at
         ' most 17 fields.
         _CreateHiBROWTaBRAM(_objHiBrowseDT, 17)

         Using _objHDA As New HDABase("P", 120)
            ' Only fields marked for printing (izpis=1) are loaded, in I_ZAP order. These rows
            ' define the data columns and are also passed to the header, which prints their
            ' captions.
            _objHDA._sSQL = "select * from i_sifrant where sifrant='" & Replace(_sSifrant, "'", "''") & "' and izpis=1 order by i_zap"
            _objHDA._FillDataTable(_objSifPosDT)
         End Using

         Using _objHDA As New HDABase("P", 120)
            ' proginf supplies the company name and address for the header; only its first row is
            ' used.
            _objHDA._sSQL = "select * from proginf"
            _objHDA._FillDataTable(_objTmpDT)
         End Using

         'nalaganje podatkov

         _objGraphics = _objForm.CreateGraphics
         ' A graphics object from a form that is never shown serves only for measuring text.
         ' Millimetre units keep the measurements in the same unit as the page size and margins.
         _objGraphics.PageUnit = GraphicsUnit.Millimeter
         ' Defaults are set again just before the user's settings are read, so any missing setting
         ' keeps them.
         _nRobLevi = 12.0
         _nRobVrh = 9.0
         _nRobSpodnji = 9.0
         _nRobDesni = 9.0
         Using _objHDA As New HDABase("P", 120)
            ' Reads the user's margin settings. Each value found overwrites its default, and Int
            ' drops the fraction, so a stored 12.7 becomes 12.
            _objHDA._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and (UPPER(spremenljivka)='ROB_LEVO' or UPPER(spremenljivka)='ROB_DESNO' or UPPER(spremenljivka)='ROB_ZGORAJ' or UPPER(spremenljivka)='ROB_SPODAJ' or UPPER(spremenljivka)='T_PAPERSIZE' ) "
            _objHDA._FillDataReader()
            If _objHDA._objDataReader.HasRows Then
               Do While _objHDA._objDataReader.Read
                  If _objHDA._objDataReader("spremenljivka").ToString.ToUpper = "ROB_LEVO" Then
                     _nRobLevi = Int(_objHDA._objDataReader("vrednost"))
                  ElseIf _objHDA._objDataReader("spremenljivka").ToString.ToUpper = "ROB_DESNO" Then
                     _nRobDesni = Int(_objHDA._objDataReader("vrednost"))
                  ElseIf _objHDA._objDataReader("spremenljivka").ToString.ToUpper = "ROB_ZGORAJ" Then
                     _nRobVrh = Int(_objHDA._objDataReader("vrednost"))
                  ElseIf _objHDA._objDataReader("spremenljivka").ToString.ToUpper = "ROB_SPODAJ" Then
                     _nRobSpodnji = Int(_objHDA._objDataReader("vrednost"))
                  End If
               Loop
            End If
         End Using
         ' Usable area: with default margins A4 gives 210 - (9 + 12) = 189 mm of width and 297 -
         ' (9 + 9) = 279 mm of height.
         _nSirStrani = _nSirStrani - (_nRobDesni + _nRobLevi)
         _nDolStrani = _nDolStrani - (_nRobVrh + _nRobSpodnji)
         ' Customers and articles print landscape, so width and height are swapped; with default
         ' margins that gives 279 mm wide and 189 mm high. This test is case-sensitive, unlike the
         ' UCase chain above. It matches the LEZECE orientation given to the preview.
         If _sSifrant = "STRANKE" Or _sSifrant = "BLAGO" Then
            _nYsir = _nDolStrani
            _nDolStrani = _nSirStrani
            _nSirStrani = _nYsir
         End If

         ' The first row starts at the top margin. The page-1 header is written only when proginf
         ' returned a row, because the header reads that row.
         _nCurrentYsir = _nRobVrh
         ' Izpis Glave
         If _objTmpDT.Rows.Count > 0 Then

            'Glava SQL(Header)
            _SifrantHeaderPrintanje(_objHiBrowseDT, _objTmpDT, _objGraphics, _nRobLevi, _nCurrentYsir, _nPage, _sTitle, _nSirStrani, _objSifPosDT)

         End If

         ' Data rows are built only when at least one field is marked for printing; otherwise the
         ' preview holds just the header.
         If _objSifPosDT.Rows.Count > 0 Then


            _nFontStyle = FontStyle.Regular
            _objFont = Nothing
            _nFontStyle = FontStyle.Regular
            _sOblikaArray(0) = "Arial"
            _sOblikaArray(1) = 8
            _sOblikaArray(2) = ""

            ' Every cell is measured with this Arial 8 regular font, whatever font the field's
            ' oblika names.
            _objFont = New Font(_sOblikaArray(0), CSng(_sOblikaArray(1)), _nFontStyle)

            ' One layout row is built per record. Each printed field becomes cell N, written into
            ' COLN, CXCN, PORCN and FontCN in I_SIFRANT order, with N counted by _nStrIn.
            For Each _objFindDR In _objFindDT.Rows

               _nMaxHeight = 0
               _nStrIn = 0
               ' Cells start 9 mm from the left whatever _nRobLevi holds; the left margin only
               ' positions the header texts.
               _nCurrentX2sir = 9.0

               _objHiBrowseDR = _objHiBrowseDT.NewRow
               For Each _objSifPosDR In _objSifPosDT.Rows

                  'napolnimo HBDT polja con vrednostmi iz HBT
                  _nStrIn += 1
                  ' The value is looked up by the column name stored in polje, so polje must name
                  ' a column of the loaded records; a null value becomes an empty string.
                  _sBesedilo = _objFindDR(_objSifPosDR("polje").ToString).ToString

                  _nSirinaTeksta = _TextWidth(_objGraphics, _sBesedilo, _objFont)
                  ' The column width is a share of the usable width: procent 25 on 189 mm gives
                  ' 47.25 mm.
                  _nMax = _nSirStrani * (_objSifPosDR("procent") / 100)

                  _sOblikaArray(2) = _objSifPosDR("PORAVNAVA").ToString

                  ' Right-aligned cells are anchored at their right edge and others at their left.
                  ' For a cell starting at 9 mm and 47.25 mm wide, R gives CXC 56.25 and L gives
                  ' 9.
                  If _objSifPosDR("PORAVNAVA").ToString = "R" Then
                     _objHiBrowseDR("CXC" & Trim(Str(_nStrIn))) = _nCurrentX2sir + _nMax
                  Else
                     _objHiBrowseDR("CXC" & Trim(Str(_nStrIn))) = _nCurrentX2sir
                  End If
                  _objHiBrowseDR("PORC" & Trim(Str(_nStrIn))) = _objSifPosDR("PORAVNAVA").ToString

                  ' The field's own font description is stored for the preview, even though the
                  ' measuring here used the 8-point font.
                  _objHiBrowseDR("FontC" & Trim(Str(_nStrIn))) = _objSifPosDR("oblika").ToString

                  Dim _nVelFonta As Integer
                  Dim _sVrstica As String
                  Dim _nZadnjiPresledek, _nZacetek As Integer
                  Dim _sRezultat As String
                  Dim _bPrvaVrstica As Boolean = False
                  Dim _bSkrajsaj As Boolean = False
                  ' Word wrapping applies only to single-line text wider than its column. Text
                  ' that already contains line breaks goes to the font-shrinking branch instead.
                  If _nSirinaTeksta > _nMax And InStr(1, _sBesedilo, vbCrLf) = 0 Then
                     If Not _bVečVrstic Then
                        _sVrstica = ""
                        _sRezultat = ""
                        _bPrvaVrstica = True
                        _nZadnjiPresledek = 0
                        _nZacetek = 0
                        ' Builds the wrapped text one character at a time. A character is appended
                        ' while the trimmed line still fits the column, and the position of the
                        ' last space is remembered so left-aligned text can break at a word.
                        For _nZnak As Integer = 1 To Len(_sBesedilo)
                           If _TextWidth(_objGraphics, RTrim(_sVrstica & Mid(_sBesedilo, _nZnak, 1)), _objFont) <= _nMax Then
                              _sVrstica &= Mid(_sBesedilo, _nZnak, 1)
                              If Mid(_sBesedilo, _nZnak, 1) = " " Then _nZadnjiPresledek = _nZnak
                           Else
                              If _bSkrajsaj And UCase(_sOblikaArray(2)) = "L" Then
                                 _sVrstica = _Left(_sVrstica, _sVrstica.Length - 1) & "»"
                                 _sRezultat = ""
                                 Exit For
                              End If
                              ' For right-aligned text the line's last character is replaced by »
                              ' and the scan steps back one position, so the replaced character
                              ' starts the next line.
                              If UCase(_sOblikaArray(2)) = "R" Then
                                 If Len(_sVrstica) > 0 Then
                                    _nZnak -= 1
                                    _sVrstica = Left(_sVrstica, Len(_sVrstica) - 1) & Chr(187)
                                 Else
                                    _sVrstica = ""
                                 End If
                              End If
                              ' Left-aligned text with an earlier space is cut back at that space,
                              ' and scanning resumes right after it. If "ABC DE" fits but "ABC
                              ' DEF" does not, the first line becomes "ABC " and the next one
                              ' starts at "D".
                              If UCase(_sOblikaArray(2)) = "L" And _nZadnjiPresledek > 1 And _nZadnjiPresledek - _nZacetek >= 0 And Right(_sVrstica, 1) <> " " Then
                                 _nZnak = _nZadnjiPresledek + 1
                                 If Not (_nZadnjiPresledek - _nZacetek < 0) Then
                                    _sVrstica = Left(_sVrstica, _nZadnjiPresledek - _nZacetek)
                                 Else
                                    _sVrstica = ""
                                 End If
                                 _nZadnjiPresledek = 0
                              End If
                              ' Each finished line ends with a line break. The first one also sets
                              ' MaxHeightCRLF to the height of a single line.
                              _sRezultat = _sRezultat & _sVrstica & vbCrLf
                              If _bPrvaVrstica Then
                                 _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objGraphics, _sVrstica, _objFont)
                                 _bPrvaVrstica = False
                              End If
                              ' The next line starts with the character that did not fit, or with
                              ' the character after the break.
                              If _nZnak > 1 Then
                                 _sVrstica = Mid(_sBesedilo, _nZnak, 1)
                                 _nZacetek = _nZnak
                              Else
                                 _sVrstica = ""
                                 _nZacetek = 0
                              End If
                           End If
                        Next
                        ' Whatever is left after the last break forms the final line, and the cell
                        ' text becomes the whole wrapped block.
                        _sRezultat &= _sVrstica
                        _sBesedilo = _sRezultat
                        _nSirinaTeksta = _TextWidth(_objGraphics, _sBesedilo, _objFont)
                     End If
                  Else
                     ' For text that already has line breaks, the first line's height counts
                     ' toward the row height. If the whole block would pass the bottom of the
                     ' page, a smaller font is tried.
                     If InStr(1, _sBesedilo, vbCrLf) > 0 Then
                        If _nMaxHeight < _TextHeight(_objGraphics, Left(_sBesedilo, InStr(1, _sBesedilo, vbCrLf) - 1), _objFont) Then _nMaxHeight = _TextHeight(_objGraphics, Left(_sBesedilo, InStr(1, _sBesedilo, vbCrLf) - 1), _objFont)
                        If _TextHeight(_objGraphics, _sBesedilo, _objFont) + _nCurrentYsir > _nDolStrani Then
                           _nVelFonta = CInt(_objFont.Size)
                           ' The size steps down while at least 8 points remain. With the 8-point
                           ' font measured here, 8 - 0.5 = 7.5 is below 8, so no smaller size is
                           ' tried.
                           Do While _nVelFonta - 0.5 >= 8
                              _nVelFonta = CInt(_nVelFonta - 0.5)
                              Dim _objManjsiFont As New Font(_objFont.Name, _nVelFonta, _nFontStyle)
                              If _TextHeight(_objGraphics, _sBesedilo, _objManjsiFont) + _nCurrentYsir <= _nDolStrani Then
                                 _bVečVrstic = True
                                 ' A size that fits is written into the field's font description
                                 ' by replacing its ";8;" part, and the row is marked through
                                 ' _bVečVrstic.
                                 _objHiBrowseDR("FontC" & Trim(Str(_nStrIn))) = Replace(_objSifPosDR("oblika").ToString, ";8;", ";" & _objManjsiFont.Size & ";")
                                 _objManjsiFont.Dispose()
                                 _objManjsiFont = Nothing
                                 Exit Do
                              End If
                              _objManjsiFont.Dispose()
                              _objManjsiFont = Nothing
                           Loop
                        End If
                     End If
                  End If

                  ' Stores the final cell text; its full measured height, wrapped lines included,
                  ' can raise the row height, and X then moves on by the column width.
                  _objHiBrowseDR("COL" & Trim(Str(_nStrIn))) = _sBesedilo
                  If _nMaxHeight < _TextHeight(_objGraphics, _sBesedilo, _objFont) Then _nMaxHeight = _TextHeight(_objGraphics, _sBesedilo, _objFont)

                  'END vrstice v female horizontalno, ko gledamo v HBT...

                  _nCurrentX2sir += _nMax

               Next

               ' Row metadata: the number of cells and the height used to advance the vertical
               ' position.
               _objHiBrowseDR("maxcol") = _objSifPosDT.Rows.Count
               _objHiBrowseDR("maxHeight") = _nMaxHeight

               ' kontrola višine pred dodajanjem vrstice
               If _nCurrentYsir + _nMaxHeight > _nDolStrani Then
                  ' A record that would cross the bottom moves to a new page, below that page's
                  ' header. The header call itself moves _nCurrentYsir down past its own rows.
                  _nCurrentYsir = _nRobVrh
                  _nPage += 1

                  'Glava SQL(Header)
                  _SifrantHeaderPrintanje(_objHiBrowseDT, _objTmpDT, _objGraphics, _nRobLevi, _nCurrentYsir, _nPage, _sTitle, _nSirStrani, _objSifPosDT)

               End If
               ' CurrentX2 and CurrentY2 are 0 for text rows; rule rows use CurrentX2 as the
               ' rule's end.
               _objHiBrowseDR("CurrentX2") = 0
               _objHiBrowseDR("CurrentY2") = 0
               ' Position and page are stamped after the page check, so the row carries the page
               ' it is actually placed on.
               _objHiBrowseDR("CurrentY") = _nCurrentYsir
               _objHiBrowseDR("page") = _nPage
               _objHiBrowseDR("oznaci") = 1

               _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
               ' AcceptChanges after each Add leaves the table without pending changes when the
               ' preview receives it.
               _objHiBrowseDT.AcceptChanges()

               ' Advances by the row height. If the position is now past the bottom, a new page
               ' and header start, so the next record begins below a fresh header.
               _nCurrentYsir = _nCurrentYsir + _objHiBrowseDR("maxHeight")

               ' kontrola višine pri prehodu na nov odstavek
               If _nCurrentYsir > _nDolStrani Then
                  _nCurrentYsir = _nRobVrh
                  _nPage += 1

                  'Glava SQL(Header)
                  _SifrantHeaderPrintanje(_objHiBrowseDT, _objTmpDT, _objGraphics, _nRobLevi, _nCurrentYsir, _nPage, _sTitle, _nSirStrani, _objSifPosDT)

               End If

               ' Customer lists get extra space after each record: an empty 12-point row, then a
               ' rule across the usable width.
               If _sSifrant = "STRANKE" Then
                  _objHiBrowseDR = _objHiBrowseDT.NewRow
                  _sBesedilo = ""
                  _objHiBrowseDR("COL1") = ""
                  _objHiBrowseDR("CXC1") = 91.2
                  _objHiBrowseDR("pORC1") = "C"
                  _objHiBrowseDR("FontC1") = "Arial;12;True;False;False;16777215;0;142,4;"
                  _objHiBrowseDR("maxcol") = 1
                  ' The spacer's height is the measured height of an empty string in the current
                  ' font.
                  _objHiBrowseDR("maxHeight") = _TextHeight(_objGraphics, _sBesedilo, _objFont)
                  _objHiBrowseDR("CurrentX2") = 0
                  _objHiBrowseDR("CurrentY2") = 0
                  _objHiBrowseDR("CurrentY") = _nCurrentYsir
                  _objHiBrowseDR("page") = _nPage
                  _objHiBrowseDR("oznaci") = 1
                  _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objGraphics, _sBesedilo, _objFont)

                  _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
                  _objHiBrowseDT.AcceptChanges()

                  _nCurrentYsir = _nCurrentYsir + _objHiBrowseDR("maxHeight")


                  _nFontStyle = FontStyle.Regular
                  ' The measuring font is rebuilt as the same Arial 8 regular, so later records
                  ' are measured exactly as before.
                  _objFont.Dispose()
                  _nFontStyle = FontStyle.Regular
                  _objFont = New Font("Arial", 8, _nFontStyle)
                  _objHiBrowseDR = _objHiBrowseDT.NewRow

                  ' A "/LINE/" row, built the same way as in the header, runs from x 9 to the
                  ' usable width and reserves 1 mm of height.
                  _objHiBrowseDR("Col1") = "/LINE/"
                  _objHiBrowseDR("CXC1") = 9
                  _objHiBrowseDR("CurrentX2") = _nSirStrani
                  _objHiBrowseDR("MaxCol") = 1
                  _objHiBrowseDR("MaxHeight") = 1 'črta!!!
                  _objHiBrowseDR("Currenty") = _nCurrentYsir
                  _objHiBrowseDR("Oznaci") = False
                  _objHiBrowseDR("Page") = _nPage
                  _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
                  _objHiBrowseDR = Nothing

                  ' The rule advances the position by its 1 mm. Crossing the bottom here also
                  ' starts a new page with a header.
                  _nCurrentYsir = _nCurrentYsir + 1

                  ' kontrola višine pri prehodu na nov odstavek
                  If _nCurrentYsir > _nDolStrani Then
                     _nCurrentYsir = _nRobVrh
                     _nPage += 1

                     'Glava SQL(Header)
                     _SifrantHeaderPrintanje(_objHiBrowseDT, _objTmpDT, _objGraphics, _nRobLevi, _nCurrentYsir, _nPage, _sTitle, _nSirStrani, _objSifPosDT)

                  End If

               End If
            Next


         End If


         ' The preview receives the finished layout table. The two lists whose page size was
         ' swapped get landscape orientation.
         _objHiBrowsePreview = New HiBrowsePreview
         If _sSifrant = "STRANKE" Or _sSifrant = "BLAGO" Then
            _objHiBrowsePreview._sOrientation = "LEZECE"
         End If
         ' Opens as an MDI child that fills the parent below its menu and toolbar. Show is not
         ' modal, so this method returns while the preview stays open.
         _objHiBrowsePreview.MdiParent = AppVars._MDIParent
         _objHiBrowsePreview.Width = AppVars._MDIParent.Width
         _objHiBrowsePreview.Height = AppVars._MDIParent.Height - AppVars._MDIParent.MenuStrip.Height - AppVars._MDIParent.ToolStrip.Height
         _objHiBrowsePreview.ToolStripButton3.Enabled = False
         _objHiBrowsePreview._objPogForm = Nothing
         _objHiBrowsePreview._sOpisPregleda = _sTitle
         _objHiBrowsePreview._sTabelaDic = ""
         _objHiBrowsePreview._objVrsticaDT = Nothing
         _objHiBrowsePreview._bTopMargine = False
         _objHiBrowsePreview._objMojDT = _objHiBrowseDT '  -- pregledovalnik

         _objHiBrowsePreview.Show()


      Catch ex As Exception
         ' Errors are only logged, and the user gets no message from this method.
         _HisLog(ex.Message & "/" & ex.ToString, False)
      Finally

         ' The font and graphics object may still be Nothing if an error came before they were
         ' created, hence the checks.
         If _objFont IsNot Nothing Then _objFont.Dispose()
         If _objGraphics IsNot Nothing Then _objGraphics.Dispose()
         _objForm.Dispose()
         _objSplosna.Dispose()
         _objSplosna.Close()
         _objSplosna = Nothing

      End Try

   End Sub
   ''' <summary>
   ''' Appends the page header rows for page _nPage, starting at _nCurrentY and leaving it below the
   ''' header. The rows are: company name, second name line with page number, address with date,
   ''' list title, an empty row, a rule, the column captions and another rule. _nCurrentY is an
   ''' Integer passed ByRef, so each added height is rounded to whole millimetres, and the caller's
   ''' Double gets the rounded value back. If proginf has no row, reading row 0 throws before any
   ''' row is added, and the error is only logged.
   ''' </summary>
   Sub _SifrantHeaderPrintanje(ByRef _objHiBrowseDT As DataTable, _objProgInfDT As DataTable, _objTiskalnik As Graphics, _nRobLevi As Integer, _
                               ByRef _nCurrentY As Integer, ByRef _nPage As String, _sOpis_Sifranta As String, _nSirStrani As Integer, _objIzpisDT As DataTable)
      Dim _objFont As Font
      Dim _nMaxHeight, _nCurrentX2 As Double
      Dim _nFontStyle As FontStyle
      Dim _sTitle As String
      Dim _objTmpDR As DataRow
      Dim _nMaxCol As Integer
      Dim _nMax, _nSirinaTeksta As Double
      Dim _objHiBrowseDR As DataRow
      Try
         _nFontStyle = FontStyle.Regular
         _nFontStyle = _nFontStyle Or FontStyle.Bold
         ' Company name in 12-point bold; the same font measures the row height.
         _objFont = New Font("Arial", 12, _nFontStyle)

         'ime podjetja iz šifranta prog_info - header
         _sTitle = _objProgInfDT.Rows(0)("NAZIV").ToString
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("COL1") = _sTitle
         ' Header texts start at the left margin, unlike data cells, which start at 9 mm.
         _objHiBrowseDR("CXC1") = _nRobLevi
         _objHiBrowseDR("pORC1") = "L"
         _objHiBrowseDR("FontC1") = "Arial;12;True;False;False;16777215;0;178;"

         _objHiBrowseDR("maxcol") = 1
         _objHiBrowseDR("maxHeight") = _TextHeight(_objTiskalnik, _sTitle, _objFont)
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 0
         _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objTiskalnik, _sTitle, _objFont)

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         ' Each header row moves the position down by its own measured height.
         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")

         _nFontStyle = FontStyle.Regular
         _objFont.Dispose()
         _nFontStyle = FontStyle.Regular
         _nFontStyle = _nFontStyle Or FontStyle.Bold
         _objFont = New Font("Arial", 8, _nFontStyle)

         'naslov podetja iz šifranta prog_info - header
         _sTitle = _objProgInfDT.Rows(0)("NAZIV1").ToString

         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("COL1") = _sTitle
         _objHiBrowseDR("CXC1") = _nRobLevi
         _objHiBrowseDR("pORC1") = "L"
         _objHiBrowseDR("FontC1") = "Arial;8;False;False;False;16777215;0;53,4;"
         ' "Stran:" and the page number share x 183.76 but use alignment codes D and L. The
         ' position is fixed, whatever the page width or orientation.
         _objHiBrowseDR("COL2") = "Stran:"
         _objHiBrowseDR("CXC2") = 183.76
         _objHiBrowseDR("pORC2") = "D"
         _objHiBrowseDR("FontC2") = "Arial;8;False;False;False;16777215;0;53,4;"
         _objHiBrowseDR("COL3") = Trim(Str(_nPage))
         _objHiBrowseDR("CXC3") = 183.76
         _objHiBrowseDR("pORC3") = "L"
         _objHiBrowseDR("FontC3") = "Arial;8;False;False;False;16777215;0;53,4;"
         _objHiBrowseDR("maxcol") = 3
         _objHiBrowseDR("maxHeight") = _TextHeight(_objTiskalnik, _sTitle, _objFont)
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 1
         _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objTiskalnik, _sTitle, _objFont)

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")

         _nFontStyle = FontStyle.Regular
         _objFont.Dispose()
         _nFontStyle = FontStyle.Regular
         _objFont = New Font("Arial", 8, _nFontStyle)

         'naslov iz šifranta prog_info - header
         _sTitle = _objProgInfDT.Rows(0)("naslov").ToString & ", " & _objProgInfDT.Rows(0)("posta").ToString & " " & _objProgInfDT.Rows(0)("kraj").ToString

         ' The address line is composed as "naslov, posta kraj", for example "Main 1, 1000 Town".
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("COL1") = _sTitle
         _objHiBrowseDR("CXC1") = _nRobLevi
         _objHiBrowseDR("pORC1") = "L"
         _objHiBrowseDR("FontC1") = "Arial;8;False;False;False;16777215;0;53,4;"
         _objHiBrowseDR("COL2") = "Datum:"
         _objHiBrowseDR("CXC2") = 183.76
         _objHiBrowseDR("pORC2") = "D"
         _objHiBrowseDR("FontC2") = "Arial;8;False;False;False;16777215;0;53,4;"
         ' The date is today's, formatted as the current culture's short date.
         _objHiBrowseDR("COL3") = FormatDateTime(Now.Date, DateFormat.ShortDate)
         _objHiBrowseDR("CXC3") = 183.76
         _objHiBrowseDR("pORC3") = "L"
         _objHiBrowseDR("FontC3") = "Arial;8;False;False;False;16777215;0;53,4;"
         _objHiBrowseDR("maxcol") = 3
         _objHiBrowseDR("maxHeight") = _TextHeight(_objTiskalnik, _sTitle, _objFont)
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 1
         _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objTiskalnik, _sTitle, _objFont)

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")

         _nFontStyle = FontStyle.Regular
         _objFont.Dispose()
         _nFontStyle = FontStyle.Regular
         _nFontStyle = _nFontStyle Or FontStyle.Bold
         _objFont = New Font("Arial", 12, _nFontStyle)

         'Vrh glave
         _sTitle = _sOpis_Sifranta

         ' The list title is placed at x 91.2 with alignment C, in 12-point bold.
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("COL1") = _sTitle
         _objHiBrowseDR("CXC1") = 91.2
         _objHiBrowseDR("pORC1") = "C"
         _objHiBrowseDR("FontC1") = "Arial;12;True;False;False;16777215;0;142,4;"

         _objHiBrowseDR("maxcol") = 1
         _objHiBrowseDR("maxHeight") = _TextHeight(_objTiskalnik, _sTitle, _objFont)
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 1
         _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objTiskalnik, _sTitle, _objFont)

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")
         'Prazna vrstica
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         ' Empty spacer row; its height is measured from the title text with the 12-point font, so
         ' it equals the title row's height.
         _objHiBrowseDR("COL1") = ""
         _objHiBrowseDR("CXC1") = 91.2
         _objHiBrowseDR("pORC1") = "C"
         _objHiBrowseDR("FontC1") = "Arial;12;True;False;False;16777215;0;142,4;"

         _objHiBrowseDR("maxcol") = 1
         _objHiBrowseDR("maxHeight") = _TextHeight(_objTiskalnik, _sTitle, _objFont)
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 1
         _objHiBrowseDR("MaxHeightCRLF") = _TextHeight(_objTiskalnik, _sTitle, _objFont)

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")

         _nFontStyle = FontStyle.Regular
         _objFont.Dispose()
         _nFontStyle = FontStyle.Regular
         _nFontStyle = _nFontStyle Or FontStyle.Bold
         _objFont = New Font("Arial", 8, _nFontStyle)


         ' Rule above the captions, 1 mm high, from x 9 to the usable width passed in _nSirStrani.
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("Col1") = "/LINE/"
         _objHiBrowseDR("CXC1") = 9
         _objHiBrowseDR("CurrentX2") = _nSirStrani
         _objHiBrowseDR("MaxCol") = 1
         _objHiBrowseDR("MaxHeight") = 1 'črta!!!
         _objHiBrowseDR("Currenty") = _nCurrentY
         _objHiBrowseDR("Oznaci") = False
         _objHiBrowseDR("Page") = _nPage
         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDR = Nothing

         _nCurrentY = _nCurrentY + 1

         '1 vrstica v female horizontalno, ko gledamo v HBT...
         _nMaxHeight = 0
         ' The caption row uses the same X rules as the data rows in _TiskajSifrant: start at 9
         ' mm, width as a procent share, R anchored at the right edge. This keeps captions aligned
         ' over their columns.
         _nMaxCol = 0
         _nCurrentX2 = 9.0


         _objHiBrowseDR = _objHiBrowseDT.NewRow
         For Each _objTmpDR In _objIzpisDT.Rows

            _nMaxCol += 1
            ' Each caption is the opis of an I_SIFRANT row. It is measured in 8-point bold, and
            ' the tallest caption sets the row height.
            _sTitle = _objTmpDR("opis").ToString
            _nSirinaTeksta = _TextWidth(_objTiskalnik, _sTitle, _objFont)
            _nMax = _nSirStrani * (_objTmpDR("procent") / 100)

            _objHiBrowseDR("COL" & Trim(Str(_nMaxCol))) = _sTitle
            If _objTmpDR("PORAVNAVA").ToString = "R" Then
               _objHiBrowseDR("CXC" & Trim(Str(_nMaxCol))) = _nCurrentX2 + _nMax
            Else
               _objHiBrowseDR("CXC" & Trim(Str(_nMaxCol))) = _nCurrentX2
            End If

            _objHiBrowseDR("PORC" & Trim(Str(_nMaxCol))) = _objTmpDR("PORAVNAVA").ToString
            _objHiBrowseDR("FontC" & Trim(Str(_nMaxCol))) = _objTmpDR("oblika").ToString
            If _nMaxHeight < _TextHeight(_objTiskalnik, _sTitle, _objFont) Then _nMaxHeight = _TextHeight(_objTiskalnik, _sTitle, _objFont)
            _nCurrentX2 = _nCurrentX2 + _nMax
         Next


         _objHiBrowseDR("maxcol") = _objIzpisDT.Rows.Count
         _objHiBrowseDR("maxHeight") = _nMaxHeight
         _objHiBrowseDR("CurrentX2") = 0
         _objHiBrowseDR("CurrentY2") = 0
         _objHiBrowseDR("CurrentY") = _nCurrentY
         _objHiBrowseDR("page") = _nPage
         _objHiBrowseDR("oznaci") = 1
         _objHiBrowseDR("MaxHeightCRLF") = _nMaxHeight

         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)
         _objHiBrowseDT.AcceptChanges()

         _nCurrentY = _nCurrentY + _objHiBrowseDR("maxHeight")
         'END vrstice v female horizontalno, ko gledamo v HBT...

         _nFontStyle = FontStyle.Regular
         ' Font rebuilt before the closing rule so the Finally block always has a current font to
         ' dispose.
         _objFont.Dispose()
         _nFontStyle = FontStyle.Regular
         _nFontStyle = _nFontStyle Or FontStyle.Bold
         _objFont = New Font("Arial", 8, _nFontStyle)


         ' Closing rule under the captions. The position ends 1 mm lower, which is where the first
         ' data row of the page starts.
         _objHiBrowseDR = _objHiBrowseDT.NewRow
         _objHiBrowseDR("Col1") = "/LINE/"
         _objHiBrowseDR("CXC1") = 9
         _objHiBrowseDR("CurrentX2") = _nSirStrani
         _objHiBrowseDR("MaxCol") = 1
         _objHiBrowseDR("MaxHeight") = 1 'črta!!!
         _objHiBrowseDR("Currenty") = _nCurrentY
         _objHiBrowseDR("Oznaci") = False
         _objHiBrowseDR("Page") = _nPage
         _objHiBrowseDT.Rows.Add(_objHiBrowseDR)

         _objHiBrowseDR = Nothing


         _nCurrentY = _nCurrentY + 1
      Catch ex As Exception
         _HisLog(ex.Message & "/" & ex.ToString, False)
      Finally
         ' Releases whichever font was created last, also when an error stopped the header
         ' part-way.
         If _objFont IsNot Nothing Then _objFont.Dispose()
      End Try
   End Sub


   ''' <summary>
   ''' Adds the layout table's columns to a table that must not have them yet. For each of
   ''' _nStStolpcevVDICu cells it adds a text (ColN), an X position in millimetres (CXCN), an
   ''' alignment character (PorCN) and a font description (FontCN), followed by the per-row
   ''' metadata. DataTable column lookup falls back to ignoring case, so writers can use names such
   ''' as COL1 or pORC1.
   ''' </summary>
   Private Sub _CreateHiBROWTaBRAM(ByRef _objHiBrowseDT As DataTable, ByVal _nStStolpcevVDICu As Integer)
      Try
         Dim _objColumn As DataColumn
         Dim _nStCol As Integer
         Dim _objTypeString As Type = Type.GetType("System.String")
         Dim _objTypeSingle As Type = Type.GetType("System.Single")
         Dim _objTypeChar As Type = Type.GetType("System.Char")
         Dim _objTypeSByte As Type = Type.GetType("System.SByte")
         Dim _objTypeInt As Type = Type.GetType("System.Int16")
         Dim _objTypeBoolean As Type = Type.GetType("System.Boolean")

         'Columns

         For _nStCol = 1 To _nStStolpcevVDICu
            _objColumn = New DataColumn("Col" & _nStCol, _objTypeString)
            _objHiBrowseDT.Columns.Add(_objColumn)

            _objColumn = New DataColumn("CXC" & _nStCol, _objTypeSingle)
            _objHiBrowseDT.Columns.Add(_objColumn)

            _objColumn = New DataColumn("PorC" & _nStCol, _objTypeChar)
            _objHiBrowseDT.Columns.Add(_objColumn)

            _objColumn = New DataColumn("FontC" & _nStCol, _objTypeString)
            _objHiBrowseDT.Columns.Add(_objColumn)
         Next

         ' MaxCol is a signed byte, which holds cell counts up to 127.
         _objColumn = New DataColumn("MaxCol", _objTypeSByte)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("MaxHeight", _objTypeSingle)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("CurrentX2", _objTypeSingle)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("CurrentY2", _objTypeSingle)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("CurrentY", _objTypeSingle)
         _objHiBrowseDT.Columns.Add(_objColumn)

         ' Page numbers are stored as 16-bit integers.
         _objColumn = New DataColumn("Page", _objTypeInt)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("Oznaci", _objTypeBoolean)
         _objHiBrowseDT.Columns.Add(_objColumn)

         ' Holds the height of one line of wrapped text, written under the name MaxHeightCRLF and
         ' matched regardless of case.
         _objColumn = New DataColumn("MaxHEightCRLF", _objTypeSingle)
         _objHiBrowseDT.Columns.Add(_objColumn)

         _objColumn = New DataColumn("Status", _objTypeString)
         _objHiBrowseDT.Columns.Add(_objColumn)

      Catch ex As Exception
         _HisLog(ex.Message & "/" & ex.ToString, False)
      Finally
      End Try
   End Sub

   ''' <summary>
   ''' Shows every column of table _sImeSifranta in an editable grid, merged with its saved
   ''' I_SIFRANT settings or with defaults. On "Shrani", when the printed percentages add up to 100,
   ''' it replaces all I_SIFRANT rows of that list. A name that matches no column, directly or
   ''' through a synonym, gets a warning and nothing else.
   ''' </summary>
   Sub _Nastavitev_SifrantPrintanje(ByVal _sImeSifranta As String)

      Dim _objSifrantGrid As New SplosnaGrid
      Dim _sUpdate As String
      Dim _sUpdateVnesi As String
      Dim _objSifPosDR As DataRow
      Dim _nAtrib As Integer
      Dim _sPomSif As String = ""
      Try
         _objSifrantGrid._objTmpDT = New DataTable

         Using _objHDA As New HDABase("P", 120)
            ' Defaults for columns without saved settings: not printed, I_zap 99, width from the
            ' column's maximum character length (null for non-character types), L for nvarchar and
            ' R otherwise, caption equal to the column name, and a default font description. ORDER
            ' BY 3,4 sorts by Izpis, then I_zap, so 'DA' rows come first, in print order.
            _objHDA._sSQL = "SELECT ordinal_position as Zapst, column_name as Polje , " _
                            & "(case when b.izpis is null then 'NE' else (case when b.izpis=1 then 'DA' else 'NE' end) end ) as Izpis,  " _
                            & "(case when b.i_zap is null then 99 else b.i_zap end ) as I_zap, " _
                            & "(case when b.procent is null then  character_maximum_length else b.procent end) as Procent, " _
                            & "(case when b.poravnava is null then (case when data_type='nvarchar' then 'L' else 'R' end ) else b.poravnava end) as Poravnava,  " _
                            & " (case when b.opis is null then column_name else b.opis end ) as opis,  " _
                            & "(case when b.oblika  is null then 'Arial;8;False;False;False;16777215;0;53,4;' else b.oblika end ) as Oblika " _
                            & "from  information_schema.COLUMNS a" _
                            & " left join i_sifrant b" _
                            & " on a.table_name=b.sifrant and a.column_name=b.polje" _
                     & " WHERE table_name = '" & Replace(_sImeSifranta, "'", "''") & "'" _
                     & " ORDER BY 3,4,ordinal_position"
            _objHDA._FillDataTable(_objSifrantGrid._objTmpDT)
         End Using

         ' No columns means the name may be a synonym. Its base object name then gives the
         ' database whose information_schema is read instead.
         If _objSifrantGrid._objTmpDT.Rows.Count = 0 Then
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = "select Base_Object_Name from sys.synonyms where name='" & Replace(_sImeSifranta, "'", "''") & "'"
               _objHDA._FillDataReader()
               If _objHDA._objDataReader.HasRows Then
                  _objHDA._objDataReader.Read()
                  _sPomSif = _objHDA._objDataReader(0)
               End If
            End Using
            If _sPomSif <> "" Then
               Using _objHDA As New HDABase("P", 120)
                  ' The database name comes from removing brackets and ".DBO.<name>": base object
                  ' "[Other].[dbo].[STRANKE]" for STRANKE becomes "OTHER". This works only when
                  ' the base object is in schema dbo under the same name as the synonym.
                  _objHDA._sSQL = "SELECT ordinal_position as Zapst, column_name as Polje , " _
                                  & "(case when b.izpis is null then 'NE' else (case when b.izpis=1 then 'DA' else 'NE' end) end ) as Izpis,  " _
                                  & "(case when b.i_zap is null then 99 else b.i_zap end ) as I_zap, " _
                                  & "(case when b.procent is null then  character_maximum_length else b.procent end) as Procent, " _
                                  & "(case when b.poravnava is null then (case when data_type='nvarchar' then 'L' else 'R' end ) else b.poravnava end) as Poravnava,  " _
                                  & " (case when b.opis is null then column_name else b.opis end ) as opis,  " _
                                  & "(case when b.oblika  is null then 'Arial;8;False;False;False;16777215;0;53,4;' else b.oblika end ) as Oblika " _
                                  & "from " & Replace(Replace(Replace(UCase(_sPomSif), "[", ""), "]", ""), UCase(".DBO." & _sImeSifranta), "") & ".information_schema.COLUMNS a" _
                                  & " left join i_sifrant b" _
                                  & " on a.table_name=b.sifrant and a.column_name=b.polje" _
                                  & " WHERE table_name = '" & Replace(_sImeSifranta, "'", "''") & "'" _
                                  & " ORDER BY 3,4,ordinal_position"
                  _objHDA._FillDataTable(_objSifrantGrid._objTmpDT)
               End Using
            End If
         End If

         ' Still no columns: the user is warned and the Finally block disposes the grid.
         If _objSifrantGrid._objTmpDT.Rows.Count = 0 Then
            _MojMsg(_Prevedi("Šifrant z nazivom ") & _sImeSifranta & _Prevedi(" ne obstaja!"), "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1, _sImeSifranta, "")
            Exit Sub
         End If

         _objSifrantGrid._sTabelaDic = "I_SIFRANT"
         _objSifrantGrid.Text = "Nastavitev tiskanje šifranta - " & _sImeSifranta.ToUpper
         ' The grid is bound straight to the table, so edits in the grid change the _objTmpDT rows
         ' that are saved below.
         _objSifrantGrid._objBindingSource.DataSource = _objSifrantGrid._objTmpDT
         _objSifrantGrid._objDataGridView.DataSource = _objSifrantGrid._objBindingSource
         ' The buttons are loaded for I_sifrant; the pressed button's result comes back in the
         ' grid's Tag.
         _Nalozi_Command("P_Button", "I_sifrant", _objSifrantGrid, Nothing, _objSifrantGrid._objPanelSpodnji)
         _objSifrantGrid._Preusmeritve()

' Re-entry point when the percentages do not add up; the grid reopens with the user's edits kept.
Ponovi:

         _objSifrantGrid.ShowDialog()
         If _objSifrantGrid.Tag = "Shrani" Then
            ' Sums procent over the printed rows. Printed columns of 40, 30 and 20 give 90, so the
            ' message shows a difference of 10% and the grid reopens; 40, 30 and 30 pass.
            If JeNul(_objSifrantGrid._objTmpDT.Compute("sum(procent)", "izpis='DA'"), 0) <> 100 Then
               _MojMsg(_Prevedi("NAPAKA! Procent seštevka izpisanih stolpcev mora biti 100! Razlika je ") & 100 - JeNul(_objSifrantGrid._objTmpDT.Compute("sum(procent)", "izpis='DA'"), 0) & "%!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1, "Razlika je " & 100 - JeNul(_objSifrantGrid._objTmpDT.Compute("sum(procent)", "izpis='DA'"), 0) & "%!", "")
               ' Tag is cleared so that closing the grid without saving next time does not count
               ' as Shrani.
               _objSifrantGrid.Tag = ""
               GoTo Ponovi
            End If

            ' Saving replaces the list's settings: one DELETE, then one INSERT per grid row,
            ' unprinted rows included with izpis 0. The statements are joined with ";" and passed
            ' as one batch to _ExecuteSqlTransaction.
            _sUpdate = "DELETE FROM I_SIFRANT WHERE SIFRANT='" & Replace(_sImeSifranta, "'", "''") & "'"
            For Each _objSifPosDR In _objSifrantGrid._objTmpDT.Rows

               ' DA becomes 1 and any other value 0, a missing percent is stored as 0, and single
               ' quotes in text values are doubled.
               _sUpdateVnesi = "insert into I_SIFRANT (SIFRANT, POLJE, IZPIS, PROCENT, PORAVNAVA, OBLIKA, I_ZAP, ZAPST, OPIS) " _
               & " VALUES('" & Replace(_sImeSifranta, "'", "''") & "','" & Replace(_objSifPosDR("polje").ToString, "'", "''") & "'," & IIf(_objSifPosDR("izpis").ToString.ToUpper = "DA", "1", "0") & "," & CInt(JeNul(_objSifPosDR("PROCENT"), 0)) & ",'" _
               & Replace(_objSifPosDR("PORAVNAVA").ToString, "'", "''") & "','" & Replace(_objSifPosDR("OBLIKA").ToString, "'", "''") & "'," & CInt(_objSifPosDR("I_ZAP")) & "," _
               & _objSifPosDR("ZAPST") & ",'" & Replace(_objSifPosDR("OPIS").ToString, "'", "''") & "')"

               _sUpdate = _sUpdate & ";" & _sUpdateVnesi
            Next
            Using _objHDA As New HDABase("P", 120)
               _objHDA._sSQL = _sUpdate
               _objHDA._ExecuteSqlTransaction(Nothing, _sUpdate)
            End Using
         End If

      Catch ex As Exception
         _HisLog(ex.Message & "/" & ex.ToString, False)
      Finally
         _objSifrantGrid.Dispose()
         _objSifrantGrid.Close()
         _objSifrantGrid = Nothing
      End Try
   End Sub
   ''' <summary>
   ''' Edits one I_SIFRANT settings row in a maintenance form. The row's values go into the form's
   ''' fields through _VAR, and after "Shrani" the same names are read back into the row by calling
   ''' _VAR with Nothing. Only POLJE, I_ZAP, OPIS, IZPIS and procent change; alignment and font are
   ''' left as they were.
   ''' </summary>
   Sub _Popravi_Nastavitev_SifrantPrintanje(ByRef _objDR As DataRow, ByRef _objDT As DataTable)
      Dim _objPopVzdrzevanje As New Vzdrzevanje
      Try
         _objPopVzdrzevanje.Height = 250
         _objPopVzdrzevanje.Width = 700
         _Nalozi_HiText("V_HiText", "I_SIFRANT", _objPopVzdrzevanje, False, Nothing, _objPopVzdrzevanje._objPanelZgornji, Nothing)
         _Nalozi_Command("V_Button", "I_SIFRANT", _objPopVzdrzevanje, Nothing, _objPopVzdrzevanje._objPanelSpodnji)
         _objPopVzdrzevanje._sTabelaDic = "I_SIFRANT"
         _VAR("polje", _objPopVzdrzevanje, _objDR("POLJE"))
         _VAR("I_ZAP", _objPopVzdrzevanje, _objDR("I_ZAP"))
         _VAR("OPIS", _objPopVzdrzevanje, _objDR("OPIS"))
         _VAR("IZPIS", _objPopVzdrzevanje, _objDR("IZPIS"))
         ' A null percent is shown as 0, so a saved edit writes 0 rather than null.
         _VAR("procent", _objPopVzdrzevanje, JeNul(_objDR("procent"), 0))

         _objPopVzdrzevanje._Preusmeritve()
         _objPopVzdrzevanje.Text = "Spreminjanje nastavitev tiskanje šifranta"
         _objPopVzdrzevanje.ShowDialog()
         ' Any other outcome leaves the row exactly as it was.
         If _objPopVzdrzevanje.Tag = "Shrani" Then
            _objDR.BeginEdit()
            _objDR("POLJE") = _VAR("polje", _objPopVzdrzevanje, Nothing)
            _objDR("I_ZAP") = _VAR("I_ZAP", _objPopVzdrzevanje, Nothing)
            _objDR("OPIS") = _VAR("OPIS", _objPopVzdrzevanje, Nothing)
            _objDR("IZPIS") = _VAR("IZPIS", _objPopVzdrzevanje, Nothing)
            _objDR("procent") = _VAR("procent", _objPopVzdrzevanje, Nothing)
            _objDR.EndEdit()
            ' AcceptChanges marks the edit as accepted in the table; this method writes nothing to
            ' the database.
            _objDT.AcceptChanges()
         End If
      Catch ex As Exception
         _HisLog(ex.Message & "/" & ex.ToString, False)
      Finally
         ' The form is disposed whether or not the edit was saved or an error was logged.
         _objPopVzdrzevanje.Dispose()
         _objPopVzdrzevanje.Close()
         _objPopVzdrzevanje = Nothing
      End Try
   End Sub
End Module
