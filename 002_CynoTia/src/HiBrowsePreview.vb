''' <summary>
''' Shows a laid-out row table (HiBrowseIzpisPoDICu, SifrantPrintanje) page by page, prints it
''' through HiBrowsePrint and exports it through the Exporti_KNJ routines.
''' </summary>
Public Class HiBrowsePreview

    ''' <summary>
    ''' Laid-out table that the preview reads by its Page, CurrentY, MaxHeight, MaxCol, CXCk,
    ''' FontCk, PorCk, Colk and Status columns. The same table is handed on to printing, exports and
    ''' mail.
    ''' </summary>
    Public _objMojDT As DataTable
    ''' <summary>
    ''' Any value starting with "LEZECE" gives a landscape page of 297 × 210 mm. Every other value
    ''' gives portrait.
    ''' </summary>
    Public _sOrientation As String = "POKONCNO"
    Public _objPogForm As PreglediPogoji
    Public _sOpisPregleda As String = ""
    Public _sTabelaDic As String = ""
    Public _objVrsticaDT As DataTable
    Public _bTopMargine As Boolean = True
    Public _sStevilkaDokTmp As String = ""

    ''' <summary>Raised when a cell of the page is clicked.</summary>
    Public Event HBPPCellClick As HBPPCellClickEventHandler

    ''' <summary>
    ''' The current page is 1-based and _Listaj keeps it within 1 to _nMaxStran.
    ''' </summary>
    Private _nStran As Integer = 1
    Private _nMaxStran As Integer = 1
    ''' <summary>
    ''' Zoom factor where 1 means 100%. It scales both the panel size in _Osvezi and the page scale
    ''' in _objStran_Paint.
    ''' </summary>
    Private _nPovecava As Single = 1

    Private ReadOnly Property _bLezece() As Boolean
        Get
            Return _sOrientation.StartsWith("LEZECE")
        End Get
    End Property

    Private Sub HiBrowsePreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If _sOpisPregleda <> "" Then Me.Text = _sOpisPregleda
        ' The last page is the highest Page value. With no table or no rows it stays 1.
        If _objMojDT IsNot Nothing AndAlso _objMojDT.Rows.Count > 0 Then _nMaxStran = JeNul(_objMojDT.Compute("max(Page)", ""), 1)
        ' The re-run button stays enabled only if it already was and there is both a conditions
        ' form and a dictionary table to run again.
        ToolStripButton3.Enabled = ToolStripButton3.Enabled And _objPogForm IsNot Nothing And _sTabelaDic <> ""
        For Each s As String In New String() {"Excel (HTML)", "Excel", "Word RTF tabela", "Word RTF", "Word", "HTML", "PDF", "PDF (ANSI)"}
            ' Every format item shares one handler, which picks the format by the item's text.
            ' These strings must match the Case labels in _Izvozi_Click.
            _objIzvoz.DropDownItems.Add(s, Nothing, AddressOf _Izvozi_Click)
        Next
        ' When "100%" is among the items, selecting it raises SelectedIndexChanged. That sets the
        ' zoom and sizes the page panel for the first time.
        _objPovecavaCB.SelectedItem = "100%"
    End Sub

    Private Sub _Osvezi()
        _objStranLbl.Text = _nStran & " / " & _nMaxStran
        Dim _nPx As Single = _PikslovNaMm()
        ' A4 in millimetres times pixels per millimetre. At 96 dpi and 100% that is 3.78 px/mm, so
        ' a portrait page is about 794 × 1123 px.
        _objStran.Size = New Size(CInt(IIf(_bLezece, 297, 210) * _nPx), CInt(IIf(_bLezece, 210, 297) * _nPx))
        _objStran.Invalidate()
    End Sub

    ''' <summary>Screen pixels to the millimetre of the page at the zoom shown.</summary>
    Private Function _PikslovNaMm() As Single
        Using g As Graphics = _objStran.CreateGraphics
            ' At 96 dpi and 150% zoom this gives 96 / 25.4 × 1.5 ≈ 5.67 pixels per millimetre.
            Return g.DpiX / 25.4F * _nPovecava
        End Using
    End Function

    Private Sub _objStran_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _objStran.Paint
        ' The whole page is drawn: libgdiplus misplaces a partial clip once the page unit changes.
        e.Graphics.ResetClip()
        e.Graphics.PageUnit = GraphicsUnit.Millimeter
        e.Graphics.PageScale = _nPovecava
        ' libgdiplus leaves the page scale out of lines and fills: there the zoom goes into the transform.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.ScaleTransform(_nPovecava, _nPovecava)
        ' Drawn with the default font factor 1, no shift and k = 0. _Besedilo then places text
        ' from this Graphics' own dpi and page scale.
        HiBrowsePrint._NarisiStran(e.Graphics, _objMojDT, _nStran)
    End Sub

    Private Sub _objPovecavaCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objPovecavaCB.SelectedIndexChanged
        ' Val reads the leading number of the text, so "75%" gives 75, which becomes 0.75.
        _nPovecava = Val(_objPovecavaCB.Text) / 100
        _Osvezi()
    End Sub

    Private Sub _Listaj(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objPrva.Click, _objNazaj.Click, _objNaprej.Click, _objZadnja.Click
        If sender Is _objPrva Then _nStran = 1
        If sender Is _objNazaj Then _nStran = Math.Max(1, _nStran - 1)
        If sender Is _objNaprej Then _nStran = Math.Min(_nMaxStran, _nStran + 1)
        If sender Is _objZadnja Then _nStran = _nMaxStran
        _Osvezi()
    End Sub

    Private Sub HiBrowsePreview_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.PageDown Then _Listaj(_objNaprej, e)
        If e.KeyCode = Keys.PageUp Then _Listaj(_objNazaj, e)
    End Sub

    ''' <summary>Finds the row and column under the mouse and raises HBPPCellClick.</summary>
    Private Sub _objStran_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _objStran.MouseClick
        If _objMojDT Is Nothing Then Exit Sub
        Dim _nPx As Single = _PikslovNaMm()
        ' Converts mouse pixels back to page millimetres with the same factor that sized the
        ' panel.
        Dim x As Single = e.X / _nPx, y As Single = e.Y / _nPx
        For Each dr As DataRow In _objMojDT.Select("Page=" & _nStran)
            ' A row is hit when y lies in [CurrentY, CurrentY + MaxHeight). Rows without CurrentY
            ' are skipped.
            If IsDBNull(dr("CurrentY")) OrElse Not (y >= dr("CurrentY") And y < dr("CurrentY") + JeNul(dr("MaxHeight"), 0)) Then Continue For
            Dim _nStolpec As Integer = 0
            For k As Integer = 1 To JeNul(dr("MaxCol"), 0)
                If IsDBNull(dr("CXC" & k)) Then Continue For
                ' The width is FontC field 7 once the bars are removed. The padding semicolons
                ' guarantee that field exists: "Arial;9" gives an empty field, which Val reads as
                ' 0.
                Dim w As Single = Val(Split(Replace(dr("FontC" & k).ToString & ";;;;;;;;", "|", ""), ";")(7))
                Dim x0 As Single = HiBrowsePrint._ZacetekCelice(dr, k, w)
                ' A cell of width 0 matches everything right of its left edge. A later matching
                ' column overwrites an earlier one. The column stays 0 when no cell is hit.
                If x >= x0 And (x < x0 + w Or w = 0) Then _nStolpec = k
            Next
            Dim a As New HBPPCellClickEventArgs
            a._nStran = _nStran
            ' The index is in the whole table, not within the page.
            a._nVrstica = _objMojDT.Rows.IndexOf(dr)
            a._nStolpec = _nStolpec
            a._sVsebina = If(_nStolpec > 0, dr("Col" & _nStolpec).ToString, "")
            a._sStatus = dr("Status").ToString
            a._objDR = dr
            RaiseEvent HBPPCellClick(Me, a)
            ' Only the first row found at that height raises the event.
            Exit For
        Next
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If _objMojDT Is Nothing Then Exit Sub
        Dim p As New HiBrowsePrint
        p._objMojDT = _objMojDT
        p._objBindingSource1.DataSource = _objMojDT
        p._sOrientation = _sOrientation
        p._bVprasaj = True
        ' Printing starts from the page currently shown.
        p._nCurrentPage = _nStran
        p._bTopMargine = _bTopMargine
        p._sTabelaDic = _sTabelaDic
        p._objPogForm = _objPogForm
        p._objVrsticaDT = _objVrsticaDT
        p.Tiskaj()
    End Sub

    ''' <summary>Runs the report again with new conditions.</summary>
    Private Sub ToolStripButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Me.Close()
        ' The preview closes first, then the report is opened again for the same dictionary table.
        PreglediProcedure._pregled(_sTabelaDic)
    End Sub

    Private Sub _Izvozi_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If _objMojDT Is Nothing Then Exit Sub
        ' Base name in the print folder: the dictionary table, or PREGLED followed by the user.
        ' Some formats get their extension added here, the rest receive the bare name.
        Dim _sDat As String = _gsPotDoIzpisov & "\" & IIf(_sTabelaDic <> "", _sTabelaDic, "PREGLED" & _gsUporabnik)
        Try
            Select Case CType(sender, ToolStripItem).Text
                Case "Excel (HTML)" : _CreateExcelFile(_sDat, _objMojDT)
                Case "Excel" : _IzvozExcel(_sDat, _objMojDT, "", 0.76, _sTabelaDic, _objPogForm, _bLezece)
                Case "Word RTF tabela" : _WordRTF_Table(_sDat & ".rtf", _objMojDT, _bLezece)
                Case "Word RTF" : _WordRTF(_sDat & ".rtf", _objMojDT, _bLezece)
                Case "Word" : _IzvozWordPredogled(_sDat, _objMojDT)
                Case "HTML" : _IzvozHTML(_sDat, _objMojDT, "", _bLezece)
                Case "PDF" : _izvozPDF(_sDat & ".pdf", _objMojDT, True, _bLezece)
                Case "PDF (ANSI)" : _izvozPDF_ANSI(_sDat & "_ANSI.pdf", _objMojDT, True, _bLezece)
            End Select
        Catch ex As Exception
            ' Any export exception is caught and handed to _HisLog with its message and full text,
            ' so the preview stays open.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        If _objMojDT Is Nothing Then Exit Sub
        ' The table is sent with the temporary document number, the dictionary table and the
        ' orientation, with this form as the owner.
        Ostalo._Poslji_e_Posta(_objMojDT, _sStevilkaDokTmp, _sTabelaDic, "", "", _sOrientation, Me)
    End Sub

    Private Sub _objZapri_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _objZapri.Click
        Me.Close()
    End Sub
End Class
