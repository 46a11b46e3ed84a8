' Builds a PDF from a document's data and mails it. _Poslji_e_Posta derives a file name and
' subject from the document number, exports the DataTable to a PDF under _gsPotDoIzpisov, and
' hands that path to _PosljiMail. _PosljiMail works out the final subject and a mail ending from
' database lookups, then sends through _PosljiOutLookOffice or _PosljiOutLookExpress, depending on
' the user's OFFICEOUTLOOK setting. In both methods the fifth character of the document number
' selects the document type, while characters 3-4, characters 6-7 and the last six characters make
' up the displayed number. The LIPAR and MIT flags read through _VARGLOB switch both methods to
' naming that uses extra lookups, and _PosljiMail leaves Knjigovodstvo._sSifraStranke set as a
' side effect.
Imports Microsoft.Office.Interop

Partial Module Ostalo
    ''' <summary>
    ''' Exports _objMojDT to a PDF named after the document type and number, then mails it.
    ''' _objfrmHB may be Nothing; in that case the document number is forwarded explicitly instead
    ''' of being read from the form.
    ''' </summary>
    Public Sub _Poslji_e_Posta(ByVal _objMojDT As DataTable, ByVal _sStevilkaDokTmp As String,
    ByVal _sTabelaDic As String, ByVal _sOblikaIzpisa As String,
    ByVal _sStKoncnice As String, ByVal _sOrientation As String,
    ByRef _objfrmHB As HiBrowsePreview)
        Dim sOpisDat As String
        Dim sSkritiNaslov As String = ""
        ' Without a preview form, _PosljiMail cannot take the number from the form. The number is
        ' therefore kept here and passed into the _sStevNarPAR position of the _PosljiMail calls
        ' below.
        If _objfrmHB Is Nothing Then sSkritiNaslov = _sStevilkaDokTmp
        Dim sPriponka As String
        Dim sSplosnaDatoteka As String
        Dim sPriponkaTmp As String
        ' LIPAR/MIT path: K, A and N get German names. Any other type falls back to _sTabelaDic
        ' plus the last eight characters of the number, or the user name when the number is empty.
        If _VARGLOB("LIPAR", "L", Nothing, False) = True Or _VARGLOB("MIT", "L", Nothing, False) = True Then
            If Mid(_sStevilkaDokTmp, 5, 1) = "K" Then
                sPriponka = "Auftrag"
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "A" Then
                sPriponka = "Lieferschein"
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "N" Then
                sPriponka = "Rechnung"
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "T" Then
                sPriponka = "Narocilo "
            Else
                sPriponka = IIf(_sTabelaDic = "", sOpisDat, _sTabelaDic) &
                                   IIf(_sStevilkaDokTmp <> "", _Right(_sStevilkaDokTmp, 8), _gsUporabnik)
            End If
            ' With MIT, N is renamed to Invoice, and then the IMEDOK of the glava row whose sifra
            ' equals the document's stkonec is preferred. Doubling the quotes keeps the number a
            ' single SQL literal.
            If _VARGLOB("MIT", "L", Nothing, False) = True Then
                If Mid(_sStevilkaDokTmp, 5, 1) = "N" Then
                    sPriponka = "Invoice"
                End If
                Using objHDB As New HDABase("P", 120)
                    If Mid(_sStevilkaDokTmp, 5, 1) = "K" Then
                        objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, narocilok B where sifra=stkonec and B.stevilka='" &
                        Replace(_sStevilkaDokTmp, "'", "''") & "'"
                    ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "A" Then
                        objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, dobavnica B where sifra=stkonec and B.stevilka='" &
                        Replace(_sStevilkaDokTmp, "'", "''") & "'"
                    ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "N" Then
                        objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, nracun B where sifra=stkonec and B.stevilka='" &
                        Replace(_sStevilkaDokTmp, "'", "''") & "'"
                    ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "T" Then
                        objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, narocilod B where sifra=stkonec and B.stevilka='" &
                        Replace(_sStevilkaDokTmp, "'", "''") & "'"
                    Else
                        ' The 1=2 query returns no rows, so unknown types keep the name chosen
                        ' above while the reader code stays the same for every type.
                        objHDB._sSQL = "select '' as IMEDOK,'' as  TIPNAZ from glava where 1=2"
                    End If
                    objHDB._FillDataReader()
                    If objHDB._objDataReader.HasRows Then
                        objHDB._objDataReader.Read()
                        ' Only the first row is read. IMEDOK is lowercased and stripped of spaces
                        ' and colons so it can form part of a file name.
                        sSplosnaDatoteka = Replace(Replace(objHDB._objDataReader(0).ToString().ToLower(), " ", ""),
                                                   ":", "")
                    End If
                End Using
                If sSplosnaDatoteka <> "" Then
                    ' Uppercases the first letter of the cleaned IMEDOK; for example 'Rechnung
                    ' Nr:' becomes 'rechnungnr' and then 'Rechnungnr'. An empty IMEDOK leaves the
                    ' earlier name in place.
                    sSplosnaDatoteka = Left(sSplosnaDatoteka, 1).ToUpper &
                         Right(sSplosnaDatoteka, Len(sSplosnaDatoteka) - 1)
                    sPriponka = sSplosnaDatoteka
                End If
            End If
            sOpisDat = sPriponka
            sPriponkaTmp = ""
            ' Worked example for the number AB25N01000042 with LIPAR only: characters 6-7 are '01'
            ' and are kept, Val of the last six characters '000042' is 42, and characters 3-4 are
            ' '25'. The suffix is '0142_25' and the file name becomes Rechnung_0142_25. If
            ' characters 6-7 were '00', the suffix would be '42_25'.
            If (Mid(_sStevilkaDokTmp, 5, 1)) = "K" Or Mid(_sStevilkaDokTmp, 5, 1) = "T" Or
                   (Mid(_sStevilkaDokTmp, 5, 1)) = "A" Or (Mid(_sStevilkaDokTmp, 5, 1)) = "N" Then
                sPriponkaTmp = sPriponkaTmp &
                      IIf(Mid(_sStevilkaDokTmp, 6, 2) <> "00", Mid(_sStevilkaDokTmp, 6, 2), "") &
                      Val(_Right(_sStevilkaDokTmp, 6)) & "_" & Mid(_sStevilkaDokTmp, 3, 2)
                sPriponka = sPriponka & "_" & sPriponkaTmp
            End If
            ' The subject turns the underscore into a slash, giving 'Rechnung 0142/25'. For types
            ' other than K, T, A and N the suffix is empty, so only a trailing space is added.
            sOpisDat = sOpisDat & " " & Replace(sPriponkaTmp, "_", "/")
            ' Landscape is requested only when _sOrientation is exactly LEZECE. The same path
            ' string is built again for _PosljiMail, so the two expressions must stay identical.
            Call Exporti_KNJ._izvozPDF(_gsPotDoIzpisov & "\" & sPriponka & ".pdf",
                                             _objMojDT, False, IIf(_sOrientation = "LEZECE", True, False), "",
                                             "")
            _PosljiMail(_gsPotDoIzpisov & "\" & sPriponka & ".pdf", sOpisDat, _objfrmHB, _sOblikaIzpisa, "", False,
                        sSkritiNaslov, _sStKoncnice)
        Else
            ' Default path: every type, including O and P, gets a fixed name with the last eight
            ' characters appended without a separator. For the example number this gives
            ' Racun01000042, and that name is also the mail subject.
            Dim sPriponkaZaUdarno As String
            If Mid(_sStevilkaDokTmp, 5, 1) = "K" Then
                sPriponkaZaUdarno = "Potrditev_narocila" & _Right(_sStevilkaDokTmp, 8)
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "T" Then
                sPriponkaZaUdarno = "Narocilo" & _Right(_sStevilkaDokTmp, 8)
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "A" Then
                sPriponkaZaUdarno = "Dobavnica" & _Right(_sStevilkaDokTmp, 8)
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "N" Then
                sPriponkaZaUdarno = "Racun" & _Right(_sStevilkaDokTmp, 8)
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "O" Then
                sPriponkaZaUdarno = "Ponudba" & _Right(_sStevilkaDokTmp, 8)
            ElseIf Mid(_sStevilkaDokTmp, 5, 1) = "P" Then
                sPriponkaZaUdarno = "Predracun" & _Right(_sStevilkaDokTmp, 8)
            Else
                sPriponkaZaUdarno = IIf(_sTabelaDic = "", sOpisDat, _sTabelaDic) &
                                   IIf(_sStevilkaDokTmp <> "", _Right(_sStevilkaDokTmp, 8), _gsUporabnik)
            End If
            sOpisDat = sPriponkaZaUdarno
            Call Exporti_KNJ._izvozPDF(_gsPotDoIzpisov & "\" & sPriponkaZaUdarno & ".pdf",
                                             _objMojDT, False, IIf(_sOrientation = "LEZECE", True, False), "",
                                             "")
            _PosljiMail(_gsPotDoIzpisov & "\" & sPriponkaZaUdarno & ".pdf", sOpisDat, _objfrmHB, _sOblikaIzpisa, "", False,
                        sSkritiNaslov, _sStKoncnice)
        End If

    End Sub
    ''' <summary>
    ''' Resolves the document number, the mail ending and the subject, then sends _sDatoteka through
    ''' Outlook or the alternative routine. Every exception is only logged, so callers receive no
    ''' signal that sending failed.
    ''' </summary>
    Public Sub _PosljiMail(ByVal _sDatoteka As String, ByVal _sOpis As String, ByVal _objFrm As HiBrowsePreview,
Optional ByVal _sOblikaIzpisaPar As String = "", Optional ByVal _sSkritiNaslovi As String = "",
Optional ByVal _bNePrikazi As Boolean = False, Optional ByVal _sStevNarPAR As String = "",
Optional ByVal _sStKonec As String = "", Optional ByVal _sNarocilo1Par As String = "",
Optional ByVal _sNarocilo2Par As String = "", Optional ByVal _sStevTmpPar As String = "",
Optional ByVal _sTerminPar As String = "", Optional ByVal _sNarociloMPar As String = "")
        Dim sTKoncnica As String = ""
        Dim bOffice As Boolean = False
        Dim sNarocilo As String = ""
        Dim sStevTmp As String = ""
        ' The working directory is saved here and restored in Finally, whatever the lookups or
        ' send routines change.
        Dim sStari_Direktorij As String = CurDir()
        Try

            If _objFrm Is Nothing = False Then sStevTmp = _objFrm._sStevilkaDokTmp

            ' An explicit number overrides the one on the form. If neither is present, sStevTmp
            ' stays empty and the document lookups below are skipped.
            If _sStevNarPAR <> "" Then sStevTmp = _sStevNarPAR

            ' bOffice stays False unless the current user has an OFFICEOUTLOOK row; JeNul is given
            ' False as the fallback for that value.
            Using objHDB_NASTAVITVE As New HDABase("P", 120)
                objHDB_NASTAVITVE._sSQL = "seLect vrednost from nastavitve where spremenljivka='OFFICEOUTLOOK' and " &
                    "uporabnik='" & Replace(_gsUporabnik, "'", "''") & "'"
                objHDB_NASTAVITVE._FillDataReader()
                If objHDB_NASTAVITVE._objDataReader.HasRows = True Then
                    objHDB_NASTAVITVE._objDataReader.Read()
                    bOffice = JeNul(objHDB_NASTAVITVE._objDataReader(0), False)
                End If
            End Using

            ' sTKoncnica is the ending text from glava.konec_mail and may contain the <<...>>
            ' placeholders filled further down. Without _sStKonec it stays empty and the
            ' placeholder replacements have nothing to work on.
            If _sStKonec <> "" Then
                Using objHDB_MAIL As New HDABase("P", 120)
                    objHDB_MAIL._sSQL = "select konec_mail from glava where sifra='" & Replace(_sStKonec, "'", "''") & "'"
                    objHDB_MAIL._FillDataReader()
                    If objHDB_MAIL._objDataReader.HasRows = True Then
                        objHDB_MAIL._objDataReader.Read()
                        sTKoncnica = objHDB_MAIL._objDataReader(0).ToString
                    End If
                End Using
            End If
            If _VARGLOB("LIPAR", "L", Nothing, False) = True Or _VARGLOB("MIT", "L", Nothing, False) = True Then

                ' LIPAR gives German subjects that the header lookup below may switch to
                ' Slovenian. K and T both map to Auftrag.
                If _VARGLOB("LIPAR", "L", Nothing, False) = True Then
                    If Mid(sStevTmp, 5, 1) = "K" Then
                        _sOpis = "Auftrag "
                    ElseIf Mid(sStevTmp, 5, 1) = "A" Then
                        _sOpis = "Lieferschein "
                    ElseIf Mid(sStevTmp, 5, 1) = "N" Then
                        _sOpis = "Rechnung "
                    ElseIf Mid(sStevTmp, 5, 1) = "T" Then
                        _sOpis = "Auftrag "
                    End If
                Else
                    ' MIT gives an initial subject per type, which the cleaned IMEDOK replaces
                    ' whenever one is found.
                    If Mid(sStevTmp, 5, 1) = "K" Then
                        _sOpis = "Auftragsbestaetigung:"
                    ElseIf Mid(sStevTmp, 5, 1) = "A" Then
                        _sOpis = "Lieferschein "
                    ElseIf Mid(sStevTmp, 5, 1) = "N" Then
                        _sOpis = "Rechnung "
                    ElseIf Mid(sStevTmp, 5, 1) = "T" Then
                        _sOpis = "Narocilo "
                    End If
                    Dim sSplosnaDatoteka As String = ""
                    Dim sTipNar_2 As String = ""
                    Using objHDB As New HDABase("P", 120)
                        If Mid(sStevTmp, 5, 1) = "K" Then
                            objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, narocilok B where sifra=stkonec and B.stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                        ElseIf Mid(sStevTmp, 5, 1) = "A" Then
                            objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, dobavnica B where sifra=stkonec and B.stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                        ElseIf Mid(sStevTmp, 5, 1) = "N" Then
                            objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, nracun B where sifra=stkonec and B.stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                        ElseIf Mid(sStevTmp, 5, 1) = "T" Then
                            objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, narocilod B where sifra=stkonec and B.stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                        Else
                            objHDB._sSQL = "select '' as IMEDOK,'' as  TIPNAZ from glava where 1=2"
                        End If
                        objHDB._FillDataReader()
                        If objHDB._objDataReader.HasRows Then
                            objHDB._objDataReader.Read()
                            ' TIPNAZ is read in upper case and later decides the language of the
                            ' order phrase for K documents.
                            sSplosnaDatoteka = objHDB._objDataReader(0).ToString.ToLower
                            sTipNar_2 = objHDB._objDataReader(1).ToString.ToUpper
                        End If
                    End Using
                    If sSplosnaDatoteka <> "" Then
                        sSplosnaDatoteka = Left(sSplosnaDatoteka, 1).ToUpper &
                            Right(sSplosnaDatoteka, Len(sSplosnaDatoteka) - 1)
                        _sOpis = Replace(Replace(sSplosnaDatoteka, " ", ""), ":", "")
                    End If
                    Dim sPriponkaTmp As String = ""
                    ' Here the prefix and the number are separated by a space: the example number
                    ' gives '01 42/25', or '42/25' when characters 6-7 are '00'. Str puts a
                    ' leading space before positive values, and Trim removes it.
                    If Mid(sStevTmp, 6, 2) <> "00" Then
                        sPriponkaTmp = Mid(sStevTmp, 6, 2) & " " & Trim(Str(Val(_Right(sStevTmp, 6)))) & "/" & Mid(sStevTmp, 3, 2)
                    Else
                        sPriponkaTmp = Trim(Str(Val(_Right(sStevTmp, 6)))) & "/" & Mid(sStevTmp, 3, 2)
                    End If
                    _sOpis = _sOpis & " " & sPriponkaTmp
                    ' For K, the phrase depends on TIPNAZ: N gives German, A gives English, and
                    ' any other value gives Slovenian. The order references themselves are
                    ' appended after the header lookup.
                    If Mid(sStevTmp, 5, 1) = "K" Then
                        If sTipNar_2 = "N" Then
                            _sOpis = _sOpis & " von der Bestellung: "
                        ElseIf sTipNar_2 = "A" Then
                            _sOpis = _sOpis & " for order: "
                        Else
                            _sOpis = _sOpis & " za naročilo: "
                        End If
                    End If
                End If

                ' With an empty document number no lookup is made, and the placeholders are
                ' filled from the caller's parameters below.
                If sStevTmp <> "" Then
                    Dim sTerminTmp As String = ""
                    Dim sNarocilo2 As String = ""
                    Dim sNarocilo1 As String = ""
                    Dim sStevTmp2 As String = ""
                    sNarocilo = ""
                    ' Only N, K and A documents read order references, week, tax type and
                    ' customer. For other types, all five placeholder values stay empty strings.
                    If Mid(sStevTmp, 5, 1) = "N" Or Mid(sStevTmp, 5, 1) = "K" Or
                           Mid(sStevTmp, 5, 1) = "A" Then
                        Using objHDB As New HDABase("P", 120)
                            If Mid(sStevTmp, 5, 1) = "K" Then
                                ' Only narocilok supplies a real teden. The dobavnica and nracun
                                ' queries return a constant '0' in that column so the reader code
                                ' can be shared.
                                objHDB._sSQL = "select narocilo, narocilo2, stevilka,teden, tipdavka, " &
                                    "stranka from narocilok where stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                            ElseIf Mid(sStevTmp, 5, 1) = "A" Then
                                objHDB._sSQL = "select narocilo, narocilo2, stevilka,'0' as teden, tipdavka, " &
                                    "stranka from dobavnica where stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                            ElseIf Mid(sStevTmp, 5, 1) = "N" Then
                                objHDB._sSQL = "select narocilo, narocilo2, stevilka,'0' as teden, tipdavka," &
                                    "stranka from nracun where stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                            ElseIf Mid(sStevTmp, 5, 1) = "T" Then
                                objHDB._sSQL = "select IMEDOK, TIPNAZ from glava a, narocilod B where sifra=stkonec and B.stevilka='" & Replace(sStevTmp, "'", "''") & "'"
                            Else
                                objHDB._sSQL = "select '' as IMEDOK,'' as  TIPNAZ from glava where 1=2"
                            End If
                            objHDB._FillDataReader()
                            If objHDB._objDataReader.HasRows = True Then
                                objHDB._objDataReader.Read()
                                ' sNarocilo joins both order references with a space, so an empty
                                ' second reference leaves a trailing space, for example 'PO1 '.
                                sNarocilo = Trim(objHDB._objDataReader("narocilo").ToString) & " " &
                                    Trim(objHDB._objDataReader("narocilo2").ToString)
                                sNarocilo1 = Trim(objHDB._objDataReader("narocilo").ToString)
                                sNarocilo2 = Trim(objHDB._objDataReader("narocilo2").ToString)
                                ' The displayed number is rebuilt from the stored stevilka in the
                                ' same format as sPriponkaTmp above, giving '01 42/25' for the
                                ' example number.
                                If (Mid(objHDB._objDataReader("stevilka").ToString, 6, 2) <> "00") Then
                                    sStevTmp2 = Mid(objHDB._objDataReader("stevilka").ToString, 6, 2) & " " &
                                       Trim(Str(Val(_Right(objHDB._objDataReader("stevilka").ToString, 6)))) &
                                       "/" & Mid(objHDB._objDataReader("stevilka").ToString, 3, 2)
                                Else
                                    sStevTmp2 = Trim(Str(Val(_Right(objHDB._objDataReader("stevilka").ToString, 6)))) &
                                       "/" & Mid(objHDB._objDataReader("stevilka").ToString, 3, 2)
                                End If
                                sTerminTmp = Trim(objHDB._objDataReader("teden").ToString)
                                ' This shared field is written only when a row is found. Otherwise
                                ' it keeps whatever value it held before this call.
                                Knjigovodstvo._sSifraStranke = objHDB._objDataReader("stranka").ToString
                                ' With LIPAR, any tax type other than B switches the subject back
                                ' to the Slovenian document name. The number is appended further
                                ' down.
                                If Trim(objHDB._objDataReader("tipdavka").ToString).ToUpper <> "B" And _
                                    _VARGLOB("LIPAR", "L", Nothing, False) = True Then
                                    If Mid(sStevTmp, 5, 1) = "K" Then
                                        _sOpis = "Naročilo "
                                    ElseIf Mid(sStevTmp, 5, 1) = "A" Then
                                        _sOpis = "Dobavnica "
                                    ElseIf Mid(sStevTmp, 5, 1) = "N" Then
                                        _sOpis = "Račun "
                                    End If
                                End If
                            End If
                        End Using
                        ' For LIPAR order confirmations, the customer code is replaced by the
                        ' payer from STRANKE when that payer is not empty.
                        If Mid(sStevTmp, 5, 1) = "K" And _VARGLOB("LIPAR", "L", Nothing, False) = True Then

                            Using objHDB_STRANKA_PLACNIK As New HDABase("P", 120)
                                objHDB_STRANKA_PLACNIK._sSQL = "SELECT b.PLACNIK FROM STRANKE b where  b.sifra='" & Replace(Knjigovodstvo._sSifraStranke, "'", "''") & "'"
                                objHDB_STRANKA_PLACNIK._FillDataReader()
                                If objHDB_STRANKA_PLACNIK._objDataReader.HasRows Then
                                    objHDB_STRANKA_PLACNIK._objDataReader.Read()
                                    If objHDB_STRANKA_PLACNIK._objDataReader(0).ToString <> "" Then Knjigovodstvo._sSifraStranke = objHDB_STRANKA_PLACNIK._objDataReader(0).ToString
                                End If
                            End Using
                        End If

                        ' With LIPAR, the subject ends with the displayed number, for example
                        ' 'Rechnung 01 42/25'. With MIT, the order references are added only for
                        ' K, for example '... von der Bestellung: PO1 PO2.'.
                        If _VARGLOB("LIPAR", "L", Nothing, False) = True Then
                            _sOpis = _sOpis & sStevTmp2
                        ElseIf _VARGLOB("MIT", "L", Nothing, False) = True And Mid(sStevTmp, 5, 1) = "K" Then
                            _sOpis = _sOpis & sNarocilo & "."
                        End If
                        ' These fills run only when a document number is present. Once they have
                        ' run, the parameter-based block below finds no placeholders left to
                        ' replace.
                        sTKoncnica = Replace(sTKoncnica, "<<NAROCILOM>>", sNarocilo)
                        sTKoncnica = Replace(sTKoncnica, "<<NAROCILO1>>", sNarocilo1)
                        sTKoncnica = Replace(sTKoncnica, "<<NAROCILO2>>", sNarocilo2)
                        sTKoncnica = Replace(sTKoncnica, "<<STEVILKA>>", sStevTmp2)
                        sTKoncnica = Replace(sTKoncnica, "<<TERMIN>>", sTerminTmp)
                    End If
                End If
            End If
            ' Placeholders the lookup above did not fill (no LIPAR or MIT, or an empty document
            ' number) are filled from the caller's parameters. Replace gives Nothing for "".
            If sTKoncnica <> "" Then
                sTKoncnica = Replace(sTKoncnica, "<<NAROCILOM>>", _sNarociloMPar)
                sTKoncnica = Replace(sTKoncnica, "<<NAROCILO1>>", _sNarocilo1Par)
                sTKoncnica = Replace(sTKoncnica, "<<NAROCILO2>>", _sNarocilo2Par)
                sTKoncnica = Replace(sTKoncnica, "<<STEVILKA>>", _sStevTmpPar)
                sTKoncnica = Replace(sTKoncnica, "<<TERMIN>>", _sTerminPar)
            End If
            ' The resolved document number, hidden addresses and _bNePrikazi are forwarded
            ' unchanged to whichever send routine is chosen.
            If bOffice = True Then
                _PosljiOutLookOffice(_sDatoteka, _sOpis, sTKoncnica, _sSkritiNaslovi, _bNePrikazi, sStevTmp)
            Else
                _PosljiOutLookExpress(_sDatoteka, _sOpis, sTKoncnica, _sSkritiNaslovi, _bNePrikazi, sStevTmp)
            End If

        Catch ex As Exception
            ' The error is logged and swallowed: the caller carries on without being told the mail
            ' was not sent.
            HLovilecNapak._HisLog(ex.Message & " / " & ex.ToString(), False)
        Finally
            ' Runs after both success and a logged failure, so the caller always gets its original
            ' working directory back.
            Environment.CurrentDirectory = sStari_Direktorij
        End Try
    End Sub

End Module
