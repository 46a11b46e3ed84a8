''' <summary>
''' The input field of the dictionary forms: caption, value box (a check box for alignment 2), the
''' "..." button and the description of a code. mDic._Nalozi_HiText builds one for each dictionary
''' row; every lookup finds them by the Name "HiText" (set in the designer half).
''' </summary>
Public Class HiText

    Public Enum Poravnave
        Left = 0
        Right = 1
        CheckBox = 2
        Full = 3
    End Enum

    Public _Index As Integer
    Public _sDataField As String = ""
    Public _sTipStrankePolje As String = ""
    Public _bObvezno As Boolean
    Public _bJePregled As Boolean
    Public _bDovoliNovoSifro As Boolean
    Public _bLblSpodaj As Boolean
    Public _F3Orderby As String = ""
    Public _Select As String = ""
    Public _objSifDT As DataTable
    Public _sRTZamenjava1 As String = ""
    Public _Init As String
    Public _sTmpVsebina As String
    Public _StaraVred As String
    Public _NumberFormat As String = ""
    Public _SteviloDecimalk As Integer
    Public _JeDatum As Boolean
    Public _JeUra As Boolean
    Public _Sifrant As String = ""
    Public _VrniPolje As String = ""
    Public _VrniOpis As String = ""
    Public _originalVisina As Integer

    Private _nPoravnava As Poravnave
    Private _bJeCheckBox As Boolean
    Private _bOmogoceno As Boolean = True
    Private _nNajvecjaDolzina, _nSirinaOpisa, _nSirinaVnosa, _nSirinaOpisaPolja As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>0 text, 1 number (right-aligned), 2 check box, 3 multi-line text.</summary>
    Public Property _Poravnava() As Poravnave
        Get
            Return _nPoravnava
        End Get
        Set(ByVal value As Poravnave)
            _nPoravnava = value
            _uTextBox.TextAlign = If(value = Poravnave.Right, HorizontalAlignment.Right, HorizontalAlignment.Left)
            _uTextBox.Multiline = (value = Poravnave.Full)
            If _uTextBox.Multiline Then _uTextBox.ScrollBars = ScrollBars.Vertical
        End Set
    End Property

    ''' <summary>The check box takes the place of the text box.</summary>
    Public Property _CheckBox() As Boolean
        Get
            Return _bJeCheckBox
        End Get
        Set(ByVal value As Boolean)
            _bJeCheckBox = value
            _uConCheckBox.Visible = value
            _uTextBox.Visible = Not value
        End Set
    End Property

    Public Property _bCheckBox() As Boolean
        Get
            Return _CheckBox
        End Get
        Set(ByVal value As Boolean)
            _CheckBox = value
        End Set
    End Property

    Public Property _Opis() As String
        Get
            Return _ulblOpis.Text
        End Get
        Set(ByVal value As String)
            _ulblOpis.Text = value
        End Set
    End Property

    ''' <summary>The help text, shown as the tool tip of the caption and the value.</summary>
    Public Property _Pomoc() As String
        Get
            Return _uToolTip.GetToolTip(_uTextBox)
        End Get
        Set(ByVal value As String)
            _uToolTip.SetToolTip(_uTextBox, value)
            _uToolTip.SetToolTip(_ulblOpis, value)
        End Set
    End Property

    ''' <summary>The description of the code; "NOV" and "STAR" mark a new or an existing key in SifrantF4.</summary>
    Public Property _OpisSifre() As String
        Get
            Return _ulblOpisSifre.Text
        End Get
        Set(ByVal value As String)
            _ulblOpisSifre.Text = value
        End Set
    End Property

    Public Property _Enabled() As Boolean
        Get
            Return _bOmogoceno
        End Get
        Set(ByVal value As Boolean)
            _bOmogoceno = value
            _uTextBox.Enabled = value
            _uConCheckBox.Enabled = value
            _uGumb.Enabled = value
        End Set
    End Property

    ''' <summary>0 means no limit; it also pads numeric codes in mDic._JeCifraSifra.</summary>
    Public Property _NajvecjaDolzina() As Integer
        Get
            Return _nNajvecjaDolzina
        End Get
        Set(ByVal value As Integer)
            _nNajvecjaDolzina = value
            If value > 0 Then _uTextBox.MaxLength = value
        End Set
    End Property

    Public Property _SirinaOpisa() As Integer
        Get
            Return _nSirinaOpisa
        End Get
        Set(ByVal value As Integer)
            _nSirinaOpisa = value
            _ulblOpis.Width = value
        End Set
    End Property

    Public Property _SirinaVnosa() As Integer
        Get
            Return _nSirinaVnosa
        End Get
        Set(ByVal value As Integer)
            _nSirinaVnosa = value
            _uTextBox.Width = value
        End Set
    End Property

    Public Property _SirinaOpisaPolja() As Integer
        Get
            Return _nSirinaOpisaPolja
        End Get
        Set(ByVal value As Integer)
            _nSirinaOpisaPolja = value
            _ulblOpisSifre.Width = value
        End Set
    End Property

    ''' <summary>
    ''' The value as the field shows it: dates as dd.MM.yyyy (or the field's own "dd.MM.yy" format),
    ''' times as HH:mm, numbers of a field without a code list in _NumberFormat (or with
    ''' _SteviloDecimalk decimals), "True"/"False" for a check box, any other text as given.
    ''' </summary>
    Public Property _Vsebina() As Object
        Get
            If _CheckBox Then Return _uConCheckBox.Checked.ToString
            Return _uTextBox.Text
        End Get
        Set(ByVal value As Object)
            Dim s As String = ""
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then s = value.ToString
            If _CheckBox Then
                _uConCheckBox.Checked = (s <> "" And s <> "0" And s.ToUpper <> "FALSE")
                Exit Property
            End If
            If (_JeDatum Or _JeUra) And s <> "" AndAlso IsDate(value) Then
                If _JeDatum Then
                    s = Format(CDate(value), If(InStr(_NumberFormat, "yy") > 0, _NumberFormat, "dd.MM.yyyy"))
                Else
                    s = Format(CDate(value), If(InStr(_NumberFormat, ":") > 0, _NumberFormat, "HH:mm"))
                End If
            ElseIf _JeStevilo() AndAlso IsNumeric(value) Then
                s = If(_NumberFormat <> "", Format(CDbl(value), _NumberFormat), FormatNumber(value, _SteviloDecimalk))
            End If
            _uTextBox.Text = s
        End Set
    End Property

    Private Function _JeStevilo() As Boolean
        Return _Sifrant = "" And Not _JeDatum And Not _JeUra And InStr(_NumberFormat, "@") = 0 And _
            (_Poravnava = Poravnave.Right Or InStr(_NumberFormat, "0") > 0 Or InStr(_NumberFormat, "#") > 0)
    End Function

    ''' <summary>The code-list table: _Sifrant up to "$"; none when it starts with "_".</summary>
    Private Function _Tabela() As String
        Dim s As String = Split(_Sifrant, "$")(0).Replace("<<RTZAMENJAVA1>>", _sRTZamenjava1)
        Return If(s.StartsWith("_"), "", s)
    End Function

    ''' <summary>
    ''' Looks the code up in _Sifrant by the first _VrniPolje column: _objSifDT gets the row, the
    ''' description the _VrniOpis columns (one a line, a leading "_" joins with a space), and with
    ''' "XNAPOLNI;i;j" the fields with _Index i and j get the columns their own _VrniOpis names.
    ''' A typed numeric code is first padded to _NajvecjaDolzina as the pick list pads it (mDic._JeCifraSifra).
    ''' False only when the code is not in the list. XKEY and BREZVALIDATING fields are not looked up.
    ''' </summary>
    Public Function _NapolniOpis() As Boolean
        Dim aOpis() As String = Split(_VrniOpis.ToUpper, ";")
        If _Tabela() = "" Or _VrniPolje = "" Or aOpis(0) = "XKEY" Or aOpis(0) = "BREZVALIDATING" Then Return True
        Try
            If Trim(_Vsebina) = "" Then
                _OpisSifre = ""
                Return True
            End If
            _Vsebina = _JeCifraSifra(_Vsebina, _NajvecjaDolzina)
            _objSifDT = New DataTable
            Using hda As New HDABase("P", 120)
                hda._sSQL = "SELECT * FROM " & _Tabela() & " WHERE " & Split(_VrniPolje, ";")(0) & "=@vrednost"
                hda._InitializeCommand()
                hda._AddParameter("@vrednost", "NVARCHAR", -1, _Vsebina)
                hda._FillDataTableParm(_objSifDT)
            End Using
            If _objSifDT.Rows.Count = 0 Then
                _OpisSifre = ""
                Return False
            End If
            Dim r As DataRow = _objSifDT.Rows(0)
            Dim sOpis As String = ""
            If aOpis(0) = "XNAPOLNI" Then
                For i As Integer = 1 To aOpis.Length - 1
                    Dim oPolje As HiText = _Vrni_IndexHItext(aOpis(i), FindForm())
                    If oPolje IsNot Nothing Then oPolje._Vsebina = r(oPolje._VrniOpis)
                Next
                sOpis = _Vsebina
            Else
                For Each sStolpec As String In aOpis
                    If sStolpec = "" Or sStolpec = "XVECPOLJ" Then Continue For
                    Dim v As Object = r(sStolpec.TrimStart("_"c))
                    ' XVECPOLJ keeps the description on one line.
                    If sOpis <> "" Then sOpis &= If(sStolpec.StartsWith("_") Or aOpis(0) = "XVECPOLJ", " ", vbNewLine)
                    sOpis &= If(TypeOf v Is Date, FormatDateTime(v, DateFormat.ShortDate), v.ToString)
                Next
            End If
            _OpisSifre = sOpis
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
        Return True
    End Function

    ''' <summary>Places the parts side by side in the widths the dictionary row gave.</summary>
    Public Sub _PremakniElemente()
        Dim x As Integer = _ulblOpis.Width
        _ulblOpis.Location = New Point(0, 0)
        _uTextBox.Location = New Point(x, 0)
        _uConCheckBox.Location = New Point(x, 0)
        x += If(_CheckBox, _uConCheckBox.Width, _uTextBox.Width)
        _uGumb.Location = New Point(x, 0)
        If _uGumb.BackgroundImage IsNot Nothing Then _uGumb.Text = ""
        If _bLblSpodaj Then
            _ulblOpisSifre.Location = New Point(_uTextBox.Left, _uTextBox.Bottom)
            Height = Math.Max(Height, _ulblOpisSifre.Bottom)
        Else
            _ulblOpisSifre.Location = New Point(x + _uGumb.Width, 0)
        End If
    End Sub

    ''' <summary>
    ''' The button and F3: the calendar of a date field, the item's extra descriptions for the code
    ''' list "_VrniDodatenOpisBlago" (a leading "_" names a function, not a table), otherwise the
    ''' code-list picker.
    ''' </summary>
    Private Sub _Izberi()
        If Not _Enabled Then Exit Sub
        If _JeDatum Then
            _Koledar()
        ElseIf _Sifrant.ToUpper = "_VRNIDODATENOPISBLAGO" Then
            MFunkcijeOS._VrniDodatenOpisBlago(Me, FindForm())
        ElseIf _Tabela() <> "" Then
            Dim f3 As New SifrantF3All
            Try
                f3._sSifrant = _Tabela()
                f3._sSifrantDIC = _Tabela()
                f3._sVrniPolje = Split(_VrniPolje, ";")(0)
                f3._sVrniOpis = _VrniOpis
                f3._sSql = _Select.Replace("<<RTZAMENJAVA1>>", _sRTZamenjava1)
                f3._sOrderBy = _F3Orderby
                f3._sTipStranke = _sTipStrankePolje
                f3._objTmpHiText = Me
                f3._bEscPress = False
                f3.ShowDialog()
                If Not f3._bEscPress Then
                    _Vsebina = f3._sVrniPoljeVrednost
                    _NapolniOpis()
                End If
            Finally
                f3.Dispose()
            End Try
        End If
        _uTextBox.Focus()
    End Sub

    ''' <summary>F4: the record of the code in SifrantF4; _Sifget writes the chosen code and its description back.</summary>
    Private Sub _Uredi()
        If Not _Enabled Or _Tabela() = "" Then Exit Sub
        Dim sVrednost As String = _Vsebina
        _Sifget(_Tabela(), Split(_VrniPolje, ";")(0), Me, sVrednost)
    End Sub

    Private Sub _Koledar()
        Dim f As New Form
        Dim k As New MonthCalendar
        k.MaxSelectionCount = 1
        If IsDate(_uTextBox.Text) Then k.SetDate(CDate(_uTextBox.Text))
        f.FormBorderStyle = FormBorderStyle.None
        f.StartPosition = FormStartPosition.Manual
        f.ShowInTaskbar = False
        f.KeyPreview = True
        f.Controls.Add(k)
        f.ClientSize = k.Size
        f.Location = _uGumb.PointToScreen(New Point(0, _uGumb.Height))
        AddHandler k.DateSelected, Sub(o As Object, d As DateRangeEventArgs)
                                       _Vsebina = d.Start
                                       f.Close()
                                   End Sub
        AddHandler f.KeyDown, Sub(o As Object, d As KeyEventArgs)
                                  If d.KeyCode = Keys.Escape Then f.Close()
                              End Sub
        f.ShowDialog(FindForm())
        f.Dispose()
    End Sub

    Private Sub HiText_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' The value before the edit, for the Validating handlers of the forms.
        _StaraVred = _Vsebina
    End Sub

    Private Sub HiText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        If _CheckBox Then _uConCheckBox.Focus() Else _uTextBox.Focus()
    End Sub

    ''' <summary>
    ''' Leaving the field formats what was typed and looks a changed code up; a code missing from
    ''' the list keeps the focus unless the row allows a new code.
    ''' </summary>
    Private Sub HiText_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        If _CheckBox Then Exit Sub
        _Vsebina = _uTextBox.Text
        If _Vsebina <> _StaraVred AndAlso Not _NapolniOpis() AndAlso Not _bDovoliNovoSifro Then
            _MojMsg(_Prevedi("Šifra ") & _Vsebina & _Prevedi(" ne obstaja!"), Replace(_Opis, ":", ""), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>F3 picks, F4 edits the code; Enter and Down go to the next field, Up to the previous one.</summary>
    Private Sub _uTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _uTextBox.KeyDown, _uConCheckBox.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                _Izberi()
            Case Keys.F4
                _Uredi()
            Case Keys.Enter, Keys.Down, Keys.Up
                If _uTextBox.Multiline And sender Is _uTextBox Or FindForm() Is Nothing Then Exit Sub
                FindForm().SelectNextControl(If(e.KeyCode = Keys.Up, Me, sender), e.KeyCode <> Keys.Up, True, True, True)
            Case Else
                Exit Sub
        End Select
        e.Handled = True
    End Sub

    Private Sub _uGumb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _uGumb.Click
        _Izberi()
    End Sub
End Class
