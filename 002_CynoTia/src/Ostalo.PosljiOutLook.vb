' Two routines build an email for the record in the module-level _sSifraStranke: one through
' Outlook automation, one through SendFileTo.MAPI. Both first resolve the recipient string strTo
' from the stranke and STRAN_KONTAKT tables, and use _sStrankaKontakt and the fifth character of
' _sStevilkaDokPAR to choose among the addresses. They then add the ";"-separated files in
' _sDatoteka as attachments and set the body and subject. Depending on _bNePrikazi, the message is
' then shown or sent. Neither routine writes the module state it reads, and both report errors
' through _HisLog instead of rethrowing.
Imports CynoTia.Funkcije
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports ZedGraph

Partial Module Ostalo

    Public Sub _PosljiOutLookOffice(ByVal _sDatoteka As String, ByVal _sOpis As String, Optional ByVal _sStrBodyPar As String = "", _
        Optional ByVal _sSkritiNaslovi As String = "", Optional ByVal _bNePrikazi As Boolean = False, Optional ByVal _sStevilkaDokPAR As String = "")
        Dim App As New Outlook.Application
        Dim Msg As Outlook.MailItem
        Dim count As Integer
        Dim strKop As String = ""
        Dim strTo As String = ""
        Try
            ' Address lookup runs only when _sSifraStranke is set; otherwise strTo stays "" and
            ' the message goes out with no To address.
            If _sSifraStranke <> "" Then
                Using _odb As New HDABase("P", 120)
                    _odb._sSQL = "select email from stranke where sifra='" + Replace(_sSifraStranke, "'", "''") + "'"
                    _odb._FillDataReader()
                    ' Only the first returned row is read, and no rows leaves strTo empty. Each
                    ' later lookup can overwrite this value, so the last matching step wins.
                    If _odb._objDataReader.HasRows = True Then
                        _odb._objDataReader.Read()
                        strTo = _odb._objDataReader(0).ToString
                    End If
                End Using
                'PAR Ni Ok !!!
                If _VARGLOB("LIPAR", "L") Then
                    ' Mid is 1-based and returns "" for a short or empty string, so neither the
                    ' "N" nor the "O" branch fires then. For "ABCDN7" it returns "N", and a
                    ' non-empty emailrac replaces the email found above; an empty emailrac keeps
                    ' it.
                    If Mid(_sStevilkaDokPAR, 5, 1) = "N" Then
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select emailrac from stranke where sifra='" + Replace(_sSifraStranke, "'", "''") + "' "
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    End If
                End If
                'Citaj za Kontaket !!!
                If _sStrankaKontakt <> "" Then
                    ' With LIPAR on, the contact is matched by SIFRA_KONTAKTA alone. Otherwise it
                    ' must also belong to _sSifraStranke. Either way, a non-empty contact email
                    ' overwrites strTo.
                    If _VARGLOB("LIPAR", "L") Then
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where SIFRA_KONTAKTA='" + Replace(_sStrankaKontakt, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    Else
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where stranka='" + Replace(_sSifraStranke, "'", "''") + "' and SIFRA_KONTAKTA='" + Replace(_sStrankaKontakt, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    End If
                    ' This check sits inside the _sStrankaKontakt test, so the second contact is
                    ' added only when a first contact is set. Its email is appended with ";", so
                    ' "a@x" becomes "a@x;b@y". If ponudba has no row, kontakt2 stays "" and the
                    ' second query searches for an empty contact code.
                    If Mid(_sStevilkaDokPAR, 5, 1) = "O" Then
                        Dim kontakt2 As String = ""
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select kontakt2 from ponudba where stevilka='" + Replace(_sStevilkaDokPAR, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                kontakt2 = _odb._objDataReader(0).ToString
                            End If
                        End Using
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where stranka='" + Replace(_sSifraStranke, "'", "''") + "' and SIFRA_KONTAKTA='" + Replace(kontakt2, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    If strTo = "" Then
                                        strTo = _odb._objDataReader(0).ToString
                                    Else
                                        strTo = strTo + ";" + _odb._objDataReader(0).ToString
                                    End If
                                End If
                            End If
                        End Using
                    End If

                End If
            End If

            ' The mail item is created only after strTo is final, because strTo is assigned to
            ' Msg.To further down.
            Msg = App.CreateItem(Outlook.OlItemType.olMailItem)
            ' Outlook's Accounts collection is 1-based, so Accounts(1) is the first account in the
            ' profile. The Count check stops the index from failing when the profile has none.
            If CBool(_VARGLOB("LIPAR", "L")) Or CBool(_VARGLOB("NOLIT", "L")) Then
                If App.Session.Accounts.Count > 0 Then
                    Msg.SendUsingAccount = App.Session.Accounts(1)
                End If
            End If
            ' The _gsPotDoIzpisov folder is checked only when attachments are given. On failure
            ' the routine warns and returns, and the mail item already created is never displayed.
            If Not _sDatoteka = "" Then
                If Not (System.IO.Directory.Exists(_gsPotDoIzpisov)) Then
                    _MojMsg("Pot do mape " + _gsPotDoIzpisov + " ne najdem! Elektronske pošte ne morem kreirati!", "Opozorilo!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                    Exit Sub
                End If
            End If

            If InStr(_sDatoteka, ";") <> 0 Then
                Dim s As String
                While InStr(_sDatoteka, ";") <> 0
                    ' Takes the text before the first ";". Both lines take the position from the
                    ' same untrimmed _sDatoteka. "a.pdf; ;b.pdf" attaches
                    ' a.pdf and b.pdf, and the empty middle entry is skipped.
                    s = Trim(_Left(_sDatoteka, InStr(_sDatoteka, ";") - 1))
                    ' Right keeps everything after the first ";", so each pass shortens _sDatoteka
                    ' by one entry until no separator is left.
                    _sDatoteka = Trim(Microsoft.VisualBasic.Right(_sDatoteka, Len(_sDatoteka) - InStr(_sDatoteka, ";")))
                    If Not s = "" Then
                        Msg.Attachments.Add(s)
                    End If
                End While
                ' What remains after the last ";" is the final file. A trailing ";" leaves ""
                ' here, so nothing extra is attached.
                If Not _sDatoteka = "" Then
                    Msg.Attachments.Add(_sDatoteka)
                End If
            Else
                If Not _sDatoteka = "" Then
                    Msg.Attachments.Add(_sDatoteka)
                End If
            End If

            ' The "<html>" prefix must match exactly, including case, while the RTF prefix is
            ' compared in upper case. RTF is converted to HTML with RTFtoHTML, and any other text
            ' becomes a plain body.
            If Left(_sStrBodyPar, 6) = "<html>" Then
                Msg.HTMLBody = _sStrBodyPar
                Msg.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
            ElseIf Left(_sStrBodyPar, 5).ToUpper = "{\RTF" Then
                Dim HtmlCreator As New RTFtoHTML
                HtmlCreator.rtf = _sStrBodyPar
                Msg.HTMLBody = HtmlCreator.html
                Msg.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
            Else
                Msg.Body = _sStrBodyPar
            End If
            Msg.Subject = _sOpis
            ' strTo may hold several addresses joined by ";", and Outlook takes the whole string
            ' as the To line.
            Msg.To = strTo
            If Not _sSkritiNaslovi = "" Then
                Msg.BCC = _sSkritiNaslovi
            End If
            Msg.Importance = Outlook.OlImportance.olImportanceNormal
            Msg.Sensitivity = Outlook.OlSensitivity.olNormal

            Msg.UserProperties.Application.ActiveWindow()
            ' When MIT is on and no address was found, _bNePrikazi is forced to False. This takes
            ' the Display(True) path, so the user can type a recipient.
            If CBool(_VARGLOB("MIT", "L")) And strTo = "" Then
                _bNePrikazi = False
            End If
            ' Display(False) opens the window without blocking. Display(True) opens it modally, so
            ' the call waits until the window is closed.
            If _bNePrikazi Then
                Msg.Display(False)
            Else
                Msg.Display(True)
            End If
            'opomnik za ekran
            If _VARGLOB("LIPAR", "L") Then
                If _sStevilkaDokPAR <> "" Then

                End If
            End If
            Msg = Nothing
        Catch ex As System.IO.IOException
            ' A cancel with the message "User cancelled process" ends the routine quietly. Any
            ' other exception is only logged, so callers never see a failure.
            If ex.Message = "User cancelled process" Then
                Exit Sub
            Else
                _HisLog(ex.ToString)
            End If
        Catch ex As Exception
            If ex.Message = "User cancelled process" Then
                Exit Sub
            Else
                _HisLog(ex.ToString)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This routine resolves addresses exactly as _PosljiOutLookOffice does but hands the mail to
    ''' SendFileTo.MAPI. It sets no sending account and checks no output folder, and it splits strTo
    ''' into To and CC recipients.
    ''' </summary>
    Public Sub _PosljiOutLookExpress(ByVal _sDatoteka As String, ByVal _sOpis As String, Optional ByVal _sStrBodyPar As String = "", _
        Optional ByVal _sSkritiNaslovi As String = "", Optional ByVal _bNePrikazi As Boolean = False, Optional ByVal _sStevilkaDokPAR As String = "")
        Dim strTo As String = ""
        ' mMapi gathers attachments and recipients through its Add calls, and SendMailDirect or
        ' SendMailPopup at the end uses what was added.
        Dim mMapi As New SendFileTo.MAPI

        Try
            ' This lookup chain matches the Outlook routine step for step, so any change to
            ' address resolution has to be made in both places.
            If _sSifraStranke <> "" Then
                Using _odb As New HDABase("P", 120)
                    _odb._sSQL = "select email from stranke where sifra='" + Replace(_sSifraStranke, "'", "''") + "'"
                    _odb._FillDataReader()
                    If _odb._objDataReader.HasRows = True Then
                        _odb._objDataReader.Read()
                        strTo = _odb._objDataReader(0).ToString
                    End If
                End Using
                'PAR Ni Ok !!!
                If _VARGLOB("LIPAR", "L") Then
                    If Mid(_sStevilkaDokPAR, 5, 1) = "N" Then
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select emailrac from stranke where sifra='" + Replace(_sSifraStranke, "'", "''") + "' "
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    End If
                End If

                'Citaj za Kontaket !!!
                If _sStrankaKontakt <> "" Then
                    If _VARGLOB("LIPAR", "L") Then
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where SIFRA_KONTAKTA='" + Replace(_sStrankaKontakt, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    Else
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where stranka='" + Replace(_sSifraStranke, "'", "''") + "' and SIFRA_KONTAKTA='" + Replace(_sStrankaKontakt, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    strTo = _odb._objDataReader(0).ToString
                                End If
                            End If
                        End Using
                    End If
                    ' As in the Outlook routine, the offer's kontakt2 email is appended after a
                    ' ";". The split below then makes it a CC address.
                    If Mid(_sStevilkaDokPAR, 5, 1) = "O" Then
                        Dim kontakt2 As String = ""
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select kontakt2 from ponudba where stevilka='" + Replace(_sStevilkaDokPAR, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                kontakt2 = _odb._objDataReader(0).ToString
                            End If
                        End Using
                        Using _odb As New HDABase("P", 120)
                            _odb._sSQL = "select email from STRAN_KONTAKT  where stranka='" + Replace(_sSifraStranke, "'", "''") + "' and SIFRA_KONTAKTA='" + Replace(kontakt2, "'", "''") + "'"
                            _odb._FillDataReader()
                            If _odb._objDataReader.HasRows = True Then
                                _odb._objDataReader.Read()
                                If Not _odb._objDataReader(0).ToString() = "" Then
                                    If strTo = "" Then
                                        strTo = _odb._objDataReader(0).ToString
                                    Else
                                        strTo = strTo + ";" + _odb._objDataReader(0).ToString
                                    End If
                                End If
                            End If
                        End Using
                    End If
                End If
            End If

            Dim priloga As String = ""
            If InStr(_sDatoteka, ";") <> 0 Then
                ' Entries are cut at the first ";", trimmed, and passed on one by one; empty
                ' entries between separators are skipped.
                While InStr(_sDatoteka, ";") <> 0
                    priloga = Trim(_Left(_sDatoteka, InStr(_sDatoteka, ";") - 1))
                    _sDatoteka = Trim(Microsoft.VisualBasic.Right(_sDatoteka, Len(_sDatoteka) - InStr(_sDatoteka, ";")))
                    If Not priloga = "" Then
                        mMapi.AddAttachment(priloga)
                    End If
                End While
                If Not _sDatoteka = "" Then
                    mMapi.AddAttachment(_sDatoteka)
                End If
            Else
                ' Without a ";", the whole _sDatoteka goes to AddAttachment as one path, with no
                ' empty check at this point.
                mMapi.AddAttachment(_sDatoteka)
            End If
            ' The first address becomes To and every later one becomes CC. For "a@x;b@y;c@z", a@x
            ' is To, and b@y and c@z are CC.
            If Not strTo = "" Then
                If InStr(strTo, ";") <> 0 Then
                    mMapi.AddRecipientTo(Trim(Left(strTo, InStr(strTo, ";") - 1)))
                    strTo = Trim(Microsoft.VisualBasic.Right(strTo, Len(strTo) - InStr(strTo, ";")))
                    ' Each pass removes one leading address from strTo. Blank pieces such as those
                    ' from ";;" are skipped.
                    While (InStr(strTo, ";") <> 0)
                        Dim naslov As String = Trim(Left(strTo, InStr(strTo, ";") - 1))
                        strTo = Trim(Microsoft.VisualBasic.Right(strTo, Len(strTo) - InStr(strTo, ";")))
                        If Not naslov = "" Then
                            mMapi.AddRecipientCC(naslov)
                        End If
                    End While
                    ' The text after the last ";" is the final CC address. A trailing ";" leaves
                    ' "" and adds nothing.
                    If Not strTo = "" Then
                        mMapi.AddRecipientCC(strTo)
                    End If
                Else
                    If Not strTo = "" Then
                        mMapi.AddRecipientTo(strTo)
                    End If
                End If
            End If

            ' The hidden addresses are split at ";" and each goes in as a blind copy.
            For Each naslov As String In Split(_sSkritiNaslovi, ";")
                ' Split on an empty _sSkritiNaslovi yields one empty element, which the Trim test
                ' skips, so no blind copy is added.
                If Not Trim(naslov) = "" Then mMapi.AddRecipientBCC(Trim(naslov))
            Next
            'neki tapki problemi zatoje treba ovako
            If Left(_sStrBodyPar, 5).ToUpper = "{\RTF" Then
                ' An unshown RichTextBox parses the RTF, and its Text property gives the plain
                ' text, which then becomes the body. A body starting with "<html>" gets no such
                ' handling and is passed on unchanged.
                Dim RTF As New Windows.Forms.RichTextBox
                RTF.Rtf = _sStrBodyPar
                _sStrBodyPar = RTF.Text
            End If
            ' This is the same MIT rule as in the Outlook routine: with no address found, the
            ' popup path is forced so the user can enter one.
            If CBool(_VARGLOB("MIT", "L")) And strTo = "" Then
                _bNePrikazi = False
            End If
            ' _bNePrikazi True sends without showing a window, and False opens the mail client's
            ' compose window.
            If _bNePrikazi Then
                mMapi.SendMailDirect(_sOpis, _sStrBodyPar)
            Else
                mMapi.SendMailPopup(_sOpis, _sStrBodyPar)
            End If
        Catch ex As System.Exception
            ' Every exception is logged, with no separate handling for a user cancel, and the
            ' routine returns normally.
            _HisLog(ex.ToString)
        Finally
            mMapi = Nothing
        End Try
    End Sub


End Module
