Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports System.Text.RegularExpressions

Partial Module mDic

    ''' <summary>
    ''' Builds a query from the filter controls on the form. It processes controls in a fixed order:
    ''' those named HiText first, then the radio buttons named P_RadioButton1, 2 and 3, then the
    ''' check boxes named P_CheckBox1, 2 and 3. Each step can rewrite placeholders in _sSqlStavek,
    ''' append to _sSqlpogoj, and set _sOrder or shaving. All four string parameters are ByRef and
    ''' are the method's output.
    ''' </summary>
    Public Sub _Skupni_pogoj(ByVal _objfrmpog As System.Windows.Forms.Form, ByRef _sSqlStavek As String, ByRef _sSqlpogoj As String, ByRef _sOrder As String, ByRef shaving As String)

        Dim ind As Integer
        Dim cont As System.Windows.Forms.Control
        Dim contol() As System.Windows.Forms.Control
        Dim _HiText As HiText
        Dim _Grupa1 As System.Windows.Forms.GroupBox
        Dim ctr As System.Windows.Forms.Control
        Dim rb_P As System.Windows.Forms.RadioButton
        Dim ch_P As System.Windows.Forms.CheckBox
        Dim i, ii As Integer
        ' Holds the 1-based positions of the first "<<" and the first ">>" in a data field, used
        ' to cut out a "<<name>>" token.
        Dim ar(1) As Integer
        cont = Nothing
        Dim j As Integer
        Dim _sPog As String = ""
        Dim _par, _sVredn As String
        ' Holds the text between [[ and ]] taken from the incoming condition. It stays empty when
        ' there is no such block, and that turns off both exclusion checks below.
        Dim _sK As String = ""
        Dim _like As Array = Nothing
        Dim _p As String = ""

        Try

            ' Takes an exclusion list out of the condition. For "a=1 [[2;C0]]", "[[" is at 5 and
            ' "]]" at 11, so _sK = Mid(s, 7, 4) = "2;C0", _like = {"2", "C0"}, and the condition
            ' becomes "a=1 ".
            If InStr(1, _sSqlpogoj, "[[") Then
                _sK = Mid(_sSqlpogoj, InStr(1, _sSqlpogoj, "[[") + 2, InStr(1, _sSqlpogoj, "]]") - InStr(1, _sSqlpogoj, "[[") - 2)
                _like = _sK.Split(";")
                ' Cuts out the whole block, brackets included (length 11 - 5 + 2 = 8 in the
                ' example), so the list never reaches the SQL text.
                _sSqlpogoj = Replace(_sSqlpogoj, Mid(_sSqlpogoj, InStr(1, _sSqlpogoj, "[["), InStr(1, _sSqlpogoj, "]]") - InStr(1, _sSqlpogoj, "[[") + 2), "")
            End If

            ''Pregled vseh textov
            contol = _objfrmpog.Controls.Find("HiText", True)
            Dim _cez As String
            For j = 0 To contol.Length - 1
                cont = contol(j)
                ' Every control found under this name must really be a HiText. Otherwise the cast
                ' throws, and the Catch logs the error and rethrows it.
                _HiText = CType(cont, HiText)
                i = _HiText._Index

                '****Text za []
                _sPog = _HiText._sDataField
                ' Placeholders in the statement are filled here, but only when the statement
                ' contains some "<<".
                If InStr(1, _sSqlStavek, "<<") Then
                    _sVredn = ""
                    If InStr(1, _sPog, "<<") Then
                        If InStr(1, _sPog, "<<vrednost>>") Then
                            _sVredn = "<<vrednost>>"
                        Else
                            ' Example: for "znesek > <<min>>", ar(0) = 10 and ar(1) = 15, so Mid
                            ' takes 15 - 10 + 2 = 7 characters, giving "<<min>>".
                            ar(0) = InStr(1, _sPog, "<<")
                            ar(1) = InStr(1, _sPog, ">>")
                            _sVredn = Mid(_sPog, ar(0), ar(1) - ar(0) + 2)
                        End If
                    End If

                    ' A "#$" token is checked after the "<<" one and wins if both are present. A
                    ' "#$" token runs to the end of the template, so "datum >= #$od" yields
                    ' "#$od".
                    If InStr(1, _sPog, "#$") Then
                        If InStr(1, _sPog, "#$vrednost$#") Then
                            _sVredn = "#$vrednost$#"
                        Else
                            _sVredn = Mid(_sPog, InStr(1, _sPog, "#$"), Len(_sPog) - InStr(1, _sPog, "#$") + 1)
                        End If
                    End If

                    If _sVredn <> "" Then
                        ' Every occurrence of the token in the statement is replaced. Both
                        ' provider branches pass identical arguments, so the result does not
                        ' depend on AppVars._gsProvider. _SqlNiz only doubles quotes, so any
                        ' surrounding quotes must come from the statement.
                        If InStr(1, _sSqlStavek, _sVredn) Then
                            If IsDate(_HiText._Vsebina) Then
                                If AppVars._gsProvider = "SQL" Then
                                    _sSqlStavek = Replace(_sSqlStavek, _sVredn, _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                                Else
                                    _sSqlStavek = Replace(_sSqlStavek, _sVredn, _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                                End If
                            Else
                                _sSqlStavek = Replace(_sSqlStavek, _sVredn, _SqlNiz(_HiText._Vsebina), 1, -1)
                            End If
                        End If
                    Else
                        ' With no token, the whole data field acts as the placeholder name, so a
                        ' field "kupec" fills "<<kupec>>". The date conversion is used only for
                        ' text that is a date and exactly eight characters long; any other date
                        ' text goes in as escaped text.
                        If IsDate(_HiText._Vsebina) And Len(_HiText._Vsebina) = 8 Then
                            If AppVars._gsProvider = "SQL" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<<" & _sPog & ">>", _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                            Else
                                _sSqlStavek = Replace(_sSqlStavek, "<<" & _sPog & ">>", _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                            End If
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<<" & _sPog & ">>", _SqlNiz(_HiText._Vsebina), 1, -1)
                        End If
                    End If
                End If

                '****Text > datumska polja
                If InStr(_sPog, "<\HiText;" & _HiText._Index) <> 0 Then
                    If _HiText._JeDatum Then
                        _sPog = _ZamenjajHiText(_sPog, "<\HiText;" & _HiText._Index, _PretvoriV_SQLDatum(_HiText._Vsebina, False))
                    Else
                        _sPog = _ZamenjajHiText(_sPog, "<\HiText;" & _HiText._Index, _SqlNiz(_HiText._Vsebina))
                    End If
                End If

                ' Statement markers are replaced here only for date fields. Quotes are stripped
                ' from the converted date, so the statement supplies its own delimiters, and an
                ' empty date becomes empty text. Non-date markers in the statement are handled
                ' further down, and only when the template has no "<<" token.
                If InStr(_sSqlStavek, "<\HiText;" & _HiText._Index) <> 0 Then
                    If _HiText._JeDatum Then
                        If _HiText._Vsebina <> "" Then
                            _sSqlStavek = _ZamenjajHiText(_sSqlStavek, "<\HiText;" & _HiText._Index, Replace(_PretvoriV_SQLDatum(_HiText._Vsebina, False), "'", ""))
                        Else
                            _sSqlStavek = _ZamenjajHiText(_sSqlStavek, "<\HiText;" & _HiText._Index, "")
                        End If
                    End If
                End If

                '****Text > besedila polja
                _sVredn = ""
                ' Recomputed from the possibly rewritten template, and only from "<<". A "#$"
                ' token found above therefore never drives the condition.
                If InStr(1, _sPog, "<<") Then
                    If InStr(1, _sPog, "<<vrednost>>") Then
                        _sVredn = "<<vrednost>>"
                    Else
                        ar(0) = InStr(1, _sPog, "<<")
                        ar(1) = InStr(1, _sPog, ">>")
                        _sVredn = Mid(_sPog, ar(0), ar(1) - ar(0) + 2)
                    End If
                End If

                ' Becomes True when the [[...]] list names this field's index. An excluded field
                ' that has a token adds nothing to the condition.
                Dim bIzkljucen As Boolean = False
                '30.09.2016

                If _sK <> "" Then
                    For ii = 0 To _like.Length - 1
                        ' The list item is an Object, so comparing it with the Integer i converts
                        ' it. AndAlso after IsNumeric keeps entries such as "C0" from reaching
                        ' that conversion, which would throw.
                        If IsNumeric(_like(ii)) AndAlso i = _like(ii) Then
                            bIzkljucen = True
                            Exit For
                        End If
                    Next

                End If

                If _sVredn <> "" And bIzkljucen = False Then
                    ' Non-empty content takes the text/number path. The exception is a date field
                    ' whose content contains "."; that goes to the date path below. Empty content
                    ' adds no condition on either path.
                    If InStr(1, _sPog, _sVredn) <> 0 And _HiText._Vsebina <> "" And Not (_HiText._JeDatum And InStr(_HiText._Vsebina, ".") <> 0) Then
                        ' Right-aligned fields are treated as numbers. CDbl throws on non-numeric
                        ' text, and a value of zero adds no condition, so 0 means no filter on
                        ' this field.
                        If _HiText._Poravnava = HiText.Poravnave.Right Then
                            If CDbl(_HiText._Vsebina) <> 0 Then
                                ' Pieces are joined with " AND ", and the first piece gets two
                                ' leading spaces. Commas become dots, so template "cena > <<v>>"
                                ' with "12,5" yields "cena > 12.5"; any comma in the template
                                ' itself is converted too.
                                _sSqlpogoj = _sSqlpogoj & IIf(_sSqlpogoj <> "", " AND ", "  ") & Replace(Replace(_sPog, _sVredn, _SqlNiz(_HiText._Vsebina)), ",", ".")
                            End If
                        Else
                            _sSqlpogoj = _sSqlpogoj & IIf(_sSqlpogoj <> "", " AND ", "  ") & Replace(_sPog, _sVredn, _SqlNiz(_HiText._Vsebina))
                        End If
                    Else
                        ' The date path. Empty content again adds nothing.
                        If InStr(1, _sPog, _sVredn) <> 0 And _HiText._Vsebina <> "" Then
                            If AppVars._gsProvider = "SQL" Then
                                ' In this branch "#" is removed after the date is inserted, so it
                                ' also affects the inserted text. In the other branch only the
                                ' template's "#" are removed before insertion.
                                _sSqlpogoj = _sSqlpogoj & IIf(_sSqlpogoj <> "", " AND ", "  ") & Replace(Replace(_sPog, _sVredn, _PretvoriV_SQLDatum(_HiText._Vsebina, False)), "#", "")
                            Else
                                _sSqlpogoj = _sSqlpogoj & IIf(_sSqlpogoj <> "", " AND ", "  ") & Replace(Replace(_sPog, "#", ""), _sVredn, _PretvoriV_SQLDatum(_HiText._Vsebina, False))
                            End If
                        End If
                    End If
                Else

                    ' Reached only by fields without a token, because excluded fields that have a
                    ' token fail this test. The value fills "<<field>>" in the condition and the
                    ' field's markers in both strings as escaped text, whatever the date flag.
                    If _sVredn = "" Then
                        If IsDate(_HiText._Vsebina) And Len(_HiText._Vsebina) = 8 Then
                            If AppVars._gsProvider = "SQL" Then
                                _sSqlpogoj = Replace(_sSqlpogoj, "<<" & _sPog & ">>", _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                            Else
                                _sSqlpogoj = Replace(_sSqlpogoj, "<<" & _sPog & ">>", _PretvoriV_SQLDatum(_HiText._Vsebina, False), 1, -1)
                            End If
                        Else
                            _sSqlpogoj = Replace(_sSqlpogoj, "<<" & _sPog & ">>", _SqlNiz(_HiText._Vsebina), 1, -1)
                        End If

                        If InStr(_sSqlpogoj, "<\HiText;" & _HiText._Index) <> 0 Then
                            _sSqlpogoj = _ZamenjajHiText(_sSqlpogoj, "<\HiText;" & _HiText._Index, _SqlNiz(_HiText._Vsebina))
                        End If

                        If InStr(_sSqlStavek, "<\HiText;" & _HiText._Index) <> 0 Then
                            _sSqlStavek = _ZamenjajHiText(_sSqlStavek, "<\HiText;" & _HiText._Index, _SqlNiz(_HiText._Vsebina))
                        End If


                    End If
                End If
            Next


            '****RadioButtoni##

            contol = _objfrmpog.Controls.Find("P_RadioButton1", True)

            ' j is the button's position in the array from Controls.Find. Markers of the form
            ' "<\RBO1;j" refer to it.
            For j = 0 To contol.Length - 1
                ctr = contol(j)
                rb_P = CType(ctr, System.Windows.Forms.RadioButton)
                ind = j
                ' The Tag must be a string with at least one ":", or indexing part 1 throws. For
                ' "stanje=1:A", _par = "stanje=1" and _cez = "A"; for ":A", both become "A".
                _par = Split(rb_P.Tag, ":")(0)
                If _par = "" And Split(rb_P.Tag, ":").Length > 1 Then _par = Split(rb_P.Tag, ":")(1)
                _cez = Split(rb_P.Tag, ":")(1)

                ' A checked HAVING tag (matched in any case) replaces shaving with the tag minus
                ' every "<<" and ">>", so "<<HAVING>> SUM(x)>0" gives "HAVING SUM(x)>0". Such a
                ' tag that starts with "<<" also passes the placeholder test below, so
                ' "<<HAVING>>" in the statement is filled too.
                If rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<HAVING>>") <> 0 Then
                    shaving = _par
                    shaving = Replace(shaving, "<<", "")
                    shaving = Replace(shaving, ">>", "")
                End If

                ' A checked tag that does not start with "<<" and has no "ORDER" in any case is a
                ' plain condition, ANDed onto the trimmed condition.
                If rb_P.Checked And _par <> "" And Mid(_par, 1, 2) <> "<<" And InStr(1, UCase(_par), "ORDER") = 0 Then

                    If _sSqlpogoj = "" Then
                        _sSqlpogoj = _par
                    Else
                        _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _par
                    End If
                ElseIf rb_P.Checked And _par <> "" And Mid(_par, 1, 2) = "<<" And InStr(1, UCase(_par), "ORDER") = 0 And UCase(Mid(_par, 1, 8)) <> "<<NIVO>>" And UCase(Mid(_par, 1, 9)) <> "<<NIVO2>>" Then
                    _sPog = Mid(_par, 1, InStr(1, _par, ">>") + 1)

                    _p = Right(_par, Len(_par) - InStr(1, _par, ">>") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, _sPog, _p, 1, -1)


                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 8)) = "<<NIVO>>" Then
                    _par = Replace(_par, "<<nivo>>", "")
                    _par = Replace(_par, "<<NIVO>>", "")
                    _sPog = Trim(Mid(_par, 1, InStr(1, _par, ";") - 1))
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Trim(Mid(_par, 1, InStr(1, _par, ";") - 1))
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Trim(Mid(_par, 1, InStr(1, _par, ";") - 1))
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Trim(_par)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 9)) = "<<NIVO2>>" Then
                    _par = Replace(_par, "<<nivo2>>", "")
                    _par = Replace(_par, "<<NIVO2>>", "")
                    _sPog = Trim(Mid(_par, 1, InStr(1, _par, ";") - 1))
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)

                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Trim(_par)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS2>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<ORDER>>") <> 0 Then
                    _par = Replace(_par, "<<ORDER>>", "")
                    _par = Replace(_par, "<<order>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<ORDER>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<order>>", "")

                    If InStr(1, UCase(_sSqlStavek), "ORDER") = 0 Then
                        _sOrder = _par
                    Else
                        _sOrder = ""
                    End If

                End If

                ' "<\RBO1;" markers switch statement predicates on or off. Both "<\RBO1;j" and
                ' "<\RBO1;" plus the second tag part become "1=1" for the checked button and "1=2"
                ' otherwise.
                If InStr(_sSqlStavek, "<\RBO1") <> 0 Then
                    If InStr(_sSqlStavek, "<\RBO1;" & _cez) <> 0 Or InStr(_sSqlStavek, "<\RBO1;" & j) <> 0 Then
                        If rb_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO1;" & j, "1=1", 1, -1)
                            ' Without this check, an empty second part would make the key the bare
                            ' "<\RBO1;" and overwrite the prefix of every remaining marker.
                            If Trim(_cez.ToString) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO1;" & _cez, "1=1", 1, -1)
                            End If
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO1;" & j, "1=2", 1, -1)
                            If Trim(_cez) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO1;" & _cez, "1=2", 1, -1)
                            End If
                        End If
                    End If
                End If

            Next


            ' Second radio group. Same rules as the first, except that the NIVO parts are not
            ' trimmed.
            contol = _objfrmpog.Controls.Find("P_RadioButton2", True)

            For j = 0 To contol.Length - 1
                ctr = contol(j)
                rb_P = CType(ctr, System.Windows.Forms.RadioButton)
                ind = j

                _par = Split(rb_P.Tag, ":")(0)
                If _par = "" And Split(rb_P.Tag, ":").Length > 1 Then _par = Split(rb_P.Tag, ":")(1)
                _cez = Split(rb_P.Tag, ":")(1)

                If rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<HAVING>>") <> 0 Then
                    shaving = _par
                    shaving = Replace(shaving, "<<", "")
                    shaving = Replace(shaving, ">>", "")
                End If

                If rb_P.Checked And _par <> "" And Mid(_par, 1, 2) <> "<<" And InStr(1, UCase(_par), "ORDER") = 0 Then

                    If _sSqlpogoj = "" Then
                        _sSqlpogoj = _par
                    Else
                        _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _par
                    End If
                ElseIf rb_P.Checked And _par <> "" And Mid(_par, 1, 2) = "<<" And InStr(1, UCase(_par), "ORDER") = 0 And UCase(Mid(_par, 1, 8)) <> "<<NIVO>>" And UCase(Mid(_par, 1, 9)) <> "<<NIVO2>>" Then
                    _sPog = Mid(_par, 1, InStr(1, _par, ">>") + 1)

                    _p = Right(_par, Len(_par) - InStr(1, _par, ">>") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, _sPog, _p, 1, -1)


                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 8)) = "<<NIVO>>" Then
                    _par = Replace(_par, "<<nivo>>", "")
                    _par = Replace(_par, "<<NIVO>>", "")
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = _par
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 9)) = "<<NIVO2>>" Then
                    _par = Replace(_par, "<<nivo2>>", "")
                    _par = Replace(_par, "<<NIVO2>>", "")
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = _par
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS2>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<ORDER>>") <> 0 Then
                    _par = Replace(_par, "<<ORDER>>", "")
                    _par = Replace(_par, "<<order>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<ORDER>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<order>>", "")

                    If InStr(1, UCase(_sSqlStavek), "ORDER") = 0 Then
                        _sOrder = _par
                    Else
                        _sOrder = ""
                    End If


                End If

                If InStr(_sSqlStavek, "<\RBO2") <> 0 Then
                    If InStr(_sSqlStavek, "<\RBO2;" & _cez) <> 0 Or InStr(_sSqlStavek, "<\RBO2;" & j) <> 0 Then
                        If rb_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO2;" & j, "1=1", 1, -1)
                            If Trim(_cez) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO2;" & _cez, "1=1", 1, -1)
                            End If

                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO2;" & j, "1=2", 1, -1)
                            If Trim(_cez) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO2;" & _cez, "1=2", 1, -1)
                            End If
                        End If
                    End If
                End If
            Next


            ' Third radio group, with the same rules as the second.
            contol = _objfrmpog.Controls.Find("P_RadioButton3", True)

            For j = 0 To contol.Length - 1
                ctr = contol(j)
                rb_P = CType(ctr, System.Windows.Forms.RadioButton)
                ind = j

                _par = Split(rb_P.Tag, ":")(0)

                If _par = "" And Split(rb_P.Tag, ":").Length > 1 Then _par = Split(rb_P.Tag, ":")(1)

                _cez = Split(rb_P.Tag, ":")(1)

                If rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<HAVING>>") <> 0 Then
                    shaving = _par
                    shaving = Replace(shaving, "<<", "")
                    shaving = Replace(shaving, ">>", "")
                End If

                If rb_P.Checked And _par <> "" And Mid(_par, 1, 2) <> "<<" And InStr(1, UCase(_par), "ORDER") = 0 Then
                    If _sSqlpogoj = "" Then
                        _sSqlpogoj = _par
                    Else
                        _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _par
                    End If
                ElseIf rb_P.Checked And _par <> "" And Mid(_par, 1, 2) = "<<" And InStr(1, UCase(_par), "ORDER") = 0 And UCase(Mid(_par, 1, 8)) <> "<<NIVO>>" And UCase(Mid(_par, 1, 9)) <> "<<NIVO2>>" Then
                    _sPog = Mid(_par, 1, InStr(1, _par, ">>") + 1)

                    _p = Right(_par, Len(_par) - InStr(1, _par, ">>") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, _sPog, _p, 1, -1)


                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 8)) = "<<NIVO>>" Then
                    _par = Replace(_par, "<<nivo>>", "")
                    _par = Replace(_par, "<<NIVO>>", "")
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = _par
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And UCase(Mid(_par, 1, 9)) = "<<NIVO2>>" Then
                    _par = Replace(_par, "<<nivo2>>", "")
                    _par = Replace(_par, "<<NIVO2>>", "")
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<TABELA2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVO2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = Mid(_par, 1, InStr(1, _par, ";") - 1)
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVON2>>", _sPog, 1, -1)
                    _par = Right(_par, Len(_par) - InStr(1, _par, ";"))
                    _sPog = _par
                    _sSqlStavek = Replace(_sSqlStavek, "<<NIVOS2>>", _sPog, 1, -1)

                ElseIf rb_P.Checked And _par <> "" And InStr(1, UCase(_par), "<<ORDER>>") <> 0 Then
                    _par = Replace(_par, "<<ORDER>>", "")
                    _par = Replace(_par, "<<order>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<ORDER>>", "")
                    _sSqlStavek = Replace(_sSqlStavek, "<<order>>", "")

                    If InStr(1, UCase(_sSqlStavek), "ORDER") = 0 Then
                        _sOrder = _par
                    Else
                        _sOrder = ""
                    End If
                End If

                If InStr(_sSqlStavek, "<\RBO3") <> 0 Then
                    If InStr(_sSqlStavek, "<\RBO3;" & _cez) <> 0 Or InStr(_sSqlStavek, "<\RBO3;" & j) <> 0 Then
                        If rb_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO3;" & j, "1=1", 1, -1)
                            If Trim(_cez) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO3;" & _cez, "1=1", 1, -1)
                            End If
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\RBO3;" & j, "1=2", 1, -1)
                            If Trim(_cez) <> "" Then
                                _sSqlStavek = Replace(_sSqlStavek, "<\RBO3;" & _cez, "1=2", 1, -1)
                            End If
                        End If
                    End If
                End If
            Next


            ' Opens a parenthesised group for the checked boxes. If no box adds anything, the "
            ' and ( )" left behind is removed by the cleanup Replace calls. For example, "x=1"
            ' with boxes "a=1<<or>>" and "b=2<<or>>" checked ends as "x=1 and (a=1<<or>>b=2)".
            contol = _objfrmpog.Controls.Find("P_CheckBox1", True)
            _sSqlpogoj = _sSqlpogoj & " and ( "

            For j = 0 To contol.Length - 1
                ctr = contol(j)
                ch_P = CType(ctr, System.Windows.Forms.CheckBox)
                ind = j
                ' The Tag needs a ":". Part 0 is used only for HAVING text; part 1 is both the
                ' condition piece and a marker key.
                _par = Split(ch_P.Tag, ":")(0)
                _cez = Split(ch_P.Tag, ":")(1)
                i = ind
                ' The box at position i is skipped when "C" & i appears anywhere in the [[...]]
                ' text. This is a substring test, so "C1" is also found inside "C12".
                If InStr(_sK, "C" & i) = 0 Then

                    ' Unlike the radio buttons, the HAVING match here is case-sensitive. The first
                    ' HAVING piece turns "<<HAVING>>" into "HAVING" and drops "<<OR>>"/"<<AND>>".
                    ' Later pieces are appended with the remaining "<<" and ">>" turned into
                    ' spaces, so "<<OR>> SUM(b)>0" adds "  OR   SUM(b)>0".
                    If ch_P.Checked And InStr(1, _par, "<<HAVING>>") <> 0 Then
                        If shaving = "" Then
                            shaving = Replace(_par, "<<HAVING>>", "HAVING")
                            shaving = Replace(shaving, "<<OR>>", "")
                            shaving = Replace(shaving, "<<AND>>", "")
                        Else
                            shaving = shaving & " " & Replace(_par, "<<HAVING>>", "")
                            shaving = Replace(shaving, "<<", " ")
                            shaving = Replace(shaving, ">>", " ")
                        End If

                    ElseIf ch_P.Checked And Trim(_cez) <> "" Then
                        If _sSqlpogoj = "" Then
                            _sSqlpogoj = _p
                        ElseIf Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 1) = "(" Or Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 6) = "<<or>>" Then
                            _sSqlpogoj = Trim(_sSqlpogoj) & _cez
                        Else
                            _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _cez
                        End If
                    End If
                End If
                ' Clears a closed empty group left by an earlier check box group, since the
                ' current group's parenthesis is not closed yet.
                _sSqlpogoj = Replace(_sSqlpogoj, "and ( )", "")
                _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")

                ' Markers are replaced by box position first, then by the second tag part. An
                ' empty second part makes the key the bare "<\CBC1;", which matches the prefix of
                ' every remaining marker.
                If InStr(_sSqlStavek, "<\CBC1") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC1;" & j) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC1;" & j, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC1;" & j, "1=2", 1, -1)
                        End If
                    End If
                End If

                If InStr(_sSqlStavek, "<\CBC1") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC1;" & _cez) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC1;" & _cez, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC1;" & _cez, "1=2", 1, -1)
                        End If
                    End If
                End If

            Next

            ' Closes the group and drops a trailing "<<or>>" from its last piece.
            _sSqlpogoj = _sSqlpogoj & ")"
            _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")


            ' Second check box group, with the same rules as the first.
            contol = _objfrmpog.Controls.Find("P_CheckBox2", True)
            _sSqlpogoj = _sSqlpogoj & " and ( "

            For j = 0 To contol.Length - 1
                ctr = contol(j)
                ch_P = CType(ctr, System.Windows.Forms.CheckBox)
                ind = j
                _par = Split(ch_P.Tag, ":")(0)
                _cez = Split(ch_P.Tag, ":")(1)
                i = ind
                If InStr(_sK, "C" & i) = 0 Then

                    If ch_P.Checked And InStr(1, _par, "<<HAVING>>") <> 0 Then
                        If shaving = "" Then
                            shaving = Replace(_par, "<<HAVING>>", "HAVING")
                            shaving = Replace(shaving, "<<OR>>", "")
                            shaving = Replace(shaving, "<<AND>>", "")
                        Else
                            shaving = shaving & " " & Replace(_par, "<<HAVING>>", "")
                            shaving = Replace(shaving, "<<", " ")
                            shaving = Replace(shaving, ">>", " ")
                        End If

                    ElseIf ch_P.Checked And Trim(_cez) <> "" Then
                        If _sSqlpogoj = "" Then
                            _sSqlpogoj = _p
                        ElseIf Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 1) = "(" Or Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 6) = "<<or>>" Then
                            _sSqlpogoj = Trim(_sSqlpogoj) & _cez
                        Else
                            _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _cez
                        End If
                    End If
                End If
                _sSqlpogoj = Replace(_sSqlpogoj, "and ( )", "")
                _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")

                If InStr(_sSqlStavek, "<\CBC2") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC2;" & j) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC2;" & j, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC2;" & j, "1=2", 1, -1)
                        End If
                    End If
                End If

                If InStr(_sSqlStavek, "<\CBC2") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC2;" & _cez) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC2;" & _cez, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC2;" & _cez, "1=2", 1, -1)
                        End If
                    End If
                End If

            Next

            _sSqlpogoj = _sSqlpogoj & ")"
            _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")


            ' Third check box group, with the same rules.
            contol = _objfrmpog.Controls.Find("P_CheckBox3", True)
            _sSqlpogoj = _sSqlpogoj & " and ( "

            For j = 0 To contol.Length - 1
                ctr = contol(j)
                ch_P = CType(ctr, System.Windows.Forms.CheckBox)
                ind = j
                _par = Split(ch_P.Tag, ":")(0)
                _cez = Split(ch_P.Tag, ":")(1)
                i = ind
                If InStr(_sK, "C" & i) = 0 Then

                    If ch_P.Checked And InStr(1, _par, "<<HAVING>>") <> 0 Then
                        If shaving = "" Then
                            shaving = Replace(_par, "<<HAVING>>", "HAVING")
                            shaving = Replace(shaving, "<<OR>>", "")
                            shaving = Replace(shaving, "<<AND>>", "")
                        Else
                            shaving = shaving & " " & Replace(_par, "<<HAVING>>", "")
                            shaving = Replace(shaving, "<<", " ")
                            shaving = Replace(shaving, ">>", " ")
                        End If

                    ElseIf ch_P.Checked And Trim(_cez) <> "" Then
                        If _sSqlpogoj = "" Then
                            _sSqlpogoj = _p
                        ElseIf Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 1) = "(" Or Microsoft.VisualBasic.Right(Trim(_sSqlpogoj), 6) = "<<or>>" Then
                            _sSqlpogoj = Trim(_sSqlpogoj) & _cez
                        Else
                            _sSqlpogoj = Trim(_sSqlpogoj) & " and " & _cez
                        End If
                    End If
                End If
                _sSqlpogoj = Replace(_sSqlpogoj, "and ( )", "")
                _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")

                If InStr(_sSqlStavek, "<\CBC3") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC3;" & j) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC3;" & j, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC3;" & j, "1=2", 1, -1)
                        End If
                    End If
                End If

                If InStr(_sSqlStavek, "<\CBC3") <> 0 Then
                    If InStr(_sSqlStavek, "<\CBC3;" & _cez) <> 0 Then
                        If ch_P.Checked = True Then
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC3;" & _cez, "1=1", 1, -1)
                        Else
                            _sSqlStavek = Replace(_sSqlStavek, "<\CBC3;" & _cez, "1=2", 1, -1)
                        End If
                    End If
                End If
            Next

            _sSqlpogoj = _sSqlpogoj & ")"
            ' Final cleanup. Replace covers every occurrence, so this also removes empty groups
            ' whose loop never ran.
            _sSqlpogoj = Replace(_sSqlpogoj, "and ( )", "")
            _sSqlpogoj = Replace(_sSqlpogoj, "<<or>>)", ")")

        Catch ex As Exception
            ' Logs the message and the full exception text, then Throw rethrows with the original
            ' stack trace.
            HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
            Throw
        Finally

            ' Only clears local references; nothing is disposed.
            ch_P = Nothing
            rb_P = Nothing
            ctr = Nothing
            _Grupa1 = Nothing
            cont = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Doubles single quotes so the text can sit inside a quoted SQL literal. For example, O'Neil
    ''' becomes O''Neil.
    ''' </summary>
    Private Function _SqlNiz(ByVal s As String) As String
        ' Nothing is passed back as Nothing rather than being turned into an empty string.
        If s Is Nothing Then Return s
        Return Replace(s, "'", "''")
    End Function

    ''' <summary>
    ''' Replaces a "<\HiText;n" placeholder only where no further digit follows it, so index 1
    ''' leaves "<\HiText;10" for field 10.
    ''' </summary>
    Private Function _ZamenjajHiText(ByVal s As String, ByVal kljuc As String, ByVal v As String) As String
        ' Regex.Escape is needed because the backslash in "<\HiText" is special in a pattern. The
        ' lambda inserts v literally, so a value such as "$1" is not read as a group reference, as
        ' it would be in a replacement string.
        Return Regex.Replace(s, Regex.Escape(kljuc) & "(?!\d)", Function(m) v)
    End Function

End Module
