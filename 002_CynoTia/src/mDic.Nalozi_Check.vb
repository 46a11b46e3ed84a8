' Builds Windows Forms input controls at run time from configuration rows, each fetched with
' HDABase by selecting the rows of a given table whose TIP matches, ordered by ZAPST. Each control
' is placed on the supplied panel or, when none is given, on the form. _Nalozi_Check turns one
' header row into a bold group box and fills it with check boxes built from a second set of rows.
' _Nalozi_Combo pairs a label with a drop-down list for each row. _Nalozi_Dialog puts a "..."
' button beside an existing HiText. Check boxes and combos carry "FORMULA:DATAFIELD" in their Tag,
' and every check box shares the arrow-key handler at the end.
Partial Module mDic
    ''' <summary>
    ''' The group box needs rows for TIPFR: its first row supplies the caption and position, and if
    ''' TIPFR matches no rows nothing is built, even when tip has rows. Errors are logged through
    ''' _HisLog and not rethrown, so the caller gets no control and no exception.
    ''' </summary>
    Public Sub _Nalozi_Check(ByVal tip As String, ByVal tabela As String, ByVal forma As Form, Optional ByVal TIPFR As String = "", Optional ByRef _objPanel As Panel = Nothing)
        Dim _LEFT As Integer
        Dim top As Integer

        Dim _GB As GroupBox
        Dim _CB As CheckBox

        Dim I, j As Integer
        Dim _arrObjCheck As New ArrayList
        ' Widest estimated content width in unscaled units, starting at 3; text width is guessed
        ' as 8.25 units per character.
        Dim _stP As Integer

        ' Accumulates the group box height in unscaled units: 25 for each row without an explicit
        ' top, plus 10 when there are fewer than three rows. Two such rows give 25 + 25 + 10 = 60.
        Dim _objHorizontal As Integer
        Dim _dtChek As New DataTable

        Try
            Using _conn As New HDABase("D", 120)
                ' Only the TIP value has its quotes doubled; the table name goes into the SQL as
                ' given.
                _conn._sSQL = "SELECT * FROM " & Trim(tabela) & " WHERE TIP='" & Replace(Trim(TIPFR), "'", "''") & "' ORDER BY ZAPST"
                _conn._FillDataTable(_dtChek)
            End Using
            Dim _drChk() As DataRow = _dtChek.Select()
            _GB = Nothing
            _CB = Nothing
            If UBound(_drChk) >= 0 Then
                _stP = 3
                If UBound(_drChk) >= 0 Then
                    _GB = New GroupBox
                    ' A zero LEFT or top falls back to 50 and 13, so a row with both at 0 places
                    ' the box at (50, 13) times the font factor.
                    If _drChk(0).Item("LEFT") = 0 Then
                        _LEFT = 50
                    Else
                        _LEFT = _drChk(0).Item("LEFT")
                    End If
                    If _drChk(0).Item("top") = 0 Then
                        top = 13
                    Else
                        top = _drChk(0).Item("top")
                    End If
                    _GB.Location = New System.Drawing.Point(_LEFT * AppVars._gnVelikostFonta, top * AppVars._gnVelikostFonta)
                    _GB.Name = "GroupBox"
                    _GB.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                    If Not _objPanel Is Nothing Then
                        ' TabIndex is one past the number of controls already on the receiving
                        ' container.
                        _GB.TabIndex = _objPanel.Controls.Count + 1
                    Else
                        _GB.TabIndex = forma.Controls.Count + 1
                    End If
                    _GB.TabStop = False
                    _GB.Text = _Prevedi(_drChk(0).Item("oPIS").ToString)
                End If
                _drChk = Nothing
                ' The same table is refilled for the check-box query; Clear drops only the rows,
                ' and the following query selects from the same table.
                _dtChek.Clear()

                Using _conn As New HDABase("D", 120)
                    _conn._sSQL = "SELECT * FROM " & Trim(tabela) & " WHERE TIP='" & Replace(Trim(tip), "'", "''") & "' ORDER BY ZAPST"
                    _conn._FillDataTable(_dtChek)
                End Using

                _drChk = _dtChek.Select()
                I = 0
                j = 0
                ' top and _LEFT are recomputed for every row below, so these starting values only
                ' matter if the loop body is skipped.
                top = 0
                _LEFT = 22
                For _i As Integer = 0 To UBound(_drChk)
                    _CB = New CheckBox
                    _CB.AutoSize = True
                    _CB.Text = _Prevedi(_drChk(_i).Item("oPIS").ToString)
                    _CB.UseVisualStyleBackColor = True
                    If _drChk(_i).Item("defaultvrednost").ToString <> "" Then
                        _CB.Checked = True
                    Else
                        _CB.Checked = False
                    End If
                    ' Rows without a top stack by their running index at 15, 35, 55 and so on,
                    ' each adding 25 to the height. Rows with a top treat it as a 1-based line:
                    ' top 3 gives (2 * 20) + 15 = 55, and left comes from the row or falls back to
                    ' 22.
                    If _drChk(_i).Item("top").ToString = "" OrElse _drChk(_i).Item("top") = 0 Then
                        top = 20 * I + 15
                        _LEFT = 22
                        _objHorizontal = _objHorizontal + 25
                    Else
                        top = ((_drChk(_i).Item("top") - 1) * 20) + 15
                        If _drChk(_i).Item("left").ToString <> "" AndAlso _drChk(_i).Item("left") <> 0 Then
                            _LEFT = _drChk(_i).Item("left")
                        Else
                            _LEFT = 22
                        End If
                        ' Worked example: left 22 and a 10-character caption give 22 + 82.5 =
                        ' 104.5, stored in the Integer as 104 because VB rounds halves to even.
                        If _stP < (_LEFT + (_CB.Text.Length * 8.25)) Then _stP = _LEFT + (_CB.Text.Length * 8.25)
                    End If
                    _CB.Location = New System.Drawing.Point(_LEFT * AppVars._gnVelikostFonta, top * AppVars._gnVelikostFonta)
                    ' The control name is the upper-cased TIP, and the Tag joins the upper-cased
                    ' formula and DATAFIELD with a colon for later lookups.
                    _CB.Name = _drChk(_i).Item("TIP").ToString.ToUpper
                    _CB.Size = New System.Drawing.Size(90, 17)
                    _CB.Tag = _drChk(_i).Item("formula").ToString.ToUpper & ":" & _drChk(_i).Item("DATAFIELD").ToString
                    ' Tab order follows the query order (ZAPST), starting at 1 inside the group
                    ' box.
                    _CB.TabIndex = j + 1
                    _CB.TabStop = True

                    AddHandler _CB.PreviewKeyDown, AddressOf _objCheckCB_PreviewKeyDown
                    _arrObjCheck.Add(_CB)
                    _GB.Controls.Add(_arrObjCheck(I))

                    If _stP < (_LEFT + (_CB.Text.Length * 8.25)) Then _stP = _LEFT + (_CB.Text.Length * 8.25)

                    I = I + 1 : j = j + 1
                Next
                ' Groups with fewer than three boxes get 10 extra units of height.
                If I < 3 Then _objHorizontal = _objHorizontal + 10
                If _GB IsNot Nothing Then
                    _GB.Height = _objHorizontal * AppVars._gnVelikostFonta
                    ' The caption width is also counted, so a long title widens the box.
                    If _stP < (_GB.Text.Length * 8.25) Then _stP = _GB.Text.Length * 8.25

                    ' Estimated widths under 100 are replaced by a fixed 115 units; otherwise the
                    ' estimate is used, for example 104 times the font factor.
                    If _stP < 100 Then
                        _GB.Width = 115 * AppVars._gnVelikostFonta
                    Else
                        _GB.Width = _stP * AppVars._gnVelikostFonta
                    End If
                    If Not _objPanel Is Nothing Then
                        _objPanel.Controls.Add(_GB)
                    Else
                        forma.Controls.Add(_GB)
                    End If
                End If

            End If
        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            _GB = Nothing
            _CB = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reads one set of rows and, for each row, places a blue label (width from sirinaopisa)
    ''' followed by a drop-down (width from sirinavnosa). Unlike the check boxes, positions here are
    ''' not scaled by the font factor. Errors are logged and then rethrown with the original message
    ''' and inner exception.
    ''' </summary>
    Public Sub _Nalozi_Combo(ByVal _sTip As String, ByVal _sTabela As String, ByVal _objForma As Form, Optional ByRef _objPanel As Panel = Nothing)
        Dim _Label As Label
        Dim _ComboBox As ComboBox

        Dim LEFT, top As Integer
        Dim _iHorizontal As Integer
        Dim _stP As Integer

        Dim _arrObjCombo As New ArrayList

        Dim I, j As Integer
        Dim _arrData() As String
        Dim _sData As String
        Dim _dtVnos As New DataTable

        Dim _drCmb As DataRow
        Dim _dtPomo As DataTable

        Try
            Using _conn As New HDABase("D", 120)
                _conn._sSQL = "SELECT * FROM " & Trim(_sTabela) & " WHERE TIP='" & Replace(Trim(_sTip), "'", "''") & "' ORDER BY ZAPST"
                _conn._FillDataTable(_dtVnos)
            End Using

            I = 0 : j = 0
            top = 0 : LEFT = 22

            For Each _drCmb In _dtVnos.Rows
                _Label = New Label
                _Label.AutoSize = False
                _Label.Text = _drCmb("Opis")
                _Label.TextAlign = ContentAlignment.MiddleRight
                _Label.Width = _drCmb("sirinaopisa")
                _Label.Height = 22
                _Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                _Label.ForeColor = Drawing.Color.Blue

                _ComboBox = New ComboBox
                _ComboBox.AutoSize = False
                _ComboBox.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                _ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                _ComboBox.Height = 20
                _ComboBox.BackColor = Color.White

                _dtPomo = New DataTable
                ' c_select holds either SQL containing SELECT, run on the "P" connection, or a
                ' literal list with ';' between entries and '#' between fields. For example,
                ' "1#Yes;2#No" becomes columns ST1 and ST2 with rows (1, Yes) and (2, No); the
                ' first entry fixes the column count.
                _arrData = Split(_drCmb("c_select").ToString, ";")
                If _arrData.Length > 0 Then
                    If _drCmb("c_select").ToString.ToUpper.Contains("SELECT") Then
                        Using _conn As New HDABase("P", 120)
                            _conn._sSQL = _drCmb("c_select").ToString
                            _conn._FillDataTable(_dtPomo)
                        End Using
                    Else
                        _sData = _arrData(0)
                        For _iSt As Integer = 1 To _sData.Split("#").Length
                            _dtPomo.Columns.Add("ST" & _iSt, Type.GetType("System.String"))
                        Next
                        For Each _sData In _arrData
                            _dtPomo.Rows.Add(_sData.Split("#"))
                        Next
                    End If
                End If

                ' The primary key is the column named by the row's formula field, so that column
                ' must exist in either source and hold unique values.
                _dtPomo.PrimaryKey = New DataColumn() {_dtPomo.Columns.Item(_drCmb("formula"))}

                _ComboBox.DataSource = _dtPomo
                ' A fresh BindingContext binds the list before the combo joins a form, so
                ' Items.Count already reflects the rows and the first one can be selected.
                _ComboBox.BindingContext = New BindingContext()
                _ComboBox.DisplayMember = "ST1"

                If _ComboBox.Items.Count > 0 Then
                    _ComboBox.SelectedIndex = 0
                End If

                ' Unpositioned rows use 20 * I + 15. Positioned rows use 22 * (top - 1) + 2 * top,
                ' that is 24 * top - 22, so top 1 gives 2 and top 3 gives 50. Left always comes
                ' from the row.
                If _drCmb("top").ToString = "" OrElse _drCmb("top") = 0 Then
                    top = 20 * I + 15
                    LEFT = _drCmb("left")
                    _iHorizontal = _iHorizontal + 25
                Else
                    top = ((22 * (_drCmb("top") - 1)) + (2 * _drCmb("top")))
                    LEFT = _drCmb("left")
                    If _stP < (LEFT + (_ComboBox.Text.Length * 8)) Then _stP = _stP + (_ComboBox.Text.Length * 8) + 10
                End If

                _Label.Location = New Point(LEFT, top)

                ' The combo starts where the label ends and takes the label's height of 22.
                _ComboBox.Location = New Point(LEFT + _Label.Width, top)
                _ComboBox.Name = _drCmb("TIP").ToString.ToUpper
                _ComboBox.Size = New System.Drawing.Size((_drCmb("sirinavnosa")), _Label.Height)
                _ComboBox.Tag = _drCmb("formula").ToString.ToUpper & ":" & _drCmb("DATAFIELD").ToString
                ' Tab order comes straight from ZAPST rather than a running counter.
                _ComboBox.TabIndex = _drCmb("ZAPST")
                _ComboBox.TabStop = True
                _ComboBox.Enabled = True

                If _stP < _ComboBox.Text.Length * 7 Then _stP = _ComboBox.Text.Length * 7

                If Not _objPanel Is Nothing Then
                    _objPanel.Controls.Add(_ComboBox)
                    _objPanel.Controls.Add(_Label)
                Else
                    _objForma.Controls.Add(_ComboBox)
                    _objForma.Controls.Add(_Label)
                End If

                I = I + 1 : j = j + 1
            Next _drCmb

            If I < 3 Then _iHorizontal = _iHorizontal + 10
        Catch ex As Exception
            _HisLog(ex.ToString, False)
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            _ComboBox = Nothing
            _dtVnos.Dispose()
            _dtVnos = Nothing
            _drCmb = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' For each row, the HiText named by datafield is looked up on forma, even when a panel
    ''' receives the button. A button is then aligned to that HiText's top and height, 2 pixels to
    ''' its right. numberformat (upper-cased) and c_select are passed to the button as _Tip and
    ''' _Filter.
    ''' </summary>
    Public Sub _Nalozi_Dialog(ByVal tip As String, ByVal tabela As String, ByVal forma As Form, Optional ByVal TIPFR As String = "", Optional ByRef _objPanel As Panel = Nothing)
        Dim _Dialog As HiDialogButton
        Dim _HiText As HiText

        Dim _objTop As Integer
        Dim _objLeft As Integer
        Dim _objWidth As Integer
        Dim _objHeight As Integer

        Dim _objHorizontal As Integer

        Dim _arrObjCombo As New ArrayList

        Dim I, j As Integer
        Dim _dtVnos As New DataTable

        Dim _sTag As String
        Try
            Using _conn As New HDABase("D", 120)
                _conn._sSQL = "SELECT * FROM " & Trim(tabela) & " WHERE TIP='" & Replace(Trim(tip), "'", "''") & "' ORDER BY ZAPST"
                _conn._FillDataTable(_dtVnos)
            End Using
            Dim _drDlg As DataRow
            For Each _drDlg In _dtVnos.Rows
                _Dialog = New HiDialogButton
                _Dialog._objHitext = _VrniHitext(_drDlg("datafield"), forma, "HiText")
                _Dialog.Top = _Dialog._objHitext.Top
                _Dialog.Height = _Dialog._objHitext.Height
                ' Width equal to height keeps the button square.
                _Dialog.Width = _Dialog.Height
                _Dialog.Left = _Dialog._objHitext.Left + _Dialog._objHitext.Width + 2
                _Dialog.Text = "..."
                _Dialog._Tip = _drDlg("numberformat").ToString.ToUpper
                _Dialog._Filter = _drDlg("c_select").ToString
                _Dialog.Visible = True
                If IsNothing(_objPanel) Then
                    forma.Controls.Add(_Dialog)
                Else
                    _objPanel.Controls.Add(_Dialog)
                End If
            Next
        Catch ex As Exception
            ' Errors are logged and swallowed, so buttons added before a failing row remain.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub
    ''' <summary>
    ''' Marking Up and Down as input keys lets the check box receive them instead of having them
    ''' handled as focus navigation.
    ''' </summary>
    Public Sub _objCheckCB_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Down Then
            e.IsInputKey = True
        ElseIf e.KeyCode = Keys.Up Then
            e.IsInputKey = True
        End If
    End Sub
End Module
