Partial Public Class SifrantF4
    Inherits System.Windows.Forms.Form

    ' Set by mDic._Sifget/_SifgetNovo before _Azuriraj: the key column, its value ("" for a new
    ' record), "N" for a numeric key, and whether saving closes the form and hands the code back.
    Public _bNeDovoliShraniinBrisi As Boolean = False
    Public _bUporTab As Boolean = False
    Public _sVrniKey As String = ""
    Public _sVrednost As String = ""
    Public _sTypeKey As String = ""
    Public _bVrniVred As Boolean = False
    Public _sSql As String = ""
    Public _sRTZamenjava1 As String = ""
    Public _bJeFocusZavezanec As Boolean = False
    Public _objNormativiDT As DataTable
    Friend _objKarticeDGV, _objGrupaPopustDGV, _objArtikliCeneDGV, _objOdprtePosDGV As DataGridView

    Public Sub New()
        InitializeComponent()
        ' Deleting keeps the form open for the next code. The designer's OK would close a modal
        ' form already when the button sets it (under Mono before Click runs), so it is cleared.
        _GumbBrisi.DialogResult = DialogResult.None
        ' Mono keeps the docked panels of a form that sizes itself at the designer's size, under
        ' the size the F4_Forma row gives it.
        AutoSize = False
    End Sub

    ''' <summary>
    ''' The key field as saving resolves it: goods opened by KODA are keyed on SIFRABLAGA.
    ''' </summary>
    Private Function _KljucPolje() As String
        If _sVrniKey = "KODA" And _sSifrant = "BLAGO" Then Return "SIFRABLAGA"
        Return _sVrniKey
    End Function

    ''' <summary>
    ''' Customers go to the "C" connection when GPSTRANKEIP is set, as in saving.
    ''' </summary>
    Private Function _TipBaze() As String
        If UCase(_sSifrant) = "STRANKE" AndAlso AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
            AppVars._gsCilj = AppVars._VARGLOB("GPSTRANKEIP", "S", Nothing, False)
            Return "C"
        End If
        Return "P"
    End Function

    ''' <summary>
    ''' Runs sSql with the key as @k and a file name as @f; the reader stays open in h.
    ''' </summary>
    Private Sub _SqlKljuc(ByVal h As HDABase, ByVal sSql As String, ByVal sKljuc As String, Optional ByVal sDatoteka As String = "")
        h._sSQL = sSql
        h._InitializeCommand()
        h._AddParameter("@k", "NVARCHAR", -1, sKljuc & "")
        h._AddParameter("@f", "NVARCHAR", -1, sDatoteka & "")
        h._FillDataReaderParam()
    End Sub

    ''' <summary>
    ''' Reads the row of _sSifrant whose _sVrniKey is _sKljuc (or takes the row given) into the
    ''' fields and marks the key field STAR; with no row the fields are cleared, the key is kept
    ''' and the key field is marked NOV. Goods also read BLAGOLOC and customers STRNAZ into the Y_
    ''' fields, which saving writes back.
    ''' </summary>
    Public Sub _Napolni(ByVal _sKljuc As String, ByVal _objVrstica As DataRow)
        Dim dt As New DataTable
        Try
            If _objVrstica Is Nothing And _sKljuc <> "" Then
                Using h As New HDABase(_TipBaze(), 120)
                    _SqlKljuc(h, "SELECT * FROM " & _sSifrant & " WHERE " & _sVrniKey & "=@k", _sKljuc)
                    dt.Load(h._objDataReader)
                End Using
                If dt.Rows.Count > 0 Then _objVrstica = dt.Rows(0)
            End If
            mDic._Pocisti_Hitext(Me)
            If _objVrstica Is Nothing Then
                mDic._VAR(_sVrniKey, Me, _sKljuc)
                mDic._VrniHitext(_KljucPolje(), Me, "HiText")._OpisSifre = "NOV"
            Else
                For Each c As DataColumn In _objVrstica.Table.Columns
                    _NapolniPolje(c.ColumnName, _objVrstica(c))
                Next
                If UCase(_sSifrant) = "BLAGO" Or UCase(_sSifrant) = "STRANKE" Then
                    Using h As New HDABase("P", 120)
                        If UCase(_sSifrant) = "BLAGO" Then
                            _SqlKljuc(h, "SELECT * FROM BLAGOLOC WHERE SIFRABLAGAL=@k", _objVrstica("SIFRABLAGA").ToString)
                        Else
                            _SqlKljuc(h, "SELECT * FROM STRNAZ WHERE SIFRA=@k", _objVrstica("SIFRA").ToString)
                        End If
                        If h._objDataReader.Read Then
                            For i As Integer = 0 To h._objDataReader.FieldCount - 1
                                _NapolniPolje("Y_" & h._objDataReader.GetName(i), h._objDataReader(i))
                            Next
                        End If
                    End Using
                End If
                mDic._VrniHitext(_KljucPolje(), Me, "HiText")._OpisSifre = "STAR"
            End If
            _NaloziDatoteke()
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

    ''' <summary>
    ''' One column into its field; KONEC_MAIL goes into the second rich-text box.
    ''' </summary>
    Private Sub _NapolniPolje(ByVal sIme As String, ByVal oVred As Object)
        Dim s As String = If(TypeOf oVred Is Date, CDate(oVred).ToShortDateString, oVred.ToString)
        If sIme.ToUpper = "KONEC_MAIL" Then
            For Each r As RichTextBox In Me.Controls.Find("RichTextBox2", True)
                If s.StartsWith("{\rtf") Then r.Rtf = s Else r.Text = s
            Next
        Else
            mDic._VAR(sIme, Me, s)
        End If
    End Sub

    ''' <summary>
    ''' Sets a column of the row kept beside the SQL text, when there is one.
    ''' </summary>
    Private Sub _NapolniPoljeDR(ByVal dr As DataRow, ByVal sPolje As String, ByVal oVred As Object)
        If dr IsNot Nothing AndAlso dr.Table.Columns.Contains(sPolje) Then dr(sPolje) = oVred
    End Sub

    ''' <summary>
    ''' Wires the generated controls: dictionary buttons by Slovene caption to save, delete, cancel
    ''' and print, combos to _MojCombo_KeyDown, rich-text boxes to _MojRTB_SelectionChanged.
    ''' </summary>
    Public Sub _Preusmeritve()
        For Each c As Control In Me.Controls.Find("Button", True)
            Dim s As String = Prevodi._Prevedi_VSlo(Replace(c.Text, "&", "")).ToUpper
            If s.Contains("SHRANI") Then
                AddHandler c.Click, AddressOf _GumbShrani_Click
            ElseIf s.Contains("BRIŠI") Or s.Contains("BRISI") Then
                AddHandler c.Click, AddressOf _GumbBrisi_Click
            ElseIf s = "PREKINI" Or s = "KONEC" Then
                AddHandler c.Click, AddressOf _GumbPrekini_Click
            ElseIf s.StartsWith("TISK") Then
                AddHandler c.Click, AddressOf _GumbTiskaj_Click
            End If
        Next
        For Each c As Control In Me.Controls.Find("P_Combo", True)
            AddHandler c.KeyDown, AddressOf _MojCombo_KeyDown
        Next
        For Each c As Control In Me.Controls.Find("RichTextBox", True).Concat(Me.Controls.Find("RichTextBox2", True))
            AddHandler CType(c, RichTextBox).SelectionChanged, AddressOf _MojRTB_SelectionChanged
        Next
    End Sub

    ''' <summary>
    ''' Deletes the record shown: only an existing (STAR) one, after a Yes/No question, never when
    ''' _bNeDovoliShraniinBrisi, and for goods and customers only without turnover. The side rows
    ''' go as in the code-list grid, and the form stays open, cleared for a new code.
    ''' </summary>
    Private Sub _GumbBrisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _GumbBrisi.Click
        Dim tmpHT As HiText = mDic._VrniHitext(_KljucPolje(), Me, "HiText")
        Dim sKljuc As String
        Try
            If _bNeDovoliShraniinBrisi Or tmpHT Is Nothing Then Exit Sub
            If UCase(tmpHT._ulblOpisSifre.Text) <> "STAR" Then Exit Sub
            sKljuc = tmpHT._Vsebina
            If mDic._MojMsg(Prevodi._Prevedi("Ali res brišem šifro ") & sKljuc & "?", "Brisanje", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "") <> DialogResult.Yes Then Exit Sub
            If (UCase(_sSifrant) = "BLAGO" Or UCase(_sSifrant) = "STRANKE") AndAlso Not Ostalo._Kontrola_prometa(sKljuc, UCase(_sSifrant)) Then Exit Sub
            Using h As New HDABase(_TipBaze(), 120)
                _SqlKljuc(h, "DELETE FROM " & _sSifrant & " WHERE " & _KljucPolje() & "=@k", sKljuc)
            End Using
            Dim aStranske() As String = {}
            If UCase(_sSifrant) = "BLAGO" Then aStranske = {"BLAGOLOC WHERE SIFRABLAGAL", "SBLAGD WHERE SIFRABLAGA", "BLAGNAZ WHERE SIFRABLAGA", "DATOTEKE_BINARY WHERE SIFRABLAGA"}
            If UCase(_sSifrant) = "STRANKE" Then aStranske = {"STRNAZ WHERE SIFRA"}
            For Each s As String In aStranske
                Using h As New HDABase("P", 120)
                    _SqlKljuc(h, "DELETE FROM " & s & "=@k", sKljuc)
                End Using
            Next
            HLovilecNapak._HisLogiranjeSpremb("Šifra " & sKljuc & " v šifrantu " & _sSifrant & " je bila izbrisana!")
            _sVrednost = ""
            _Napolni("", Nothing)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel: nothing is handed back, and the form closes however it was shown.
    ''' </summary>
    Private Sub _GumbPrekini_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _GumbPrekini.Click
        _bVrni = False
        Me.Close()
    End Sub

#Region "DATAGRID for Datoteke"

    Private Function _DatotekeKljuc() As String
        If UCase(_sSifrant) = "STRANKE" Then Return "STRANKA"
        Return "SIFRABLAGA"
    End Function

    ''' <summary>
    ''' The files of the record shown, from DATOTEKE_BINARY; none for a record without a code.
    ''' </summary>
    Private Sub _NaloziDatoteke()
        If _objDatotekeDGV Is Nothing Then Exit Sub
        Dim dt As New DataTable
        Using h As New HDABase("P", 120)
            _SqlKljuc(h, "SELECT [FILE], EXT, SIZE, CREATED, OPOMBA, [PATH] FROM DATOTEKE_BINARY WHERE " & _DatotekeKljuc() & "=@k AND @k<>'' ORDER BY [FILE]", mDic._VAR(_KljucPolje(), Me))
            dt.Load(h._objDataReader)
        End Using
        _objDatotekeDGV.DataSource = dt
    End Sub

    ''' <summary>
    ''' Right click: add a file, open the current one, delete the current one (Tags 1 to 3).
    ''' </summary>
    Private Sub _objDatotekeDGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _objDatotekeDGV.MouseDown
        Dim objStrip As New ContextMenuStrip()
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            For Each s As String In {"&Dodaj datoteko", "&Odpri datoteko", "&Briši datoteko"}
                Dim objItem As New ToolStripMenuItem(Prevodi._Prevedi(s))
                objItem.Tag = objStrip.Items.Count + 1
                AddHandler objItem.Click, AddressOf _objDatotekeDGVMouseClick
                objStrip.Items.Add(objItem)
            Next
            If _objDatotekeDGV.ContextMenuStrip IsNot Nothing Then _objDatotekeDGV.ContextMenuStrip.Dispose()
            _objDatotekeDGV.ContextMenuStrip = objStrip
        End If
    End Sub

    Private Sub _objDatotekeDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sKljuc As String = mDic._VAR(_KljucPolje(), Me) & ""
        Dim sDatoteka As String = ""
        If sKljuc = "" Then Exit Sub
        If _objDatotekeDGV.CurrentRow IsNot Nothing Then sDatoteka = _objDatotekeDGV.CurrentRow.Cells("FILE").Value.ToString
        Try
            Select Case CType(DirectCast(sender, ToolStripMenuItem).Tag, Integer)
                Case 1
                    Using d As New OpenFileDialog
                        If d.ShowDialog(Me) = DialogResult.OK Then
                            If _DatotekeKljuc() = "STRANKA" Then
                                ExportFileSQL_KNJ._SaveDocumentToSQLServer(d.FileName, sKljuc)
                            Else
                                ExportFileSQL_KNJ._SaveDocumentToSQLServer(d.FileName, "", sKljuc)
                            End If
                        End If
                    End Using
                Case 2
                    ' A file still at its stored path opens there; otherwise its stored bytes are
                    ' written to a temporary file that the shell opens.
                    If sDatoteka = "" Then Exit Sub
                    ExportFileSQL_KNJ._PreberiFileIzSQLServer(IO.Path.Combine(IO.Path.GetTempPath, sDatoteka), _objDatotekeDGV.CurrentRow.Cells("PATH").Value.ToString, True, sDatoteka)
                Case 3
                    If sDatoteka = "" Then Exit Sub
                    If mDic._MojMsg(Prevodi._Prevedi("Ali res brišem datoteko ") & sDatoteka & "?", "Brisanje", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "") = DialogResult.Yes Then
                        Using h As New HDABase("P", 120)
                            _SqlKljuc(h, "DELETE FROM DATOTEKE_BINARY WHERE " & _DatotekeKljuc() & "=@k AND [FILE]=@f", sKljuc, sDatoteka)
                        End Using
                    End If
            End Select
            _NaloziDatoteke()
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

#End Region 'DATAGRID for Datoteke

    ''' <summary>
    ''' The document grids' "Predogled" item opens the current row's document (STEVILKA) of its
    ''' table in the record form, without saving or deleting.
    ''' </summary>
    Private Sub _Predogled(ByVal dgv As DataGridView, ByVal sTabela As String)
        If dgv IsNot Nothing AndAlso dgv.CurrentRow IsNot Nothing Then
            _Sifget(sTabela, "STEVILKA", Me, dgv.CurrentRow.Cells("STEVILKA").Value.ToString, False, False, "", True)
        End If
    End Sub
    Private Sub _objRacuniDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objRacuniDGV, "NRACUN")
    End Sub
    Private Sub _objPredracuniDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objPredRacuniDGV, "PREDRACUN")
    End Sub
    Private Sub _objdOBAVNICEDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objDobavniceDGV, "DOBAVNICA")
    End Sub
    Private Sub _objPonudbeDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objPonudbeDGV, "PONUDBA")
    End Sub
    Private Sub _objNalogDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objNalogDGV, "NALOG")
    End Sub
    Private Sub _objIzdajaMDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objIzdajaMDGV, "IZDAJA")
    End Sub
    Private Sub _objIzdajaPDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objIzdajaPDGV, "IZDAJAPRO")
    End Sub
    Private Sub _objPrejemBDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objPrejemBDGV, "PREJEM")
    End Sub
    Private Sub _objPrejemPDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objPrejemPDGV, "PREJEMPRO")
    End Sub
    Private Sub _objPrejemMDGVMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _Predogled(_objPrejemMDGV, "PREJEMM")
    End Sub

    Private Sub _pregled(ByVal _sIme As String)
        PreglediProcedure._pregled(_sIme)
    End Sub

End Class
