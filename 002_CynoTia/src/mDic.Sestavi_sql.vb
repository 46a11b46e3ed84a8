Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Data.Sql
Imports System.Net.Mail

Partial Module mDic

    ''' <summary>
    ''' Substituted for &lt;&lt;vrednost&gt;&gt; in the condition and for &lt;&lt;VREDNOST&gt;&gt;
    ''' in the final SQL. It is read as module state rather than passed in, so it has to be set
    ''' before _Sestavi_sql is called and is shared by every caller.
    ''' </summary>
    Public _sSifraIzpisa As String
    ''' <summary>
    ''' Substituted for &lt;&lt;SIFRANT&gt;&gt; in the final SQL; shared module state like
    ''' _sSifraIzpisa.
    ''' </summary>
    Public _sIme_Sifranta As String

    ''' <summary>
    ''' Assembles a SELECT from one dictionary row: C_Select is the base, c_where the condition and
    ''' c_orderby the order/group tail. When a form is given, _Skupni_pogoj receives the select,
    ''' condition, order and group variables before assembly. The clauses appended depend on the
    ''' tokens in C_Select and on whether WHERE, ORDER or GROUP already appear in it. Errors are
    ''' logged but not rethrown.
    ''' </summary>
    Public Function _Sestavi_sql(ByVal _sDicTabela As String, ByVal _sTip As String, Optional ByVal _objFrm As Form = Nothing, Optional ByVal _nZapst As Integer = 0) As String
        Dim _sSelect As String
        Dim _sWhere As String, _sGroup As String
        Dim _sOrder As String, _sSifra1 As String
        Dim _sSQL_Zadnji As String
        Try
            Using _HDA_SC = New HDABase("D", 120)
                ' A _nZapst of 0 leaves out the Zapst filter. This query has no ORDER BY, so among
                ' several rows of the same tip the database decides which one Read returns.
                If _nZapst = 0 Then
                    _HDA_SC._sSQL = "select c_select, c_where as TAB_pogoj, c_orderby as c_order_group from " & _sDicTabela & " where tip='" & Replace(_sTip, "'", "''") & "'"
                Else
                    _HDA_SC._sSQL = "select c_select, c_where as TAB_pogoj, c_orderby as c_order_group from " & _sDicTabela & " where tip='" & Replace(_sTip, "'", "''") & "' AND ZAPST=" & _nZapst
                End If
                ' All parts start empty so the concatenations below never meet Nothing; _sWhere is
                ' set only from the reader.
                _sSifra1 = "" : _sSelect = "" : _sGroup = ""
                _sOrder = "" : _sSQL_Zadnji = ""
                _HDA_SC._FillDataReader()
                ' With no matching row, _sSQL_Zadnji stays empty, and that is what is returned.
                If _HDA_SC._objDataReader.HasRows Then
                    _HDA_SC._objDataReader.Read()
                    _sSelect = _HDA_SC._objDataReader("C_SELECT").ToString
                    _sWhere = _HDA_SC._objDataReader("TAB_POGOJ").ToString
                    If _sWhere.ToString <> "" Then
                        If Trim(_sSelect) <> "" And _objFrm Is Nothing Then
                            ' Without a form, "WHERE 1=1" lets the condition be joined with " and
                            ' ". For example, select "SELECT * FROM T", condition "A=<<vrednost>>"
                            ' and _sSifraIzpisa "5" give "SELECT * FROM T WHERE 1=1  and A=5"
                            ' followed by the stored order/group text.
                            _sSelect = Trim(_sSelect) & " WHERE 1=1 " & IIf(_HDA_SC._objDataReader("TAB_POGOJ").ToString <> "", " and ", "") & Replace(_HDA_SC._objDataReader("TAB_POGOJ").ToString.Trim, "<<vrednost>>", _sSifraIzpisa) & " " & _HDA_SC._objDataReader("C_ORDER_GROUP").ToString.Trim
                            If InStr(_sSelect, "<<uporabnik>>") <> 0 Then _sSelect = Replace(Trim(_sSelect), "<<uporabnik>>", AppVars._gsUporabnik)
                        ElseIf _objFrm IsNot Nothing And Trim(_sSelect) <> "" Then
                            If InStr(_sSelect, "<<uporabnik>>") <> 0 Then _sSelect = Replace(Trim(_sSelect), "<<uporabnik>>", AppVars._gsUporabnik)
                            ' All later steps use _sSelect, _sWhere, _sOrder and _sGroup as they
                            ' stand after this call.
                            _Skupni_pogoj(_objFrm, _sSelect, _sWhere, _sOrder, _sGroup)
                        End If
                    Else
                        If _sSelect.Trim <> "" And _objFrm Is Nothing Then

                        ElseIf _sSelect.Trim <> "" And _objFrm IsNot Nothing Then
                            _Skupni_pogoj(_objFrm, _sSelect, _sWhere, _sOrder, _sGroup)
                        Else

                        End If
                    End If
                    ' <<pogoj>> takes the condition exactly as it stands, so any WHERE or AND
                    ' keyword must already be in the template or the condition.
                    If InStr(1, _sSelect, "<<pogoj>>") <> 0 Then
                        _sSelect = Replace(_sSelect, "<<pogoj>>", _sWhere)
                        'v primeru ko obstaja _sWhere(pogoj) le ta zasenči in ponadomesti <<pogoj>>
                        If InStr(1, _sSelect, "<<Wpogoj>>") <> 0 Then
                            ' For <<Wpogoj>>, a leading "where" in any case is cut off: "where
                            ' A=1" becomes " A=1".
                            If InStr(1, Trim(_sWhere), "where", vbTextCompare) = 1 Then _sWhere = Mid(Trim(_sWhere), 6)
                            _sSelect = Replace(_sSelect, "<<Wpogoj>>", _sWhere)
                        End If
                        ' The form's order wins unless the stored order/group column is exactly
                        ' <<BREZORDER>> (ignoring case), in which case the stored text is appended
                        ' instead.
                        If Trim(_sOrder) <> "" And _HDA_SC._objDataReader("C_ORDER_GROUP").ToString.Trim.ToUpper <> "<<BREZORDER>>" Then
                            _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & _sOrder
                        Else
                            _sSQL_Zadnji = _sSelect & " " & _sGroup.Trim & " " & _HDA_SC._objDataReader("C_ORDER_GROUP").ToString.Trim
                        End If
                    ElseIf InStr(1, _sSelect, "<<Wpogoj>>") <> 0 Then
                        ' The condition is prefixed with " and " unless it already starts with
                        ' AND, so "A=1" becomes " and A=1".
                        If Trim(_sWhere) <> "" And Mid(Trim(_sWhere.ToUpper), 1, 3) <> "AND" Then _sWhere = " and " & _sWhere
                        _sSelect = Replace(_sSelect, "<<Wpogoj>>", _sWhere)
                        If Trim(_sOrder) <> "" And UCase(Trim(JeNul(_HDA_SC._objDataReader("C_ORDER_GROUP"), ""))) <> "<<BREZORDER>>" Then
                            ' "ORDER BY " is added only when neither the form order nor the select
                            ' already contains ORDER; _sOrder "NAZIV" gives "... ORDER BY NAZIV".
                            If InStr(UCase(_sOrder), "ORDER") = 0 And InStr(UCase(_sSelect), "ORDER") = 0 Then
                                _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " ORDER BY " & _sOrder
                            Else
                                _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & _sOrder
                            End If
                        ElseIf InStr(UCase(Trim(_sSelect)), "<<BREZORDER>>") <> 0 And InStr(UCase(Trim(_sSelect)), "<<BREZHAVING>>") <> 0 Then
                            _sSQL_Zadnji = _sSelect
                        ElseIf InStr(UCase(Trim(_sSelect)), "<<BREZORDER>>") <> 0 And InStr(UCase(Trim(_sSelect)), "<<BREZHAVING>>") = 0 Then
                            _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup)
                        ElseIf InStr(UCase(Trim(_sSelect)), "<<BREZORDER>>") = 0 And InStr(UCase(Trim(_sSelect)), "<<BREZHAVING>>") <> 0 Then
                            _sSQL_Zadnji = _sSelect & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))
                        Else
                            _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP").ToString)
                        End If
                    Else
                        ' With no placeholder, the condition is appended directly. The chain below
                        ' chooses how by whether the upper-cased select already contains WHERE,
                        ' ORDER or GROUP and whether a form is present; these are plain substring
                        ' tests.
                        If InStr(1, _sSelect, "<<brezpogoja>>") = 0 And InStr(1, _sWhere, "<<brezpogoja>>") = 0 Then
                            If Trim(_sWhere) <> "" And _objFrm Is Nothing And InStr(1, UCase(_sSelect), "WHERE") = 0 And InStr(1, UCase(_sSelect), "ORDER") = 0 And InStr(1, UCase(_sSelect), "GROUP") = 0 And InStr(1, UCase(_sWhere), "WHERE") = 0 Then
                                If Trim(_sOrder) <> "" And UCase(Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))) <> "<<BREZORDER>>" Then
                                    _sSQL_Zadnji = _sSelect & " where " & Trim(_sWhere) & " " & Trim(_sGroup) & " " & _sOrder
                                Else
                                    _sSelect = _sSelect & " where " & Trim(_sWhere) & " " & Trim(_sGroup & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP")))
                                End If
                            ElseIf Trim(_sWhere) <> "" And _objFrm Is Nothing And InStr(1, UCase(_sSelect), "WHERE") = 0 And (InStr(1, UCase(_sSelect), "ORDER") <> 0 Or InStr(1, UCase(_sSelect), "GROUP") <> 0) Then
                                _sSelect = _sSelect & " where " & Trim(_sWhere) & " " & Trim(_sGroup)
                            ElseIf Trim(_sWhere) <> "" And _objFrm Is Nothing And InStr(1, UCase(_sSelect), "WHERE") <> 0 And InStr(1, UCase(_sSelect), "ORDER") = 0 And InStr(1, UCase(_sSelect), "GROUP") = 0 Then
                                If Trim(_sOrder) <> "" Then
                                    _sSelect = _sSelect & " " & Trim(_sGroup) & " " & _sOrder
                                Else
                                    _sSelect = _sSelect & " " & Trim(_sGroup) & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))
                                End If
                            ElseIf Trim(_sWhere) <> "" And _objFrm Is Nothing And InStr(1, UCase(_sSelect), "WHERE") <> 0 And (InStr(1, UCase(_sSelect), "ORDER") <> 0 Or InStr(1, UCase(_sSelect), "GROUP") <> 0) Then
                                _sSelect = _sSelect & " " & Trim(_sGroup)
                            ElseIf Trim(_sWhere) <> "" And _objFrm IsNot Nothing And (InStr(1, UCase(_sSelect), "WHERE") = 0 And InStr(1, UCase(_sWhere), "WHERE") = 0) Then
                                ' A form condition with no WHERE on either side gets its own WHERE
                                ' keyword. When the select already has WHERE, the condition is
                                ' appended unchanged, so it needs its own leading AND.
                                _sSelect = _sSelect & " WHERE " & Trim(_sWhere)
                            ElseIf Trim(_sWhere) <> "" And _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "WHERE") <> 0 And InStr(1, UCase(_sWhere), "WHERE") = 0 And InStr(1, _sSelect, "<<brezpogoja>>") = 0 Then
                                _sSelect = _sSelect & "  " & Trim(_sWhere)
                            ElseIf Trim(_sWhere) <> "" And _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "WHERE") = 0 And InStr(1, UCase(_sWhere), "WHERE") <> 0 Then
                                _sSelect = _sSelect & "  " & Trim(_sWhere)
                            ElseIf Trim(_sWhere) <> "" And _objFrm Is Nothing And InStr(1, UCase(_sSelect), "WHERE") = 0 And InStr(1, UCase(_sWhere), "WHERE") <> 0 Then
                                _sSelect = _sSelect & "  " & Trim(_sWhere)
                            ElseIf Trim(_sSelect) <> "" And InStr(1, UCase(_sSelect), "ORDER") = 0 And InStr(1, UCase(_sSelect), "GROUP") = 0 And _sSelect <> "" Then
                                If Trim(_sOrder) <> "" And UCase(Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))) <> "<<BREZORDER>>" Then
                                    _sSelect = _sSelect & " " & Trim(_sGroup) & " " & _sOrder
                                Else
                                    _sSelect = _sSelect & " " & Trim(_sGroup) & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))
                                End If
                            End If
                            ' ORDER and GROUP are appended only when the select contains neither.
                            ' VB's And binds tighter than Or, so the inner test reads (form order
                            ' set And stored tail not <<BREZORDER>>) Or stored tail empty.
                            If _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "ORDER") = 0 And InStr(1, UCase(_sSelect), "GROUP") = 0 Then
                                If Trim(_sOrder) <> "" And UCase(Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))) <> "<<BREZORDER>>" Or _HDA_SC._objDataReader("C_ORDER_GROUP").ToString = "" Then
                                    If InStr(UCase(_sOrder), "ORDER") = 0 And Trim(_sOrder) <> "" And _HDA_SC._objDataReader("C_ORDER_GROUP").ToString = "" Then
                                        _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " ORDER BY " & _sOrder
                                    Else
                                        _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & _sOrder
                                    End If
                                Else
                                    _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP"))
                                End If
                            Else
                                ' Without a form, or when ORDER or GROUP already appears, the
                                ' select as modified above is the result.
                                _sSQL_Zadnji = _sSelect
                            End If
                        Else
                            ' <<brezpogoja>> means no condition is added: the marker is deleted
                            ' and only group and order are considered.
                            _sSelect = Replace(_sSelect, "<<brezpogoja>>", "")
                            'To pri infotip-u delavca ostane selectQuery "Select DEL... And <<brezpogoja>>"
                            If _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "GROUP") = 0 And InStr(1, UCase(_sSelect), "ORDER") = 0 And InStr(1, UCase(_sSelect), "<<BREZHAVING>>") = 0 And InStr(1, UCase(_sWhere), "<<BREZHAVING>>") = 0 Then
                                If Trim(_sOrder) <> "" And UCase(Trim(_HDA_SC._objDataReader("C_ORDER_GROUP").ToString)) <> "<<BREZORDER>>" Or Trim(_sOrder) <> "" And _HDA_SC._objDataReader("C_ORDER_GROUP").ToString.Trim = "" Then
                                    If InStr(1, UCase(_sOrder), "GROUP") = 0 And InStr(1, UCase(_sOrder), "ORDER") = 0 Then
                                        _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " ORDER BY " & _sOrder
                                    Else
                                        _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & "  " & _sOrder
                                    End If
                                Else
                                    _sSQL_Zadnji = _sSelect & " " & Trim(_sGroup) & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP").ToString)
                                End If
                            ElseIf _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "GROUP") = 0 And InStr(1, UCase(_sSelect), "ORDER") = 0 And (InStr(1, UCase(_sSelect), "<<BREZHAVING>>") <> 0 Or InStr(1, UCase(_sWhere), "<<BREZHAVING>>") <> 0) Then
                                If Trim(_sOrder) <> "" And UCase(Trim(_HDA_SC._objDataReader("C_ORDER_GROUP").ToString)) <> "<<BREZORDER>>" Then
                                    _sSQL_Zadnji = _sSelect & " " & _sOrder
                                Else
                                    _sSQL_Zadnji = _sSelect & " " & Trim(_HDA_SC._objDataReader("C_ORDER_GROUP").ToString)
                                End If
                            ElseIf _objFrm IsNot Nothing And InStr(1, UCase(_sSelect), "GROUP") <> 0 And (InStr(1, UCase(_sSelect), "<<BREZHAVING>>") = 0 And InStr(1, UCase(_sWhere), "<<BREZHAVING>>") = 0) And _sGroup <> "" Then
                                ' A GROUP select gets the form's group text only when HAVING is
                                ' not already present; ORDER BY is then added as above.
                                If InStr(1, UCase(_sSelect), "HAVING") = 0 Then _sSelect = _sSelect & " " & Trim(_sGroup)
                                If InStr(1, UCase(_sSelect), "ORDER") = 0 And Trim(_sOrder) <> "" Then _sSelect = _sSelect & IIf(InStr(UCase(_sOrder), "ORDER") = 0, " ORDER BY ", " ") & _sOrder
                                _sSQL_Zadnji = _sSelect
                            Else
                                _sSQL_Zadnji = _sSelect
                            End If
                        End If
                    End If
                    ' Markers are stripped before the named values are substituted.
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "<<BREZORDER>>", "")
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "<<brezorder>>", "")
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "<<brezhaving>>", "")
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "<<BREZHAVING>>", "")
                    ' The test ignores case but this Replace matches only "<<SIFRANT>>"; other
                    ' spellings fall through to the generic bracket clean-up below.
                    If InStr(UCase(_sSQL_Zadnji), "<<SIFRANT>>") <> 0 Then _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<SIFRANT>>", _sIme_Sifranta)
                    If InStr(UCase(_sSQL_Zadnji), "<<_GSLETOGK>>") <> 0 Then
                        ' Year tokens with the _gs prefix take only the last two characters of the
                        ' year value, while <<LETOGK>> and <<LETODK>> below take the full value.
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<_gsLetoGK>>", Right(AppVars._gsLetoGK, 2))
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<_GSLETOGK>>", Right(AppVars._gsLetoGK, 2))
                    End If
                    If InStr(UCase(_sSQL_Zadnji), "<<_GSLETODK>>") <> 0 Then
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<_gsLetoDK>>", Right(AppVars._gsLetoDK, 2))
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<_GSLETODK>>", Right(AppVars._gsLetoDK, 2))
                    End If
                    If InStr(UCase(_sSQL_Zadnji), "<<UPORABNIK>>") <> 0 Then
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<UPORABNIK>>", AppVars._gsUporabnik)
                        _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<uporabnik>>", AppVars._gsUporabnik)
                    End If
                    If InStr(UCase(_sSQL_Zadnji), "<<VREDNOST>>") <> 0 Then _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<VREDNOST>>", _sSifraIzpisa)
                    If InStr(UCase(_sSQL_Zadnji), "<<LETOGK>>") <> 0 Then _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<LETOGK>>", AppVars._gsLetoGK)
                    If InStr(UCase(_sSQL_Zadnji), "<<LETODK>>") <> 0 Then _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<LETODK>>", AppVars._gsLetoDK)
                    If InStr(UCase(_sSQL_Zadnji), "<<UPORABNIK>>") <> 0 Then _sSQL_Zadnji = Replace(Trim(_sSQL_Zadnji), "<<UPORABNIK>>", AppVars._gsUporabnik)
                    ' Any token still unresolved has only its brackets turned into spaces, so
                    ' "<<X>>" becomes " X " and the name stays in the SQL.
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "<<", " ")
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, ">>", " ")
                    ' Collapses a literal "GROUP BY '',''," into a plain " GROUP BY ".
                    _sSQL_Zadnji = Replace(_sSQL_Zadnji, "GROUP BY '','',", " GROUP BY ")
                End If
            End Using
        Catch _HEx As Exception
            ' Logged without Throw. The caller receives whatever _sSQL_Zadnji held at the time of
            ' the failure: empty, partly built, or Nothing if the failure came before the locals
            ' were set.
            HLovilecNapak._HisLog(_HEx.Message & "/" & _HEx.ToString, False)
        End Try
        Return _sSQL_Zadnji
    End Function
End Module
