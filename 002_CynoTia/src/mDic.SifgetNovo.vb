' Opens pickers and editors for code tables and moves values between database rows and form
' controls. _SifgetNovo shows a SifrantF4 picker, re-reads the chosen row and writes the code,
' descriptions or other HiText fields back to the sender's form. _SifgetNoviF4 loads one row into
' a KnjSplosna form and, after the dialog, rebuilds the row from the form's HiText controls column
' by column. It then replaces the row with a delete-then-insert batch in one transaction, or
' deletes it. _VAR and the checkbox and radio helpers find controls by name, and then by data
' field, Tag or TabIndex, to read or set them; caught exceptions are logged through _HisLog or
' shown in a message box, never rethrown.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Partial Module mDic

    ''' <summary>
    ''' Shows the picker for table _sKateri, preselecting _sVrednost; only when sender is a HiText
    ''' and the user confirms a choice are _sVrednost, the sender's content, description and
    ''' _StaraVred updated from the chosen row.
    ''' </summary>
    Public Sub _SifgetNovo(ByVal _sKateri As String, ByVal _sImeSifreKey As String, ByRef sender As Object, Optional ByRef _sVrednost As String = "", Optional _bCopyNov As Boolean = False, Optional ByVal _bUporTab As Boolean = False, Optional ByVal _sType As String = "")
        Dim Blago As Boolean
        Dim SifrantF4 As New SifrantF4
        Dim _asIzbira As Array
        Dim _ssIzbira As String
        Dim _nStevec As Integer
        Dim _nvrstica As Integer

        Dim _objBox As HiText

        Try
            ' BLAGO is refused outright when the global NEPOPRBLAG flag is set, before any dialog
            ' opens; otherwise tab mode is forced on. For STRANKE, tab mode is switched on if at
            ' least one stranke row has tip 'F4_TabControl'; only the existence of such a row
            ' matters.
            If _sKateri.ToString = "BLAGO" Then
                Blago = _VARGLOB("NEPOPRBLAG", "L", Nothing, False) 'če je želeno, lahko nastaviš da se blago ne more poravljati
                If Blago Then
                    _MojMsg("Nimaš pravice poravaljati šifranta blaga!", "Opozorilo!", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
                    Exit Sub
                Else
                    _bUporTab = True
                End If
            ElseIf _sKateri.ToString = "STRANKE" Then
                Using hda As New HDABase("D", 120)
                    hda._sSQL = "select * from stranke where tip='F4_TabControl'"
                    hda._FillDataReader()
                    If hda._objDataReader.HasRows Then
                        _bUporTab = True
                    End If
                End Using
            End If

            SifrantF4.Top = 0
            SifrantF4.Left = 0
            ' _bVrni starts False so that closing the dialog without a choice leaves it False and
            ' skips the write-back below.
            SifrantF4._bVrni = False
            SifrantF4._bUporTab = _bUporTab
            ' The <<_gsLetoGK>> placeholder is stripped from the table name given to the dialog;
            ' the row lookup after the dialog uses the dialog's own _sSifrant rather than
            ' _sKateri.
            SifrantF4._sTabeladic = Replace(_sKateri, "<<_gsLetoGK>>", "")
            SifrantF4._sVrniKey = _sImeSifreKey
            ' sender is late-bound, so name, _VrniOpis, _OpisSifre and the other members are
            ' resolved at run time; a HiText's value passes through _JeCifraSifra with the box's
            ' maximum length before it reaches the dialog.
            If sender.name.ToString() = "HiText" Then
                _objBox = sender
                SifrantF4._sVrednost = _JeCifraSifra(_sVrednost, _objBox._NajvecjaDolzina)
                _objBox = Nothing
            Else
                SifrantF4._sVrednost = _sVrednost
            End If

            SifrantF4._sTypeKey = _sType
            ' _Azuriraj runs only after the table, key, value and type have been set on the form.
            SifrantF4._Azuriraj()
            SifrantF4.Tag = ""

            SifrantF4._bVrniVred = True
            SifrantF4.ShowDialog()

            If SifrantF4._bVrni And sender.name.ToString() = "HiText" Then
                _sVrednost = SifrantF4._sVrednost
                Using hda As New HDABase("P", 120)
                    ' Re-reads the chosen row by its key, doubling single quotes in the value, so
                    ' the description columns can be taken from it.
                    hda._sSQL = "select * from " & SifrantF4._sSifrant & "  where " & _sImeSifreKey & "='" & Replace(SifrantF4._sVrednost, "'", "''") & "'"
                    hda._FillDataReader()
                    If hda._objDataReader.HasRows Then
                        hda._objDataReader.Read()
                        ' _VrniOpis selects one of three fill modes. With XNAPOLNI, e.g.
                        ' "XNAPOLNI;3;5", the entries after the keyword are indices looked up by
                        ' _Vrni_IndexHItext on the parent form, and each box found gets the column
                        ' named by its own _VrniOpis.
                        If InStr(sender._VrniOpis.ToUpper, "XNAPOLNI") Then
                            _asIzbira = sender._VrniOpis.Split(";") ' razčlenimo indekse, ki jih želimo prikazati vsak indkes je od HiTexta/ComboBoxa
                            For _nvrstica = 1 To _asIzbira.Length - 1
                                ' The string entry is converted to Integer implicitly; a
                                ' non-numeric entry throws and ends in the outer Catch.
                                _nStevec = _asIzbira(_nvrstica).ToString
                                _objBox = _Vrni_IndexHItext(_nStevec, sender.ParentForm)
                                If Not _objBox Is Nothing Then
                                    _objBox._Vsebina = hda._objDataReader(_objBox._VrniOpis).ToString()
                                End If
                            Next _nvrstica

                            ' Because the fields were filled directly, the sender's own
                            ' description is left empty.
                            sender._OpisSifre = "" 'ker imaš polnitev avtomatsko potem praznim opis šifre
                        ElseIf InStr(sender._VrniOpis.ToUpper, ";") Then ' gre za več opisov ki so locinavi s podpičjem
                            _asIzbira = sender._VrniOpis.Split(";")
                            _ssIzbira = ""
                            For _nvrstica = 0 To _asIzbira.Length - 1
                                If _ssIzbira <> "" Then
                                    _ssIzbira = _ssIzbira & vbCrLf
                                End If
                                _ssIzbira = _ssIzbira & hda._objDataReader.Item(_asIzbira(_nvrstica)).ToString()
                            Next _nvrstica
                            sender._OpisSifre = _ssIzbira
                        Else 'zgolj 1 opis
                            ' A single column name fills the description; an empty _VrniOpis
                            ' leaves the description as it was.
                            If sender._VrniOpis.ToString <> "" Then
                                sender._OpisSifre = hda._objDataReader.Item(sender._VrniOpis.ToString()).ToString()
                            End If
                        End If
                        ' _StaraVred is recorded only when the chosen key was found in the table.
                        sender._StaraVred = SifrantF4._sVrednost 'vrednost ki je bila prej 
                    End If
                End Using
            End If
            ' _sVrednost is ByRef and changes only on a choice, so without one the field gets its
            ' original value back. The dialog is always disposed.
            If sender.name.ToString() = "HiText" Then
                sender._Vsebina = _sVrednost
                ' Setting the form to Nothing here keeps the Finally block from disposing it a
                ' second time; for other senders the Finally block does the disposing.
                SifrantF4.Dispose()
                SifrantF4 = Nothing
            End If
        Catch ex As Exception
            ' Errors are only logged, so the caller's _sVrednost may already hold the new value if
            ' the failure came after the choice was copied back.
            _HisLog(ex.ToString, False)
        Finally
            If SifrantF4 IsNot Nothing Then SifrantF4.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Edits one row of table _sKateri, the row whose _sImeSifreKey column equals _sVrednost, in a
    ''' KnjSplosna form; the form's Tag after the dialog decides between save, delete or nothing.
    ''' </summary>
    Public Sub _SifgetNoviF4(ByVal _sKateri As String, ByVal _sImeSifreKey As String, ByRef sender As Object, Optional ByRef _sVrednost As String = "", Optional _bCopyNov As Boolean = False, Optional ByVal _bUporTab As Boolean = False, Optional ByVal _sType As String = "")
        Dim KnjSplosna = New KnjSplosna
        Dim Dt = New DataTable
        Dim _controls As Control()
        Dim _control As Control
        Dim _objTextBox As HiText
        Dim ss1 As String
        Dim ss2 As String = ""
        Dim sp1 As String = ""
        Dim ssp1 As String = ""
        Dim dtstolpci As New DataTable
        Dim kot_decimal As Boolean = False
        Dim ss3 As String = ""
        ' The table name must be set before _Azuriraj, and _Azuriraj must run before the form's
        ' controls are searched.
        KnjSplosna._sTabelaDic = _sKateri
        KnjSplosna._Azuriraj()
        Using hda As New HDABase("P", 120)
            Try
                hda._sSQL = "select * from " & _sKateri & " where " & _sImeSifreKey & "='" & Replace(_sVrednost, "'", "''") & "'"
                hda._FillDataTable(Dt)
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using
        ' With no matching row the form opens without values from the database.
        If Dt.Rows.Count > 0 Then
            ' Controls.Find matches the name case-insensitively across all nested containers; each
            ' match is treated as a HiText, and its _sDataField must be a column of the row,
            ' otherwise Item throws here outside any Try.
            _controls = KnjSplosna.Controls.Find("Hitext", True)
            'popolnimo controls 
            For Each _control In _controls
                _objTextBox = _control
                _objTextBox._Vsebina = Dt.Rows(0).Item(_objTextBox._sDataField).ToString()
                ' The description is looked up only for boxes that have a code table, a return
                ' field, a value and a description column other than xkey or an XNAPOLNI list.
                If _objTextBox._VrniOpis <> "xkey" And _objTextBox._VrniOpis <> "" And _
                                        InStr(UCase(_objTextBox._VrniOpis), "XNAPOLNI") = 0 And _
                                        _objTextBox._Sifrant <> "" And _objTextBox._VrniPolje <> "" And _
                                        _objTextBox._Vsebina <> "" Then
                    _objTextBox._NapolniOpis()
                End If
            Next

        End If
        KnjSplosna.Tag = ""
        KnjSplosna.ShowDialog()

        ' NAPREJ or SHRANI, in any case, saves the row; BRIŠI below is compared case-sensitively
        ' and deletes it; any other Tag changes nothing in the database.
        If KnjSplosna.Tag.ToString.ToUpper = "NAPREJ" Or KnjSplosna.Tag.ToString.ToUpper = "SHRANI" Then
            Using hda As New HDABase("P", 120)
                Try
                    dtstolpci.Clear()
                    ' For a synonym, the column list is read from the database named by the first
                    ' part of base_object_name, e.g. "Db.dbo.Tab" gives "Db"; TABLE_NAME is still
                    ' filtered by the synonym's own name, so the base table must share that name.
                    If hda._JeSinonim(_sKateri, "P") Then
                        hda._sSQL = "Select base_object_name FROM SYS.SYNONYMS WHERE name='" & Replace(_sKateri, "'", "''") & "'"
                        hda._FillDataReader()
                        hda._objDataReader.Read()
                        Dim sbaza As String = Split(hda._objDataReader("base_object_name"), ".")(0)
                        hda._objDataReader.Close()
                        hda._sSQL = "SELECT COLUMN_NAME,DATA_TYPE FROM " & sbaza & ".INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='" & Replace(_sKateri, "'", "''") & "'"
                    Else
                        hda._sSQL = "SELECT COLUMN_NAME,DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='" & Replace(_sKateri, "'", "''") & "'"
                    End If
                    hda._FillDataTable(dtstolpci)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
            ' Builds the column list ss2 and the value list sp1 in metadata order; every branch
            ' adds a comma to both before appending, so the two lists stay aligned one to one.
            For Each _vrstica As DataRow In dtstolpci.Rows
                _objTextBox = _VrniHitext(CStr(_vrstica("column_name")), KnjSplosna, "HiText")
                ' DECIMAL, SMALLINT, INT, NUMERIC, MONEY and FLOAT columns are written as numbers, with 0 for an empty or
                ' missing field. All other types without their own branch go to the quoted-string
                ' branch.
                If _vrstica("DATA_TYPE").ToString.ToUpper = "DECIMAL" Or _vrstica("DATA_TYPE").ToString.ToUpper = "SMALLINT" Or _
                        _vrstica("DATA_TYPE").ToString.ToUpper = "INT" Or _vrstica("DATA_TYPE").ToString.ToUpper = "NUMERIC" Or _
                        _vrstica("DATA_TYPE").ToString.ToUpper = "MONEY" Or _vrstica("DATA_TYPE").ToString.ToUpper = "FLOAT" Then
                    If ss2 <> "" Then ss2 = ss2 & ","
                    If sp1 <> "" Then sp1 = sp1 & ","
                    ss2 += _vrstica("column_name")
                    If IsNothing(_objTextBox) Then
                        sp1 = sp1 & "0"
                    ElseIf JeNul(_objTextBox._Vsebina, "") = "" Then
                        sp1 = sp1 & "0"
                    Else
                        ' Reads the number in the form's format, dropping dots as thousands
                        ' separators and turning the comma into a decimal point, e.g. "1.234,56"
                        ' becomes 1234.56; text that still won't parse is written as a quoted
                        ' string.
                        Dim sStevilo As String = _objTextBox._Vsebina.Replace(".", "").Replace(",", ".")
                        Dim nStevilo As Decimal
                        If Decimal.TryParse(sStevilo, NumberStyles.Number, CultureInfo.InvariantCulture, nStevilo) Then
                            sp1 += nStevilo.ToString(CultureInfo.InvariantCulture)
                        Else
                            sp1 += "'" & Replace(sStevilo, "'", "''") & "'"
                        End If
                    End If
                ElseIf _vrstica("DATA_TYPE").ToString.ToUpper = "BIT" Then
                    If ss2 <> "" Then ss2 = ss2 & ","
                    If sp1 <> "" Then sp1 = sp1 & ","
                    ss2 += _vrstica("column_name")
                    If IsNothing(_objTextBox) Then
                        sp1 = sp1 & "0"
                    ElseIf JeNul(_objTextBox._Vsebina, "") = "" Then
                        sp1 = sp1 & "0"
                    Else
                        If _objTextBox._Vsebina.ToUpper = "FALSE" Then
                            sp1 = sp1 & "0"
                        Else
                            sp1 += "1"
                        End If
                    End If
                ElseIf _vrstica("DATA_TYPE").ToUpper = "DATETIME" Then
                    If ss2 <> "" Then ss2 = ss2 & ","
                    If sp1 <> "" Then sp1 = sp1 & ","
                    ss2 += _vrstica("column_name")
                    If IsNothing(_objTextBox) Then
                        sp1 = sp1 & "NULL"
                    ElseIf JeNul(_objTextBox._Vsebina.ToUpper, "") = "" Then
                        sp1 = sp1 & "NULL"
                    Else
                        sp1 += _PretvoriV_SQLDatum(Convert.ToDateTime(_objTextBox._Vsebina), False)
                    End If

                Else
                    If ss2 <> "" Then ss2 = ss2 & ","
                    If sp1 <> "" Then sp1 = sp1 & ","
                    ss2 += _vrstica("column_name")
                    ' A column with no matching box is written as an empty string.
                    If IsNothing(_objTextBox) Then
                        sp1 = sp1 & "''"
                    Else
                        sp1 += "'" & Replace(_objTextBox._Vsebina, "'", "''") & "'"
                    End If

                End If
            Next
            Using hda As New HDABase("P", 120)
                Try
                    ' One batch under XACT_ABORT deletes the row with the original key, deletes
                    ' any row already holding the key now shown on the form, and inserts the
                    ' rebuilt row; an error in any statement rolls back the whole transaction, so
                    ' a changed key replaces rather than duplicates.
                    hda._sSQL = "SET XACT_ABORT ON;BEGIN TRAN;delete from " & _sKateri & " where " & _sImeSifreKey & "='" & Replace(_sVrednost, "'", "''") & "';delete from " & _sKateri _
                        & " where " & _sImeSifreKey & "='" & Replace(_VrniHitext(_sImeSifreKey, KnjSplosna, "HiText")._Vsebina, "'", "''") & "';insert into " & _sKateri _
                        & "(" & ss2 & ") values(" & sp1 & ");COMMIT TRAN;"
                    hda._ExecuteStoredProcedure()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
        End If
        If KnjSplosna.Tag = "BRIŠI" Then
            Using hda As New HDABase("P", 120)
                Try
                    ' Deletion uses only the key the form was opened with, not the key currently
                    ' shown on the form.
                    hda._sSQL = "delete from " & _sKateri & " where " & _sImeSifreKey & "='" & Replace(_sVrednost, "'", "''") & "';"
                    hda._ExecuteStoredProcedure()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End Using
        End If
        KnjSplosna.Close()
        KnjSplosna = Nothing

    End Sub

    'vrne/napolni vsebino šifranta
    'pomembno da so atributi pravio nastavljeni jih preveri in se ustavi
    Public Function _VAR(ByVal _sSpremljivka As String, ByRef _objForma As Object, Optional ByVal _sVnos As String = vbNullString) As String
        'če je podan _sVnos, ga vnese v kontrol, sicer vrednost kontrola vrne.
        'funkcija preveri komponente na _objForma in če najde HiText ki vsebuje _sSpremljivka .HiText lahko vsebuje zapis v odvisnosti od tega ali zapis vsebuje ";"

        Dim _sPodatek As String = Nothing
        ' Returns the control's value on a read, an empty string after a write, and Nothing when
        ' nothing matched a read; HiText, P_Combo and RichTextBox are searched in that order
        ' without stopping, so a later match overrides _sPodatek.
        Dim i As Integer
        Dim _objHiText As HiText
        Dim _controls As Control()
        Dim _FindIme As String

        Try
            'najprej prepišemo
            _controls = _objForma.Controls.Find("HiText", True)

            If _controls.GetLength(0) > 0 Then
                For i = 0 To _controls.Length - 1
                    _objHiText = _controls(i)
                    ' Only the part of _sDataField before the first ";" is compared, ignoring
                    ' case, e.g. "NAZIV;X" matches "naziv".
                    _FindIme = Split(_objHiText._sDataField, ";")(0) 'v prejšni v sdatafield ni bilo ;
                    If UCase(_FindIme) = UCase(_sSpremljivka) Then
                        ' The default vbNullString is Nothing, which marks a read; an empty _sVnos
                        ' is a write that also clears the description label.
                        If Not _sVnos Is Nothing Then
                            _objHiText._Vsebina = _sVnos
                            If Not _sVnos = "" Then
                                ' The description label is refreshed only for left-aligned boxes
                                ' with a code table and a description column, a table name not
                                ' starting with "_", a column other than XKEY, and a label of
                                ' non-zero width; when no row matches, the label keeps its old
                                ' text.
                                If _objHiText._Poravnava = HiText.Poravnave.Left And _
                                        _objHiText._Sifrant <> "" And _
                                        _objHiText._VrniOpis <> "" And _
                                        Not _objHiText._Sifrant.StartsWith("_") And _
                                        _objHiText._VrniOpis.ToUpper <> "XKEY" And _
                                        _objHiText._ulblOpisSifre.Width <> 0 Then
                                    Dim sNazivPole As String = ""
                                    Using hda As New HDABase("P", 120)
                                        hda._sSQL = "SELECT " & _objHiText._VrniOpis & " FROM " & _objHiText._Sifrant & " WHERE " & _objHiText._VrniPolje & "='" & Replace(_sVnos, "'", "''") & "'"
                                        hda._FillDataReader()
                                        If hda._objDataReader.HasRows Then
                                            hda._objDataReader.Read()
                                            sNazivPole = hda._objDataReader.Item(0).ToString()
                                        Else
                                            sNazivPole = Nothing
                                        End If
                                    End Using
                                    If Not sNazivPole Is Nothing Then
                                        _objHiText._ulblOpisSifre.Text = sNazivPole
                                    End If
                                End If
                            Else
                                _objHiText._ulblOpisSifre.Text = ""
                            End If
                            _sPodatek = ""
                        Else
                            _sPodatek = _objHiText._Vsebina
                        End If
                        Exit For
                    End If
                Next i
            End If

            'če ne najdemo spremljivke verjetnost je ComboBox
            _controls = _objForma.Controls.Find("P_Combo", True)
            'najprej se sprehodimo po frame P_Combo če zgornje ni uspelo prepisat
            For Each _objComboBox As ComboBox In _controls
                ' Each P_Combo must have a Tag such as "X:NAZIV", whose part after the first colon
                ' is the field name; a Tag without a colon throws, is logged, and ends the lookup.
                If _objComboBox.Tag.ToString.Split(":")(1).ToUpper = _sSpremljivka.ToUpper Then
                    If _sVnos Is Nothing Then
                        _sPodatek = _objComboBox.Text
                        Exit For
                    Else
                        ' FindString returns the first item whose text starts with the value,
                        ' ignoring case, or -1, which clears the selection.
                        _objComboBox.SelectedIndex = _objComboBox.FindString(_sVnos)
                        _sPodatek = ""
                        Exit For
                    End If
                End If
            Next

            ' The first RichTextBox on the form is used; input starting with "{\rtf" is loaded as
            ' RTF and any other input as plain text.
            If (_sSpremljivka.ToUpper = "KONEC") Or (_sSpremljivka.ToUpper = "Y_NAZIV" And _VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False)) Then 'ta koda je nujna v kolikor polni priloge
                _controls = _objForma.Controls.Find("RichTextBox", True)
                If _controls.GetLength(0) > 0 Then
                    Dim o As RichTextBox
                    For i = 0 To _controls.Length - 1
                        o = _controls(i)
                        If _sVnos Is Nothing Then
                            _sPodatek = o.Rtf
                            Exit For
                        Else
                            If _sVnos.StartsWith("{\rtf") Then
                                o.Rtf = _sVnos
                            Else
                                o.Text = _sVnos
                            End If
                            _sPodatek = ""
                            Exit For
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The error is logged, and whatever _sPodatek held at that point is still returned.
            _HisLog(ex.Message & "/" & ex.ToString(), False)

        Finally
            _objHiText = Nothing
            _controls = Nothing
        End Try

        _VAR = _sPodatek

    End Function

    'nastavi vred za ChekBox izbran z indexom _nIndex
    'funkcija preveri komponente na _objForma in če najde CheckBox ki vsebuje _nIndex
    Public Sub _SetVred_ChekBox(ByVal _nIndex As Integer, ByVal _ImeCheckBox As String, ByVal _objForma As Form, ByVal _Vrednost As Boolean)

        Dim Najden_Stevec As Boolean = False

        Dim _objCheckBox As CheckBox
        Dim _controls As Control()

        Try
            ' Controls are found by name in all nested containers, then matched by TabIndex minus
            ' one, so TabIndex 3 is index 2; only the first match is set, and with no match
            ' nothing changes.
            _controls = _objForma.Controls.Find(_ImeCheckBox, True)

            If _controls.GetLength(0) > 0 Then
                Dim i As Integer
                For i = 0 To _controls.Length - 1
                    _objCheckBox = _controls(i)

                    If _objCheckBox.TabIndex - 1 = _nIndex Then
                        If _Vrednost = True Then
                            _objCheckBox.Checked = True
                        Else
                            _objCheckBox.Checked = False
                        End If
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
            _objCheckBox = Nothing
            _controls = Nothing
        End Try
    End Sub

    'vrne ChekBox izbran z indexom _nIndex
    'funkcija preveri komponente na _objForma in če najde CheckBox ki vsebuje _nIndex
    Public Function _VrniIndex_ChekBox(ByVal _nIndex As Integer, ByVal _ImeCheckBox As String, ByVal _objForma As Form) As CheckBox

        Dim Najden_Stevec As Boolean = False

        Dim _objCheckBox As CheckBox
        Dim _controls As Control()

        Try
            ' Returns the first checkbox whose TabIndex minus one equals _nIndex, or Nothing when
            ' none matches or a found control is not a CheckBox.
            _controls = _objForma.Controls.Find(_ImeCheckBox, True)

            If _controls.GetLength(0) > 0 Then
                Dim i As Integer
                For i = 0 To _controls.Length - 1
                    _objCheckBox = _controls(i)

                    If _objCheckBox.TabIndex - 1 = _nIndex Then
                        _VrniIndex_ChekBox = _objCheckBox
                        Exit For
                    End If

                Next i
            End If

        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
            _objCheckBox = Nothing
            _controls = Nothing
        End Try
    End Function

    'vrne vrednost ChekBox izbran z indexom _nIndex
    'funkcija preveri komponente na _objForma in če najde ChekBox ki vsebuje _nIndex
    Public Function _VrniVred_ChekBox(ByVal _nIndex As Integer, ByVal _ImeCheckBox As String, ByVal _objForma As Form) As Boolean

        Dim _objCheckBox As CheckBox
        Dim _controls As Control()

        Try
            _controls = _objForma.Controls.Find(_ImeCheckBox, True)

            If _controls.GetLength(0) > 0 Then
                Dim i As Integer
                For i = 0 To _controls.Length - 1
                    _objCheckBox = _controls(i)

                    If _objCheckBox.TabIndex - 1 = _nIndex Then
                        ' With no matching checkbox the function returns its default value of
                        ' False.
                        _VrniVred_ChekBox = _objCheckBox.Checked
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
            _objCheckBox = Nothing
            _controls = Nothing
        End Try

    End Function

    'nastavi vred za RadionButton izbran z indexom _nIndex
    'funkcija preveri komponente na _objForma in če najde RadionButon ki vsebuje _nIndex
    Public Sub _SetVred_RadionButton(ByVal _nIndex As Integer, ByVal _ImeRadionButton As String, ByVal _objForma As Form, ByVal _Vrednost As Boolean)

        Dim Najden_Stevec As Boolean = False

        Dim _objRadionButton As RadioButton
        Dim _controls As Control()

        Try
            _controls = _objForma.Controls.Find(_ImeRadionButton, True)

            If _controls.GetLength(0) > 0 Then
                Dim i As Integer
                For i = 0 To _controls.Length - 1
                    _objRadionButton = _controls(i)

                    ' Setting a radio button to Checked can uncheck the other auto-check radio
                    ' buttons in the same container.
                    If _objRadionButton.TabIndex - 1 = _nIndex Then
                        If Not CObj(_Vrednost) Is Nothing Then
                            If _Vrednost = True Then
                                _objRadionButton.Checked = True
                            Else
                                _objRadionButton.Checked = False
                            End If
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
            _objRadionButton = Nothing
            _controls = Nothing
        End Try
    End Sub

    'vrne vrednost RadioButton izbran z indexom _nIndex
    'funkcija preveri komponente na _objForma in če najde ChekBox ki vsebuje _nIndex
    Public Function _VrniVred_RadionButton(ByVal _nIndex As Integer, ByVal _ImeRadionButton As String, ByVal _objForma As Form) As Boolean

        ' Stays False when no radio button matches or the lookup fails.
        Dim _VrniVred_RadionButt As Boolean = False

        Dim _objRadionButton As RadioButton
        Dim _controls As Control()

        Try
            _controls = _objForma.Controls.Find(_ImeRadionButton, True)

            If _controls.GetLength(0) > 0 Then
                Dim i As Integer
                For i = 0 To _controls.Length - 1
                    _objRadionButton = _controls(i)

                    If _objRadionButton.TabIndex - 1 = _nIndex Then
                        _VrniVred_RadionButt = _objRadionButton.Checked
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString(), False)
        Finally
            _objRadionButton = Nothing
            _controls = Nothing
        End Try

        Return _VrniVred_RadionButt

    End Function

End Module
