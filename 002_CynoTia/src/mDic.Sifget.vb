' Opens the SifrantF4 lookup form for the code table named by _sKateri, configures it from user
' settings, the database and the calling control, and hands the chosen value back to that control.
' _Sifget first decides the tab layout and whether saving and deleting are blocked, then sets the
' form's key and starting value, then prefills extra fields depending on what kind of object
' sender is. The sender's name and the category pick between a modal ShowDialog and a modeless
' Show. After a modal close, a HiText caller gets the chosen value, and its description or sibling
' HiText controls are filled from a second lookup of the selected row. Forms that are no longer
' visible are disposed at the end.
Option Explicit On
Imports System.Security.Cryptography
Imports System.Drawing.Drawing2D
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.IO.Ports
Imports BarcodeX.HiramBarcode
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Partial Module mDic

    ''' <summary>
    ''' _sKateri names the code table, _sImeSifreKey its key column, and sender is the calling
    ''' control or form, accessed late-bound throughout, so it must expose a name member or the call
    ''' fails into the Catch. _sVrednost is both the starting value and, for HiText callers, the
    ''' returned one; _bNovaSifra is set True when a new code was entered.
    ''' </summary>
    Sub _Sifget(ByVal _sKateri As String, _
                ByVal _sImeSifreKey As String, _
                ByRef sender As Object, _
                Optional ByRef _sVrednost As String = "", _
                Optional ByVal _bCopyNov As Boolean = False, _
                Optional ByVal _bUporTab As Boolean = False, _
                Optional ByVal _sType As String = "", _
                Optional ByVal _bNeDovoliShraniinBrisi As Boolean = False, _
                Optional ByRef _bNovaSifra As Boolean = False, _
                Optional ByRef _bShowDialog As Boolean = False)


        Dim _bShraniF4Brisi As Boolean

        ' Created before the Try so the disposal branches at the end can reach it.
        Dim frm As SifrantF4 = New SifrantF4
        Try

            ' The BLAGO comparison is the only category test here that ignores case.
            If _sKateri.ToString.ToUpper = "BLAGO" Then
                _bShraniF4Brisi = False
                Using _DbF4 = New HDABase("P", 120)
                    ' Reads the per-user NEPOPRBLAG setting; the user name has single quotes
                    ' doubled so it stays inside the SQL literal.
                    _DbF4._sSQL = "select vrednost from nastavitve where uporabnik='" & Replace(_gsUporabnik, "'", "''") & "' and spremenljivka='NEPOPRBLAG'"
                    _DbF4._FillDataReader()
                    If _DbF4._objDataReader.HasRows Then
                        _DbF4._objDataReader.Read()
                        ' A stored value of "1" or "-1" both count as enabled; anything else, or
                        ' no row at all, leaves the flag False.
                        If _DbF4._objDataReader.Item(0).ToString = "1" Or _DbF4._objDataReader.Item(0).ToString = "-1" Then
                            _bShraniF4Brisi = True
                        Else
                            _bShraniF4Brisi = False
                        End If
                    End If
                End Using
                ' This can only raise the caller's restriction, never lift one the caller already
                ' asked for.
                If _bShraniF4Brisi Then
                    _bNeDovoliShraniinBrisi = True
                End If
                ' BLAGO always uses the tabbed layout, whatever the setting.
                _bUporTab = True
            ElseIf _sKateri.ToString = "STRANKE" Then
                Using _DbF4 = New HDABase("D", 120)
                    _DbF4._sSQL = "select * from stranke where tip='F4_TabControl'"
                    _DbF4._FillDataReader()
                    ' Any row in stranke with tip F4_TabControl turns tabs on; its contents are
                    ' not read.
                    If _DbF4._objDataReader.HasRows Then
                        _bUporTab = True
                    End If
                End Using
            End If

            frm.Top = 0
            frm.Left = 0
            ' Starts False so the result checks below see no selection unless the form sets it.
            frm._bVrni = False
            frm._bNeDovoliShraniinBrisi = _bNeDovoliShraniinBrisi
            frm._bUporTab = _bUporTab
            frm._sTabeladic = _sKateri
            frm._sVrniKey = _sImeSifreKey

            If sender.name.ToString = "HiText" Then
                Dim _HiText As HiText = sender
                ' For the KODA key the value is passed through as typed; for other keys it goes
                ' through _JeCifraSifra together with the control's maximum length
                ' _NajvecjaDolzina.
                If _sImeSifreKey = "KODA" Then
                    frm._sVrednost = _sVrednost
                Else
                    frm._sVrednost = _JeCifraSifra(_sVrednost, _HiText._NajvecjaDolzina)
                End If
                _HiText = Nothing
            Else
                frm._sVrednost = _sVrednost
            End If
            frm._sTypeKey = _sType
            frm._Azuriraj()

            ' For contacts opened with no starting value, the customer (and, when the LIPAR global
            ' flag is set, email, phone and fax) is prefilled from whichever caller is present:
            ' another SifrantF4, the current row of a SifrantF3All grid, or a parent Dokumenti
            ' form.
            If _sKateri = "STRAN_KONTAKT" Then
                If _sVrednost = "" And sender.name.ToString = "SifrantF4" Then
                    _VAR("STRANKA", frm, _VAR("SIFRA", sender, Nothing))

                    If _VARGLOB("LIPAR", "L", Nothing, False) Then
                        _VAR("email", frm, _VAR("email", sender, Nothing))
                        _VAR("telefonsl", frm, _VAR("telefon", sender, Nothing))
                        _VAR("faX", frm, _VAR("fax", sender, Nothing))
                    End If
                ElseIf _sVrednost = "" And sender.name.ToString = "SifrantF3All" Then
                    ' Without a current row nothing is prefilled, which avoids dereferencing a
                    ' missing row.
                    If CType(sender, SifrantF3All)._objDGV1.CurrentRow IsNot Nothing Then
                        _VAR("STRANKA", frm, CType(sender, SifrantF3All)._objDGV1.CurrentRow.Cells("stranka").Value.ToString)
                        If _VARGLOB("LIPAR", "L", Nothing, False) Then
                            _VAR("email", frm, CType(sender, SifrantF3All)._objDGV1.CurrentRow.Cells("email").Value.ToString)
                            _VAR("telefonsl", frm, CType(sender, SifrantF3All)._objDGV1.CurrentRow.Cells("TELEFONSL").Value.ToString)
                            _VAR("faX", frm, CType(sender, SifrantF3All)._objDGV1.CurrentRow.Cells("FAX").Value.ToString)
                        End If
                    End If
                ElseIf _sVrednost = "" And sender.name.ToString <> "SifrantF4" Then
                    If sender.ParentForm IsNot Nothing Then
                        If sender.ParentForm.name.ToString = "Dokumenti" Then
                            _VAR("STRANKA", frm, _VAR("stranka", sender.ParentForm, Nothing))

                            If _VARGLOB("LIPAR", "L", Nothing, False) Then
                                _VAR("email", frm, _VAR("email", sender.ParentForm, Nothing))
                                _VAR("telefonsl", frm, _VAR("telefon", sender.ParentForm, Nothing))
                                _VAR("faX", frm, _VAR("fax", sender.ParentForm, Nothing))
                            End If
                        End If
                    End If

                End If
            ElseIf (_sKateri.Contains("BLAGO_") And _sKateri.Contains("_GP")) And sender.GetType().Name.ToUpper = "SPLOSNAGRID" Then
                If CType(sender, SplosnaGrid)._sTabelaDic <> "KHRANE" Then
                    ' Cells are read by position: 11 for GRUPA, 13 for PODGRUPA and 8 for STATUS;
                    ' tables named KHRANE are skipped.
                    _VAR("GRUPA", frm, CType(sender, SplosnaGrid)._objDataGridView.CurrentRow.Cells(11).Value.ToString)
                    _VAR("PODGRUPA", frm, CType(sender, SplosnaGrid)._objDataGridView.CurrentRow.Cells(13).Value.ToString)
                    _VAR("STATUS", frm, CType(sender, SplosnaGrid)._objDataGridView.CurrentRow.Cells(8).Value.ToString)
                End If
            End If
            If _sKateri.ToUpper = "STRANKA_SUPERRABATI" Then
                If _sVrednost = "" And sender.name.ToString = "SifrantF4" Then
                    _VAR("STRANKA", frm, _VAR("SIFRA", sender, Nothing))
                End If
            End If
            If _sKateri = "PROJEKT" Then
                'narocnika imam na slo jemanje comboboxov in ne v sifrantu strank.....
                If sender.ParentForm IsNot Nothing Then
                    ' Prefills NAROCNIK from the STRANKA value of the parent Dokumenti form when
                    ' no starting value was given.
                    If _sVrednost = "" And sender.ParentForm.NAME = "Dokumenti" Then
                        _VAR("NAROCNIK", frm, _VAR("STRANKA", sender.ParentForm, Nothing))
                    End If
                End If
            End If
            If _sKateri = "POT" Then
                ' Asks for a traveller code first; a cancelled (Nothing) or empty answer skips all
                ' POT prefilling.
                Dim dOBRENOTA = _MojInputBox("Vpiši šifro potnika", "Šifra potnika", "", "", False, "OBRENOTA", "SIFRA", "", "", "")
                If dOBRENOTA IsNot Nothing Then
                    If dOBRENOTA <> "" Then
                        _VAR("obrenota", frm, dOBRENOTA)
                        _VrniHitext("obrenota", frm, "HiText")._Init = dOBRENOTA
                        Dim zap As String = "1"
                        Using _Db = New HDABase("P", 120)
                            ' Finds the highest zap already used for this code so the new record
                            ' continues the sequence.
                            _Db._sSQL = "select max(zap) from pot where obrenota='" & Replace(dOBRENOTA, "'", "''") & "'"
                            _Db._FillDataReader()
                            If _Db._objDataReader.HasRows Then
                                _Db._objDataReader.Read()
                                If _Db._objDataReader.Item(0).ToString <> "" Then
                                    ' Example: if max(zap) is 4, zap becomes "5"; with no rows or
                                    ' a NULL maximum the default "1" is kept.
                                    zap = _Db._objDataReader.Item(0) + 1
                                End If
                            End If
                        End Using
                        _VAR("zap", frm, zap)
                        ' The same code is also handed to the SIFRA HiText as its _sRTZamenjava1.
                        _VrniHitext("SIFRA", frm, "HiText")._sRTZamenjava1 = dOBRENOTA
                    End If
                End If
            End If

            'če kličeš iz stranke_obiski _Sifget lahko namjesto AddNewxy kirgl nvališ to
            If sender.name.ToString = "StrankeObiski" And _sVrednost = "" Then
                frm._sVrednost = _sVrednost
                _VAR("naziv1", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("naziv1").ToString)
                _VAR("naziv2", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("naziv2").ToString)
                _VAR("naziv3", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("naziv3").ToString)
                _VAR("naslov", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("naslov").ToString)
                _VAR("posta", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("posta").ToString)
                _VAR("kraj", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("kraj").ToString)
                _VAR("telefon", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("telefon").ToString)
                _VAR("fax", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("fax").ToString)
                _VAR("email", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("email").ToString)
                _VAR("www", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("www").ToString)
                _VAR("kontaktna", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("kontaktna").ToString)
                _VAR("davccnast", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("davcnast").ToString)
                _VAR("zavezanec", frm, sender._objSeznamDGV.CurrentRow.DataBoundItem("zavezanec").ToString)
            End If
            frm.Tag = ""

            ' HiText, SifrantF3Parcialno and DokumentVrstica callers always get a modal dialog
            ' with _bVrniVred True; the other branches depend on name plus category.
            If sender.name.ToString = "HiText" Or sender.name.ToString = "SifrantF3Parcialno" Or sender.name.ToString = "DokumentVrstica" Then
                frm._bVrniVred = True
                frm.ShowDialog()
            ElseIf sender.name.ToString = "_objDataGridView" And _sKateri = "BLAGO" And _bShowDialog Then
                frm._bVrniVred = True
                frm.ShowDialog()
            ElseIf sender.name.ToString = "KHrane" Then
                frm._bVrniVred = False
                frm.ShowDialog()
            ElseIf sender.name.ToString.ToUpper = "SPLOSNAGRID" Then
                frm._bVrniVred = True
                frm.ShowDialog()
            ElseIf sender.name.ToString.ToUpper = "_OBJDANUREDGV" And _sKateri = "NAROCANJE" Then
                frm._bVrniVred = False
                If _sVrednost = "" Then
                    ' For NAROCANJE the date comes from the grid row, and the time is either now
                    ' in short format (when the BLT global flag is set) or the header text of the
                    ' clicked column.
                    _VAR("DATUM", frm, sender.currentRow.DataBoundItem("datum"))
                    If _VARGLOB("BLT", "L", Nothing, False) Then
                        _VAR("ura", frm, FormatDateTime(Now, DateFormat.ShortTime))
                    Else
                        _VAR("ura", frm, sender.columns.item(sender.currentCell.ColumnIndex).HeaderText)
                    End If
                End If
                frm.ShowDialog()
            ElseIf _sKateri = "STRAN_KONTAKT" And (sender.name.ToString = "SifrantF4" Or sender.name.ToString = "SifrantF3All") Then
                frm._bVrniVred = False
                frm.ShowDialog()
            ElseIf _sKateri = "STRANKA_SUPERRABATI" And sender.name.ToString = "SifrantF4" Then
                frm._bVrniVred = False
                frm.ShowDialog()
            ElseIf _sKateri = "BLAGO_HRANASUROVINEKUHINJE_GP" And (sender.name.ToString.ToUpper = "KHRANEGP") Then
                frm._bVrniVred = False
                frm.ShowDialog()
            ElseIf _sKateri.ToUpper = "PREJETE_FAKTURE" And sender.name.ToString = "Dokumenti" Then
                frm._bVrniVred = True
                frm.ShowDialog()
            Else
                frm._bVrniVred = False
                ' Show returns immediately, so the checks below run while this form is still open
                ' and usually still have _bVrni False.
                frm.Show()
            End If

            ' Only HiText callers get the selected value back through ByRef _sVrednost.
            If frm._bVrni And sender.name.ToString = "HiText" Then
                _sVrednost = frm._sVrednost
                Using _DbF4 = New HDABase("P", 120)
                    ' Re-reads the selected row from the table the form reports in _sSifrant,
                    ' matching the key column against the chosen value.
                    _DbF4._sSQL = "select * from " & frm._sSifrant & "  where " & _sImeSifreKey & "='" & Replace(frm._sVrednost, "'", "''") & "'"
                    _DbF4._FillDataReader()

                    'kaj prebrat iz sifranta
                    If _DbF4._objDataReader.HasRows Then
                        _DbF4._objDataReader.Read()
                        ' An XNAPOLNI description lists HiText indexes after the first element;
                        ' each found control is filled from the row column named by its own
                        ' _VrniOpis, e.g. "XNAPOLNI;3;5" fills controls 3 and 5.
                        If InStr(sender._VrniOpis.ToUpper, "XNAPOLNI") Then
                            Dim _Opis As Array = sender._VrniOpis.Split(";")
                            Dim _VnosHT As HiText
                            Dim _izFormeHT As Integer
                            For _I = 1 To _Opis.Length - 1
                                _izFormeHT = _Opis(_I).ToString
                                _VnosHT = _Vrni_IndexHItext(_izFormeHT, sender.ParentForm)
                                If _VnosHT IsNot Nothing Then _VnosHT._Vsebina = _DbF4._objDataReader.Item(_VnosHT._VrniOpis).ToString
                            Next
                            sender._OpisSifre = ""
                        ElseIf InStr(sender._VrniOpis.ToUpper, ";") Then
                            ' A plain semicolon list joins the named columns, one per line;
                            ' "naziv1;kraj" gives two lines.
                            Dim _Opis As Array = sender._VrniOpis.Split(";")
                            Dim _OpisStr As String = ""
                            For _I = 0 To _Opis.Length - 1
                                If _OpisStr <> "" Then _OpisStr = _OpisStr & vbNewLine
                                _OpisStr = _OpisStr & _DbF4._objDataReader.Item(_Opis(_I)).ToString
                            Next
                            sender._OpisSifre = _OpisStr
                        Else
                            ' A single column name fills the description directly; an empty one
                            ' leaves it untouched.
                            If sender._VrniOpis.ToString <> "" Then sender._OpisSifre = _DbF4._objDataReader.Item(sender._VrniOpis.ToString).ToString
                        End If
                        ' Records the accepted value as the control's previous value.
                        sender._StaraVred = frm._sVrednost
                    End If
                End Using

            End If
            If _VrniHitext(_sImeSifreKey, frm, "HiText") IsNot Nothing Then
                ' The key HiText on the form reports a new code by showing "NOV" as its
                ' description, but this only counts when the form also returned a selection.
                If _VrniHitext(_sImeSifreKey, frm, "HiText")._OpisSifre = "NOV" And frm._bVrni Then
                    _bNovaSifra = True
                End If
            End If
            If sender.name.ToString = "HiText" Then
                ' If nothing was chosen, _sVrednost still holds the caller's original value, so
                ' the field is reset to it.
                sender._Vsebina = _sVrednost
                frm.Dispose()
                frm = Nothing
            ElseIf sender.name.ToString.ToUpper = "KHRANEGP" Then
                ' A KHRANEGP caller's form is disposed only for this category; for other
                ' categories it falls through without disposal.
                If _sKateri = "BLAGO_HRANASUROVINEKUHINJE_GP" Then
                    frm.Dispose()
                    frm = Nothing
                End If

            ElseIf sender.name.ToString.ToUpper = "SPLOSNAGRID" Then
                If frm._bVrni Then
                    ' A grid caller receives the chosen value only when the form reports a
                    ' selection, and the form is disposed either way.
                    sender._sVsebinaVrniF4 = frm._sVrednost
                End If
                frm.Dispose()
                frm = Nothing
            ElseIf Not frm.Visible Then
                ' A dialog closed after ShowDialog() is hidden; a form shown with Show() stays open.
                frm.Dispose()
                frm = Nothing
            End If

        Catch ex As Exception
            ' Any failure, including a sender without the expected members, is logged and not
            ' rethrown.
            _HisLog(ex.ToString, False)
        End Try
    End Sub


End Module
