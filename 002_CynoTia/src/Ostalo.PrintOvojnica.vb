' Builds RTF table templates and prints address blocks on envelopes or labels. _VrniTabelo shows a
' modal form and turns the chosen radio option and checkbox into one of eight prebuilt RTF
' strings. The two printing classes both hook a PrintPage handler that draws the address lines
' stacked downward in millimetres, adding each line's measured height to a running offset.
' _PrintOvojnica reads the address from the STRANKE table by customer code, while
' _PrintOvojnicaBrezSifreStranke draws strings the caller has set. Callers must fill the Friend
' fields before calling _TiskanjeOvojnic, because the handler reads them while Print runs.
Imports System
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel  ' add .NET (Microsoft Excel 14.0 Object Library) reference
Imports Microsoft.Office.Interop  ' JE POTREBNO DODATI EXCEL UTILITY Microsoft.Office.Interop.Excel.dll

Partial Module Ostalo

   ''' <summary>
   ''' Returns "" unless the form closes with Tag "Naprej" and one of radio buttons 0 to 3 is
   ''' selected. The radio index picks the column count (index 0 gives 1 column, index 3 gives 4),
   ''' and checkbox 0 picks black or grey row borders.
   ''' </summary>
   Public Function _VrniTabelo() As String

      ' ČIŠČENJE
      _VrniTabelo = ""
      ' Both arrays have four slots, 0 to 3, matching the radio button index read in the loop
      ' below, so the two arrays must stay in the same order.
      Dim objVrednosti(3), objImena(3) As String

      ' *****************************************
      ' *** TABELARIČNI PRIKAZ - POSTAVITEV RTF FILEA ***
      ' *****************************************
      ' 4 tabele s tremi vrsticami: 1, 2, 3 in 4 stolpci

      objVrednosti(0) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10 " & _
               "\trbrdrl\brdrs\brdrw10 \trbrdrb\brdrs\brdrw10 \trbrdrr\brdrs\brdrw10 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\lang1060\f0\fs18\cell\row\intbl\cell\row\intbl\cell\row}"

      ' Every template has three rows and ends its last cell at \cellx9104 twips; only the number
      ' of \cellx boundaries and \cell markers per row changes. Here the boundaries are 4498 and
      ' 9104, giving cells 4498 and 4606 twips wide.
      objVrednosti(1) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10 " & _
               "\trbrdrl\brdrs\brdrw10 \trbrdrb\brdrs\brdrw10 \trbrdrr\brdrs\brdrw10 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx4498\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\lang1060\f0\fs18\cell\cell\row\intbl\cell\cell\row\intbl\cell\cell\row}"

      ' Three cells per row. Boundaries 2962, 6033 and 9104 give widths 2962, 3071 and 3071 twips,
      ' and each \row must be preceded by exactly three \cell markers to match.
      objVrednosti(2) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10 " & _
               "\trbrdrl\brdrs\brdrw10 \trbrdrb\brdrs\brdrw10 \trbrdrr\brdrs\brdrw10 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx2962\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx6033\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\lang1060\f0\fs18\cell\cell\cell\row\intbl\cell\cell\cell\row" & _
               "\intbl\cell\cell\cell\row}"

      ' Four cells per row. Boundaries 2195, 4498, 6801 and 9104 give widths 2195, 2303, 2303 and
      ' 2303 twips.
      objVrednosti(3) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10 " & _
               "\trbrdrl\brdrs\brdrw10 \trbrdrb\brdrs\brdrw10 \trbrdrr\brdrs\brdrw10 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx2195\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx4498\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx6801\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\lang1060\f0\fs18\cell\cell\cell\cell\row\intbl\cell\cell\cell\cell\row" & _
               "\intbl\cell\cell\cell\cell\row}"

      ' TABELE S SIVIMI ROBOVI
      objImena(0) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0\deflang1060{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}{\colortbl ;\red192\green192\blue192;}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10\brdrcf1 " & _
               "\trbrdrl\brdrs\brdrw10\brdrcf1 \trbrdrb\brdrs\brdrw10\brdrcf1 \trbrdrr\brdrs\brdrw10\brdrcf1 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\f0\fs18\cell\row\intbl\cell\row\intbl\cell\row}"

      ' The grey variants add a colour table whose entry 1 is RGB 192,192,192. \brdrcf1 applies it
      ' to the four row borders only; the cell borders carry no colour reference. The language is
      ' set with \deflang1060 in the header instead of \lang1060 on the paragraph.
      objImena(1) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0\deflang1060{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}{\colortbl ;\red192\green192\blue192;}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10\brdrcf1 " & _
               "\trbrdrl\brdrs\brdrw10\brdrcf1 \trbrdrb\brdrs\brdrw10\brdrcf1 \trbrdrr\brdrs\brdrw10\brdrcf1 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx4498\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\f0\fs18\cell\cell\row\intbl\cell\cell\row\intbl\cell\cell\row}"

      ' The same cell geometry as objVrednosti(2), with grey row borders.
      objImena(2) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0\deflang1060{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}{\colortbl ;\red192\green192\blue192;}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10\brdrcf1 " & _
               "\trbrdrl\brdrs\brdrw10\brdrcf1 \trbrdrb\brdrs\brdrw10\brdrcf1 \trbrdrr\brdrs\brdrw10\brdrcf1 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx2962\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx6033\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\f0\fs18\cell\cell\cell\row\intbl\cell\cell\cell\row" & _
               "\intbl\cell\cell\cell\row}"

      ' The same cell geometry as objVrednosti(3), with grey row borders.
      objImena(3) = "{\rtf1\fbidis\ansi\ansicpg1250\deff0\deflang1060{\fonttbl{\f0\froman\fprq2\fcharset238{\*\fname Arial;}Arial CE;}}{\colortbl ;\red192\green192\blue192;}\viewkind4\uc1\trowd\trgaph70\trleft0\trbrdrt\brdrs\brdrw10\brdrcf1 " & _
               "\trbrdrl\brdrs\brdrw10\brdrcf1 \trbrdrb\brdrs\brdrw10\brdrcf1 \trbrdrr\brdrs\brdrw10\brdrcf1 \clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx2195\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx4498\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx6801\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & _
               "\clbrdrr\brdrw15\brdrs \cellx9104\pard\intbl\ltrpar\f0\fs18\cell\cell\cell\cell\row\intbl\cell\cell\cell\cell\row" & _
               "\intbl\cell\cell\cell\cell\row}"

      ' *********************
      ' *** NASTAVLJANJE CELOTNE FORME IN ELEMENTOV ***
      ' *********************

      Dim obj As New Splosna
      ' The same "RTFDIC" value is set on the form and passed to each mDic loader, so the form and
      ' all its controls are built from one source.
      With obj

         ._sTabelaDic = "RTFDIC"
         ' The form is built before the option, check and command controls are loaded into the
         ' upper and lower panels.
         ._Azuriraj_SAMOForma("P_Forma")

         ' RADIO BUTTONI
         mDic._Nalozi_Option("P_RadioButton1", "RTFDIC", obj, "P_RadioButtonGroupBox1", ._objPanelZgornji)
         ' CHECK BUTTONI
         mDic._Nalozi_Check("P_CheckBox2", "RTFDIC", obj, "P_CheckBoxGroupBox2", ._objPanelZgornji)
         ' COMMAND BUTTONI
         mDic._Nalozi_Command("P_Button", "RTFDIC", obj, Nothing, ._objPanelSpodnji)

      End With

      ' NALAGALNJE PODATKOV IN ČIŠČENJE
      mDic._Pocisti_Hitext(obj)
      ' The dialog is modal, so execution waits here until it closes. The answer is then read from
      ' obj.Tag and from the controls, so the form must not be disposed before the loop below.
      obj._Preusmeritve()
      obj.ShowDialog()   ' GLAVNI DEL -- IZVRŠEVANJE FORME

      ' ODGOVOR OB ZAPIRANJU FORME
      If obj.Tag = "Naprej" Then
         ' Checks radio buttons 0 to 3 in order and stops at the first selected one. If none is
         ' selected, the function still returns "".
         For obdx As Integer = 0 To 3
            If mDic._VrniVred_RadionButton(obdx, "P_RadioButton1", obj) Then
               ' An unchecked box returns the plain black-border template. A checked box returns
               ' the matching grey-border template.
               If mDic._VrniVred_ChekBox(0, "P_CheckBox2", obj) = False Then
                  _VrniTabelo = objVrednosti(obdx)
               Else
                  _VrniTabelo = objImena(obdx)
               End If
               Exit For
            End If
         Next
      End If

      ' KONČNO ČIŠČENJE
      obj.Close()
      ' Disposal comes only after the selection has been read from the form's controls.
      obj.Dispose()
      obj = Nothing

   End Function

   ''' <summary>
   ''' Prints one envelope address for the customer whose code is in _sSifraStranke, laid out from
   ''' the OVOJ_* global settings.
   ''' </summary>
   Public Class _PrintOvojnica

      ''' <summary>
      ''' Customer code used in the WHERE clause. Single quotes in it are doubled before it goes
      ''' into the SQL string literal.
      ''' </summary>
      Friend _sSifraStranke As String

      ''' <summary>
      ''' Print raises PrintPage for the handler below. The handler never sets HasMorePages, so one
      ''' page is printed.
      ''' </summary>
      Public Sub _TiskanjeOvojnic()

         Dim objTisk As New System.Drawing.Printing.PrintDocument

         ' USMERITEV STRANI
         If CBool(AppVars._VARGLOB("OVOJ_LANDSCAPE", "L", Nothing, False)) Then
            objTisk.DefaultPageSettings.Landscape = True
         Else
            objTisk.DefaultPageSettings.Landscape = False
         End If

         ' The handler is attached before Print, because Print raises the PrintPage event while it
         ' runs.
         AddHandler objTisk.PrintPage, AddressOf _PrintDokument_IzpisOvojnica
         objTisk.Print()
         objTisk.DefaultPageSettings.Landscape = False

      End Sub

      Public Sub _PrintDokument_IzpisOvojnica(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)

         Dim objGraf As Graphics
         Dim nLevo, nZgoraj, nVisina As Double
         Dim sBesedilo As String
         ' Font size in points comes from OVOJ_FONTH. A stored value of 0 falls back to 12.
         Dim nVelikost As Integer = CInt(AppVars._VARGLOB("OVOJ_FONTH", "N", Nothing, False))

         If nVelikost = 0 Then nVelikost = 12
         Dim objFontKrepko As New Font("Arial", nVelikost, FontStyle.Bold)
         Dim objFont As New Font("Arial", nVelikost)

         ' POZICIJA NASLOVA
         nLevo = CDbl(AppVars._VARGLOB("OVOJ_LEFTX", "N", Nothing, False))
         ' Positions are in millimetres because PageUnit is set to Millimeter below. A setting of
         ' 0 falls back to 195 mm from the left and 105 mm from the top.
         nZgoraj = CDbl(AppVars._VARGLOB("OVOJ_TOPY", "N", Nothing, False))
         If nLevo = 0 Then nLevo = 195
         If nZgoraj = 0 Then nZgoraj = 105

         objGraf = ev.Graphics
         objGraf.PageUnit = GraphicsUnit.Millimeter

         Using objBaza As New HDABase("P", 120)

            ' The LEFT JOIN keeps customers without a matching DRZAVE row. Their country name
            ' comes back as DBNull, which ToString turns into "", so the country line is skipped.
            objBaza._sSQL = "SELECT A.SIFRA, NAZIV1, NAZIV2, NAZIV3 , NASLOV, POSTA, KRAJ, DRZAVA, NAZIV AS NAZIvDR  FROM STRANKE A LEFT JOIN DRZAVE B ON A.DRZAVA=B.SIFRA WHERE A.SIFRA='" & Replace(_sSifraStranke, "'", "''") & "'"
            objBaza._FillDataReader()

            ' If no customer matches, nothing is drawn and a blank page is printed.
            If objBaza._objDataReader.HasRows Then
               objBaza._objDataReader.Read()

               ' The name is drawn at the base position in bold. From here on nVisina holds the
               ' running vertical offset from nZgoraj.
               HiBrowseModul._Print(objGraf, objBaza._objDataReader("naziv1").ToString(), objFontKrepko, Color.Black, nLevo, nZgoraj)
               sBesedilo = objBaza._objDataReader("naziv1").ToString()
               nVisina = HiBrowseModul._TextHeight(objGraf, sBesedilo, objFontKrepko)

               ' The second line joins naziv2 and naziv3 and is skipped when both are blank after
               ' Trim, so the street moves up a line.
               If Trim(objBaza._objDataReader("naziv2").ToString() & objBaza._objDataReader("naziv3").ToString()) <> "" Then
                  HiBrowseModul._Print(objGraf, CStr(objBaza._objDataReader("naziv2") & objBaza._objDataReader("naziv3")), objFont, Color.Black, nLevo, nZgoraj + nVisina)
                  sBesedilo = CStr(objBaza._objDataReader("naziv2") & objBaza._objDataReader("naziv3"))
                  nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont)
               End If

               HiBrowseModul._Print(objGraf, objBaza._objDataReader("naslov").ToString(), objFont, Color.Black, nLevo, nZgoraj + nVisina)
               sBesedilo = objBaza._objDataReader("naslov").ToString()
               ' The street's height is added twice to leave one empty line before the post line.
               ' With 5 mm lines and a top of 105: name at 105, second line at 110, street at 115,
               ' post at 125, country at 130.
               nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont) * 2

               HiBrowseModul._Print(objGraf, Trim(objBaza._objDataReader("posta").ToString()) & " " & objBaza._objDataReader("kraj").ToString(), objFont, Color.Black, nLevo, nZgoraj + nVisina)
               sBesedilo = objBaza._objDataReader("posta").ToString()
               ' Only the post code's height is measured, not the full "posta kraj" text. For a
               ' single-line font both give the same height.
               nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont)

               If objBaza._objDataReader("nazivdr").ToString() <> "" Then HiBrowseModul._Print(objGraf, objBaza._objDataReader("nazivdr").ToString(), objFont, Color.Black, nLevo, nZgoraj + nVisina)
            End If

         End Using

         ' The fonts are created on every page, so they are disposed here after drawing.
         objFontKrepko.Dispose()
         objFont.Dispose()

      End Sub

   End Class

   ''' <summary>
   ''' Prints one address block from strings the caller provides. It can place the block at a
   ''' computed cell on a label sheet or at a fixed envelope position.
   ''' </summary>
   Public Class _PrintOvojnicaBrezSifreStranke

      Friend _sNaziv As String
      Friend _sNaziv2 As String
      Friend _sNaslov As String
      Friend _sPostaKraj As String
      Friend _sDrzava As String
      ''' <summary>
      ''' True selects the label grid position computed from the size, margin and gap fields below.
      ''' False uses the TISK_OVOJ_* settings.
      ''' </summary>
      Friend _bJeEtiketa As Boolean
      Friend _nSIRINA_ETIKETE As Decimal
      Friend _nVISINA_ETIKETE As Decimal
      Friend _nZGORNJIROB_ETIKETE As Decimal
      Friend _nSPODNJIROB_ETIKETE As Decimal
      Friend _nLEVIROB_ETIKETE As Decimal
      Friend _nDESNIROB_ETIKETE As Decimal
      Friend _nNAVPICNIRAZ_ETIKETE As Decimal
      Friend _nVODORAVNIRAZ_ETIKETE As Decimal
      ''' <summary>
      ''' Label column and row are 1-based. Column 1 and row 1 add no width or gap.
      ''' </summary>
      Friend _nStolpec As Integer
      Friend _nVrstica As Integer
      ''' <summary>
      ''' An empty printer name leaves the default printer unchanged.
      ''' </summary>
      Friend _sImetisklanik As String

      Public Sub _TiskanjeOvojnic()

         Dim objTisk As New System.Drawing.Printing.PrintDocument

         ' IZBRANI TISKALNIK
         If _sImetisklanik <> "" Then objTisk.PrinterSettings.PrinterName = _sImetisklanik

         ' USMERITEV STRANI
         If CBool(AppVars._VARGLOB("TISK_OVOJ_LANDSCAPE", "L", Nothing, False)) Then
            objTisk.DefaultPageSettings.Landscape = True
         Else
            objTisk.DefaultPageSettings.Landscape = False
         End If

         ' The handler reads the instance fields during Print, so they must all be set before this
         ' call.
         AddHandler objTisk.PrintPage, AddressOf _PrintDokument_IzpisOvojnicaBrezSifreStranke
         objTisk.Print()
         objTisk.DefaultPageSettings.Landscape = False

      End Sub

      Public Sub _PrintDokument_IzpisOvojnicaBrezSifreStranke(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)

         Dim objGraf As Graphics
         Dim nLevo, nZgoraj, nVisina As Double
         Dim sBesedilo As String
         Dim nVelikost As Integer = CInt(AppVars._VARGLOB("TISK_OVOJ_FONTH", "N", Nothing, False))

         If nVelikost = 0 Then nVelikost = 12
         Dim objFontKrepko As New Font("Arial", nVelikost, FontStyle.Bold)
         Dim objFont As New Font("Arial", nVelikost)

         ' POZICIJA NASLOVA - ETIKETA ALI OVOJNICA
         If _bJeEtiketa Then
            ' Left edge = left margin + (column − 1) × (label width + vertical gap). With margin
            ' 10, width 70 and gap 5, column 2 starts at 10 + 70 + 5 = 85 mm.
            nLevo = CDbl(_nLEVIROB_ETIKETE + (_nStolpec - 1) * _nSIRINA_ETIKETE + (_nStolpec - 1) * _nNAVPICNIRAZ_ETIKETE)
            ' Top edge = top margin + (row − 1) × (label height + horizontal gap). With margin 15,
            ' height 35 and gap 0, row 3 starts at 15 + 70 = 85 mm.
            nZgoraj = CDbl(_nZGORNJIROB_ETIKETE + (_nVrstica - 1) * _nVISINA_ETIKETE + (_nVrstica - 1) * _nVODORAVNIRAZ_ETIKETE)
         Else
            nLevo = CDbl(AppVars._VARGLOB("TISK_OVOJ_LEFTX", "N", Nothing, False))
            nZgoraj = CDbl(AppVars._VARGLOB("TISK_OVOJ_TOPY", "N", Nothing, False))
         End If
         ' This fallback runs only for envelopes; in label mode a computed position of zero is
         ' kept.
         If Not _bJeEtiketa AndAlso nLevo = 0 Then nLevo = 195
         If Not _bJeEtiketa AndAlso nZgoraj = 0 Then nZgoraj = 105

         objGraf = ev.Graphics
         ' Millimetre units make the label and envelope measures above drawing coordinates
         ' directly. Font sizes stay in points.
         objGraf.PageUnit = GraphicsUnit.Millimeter

         HiBrowseModul._Print(objGraf, _sNaziv, objFontKrepko, Color.Black, nLevo, nZgoraj)
         sBesedilo = _sNaziv
         nVisina = HiBrowseModul._TextHeight(objGraf, sBesedilo, objFontKrepko)

         ' In VB a Nothing string compares equal to "", so an unset _sNaziv2 also skips this line.
         If _sNaziv2 <> "" Then
            sBesedilo = _sNaziv2
            HiBrowseModul._Print(objGraf, _sNaziv2, objFont, Color.Black, nLevo, nZgoraj + nVisina)
            nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont)
         End If

         HiBrowseModul._Print(objGraf, _sNaslov, objFont, Color.Black, nLevo, nZgoraj + nVisina)
         sBesedilo = _sNaslov
         ' Doubling the street height leaves one blank line before the post and town line, as in
         ' the customer-code version.
         nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont) * 2

         HiBrowseModul._Print(objGraf, _sPostaKraj, objFont, Color.Black, nLevo, nZgoraj + nVisina)
         sBesedilo = _sPostaKraj
         nVisina += HiBrowseModul._TextHeight(objGraf, sBesedilo, objFont)

         ' The country line is drawn even when _sDrzava is empty. Unlike the customer-code
         ' version, there is no check for an empty country here.
         HiBrowseModul._Print(objGraf, _sDrzava, objFont, Color.Black, nLevo, nZgoraj + nVisina)
         sBesedilo = _sDrzava

         objFontKrepko.Dispose()
         objFont.Dispose()

      End Sub

   End Class

   ''' <summary>
   ''' A data holder with public fields. Only _sSklad has a starting value, "", so string code can
   ''' use it before it is assigned.
   ''' </summary>
   Public Class _cKartica
      Public _nZaporedje As Integer
      Public _dDatum As Date
      Public _nKolicina As Decimal
      Public _sTipakcije As String
      Public _nNabcena As Decimal
      Public _sStevilka As String
      Public _nZap_st As Long
      Public _nSaldo As Decimal
      Public _sSklad As String = ""
   End Class

   ''' <summary>
   ''' A value type that pairs a string with a Long width.
   ''' </summary>
   Public Structure _RTFCellxElement
      Public _sOriginal As String
      Public _nSirina As Long
   End Structure

End Module
