' Fills one HiText control from a data row or from defaults, choosing the path by the control's
' _Init text, its _Sifrant table name and its _VrniOpis setting. When _bJeZapis is true, values
' come from the DataRow; otherwise the control receives literal, time or newly generated key
' values. For lookup-bound controls, a second query against the lookup table fills the
' _ulblOpisSifre label from the stored key. Branches that target the "C" database first set the
' shared global _gsCilj, and that value stays set after the call. Any exception is logged through
' _HisLog and is not passed on to the caller.
Imports System.Drawing.Printing
Imports System.Security
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Module mDic

    ''' <summary>
    ''' The branch order sets priority: "USER"/"USERN" in _Init win over everything, then
    ''' COMMON_DIALOG_OPEN, then an empty table, then XKEY, then BREZVALIDATING, and finally the
    ''' generic lookup path. _sTabeladic is only consulted when a new XKEY value is generated, and
    ''' _sVrednostKey is only the fallback for tables with no generation rule.
    ''' </summary>
    Public Sub _NapolniHitext(ByRef _objHitext As HiText, ByRef _objPodDR As DataRow, ByVal _bJeZapis As Boolean, ByVal _sTabeladic As String, ByVal _sVrednostKey As String)
        Dim _sNovaSifra, _sTable, _sPolje, _sMaxZap, _sDataField As String, _sMsg, _sname As String
        Dim _sVrnipolja As Array
        Dim _i As Integer
        Dim _objDBtype As System.Type
        Dim _sCBbaza As String = "P"
        Dim _sNaslov, _sSQL As String

        Try
            ' _Init is replaced by an empty string first so that the ToString on the next line
            ' yields "" instead of failing on Nothing.
            If _objHitext._Init = Nothing Then
                _objHitext._Init = ""
            End If

            _sNaslov = _objHitext._Init.ToString
            ' Only the part before the first "$" names the table, e.g. "STRANKE$x" gives
            ' "STRANKE". A leading underscore blanks it, which sends the control down the
            ' plain-field branch.
            _sTable = _objHitext._Sifrant.ToString.Split("$")(0)
            If _sTable.StartsWith("_") Then
                _sTable = ""
            End If
            ' The name is upper-cased before the replacement, so the placeholder matches in any
            ' case. It becomes the third and fourth characters of _gsLetoGK; for a value "ABCD"
            ' the token turns into "CD".
            _sTable = _sTable.ToUpper.Replace("<<_GSLETOGK>>", _gsLetoGK.Substring(2, 2))
            _sDataField = _objHitext._sDataField.ToString
            If _sNaslov.ToUpper = "USER" Then
                _objHitext._Vsebina = _gsUporabnik
            ElseIf _sNaslov.ToUpper = "USERN" Then
                Using _dbPosS As New HDABase("P", 120)
                    ' Single quotes in the user name are doubled so the literal stays inside the
                    ' SQL string. If no row matches, _Vsebina is left unchanged.
                    _dbPosS._sSQL = "SELECT NAZIV FROM UPORABNIK WHERE UPORABNIK ='" & Replace(_gsUporabnik, "'", "''") & "'"
                    _dbPosS._FillDataReader()
                    If _dbPosS._objDataReader.HasRows Then
                        _dbPosS._objDataReader.Read()
                        _objHitext._Vsebina = _dbPosS._objDataReader(0)
                    End If

                End Using
            ElseIf _sTable = "COMMON_DIALOG_OPEN" Then
                ' The dialog-type control shows the row's value when the field exists in the row,
                ' and otherwise shows the _Init text.
                If _bJeZapis Then
                    If _jePoljeDROW(_objHitext._sDataField, _objPodDR) Then
                        _objHitext._Vsebina = _objPodDR.Item(_sDataField).ToString
                    Else
                        _objHitext._Vsebina = _sNaslov
                    End If
                Else
                    _objHitext._Vsebina = _sNaslov
                End If
            ElseIf _sTable = "" Then
                ' This is the unbound-table case. For a record, the field is rendered according to
                ' the control's kind. A missing field leaves _Vsebina untouched, and an empty
                ' _sDataField shows the _Init text.
                If _bJeZapis Then
                    If _objHitext._sDataField <> "" Then
                        If _jePoljeDROW(_sDataField, _objPodDR) Then
                            If _objHitext._JeUra Or _objHitext._JeDatum Then
                                ' An empty date or time value becomes an empty string instead of
                                ' going through FormatDateTime, which cannot parse it.
                                If _objPodDR(_sDataField).ToString <> "" Then
                                    If _objHitext._JeUra Then
                                        _objHitext._Vsebina = FormatDateTime(_objPodDR(_sDataField), DateFormat.ShortTime)
                                    Else
                                        _objHitext._Vsebina = FormatDateTime(_objPodDR(_sDataField), DateFormat.ShortDate)
                                    End If
                                Else
                                    _objHitext._Vsebina = ""
                                End If
                            ElseIf _objHitext._Poravnava = HiText.Poravnave.CheckBox Then
                                ' The checkbox state follows JeNul with False as its fallback, so
                                ' a null column leaves the box unchecked.
                                If JeNul(_objPodDR(_sDataField), False) = True Then
                                    _objHitext._uConCheckBox.Checked = True
                                Else
                                    _objHitext._uConCheckBox.Checked = False
                                End If
                            ElseIf (_objHitext._Poravnava = HiText.Poravnave.Right) Then
                                ' Right-aligned fields are treated as numbers: an empty value
                                ' shows 0, and anything else goes through CDbl.
                                If _objPodDR(_sDataField).ToString <> "" Then
                                    _objHitext._Vsebina = CDbl(_objPodDR(_sDataField))
                                Else
                                    _objHitext._Vsebina = 0
                                End If
                            Else
                                _objHitext._Vsebina = _objPodDR(_sDataField).ToString
                            End If
                        End If
                    Else
                        _objHitext._Vsebina = _sNaslov
                    End If
                Else
                    ' Without a record, "DATE" gives today's date only when the control is flagged
                    ' as a date. "TIME" gives the current time regardless of the flags, and any
                    ' other _Init text is shown literally.
                    If _objHitext._JeDatum And _sNaslov = "DATE" Then
                        _objHitext._Vsebina = FormatDateTime(Now.Date, DateFormat.ShortDate)
                    ElseIf _sNaslov = "TIME" Then
                        _objHitext._Vsebina = FormatDateTime(System.DateTime.Now(), DateFormat.ShortTime)
                    Else
                        _objHitext._Vsebina = _sNaslov
                    End If
                End If
            ElseIf UCase(_objHitext._VrniOpis) = "XKEY" Then
                If Not _bJeZapis Then
                    ' The label marks the key as new. The cases below compute a proposed next key
                    ' from the table's current maximum.
                    _objHitext._ulblOpisSifre.Text = "NOV"
                    Select Case _sTabeladic.ToUpper
                        Case "DELAVCI"
                            ' Worker codes are generated only when the AVTOMSIFDEL flag is on.
                            ' Otherwise the control stays as it was.
                            If _VARGLOB("AVTOMSIFDEL", "L", Nothing, False) Then
                                Using _dbPosS As Object = New HDABase("P", 120)
                                    _dbPosS._sSQL = "SELECT MAX(SIFDEL) FROM DELAVCI"
                                    _sNovaSifra = JeNul(_dbPosS._Izvedi_Sql(), 0)
                                End Using
                                ' The incremented code is left-padded and its last 7 characters
                                ' are kept. For example, a maximum of 41 gives 42, and the result
                                ' is five spaces followed by "42".
                                _sNovaSifra = Space(7) & Trim(Val(_sNovaSifra) + 1)
                                _objHitext._Vsebina = _sNovaSifra.Substring(_sNovaSifra.Length - 7, 7)
                            End If
                        Case "STRANKE"
                            Dim _sStrSifraOd, _sStrSifraDo As String
                            Dim _sPogoj As String = ""
                            _sStrSifraOd = _VARGLOB("STRSIFRAOD", "S", Nothing, False)
                            _sStrSifraDo = _VARGLOB("STRSIFRADO", "S", Nothing, False)
                            ' The optional STRSIFRAOD/STRSIFRADO bounds restrict MAX to that code
                            ' range. Quotes are doubled as above.
                            If _sStrSifraOd <> "" Then
                                _sPogoj = " and sifra>='" & Replace(_sStrSifraOd, "'", "''") & "'"
                            End If
                            If _sStrSifraDo <> "" Then
                                _sPogoj = _sPogoj & " and sifra<='" & Replace(_sStrSifraDo, "'", "''") & "'"
                            End If

                            _sCBbaza = "P"
                            ' When GPSTRANKEIP is set, the maximum is read from the "C" database
                            ' instead of "P", and _gsCilj keeps that value afterwards.
                            If _VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                                _gsCilj = _VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                                _sCBbaza = "C"
                            End If

                            Using _dbPosS As New HDABase(_sCBbaza, 120)
                                ' Both statements exclude codes whose first character is '0'. Only
                                ' the substring function differs between the SQL provider and the
                                ' others.
                                If _gsProvider = "SQL" Then
                                    _dbPosS._sSQL = "SELECT MAX(SIFra) AS MAXSIFRA FROM stranke where substring(sifra,1,1)<>'0'  " & _sPogoj
                                Else
                                    _dbPosS._sSQL = "SELECT MAX(SIFra) AS MAXSIFRA FROM stranke where mid(sifra,1,1)<>'0' " & _sPogoj
                                End If
                                _dbPosS._FillDataReader()
                                If _dbPosS._objDataReader.HasRows Then
                                    _dbPosS._objDataReader.Read()
                                    _sNovaSifra = _dbPosS._objDataReader.Item("MAXSIFRA").ToString
                                Else
                                    _sNovaSifra = ""
                                End If
                                ' With no code found, the lower bound itself becomes the base, so
                                ' "5000" yields 5001; with no bound, the base is 0, which yields
                                ' 1.
                                If _sStrSifraOd <> "" And _sNovaSifra = "" Then
                                    _sNovaSifra = _sStrSifraOd
                                ElseIf _sNovaSifra = "" Then
                                    _sNovaSifra = 0
                                End If
                            End Using
                            If IsNumeric(_sNovaSifra) Then
                                ' Numeric codes are padded to 8 characters the same way as worker
                                ' codes, e.g. 1234 becomes "    1235".
                                _sNovaSifra = Space(8) & Trim(Val(_sNovaSifra) + 1)
                                _objHitext._Vsebina = _sNovaSifra.Substring(_sNovaSifra.Length - 8, 8)
                            Else
                                If _VARGLOB("DERIVAT", "L", Nothing, False) Then
                                    ' With DERIVAT on, a non-numeric code keeps its first
                                    ' character and increments the rest, e.g. "A099" becomes
                                    ' "A100". Without DERIVAT, nothing is proposed.
                                    _sNovaSifra = Mid(_sNovaSifra, 1, 1) & Trim(Val(Mid(_sNovaSifra, 2, Len(_sNovaSifra) - 1)) + 1)

                                    _objHitext._Vsebina = _sNovaSifra
                                End If
                            End If
                        Case "STRANAL"
                            Using _dbPosS As Object = New HDABase("P", 120)
                                ' The STRANAL, CENIKDATKOL and STRDOLZNIK cases return an unpadded
                                ' sequence number, max plus one, starting at 1 for an empty table.
                                _dbPosS._sSQL = "SELECT MAX(zap) FROM stRANAL"
                                _sNovaSifra = JeNul(_dbPosS._Izvedi_Sql(), 0)
                            End Using
                            If IsNumeric(_sNovaSifra) Then
                                _objHitext._Vsebina = Val(_sNovaSifra) + 1
                            End If
                        Case "CENIKDATKOL"
                            Using _dbPosS As Object = New HDABase("P", 120)
                                _dbPosS._sSQL = "SELECT MAX(ZAPST) FROM CENIKDATKOL"
                                ' The result is converted with ToString, and an empty result is
                                ' treated as 0 instead of using the JeNul fallback.
                                _sMaxZap = _dbPosS._Izvedi_Sql.ToString
                                If _sMaxZap = "" Then
                                    _sNovaSifra = 0
                                Else
                                    _sNovaSifra = _sMaxZap
                                End If
                            End Using
                            If IsNumeric(_sNovaSifra) Then
                                _objHitext._Vsebina = Val(_sNovaSifra) + 1
                            End If
                        Case "STRDOLZNIK"
                            Using _dbPosS As Object = New HDABase("P", 120)
                                _dbPosS._sSQL = "SELECT MAX(zap) FROM strdolznik"
                                _sNovaSifra = JeNul(_dbPosS._Izvedi_Sql(), 0)
                            End Using
                            If IsNumeric(_sNovaSifra) Then
                                _objHitext._Vsebina = Val(_sNovaSifra) + 1
                            End If

                        Case "BLAGO"
                            'SI5.MAXSIFRABLAGA NAM VRNE SAMO MAXSIFRO BREZ SKLADOV IN VRST
                            If _VARGLOB("MAXSIFRABLAGA", "L", Nothing, False) Then
                                Using _dbPosS As Object = New HDABase("P", 120)
                                    ' The proposed BLAGO code is padded to 40 characters and then
                                    ' cut down to the last DOLZINASIFREB characters.
                                    _dbPosS._sSQL = "SELECT MAX(SIFraBLAGA) FROM BLAGO"
                                    _sNovaSifra = JeNul(_dbPosS._Izvedi_Sql(), 0)
                                End Using
                                If IsNumeric(_sNovaSifra) Then
                                    _sNovaSifra = Space(40) & Trim(Val(_sNovaSifra) + 1)
                                    _objHitext._Vsebina = _sNovaSifra.Substring(_sNovaSifra.Length - _VARGLOB("DOLZINASIFREB", "N", Nothing, False), _VARGLOB("DOLZINASIFREB", "N", Nothing, False))
                                End If
                            End If
                        Case "ZASVOZILA"
                            Using _dbPosS As Object = New HDABase("P", 120)
                                _dbPosS._sSQL = "SELECT MAX(ZAPST) FROM ZASVOZILA"
                                _sNovaSifra = JeNul(_dbPosS._Izvedi_Sql(), 0)
                            End Using
                            ' There is no numeric check here, so a non-numeric maximum gives Val =
                            ' 0 and a proposal of 1.
                            _objHitext._Vsebina = Val(_sNovaSifra) + 1
                        Case Else
                            ' Tables without a rule take the caller's _sVrednostKey, and only when
                            ' it is non-empty.
                            If _sVrednostKey <> "" Then
                                _objHitext._Vsebina = _sVrednostKey
                            End If
                    End Select
                Else
                    If _sDataField <> "" Then
                        Dim _bProblem As Boolean = True
                        ' For an existing key, date and time values are assigned raw rather than
                        ' formatted as they are in the unbound branch.
                        If _objHitext._JeUra Or _objHitext._JeDatum Then
                            If _objPodDR(_sDataField).ToString <> "" Then
                                _objHitext._Vsebina = _objPodDR(_sDataField)
                            Else
                                _objHitext._Vsebina = ""
                            End If
                        Else
                            ' A field list such as "A;B" binds only to its first column, "A".
                            _sPolje = Split(_sDataField, ";")(0)
                            _objHitext._Vsebina = _objPodDR(_sPolje).ToString
                        End If
                        ' The label marks the key as an existing one.
                        _objHitext._ulblOpisSifre.Text = "STAR"
                    End If
                End If
            ElseIf UCase(_objHitext._VrniOpis) = "BREZVALIDATING" Then
                ' This mode only clears the description label and leaves the value as it was.
                _objHitext._ulblOpisSifre.Text = ""
            Else
                If _bJeZapis Then
                    ' Fields whose names start with "Y_" are never filled from the row on this
                    ' path.
                    If _sDataField <> "" And Left(_sDataField, 2) <> "Y_" Then
                        _sPolje = Split(_sDataField, ";")(0)
                        Dim _bProblem As Boolean = True
                        ' An empty row value falls back to the _Init text.
                        If _objPodDR(_sPolje).ToString <> "" Then
                            _objHitext._Vsebina = _objPodDR(_sPolje).ToString
                        Else
                            _objHitext._Vsebina = _sNaslov
                        End If
                        _objHitext._ulblOpisSifre.Text = ""
                        ' A description is looked up only when a value exists and the label is
                        ' visible with a non-zero width.
                        If _objHitext._Vsebina.ToString <> "" And (_objHitext._ulblOpisSifre.Width <> 0) Then
                            ' When _VrniOpis contains "XNAPOLNI;", the label simply mirrors the
                            ' value and no query runs.
                            If InStr(1, _objHitext._VrniOpis.ToUpper, "XNAPOLNI;") = 0 Then
                                If InStr(1, _objHitext._VrniOpis.ToUpper, ";") <> 0 Then
                                    ' A list of description columns is read from the first
                                    ' matching row. Each name starting with "_" is joined to the
                                    ' previous text with a space, and the others start a new line.
                                    ' For "NAZIV;_KRAJ", the label shows the name and the place on
                                    ' one line.
                                    _sVrnipolja = _objHitext._VrniOpis.Split(";")
                                    _sMsg = ""
                                    Using _dbPosS As New HDABase("P", 120)
                                        _dbPosS._sSQL = "select * from " & _sTable & " where " & Split(_objHitext._VrniPolje, ";")(0) & "='" & Replace(_objHitext._Vsebina, "'", "''") & "'"
                                        _dbPosS._FillDataReader()
                                        If _dbPosS._objDataReader.HasRows Then
                                            _dbPosS._objDataReader.Read()
                                            For _i = 0 To _sVrnipolja.Length - 1
                                                If _sMsg <> "" Then
                                                    If Mid(_sVrnipolja(_i), 1, 1) <> "_" Then
                                                        _sMsg = _sMsg & Chr(13) & Chr(10)
                                                    ElseIf Mid(_sVrnipolja(_i), 1, 1) = "_" Then
                                                        _sMsg = _sMsg & " "
                                                    End If
                                                End If
                                                _sname = _sVrnipolja(_i)
                                                ' The leading underscore only controls joining and
                                                ' is stripped before the column is read.
                                                If Mid(_sname, 1, 1) = "_" Then _sname = _Right(_sname, _sname.Length - 1)
                                                _objDBtype = _dbPosS._objDataReader(_sname).GetType
                                                ' The runtime type name is compared with the
                                                ' TypeCode names, so DateTime values print as short
                                                ' dates and Double values print with 2 decimals.
                                                ' Other types, Decimal included, print as plain
                                                ' text.
                                                If _objDBtype.Name.ToString = TypeCode.DateTime.ToString Then
                                                    _sMsg = _sMsg & FormatDateTime(_dbPosS._objDataReader(_sname).ToString, DateFormat.ShortDate)
                                                ElseIf _objDBtype.Name.ToString = TypeCode.Double.ToString Then
                                                    _sMsg = _sMsg & FormatNumber(_dbPosS._objDataReader(_sname).ToString, 2)
                                                Else
                                                    _sMsg = _sMsg & _dbPosS._objDataReader(_sname).ToString
                                                End If
                                            Next
                                        End If
                                    End Using

                                    _objHitext._ulblOpisSifre.Text = _sMsg
                                Else
                                    ' A single-column description is fetched only when it differs
                                    ' from the key column and the description width is non-zero.
                                    If _objHitext._VrniPolje.ToUpper <> _objHitext._VrniOpis.ToUpper And _objHitext._SirinaOpisaPolja <> 0 Then
                                        _sCBbaza = "P"
                                        ' For STRANKE, a GPSTRANKEIP setting redirects this lookup
                                        ' to the "C" database and leaves _gsCilj set.
                                        If UCase(_sTable) = "STRANKE" Then
                                            If _VARGLOB("GPSTRANKEIP", "S", Nothing, False) <> "" Then
                                                _gsCilj = _VARGLOB("GPSTRANKEIP", "S", Nothing, False)
                                                _sCBbaza = "C"
                                            End If
                                        End If
                                        ' _ZapriConnectionBaza is called both before the "C"
                                        ' connection opens and after it is disposed.
                                        If _sCBbaza = "C" Then
                                            _ZapriConnectionBaza()
                                        End If

                                        Using _dbPosS As New HDABase(_sCBbaza, 120)
                                            _sSQL = "select " & _objHitext._VrniOpis & " from " & _sTable & " where " & Split(_objHitext._VrniPolje, ";")(0) & "='" & Replace(_objHitext._Vsebina, "'", "''") & "'"
                                            ' The SQL provider runs the stored procedure with the
                                            ' table, columns, key and the prepared statement as
                                            ' parameters. Other providers run the statement text
                                            ' directly.
                                            If _gsProvider = "SQL" Then
                                                _dbPosS._sSQL = "_spDTVrniSifrantRecords"
                                                _dbPosS._InitializeCommand()
                                                _dbPosS._AddParameter("sSifrant", "VARCHAR", 30, _sTable)
                                                _dbPosS._AddParameter("sPolja", "VARCHAR", 30, _objHitext._VrniOpis)
                                                _dbPosS._AddParameter("sKeyVred", "VARCHAR", 30, _objHitext._Vsebina)
                                                _dbPosS._AddParameter("sSQL", "VARCHAR", 4000, _sSQL)
                                                _dbPosS._FillDataReaderParam()
                                            Else
                                                _dbPosS._sSQL = _sSQL
                                                _dbPosS._FillDataReader()
                                            End If

                                            ' Only the first column of the first row fills the
                                            ' label. With no row, the already-cleared label stays
                                            ' empty.
                                            If _dbPosS._objDataReader.Read Then
                                                _objHitext._ulblOpisSifre.Text = _dbPosS._objDataReader(0).ToString
                                            End If
                                        End Using
                                        If _sCBbaza = "C" Then
                                            _ZapriConnectionBaza()
                                        End If

                                    End If
                                End If
                            Else
                                _objHitext._ulblOpisSifre.Text = _objHitext._Vsebina
                            End If
                        End If
                    End If
                Else
                    ' With no record, the value is the current time for "TIME" and the literal
                    ' _Init text otherwise. In both cases the label is cleared.
                    If _sNaslov = "TIME" Then
                        _objHitext._Vsebina = FormatDateTime(System.DateTime.Now(), DateFormat.ShortTime)
                        _objHitext._ulblOpisSifre.Text = ""
                    Else
                        _objHitext._Vsebina = _sNaslov
                        _objHitext._ulblOpisSifre.Text = ""
                    End If
                End If
            End If

        Catch ex As Exception
            ' Both the message and the full exception text are logged. Execution then continues,
            ' so any control properties set before the failure keep their values.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub

End Module
