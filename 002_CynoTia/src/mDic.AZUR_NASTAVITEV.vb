' Keeps per-user settings in the NASTAVITVE table and edits them through the PreglediPogoji
' dialog. _AZUR_NASTAVITEV first copies the defaults of user '001' for one VRSTA into the current
' user's rows. It then loads the current user's rows into the dialog's HiText and P_CheckBox1
' controls, using _VrniIndex_ChekBox to match each row to a checkbox. If the dialog closes with
' Tag "Shrani", it writes every control back, updating existing rows or inserting new ones.
' _VARUserNast reads a single setting by name, and when the row is missing it returns a typed
' default and inserts that default.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports ZedGraph
Imports System.Data

Partial Module mDic
    ''' <summary>
    ''' Matches on the second ":"-separated part of each checkbox's Tag, compared without regard to
    ''' case. It returns that checkbox's TabIndex minus one, so a TabIndex of 3 gives 2. It returns
    ''' -1 when no checkbox matches or when an exception is logged.
    ''' </summary>
    Public Function _VrniIndex_ChekBox(ByVal _sDataField As String, ByVal _ImeCheckBox As String, ByVal _objForma As Form) As Integer
        _VrniIndex_ChekBox = -1
        Dim objKontrolaCheckBox As CheckBox
        Dim sIme_In_DataField As String
        Dim aKontroleCB As Control()
        Try
            ' Find with True also searches nested containers, so every checkbox that shares this
            ' Name is checked.
            aKontroleCB = _objForma.Controls.Find(_ImeCheckBox, True)
            If aKontroleCB.GetLength(0) > 0 Then
                For iCB As Integer = 0 To aKontroleCB.Length - 1
                    objKontrolaCheckBox = aKontroleCB(iCB)
                    ' A Tag with no ":" throws here, and the catch then leaves the result at -1.
                    sIme_In_DataField = Split(objKontrolaCheckBox.Tag, ":")(1)
                    If sIme_In_DataField.ToUpper = _sDataField.ToUpper Then
                        _VrniIndex_ChekBox = objKontrolaCheckBox.TabIndex - 1
                        Exit For
                    End If
                Next iCB
            End If
        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            objKontrolaCheckBox = Nothing
            aKontroleCB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The dialog is set up before any database work, so its controls exist when values are loaded
    ''' into them.
    ''' </summary>
    Public Sub _AZUR_NASTAVITEV(_sTab As String, _sVrsta As String)
        Dim objSpremenljivkeZaSQL As New PreglediPogoji
        Dim aCheckNast As Control()
        Dim objHiTextN As HiText
        Dim objHiCheckN As CheckBox
        Dim iLabel As Integer
        Dim sSpremenljivka As String
        Dim sSQL As String
        Dim sVTipS As String
        Dim sOpis As String
        Dim sVrednostS As String
        Dim iIndex As Integer
        Dim t As New DataTable

        objSpremenljivkeZaSQL._sTabelaDic = _sTab
        objSpremenljivkeZaSQL._Azuriraj()

        Try
            Using objDataAccess As New HDABase("P", 120)
                ' Adds only the '001' rows of this VRSTA whose SPREMENLJIVKA the user does not yet
                ' have. Running it again therefore adds no duplicates.
                objDataAccess._sSQL = "INSERT INTO NASTAVITVE SELECT '" & _SqlNiz(AppVars._gsUporabnik) & "' AS UPORABNIK, SPREMENLJIVKA, TIP, VREDNOST, OPIS, LABELA, ZAPOREDJE, VRSTA,COLOR FROM NASTAVITVE WHERE UPORABNIK='001' AND VRSTA='" & _SqlNiz(_sVrsta) & "' AND SPREMENLJIVKA NOT IN (SELECT SPREMENLJIVKA FROM NASTAVITVE WHERE UPORABNIK='" & _SqlNiz(AppVars._gsUporabnik) & "')"
                objDataAccess._ExecuteStoredProcedure()
            End Using

            Using objDataAccess As New HDABase("P", 120)
                ' Loads every row of the user, not only this VRSTA, so settings from other groups
                ' also reach _VAR.
                objDataAccess._sSQL = "select * from nastavitve where  uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "'"
                objDataAccess._FillDataTable(t)
            End Using

            If t.Rows.Count > 0 Then
                _VAR("uporabnik", objSpremenljivkeZaSQL, AppVars._gsUporabnik)

                Dim objRowNast As DataRow
                For Each objRowNast In t.Rows
                    _VAR(objRowNast("spremenljivka").ToString, objSpremenljivkeZaSQL, objRowNast("vrednost").ToString)
                    ' Converts the row's variable name to the index expected by _SetVred_ChekBox.
                    ' A result of -1 means no checkbox is bound to it.
                    iIndex = _VrniIndex_ChekBox(objRowNast("spremenljivka"), "P_CheckBox1", objSpremenljivkeZaSQL)
                    If iIndex >= 0 Then
                        ' Both "1" and "-1" count as checked, which matches the two checked values
                        ' written below for the SQL and non-SQL providers.
                        _SetVred_ChekBox(iIndex, "P_CheckBox1", objSpremenljivkeZaSQL, IIf((objRowNast("vrednost").ToString = "1" Or objRowNast("vrednost").ToString = "-1"), True, False))
                    End If
                Next objRowNast
            Else
                _Pocisti_Hitext(objSpremenljivkeZaSQL)
                _VAR("uporabnik", objSpremenljivkeZaSQL, AppVars._gsUporabnik)
            End If

            ' Runs modally, and the save block reads the Tag the dialog leaves behind.
            objSpremenljivkeZaSQL.ShowDialog()

            If objSpremenljivkeZaSQL.Tag = "Shrani" Then
                ' Searches by control Name, so only editors named exactly "HiText" are saved.
                aCheckNast = objSpremenljivkeZaSQL.Controls.Find("HiText", True)

                For iLabel = 0 To aCheckNast.Length - 1
                    objHiTextN = aCheckNast(iLabel)
                    ' The UPORABNIK field holds the user name set above and is never stored as a
                    ' setting.
                    If UCase(objHiTextN._sDataField) = "UPORABNIK" Then Continue For

                    ' The existence check only builds sSQL. The write itself runs on a new HDABase
                    ' once this block, with its reader, has been disposed.
                    Using objDataAccess As New HDABase("P", 120)
                        objDataAccess._sSQL = "select * from nastavitve where  uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' AND  SPREMENLJIVKA='" & _SqlNiz(objHiTextN._sDataField) & "' "
                        objDataAccess._FillDataReader()
                        If objDataAccess._objDataReader.HasRows Then
                            sSQL = "update nastavitve set vrednost='" & _SqlNiz(objHiTextN._Vsebina) & "' where  uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' AND SPREMENLJIVKA='" & _SqlNiz(objHiTextN._sDataField) & "' "
                        Else
                            sOpis = objHiTextN._Opis
                            ' A right-aligned field is stored with type N and any other with type
                            ' S, the same codes _VARUserNast accepts.
                            If objHiTextN._Poravnava = HiText.Poravnave.Right Then
                                sVrednostS = "N"
                            Else
                                sVrednostS = "S"
                            End If
                            ' Gives the column values in table order, ending with LABELA 'H',
                            ' ZAPOREDJE 1, this VRSTA and an empty COLOR.
                            sVTipS = "'" & _SqlNiz(AppVars._gsUporabnik) & "','" & _SqlNiz(objHiTextN._sDataField) & "','" & sVrednostS & "','" & _SqlNiz(objHiTextN._Vsebina) & "','" & _SqlNiz(sOpis) & "','H', 1, '" & _SqlNiz(_sVrsta) & "',''"
                            sSQL = "insert into nastavitve values(" & sVTipS & ")"
                        End If
                    End Using

                    Using objDataAccess As New HDABase("P", 120)
                        objDataAccess._sSQL = sSQL
                        objDataAccess._ExecuteStoredProcedure()
                    End Using
                Next iLabel

                aCheckNast = objSpremenljivkeZaSQL.Controls.Find("P_CheckBox1", True)
                For iLabel = 0 To aCheckNast.Length - 1
                    objHiCheckN = aCheckNast(iLabel)
                    ' The variable name comes from the same Tag format that _VrniIndex_ChekBox
                    ' reads.
                    sSpremenljivka = Split(objHiCheckN.Tag, ":")(1)
                    If UCase(sSpremenljivka) = "UPORABNIK" Then Continue For
                    Using objDataAccess As New HDABase("P", 120)
                        objDataAccess._sSQL = "select * from nastavitve where  uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' AND SPREMENLJIVKA='" & _SqlNiz(sSpremenljivka) & "' "
                        objDataAccess._FillDataReader()
                        If objDataAccess._objDataReader.HasRows Then
                            ' Checked stores 1 when the provider is "SQL" and -1 otherwise;
                            ' unchecked stores 0.
                            sSQL = "update nastavitve set vrednost='" & IIf(objHiCheckN.Checked, IIf(AppVars._gsProvider = "SQL", 1, -1), 0) & "' where  uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' AND SPREMENLJIVKA='" & _SqlNiz(sSpremenljivka) & "' "
                        Else
                            sOpis = objHiCheckN.Text
                            ' New checkbox rows get type L, with the checkbox caption as the
                            ' description.
                            sVTipS = "'" & _SqlNiz(AppVars._gsUporabnik) & "','" & _SqlNiz(sSpremenljivka) & "','L','" & IIf(objHiCheckN.Checked, IIf(AppVars._gsProvider = "SQL", 1, -1), 0) & "','" & _SqlNiz(sOpis) & "'," &
                                                                                         "'H', 1, '" & _SqlNiz(_sVrsta) & "',''"
                            sSQL = "insert into nastavitve values(" & sVTipS & ")"
                        End If

                    End Using

                    Using objDataAccess As New HDABase("P", 120)
                        objDataAccess._sSQL = sSQL
                        objDataAccess._ExecuteStoredProcedure()
                    End Using
                Next iLabel

                ' After saving, this refreshes the global flag from the NELISTBOXHiText row. If
                ' that row is absent, the flag keeps its previous value.
                Using ObjDataAccess As New HDABase("P", 120)
                    ObjDataAccess._sSQL = "select vrednost from nastavitve where uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' and spremenljivka='NELISTBOXHiText'"
                    ObjDataAccess._FillDataReader()
                    If ObjDataAccess._objDataReader.HasRows Then
                        ObjDataAccess._objDataReader.Read()
                        AppVars._gbNePrikaziListBoxHiText = JeNul(ObjDataAccess._objDataReader.Item(0), False)
                    End If
                End Using

            End If

        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            ' Runs even after a logged exception, so the dialog is always disposed.
            t.Clear()
            t = Nothing
            objSpremenljivkeZaSQL.Dispose()
            objSpremenljivkeZaSQL.Close()
            objSpremenljivkeZaSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' The return type is String, so typed values come back as text. A stored "1" with type L gives
    ''' "True", and a numeric value goes through CDbl first.
    ''' </summary>
    Public Function _VARUserNast(_sIme As String, sTipSpr As String) As String
        Dim t As New DataTable
        Try
            Using objDataAccess As New HDABase("P", 120)
                ' The name is upper-cased both in the lookup and in the insert below, so lookups
                ' ignore case as long as the rows were written by this function.
                objDataAccess._sSQL = "select * from nastavitve where SPREMENLJIVKA='" & _SqlNiz(_sIme.ToUpper) & "' and uporabnik='" & _SqlNiz(AppVars._gsUporabnik) & "' "
                objDataAccess._FillDataTable(t)
            End Using
            If t.Rows.Count > 0 Then
                If sTipSpr = "N" Then
                    _VARUserNast = CDbl(JeNul(t.Rows(0)("VREDNOST"), 0))
                ElseIf sTipSpr = "S" Then
                    _VARUserNast = JeNul(t.Rows(0)("VREDNOST"), "")
                ElseIf sTipSpr = "L" Then
                    _VARUserNast = CBool(JeNul(t.Rows(0)("VREDNOST"), 0))
                End If
            Else
                ' For a missing row the default is returned and also persisted. Type L defaults to
                ' "0", not "False". For a type other than N, S or L no branch runs, and the
                ' inserted value is empty.
                If sTipSpr = "N" Then
                    _VARUserNast = 0
                ElseIf sTipSpr = "S" Then
                    _VARUserNast = ""
                ElseIf sTipSpr = "L" Then
                    _VARUserNast = 0
                End If
                Using objDataAccess As New HDABase("P", 120)
                    ' The insert fills the first five columns as user, name, type, value and
                    ' description, with the name used as the description, and leaves the remaining
                    ' four empty.
                    objDataAccess._sSQL = "insert into nastavitve values('" & _SqlNiz(AppVars._gsUporabnik) & "','" & _SqlNiz(_sIme.ToUpper) & "','" & _SqlNiz(sTipSpr) & "','" & _VARUserNast & "','" & _SqlNiz(_sIme.ToUpper) & "','','','','')"
                    objDataAccess._ExecuteStoredProcedure()
                End Using

            End If
        Catch ex As Exception
            _HisLog(ex.ToString, False)
        End Try
    End Function
End Module
