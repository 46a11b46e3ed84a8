''' <summary>
''' Dictionary reports: the conditions form over the dictionary table, the work tables the report
''' needs, the layout by HiBrowseIzpisPoDICu and the preview.
''' </summary>
Module PreglediProcedure

    Public Function ABS(ByVal _nVrednost As Decimal) As Decimal
        Return Math.Abs(_nVrednost)
    End Function

    ''' <summary>
    ''' Runs the report _sImeDic: asks its conditions, builds its PQ queries and PT tables and the
    ''' work table of the program routine that belongs to it, lays out the rows and shows them.
    ''' </summary>
    Public Sub _pregled(ByVal _sImeDic As String)
        Dim _Pg As New PreglediPogoji
        Try
            _Pg._sTabelaDic = _sImeDic
            _Pg.Tag = "PREKINI"
            _Pg._Azuriraj()
            _PrivzeteVrednostiHiText(_sImeDic, _Pg)
            _Pg.ShowDialog()
            If Replace(_Pg.Tag.ToString.ToUpper, "&", "") <> "NAPREJ" Then
                _Pg.Dispose()
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            _Naredi_Qdef(_sImeDic, _Pg, Nothing, "")
            _Naredi_TabDef(_sImeDic, _Pg, Nothing)
            ' Reports over a per-user work table that a program routine fills.
            Select Case _sImeDic.ToUpper
                Case "P_ODBDDVTXT" : Knjigovodstvo._TabODBDDVTXT(_Pg)
                Case "P_OBRDDVTXT" : Knjigovodstvo._TabOBRDDVTXT(_Pg)
                Case "P_PMTZVALUTACIJO" : Knjigovodstvo._TabPMTZVALUTACIJO(_Pg)
                Case "P_IZPBILANCE" : Knjigovodstvo.knj_IzracunKreiraneBilance(_Pg)
                Case "P_DDVIZP" : Knjigovodstvo._KontroleDDV08(_Pg)
            End Select

            Dim _objIzpis As HiBrowseIzpisPoDICu = _IzpisiPregled(_sImeDic, _Pg)
            Cursor.Current = Cursors.Default
            If _objIzpis Is Nothing Then Exit Sub

            Dim _objPreview As New HiBrowsePreview
            _objPreview._sOrientation = _objIzpis._sOrientation
            _objPreview.MdiParent = _MDIParent
            _objPreview._objPogForm = _Pg
            _objPreview._sOpisPregleda = _Pg.Text
            _objPreview._sTabelaDic = _sImeDic
            _objPreview._objVrsticaDT = _objIzpis._objVrsticaDT
            _objPreview._bTopMargine = True
            _objPreview._objMojDT = _objIzpis._objHiBrowseDT
            _objPreview.Show()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the report: HEADER1 on the first page, VRSTICA for each data row (PTV_ITERACIJA),
    ''' KONEC after the last one, FOOTER at the foot of every page and HEADERN at the top of every
    ''' further page. The header row (#field#) is the PTH_ITERACIJA row, else the PTP_ITERACIJA one;
    ''' !PAR1 is the page number. Nothing when the printer settings are missing.
    ''' </summary>
    Public Function _IzpisiPregled(ByVal _sImeDic As String, ByVal _Pg As PreglediPogoji) As HiBrowseIzpisPoDICu
        Dim iz As New HiBrowseIzpisPoDICu
        iz._sTabela = _sImeDic
        iz._objPogForma = _Pg
        iz._objHiBrowseDT = New DataTable
        ' Landscape when the form row of the dictionary asks for it.
        Dim _objFormaDT As New DataTable
        _MyFillDataTable(_objFormaDT, "D", "select * from " & _sImeDic & " where tip='P_Forma'", 120)
        If _objFormaDT.Rows.Count > 0 AndAlso _objFormaDT.Columns.Contains("orientacija") Then
            If JeNul(_objFormaDT.Rows(0)("orientacija"), "").ToString.ToUpper = "LEZECE" Then iz._sOrientation = "LEZECE"
        End If
        iz._Inicializacija()
        If iz._objHiBrowseDT.Columns.Count = 0 Then Return Nothing

        If iz._objEnRecordDT.Rows.Count > 0 Then
            iz._objGlavaDR = iz._objEnRecordDT.Rows(0)
        ElseIf iz._objProgInfDT.Rows.Count > 0 Then
            iz._objGlavaDR = iz._objProgInfDT.Rows(0)
        End If
        Dim _objZadnjiDR As DataRow = iz._objGlavaDR
        If iz._objVrsticaDT.Rows.Count > 0 Then _objZadnjiDR = iz._objVrsticaDT.Rows(0)
        Dim _nNoga As Single = iz._IzpisiPoDicu("FOOTER", _objZadnjiDR, "1", _bBrezIzpisa:=True)

        iz._IzpisiPoDicu("HEADER1", _objZadnjiDR, "1")
        For Each dr As DataRow In iz._objVrsticaDT.Rows
            _PrelomStrani(iz, dr, iz._IzpisiPoDicu("VRSTICA", dr, iz._nCurrPage.ToString, _bBrezIzpisa:=True), _nNoga)
            iz._IzpisiPoDicu("VRSTICA", dr, iz._nCurrPage.ToString)
            _objZadnjiDR = dr
        Next
        _PrelomStrani(iz, _objZadnjiDR, iz._IzpisiPoDicu("KONEC", _objZadnjiDR, iz._nCurrPage.ToString, _bBrezIzpisa:=True), _nNoga)
        iz._IzpisiPoDicu("KONEC", _objZadnjiDR, iz._nCurrPage.ToString)
        If _nNoga > 0 Then
            iz._nKjesmoY = iz._nDolStrani - _nNoga
            iz._IzpisiPoDicu("FOOTER", _objZadnjiDR, iz._nCurrPage.ToString)
        End If
        Return iz
    End Function

    ''' <summary>Starts a new page when _nVisina no longer fits above the footer.</summary>
    Private Sub _PrelomStrani(ByVal iz As HiBrowseIzpisPoDICu, ByVal dr As DataRow, ByVal _nVisina As Single, ByVal _nNoga As Single)
        If iz._nKjesmoY + _nVisina + _nNoga <= iz._nDolStrani Or iz._objHiBrowseDT.Select("Page=" & iz._nCurrPage & " and Status='VRSTICA'").Length = 0 Then Exit Sub
        If _nNoga > 0 Then
            iz._nKjesmoY = iz._nDolStrani - _nNoga
            iz._IzpisiPoDicu("FOOTER", dr, iz._nCurrPage.ToString)
        End If
        iz._nCurrPage += 1
        iz._nKjesmoY = iz._nRobZgoraj
        iz._nKjeSmoX = iz._nRobLevi
        iz._IzpisiPoDicu("HEADERN", dr, iz._nCurrPage.ToString)
    End Sub

    ''' <summary>
    ''' Puts the defaults of the dictionary's P_HiText rows that name the working year or the user
    ''' (&lt;&lt;LETOGK&gt;&gt;, &lt;&lt;LETODK&gt;&gt;, &lt;&lt;_gsLetoGK&gt;&gt;, &lt;&lt;UPORABNIK&gt;&gt;)
    ''' into the form's fields, after the fields were cleared.
    ''' </summary>
    Public Sub _PrivzeteVrednostiHiText(ByVal _sTabelaDic As String, ByVal _objForma As Form)
        Dim dt As New DataTable
        _MyFillDataTable(dt, "D", "select * from " & _sTabelaDic & " where tip='P_HiText'", 120)
        If Not dt.Columns.Contains("defaultvrednost") Then Exit Sub
        For Each c As Control In _objForma.Controls.Find("HiText", True)
            Dim t As HiText = CType(c, HiText)
            For Each r As DataRow In dt.Select("datafield='" & Replace(t._sDataField & "", "'", "''") & "'")
                Dim s As String = r("defaultvrednost").ToString
                If s.Contains("<<") Then
                    s = Replace(s, "<<_gsLetoGK>>", Right(AppVars._gsLetoGK, 2), , , CompareMethod.Text)
                    s = Replace(s, "<<LETOGK>>", AppVars._gsLetoGK, , , CompareMethod.Text)
                    s = Replace(s, "<<LETODK>>", AppVars._gsLetoDK, , , CompareMethod.Text)
                    t._Vsebina = Replace(s, "<<UPORABNIK>>", AppVars._gsUporabnik, , , CompareMethod.Text)
                End If
            Next
        Next
    End Sub
End Module
