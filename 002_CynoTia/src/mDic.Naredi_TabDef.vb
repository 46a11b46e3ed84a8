Partial Module mDic


    ''' <summary>
    ''' Builds one per-user table for each PT row of the dictionary table. For every row it first
    ''' drops the table named by the row's opis column plus AppVars._gsUporabnik from the "P"
    ''' database if it exists, then asks _VrniSQL for that row's finished statement and runs it
    ''' there. Rows are handled in ZAPST order, so that column fixes the order of drops and
    ''' rebuilds. A failure is logged and rethrown, and tables from rows already processed stay as
    ''' they are.
    ''' </summary>
    Public Sub _Naredi_TabDef(ByVal _sTabeladic As String, Optional ByVal _objFrmPogoj As Form = Nothing, Optional ByVal _objFrmSpor As Form = Nothing)
        Try
            Dim n As Integer
            Dim tabDef As New DataTable
            ' The dictionary definitions come from the "D" connection, and the trimmed table name
            ' is concatenated straight into the query text.
            Using MyDic As New HDABase("D", 120)
                MyDic._sSQL = "SELECT * FROM " & Trim(_sTabeladic) & " WHERE TIP='PT' ORDER BY ZAPST"
                MyDic._FillDataTable(tabDef)
            End Using

            Dim sSql As String = ""
            ' One pass per PT row; the C_Select read here is replaced by the statement _VrniSQL
            ' returns below.
            For n = 0 To tabDef.Rows.Count - 1 ' record level
                sSql = tabDef.Rows(n)("C_Select").ToString()

                Using _db As New HDABase("P", 120)
                    ' The per-user table name is opis followed by the user name: opis "TMP_" and
                    ' user "U1" give "TMP_U1", so each user rebuilds only their own copy.
                    If _db._JeTabela(tabDef.Rows(n)("opis").ToString() & AppVars._gsUporabnik, "P") Then
                        _db._BrisiTabelo(tabDef.Rows(n)("opis").ToString() & AppVars._gsUporabnik, "P")
                    End If
                End Using
                ' A fresh "P" connection runs the statement. Passing the row's zapst makes
                ' _VrniSQL read exactly this row; a zapst of 0 would drop that filter and fall
                ' back to the lowest-ZAPST PT row.
                Using _db As New HDABase("P", 120)
                    sSql = _VrniSQL(_sTabeladic, "PT", _objFrmPogoj, tabDef.Rows(n)("zapst"))
                    _db._sSQL = sSql
                    _db._ExecuteStoredProcedure()
                End Using
            Next
            ' Reached only when every row succeeded, because the catch below rethrows.
            tabDef.Dispose()
            tabDef = Nothing
        Catch ex As Exception
            ' Message plus full trace go to the log; Throw without an argument keeps the original
            ' stack for the caller.
            _HisLog(ex.Message & "/" & ex.ToString, False)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the finished SQL for the first dictionary row matching _sTip (and _nZapst when it is
    ''' nonzero). It returns an empty string when no row matches or the row's C_Select is empty.
    ''' Placeholders are resolved in stages: first the structural tokens, through _Sestavi_sql or by
    ''' deletion; then fixed user and marker tokens; then values taken from controls on
    ''' _objfrmPogoj; then currency and a global flag. Errors are logged and rethrown.
    ''' </summary>
    Public Function _VrniSQL(ByVal _sTabelaDic As String, ByVal _sTip As String, Optional ByVal _objfrmPogoj As Form = Nothing, Optional ByVal _nZapst As Integer = 0) As String

        Dim j As Integer
        Dim objControl As System.Windows.Forms.Control
        Dim objControlS() As System.Windows.Forms.Control
        Dim objHiText As HiText
        Dim objRB As RadioButton
        Dim objCB As CheckBox
        Dim rec As Integer
        Dim formula As String = ""
        Dim tip As String = ""
        Dim sql As String = ""
        Dim zap As Integer
        Dim header As String
        Try


            Using MyDic As New HDABase("D", 120)

                ' A _nZapst of 0 means no Zapst filter. ORDER BY Zapst together with the single
                ' Read below means the lowest Zapst wins when several rows share the tip.
                If _nZapst <> 0 Then
                    MyDic._sSQL = "SELECT * FROM " & Trim(_sTabelaDic) & " WHERE Tip='" & Replace(_sTip, "'", "''") & "' and Zapst=" & _nZapst & " ORDER BY Zapst"
                Else
                    MyDic._sSQL = "SELECT * FROM " & Trim(_sTabelaDic) & " WHERE Tip='" & Replace(_sTip, "'", "''") & "' ORDER BY Zapst"
                End If
                MyDic._FillDataReader()
                ' Only the first row is read. With no row, sql stays "" and the whole substitution
                ' block is skipped, so "" is returned.
                If MyDic._objDataReader.HasRows Then
                    MyDic._objDataReader.Read()
                    sql = MyDic._objDataReader("C_Select").ToString()
                    formula = MyDic._objDataReader("formula").ToString.Trim
                    tip = MyDic._objDataReader("Tip")
                    zap = MyDic._objDataReader("Zapst")
                End If
            End Using


            If sql <> "" Then
                Dim strSourceOriginal As String
                ' InStr returns a position, and Or on those integers is bitwise, so the result is
                ' nonzero (True) when any of the six tokens occurs. For example, "<<ORDER>>" at
                ' position 40 with the rest absent gives 40.
                If InStr(1, sql, "<<pogoj>>") Or InStr(1, sql, "<<Wpogoj>>") Or InStr(1, sql, "<<NIVO>>") Or InStr(1, sql, "<<NIVOS>>") Or InStr(1, sql, "<<ORDER>>") Or InStr(1, sql, "<<HAVING>>") Then
                    If _objfrmPogoj IsNot Nothing Then
                        ' With a condition form, the raw C_Select read above is set aside.
                        ' _Sestavi_sql rebuilds the statement from the dictionary using the tip
                        ' and zap read from this row.
                        sql = _Sestavi_sql(_sTabelaDic, tip, _objfrmPogoj, zap)
                    Else
                        ' Without a form, the structural tokens simply vanish, leaving the
                        ' statement without the added condition and with the order written in
                        ' C_Select.
                        sql = Replace(sql, "<<pogoj>>", "")
                        sql = Replace(sql, "<<Wpogoj>>", "")
                        sql = Replace(sql, "<<NIVO>>", "")
                        sql = Replace(sql, "<<NIVOS>>", "")
                        sql = Replace(sql, "<<ORDER>>", "")
                        sql = Replace(sql, "<<HAVING>>", "")
                    End If
                Else
                    sql = JeNul(sql, "")
                End If
                ' Replace is case-sensitive here, so only the all-lower and all-upper spellings
                ' are handled; only BREZORDER gets a case-insensitive pass later.
                sql = Replace(sql, "<<uporabnik>>", AppVars._gsUporabnik)
                sql = Replace(sql, "<<UPORABNIK>>", AppVars._gsUporabnik)
                sql = Replace(sql, "<<BREZPOGOJA>>", "")
                sql = Replace(sql, "<<BREZORDER>>", "")
                sql = Replace(sql, "<<BREZHAVING>>", "")
                sql = Replace(sql, "<<brezpogoja>>", "")
                sql = Replace(sql, "<<brezorder>>", "")
                sql = Replace(sql, "<<brezhaving>>", "")

                ' With a formula, each control value is written both into a working copy of the
                ' formula and into the SQL. The copy gets raw text, while the SQL gets single
                ' quotes doubled so the value stays inside its string literal, e.g. a'b becomes
                ' a''b.
                If formula <> "" Then
                    strSourceOriginal = formula

                    If _objfrmPogoj IsNot Nothing Then
                        ' Controls.Find with True searches all nested containers by control name.
                        ' Each HiText found supplies its own _Index for the token, so _Index 3
                        ' fills "<\HiText;3".
                        objControlS = _objfrmPogoj.Controls.Find("HiText", True)
                        For j = 0 To objControlS.Length - 1
                            objControl = objControlS(j)
                            If objControl.Name = "HiText" Then
                                objHiText = objControl

                                If InStr(strSourceOriginal, "<\HiText;" + CStr(objHiText._Index)) Then
                                    strSourceOriginal = _ZamenjajHiText(strSourceOriginal, "<\HiText;" + CStr(objHiText._Index), objHiText._Vsebina)
                                End If
                                If InStr(sql, "<\HiText;" + CStr(objHiText._Index)) Then
                                    sql = _ZamenjajHiText(sql, "<\HiText;" + CStr(objHiText._Index), Replace(objHiText._Vsebina, "'", "''"))
                                End If
                            End If
                        Next
                        ' Radio buttons and check boxes carry no index, so the token number is the
                        ' control's position in the array Find returns; the first P_RadioButton1
                        ' fills "<\RBO1;0". Checked writes the always-true 1=1 and unchecked the
                        ' always-false 1=2, which switches a condition fragment on or off.
                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton1", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            rec = j
                            If InStr(strSourceOriginal, "<\RBO1;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO1;" + CStr(rec), header)
                            End If
                            If InStr(sql, "<\RBO1;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO1;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti drugega RadioButtona <\\RBO2;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton2", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            rec = j
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(strSourceOriginal, "<\RBO2;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO2;" + CStr(rec), header)
                            End If
                            If InStr(sql, "<\RBO2;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO2;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti tretjega RadioButtona <\\RBO3;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton3", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            rec = j
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\RBO3;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO3;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\RBO3;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO3;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti prvega CheckBoxa <\\CBC1;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox1", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(strSourceOriginal, "<\CBC1;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC1;" + CStr(rec), header)
                            End If
                            If InStr(sql, "<\CBC1;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC1;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti drugega CheckBoxa <\\CBC2;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox2", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(strSourceOriginal, "<\CBC2;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC2;" + CStr(rec), header)
                            End If
                            If InStr(sql, "<\CBC2;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC2;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti tretjega CheckBoxa <\\CBC3;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox3", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(strSourceOriginal, "<\CBC3;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC3;" + CStr(rec), header)
                            End If
                            If InStr(sql, "<\CBC3;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC3;" + CStr(rec), header)
                            End If
                        Next
                    End If

                Else


                    ' Without a formula, only the SQL is filled. A value that IsDate accepts
                    ' replaces the token together with its surrounding single quotes by the output
                    ' of _PretvoriV_SQLDatum. Other values go through _ZamenjajHiText with quotes
                    ' doubled.
                    If _objfrmPogoj IsNot Nothing Then
                        objControlS = _objfrmPogoj.Controls.Find("HiText", True)
                        For j = 0 To objControlS.Length - 1
                            objControl = objControlS(j)
                            objHiText = objControl
                            If InStr(sql, "<\HiText;" + CStr(objHiText._Index)) Then
                                If IsDate(objHiText._Vsebina) Then
                                    ' The search text includes the quotes, so the date is inserted
                                    ' only where the template writes the token as '<\HiText;N'.
                                    sql = Replace(sql, "'<\HiText;" + CStr(objHiText._Index) + "'", _PretvoriV_SQLDatum(objHiText._Vsebina, False))
                                Else
                                    sql = _ZamenjajHiText(sql, "<\HiText;" + CStr(objHiText._Index), Replace(objHiText._Vsebina, "'", "''"))
                                End If
                            End If
                        Next

                        ' Same 1=1/1=2 switching as in the formula branch, again numbered by
                        ' position in the Find result.
                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton1", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            rec = j
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\RBO1;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO1;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\RBO1;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO1;" + CStr(rec), header)
                            End If
                        Next

                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton2", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            rec = j
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\RBO2;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO2;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\RBO2;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO2;" + CStr(rec), header)
                            End If
                        Next

                        objControlS = _objfrmPogoj.Controls.Find("P_RadioButton3", True)
                        For j = 0 To objControlS.Length - 1
                            objRB = objControlS(j)
                            rec = j
                            If objRB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\RBO3;" + CStr(rec)) Then
                                sql = Replace(sql, "<\RBO3;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\RBO3;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\RBO3;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti prvega CheckBoxa <\\CBC1;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox1", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\CBC1;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC1;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\CBC1;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC1;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti drugega CheckBoxa <\\CBC2;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox2", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\CBC2;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC2;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\CBC2;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC2;" + CStr(rec), header)
                            End If
                        Next

                        'Zapiši vrednosti tretjega CheckBoxa <\\CBC3;{RecNo}>
                        objControlS = _objfrmPogoj.Controls.Find("P_CheckBox3", True)
                        For j = 0 To objControlS.Length - 1
                            objCB = objControlS(j)
                            rec = j
                            If objCB.Checked Then
                                header = "1=1"
                            Else
                                header = "1=2"
                            End If
                            If InStr(sql, "<\CBC3;" + CStr(rec)) Then
                                sql = Replace(sql, "<\CBC3;" + CStr(rec), header)
                            End If
                            If InStr(strSourceOriginal, "<\CBC3;" + CStr(rec)) Then
                                strSourceOriginal = Replace(strSourceOriginal, "<\CBC3;" + CStr(rec), header)
                            End If
                        Next


                    End If
                End If
                ' Second marker pass after the control values are in, so marker text arriving from
                ' a control value is also removed.
                sql = Replace(sql, "<<brezpogoja>>", "")
                sql = Replace(sql, "<<BREZORDER>>", "")
                sql = Replace(sql, "<<brezorder>>", "")
                ' UCase makes the test case-insensitive and CompareMethod.Text does the same for
                ' the Replace, so spellings such as "<<BrezOrder>>" are removed too.
                If InStr(UCase(sql), "<<BREZORDER>>") Then
                    sql = Replace(sql, "<<BREZORDER>>", "", 1, -1, CompareMethod.Text)
                End If
                ' The domestic currency placeholder takes the value of AppVars._gDomValuta.
                sql = Replace(sql, "<<sDomValuta>>", AppVars._gDomValuta)
                ' The global flag is looked up only when the token is present. A true result
                ' writes 1 and anything else 0, so the SQL can compare it as a number.
                If InStr(sql, "<<GN_PRENOSTUDINEZAVEZANCEV>>") Then
                    If AppVars._VARGLOB("PRENOSTUDINEZAVEZANCEV", "L", Nothing, False) Then
                        sql = sql.Replace("<<GN_PRENOSTUDINEZAVEZANCEV>>", "1")
                    Else
                        sql = sql.Replace("<<GN_PRENOSTUDINEZAVEZANCEV>>", "0")
                    End If
                End If

            End If

        Catch ex As Exception
            ' Logged with full trace and rethrown, so a caller such as _Naredi_TabDef stops at the
            ' first failing row.
            _HisLog(ex.Message & "/" & ex.ToString, False)
            Throw
        Finally
            objRB = Nothing
            objRB = Nothing
            objControl = Nothing
            objHiText = Nothing
        End Try
        ' Empty when no dictionary row matched or its C_Select was empty.
        Return sql
    End Function



End Module
