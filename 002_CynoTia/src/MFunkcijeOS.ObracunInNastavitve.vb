Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports SD = System.Drawing.Printing

Partial Module MFunkcijeOS
    ''' <summary>
    ''' Picks the currency code by bookkeeping year: any year before 2007 gives "SIT", and 2007 or
    ''' later gives "EUR". For example, 2006 returns "SIT" and 2007 returns "EUR".
    ''' </summary>
    Public Function _VrniEurSit(ByVal _Leto As Integer) As String
        If _Leto < 2007 Then
            _VrniEurSit = "SIT"
        Else
            _VrniEurSit = "EUR"
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the obros rows for the working year AppVars._gsLetoGK. The delete runs first, so
    ''' running it again replaces rows instead of duplicating them. Then one row per qualifying
    ''' asset is inserted, with amort1..amort12 each coming from dbo._obramortoddomesec for that
    ''' month (the month number is passed as both of its last two arguments) and tipAM fixed to 'A'.
    ''' The z join supplies the year's 'Z' history row (nabavna, popnabavna, stopnja), and z.nabavna
    ''' falls back to the register's nabvrednost. The s join takes nabavna from the year's latest
    ''' 'S' row.
    ''' </summary>
    Sub _ObracunAmortOS()
        Using _hda As HDABase = New HDABase("P", 120)
            ' Filters: an asset with no dataktiv gets 1 January of the next year, so it drops out
            ' (for 2024, '20250101' gives 2025 <= 2024, which is false). z.Stopnja>0 also removes
            ' assets without a 'Z' row that year, since a null fails the test. Assets with an 'O'
            ' row in an earlier year are skipped. So are assets whose value (s, then z, then
            ' nabvrednost, then 0) equals popnabavna after rounding to 2 decimals.
            _hda._sSQL = "delete FROM obros where leto=" & AppVars._gsLetoGK & _
                         "; insert into obros select " & AppVars._gsLetoGK & " as leto,r.sifraos, dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",1,1) as amort1, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",2,2) as amort2, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",3,3) as amort3, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",4,4) as amort4, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",5,5) as amort5, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",6,6) as amort6, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",7,7) as amort7, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",8,8) as amort8, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",9,9) as amort9, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",10,10) as amort10, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",11,11) as amort11, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",12,12) as amort12, " & _
                          "'A' as tipAM  from registeros r left join amskupine b on r.amskupina=b.sifraam " & _
                          " left join (select sifraos,nabavna,popnabavna,stopnja from ZgodovinaOS where TIP='Z' and YEAR(datspremembe)=" & AppVars._gsLetoGK & ") z " & _
                          " on r.SifraOS=z.SifraOS " & _
                          " left join (select sifraos,nabavna from zgodovinaos a where year(datspremembe)= " & AppVars._gsLetoGK & " and tip ='S' and DatSpremembe = (select max(DatSpremembe) from ZgodovinaOS where SifraOS=a.sifraos and YEAR(DatSpremembe)=" & _
                         AppVars._gsLetoGK & " and tip = 'S')) s " & _
                         " on r.SifraOS=s.SifraOS " & _
                          " where year(isnull(r.dataktiv,'" & CStr(CDbl(AppVars._gsLetoGK) + 1) & "0101'))<=" & AppVars._gsLetoGK & " and z.Stopnja>0 " & _
                         " and not exists(select SifraOS from ZgodovinaOS where TIP='O' and YEAR(datspremembe)<" & AppVars._gsLetoGK & " and SifraOS=r.SifraOS) " & _
                         " and round(isnull(s.nabavna,isnull(z.nabavna,isnull(nabvrednost,0))),2)<>round(isnull(z.Popnabavna,0),2) "
            ' The delete and the insert go to the server as one batch in this single call, so the
            ' year's obros is cleared immediately before it is refilled.
            _hda._ExecuteStoredProcedure()
        End Using
    End Sub

    ''' <summary>
    ''' Recalculates the whole year's obracunos. It removes the year's rows, then runs _spObracunAM
    ''' with the year as its only argument, in the same batch.
    ''' </summary>
    Sub _ObracunAM()
        Using _hda As HDABase = New HDABase("P", 240)
            _hda._sSQL = "delete from obracunos where leto=" & AppVars._gsLetoGK & ";EXEC _spObracunAM " & AppVars._gsLetoGK
            _hda._ExecuteStoredProcedure()
        End Using
        ' Reached only after the Using block has finished, so the confirmation follows the batch
        ' call.
        _MojMsg("Amortizacija za leto " & AppVars._gsLetoGK & " je uspešno zaključena!!! ", "Obračun amortizacije", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
    End Sub

    ''' <summary>
    ''' Single-asset counterpart of _ObracunAM. Only this asset's obracunos rows for the year are
    ''' deleted before _spObracunAMzaSifro runs with the code and the year. Single quotes in the
    ''' code are doubled for the SQL literal, so A'1 becomes 'A''1'.
    ''' </summary>
    Sub _ObracunAMzaSifro(ByVal _SifraOS As String)
        Using _hda As HDABase = New HDABase("P", 120)
            _hda._sSQL = "delete from obracunos where leto=" & AppVars._gsLetoGK & " and sifraos='" & Replace(_SifraOS, "'", "''") & "';EXEC _spObracunAMzaSifro '" & Replace(_SifraOS, "'", "''") & "'," & AppVars._gsLetoGK
            _hda._ExecuteStoredProcedure()
        End Using
    End Sub

    ''' <summary>
    ''' Single-asset counterpart of _ObracunAmortOS. Both the delete and the insert are limited to
    ''' r.sifraos, so other assets' obros rows for the year stay as they are.
    ''' </summary>
    Sub _ObracunZaSifroAmortOS(ByVal _SifraOS As String)
        Using _hda As HDABase = New HDABase("P", 120)
            ' The column expressions and filters repeat those of _ObracunAmortOS. A change to one
            ' must be made in the other, or a per-asset run and a full-year run will produce
            ' different amounts.
            _hda._sSQL = "delete FROM obros where leto=" & AppVars._gsLetoGK & " and sifraos='" & Replace(_SifraOS, "'", "''") & "'; insert into obros select " & AppVars._gsLetoGK & " as leto,r.sifraos, dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",1,1) as amort1, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",2,2) as amort2, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",3,3) as amort3, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",4,4) as amort4, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",5,5) as amort5, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",6,6) as amort6, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",7,7) as amort7, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",8,8) as amort8, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",9,9) as amort9, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",10,10) as amort10, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",11,11) as amort11, " & _
                          "dbo._obramortoddomesec(r.sifraos,dataktiv,isnull(z.nabavna,nabvrednost),isnull(popnabavna,0),z.stopnja," & AppVars._gsLetoGK & ",12,12) as amort12, " & _
                          "'A' as tipAM  from registeros r left join amskupine b on r.amskupina=b.sifraam " & _
                          " left join (select sifraos,nabavna,popnabavna,stopnja from ZgodovinaOS where TIP='Z' and YEAR(datspremembe)=" & AppVars._gsLetoGK & ") z " & _
                          " on r.SifraOS=z.SifraOS " & _
                          " left join (select sifraos,nabavna from zgodovinaos a where year(datspremembe)= " & AppVars._gsLetoGK & " and tip ='S' and DatSpremembe = " & _
                          "(select max(DatSpremembe) from ZgodovinaOS where SifraOS=a.sifraos and YEAR(DatSpremembe)=" & AppVars._gsLetoGK & " and tip = 'S')) s " & _
                          " on r.SifraOS=s.SifraOS " & _
                          " where year(isnull(r.dataktiv,'" & CStr(CDbl(AppVars._gsLetoGK) + 1) & "0101'))<=" & AppVars._gsLetoGK & " and z.Stopnja>0 " & _
                          "and r.sifraos='" & Replace(_SifraOS, "'", "''") & "' and not exists(select SifraOS from ZgodovinaOS where TIP='O' and YEAR(datspremembe)<" & AppVars._gsLetoGK & " and SifraOS=r.SifraOS) " & _
                          " and round(isnull(s.nabavna,isnull(z.nabavna,isnull(nabvrednost,0))),2)<>round(isnull(z.Popnabavna,0),2) "
            _hda._ExecuteStoredProcedure()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the program settings form and saves it. Every Dok_Combo lists the server's databases
    ''' plus a blank entry and is preset to the database its synonym currently points to. HiText
    ''' fields are loaded from NASTNAZIVA. Only if the dialog comes back with a save marker are the
    ''' synonyms rebuilt, the values rewritten and _KreirajBazoOS called.
    ''' </summary>
    Sub _Nastavitve_programa()
        Dim _frmNastavitve As KnjSplosna = New KnjSplosna
        Dim _Objekti_comboi() As Control
        Dim _Objekti() As Control
        Dim _combo As ComboBox
        Dim _text As HiText
        Dim _tabela As DataTable = New DataTable
        Dim _tabelaDB As DataTable = New DataTable
        _frmNastavitve._sTabelaDic = "NastavitvePrograma"
        _frmNastavitve._Azuriraj()
        ' The database list is read once and reused for every combo.
        Using _hda As HDABase = New HDABase("M", 120)
            _hda._sSQL = "select name from sys.databases"
            _hda._FillDataTable(_tabelaDB)
        End Using
        ' Finds controls by Name at any depth. Each match is assigned to a ComboBox variable, so
        ' every control with this name must be a ComboBox.
        _Objekti_comboi = _frmNastavitve.Controls.Find("Dok_Combo", True)
        For Each _combo In _Objekti_comboi
            ' DataSource must be cleared before Items can be edited. The blank first entry lets
            ' the user choose "no database", which on save only drops the synonym.
            _combo.DataSource = Nothing
            _combo.Items.Clear()
            _combo.Items.Add("")
            For Each _vrst As DataRow In _tabelaDB.Rows
                _combo.Items.Add(_vrst("name"))
            Next
            _tabela.Clear()
            _tabela = New DataTable
            Using _hda As HDABase = New HDABase("P", 120)
                ' The synonym name is the part of Tag after the first colon, so Tag must contain a
                ' colon. ToUpper runs before Replace, so the placeholder matches in any letter
                ' case. For example, Tag "A:konto<<gsletogk>>" with year 2024 gives KONTO24.
                _hda._sSQL = "select * from sys.synonyms where name =N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "'"
                _hda._FillDataTable(_tabela)
            End Using
            If _tabela.Rows.Count > 0 Then
                ' base_object_name has the form [db].[schema].[object]. The first part without
                ' brackets is the database, so "[Baza].[dbo].[KONTO24]" gives "Baza". Text is also
                ' set, so the name still shows if it is not in the list.
                _combo.SelectedItem = _tabela.Rows(0)("base_object_name").ToString.Split("."c)(0).Replace("[", "").Replace("]", "")
                _combo.Text = _tabela.Rows(0)("base_object_name").ToString.Split("."c)(0).Replace("[", "").Replace("]", "")
            End If
        Next
        ' Each HiText is filled from NASTNAZIVA using its _sDataField as the ImeSpr key.
        _Objekti = _frmNastavitve.Controls.Find("HiText", True)
        For Each _text In _Objekti
            _text._Vsebina = _Izvedi_SQL("SELECT VrednostSpr FROM NASTNAZIVA WHERE ImeSpr='" & _text._sDataField & "'")
        Next
        ' Tag is cleared before the modal dialog opens. Afterwards, only a Tag containing SHRANI
        ' (in any case) leads to saving, and anything else discards the edits.
        _frmNastavitve.Tag = ""
        _frmNastavitve.ShowDialog()
        If _frmNastavitve.Tag.ToString.ToUpper.Contains("SHRANI") Then
            _Objekti_comboi = _frmNastavitve.Controls.Find("Dok_Combo", True)
            For Each _combo In _Objekti_comboi
                ' A non-blank choice runs one batch in this order. It drops the old synonym. If
                ' both NAME and NAMEx tables exist, it drops NAMEx. It renames a local NAME table
                ' to NAMEx. Finally it creates synonym NAME pointing to [chosen db].[dbo].[NAME].
                ' The rename must come before CREATE SYNONYM, because a table and a synonym cannot
                ' share a name in the same schema.
                If _combo.SelectedItem <> "" Then
                    Using _hda As HDABase = New HDABase("P", 120)
                        _hda._sSQL = " IF  EXISTS (SELECT * FROM sys.synonyms WHERE name = N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "') " & _
                                     " DROP SYNONYM [dbo].[" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "]; " & _
                                     "IF  EXISTS (SELECT * FROM sys.tables WHERE name = N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "') and  EXISTS (SELECT * FROM sys.tables WHERE name = N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "x') " & _
                                     " DROP table [dbo].[" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "x]; " & _
                                     "IF  EXISTS (SELECT * FROM sys.tables WHERE name = N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "') " & _
                                     " exec sp_rename N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "', N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "x';  " & _
                                     "CREATE SYNONYM [dbo]." & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & " FOR [" & _combo.SelectedItem & "].[dbo].[" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "]"
                        _hda._ExecuteStoredProcedure()
                    End Using
                Else
                    ' A blank choice only drops the synonym, and any local tables stay as they
                    ' are.
                    Using _hda As HDABase = New HDABase("P", 120)
                        _hda._sSQL = " IF  EXISTS (SELECT * FROM sys.synonyms WHERE name = N'" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "') " & _
                                     " DROP SYNONYM [dbo].[" & _combo.Tag.ToString.Split(":"c)(1).ToUpper.Replace("<<GSLETOGK>>", AppVars._gsLetoGK.Substring(2, 2)) & "]"
                        _hda._ExecuteStoredProcedure()
                    End Using
                End If
            Next
            ' Each value is replaced by a delete and then an insert keyed on ImeSpr. Quotes are
            ' doubled in the value.
            _Objekti = _frmNastavitve.Controls.Find("HiText", True)
            For Each _text In _Objekti
                Using _hda As HDABase = New HDABase("P", 120)
                    _hda._sSQL = "DELETE FROM NASTNAZIVA WHERE ImeSpr='" & _text._sDataField & "'; INSERT INTO NASTNAZIVA (IMESPR,VREDNOSTSPR) VALUES('" & _text._sDataField & "','" & Replace(_text._Vsebina, "'", "''") & "')"
                    _hda._ExecuteStoredProcedure()
                End Using
            Next
            ' The second ';'-separated part of the connection string, upper-cased with "DATABASE="
            ' removed, is the database name. For example, "Server=X;Database=Osn" gives "OSN", so
            ' the setting at index 1 must be the Database entry.
            _KreirajBazoOS(AppVars._gsBaza.Split(";"c)(1).ToUpper.Replace("DATABASE=", ""))
        End If
        ' The form is created on every call, so it is closed and disposed here.
        _frmNastavitve.Close()
        _frmNastavitve.Dispose()
        _frmNastavitve = Nothing
    End Sub

    ''' <summary>
    ''' Switches the working year. A passed year is used directly. Otherwise the user is asked with
    ''' an InputBox (default: the current year), but only when ZgodovinaOS has at least one row. If
    ''' it is empty, the warning is shown and _novoLeto stays "", so nothing changes.
    ''' </summary>
    Public Sub _IzbiraLeta(Optional ByVal _sLeto As String = "")
        Dim _novoLeto As String = ""
        Dim _tabela As DataTable = New DataTable
        Dim _kontobaza As String
        Dim _provjerazatvaranja As Integer = 0
        If _sLeto <> "" Then
            _novoLeto = _sLeto
        Else
            Using _hda As HDABase = New HDABase("P", 120)
                _hda._sSQL = "IF EXISTS (SELECT * FROM ZgodovinaOS)  select 1 else select 0 "
                _provjerazatvaranja = CInt(_hda._Izvedi_Sql())
                If _provjerazatvaranja = 0 Then
                    _MojMsg("Prehod je možen samo na prazni bazi!", "POZOR!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, "", "")
                Else
                    _novoLeto = InputBox("Leto knjiženja:", , AppVars._gsLetoGK)
                End If
            End Using
        End If
        ' The value must be non-blank, exactly 4 characters long and different from the current
        ' year. It is not checked to be numeric.
        If _novoLeto.Trim <> "" And _novoLeto.Length = 4 And _novoLeto <> AppVars._gsLetoGK Then
            Using _hda As HDABase = New HDABase("P", 120)
                ' Checks whether the current year's KONTOyy is a synonym. If so, the chart of
                ' accounts lives in the database it points to.
                _hda._sSQL = "select * from sys.synonyms where name =N'konto" & AppVars._gsLetoGK.Substring(2, 2) & "'"
                _hda._FillDataTable(_tabela)
            End Using
            If _tabela.Rows.Count > 0 Then
                _kontobaza = _tabela.Rows(0)("base_object_name").ToString.Split("."c)(0).Replace("[", "").Replace("]", "")
            End If
            ' An unassigned String is Nothing, and VB treats Nothing = "" as true, so having no
            ' synonym leads to the local branch.
            If _kontobaza = "" Then
                Using _hda As HDABase = New HDABase("P", 120)
                    ' Copies the current year's table to the new year with SELECT INTO, only if
                    ' the new table is missing and the old one exists. Switching again therefore
                    ' never overwrites it. For example, going from 2024 to 2025 copies konto24
                    ' into konto25.
                    _hda._sSQL = " IF  NOT EXISTS (SELECT * FROM sys.tables WHERE name = N'KONTO" & _novoLeto.Substring(2, 2) & "') " & _
                                 " and EXISTS (SELECT * FROM sys.tables WHERE name = N'KONTO" & AppVars._gsLetoGK.Substring(2, 2) & "') " & _
                                 " select * into konto" & _novoLeto.Substring(2, 2) & " from konto" & AppVars._gsLetoGK.Substring(2, 2)
                    _hda._ExecuteStoredProcedure()
                End Using
            Else
                Using _hda As HDABase = New HDABase("P", 120)
                    ' Makes the same copy inside the other database. It then adds a local synonym
                    ' konto<new> there, only if the synonym is missing and the copied table
                    ' exists.
                    _hda._sSQL = " IF  NOT EXISTS (SELECT * FROM " & _kontobaza & ".sys.tables WHERE name = N'KONTO" & _novoLeto.Substring(2, 2) & "') " & _
                                 " and EXISTS (SELECT * FROM  " & _kontobaza & ".sys.tables WHERE name = N'KONTO" & AppVars._gsLetoGK.Substring(2, 2) & "') " & _
                                 " select * into  " & _kontobaza & ".dbo.konto" & _novoLeto.Substring(2, 2) & " from  " & _kontobaza & ".dbo.konto" & AppVars._gsLetoGK.Substring(2, 2) & _
                                 "; IF  NOT EXISTS (SELECT * FROM sys.synonyms WHERE name = N'KONTO" & _novoLeto.Substring(2, 2) & "') " & _
                                 " and EXISTS (SELECT * FROM " & _kontobaza & ".sys.tables WHERE name = N'KONTO" & _novoLeto.Substring(2, 2) & "') " & _
                                 " CREATE SYNONYM dbo.konto" & _novoLeto.Substring(2, 2) & " FOR [" & _kontobaza & "].[dbo].[konto" & _novoLeto.Substring(2, 2) & "]"
                    _hda._ExecuteStoredProcedure()
                End Using
            End If
            ' Runs while AppVars._gsLetoGK still holds the old year, because the globals are only
            ' changed below.
            _KreirajBazoOS(AppVars._gsBaza.Split(";"c)(1).ToUpper.Replace("DATABASE=", ""))
            ' The new year is stored per user under both LetoGlavna and LetoDavcna. After that,
            ' both year globals and the toolbar label are switched.
            Call _NastNaziva("PISI", "LetoGlavna", AppVars._gsUporabnik, _novoLeto)
            Call _NastNaziva("PISI", "LetoDavcna", AppVars._gsUporabnik, _novoLeto)
            AppVars._gsLetoGK = _novoLeto
            AppVars._gsLetoDK = AppVars._gsLetoGK
            My.Forms.MDIParent.ToolStripLabel1.Text = "Leto za vnos podatkov:" & AppVars._gsLetoGK
        End If
    End Sub

    ''' <summary>
    ''' Opens the IZPISNALEPK browse form. Every button whose text contains TISKAJ gets the print
    ''' handler attached, only on this form instance, and the form is then shown modally.
    ''' </summary>
    Sub _IzpisNalepk()
        Dim _Forma As SplosnaHiBrowseFrm = New SplosnaHiBrowseFrm
        Dim _ObjektiButton() As Control
        Dim _Button As Button
        _Forma._sTabeladic = "IZPISNALEPK"
        _Forma._Azuriraj()
        _ObjektiButton = _Forma.Controls.Find("Button", True)
        If _ObjektiButton.GetLength(0) > 0 Then
            For Each _Button In _ObjektiButton
                If _Button.Text.ToUpper.Contains("TISKAJ") Then
                    AddHandler _Button.Click, AddressOf _IzpisNalepkNaTiskalnik
                End If
            Next
        End If
        _Forma.ShowDialog()
    End Sub

    ''' <summary>
    ''' Handler for the print buttons. It builds the query whose rows become labels, writes it into
    ''' oblikeetiket.virpodatkov for NalepkaOS and then prints through _IzpisEtiket.
    ''' </summary>
    Sub _IzpisNalepkNaTiskalnik(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim rowp As DataGridViewRow
        Dim _sqlstring As String
        Dim _ForForm As SplosnaHiBrowseFrm
        Dim Izpis As _IzpisEtiket
        Dim sFilter As String = ""
        ' The button must sit exactly two container levels below the browse form, because the form
        ' is reached through late-bound Parent twice.
        _ForForm = sender.parent.parent
        ' "Tiskaj označene" builds an IN list from the selected rows' sifraos. For example, A1 and
        ' B'2 give sifraos in ('A1','B''2'). With no selection, top(0) is used, so nothing is
        ' printed.
        If sender.Text.ToUpper.Contains("TISKAJ OZNAČENE") Then
            For Each rowp In _ForForm._objOSDIDGV.SelectedRows
                If sFilter = "" Then
                    sFilter = "sifraos in ('" & Replace(_ForForm._objOSDIDGV._GetDataTableRow(rowp.Index)("sifraos").ToString, "'", "''")
                Else
                    sFilter = sFilter & "','" & Replace(_ForForm._objOSDIDGV._GetDataTableRow(rowp.Index)("sifraos").ToString, "'", "''")
                End If
            Next
            If sFilter <> "" Then
                sFilter = sFilter & "')"
                _sqlstring = "select * from (" & _ForForm._objOSDIDGV._ImeTabele & ") where " & sFilter
            Else
                _sqlstring = "select top(0) * from (" & _ForForm._objOSDIDGV._ImeTabele & ")"
            End If
        Else
            ' Other buttons print the grid's whole source, or the rows passing the grid's current
            ' filter.
            If _ForForm._objOSDIDGV._Filter = "" Then
                _sqlstring = "select * from " & _ForForm._objOSDIDGV._ImeTabele
            Else
                _sqlstring = "Select * from (" & _ForForm._objOSDIDGV._ImeTabele & ") where " & _ForForm._objOSDIDGV._Filter
            End If
        End If
        If _sqlstring <> "" Then
            Using _hda As HDABase = New HDABase("P", 120)
                ' The update only happens if a NalepkaOS row already exists, and it runs before
                ' the print call.
                _hda._sSQL = " if exists (select * from oblikeetiket where opisetikete='NalepkaOS') " & _
                 " update oblikeetiket set virpodatkov='" & Replace(_sqlstring, "'", "''") & "' where opisetikete='NalepkaOS'"
                _hda._ExecuteStoredProcedure()
            End Using

            Izpis = New _IzpisEtiket("NalepkaOS")
            Izpis._Izpisi()

        End If
    End Sub

End Module
