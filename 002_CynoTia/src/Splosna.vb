''' <summary>
''' The dialog built at run time from a dictionary table (_sTabelaDic): fields in the upper panel,
''' buttons in the lower panel. A pressed button leaves its Slovene caption (without "&") in Tag and
''' closes the dialog. The other dictionary forms inherit this one.
''' </summary>
Public Class Splosna

    Public _sTabelaDic As String = ""

    ''' <summary>
    ''' Size and title from the first row of tip _sTip (P_Forma, F4_Forma, ...). A size larger than
    ''' the main window is cut to 50 less than it. Returns False when there is no such row.
    ''' </summary>
    Public Function _Azuriraj_SAMOForma(ByVal _sTip As String) As Boolean
        Using _hDa As New HDABase("D", 120)
            _hDa._sSQL = "select * from " & _sTabelaDic & " where tip=@tip"
            _hDa._InitializeCommand()
            _hDa._AddParameter("@tip", "NVARCHAR", -1, _sTip)
            _hDa._FillDataReaderParam()
            If Not _hDa._objDataReader.Read Then Return False
            Me.Width = IIf(_hDa._objDataReader.Item("Width") > _MDIParent.Width, _MDIParent.Width - 50, _hDa._objDataReader.Item("Width"))
            Me.Height = IIf(_hDa._objDataReader.Item("Height") > _MDIParent.Height, _MDIParent.Height - 50, _hDa._objDataReader.Item("Height"))
            Me.Text = _Prevedi(_hDa._objDataReader.Item("opis").ToString)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Builds the whole dialog from _sTabelaDic: the P_Forma row (else F4_Forma) for size and title,
    ''' then P_HiText (else F4_Polje), every P_CheckBoxN and P_RadioButtonN group, P_Combo and
    ''' Dok_Combo, and P_Button (else F4_Button). Fields are then reset to their defaults and the
    ''' buttons wired.
    ''' </summary>
    Public Overridable Sub _Azuriraj()
        Dim _aTipi As New List(Of String)
        Dim _dtTipi As New DataTable
        Try
            If Not _Azuriraj_SAMOForma("P_Forma") Then _Azuriraj_SAMOForma("F4_Forma")
            Using _hDa As New HDABase("D", 120)
                _hDa._sSQL = "select distinct tip from " & _sTabelaDic & " order by tip"
                _hDa._FillDataTable(_dtTipi)
            End Using
            For Each _dr As DataRow In _dtTipi.Rows
                _aTipi.Add(_dr(0).ToString.ToUpper)
            Next
            _Nalozi_HiText(IIf(_aTipi.Contains("P_HITEXT") Or Not _aTipi.Contains("F4_POLJE"), "P_HiText", "F4_Polje"), _sTabelaDic, Me, False, Nothing, _objPanelZgornji, Nothing)
            For Each _dr As DataRow In _dtTipi.Rows
                ' A group's frame row is named like its boxes with "GroupBox" before the number.
                If UCase(_dr(0)) Like "P_CHECKBOX#*" Then _Nalozi_Check(_dr(0), _sTabelaDic, Me, "P_CheckBoxGroupBox" & Mid(_dr(0), 11), _objPanelZgornji)
                If UCase(_dr(0)) Like "P_RADIOBUTTON#*" Then _Nalozi_Option(_dr(0), _sTabelaDic, Me, "P_RadioButtonGroupBox" & Mid(_dr(0), 14), _objPanelZgornji)
            Next
            If _aTipi.Contains("P_COMBO") Then _Nalozi_Combo("P_Combo", _sTabelaDic, Me, _objPanelZgornji)
            If _aTipi.Contains("DOK_COMBO") Then _Nalozi_Combo("Dok_Combo", _sTabelaDic, Me, _objPanelZgornji)
            _Nalozi_Command(IIf(_aTipi.Contains("P_BUTTON") Or Not _aTipi.Contains("F4_BUTTON"), "P_Button", "F4_Button"), _sTabelaDic, Me, Nothing, _objPanelSpodnji)
            _Pocisti_Hitext(Me)
            _Preusmeritve()
        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

    ''' <summary>
    ''' Wires every generated button (Name "Button") to _GumbKlik. A second call adds no second
    ''' handler. A Konec/Prekini button also answers Esc.
    ''' </summary>
    Public Sub _Preusmeritve()
        For Each _objGumb As Button In Me.Controls.Find("Button", True).OfType(Of Button)()
            RemoveHandler _objGumb.Click, AddressOf _Gumb_Click
            AddHandler _objGumb.Click, AddressOf _Gumb_Click
            If _objGumb.DialogResult = DialogResult.Cancel Then Me.CancelButton = _objGumb
        Next
    End Sub

    Private Sub _Gumb_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sNapis As String = _NapisGumba(sender, Me)
        If sNapis IsNot Nothing Then _GumbKlik(sNapis)
    End Sub

    ''' <summary>
    ''' The caption a generated button of frm hands back, in Slovene whatever language it shows, or
    ''' Nothing while a mandatory field is empty (a Cancel button, which closes the form anyway, is
    ''' not checked). SplosnaRTF's buttons hand back the same.
    ''' </summary>
    Friend Shared Function _NapisGumba(ByVal sender As Object, ByVal frm As Form) As String
        If CType(sender, Button).DialogResult <> DialogResult.Cancel AndAlso Not Knjigovodstvo._KontrolaObveznihPolj(sender, frm) Then Return Nothing
        Return Prevodi._Prevedi_VSlo(Replace(CType(sender, Button).Text, "&", ""))
    End Function

    Protected Overridable Sub _GumbKlik(ByVal _sNapis As String)
        Me.Tag = _sNapis
        Me.Close()
    End Sub

End Class
