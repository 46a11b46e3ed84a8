' Lets the user rename, copy or mark a journal (temeljnica) through a KnjSplosna dialog that keeps
' reopening until its Tag reads "Prekini". A journal is identified by year (Leto), period
' (Obdobje) and a name built from a label and a number. The dialog's Tag picks the action:
' "Označi" sets ZapKontov=1 on the journal's rows in Knj and then lists every marked journal of
' that year. "Naprej" moves rows to a new year, period and name in Knj or in KnjX, depending on a
' radio button, and "Kopiraj" copies Knj rows into KnjX under the new key with new dates. Each
' action reads its inputs from the dialog fields through _VAR, builds SQL by concatenation, and
' checks the target key first, so rows of two journals are merged only after the user agrees.
Imports HTOOLS.HConst

Partial Module Knjigovodstvo

    ''' <summary>
    ''' Each pass waits on the modal dialog, then tests its Tag against the three action strings in
    ''' turn, so a Tag that matches none of them just reopens the dialog.
    ''' </summary>
    Sub _ZamenjajTemelj()
        Dim dtCilj As New DataTable
        Dim dtZam As New DataTable
        Dim Leto, letoN, Obdobje, ObdobjeNova, Obdobje1, i, ObdobjeTemp, NastPodjetja, konc As Integer
        Dim imeNovat, imeStaraT, imeNovatSQL, imeStaraTSQL As String
        Dim dt As New DataTable
        Dim Zap As Double
        Dim KsnjAS As New KnjSplosna
        ' The dialog gets the "ZamenjajTemelj" key before _Azuriraj runs, and it is created once
        ' outside the loop, so the same form instance is shown on every pass.
        KsnjAS._sTabelaDic = "ZamenjajTemelj"
        KsnjAS._Azuriraj()
        Dim LetoOzn, ObdobjeOzn, TemeljOzn, zac As Object
        Dim txtPolje As HiText
        Do
            KsnjAS.ShowDialog()
            ' This is the loop's only exit; it leaves the procedure whatever earlier passes have
            ' already changed.
            If KsnjAS.Tag = "Prekini" Then Return
            If KsnjAS.Tag = "Označi" Then
                ' CInt throws on a year or period field that is not numeric, so those fields must
                ' hold numbers before "Označi" is pressed.
                LetoOzn = CInt(_VAR("LetoStaraT", KsnjAS, Nothing))
                ObdobjeOzn = CInt(_VAR("ObdobjeStaraTZ", KsnjAS, Nothing))
                ' The label and number are joined with an underscore, so label "PR" and number
                ' "12" give "PR_12"; a '#' then becomes a space, the same way the other actions
                ' build names.
                TemeljOzn = _VAR("OznakaStaraT", KsnjAS, Nothing) & "_" & _VAR("StevilkaStaraT", KsnjAS, Nothing)
                TemeljOzn = Replace(TemeljOzn, "#", " ")
                ' A blank first record number gives zac 0, which marks every row of the journal.
                ' Any other value marks only rows with Zap strictly below it, so 5 marks Zap 1 to
                ' 4, and typing 0 acts like blank.
                If Trim(_VAR("PrvaZapSt", KsnjAS, Nothing)) = "" Then
                    zac = 0
                Else
                    zac = CInt(_VAR("PrvaZapSt", KsnjAS, Nothing))
                End If
                ' Only an explicit Yes runs the update; No and Cancel both fall through, and the
                ' dialog reopens.
                If _MojMsg("Ali naj označim (ZapKontov) zapise na temeljnici " & TemeljOzn & " iz obdobja " & ObdobjeOzn & "/" & LetoOzn & "?", "", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.Yes Then
                    Using al As New HDABase("P", 120)
                        If zac = 0 Then
                            ' Leto and Obdobje are integers, so they go into the SQL unquoted;
                            ' only the name needs its apostrophes doubled.
                            al._sSQL = "UPDATE Knj SET ZapKontov=1 WHERE Leto=" & LetoOzn & " AND Obdobje=" & ObdobjeOzn & " AND Temeljnica='" & Replace(TemeljOzn, "'", "''") & "' "
                        Else
                            al._sSQL = "UPDATE Knj SET ZapKontov=1 WHERE Leto=" & LetoOzn & " AND Obdobje=" & ObdobjeOzn & " AND Temeljnica='" & Replace(TemeljOzn, "'", "''") & "' AND Zap<" & zac
                        End If
                        al._ExecuteStoredProcedure()
                    End Using
                    _MojMsg("Oznake ZAPKONTOV so dodane.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                    ' A second KnjSplosna instance shows the result. Its period list is hidden,
                    ' and its open-journal list shows each distinct Leto/Obdobje/Temeljnica with
                    ' ZapKontov=1 for the whole year, not only the journal just marked.
                    Dim KSA As New KnjSplosna
                    KSA.Text = "Označene temeljnice"
                    KSA._lvObdobja.Visible = False
                    With KSA._lvOdprteTemelj
                        Using als As New HDABase("P", 120)
                            als._sSQL = "SELECT Leto, Obdobje, Temeljnica FROM  Knj A " _
                                & " WHERE Leto=" & LetoOzn & " AND zapkontov=1 GROUP BY Leto, Obdobje, Temeljnica"
                            als._FillDataReader()
                            .Items.Clear()
                            ' Columns are created only when the list has none. The zero-width
                            ' first column holds each item's own blank text, and every reader
                            ' field is added as a subitem, so field i lands in column i+1 under
                            ' its header.
                            If .Columns.Count = 0 Then
                                .Columns.Add("", 0, HorizontalAlignment.Left)
                                For i = 0 To als._objDataReader.FieldCount - 1
                                    .Columns.Add(als._objDataReader.GetName(i), 100, HorizontalAlignment.Left)
                                Next
                            End If
                            ' Each reader row becomes one item, and every value is converted with
                            ' ToString, so a database null shows as an empty cell.
                            While als._objDataReader.Read
                                Dim LVI As New ListViewItem
                                For i = 0 To als._objDataReader.FieldCount - 1
                                    LVI.SubItems.Add(als._objDataReader.Item(i).ToString)
                                Next
                                .Items.Add(LVI)
                            End While
                            ' With rows present, the list is centred horizontally at y=100 and
                            ' stretched: a form 800 wide and a list 400 wide give x=200, with the
                            ' height set to the form height minus 100. With no rows, the list is
                            ' hidden and the form opens empty.
                            If .Items.Count > 0 Then
                                .Visible = True
                                .Location = New System.Drawing.Point(CInt((KSA.Width - .Width) / 2), 100)
                                .Items(0).Selected = True
                                .Height = KSA.Height - 100
                            Else
                                .Visible = False
                            End If
                        End Using

                    End With
                    KSA.ShowDialog()
                End If
            End If

            If KsnjAS.Tag = "Naprej" Then
                ' Answering No returns to the dialog through Continue Do before any field is read
                ' or any SQL runs.
                If _MojMsg("Želiš preimenovati temeljnico?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.No Then Continue Do

                Leto = CInt(_VAR("LetoStaraT", KsnjAS, Nothing))
                letoN = CInt(_VAR("LetoNovaT", KsnjAS, Nothing))
                Obdobje1 = CInt(_VAR("ObdobjeStaraTZ", KsnjAS, Nothing))
                ObdobjeNova = CInt(_VAR("ObdobjeNovaTZ", KsnjAS, Nothing))
                ' A '#' becomes a space before use, and the SQL copies double any apostrophe so
                ' the name fits inside a quoted literal.
                imeStaraT = _VAR("OznakaStaraT", KsnjAS, Nothing) & "_" & _VAR("StevilkaStaraT", KsnjAS, Nothing)
                imeNovat = _VAR("OznakaNovaT", KsnjAS, Nothing) & "_" & _VAR("StevilkaNovaT", KsnjAS, Nothing)
                imeStaraT = Replace(imeStaraT, "#", " ")
                imeNovat = Replace(imeNovat, "#", " ")
                imeStaraTSQL = Replace(imeStaraT, "'", "''")
                imeNovatSQL = Replace(imeNovat, "'", "''")
                ' Radio button 1 chooses the Knj branch; otherwise only KnjX is touched. Obdobje
                ' and Obdobje1 both hold the old period.
                If _VrniVred_RadionButton(1, "P_RadioButton1", KsnjAS) Then
                    Obdobje = Obdobje1
                    dtZam = New DataTable
                    Using adp As New HDABase("P", 120)
                        ' The move is refused if KnjX holds rows for either the old key or the new
                        ' key; the refusal message calls these open journals with the same names.
                        adp._sSQL = "SELECT * FROM Knjx WHERE (Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "') " _
                            & "Or (Leto=" & letoN & " AND Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "')"
                        adp._FillDataTable(dtZam)
                    End Using
                    If dtZam.Rows.Count = 0 Then

                        dtCilj = New DataTable
                        Using al2 As New HDABase("P", 120)
                            ' An empty result for the new key in Knj means a plain rename;
                            ' otherwise the user is asked whether to merge.
                            al2._sSQL = "SELECT * FROM Knj where Leto=" & letoN & " And Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "'"
                            al2._FillDataTable(dtCilj)
                        End Using
                        If dtCilj.Rows.Count = 0 Then

                            Using al As New HDABase("P", 120)
                                ' One UPDATE rewrites the key on all old rows and leaves Zap
                                ' untouched, so the order within the journal is kept.
                                al._sSQL = "UPDATE Knj SET Leto=" & letoN & ", Obdobje=" & ObdobjeNova & ", Temeljnica='" & imeNovatSQL & "' " _
                                    & "WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'"
                                al._ExecuteStoredProcedure()
                            End Using
                            ' Right(Leto, 2) shows only the last two digits of the year in the
                            ' message.
                            _MojMsg("Zamenjava temeljnice " & imeStaraT & " iz obdobja " & Obdobje.ToString & "/" & Right(Leto, 2) & " je zaključena.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                            dtCilj = Nothing
                        Else
                            'Temeljnica na novoprivzetem obdobju že obstaja.(Obseg Obdobje in le_ednakim imenom). Le-ta se tukaj ne dodaja, ampak jo je lahko dodati samo v tem obdobju z rednim posnemanjem
                            ' Uporabnik lahko dodajanje prekliče
                            If _MojMsg("Temeljnica z imenom " & imeNovat & " v obdobju " & ObdobjeNova & "/" & letoN & " že obstaja. Želite na to temeljnico dodati vknjižbe iz stare temeljnice.? ", "Knj", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.Yes Then
                                'Jaz naj začnem od zadnejga zapisa v temeljnici, ki ji menjam ime.od tega zapisa naprej, potem posnemam vknjižbe v novo(obstoječo) temeljnico. Na mestu, de je zadnji 
                                'vrstni red. Na ta način nimam kolidiranja z vrstnim redom.
                                Zap = _Izvedi_SQL("SELECT MAX(Zap) FROM Knj WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'")
                                ' Before the merge, the existing target rows have their Zap raised
                                ' by the old journal's highest Zap, so numbers cannot clash. With
                                ' old Zap 1..15 and target Zap 1..10, the target rows become
                                ' 16..25 and the moved rows keep 1..15, which puts the moved rows
                                ' ahead of the existing ones.
                                Using al3 As New HDABase("P", 120)
                                    al3._sSQL = "UPDATE knj SET zap=zap+" & Zap & " WHERE Leto=" & letoN & " AND Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "'"
                                    al3._ExecuteStoredProcedure()
                                End Using
                                ' The move must come after the shift: the shift filters on the new
                                ' key, so running the move first would raise the moved rows' Zap
                                ' as well.
                                Using al As New HDABase("P", 120)
                                    al._sSQL = "UPDATE Knj SET Leto=" & letoN & ", Obdobje=" & ObdobjeNova & ", Temeljnica='" & imeNovatSQL & "' " _
                                        & "WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'"
                                    al._ExecuteStoredProcedure()
                                End Using
                                _MojMsg("Zamenjava temeljnice " & imeStaraT & " iz obdobja " & Obdobje & "/" & Right(Leto, 2) & " je zaključena.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                            End If
                        End If
                        dtZam = Nothing
                    Else
                        ' Nothing is changed here; the dialog reopens with its fields as they
                        ' were.
                        _MojMsg("Imena temeljnic ni mogoče zamenjati, ker imate odprte temeljnice z enakimi imeni.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                    End If
                    ObdobjeNova += 1
                Else
                    Obdobje = Obdobje1
                    dtCilj = New DataTable
                    Using al2 As New HDABase("P", 120)
                        ' This branch checks only KnjX for the target journal; Knj is not
                        ' consulted at all.
                        al2._sSQL = "SELECT * FROM Knjx where Leto=" & letoN & " And Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "'"
                        al2._FillDataTable(dtCilj)
                    End Using
                    If dtCilj.Rows.Count = 0 Then
                        'Zamenjam imeni
                        Using al As New HDABase("P", 120)
                            ' Only KnjX rows move here; any Knj rows under the old key keep their
                            ' year, period and name.
                            al._sSQL = "UPDATE KnjX SET Leto=" & letoN & ", Obdobje=" & ObdobjeNova & ", Temeljnica='" & imeNovatSQL & "' " _
                                & "WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje1 & " AND Temeljnica='" & imeStaraTSQL & "'"
                            al._ExecuteStoredProcedure()
                        End Using
                        _MojMsg("Zamenjava temeljnice " & imeStaraT & " iz obdobja " & Obdobje1.ToString & "/" & Right(Leto, 2) & " je zaključena.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                        dtCilj = Nothing
                    Else
                        'Temeljnica na novoprivzetem obdobju že obstaja.(Obseg Obdobje in le_ednakim imenom). Le-ta se tukaj ne dodaja, ampak jo je lahko dodati samo v tem obdobju z rednim posnemanjem
                        ' Uporabnik lahko dodajanje prekliče
                        If _MojMsg("Temeljnica z imenom " & imeNovat & " v obdobju " & ObdobjeNova & "/" & letoN & " že obstaja. Želite na to temeljnico dodati vknjižbe iz stare temeljnice.? ", "Knj", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.Yes Then
                            'Jaz naj začnem od zadnejga zapisa v temeljnici, ki ji menjam ime.od tega zapisa naprej, potem posnemam vknjižbe v novo(obstoječo) temeljnico. Na mestu, de je zadnji 
                            'vrstni red. Na ta način nimam kolidiranja z vrstnim redom.
                            Zap = _Izvedi_SQL("SELECT MAX(Zap) FROM KnjX WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'")
                            ' This is the same Zap shift as in the Knj branch, but the highest Zap
                            ' is read from KnjX, and the moved rows keep their numbers below the
                            ' shifted ones.
                            Using al3 As New HDABase("P", 120)
                                al3._sSQL = "UPDATE knjX SET zap=zap+" & Zap & " WHERE Leto=" & letoN & " AND Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "'"
                                al3._ExecuteStoredProcedure()
                            End Using
                            Using al As New HDABase("P", 120)
                                al._sSQL = "UPDATE KnjX SET Leto=" & letoN & ", Obdobje=" & ObdobjeNova & ", Temeljnica='" & imeNovatSQL & "' " _
                                    & "WHERE Leto=" & Leto & " AND Obdobje=" & Obdobje1 & " AND Temeljnica='" & imeStaraTSQL & "'"
                                al._ExecuteStoredProcedure()
                            End Using
                            _MojMsg("Zamenjava temeljnice " & imeStaraT & " iz obdobja " & Obdobje1.ToString & "/" & Right(Leto, 2) & " je zaključena.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                        End If
                    End If
                    dtZam = Nothing
                End If
            End If
            If KsnjAS.Tag = "Kopiraj" Then
                Dim Datkn, DatDUR As Date
                ' Answering No skips straight back to the dialog, so the date fields below are
                ' never parsed.
                If _MojMsg("Želiš KOPIRATI temeljnico?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "") = Windows.Forms.DialogResult.No Then Continue Do
                Leto = CInt(_VAR("LetoStaraT", KsnjAS, Nothing))
                letoN = CInt(_VAR("LetoNovaT", KsnjAS, Nothing))
                Obdobje1 = CInt(_VAR("ObdobjeStaraTZ", KsnjAS, Nothing))
                ObdobjeNova = CInt(_VAR("ObdobjeNovaTZ", KsnjAS, Nothing))
                imeStaraT = _VAR("OznakaStaraT", KsnjAS, Nothing) & "_" & _VAR("StevilkaStaraT", KsnjAS, Nothing)
                imeNovat = _VAR("OznakaNovaT", KsnjAS, Nothing) & "_" & _VAR("StevilkaNovaT", KsnjAS, Nothing)
                imeStaraT = Replace(imeStaraT, "#", " ")
                imeNovat = Replace(imeNovat, "#", " ")
                imeStaraTSQL = Replace(imeStaraT, "'", "''")
                imeNovatSQL = Replace(imeNovat, "'", "''")
                ' CDate throws on text it cannot read as a date, and both dates are parsed before
                ' any query runs.
                Datkn = CDate(_VAR("DatumKnjizenja", KsnjAS, Nothing))
                DatDUR = CDate(_VAR("DatumDUR", KsnjAS, Nothing))

                'Preverimo, če ne obstaja imenovana temeljnica v drugem ali istem obdobju.
                Obdobje = Obdobje1
                dtZam = New DataTable
                Using adp As New HDABase("P", 120)
                    ' This is the same check as for a rename: KnjX must hold neither key. It also
                    ' guarantees that the UPDATE below finds only the rows just inserted.
                    adp._sSQL = "SELECT * FROM Knjx WHERE (Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "') " _
                        & "Or (Leto=" & letoN & " AND Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "')"
                    adp._FillDataTable(dtZam)
                End Using
                If dtZam.Rows.Count = 0 Then

                    dtCilj = New DataTable
                    'Preverimo, ali ni na temeljnici, na katero kopiramo, kakšnega zapisa
                    Using al2 As New HDABase("P", 120)
                        ' Unlike a rename, there is no merge option here; an existing target
                        ' journal in Knj only produces a message, and nothing is copied.
                        al2._sSQL = "SELECT * FROM Knj where (Leto=" & letoN & " AND Obdobje=" & ObdobjeNova & " AND Temeljnica='" & imeNovatSQL & "')"
                        al2._FillDataTable(dtCilj)
                    End Using
                    If dtCilj.Rows.Count = 0 Then

                        Using al As New HDABase("P", 120)
                            ' INSERT ... SELECT * without a column list needs Knj and KnjX to have
                            ' the same columns in the same order. The copies arrive still carrying
                            ' the old key.
                            al._sSQL = "INSERT INTO KnjX SELECT * FROM Knj WHERE " _
                                & "Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'"
                            al._ExecuteStoredProcedure()

                            ' This stamps the copies with the new key and the Knjizeno and DUR
                            ' dates. It matches the old key in KnjX, which the check above found
                            ' empty, so only the fresh copies change and the Knj originals stay as
                            ' they were. Running it before the insert would update nothing.
                            al._sSQL = "UPDATE KnjX SET Leto=" & letoN & ", Obdobje=" & ObdobjeNova & ", " _
                                & "Temeljnica='" & imeNovatSQL & "', Knjizeno=" & _PretvoriV_SQLDatum(Datkn, False) & ", " _
                                & "DUR=" & _PretvoriV_SQLDatum(DatDUR, False) & "  WHERE " _
                                & "Leto=" & Leto & " AND Obdobje=" & Obdobje & " AND Temeljnica='" & imeStaraTSQL & "'"
                            al._ExecuteStoredProcedure()
                        End Using
                        ' The copy lands in KnjX only, which is why the message points the user to
                        ' the open journals.
                        _MojMsg("Kopiranje temeljnice " & imeStaraT & " iz obdobja " & Obdobje.ToString & "/" & Right(Leto, 2) & " je zaključeno. Poglej odprte temeljnice!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                        dtCilj = Nothing
                    Else
                        _MojMsg("Temeljnica z imenom " & imeNovat & " v obdobju " & ObdobjeNova & "/" & letoN & " že obstaja. ", "Knj", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                    End If
                Else
                    ' Either the old key or the new key already exists in KnjX, so nothing is
                    ' inserted.
                    _MojMsg("Taka temeljnica je že odprta!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
                End If
                ObdobjeNova += 1
                dtZam = Nothing
            End If
        Loop

    End Sub

End Module
