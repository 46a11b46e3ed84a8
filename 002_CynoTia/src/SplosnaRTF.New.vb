Partial Public Class SplosnaRTF
    Inherits System.Windows.Forms.Form

    ' The dictionary table of the fields and buttons, and the document the fields belong to.
    Public _sTabelaDic As String = ""
    Public _sStevilkaDok As String = ""
    Public _sOznakaDok As String = ""
    Public _sStevilka As String = ""
    Friend _objPlacilaDGV As DataGridView

    Public Sub New()
        InitializeComponent()
        For Each oFont As Drawing.FontFamily In New Drawing.Text.InstalledFontCollection().Families
            _objTSCBImeFonta.Items.Add(oFont.Name)
        Next
    End Sub

    ''' <summary>
    ''' Size and title of the form from the _sTip row of _sTabelaDic (Width, Height and opis), the
    ''' size scaled by the font factor.
    ''' </summary>
    Public Sub _Azuriraj_SAMOForma(ByVal _sTip As String)
        Using n As New HDABase("D", 120)
            n._sSQL = "SELECT * FROM " & _sTabelaDic & " WHERE tip=@t"
            n._InitializeCommand()
            n._AddParameter("@t", "NVARCHAR", -1, _sTip)
            n._FillDataReaderParam()
            If n._objDataReader.Read Then
                Me.Width = n._objDataReader("Width") * AppVars._gnVelikostFonta
                Me.Height = n._objDataReader("Height") * AppVars._gnVelikostFonta
                Me.Text = Prevodi._Prevedi(n._objDataReader("opis").ToString)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The generated buttons hand their Slovene caption back in Tag ("&amp;" removed) and close the
    ''' form once the mandatory fields are filled; the fields are checked by _MojHiText_Validating.
    ''' </summary>
    Public Sub _Preusmeritve()
        For Each c As Control In Me.Controls.Find("Button", True)
            AddHandler c.Click, AddressOf _Gumb_Click
        Next
        For Each c As Control In Me.Controls.Find("HiText", True)
            AddHandler c.Validating, AddressOf _MojHiText_Validating
        Next
    End Sub

    Private Sub _Gumb_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNapis As String = Splosna._NapisGumba(sender, Me)
        If sNapis Is Nothing Then Exit Sub
        Me.Tag = sNapis
        Me.Close()
    End Sub

End Class
