#Region " Imports "
'
Imports System
Imports System.Math
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.FileIO
Imports JPackage.Vjezdalnik
Imports JPackage.Vjezdalnik.Validacija
Imports JPackage.Vjezdalnik.Modifikator
'
#End Region

Partial Module mDic

    ''' <summary>
    ''' Builds a date literal to splice straight into an UPDATE or INSERT text. DBNull and any value
    ''' whose text is empty give the bare word NULL without quotes, so the caller must not add
    ''' quotes around the result. The SQL form is quoted yyyymmdd: for example, 5 March 2024 gives
    ''' '20240305'. When the conversion or date parsing throws, the error is logged and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function _PretvoriV_SQLDatum(ByVal _dDatumPar As Object, Optional ByVal _bAccessFormat As Boolean = False) As String
        '
        ' Datum pretvori v sql format '20122012' za update ali insert stavek
        '
        Dim dDatum As DateTime
        Try
            ' DBNull is tested before ToString so that database nulls and empty strings both
            ' become NULL.
            If IsDBNull(_dDatumPar) = True Then
                _PretvoriV_SQLDatum = "NULL"
                Exit Function
            End If
            If _dDatumPar.ToString = "" Then
                _PretvoriV_SQLDatum = "NULL"
                Exit Function
            End If
            ' CDate parses strings with the current culture, so text such as "05.03.2024" is read
            ' in the user's date order.
            dDatum = CDate(_dDatumPar)
            ' Passing _bAccessFormat as True forces the Access form even when the provider is SQL.
            ' With False, the provider setting chooses the form.
            If _bAccessFormat = False Then
                If AppVars._gsProvider = "SQL" Then
                    _PretvoriV_SQLDatum = "'" & CStr(DatePart("yyyy", dDatum)) & CStr(DatePart("m", dDatum)).PadLeft(2, "0") & CStr(DatePart("d", dDatum)).PadLeft(2, "0") & "'"
                Else
                    ' The Access literal is month/day/four-digit year inside # signs. For example,
                    ' 5 March 2024 gives #03/5/2024#.
                    _PretvoriV_SQLDatum = "#" & Replace((CStr(DatePart("m", dDatum)).PadLeft(2, "0") & "/" & CStr(DatePart("d", dDatum))).PadLeft(2, "0") & "/" & CStr(DatePart("yyyy", dDatum)), ".", "/") & "#"
                End If
            Else
                ' This gives the same #month/day/year# text as the non-SQL provider branch above.
                _PretvoriV_SQLDatum = "#" & Replace((CStr(DatePart("m", dDatum)).PadLeft(2, "0") & "/" & CStr(DatePart("d", dDatum))).PadLeft(2, "0") & "/" & CStr(DatePart("yyyy", dDatum)), ".", "/") & "#"
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so callers see Nothing rather than an
            ' error.
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Function

    ''' <summary>
    ''' Works like _PretvoriV_SQLDatum but always gives the quoted form with a time part, whatever
    ''' the provider. The time comes from FormatDateTime with LongTime, so it follows the current
    ''' culture's long time pattern. For example, with an HH:mm:ss pattern, 5 March 2024 14:07:09
    ''' gives '20240305 14:07:09'.
    ''' </summary>
    Public Function _PretvoriV_SQLDatumUra(ByVal _dDatumPar As Object) As String
        '
        ' Datum pretvori v sql format '20122012' za update ali insert stavek
        ' z uro
        Try
            Dim dDatum As DateTime
            ' As in the date-only version, DBNull and empty text give the unquoted word NULL.
            If IsDBNull(_dDatumPar) = True Then
                _PretvoriV_SQLDatumUra = "NULL"
                Exit Function
            End If
            If _dDatumPar.ToString = "" Then
                _PretvoriV_SQLDatumUra = "NULL"
                Exit Function
            End If
            dDatum = CDate(_dDatumPar)
            _PretvoriV_SQLDatumUra = "'" & CStr(DatePart("yyyy", dDatum)) & CStr(DatePart("m", dDatum)).PadLeft(2, "0") & CStr(DatePart("d", dDatum)).PadLeft(2, "0") & " " & FormatDateTime(dDatum, DateFormat.LongTime) & "'"
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Function

    '****************************************************************************************
    '
    Public Function _PretvoriV_Jet4Datum(ByVal _dDatumPar As Object, Optional ByVal _bAccessFormat As Boolean = False) As String
        '
        ' Datum pretvori v sql format '20122012' za update ali insert stavek
        '
        Try
            Dim dDatum As DateTime
            If IsDBNull(_dDatumPar) = True Then
                _PretvoriV_Jet4Datum = "NULL"
                Exit Function
            End If
            If _dDatumPar.ToString = "" Then
                _PretvoriV_Jet4Datum = "NULL"
                Exit Function
            End If
            dDatum = CDate(_dDatumPar)
            ' Jet always gets the #month/day/yyyy# form, whatever the provider setting.
            _PretvoriV_Jet4Datum = "#" & Replace((CStr(DatePart("m", dDatum)).PadLeft(2, "0") & "/" & CStr(DatePart("d", dDatum))).PadLeft(2, "0") & "/" _
            & CStr(DatePart("yyyy", dDatum)), ".", "/") & "#"
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives a boolean literal for SQL text. Under the SQL provider it is "1" or "0". Otherwise it
    ''' is Boolean.ToString, which gives "True" or "False".
    ''' </summary>
    Public Function _PretvoriV_SQLBool(ByVal _bSprem As Boolean) As String
        '
        Dim sVred As String = ""
        Try
            If AppVars._gsProvider = "SQL" Then
                sVred = CStr(IIf(_bSprem = True, "1", "0"))
            Else
                sVred = _bSprem.ToString
            End If
            '
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
        ' sVred starts as an empty string, so if the try block fails the caller gets "" rather
        ' than Nothing.
        _PretvoriV_SQLBool = sVred
    End Function

    ''' <summary>
    ''' CStr formats the decimal with the current culture, so a comma decimal separator is swapped
    ''' for the point that SQL expects. For example, 1234,5 under a comma culture gives "1234.5".
    ''' CStr of a Decimal adds no thousands separators, so the only comma to replace is the decimal
    ''' one.
    ''' </summary>
    Public Function _PretvoriV_SQLDbl(ByVal _nStevilo As Decimal) As String
        '
        ' ceni pretvori v sql stavek
        '
        Try
            _PretvoriV_SQLDbl = Replace(CStr(_nStevilo), ",", ".")
            ' Exit Function after the assignment keeps the return value. On an exception nothing
            ' is assigned, so the result is Nothing.
            Exit Function
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills _objDT through a short-lived HDABase opened with the given type and timeout, then
    ''' disposes it by the Using block. The result tells the caller whether the fill succeeded. A
    ''' failure is logged and reported as False rather than thrown.
    ''' </summary>
    Public Function _MyFillDataTable(ByRef _objDT As DataTable, _
                                ByVal _sTip As String, _
                                ByVal _sSql As String, _
                                Optional ByVal _nTimeOut As Integer = 120) As Boolean
        Try
            ' The SQL text must be set on the HDABase object before _FillDataTable is called,
            ' because the fill takes its query from _sSQL.
            Using oDba As New HDABase(_sTip, _nTimeOut)
                oDba._sSQL = _sSql
                oDba._FillDataTable(_objDT)
            End Using
            Return True
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns an Object that holds a dd.mm.yyyy or dd.mm.yy
    ''' string. There is no Try block, so errors reach the caller.
    ''' </summary>
    Public Function _PretvoriVSlovenskiDatum(ByVal _dDatum As Date, Optional ByVal _bUra As Boolean = False)
        '
        ' funkcija ki vrne slovenski datum

        Dim sVr As String = ""
        ' The culture's short date pattern only decides how many year digits are shown; day and
        ' month order and the dot separator are fixed below.
        Dim sFormatDatum As String = CurrentCulture.DateTimeFormat.ShortDatePattern

        If _bUra = False Then
            ' The year is shown with four digits only when the pattern ends in four year letters,
            ' either "YYYY" or "LLLL". Any other ending gives two digits.
            If SplosneFinP._Right(sFormatDatum, 4).ToString.ToUpper = "YYYY" Or _
            SplosneFinP._Right(sFormatDatum, 4).ToString.ToUpper = "LLLL" Then
                sVr = CStr(DatePart("d", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("m", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("yyyy", _dDatum))
            Else
                ' Substring(2, 2) keeps the last two digits of a four-digit year. For example, 5
                ' March 2024 gives 05.03.24.
                sVr = CStr(DatePart("d", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("m", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("yyyy", _dDatum)).Substring(2, 2)
            End If
        Else
            ' With the time part the year is always two digits, and the hour comes from DatePart
            ' "h", which is 0 to 23. For example, 5 March 2024 14:07:09 gives 05.03.24 14:07:09.
            sVr = CStr(DatePart("d", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("m", _dDatum)).PadLeft(2, "0") & "." & CStr(DatePart("yyyy", _dDatum)).Substring(2, 2) _
            & " " & CStr(DatePart("h", _dDatum)).PadLeft(2, "0") & ":" & CStr(DatePart("n", _dDatum)).PadLeft(2, "0") & ":" & CStr(DatePart("s", _dDatum)).PadLeft(2, "0")
        End If
        Return sVr
    End Function

    ''' <summary>
    ''' Reads the per-user LETOKNJ setting from the nastavitve table and uses it as the working
    ''' year. The given date's year is the fallback when there is no row or the value is empty.
    ''' </summary>
    Public Function _MyYear(ByVal _dDatum As Date) As Integer
        ' If reading fails, for example because the stored value is not a number, the result is
        ' the year of the given date.
        _MyYear = Nothing
        Try
            Using objDba As New HDABase("P", 120)
                ' Single quotes in the user name are doubled so the name stays one SQL string
                ' literal.
                objDba._sSQL = "select vrednost from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and spremenljivka='LETOKNJ'"
                objDba._FillDataReader()
                ' Only the first returned row is read. Any further rows for the same user and
                ' setting are ignored.
                If objDba._objDataReader.HasRows = True Then
                    objDba._objDataReader.Read()
                    If objDba._objDataReader("vrednost").ToString <> "" Then
                        ' CInt throws on text that is not a number, and that exception is handled
                        ' by the Catch below.
                        _MyYear = CInt(objDba._objDataReader("vrednost"))
                    Else
                        _MyYear = _dDatum.Year
                    End If
                Else
                    _MyYear = _dDatum.Year
                End If
            End Using
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
            _MyYear = _dDatum.Year
        End Try
    End Function

    ''' <summary>
    ''' Shows the MojMsgBox form as a replacement for MessageBox.Show and returns the button the
    ''' user chose as a DialogResult. The caption is used as given. If anything throws, the error is
    ''' logged and the function returns the enum default, DialogResult.None.
    ''' </summary>
    Public Function _MojMsg(ByVal _sText As String, _
                            Optional ByVal _sCaption As String = "", _
                            Optional ByVal _objButton As MessageBoxButtons = MessageBoxButtons.OK, _
                            Optional ByVal _objIcon As MessageBoxIcon = MessageBoxIcon.Information, _
                            Optional ByVal _objButtonDef As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                            Optional ByVal _sOpisPoudari As String = "", _
                            Optional ByVal _sOpisGumbov As String = "") As DialogResult

        Dim objMsg As New MojMsgBox
        Dim n As Integer
        Dim k As Integer
        Dim sIzrez As String
        Dim sGumbi() As String = Nothing

        Try
            objMsg.Text = _sCaption
            objMsg.RichTextBox1.Text = _sText
            ' The form grows 15 pixels per line when the text has several lines. For example, 4
            ' lines add 60 pixels. The button panel is then moved to sit 10 pixels below the text
            ' box.
            If objMsg.RichTextBox1.Lines.Length > 1 Then
                objMsg.Height = objMsg.Height + 15 * objMsg.RichTextBox1.Lines.Length
                objMsg.TableLayoutPanel1.Top = objMsg.RichTextBox1.Top + objMsg.RichTextBox1.Height + 10
            ElseIf objMsg.RichTextBox1.TextLength > 50 Then
                ' A single long line is assumed to wrap at about 40 characters. For example, 130
                ' characters give Int(3.25) = 3, so 13 * (3 - 2) = 13 pixels are added.
                objMsg.Height = objMsg.Height + 13 * (Int(objMsg.RichTextBox1.TextLength / 40) - 2)
                objMsg.TableLayoutPanel1.Top = objMsg.RichTextBox1.Top + objMsg.RichTextBox1.Height + 15
            End If
            If _sOpisPoudari <> "" Then
                If objMsg.RichTextBox1.Lines.Length > 1 Then
                    ' Highlighting only happens when _sOpisPoudari occurs in the text. The colour
                    ' is then set on whatever selection results.
                    If InStr(_sText, _sOpisPoudari, CompareMethod.Binary) > 0 Then
                        If InStrRev(_sText, vbCr & vbLf, InStr(_sText, _sOpisPoudari)) <> 0 Then
                            ' n is the position of the nearest CR LF pair before the highlighted
                            ' part.
                            n = InStrRev(_sText, vbCr & vbLf, InStr(_sText, _sOpisPoudari))
                            k = 1
                            sIzrez = Left(_sText, n - 1)
                            ' This loop counts every CR LF pair before the match. k ends as that
                            ' count because it starts at 1 for the pair already found.
                            While InStrRev(sIzrez, vbCr & vbLf) <> 0
                                n = InStrRev(sIzrez, vbCr & vbLf)
                                k = k + 1
                                sIzrez = Left(sIzrez, n - 1)
                            End While
                            ' The start is reduced by one for each CR LF pair counted, and by one
                            ' more to go from InStr's 1-based position to a 0-based offset, so the
                            ' box is treated as counting each pair as one character. For example,
                            ' in "ab" CR LF "cd" CR LF "XY", "XY" has InStr 9 and k is 2, so
                            ' SelectionStart is 9 - 2 - 1 = 6.
                            objMsg.RichTextBox1.SelectionStart = InStr(_sText, _sOpisPoudari) - k - 1
                            objMsg.RichTextBox1.SelectionLength = _sOpisPoudari.Length
                        Else
                            ' There is no CR LF before the match, so only the 1-based to 0-based
                            ' shift is needed.
                            objMsg.RichTextBox1.SelectionStart = InStr(_sText, _sOpisPoudari) - 1
                            objMsg.RichTextBox1.SelectionLength = _sOpisPoudari.Length
                        End If
                    End If
                Else
                    If InStr(_sText, _sOpisPoudari) > 0 Then
                        objMsg.RichTextBox1.SelectionStart = InStr(_sText, _sOpisPoudari) - 1
                        objMsg.RichTextBox1.SelectionLength = _sOpisPoudari.Length
                    End If
                End If
                ' The red colour applies to the selection set just above.
                objMsg.RichTextBox1.SelectionColor = Color.Red
            End If
            ' Only the Error, Information, Warning and Question icons set a picture. Any other
            ' value leaves the picture box as the form designed it.
            If _objIcon = MessageBoxIcon.Error Then
                objMsg.PictureBox1.Image = SystemIcons.Error.ToBitmap
            ElseIf _objIcon = MessageBoxIcon.Information Then
                objMsg.PictureBox1.Image = SystemIcons.Asterisk.ToBitmap
            ElseIf _objIcon = MessageBoxIcon.Warning Then
                objMsg.PictureBox1.Image = SystemIcons.Exclamation.ToBitmap
            ElseIf _objIcon = MessageBoxIcon.Question Then
                objMsg.PictureBox1.Image = SystemIcons.Question.ToBitmap
            End If
            ' The default button is handed to the form as 1, 2 or 3 through _nButt. Other values
            ' leave _nButt unchanged.
            If _objButtonDef = MessageBoxDefaultButton.Button1 Then
                objMsg._nButt = 1
            ElseIf _objButtonDef = MessageBoxDefaultButton.Button2 Then
                objMsg._nButt = 2
            ElseIf _objButtonDef = MessageBoxDefaultButton.Button3 Then
                objMsg._nButt = 3
            End If
            If _sOpisGumbov <> "" Then
                ' Custom button labels are separated by "#", in the same order as the buttons. For
                ' example, "Da#Ne" labels Yes and No.
                sGumbi = Split(_sOpisGumbov, "#")
            End If
            If _objButton = MessageBoxButtons.AbortRetryIgnore Then
                objMsg._AbortButton.Visible = True
                objMsg._RetryButton.Visible = True
                objMsg._IgnorButton.Visible = True
                If sGumbi IsNot Nothing Then
                    ' Labels are only applied when there are at least as many parts as visible
                    ' buttons. Fewer parts keep all default labels, and extra parts are ignored.
                    If sGumbi.Length >= 3 Then
                        objMsg._AbortButton.Text = sGumbi(0)
                        objMsg._RetryButton.Text = sGumbi(1)
                        objMsg._IgnorButton.Text = sGumbi(2)
                    End If
                End If
                ' The panel's left edge is set from the form width minus a fixed allowance for the
                ' visible buttons, halved to centre them. The YesNoCancel case below divides by 3
                ' instead.
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - 140 - 100) / 2
            ElseIf _objButton = MessageBoxButtons.OK Then
                objMsg._OKButton.Visible = True
                If sGumbi IsNot Nothing Then
                    If sGumbi.Length >= 1 Then
                        objMsg._OKButton.Text = sGumbi(0)
                    End If
                End If
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - 100) / 2
            ElseIf _objButton = MessageBoxButtons.OKCancel Then
                objMsg._OKButton.Visible = True
                objMsg._CancelButton.Visible = True
                If sGumbi IsNot Nothing Then
                    If sGumbi.Length >= 2 Then
                        objMsg._OKButton.Text = sGumbi(0)
                        objMsg._CancelButton.Text = sGumbi(1)
                    End If
                End If
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - 70 - 100) / 2
            ElseIf _objButton = MessageBoxButtons.RetryCancel Then
                objMsg._RetryButton.Visible = True
                objMsg._CancelButton.Visible = True
                If sGumbi IsNot Nothing Then
                    If sGumbi.Length >= 2 Then
                        objMsg._RetryButton.Text = sGumbi(0)
                        objMsg._CancelButton.Text = sGumbi(1)
                    End If
                End If
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - 70 - 100) / 2
            ElseIf _objButton = MessageBoxButtons.YesNo Then
                objMsg._YesButton.Visible = True
                objMsg._NoButton.Visible = True
                If sGumbi IsNot Nothing Then
                    If sGumbi.Length >= 2 Then
                        objMsg._YesButton.Text = sGumbi(0)
                        objMsg._NoButton.Text = sGumbi(1)
                    End If
                End If
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - 70 - 100) / 2
            ElseIf _objButton = MessageBoxButtons.YesNoCancel Then
                objMsg._YesButton.Visible = True
                objMsg._NoButton.Visible = True
                objMsg._CancelButton.Visible = True
                If sGumbi IsNot Nothing Then
                    If sGumbi.Length >= 3 Then
                        objMsg._YesButton.Text = sGumbi(0)
                        objMsg._NoButton.Text = sGumbi(1)
                        objMsg._CancelButton.Text = sGumbi(2)
                    End If
                End If
                objMsg.TableLayoutPanel1.Left = (objMsg.Width - (60 * 2 + 80) - 40) / 3
            End If
            objMsg.ShowDialog()
            ' DialogResult is read after the modal dialog closes. The form is disposed only after
            ' this read.
            _MojMsg = objMsg.DialogResult
            objMsg.Dispose()
            objMsg = Nothing
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Shows the MojInputBox form and returns the text box contents when the dialog ends with OK.
    ''' Any other result, or an exception, returns Nothing. Unlike _MojMsg, the caption is passed
    ''' through Prevodi._Prevedi.
    ''' </summary>
    Public Function _MojInputBox(ByVal _sText As String, _
                            Optional ByVal _sCaption As String = "", _
                            Optional ByVal _sDefaultVred As String = "", _
                            Optional ByVal _sOpisPoudari As String = "", _
                            Optional ByVal _bGeslo As Boolean = False, _
                            Optional ByVal _sSifrant As String = "", _
                            Optional ByVal _sVrniPolje As String = "", _
                            Optional ByVal _sOpisGumbov As String = "", _
                            Optional ByVal _sTipDatotek As String = "", _
                            Optional ByVal _sPotDoDatotek As String = "") As String
        Dim objInBox As New MojInputBox
        Dim sGumbi() As String = Nothing
        Try
            objInBox.Text = Prevodi._Prevedi(_sCaption)
            objInBox.RichTextBox1.Text = _sText
            objInBox._objTextBox.Text = _sDefaultVred
            If _bGeslo = True Then
                ' With _bGeslo set, the typed text is masked with "*", but the returned value is
                ' still the plain text.
                objInBox._objTextBox.PasswordChar = "*"c
            End If
            ' The lookup and file settings are only stored on the form here. How they are used is
            ' decided by MojInputBox.
            objInBox._sSifrant = _sSifrant
            objInBox._sVrniPolje = _sVrniPolje
            objInBox._sTipDatotek = _sTipDatotek
            objInBox._sPotDatotek = _sPotDoDatotek
            ' More than two lines grow the form by 45 pixels per line, plus the text box height,
            ' plus 10. For example, 3 lines with a 20-pixel box add 135 + 20 + 10 = 165 pixels.
            ' The text box and button panel are then moved below the text.
            If objInBox.RichTextBox1.Lines.Length > 2 Then
                objInBox.Height = objInBox.Height + 45 * objInBox.RichTextBox1.Lines.Length + objInBox._objTextBox.Height + 10
                objInBox._objTextBox.Top = objInBox.RichTextBox1.Top + objInBox.RichTextBox1.Height + 10
                objInBox.TableLayoutPanel1.Top = objInBox.RichTextBox1.Top + objInBox.RichTextBox1.Height + objInBox._objTextBox.Height + 25
            ElseIf objInBox.RichTextBox1.TextLength > 50 Then
                ' A single long text is assumed to wrap at about 50 characters. For example, 200
                ' characters add 25 * (4 - 2) = 50 pixels, plus the text box height and 10.
                objInBox.Height = objInBox.Height + 25 * (Int(objInBox.RichTextBox1.TextLength / 50) - 2) + objInBox._objTextBox.Height + 10
                objInBox._objTextBox.Top = objInBox.RichTextBox1.Top + objInBox.RichTextBox1.Height + 10
                objInBox.TableLayoutPanel1.Top = objInBox.RichTextBox1.Top + objInBox.RichTextBox1.Height + objInBox._objTextBox.Height + 15
            End If
            If _sOpisPoudari <> "" Then
                If InStr(_sText, _sOpisPoudari) > 0 Then
                    ' The selection offset is InStr minus 1. No correction for line breaks is made
                    ' here.
                    objInBox.RichTextBox1.SelectionStart = InStr(_sText, _sOpisPoudari) - 1
                    objInBox.RichTextBox1.SelectionLength = _sOpisPoudari.Length
                End If
                objInBox.RichTextBox1.SelectionColor = Color.Red
            End If
            If _sOpisGumbov <> "" Then
                sGumbi = Split(_sOpisGumbov, "#")
            End If
            ' Each label is applied on its own. One part renames OK only, and two parts rename OK
            ' and Cancel.
            If sGumbi IsNot Nothing Then
                If sGumbi.Length >= 1 Then
                    objInBox._OKButton.Text = sGumbi(0)
                End If
                If sGumbi.Length >= 2 Then
                    objInBox._CancelButton.Text = sGumbi(1)
                End If
            End If
            objInBox.ShowDialog()
            ' The result is reset to Nothing so that a cancelled or closed dialog returns Nothing
            ' rather than the default text.
            _MojInputBox = Nothing
            If objInBox.DialogResult = DialogResult.OK Then
                _MojInputBox = objInBox._objTextBox.Text
            End If
            objInBox.Dispose()
            objInBox = Nothing
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally

        End Try
    End Function

End Module
