' Builds an envelope and label printing dialog from the TISK_OVOJNICA definitions, fills it from
' global settings, from the sif_ovojnic record of the chosen code and from the address passed in,
' then shows it in a loop. When a pass ends with Tag "Tiskaj", the position, font, code and
' orientation settings are written to globnast and to AppVars. After that a printer is chosen and
' every field is handed to _PrintOvojnicaBrezSifreStranke for printing. _Ovojnica_SqlStevilo
' checks each numeric value before it is placed into the update batch. Any exception is logged,
' and the form is disposed on every exit path.
Imports System.Data.SqlClient

Imports System.Drawing.Printing

Imports _HCommon
Imports _HControls
Imports _HTrans
Imports _HReport

Partial Module Ostalo

    ''' <summary>
    ''' Each address argument that is an empty string is skipped, so its field keeps whatever the
    ''' earlier loading steps left there.
    ''' </summary>
    Sub _Tiskanje_Ovojnica(ByVal _sSifraStr As String, _
                           ByVal _sNazivSt As String, _
                           ByVal _sNaslovSt As String, _
                           ByVal _sPostaSt As String, _
                           ByVal _sNazivSt2 As String, _
                           ByVal _sDrzavaSt As String)
        Dim _objForm As Vzdrzevanje = New Vzdrzevanje()
        Dim _objControls() As Control
        Dim _objText As HiText
        Dim _objCheck As CheckBox
        Dim _Reset_Modified_Flag As Boolean
        Dim _nCounterForm As Integer
        Dim _sSqlVar As String
        Dim _sQuery As String

        Try
            ' Only the first 'P_Forma' row sets the caption and size. Both dimensions are
            ' multiplied by AppVars._gnVelikostFonta, so a width of 400 with a factor of 1.25
            ' gives 500. With no row, the form keeps its default title and size.
            Using _oDB As New HDABase("D")
                _oDB._sSQL = "select * from TISK_OVOJNICA where tip='P_Forma'"
                _oDB._FillDataReader()
                If _oDB._objDataReader.HasRows Then
                    _oDB._objDataReader.Read()
                    _objForm.Text = _oDB._objDataReader("opis")
                    _objForm.Height = _oDB._objDataReader("height") * AppVars._gnVelikostFonta
                    _objForm.Width = _oDB._objDataReader("width") * AppVars._gnVelikostFonta
                End If
            End Using

            _objForm._sTabelaDic = "TISK_OVOJNICA"
            _objForm.StartPosition = FormStartPosition.CenterParent

            ' Text fields and the checkbox group go into the upper panel and the buttons into the
            ' lower one. These loads run before any value is set, because the later calls read and
            ' write fields of _objForm.
            mDic._Nalozi_HiText("P_HiText", "TISK_OVOJNICA", _objForm, False, Nothing, _objForm._objPanelZgornji, Nothing)
            mDic._Nalozi_Check("P_CheckBox1", "TISK_OVOJNICA", _objForm, "P_CheckBoxGroupBox1", _objForm._objPanelZgornji)
            mDic._Nalozi_Command("P_Button", "TISK_OVOJNICA", _objForm, Nothing, _objForm._objPanelSpodnji)

            mDic._Pocisti_Hitext(_objForm)

            ' In this code, _VAR with a value as its third argument writes the field, and with
            ' Nothing it reads it. These four calls seed the fields from the globals, using the
            ' type codes "S" and "N".
            mDic._VAR("TISK_OVOJ_SIFRA", _objForm, AppVars._VARGLOB("TISK_OVOJ_SIFRA", "S", Nothing, False))
            mDic._VAR("TISK_OVOJ_LEFTX", _objForm, AppVars._VARGLOB("TISK_OVOJ_LEFTX", "N", Nothing, False))
            mDic._VAR("TISK_OVOJ_TOPY", _objForm, AppVars._VARGLOB("TISK_OVOJ_TOPY", "N", Nothing, False))
            mDic._VAR("TISK_OVOJ_FONTH", _objForm, AppVars._VARGLOB("TISK_OVOJ_FONTH", "N", Nothing, False))

            ' The landscape option is restored from the "L" global into checkbox 0 of group
            ' P_CheckBox1.
            mDic._SetVred_ChekBox(0, "P_CheckBox1", _objForm, AppVars._VARGLOB("TISK_OVOJ_LANDSCAPE", "L", Nothing, False))

            ' Label geometry is looked up only when an envelope code is set. If no row matches,
            ' the geometry fields keep their earlier values.
            If mDic._VAR("TISK_OVOJ_SIFRA", _objForm, Nothing) <> "" Then

                Dim dtOVOJ As New DataTable

                Using _oDB As New HDABase("P")
                    ' Doubling single quotes keeps the code inside the SQL literal, so A'B is sent
                    ' as 'A''B'.
                    _oDB._sSQL = "select * from sif_ovojnic where sifra='" & Replace(mDic._VAR("TISK_OVOJ_SIFRA", _objForm, Nothing), "'", "''") & "'"
                    _oDB._FillDataTable(dtOVOJ)
                End Using

                If dtOVOJ.Rows.Count > 0 Then
                    ' Only the first returned row is used, even if several rows share the code.
                    mDic._VAR("SIRINA_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("SIRINA_ETIKETE"))
                    mDic._VAR("VISINA_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("VISINA_ETIKETE"))
                    mDic._VAR("ZGORNJIROB_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("ZGORNJIROB_ETIKETE"))
                    mDic._VAR("SPODNJIROB_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("SPODNJIROB_ETIKETE"))
                    mDic._VAR("LEVIROB_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("LEVIROB_ETIKETE"))
                    mDic._VAR("DESNIROB_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("DESNIROB_ETIKETE"))
                    mDic._VAR("NAVPICNIRAZ_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("NAVPICNIRAZ_ETIKETE"))
                    mDic._VAR("VODORAVNIRAZ_ETIKETE", _objForm, dtOVOJ.Rows(0).Item("VODORAVNIRAZ_ETIKETE"))
                    mDic._VAR("jeetiketa", _objForm, dtOVOJ.Rows(0).Item("JEETIKETA"))
                End If
                ' The table is released before the dialog opens, because nothing after this point
                ' reads it.
                dtOVOJ.Clear()
                dtOVOJ.Dispose()
                dtOVOJ = Nothing
            End If

            If _sSifraStr <> "" Then
                mDic._VAR("sifra_str", _objForm, _sSifraStr)
            End If

            If _sNazivSt <> "" Then
                mDic._VAR("nazivs", _objForm, _sNazivSt)
            End If

            If _sNazivSt2 <> "" Then
                mDic._VAR("nazivs2", _objForm, _sNazivSt2)
            End If

            If _sNaslovSt <> "" Then
                mDic._VAR("naslovs", _objForm, _sNaslovSt)
            End If

            If _sPostaSt <> "" Then
                mDic._VAR("krajs", _objForm, _sPostaSt)
            End If

            If _sDrzavaSt <> "" Then
                mDic._VAR("drzavas", _objForm, _sDrzavaSt)
            End If

            ' Called once before the first dialog, not on each pass of the loop.
            _objForm._Preusmeritve()
            Do

                ' Tag is cleared before each showing. Closing the dialog by any route other than
                ' the print action leaves it empty, which ends the loop through Exit Do.
                _objForm.Tag = ""
                _objForm.ShowDialog()

                If _objForm.Tag = "Tiskaj" Then
                    ' The numeric values are validated while this batch is built. If one fails, the
                    ' exception reaches the Catch before any update runs, so nothing is saved and
                    ' nothing is printed.
                    _sSqlVar = "update globnast set vrednost=" & _Ovojnica_SqlStevilo(mDic._VAR("TISK_OVOJ_LEFTX", _objForm, Nothing)) & _
                    "  where upper(spremenljivka)='TISK_OVOJ_LEFTX';update globnast set vrednost=" & _Ovojnica_SqlStevilo(mDic._VAR("TISK_OVOJ_TOPY", _objForm, Nothing)) & _
                    "  where upper(spremenljivka)='TISK_OVOJ_TOPY';update globnast set vrednost=" & _Ovojnica_SqlStevilo(mDic._VAR("TISK_OVOJ_FONTH", _objForm, Nothing)) & _
                    "  where upper(spremenljivka)='TISK_OVOJ_FONTH';update globnast set vrednost='" & Replace(Convert.ToString(mDic._VAR("TISK_OVOJ_SIFRA", _objForm, Nothing)), "'", "''") & "'" & _
                    "  where upper(spremenljivka)='TISK_OVOJ_SIFRA';update globnast set vrednost=" & _
                    IIf(mDic._VrniVred_ChekBox(0, "P_CheckBox1", _objForm), 1, 0) & "  where upper(spremenljivka)='TISK_OVOJ_LANDSCAPE';"
                    ' All five updates are sent as one semicolon-separated batch in a single call.
                    Using _oDB As New HDABase("P")
                        _oDB._sSQL = _sSqlVar

                        _oDB._ExecuteStoredProcedure()
                    End Using

                    ' The in-memory globals are updated after the database write, so the next run
                    ' of this routine seeds the same values when it reaches the _VAR calls above.
                    ' Landscape is stored as 1 or 0.
                    AppVars._VARGLOB("TISK_OVOJ_SIFRA", "S", mDic._VAR("TISK_OVOJ_SIFRA", _objForm, Nothing), False)
                    AppVars._VARGLOB("TISK_OVOJ_LEFTX", "N", mDic._VAR("TISK_OVOJ_LEFTX", _objForm, Nothing), False)
                    AppVars._VARGLOB("TISK_OVOJ_TOPY", "N", mDic._VAR("TISK_OVOJ_TOPY", _objForm, Nothing), False)
                    AppVars._VARGLOB("TISK_OVOJ_FONTH", "N", mDic._VAR("TISK_OVOJ_FONTH", _objForm, Nothing), False)
                    AppVars._VARGLOB("TISK_OVOJ_LANDSCAPE", "L", IIf(mDic._VrniVred_ChekBox(0, "P_CheckBox1", _objForm), 1, 0), False)

                    ' The printer dialog is preset to page 1 only and one copy.
                    Dim _PrintDialog1 As New PrintDialog()

                    _PrintDialog1.PrinterSettings.FromPage = 1
                    _PrintDialog1.PrinterSettings.ToPage = 1
                    _PrintDialog1.PrinterSettings.Copies = 1
                    _PrintDialog1.AllowCurrentPage = True
                    _PrintDialog1.AllowSomePages = True
                    _PrintDialog1.ShowHelp = True


                    ' Cancelling here leaves the routine, not just the dialog. The settings saved
                    ' above stay saved, and Finally still disposes the form.
                    If _PrintDialog1.ShowDialog() = DialogResult.OK Then

                        Dim _PrintOvojnicaBrezSifreStranke As New _PrintOvojnicaBrezSifreStranke
                        _PrintOvojnicaBrezSifreStranke._sImetisklanik = _PrintDialog1.PrinterSettings.PrinterName

                        ' STOlPEC and VRSTICA are not set anywhere in this routine, so they carry
                        ' whatever the form holds after the user edits it.
                        _PrintOvojnicaBrezSifreStranke._nStolpec = mDic._VAR("STOlPEC", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nVrstica = mDic._VAR("VRSTICA", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._bJeEtiketa = mDic._VAR("JEETIKETA", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nLEVIROB_ETIKETE = mDic._VAR("LEVIROB_ETIKETE", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nZGORNJIROB_ETIKETE = mDic._VAR("ZGORNJIROB_ETIKETE", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nSIRINA_ETIKETE = mDic._VAR("SIRINA_ETIKETE", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nVISINA_ETIKETE = mDic._VAR("VISINA_ETIKETE", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nVODORAVNIRAZ_ETIKETE = mDic._VAR("VODORAVNIRAZ_ETIKETE", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._nNAVPICNIRAZ_ETIKETE = mDic._VAR("NAVPICNIRAZ_ETIKETE", _objForm, Nothing)

                        _PrintOvojnicaBrezSifreStranke._sNaziv = mDic._VAR("nazivs", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._sNaziv2 = mDic._VAR("nazivs2", _objForm, Nothing)
                        _PrintOvojnicaBrezSifreStranke._sNaslov = mDic._VAR("naslovs", _objForm, Nothing)

                        _PrintOvojnicaBrezSifreStranke._sPostaKraj = mDic._VAR("krajs", _objForm, Nothing)
                        ' Reads the field written as "drzavas" earlier, under a different
                        ' capitalisation.
                        _PrintOvojnicaBrezSifreStranke._sDrzava = mDic._VAR("DRZAVAs", _objForm, Nothing)

                        ' After printing, the loop shows the same form again with its current
                        ' values, so the user can print another envelope or close the form.
                        _PrintOvojnicaBrezSifreStranke._TiskanjeOvojnic()
                        _PrintOvojnicaBrezSifreStranke = Nothing

                        _PrintDialog1.Dispose()
                        _PrintDialog1 = Nothing

                    Else
                        _PrintDialog1.Dispose()
                        _PrintDialog1 = Nothing
                        Exit Sub
                    End If

                Else
                    Exit Do
                End If
            Loop

        Catch ex As Exception
            ' Every failure, including a rejected number, ends up here. It is logged with its
            ' message and full trace and is not rethrown, so the caller sees a normal return.
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            _objText = Nothing
            _objCheck = Nothing
            ' Runs on Exit Do, on Exit Sub and after an exception, so the form is disposed on
            ' every path out.
            If _objForm IsNot Nothing Then
                _objForm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value's own text unchanged once it parses as a finite Double under invariant
    ''' culture with Float style. "12.5" is returned as "12.5", while "12,5" fails to parse and
    ''' throws. Nothing becomes "", which also throws. "NaN" parses but is rejected by the IsNaN
    ''' check.
    ''' </summary>
    Private Function _Ovojnica_SqlStevilo(ByVal _oVrednost As Object) As String
        Dim _sVrednost As String = Convert.ToString(_oVrednost)
        Dim _nVrednost As Double
        If Not Double.TryParse(_sVrednost, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, _nVrednost) _
           OrElse Double.IsNaN(_nVrednost) OrElse Double.IsInfinity(_nVrednost) Then
            Throw New ArgumentException("Neveljavna številčna vrednost: " & _sVrednost)
        End If
        Return _sVrednost
    End Function

End Module
