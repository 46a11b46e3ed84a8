' Helpers for Windows Forms screens whose layout and content come from the database. They format
' numbers without parentheses and build group boxes from layout rows. They move a BindingSource to
' a value in the grid's sorted column by binary search, copy exchange rates from an XML feed into
' the TECAJ table, and show a modal help window filled with stored RTF. The database methods each
' open their own HDABase inside Using and build SQL by concatenation with single quotes doubled,
' so no method hands state to another. The search needs the grid sorted on the column being
' searched.
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Globalization

Partial Module mDic


    ''' <summary>
    ''' Negatives keep a minus sign because parentheses are switched off, while leading zero and
    ''' digit grouping follow regional settings; 1234.5 with 2 decimals gives 1234.50 plus the
    ''' culture's group separator. With no declared return type the result comes back as Object.
    ''' </summary>
    Public Function _FormatNumber(_nStevilo As Object, _nStDecMest As Int32)
        Return FormatNumber(_nStevilo, _nStDecMest, TriState.UseDefault, TriState.False, TriState.UseDefault)
    End Function

    Public Sub _Nalozi_Frame(ByVal _sTip As String, ByVal _sTabela As String, _objForma As System.Windows.Forms.Form, Optional ByVal _sTipFr As String = "", Optional ByRef _objPanel As Panel = Nothing)
        Dim jc As System.Windows.Forms.GroupBox
        Dim _nLeft As Int32
        Dim _nTop As Int32
        Dim _nHeight As Int32
        Dim _nWidth As Int32
        Dim _nVisina As Int32

        Dim _arrList As New ArrayList
        Try
            Using _HDA As HDABase = New HDABase("D", 120)
                ' Layout rows are filtered on TIP equal to the trimmed _sTipFr and read in ZAPST
                ' order, so boxes are added, and get TabIndex values, in that order.
                _HDA._sSQL = "SELECT * FROM " & Trim(_sTabela) & " WHERE TIP='" & Replace(Trim(_sTipFr), "'", "''") & "' ORDER BY ZAPST"
                _HDA._FillDataReader()

                jc = Nothing
                _nVisina = 0
                If _HDA._objDataReader.HasRows = True Then
                    While _HDA._objDataReader.Read
                        jc = New System.Windows.Forms.GroupBox
                        ' A zero in LEFT, top, height or width selects a default of 50, 13, 100 or
                        ' 600 before scaling.
                        If _HDA._objDataReader("LEFT") = 0 Then
                            _nLeft = 50
                        Else
                            _nLeft = _HDA._objDataReader("LEFT")
                        End If

                        If _HDA._objDataReader("top") = 0 Then
                            _nTop = 13
                        Else
                            _nTop = _HDA._objDataReader("top")
                        End If

                        If _HDA._objDataReader("height") = 0 Then
                            _nHeight = 100
                        Else
                            _nHeight = _HDA._objDataReader("height")
                        End If

                        If _HDA._objDataReader("width") = 0 Then
                            _nWidth = 600
                        Else
                            _nWidth = _HDA._objDataReader("width")
                        End If

                        ' Position and size are multiplied by AppVars._gnVelikostFonta; a row with
                        ' LEFT 0 and a factor of 2 lands at x = 50 × 2 = 100.
                        jc.Location = New System.Drawing.Point(_nLeft * AppVars._gnVelikostFonta, _nTop * AppVars._gnVelikostFonta)
                        jc.Height = _nHeight * AppVars._gnVelikostFonta
                        jc.Width = _nWidth * AppVars._gnVelikostFonta
                        jc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                        ' Every box gets the same Name, so a lookup by name cannot tell them
                        ' apart.
                        jc.Name = "FrameBox"
                        ' TabIndex is one more than the control count of the target container,
                        ' read before this box is added.
                        If _objPanel Is Nothing Then
                            jc.TabIndex = _objForma.Controls.Count + 1
                        Else
                            jc.TabIndex = _objPanel.Controls.Count + 1
                        End If

                        jc.TabStop = False
                        jc.Text = _Prevedi(_HDA._objDataReader("oPIS").ToString)
                        If _objPanel Is Nothing Then
                            _objForma.Controls.Add(jc)
                        Else
                            _objPanel.Controls.Add(jc)
                        End If

                    End While
                End If

            End Using
        Catch ex As Exception
            ' Errors are only logged; boxes added before the failing row stay in the container.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            jc = Nothing
        End Try
    End Sub

    Sub _IxdeRoSEEK(ByVal bs As System.Windows.Forms.BindingSource, ByVal Isci As String, ByVal _objDataGridview As System.Windows.Forms.DataGridView)
        ' http://www.developerfusion.com/article/2365/powerful-search-library/4/
        ' NUJNO JE PREJ NEKAJ SORTIRATI PO STOLPCU KI GA ISCES (PA NAJ BO TO EDINI SORTIRANI STOLPEC !!!)
        ' ce stevilka NE najde toÄno tisto stevilko, pozicionira izqjem na drugo stevilko ki je veÄja - tako kaj se zgodi samo ce stevilka ni najdena
        ' ce is stevilka izpolni UREDU tocna

        ' ce datum nima datuma od-do, se potem najde mesto ki se razlikuje samo v dnevu
        Dim cSortUredu As String = _objDataGridview.SortOrder.ToString.ToUpper
        Dim lo As Long
        Dim li As Long
        Dim L As Long
        Dim o2, o1 As Object
        Dim _bIshi As Boolean
        Dim drvVrstica As DataRowView
        Dim _sPoljeSort As String

        ' Without a sorted column there is no direction to search in, so the user is told to sort
        ' first and nothing moves.
        If _objDataGridview.SortOrder.ToString = "None" Then
            MsgBox("NAJPREJ SORTIRAJ STOLPEC", MsgBoxStyle.Critical, "NAPAKA")
            Exit Sub
        End If
        ' Isci is compared with this column's values in the BindingSource's row order, which has
        ' to follow the same direction as the grid's sort.
        _sPoljeSort = _objDataGridview.SortedColumn.Name

        _bIshi = True
        ' Empty search text just selects the first row.
        If Isci = "" Then
            bs.MoveFirst()
            Exit Sub
        End If

        lo = 0
        li = bs.Count - 1
        ' An empty list gives li = -1 and the search stops before probing.
        If li = -1 Then		' to je v primeru da se nima vrstic
            Exit Sub
        End If

        ' Ascending 10,20,30,40,50 searching 35: probe 2 (30) sets lo=2, probe 3 (40) sets li=3,
        ' the adjacent bounds collapse to 3, probe 3 again, loop ends and row 40, the next larger
        ' value, is selected.
        Do While (li <> lo)
            ' With adjacent bounds the half-width is 0 and the probe would repeat lo; collapsing
            ' onto li when ascending, or lo when descending, picks the larger neighbour and ends
            ' the loop after this probe.
            If (cSortUredu = "DESCENDING" And Int((li - lo) / 2) = 0) Then
                li = lo
            End If
            If (cSortUredu = "ASCENDING" And Int((li - lo) / 2) = 0) Then
                lo = li
            End If

            ' VB "/" yields a Double, and Int floors it to get the midpoint offset.
            L = lo + Int((li - lo) / 2)
            bs.Position = L
            drvVrstica = bs(L)

            ' Strings are uppercased so case is ignored. Non-date text becomes a fixed fallback
            ' date and non-numeric text becomes 0. CBool throws on text it cannot convert to a
            ' Boolean.
            Select Case _objDataGridview.SortedColumn.ValueType.Name
                Case "String", "Memo"
                    o2 = drvVrstica(_sPoljeSort).ToString.ToUpper
                    o1 = Isci.ToUpper
                Case "Boolean"
                    o2 = JeNul(drvVrstica(_sPoljeSort), False)
                    o1 = CBool(Isci)
                Case "DateTime"
                    o2 = JeNul(drvVrstica(_sPoljeSort), #1/3/1900#)
                    o1 = CDate(IIf(IsDate(Isci), Isci, #1/3/1900#))
                Case Else
                    o2 = CDbl(JeNul(drvVrstica(_sPoljeSort), 0))
                    o1 = CDbl(IIf(IsNumeric(Isci), Isci, "0"))
            End Select


            ' Bounds move onto the probed row itself, not past it. A larger search value raises lo
            ' when ascending and lowers li when descending, and equality collapses both onto the
            ' row.
            Select Case _objDataGridview.SortedColumn.ValueType.Name
                Case "String", "Memo"
                    ' String.Compare uses the current culture's ordering.
                    If (String.Compare(o1, o2) > 0) Then
                        If (cSortUredu = "ASCENDING") Then
                            lo = bs.Position
                        Else
                            li = bs.Position
                        End If
                    ElseIf (String.Compare(o1, o2) < 0) Then
                        If (cSortUredu = "ASCENDING") Then
                            li = bs.Position
                        Else
                            lo = bs.Position
                        End If
                    Else
                        li = bs.Position
                        lo = li
                    End If
                Case "Boolean"
                    If (CBool(o1).CompareTo(CBool(o2)) > 0) Then
                        If (cSortUredu = "ASCENDING") Then
                            lo = bs.Position
                        Else
                            li = bs.Position
                        End If
                    ElseIf (CBool(o1).CompareTo(CBool(o2)) < 0) Then
                        If (cSortUredu = "ASCENDING") Then
                            li = bs.Position
                        Else
                            lo = bs.Position
                        End If
                    Else
                        li = bs.Position
                        lo = li
                    End If
                Case "DateTime"
                    If (CDate(o1) > CDate(o2)) Then
                        If (cSortUredu = "ASCENDING") Then
                            lo = bs.Position
                        Else
                            li = bs.Position
                        End If
                    ElseIf (CDate(o1) < CDate(o2)) Then
                        If (cSortUredu = "ASCENDING") Then
                            li = bs.Position
                        Else
                            lo = bs.Position
                        End If
                    Else
                        li = bs.Position
                        lo = li
                    End If
                Case Else
                    ' Both values are Doubles held in Object variables, so the comparison is
                    ' late-bound.
                    If (o1 > o2) Then
                        If (cSortUredu = "ASCENDING") Then
                            lo = bs.Position
                        Else
                            li = bs.Position
                        End If
                    ElseIf (o1 < o2) Then
                        If (cSortUredu = "ASCENDING") Then
                            li = bs.Position
                        Else
                            lo = bs.Position
                        End If
                    Else
                        li = bs.Position
                        lo = li
                    End If
            End Select

            If li - lo = 0 Then
                If _bIshi = True Then	' DA POTEM ŠE ENKRAT NARED ZA KONEC - DA BI SE TUDI ZADNJA PRIMERJALA !
                    _bIshi = False
                Else
                    Exit Do
                End If

            End If
        Loop

        ' li is the matched row or, for an unmatched value, the row the collapsed bounds settled
        ' on.
        bs.Position = li

    End Sub

    Public Sub _TecajiINTERNET()

        Dim oDic As New System.Xml.XmlDataDocument
        Dim _aDNodes As XmlNodeList
        Dim oElement As XmlNode
        Dim _I, j As Int32
        Dim dDatum As Date
        Dim cOznakaValutaINTERNET As String
        Dim cVrednostTeca As String
        Dim cEuroteca As String
        Dim oDtVAL As New System.Data.DataTable
        Dim myRowsVAL() As DataRow

        cEuroteca = "1"

        ' The wait form is shown and DoEvents lets it paint before the blocking XML load.
        Pocakaj.Text = "Odpiram povezavo z Banko Slovenije..."
        Pocakaj.Show()
        Try
        Application.DoEvents()
        oDic.Load(My.Settings.TecajnicaURL)
        ' Each "tecajnica" element carries a datum attribute and one child per currency with an
        ' oznaka attribute and the rate as text.
        _aDNodes = oDic.GetElementsByTagName("tecajnica")
        Pocakaj.Text = "Nalagam tečaje..."
        Application.DoEvents()

        Using _HDA As HDABase = New HDABase("P", 120)
            _HDA._sSQL = "SELECT * FROM VALUTA "
            _HDA._FillDataTable(oDtVAL)
            For _I = 0 To _aDNodes.Count - 1
                dDatum = CDate(_aDNodes.Item(_I).Attributes("datum").Value)
                ' Only dates whose year equals _MyYear for today, or one less, are stored.
                If Year(dDatum) = _MyYear(Now.Date) Or Year(dDatum) = _MyYear(Now.Date) - 1 Then
                    oElement = _aDNodes.Item(_I)
                    For j = 0 To oElement.ChildNodes.Count - 1
                        cOznakaValutaINTERNET = oElement.ChildNodes(j).Attributes("oznaka").Value

                        ' Currencies with no matching IMEVAL row in VALUTA are skipped.
                        myRowsVAL = oDtVAL.Select("IMEVAL='" & Replace(cOznakaValutaINTERNET, "'", "''") & "'")
                        If myRowsVAL.Length > 0 Then
                            cVrednostTeca = oElement.ChildNodes(j).InnerText
                            ' The comma becomes a dot and the value is reparsed in invariant
                            ' culture, so "1,0856" is written as the SQL literal 1.0856; text
                            ' still unparsable throws FormatException and ends the import.
                            cVrednostTeca = Replace(cVrednostTeca, ",", ".")
                            cVrednostTeca = Decimal.Parse(cVrednostTeca, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                            ' Deleting that currency and date first lets a rerun replace the rate
                            ' rather than add a second row.
                            _HDA._sSQL = "DELETE FROM TECAJ WHERE DEVIZA='" & Replace(cOznakaValutaINTERNET, "'", "''") & "' AND DATUM=" & _PretvoriV_SQLDatum(dDatum, False)
                            _HDA._ExecuteStoredProcedure()
                            ' Values are positional, so the insert relies on TECAJ's column order:
                            ' currency, the constant 1, date, rate.
                            _HDA._sSQL = "INSERT INTO TECAJ VALUES( '" & Replace(cOznakaValutaINTERNET, "'", "''") & "'," & cEuroteca & "," & _PretvoriV_SQLDatum(dDatum, False) & "," & cVrednostTeca & ")"
                            _HDA._ExecuteStoredProcedure()
                        End If
                    Next
                End If
            Next
        End Using
        oDic = Nothing

        Finally
        ' With no Catch an error reaches the caller, but the wait form is still closed and
        ' released.
        Pocakaj.Close()
        Pocakaj.Dispose()
        Pocakaj = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the shared RTF form from the POMOCDIC layout rows, looks up help text by program
    ''' type, form and object, and shows it modally.
    ''' </summary>
    Public Sub _Pomoc(_cTipPrograma As String, _cForma As String, _cObjekt As String)
        Dim cText As String
        Dim _objPomoc As New SplosnaRTF
        _objPomoc._sTabelaDic = "POMOCDIC"
        _objPomoc.Width = 900
        _objPomoc.Height = 420

        ' Text controls go into the upper panel and buttons into the lower one before
        ' _Preusmeritve is called on the form.
        _Nalozi_HiText("P_HiText", "POMOCDIC", _objPomoc, False, Nothing, _objPomoc._objPanelZgornji, Nothing)
        _Nalozi_Command("P_Button", "POMOCDIC", _objPomoc, Nothing, _objPomoc._objPanelSpodnji)
        _objPomoc._Preusmeritve()

        _objPomoc.Text = _Prevedi("Pomoč")
        _objPomoc._objTS.Visible = False
        ' The "_SKUPNOF1" object gets a taller window, 690 instead of 420.
        If _cObjekt = "_SKUPNOF1" Then _objPomoc.Height = 690
        Dim oTablePomoc As New DataTable
        Using _HDA As HDABase = New HDABase("D", 120)
            _HDA._sSQL = "select PomocRTF from PomocTXT where  TipPrograma='" & Replace(_cTipPrograma, "'", "''") & "' and Forma='" & Replace(_cForma, "'", "''") & "' and Objekt='" & Replace(_cObjekt, "'", "''") & "'"
            _HDA._FillDataTable(oTablePomoc)
        End Using
        ' Text is passed to the form only when exactly one row matches; with none or several, the
        ' dialog opens without it.
        If oTablePomoc.Rows.Count = 1 Then
            ' imamo pomoc 
            cText = JeNul(oTablePomoc.Rows(0)("PomocRTF"), "")
            _VAR("KONEC", _objPomoc, cText)
        End If

        ' ShowDialog blocks until the user closes the window, after which the form and table are
        ' released.
        _objPomoc.ShowDialog()
        _objPomoc.Dispose()
        _objPomoc.Close()
        _objPomoc = Nothing
        oTablePomoc.Dispose()
        oTablePomoc = Nothing

    End Sub


End Module
