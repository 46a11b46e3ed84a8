Imports System.IO
Imports System.Text

Module Nadgradi

    Sub _Nadgradi()

        ' Each DataTable and the comparison form is created here, outside the Try. This lets the
        ' Finally block dispose them on every exit, including the Exit Sub taken when the ping
        ' fails.
        Dim _objDTNadgradi As New DataTable
        Dim _objDTNadgradiLoc As DataTable = New DataTable
        Dim _objDTAplikacije As DataTable = New DataTable
        Dim _objEncrypt As New Encription
        Dim _sSifra As String
        Dim _sKoncnica As String = ""
        Dim _sSifraN As String = ""
        ' The timestamp is captured once, when the routine starts, and not when the user confirms.
        ' The unique name built later therefore carries the start time. For example, starting at
        ' 09:30:15 gives "093015".
        Dim _sTimeStamp As String = Format(Now, "HHmmss")
        Dim _sUniqueName As String = ""
        Dim _OBJPrimerjava As NadgradiPrimerjava = Nothing

        Try
            ' Only the first PROGINF row is used from here on. Every later NADGRADI statement
            ' filters on the same three values: _sSifraN, Tip_Baze from this row and _gsUporabnik.
            ' If there are no rows, or Sifra or Tip_Baze is empty, the routine ends silently.
            Using _objHDABaseClass As New HDABase("P", 120)
                _objHDABaseClass._sSQL = "SELECT isnull(sifra, '') as Sifra, isnull(Tip_Baze,'') as Tip_Baze, Zad_Nadgradnja FROM PROGINF"
                _objHDABaseClass._FillDataTable(_objDTNadgradi)
            End Using
            If _objDTNadgradi.Rows.Count > 0 Then
                If _objDTNadgradi.Rows(0).Item("Sifra") <> "" Then
                    If _objDTNadgradi.Rows(0).Item("tip_Baze") <> "" Then
                        ' The decrypted Sifra must end in the value held in _gsUporabnik. A Sifra
                        ' belonging to anyone else falls through every If without a message.
                        _sSifra = _objEncrypt._Decrypt(_objDTNadgradi.Rows(0).Item("Sifra"))
                        _sKoncnica = _Right(_sSifra, 3)
                        If _sKoncnica = _gsUporabnik Then
                            Dim _bCheking As Boolean = False
                            ' The cloud host is pinged before any NADGRADI query. When the host
                            ' does not answer, a message is shown and the routine exits, and the
                            ' Finally block still disposes the tables.
                            _bCheking = My.Computer.Network.Ping("update.cloud.example")
                            If _bCheking = False Then
                                _MojMsg("NAPAKA PRI KONTROLI AVTOMATSKE NADGRADNJE!" & vbNewLine & vbNewLine & "NI POVEZAVE Z OBLAKOM!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NI POVEZAVE Z OBLAKOM", "")
                                Exit Sub
                            End If
                            ' The key is derived in two steps. First the three-character suffix is
                            ' cut off, then the first four characters are dropped, and the rest
                            ' goes to _JeCifraSifra with 8. For example, a 15-character decrypted
                            ' value leaves 12 characters, then 8 are passed on. When the length
                            ' check fails, _sSifraN stays "", and the later queries filter on
                            ' SIFRA=''.
                            If Len(_sSifra) >= 4 Then
                                _sSifra = _Left(_sSifra, Len(_sSifra) - 3)
                                _sSifraN = _JeCifraSifra(_Right(_sSifra, Len(_sSifra) - 4), 8)
                            End If
                            Using _ObjHDABaseClass As New HDABase("O", 120)
                                _ObjHDABaseClass._sSQL = "SELECT * FROM NADGRADI WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                _ObjHDABaseClass._FillDataTable(_objDTNadgradiLoc)
                            End Using
                            ' Without a matching NADGRADI row, the else branch shows the exact
                            ' SELECT that was run, so the missing key can be checked by hand.
                            If _objDTNadgradiLoc.Rows.Count > 0 Then
                                Using _ObjHDABaseClass As New HDABase("O", 120)
                                    ' DATUM_CEKIRANJA is stamped on every run that finds the row,
                                    ' before any condition is checked. It records that a check
                                    ' happened, even when no upgrade follows.
                                    _ObjHDABaseClass._sSQL = "Update NADGRADI SET DATUM_CEKIRANJA=" & _PretvoriV_SQLDatumUra(Now) & " WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                    _ObjHDABaseClass._ExecuteStoredProcedure()
                                End Using
                                'Ali je prišel nov datum konca nalaganja
                                Dim _bImaPogojeZaFPPR As Boolean = False
                                ' Datum_Aktivna bounds the upgrade window. A NULL value means
                                ' there is no limit. A value later than Now allows the upgrade. A
                                ' value at or before Now writes a note to SPOROCILO_LOG and blocks
                                ' it.
                                If IsDBNull(_objDTNadgradiLoc.Rows(0).Item("Datum_Aktivna")) Then
                                    _bImaPogojeZaFPPR = True
                                Else
                                    If Now < _objDTNadgradiLoc.Rows(0).Item("Datum_Aktivna") Then
                                        _bImaPogojeZaFPPR = True
                                    Else
                                        Using _ObjHDABaseClass As New HDABase("O", 120)
                                            _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG='DATUMSKI KONEC POSODABLJANJA!' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                            _ObjHDABaseClass._ExecuteStoredProcedure()
                                        End Using
                                        _bImaPogojeZaFPPR = False
                                    End If
                                End If
                                ' The SQLCMD.EXE lookup first tries the folder stored under
                                ' POT_SQLCMD, then five fixed install folders. Every branch leaves
                                ' the flag True. When none of the paths holds the file, the only
                                ' effect is the note written to SPOROCILO_LOG, and the upgrade
                                ' continues.
                                If _bImaPogojeZaFPPR = True Then
                                    'Kontrola EXE-ja
                                    If File.Exists(_NastNaziva("BERI", "POT_SQLCMD", "", "") & "SQLCMD.EXE") = False Then
                                        If File.Exists("C:\Program Files\Microsoft SQL Server\100\Tools\Binn\SQLCMD.EXE") = False Then
                                            If File.Exists("C:\Program Files\Microsoft SQL Server\110\Tools\Binn\SQLCMD.EXE") = False Then
                                                If File.Exists("C:\Program Files\Microsoft SQL Server\Client SDK\ODBC\110\Tools\Binn\SQLCMD.EXE") = False Then
                                                    If File.Exists("F:\Program Files\Microsoft SQL Server\100\Tools\Binn\SQLCMD.EXE") = False Then
                                                        If File.Exists("C:\Program Files\Microsoft SQL Server\Client SDK\ODBC\170\Tools\Binn\SQLCMD.EXE") = False Then
                                                            Using _ObjHDABaseClass As New HDABase("O", 120)
                                                                _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG='NI SQLCMD.EXE na računalniku (disk C in F)!' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                                                _ObjHDABaseClass._ExecuteStoredProcedure()
                                                            End Using
                                                            _bImaPogojeZaFPPR = True
                                                        Else
                                                            _bImaPogojeZaFPPR = True
                                                        End If
                                                    Else
                                                        _bImaPogojeZaFPPR = True
                                                    End If
                                                Else
                                                    _bImaPogojeZaFPPR = True
                                                End If
                                            Else
                                                _bImaPogojeZaFPPR = True
                                            End If
                                        Else
                                            _bImaPogojeZaFPPR = True
                                        End If
                                    Else
                                        _bImaPogojeZaFPPR = True
                                    End If
                                End If

                                ' This compares the cloud aplikacije row for this database type's
                                ' executable with PROGINF.Zad_Nadgradnja. The flag is cleared only
                                ' when a row exists and its datum_nalaganja is not newer. If no
                                ' row matches, for example because _VrniImeEXE returned "" for an
                                ' unknown type, the flag stays True.
                                If _bImaPogojeZaFPPR = True Then
                                    Using _ObjHDABaseClass As New HDABase("O", 120)
                                        _ObjHDABaseClass._sSQL = "SELECT imedatoteke, tipbaze, datum_nalaganja FROM aplikacije WHERE TIPBAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND imedatoteke='" & _VrniImeEXE(_objDTNadgradi.Rows(0).Item("tip_Baze")) & "'"
                                        _ObjHDABaseClass._FillDataTable(_objDTAplikacije)
                                    End Using
                                    If _objDTAplikacije.Rows.Count > 0 Then
                                        If _objDTAplikacije.Rows(0).Item("datum_nalaganja") > _objDTNadgradi.Rows(0).Item("Zad_Nadgradnja") Then
                                            _bImaPogojeZaFPPR = True
                                        Else
                                            _MojMsg("Program je že nadgrajen! ", "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                                            _bImaPogojeZaFPPR = False
                                        End If
                                    End If
                                End If


                                If _bImaPogojeZaFPPR = True Then
                                    ' Button2 (No) is the default, so pressing Enter declines.
                                    ' Work starts only on an explicit Yes, and the text stored in
                                    ' the row's Sporocilo column is shown to the user first.
                                    If _MojMsg("SPOROČILO:" & _objDTNadgradiLoc.Rows(0).Item("Sporocilo").ToString & vbNewLine & vbNewLine & "ŽELIŠ POGNATI AVTOMATSKO NADGRADNJO PROGRAMA!" & vbNewLine & vbNewLine & "V PRIMERU KATEREKOLI NAPAKE TAKOJ KLIČI IxdeRo: 01/23-45-678" & vbNewLine & vbNewLine & "POSTOPEK LAHKO TRAJA PRECEJ ČASA....", "NOVA VERZIJA PROGRAMA JE NA VOLJO.", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "PRECEJ ČASA", "") = Windows.Forms.DialogResult.Yes Then
                                        ' The unique name joins the trimmed key, the database
                                        ' type, _gsUporabnik and the start timestamp, then removes
                                        ' every "/". For example, "12/345", "KNJ", "ABC" and
                                        ' "093015" give "12345KNJABC093015". The same name is
                                        ' handed to both comparison passes.
                                        _sUniqueName = Replace(CStr(Trim(_sSifraN)) & _objDTNadgradi.Rows(0).Item("tip_Baze") & _gsUporabnik & _sTimeStamp, "/", "")
                                        Using _ObjHDABaseClass As New HDABase("O", 120)
                                            ' SPOROCILO_LOG is cleared and ZACETEK_NALAGANJA set
                                            ' before any work starts. Failures found later are
                                            ' then appended to an empty log, not to text from an
                                            ' earlier run.
                                            _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG='', ZACETEK_NALAGANJA=" & _PretvoriV_SQLDatumUra(Now) & " WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                            _ObjHDABaseClass._ExecuteStoredProcedure()
                                        End Using

                                        ' A single NadgradiPrimerjava form handles both passes.
                                        ' Its _objTBLogFile2 textbox collects the progress log
                                        ' that is saved to SPOROCILO_TB at the end.
                                        _OBJPrimerjava = New NadgradiPrimerjava
                                        _OBJPrimerjava._objTBLogFile2.Text = "Začetek nalaganja: " & _PretvoriVSlovenskiDatum(Now, True) & vbNewLine
                                        ' Placing the caret at the end and scrolling keeps the
                                        ' newest line visible. DoEvents lets the form repaint,
                                        ' because all of this work runs on the UI thread between
                                        ' the calls.
                                        _OBJPrimerjava._objTBLogFile2.Select(_OBJPrimerjava._objTBLogFile2.TextLength - 1, 0)
                                        _OBJPrimerjava._objTBLogFile2.ScrollToCaret()
                                        System.Windows.Forms.Application.DoEvents()

                                        ' All connection and name properties must be set before
                                        ' _NaloziPodatke runs. Source 1 is the cloud server with
                                        ' port 56733, and source 2 is the server name taken from
                                        ' _gsDic. Both use the database named after the type plus
                                        ' "DIC".
                                        _OBJPrimerjava._sTip_Baze = _objDTNadgradi.Rows(0).Item("tip_Baze")
                                        _OBJPrimerjava._sImeDica = _objDTNadgradi.Rows(0).Item("tip_Baze") & "DIC"
                                        _OBJPrimerjava._sOznakaBazeDica = "D"
                                        _OBJPrimerjava._sDataSourceSQL1 = "update.cloud.example,56733"
                                        _OBJPrimerjava._sDataBaseSQL1 = _objDTNadgradi.Rows(0).Item("tip_Baze") & "DIC"
                                        _OBJPrimerjava._sDataSourceSQL2 = _VrniServer(_gsDic)
                                        _OBJPrimerjava._sDataBaseSQL2 = _objDTNadgradi.Rows(0).Item("tip_Baze") & "DIC"
                                        _OBJPrimerjava._sUniqueName = _sUniqueName
                                        ' Show is non-modal, so control comes straight back here
                                        ' and the load, hash comparison and copy calls run while
                                        ' the window is open.
                                        _OBJPrimerjava.Show()
                                        System.Windows.Forms.Application.DoEvents()

                                        _OBJPrimerjava._NaloziPodatke()
                                        _OBJPrimerjava._objBtnPrimerjava1CHKHASHBYTES_Click()
                                        _OBJPrimerjava._objbtnCopy1_Click()
                                        ' The two counters read after each pass are written side
                                        ' by side, under the labels PREDVIDENIH and DEJANSKO. This
                                        ' lets the stored log show whether the number of changes
                                        ' executed matched the number found.
                                        _OBJPrimerjava._objTBLogFile2.Text &= vbNewLine & _objDTNadgradi.Rows(0).Item("tip_Baze") & "DIC" & " = PREDVIDENIH: " & _OBJPrimerjava._nStPopravkovAuto & " / DEJANSKO: " & _OBJPrimerjava._nStPopravkovAutoExec & " popravkov"
                                        _OBJPrimerjava._objTBLogFile2.Select(_OBJPrimerjava._objTBLogFile2.TextLength - 1, 0)
                                        _OBJPrimerjava._objTBLogFile2.ScrollToCaret()
                                        System.Windows.Forms.Application.DoEvents()
                                        _OBJPrimerjava._objTBLogFile2.Text &= vbNewLine
                                        ' The second pass reuses the same form with only the
                                        ' database name, the marker "I" and the database settings
                                        ' changed to the IZPISI database. It then repeats the
                                        ' three calls in the same order.
                                        _OBJPrimerjava._sImeDica = _objDTNadgradi.Rows(0).Item("tip_Baze") & "IZPISI"
                                        _OBJPrimerjava._sOznakaBazeDica = "I"
                                        _OBJPrimerjava._sDataSourceSQL1 = "update.cloud.example,56733"
                                        _OBJPrimerjava._sDataBaseSQL1 = _objDTNadgradi.Rows(0).Item("tip_Baze") & "IZPISI"
                                        _OBJPrimerjava._sDataSourceSQL2 = _VrniServer(_gsDic)
                                        _OBJPrimerjava._sDataBaseSQL2 = _objDTNadgradi.Rows(0).Item("tip_Baze") & "IZPISI"
                                        _OBJPrimerjava._sUniqueName = _sUniqueName
                                        System.Windows.Forms.Application.DoEvents()
                                        _OBJPrimerjava._NaloziPodatke()
                                        _OBJPrimerjava._objBtnPrimerjava1CHKHASHBYTES_Click()
                                        _OBJPrimerjava._objbtnCopy1_Click()
                                        _OBJPrimerjava._objTBLogFile2.Text &= vbNewLine & _objDTNadgradi.Rows(0).Item("tip_Baze") & "IZPISI" & " = PREDVIDENIH: " & _OBJPrimerjava._nStPopravkovAuto & " / DEJANSKO: " & _OBJPrimerjava._nStPopravkovAutoExec & " popravkov"
                                        _OBJPrimerjava._objTBLogFile2.Select(_OBJPrimerjava._objTBLogFile2.TextLength - 1, 0)
                                        _OBJPrimerjava._objTBLogFile2.ScrollToCaret()
                                        System.Windows.Forms.Application.DoEvents()


                                        ' The choice of executable sync depends on whether the
                                        ' cloud holds a row named after the type plus
                                        ' "ZipList.txt". Without that row, the plain
                                        ' _Uskladi_EXE_iz_Oblaka runs. With it, the row's Binarno
                                        ' bytes are decoded as ASCII and passed to the ZIP variant
                                        ' as a string.
                                        Dim _objDTZip As DataTable = New DataTable
                                        Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                                            _ObjHDABaseClass._sSQL = "SELECT ImeDatoteke, Binarno, Datum_Nalaganja From Aplikacije WHERE TipBaze='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND ImeDatoteke='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "ZipList.txt" & "'"
                                            _ObjHDABaseClass._FillDataTable(_objDTZip)
                                        End Using
                                        Dim _sUspeh As String
                                        If _objDTZip.Rows.Count = 0 Then
                                            _sUspeh = _OBJPrimerjava._Uskladi_EXE_iz_Oblaka()
                                            If _sUspeh <> "OK" Then
                                                Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                                                    ' Any result other than "OK" is appended to the
                                                    ' existing SPOROCILO_LOG using isnull(...)+. This
                                                    ' way, several failed steps in one run all remain in
                                                    ' the column until the final update.
                                                    _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG=isnull(SPOROCILO_LOG,'')+'" & _VrniSQLNiz(_sUspeh) & "' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                                    _ObjHDABaseClass._ExecuteStoredProcedure()
                                                End Using
                                            End If
                                        Else
                                            Dim _sZIPPATH As String
                                            _sZIPPATH = Encoding.ASCII.GetString(_objDTZip.Rows(0).Item("Binarno"))
                                            _sUspeh = _OBJPrimerjava._Uskladi_EXE_iz_Oblaka_ZIP(_sZIPPATH)
                                            If _sUspeh <> "OK" Then
                                                Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                                                    _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG=isnull(SPOROCILO_LOG,'')+'" & _VrniSQLNiz(_sUspeh) & "' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                                    _ObjHDABaseClass._ExecuteStoredProcedure()
                                                End Using
                                            End If
                                        End If
                                        _objDTZip.Dispose()
                                        _objDTZip = Nothing

                                        ' The script step runs whatever the executable sync
                                        ' returned. A failed file copy does not stop the scripts,
                                        ' and its message is simply added to the log.
                                        _sUspeh = _OBJPrimerjava._Pozeni_Samo_Skripte_iz_Oblaka()
                                        If _sUspeh <> "OK" Then
                                            Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                                                _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG=isnull(SPOROCILO_LOG,'')+'" & _VrniSQLNiz(_sUspeh) & "' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                                _ObjHDABaseClass._ExecuteStoredProcedure()
                                            End Using
                                        End If

                                        Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                                            ' This is the closing update. It stamps
                                            ' KONEC_NALAGANJA and stores the whole textbox log in
                                            ' SPOROCILO_TB through _VrniSQLNiz. It also sets
                                            ' SPOROCILO_LOG to a fixed value, so text appended by
                                            ' the earlier failure updates does not survive this
                                            ' step.
                                            _ObjHDABaseClass._sSQL = "Update NADGRADI SET KONEC_NALAGANJA=" & _PretvoriV_SQLDatumUra(Now) & ", SPOROCILO_LOG='56733', SPOROCILO_TB='" & _VrniSQLNiz(_OBJPrimerjava._objTBLogFile2.Text) & "' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                                            _ObjHDABaseClass._ExecuteStoredProcedure()
                                        End Using
                                        _MojMsg("KONEC AVTOMATSKE NADGRADNJE!" & vbNewLine & vbNewLine & "PONOVNO ZAŽENI PROGRAM, TUDI NA VSEH RAČUNALNIKIH V MREŽI!!!" & vbNewLine & vbNewLine & "PROGRAM MORA JAVITI, DA SE JE NADGRADILA NOVA VERZIJA PROGRAMA!", "OBVESTILO", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "PROGRAM MORA JAVITI, DA SE JE NADGRADILA NOVA VERZIJA PROGRAMA!", "")
                                        ' The form is closed, disposed and set to Nothing here.
                                        ' The Finally block therefore sees Nothing and does not
                                        ' close it a second time.
                                        _OBJPrimerjava.Close()
                                        _OBJPrimerjava.Dispose()
                                        _OBJPrimerjava = Nothing
                                    End If
                                End If
                            Else
                                _MojMsg("Ni zapisa v Nadgradi!" & vbCr & "SELECT * FROM NADGRADI WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'", "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are told apart only by their message text. Only a message containing that
            ' English phrase gets the no-connection notice, and it is not logged to NADGRADI.
            If ex.Message.Contains("network connection is not available") = True Then
                _MojMsg("NAPAKA PRI KONTROLI AVTOMATSKE NADGRADNJE!" & vbNewLine & vbNewLine & "NI INTERNETNE POVEZAVE!!!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NI INTERNETNE POVEZAVE", "")
            Else
                _MojMsg("NAPAKA PRI KONTROLI AVTOMATSKE NADGRADNJE!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
                ' The error is written back only when the PROGINF row was read, because its
                ' Tip_Baze is needed for the WHERE clause. If the failure came before _sSifraN was
                ' set, the update targets SIFRA=''. The message passes through _PADR with length
                ' 254 before _VrniSQLNiz.
                If _objDTNadgradi.Rows.Count > 0 Then
                    Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                        _ObjHDABaseClass._sSQL = "Update NADGRADI SET SPOROCILO_LOG='" & _VrniSQLNiz(_PADR("NAPAKA KONTROLE AVTOMATSKE NADGRADNJE: " & ex.Message, 254, " "c)) & "' WHERE SIFRA='" & _sSifraN & "' AND TIP_BAZE='" & _objDTNadgradi.Rows(0).Item("tip_Baze") & "' AND UPORABNIK='" & _gsUporabnik & "'"
                        _ObjHDABaseClass._ExecuteStoredProcedure()
                    End Using
                End If
            End If
        Finally
            ' These disposals run on success, on the early Exit Sub paths and after the Catch, so
            ' each DataTable is released exactly once.
            _objDTNadgradiLoc.Dispose()
            _objDTNadgradiLoc = Nothing
            _objDTAplikacije.Dispose()
            _objDTAplikacije = Nothing
            _objDTNadgradi.Dispose()
            _objDTNadgradi = Nothing
            ' The form is still set only when an exception escaped between its creation and the
            ' normal close. The check stops it from being closed twice.
            If _OBJPrimerjava IsNot Nothing Then
                _OBJPrimerjava.Close()
                _OBJPrimerjava.Dispose()
                _OBJPrimerjava = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The type is upper-cased first, so "knj" and "KNJ" give the same file name. Any type not
    ''' listed returns "", which makes the aplikacije lookup in _Nadgradi search for an empty file
    ''' name.
    ''' </summary>
    Private Function _VrniImeEXE(ByVal _sTipBaze As String) As String
        Select Case _sTipBaze.ToUpper
            Case "TDE"
                Return "CynoTia.exe"
            Case "KNJ"
                Return "KNJNET.EXE"
            Case "OD"
                Return "ODNET.EXE"
            Case "OS"
                Return "OSNET.EXE"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only the first ";"-separated segment is read, and the text after its first "=" is returned.
    ''' For example, "Data Source=SRV1;Initial Catalog=X" gives "SRV1". A string without ";" is
    ''' taken to be the server name already. A first segment with no "=" makes the index 1 lookup
    ''' throw.
    ''' </summary>
    Private Function _VrniServer(ByVal _sSource As String) As String
        If _sSource.Contains(";") Then
            Return Split(Trim(Split(_sSource, ";")(0)), "=")(1)
        Else
            Return _sSource
        End If
    End Function

    ''' <summary>
    ''' The two parameters are the expected write times of the two helper executables in the startup
    ''' folder, the plain one and the M variant. Each file is refreshed from the cloud only when its
    ''' last write time is older than the matching parameter.
    ''' </summary>
    Sub _Nadgradi_IxderoAppNET(ByVal _dDatumAppNetEXE As DateTime, ByVal _dDatumAppNetMEXE As DateTime)
        Dim _sImeDatoteke As String = ""
        Try
            ' A missing executable next to an existing _OLD copy is the state left when the rename
            ' in _Uskladi_IxderoAppNET_iz_Oblaka succeeded but the new file was not written. Here
            ' it is only reported, and nothing is restored.
            If File.Exists(Application.StartupPath & "\IxderoAppNET.EXE") = False And File.Exists(Application.StartupPath & "\IxderoAppNET_OLD.EXE") = True Then
                _MojMsg("KLIČI IxdeRo: 01/23-45-678!!!" & vbNewLine & vbNewLine & "NAPAKA V IxdeRoAppNET.EXE!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NAPAKA V IxdeRoAppNET.EXE", "")
            End If
            If File.Exists(Application.StartupPath & "\IxderoAppNETM.EXE") = False And File.Exists(Application.StartupPath & "\IxderoAppNETM_OLD.EXE") = True Then
                _MojMsg("KLIČI IxdeRo: 01/23-45-678!!!" & vbNewLine & vbNewLine & "NAPAKA V IxdeRoAppNETM.EXE!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NAPAKA V IxdeRoAppNETM.EXE", "")
            End If

            If File.Exists(Application.StartupPath & "\IxderoAppNET.EXE") = True Then
                _sImeDatoteke = "IxderoAppNET.EXE"
                Dim _DatZapisa As DateTime = File.GetLastWriteTime(Application.StartupPath & "\IxderoAppNET.EXE")
                ' _Uskladi_IxderoAppNET_iz_Oblaka sets each written file's last write time to its
                ' Datum_NALAGANJA. After a successful refresh this comparison is therefore no
                ' longer true, and the file is not downloaded again on the next start.
                If _DatZapisa < _dDatumAppNetEXE Then
                    Dim _bCheking As Boolean = False
                    _bCheking = My.Computer.Network.Ping("update.cloud.example")
                    If _bCheking = False Then
                        _MojMsg("NAPAKA PRI KONTROLI AVTOMATSKE NADGRADNJE: AppNet.EXE!" & vbNewLine & vbNewLine & "NI POVEZAVE Z OBLAKOM!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NI POVEZAVE Z OBLAKOM", "")
                        ' A failed ping exits the whole method, so the M variant is not checked
                        ' either on that run.
                        Exit Sub
                    End If
                    ' "START" and "STARTM" are the TIPBAZE values that select which aplikacije
                    ' rows are written for each executable.
                    _Uskladi_IxderoAppNET_iz_Oblaka("START")
                End If
            End If

            ' _sImeDatoteke is overwritten as each check is reached. The message in the Catch
            ' names the file whose check was entered last.
            If File.Exists(Application.StartupPath & "\IxderoAppNETM.EXE") = True Then
                _sImeDatoteke = "IxderoAppNETM.EXE"
                Dim _DatZapisaM As DateTime = File.GetLastWriteTime(Application.StartupPath & "\IxderoAppNETM.EXE")
                If _DatZapisaM < _dDatumAppNetMEXE Then
                    Dim _bCheking As Boolean = False
                    _bCheking = My.Computer.Network.Ping("update.cloud.example")
                    If _bCheking = False Then
                        _MojMsg("NAPAKA PRI KONTROLI AVTOMATSKE NADGRADNJE: AppNetM.EXE!" & vbNewLine & vbNewLine & "NI POVEZAVE Z OBLAKOM!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "NI POVEZAVE Z OBLAKOM", "")
                        Exit Sub
                    End If
                    _Uskladi_IxderoAppNET_iz_Oblaka("STARTM")
                End If
            End If

        Catch ex As Exception
            ' Any exception whose message lacks the network phrase is swallowed without a message.
            ' This includes failures escaping the rollback in _Uskladi_IxderoAppNET_iz_Oblaka.
            If ex.Message.Contains("network connection is not available") = True Then
                _MojMsg(_sImeDatoteke & " JE STARA VERZIJA!" & vbNewLine & vbNewLine & "KLIČI IXDERO: 01/23 45 678!!!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "STARA VERZIJA", "")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Each aplikacije row of the given TIPBAZE is written into the startup folder. Column 0 holds
    ''' the bytes, column 1 the write time and column 2 the file name. The Catch uses a second pass
    ''' to move back any _OLD copy whose current file went missing.
    ''' </summary>
    Private Sub _Uskladi_IxderoAppNET_iz_Oblaka(ByVal _sTipBazeStart As String)
        Try
            Dim _Ponovi As Boolean = False
            Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                _ObjHDABaseClass._sSQL = "select BINARNO, Datum_NALAGANJA, ImeDatoteke from aplikacije where TIPBAZE='" & _sTipBazeStart & "'"
                _ObjHDABaseClass._FillDataReader()
                If _ObjHDABaseClass._objDataReader.HasRows Then
                    Do While _ObjHDABaseClass._objDataReader.Read
                        ' A name is used only when it is not empty and _JeZnotrajMape confirms
                        ' that it resolves inside the startup folder. Any other row is skipped
                        ' entirely.
                        If _ObjHDABaseClass._objDataReader(2).ToString <> "" AndAlso _JeZnotrajMape(_ObjHDABaseClass._objDataReader(2).ToString) Then
                            If File.Exists(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString) Then
                                If (Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper.Contains(".EXE") Then
                                    ' The old _OLD copy is deleted first because File.Move throws
                                    ' when the target already exists. The current file is then
                                    ' renamed, which frees its name for the new bytes. For
                                    ' example, "Lib.dll" becomes "LIB_OLD.DLL" on the upper-cased
                                    ' path.
                                    If File.Exists(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".EXE", "_OLD.EXE")) Then
                                        File.Delete(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".EXE", "_OLD.EXE"))
                                    End If
                                    File.Move(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString, _Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".EXE", "_OLD.EXE"))
                                End If
                                ' The .EXE and .DLL tests look at the whole upper-cased path. A
                                ' file that matches neither is not renamed, and WriteAllBytes
                                ' overwrites it in place.
                                If (Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper.Contains(".DLL") Then
                                    If File.Exists(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".DLL", "_OLD.DLL")) Then
                                        File.Delete(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".DLL", "_OLD.DLL"))
                                    End If
                                    File.Move(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString, _Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".DLL", "_OLD.DLL"))
                                End If
                            End If
                            ' WriteAllBytes with append False replaces any existing content. The
                            ' write time from column 1 is then applied, which is the value the
                            ' caller compares on later starts.
                            Dim _Data As Byte() = _ObjHDABaseClass._objDataReader(0)
                            My.Computer.FileSystem.WriteAllBytes(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString, _Data, False)
                            File.SetLastWriteTime(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString, _ObjHDABaseClass._objDataReader(1))
                        End If
                    Loop
                End If
            End Using
        Catch ex As Exception
            _MojMsg("MANJKA INSTALACIJA: VJREDIST.EXE!" & vbNewLine & vbNewLine & "KLIČI IxdeRo: 01/23-45-678", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "", "")
            ' This is the rollback. The rows are read again, and for each listed file that no
            ' longer exists, its _OLD copy is moved back. Files that were already rewritten keep
            ' their new content.
            Using _ObjHDABaseClass As New HDABase("O", "EXCHANGE", 120)
                _ObjHDABaseClass._sSQL = "select BINARNO, Datum_NALAGANJA, ImeDatoteke from aplikacije where TIPBAZE='" & _sTipBazeStart & "'"
                _ObjHDABaseClass._FillDataReader()
                If _ObjHDABaseClass._objDataReader.HasRows Then
                    Do While _ObjHDABaseClass._objDataReader.Read
                        If _ObjHDABaseClass._objDataReader(2).ToString <> "" AndAlso _JeZnotrajMape(_ObjHDABaseClass._objDataReader(2).ToString) Then
                            If File.Exists(Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString) = False Then
                                If (Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper.Contains(".EXE") Then
                                    If File.Exists(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".EXE", "_OLD.EXE")) Then
                                        File.Move(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".EXE", "_OLD.EXE"), Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString)
                                    End If
                                End If
                                If (Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper.Contains(".DLL") Then
                                    If File.Exists(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".DLL", "_OLD.DLL")) Then
                                        File.Move(_Replace((Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString).ToUpper, ".DLL", "_OLD.DLL"), Application.StartupPath & "\" & _ObjHDABaseClass._objDataReader(2).ToString)
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If
            End Using
        End Try

    End Sub

    ''' <summary>
    ''' Both the folder and the candidate path are resolved with GetFullPath. Segments such as ".."
    ''' are therefore collapsed before the prefix test, so "..\x.exe" resolves to the parent folder
    ''' and returns False.
    ''' </summary>
    Private Function _JeZnotrajMape(ByVal _sImeDatoteke As String) As Boolean
        Try
            ' The trailing separator stops a sibling folder that shares the prefix from matching.
            ' For example, "C:\App\" does not match "C:\AppX\a.dll".
            Dim _sMapa As String = Path.GetFullPath(Application.StartupPath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim _sPot As String = Path.GetFullPath(Application.StartupPath & "\" & _sImeDatoteke)
            Return _sPot.StartsWith(_sMapa, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ' Any exception while resolving, such as from invalid path characters, counts as
            ' outside the folder, so the row is skipped.
            Return False
        End Try
    End Function


End Module
