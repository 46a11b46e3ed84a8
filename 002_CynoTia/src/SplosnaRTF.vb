Option Strict Off
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Partial Public Class SplosnaRTF
    Inherits System.Windows.Forms.Form

    Public Sub _MojHiText_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim uMojHiText As HiText = DirectCast(sender, HiText)

        If UCase(_sTabelaDic) = "SEZNAMDENARJA" Then

            If SplosneFinP._Left(UCase(uMojHiText._sDataField), 6) <> "VRECKA" And UCase(uMojHiText._sDataField) <> "X" Then
                Dim dSumBelih As Decimal = 0
                Dim cMojTB() As Control = Me.Controls.Find("HiText", True)
                For x As Integer = 0 To UBound(cMojTB)
                    Dim uMojTB1 As HiText = DirectCast(cMojTB(x), HiText)
                    If SplosneFinP._Left(UCase(uMojTB1._sDataField), 6) = "ENOTAC" Then
                        dSumBelih += CInt(uMojTB1._Vsebina) * (SplosneFinP._Right(uMojTB1._sDataField, 2) / 100)
                    ElseIf SplosneFinP._Left(UCase(uMojTB1._sDataField), 5) = "ENOTA" Then
                        dSumBelih += CInt(uMojTB1._Vsebina) * SplosneFinP._Right(uMojTB1._sDataField, 3)
                    End If
                Next
                _VAR("SUMZNESEK", Me, dSumBelih)
            End If
        ElseIf _sTabelaDic = "GLAVA" And uMojHiText._sDataField = "STAVANSA" And uMojHiText._Vsebina <> "" Then
            Dim dZnesekPredpl As Decimal
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "' and racun='" & _sStevilkaDok & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                Else
                    dZnesekPredpl = 0
                End If
            End Using

            If dZnesekPredpl <> 0 Then
                _VrniHitext("ZNESEKPREDPL", Me, "HiText")._Vsebina = dZnesekPredpl
            Else
                Using Glava As New HDABase("P", 120)
                    Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                    Glava._FillDataReader()
                    If Glava._objDataReader.HasRows = True Then
                        Glava._objDataReader.Read()
                        dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                    Else
                        dZnesekPredpl = 0
                    End If
                End Using

                _VrniHitext("ZNESEKPREDPL", Me, "HiText")._Vsebina = CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl
                If CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl = 0 Then
                    _MojMsg(Prevodi._Prevedi("Avansi račun je bil že v celoti povezan z negotovinskim računom!"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    uMojHiText._Vsebina = ""
                End If
            End If
        ElseIf _sTabelaDic = "GLAVA" And uMojHiText._sDataField = "STAVANSA2" And uMojHiText._Vsebina <> "" Then
            Dim dZnesekPredpl As Decimal
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "' and racun='" & _sStevilkaDok & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                Else
                    dZnesekPredpl = 0
                End If
            End Using

            If dZnesekPredpl <> 0 Then
                _VrniHitext("ZNESEKPREDPL2", Me, "HiText")._Vsebina = dZnesekPredpl
            Else
                Using Glava As New HDABase("P", 120)
                    Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                    Glava._FillDataReader()
                    If Glava._objDataReader.HasRows = True Then
                        Glava._objDataReader.Read()
                        dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                    Else
                        dZnesekPredpl = 0
                    End If
                End Using

                _VrniHitext("ZNESEKPREDPL2", Me, "HiText")._Vsebina = CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl
                If CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl = 0 Then
                    _MojMsg(Prevodi._Prevedi("Avansi račun je bil že v celoti povezan z negotovinskim računom!"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    uMojHiText._Vsebina = ""
                End If
            End If
        ElseIf _sTabelaDic = "GLAVA" And uMojHiText._sDataField = "STAVANSA3" And uMojHiText._Vsebina <> "" Then
            Dim dZnesekPredpl As Decimal
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "' and racun='" & _sStevilkaDok & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                Else
                    dZnesekPredpl = 0
                End If
            End Using

            If dZnesekPredpl <> 0 Then
                _VrniHitext("ZNESEKPREDPL3", Me, "HiText")._Vsebina = dZnesekPredpl
            Else
                Using Glava As New HDABase("P", 120)
                    Glava._sSQL = "select sum(znespredp) from avanrac where stevilka='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                    Glava._FillDataReader()
                    If Glava._objDataReader.HasRows = True Then
                        Glava._objDataReader.Read()
                        dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                    Else
                        dZnesekPredpl = 0
                    End If
                End Using

                _VrniHitext("ZNESEKPREDPL3", Me, "HiText")._Vsebina = CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl
                If CDbl(uMojHiText._ulblOpisSifre.Text) - dZnesekPredpl = 0 Then
                    _MojMsg(Prevodi._Prevedi("Avansi račun je bil že v celoti povezan z negotovinskim računom!"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    uMojHiText._Vsebina = ""
                End If
            End If
        ElseIf _sTabelaDic = "GLAVA" And uMojHiText._sDataField.ToUpper = "N_PREDPLACILO" Then
            If _VARGLOB("MIT", "L", Nothing, False) = True Then
                Dim MojoRezult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.No
                Dim dZnesekPredpl As Decimal = 0
                If uMojHiText._Vsebina = 0 Then
                    MojoRezult = _MojMsg("Ali izberem vsa predplačila?", "Vprašanje!", _
                                    System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1, "", "")

                    If MojoRezult = Windows.Forms.DialogResult.Yes Then
                        Using Glava As New HDABase("P", 120)
                            Glava._sSQL = "SELECT SUM(ZNESEK) FROM OBROKIPLAC WHERE EXISTS(SELECT DISTINCT PRENOS_IZ, PRENOS_V FROM ZGODOVINA C WHERE " & _
                                          "  c.PRENOS_V='" & _sStevilkaDok & "' AND SUBSTRING(c.PRENOS_IZ,5,1)='P' and c.prenos_iz=stevilka) " & _
                                            "  or  EXISTS(SELECT DISTINCT PRENOS_IZ, PRENOS_V FROM ZGODOVINA a WHERE " & _
                                          " a.PRENOS_V='" & _sStevilkaDok & "' AND SUBSTRING(A.PRENOS_IZ,5,1)='A' " & _
                                          " and exists (SELECT DISTINCT PRENOS_IZ, PRENOS_V FROM ZGODOVINA f WHERE a.prenos_iz=f.prenos_v  " & _
                                           " AND SUBSTRING(f.PRENOS_IZ,5,1)='P' AND STEVILKA=f.PRENOS_IZ))"
                            Glava._FillDataReader()
                            If Glava._objDataReader.HasRows = True Then
                                Glava._objDataReader.Read()
                                dZnesekPredpl = JeNul(Glava._objDataReader(0), 0)
                            End If
                        End Using
                        uMojHiText._Vsebina = dZnesekPredpl

                    End If
                End If
            End If
        ElseIf (uMojHiText._sDataField = "SIFRA" And uMojHiText._Vsebina <> uMojHiText._StaraVred) And _sTabelaDic = "GLAVA" Then
            Dim sOznakaDOK As String = ""
            Dim sImeFakturista As String = ""
            Dim sVsebinaMemo As String = ""
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select konec ,oznakadok from glava where sifra='" & _VAR("sifra", Me) & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    sOznakaDOK = Glava._objDataReader("oznakadok").ToString
                    _VAR("KONEC", Me, JeNul(Glava._objDataReader("konec"), ""))
                    sVsebinaMemo = Glava._objDataReader("konec").ToString
                End If
            End Using
            If _VARGLOB("IZPFAKTUR", "L", Nothing, False) = True And InStr("EGO", sOznakaDOK) = 0 Then
                sImeFakturista = ""
                Using Glava As New HDABase("P", 120)
                    Glava._sSQL = "select naziv from uporabnik where uporabnik='" & _gsUporabnik & "'"
                    Glava._FillDataReader()
                    If Glava._objDataReader.HasRows = True Then
                        Glava._objDataReader.Read()
                        sImeFakturista = Glava._objDataReader("naziv").ToString
                    End If
                End Using
                If sImeFakturista <> "" Then
                    If sOznakaDOK = "N" Then
                        If SplosneFinP._Left(sVsebinaMemo, 5).ToUpper = "{\RTF" Then
                            sVsebinaMemo = SplosneFinP._Left(sVsebinaMemo, Len(sVsebinaMemo) - 3) & "\par" & vbCrLf & _
                                    "Fakturiral: " & vbCrLf & sImeFakturista & SplosneFinP._Right(sVsebinaMemo, 3)
                        Else
                            sVsebinaMemo = sVsebinaMemo & vbCrLf & "Fakturiral: " & vbCrLf & sImeFakturista
                        End If
                    Else
                        If SplosneFinP._Left(sVsebinaMemo, 5).ToUpper = "{\RTF" Then
                            sVsebinaMemo = SplosneFinP._Left(sVsebinaMemo, Len(sVsebinaMemo) - 3) & "\par" & vbCrLf & _
                                    "Sestavil: " & vbCrLf & sImeFakturista & SplosneFinP._Right(sVsebinaMemo, 3)

                        Else
                            sVsebinaMemo = sVsebinaMemo & vbCrLf & "Sestavil: " & vbCrLf & sImeFakturista
                        End If

                    End If
                    _VAR("KONEC", Me, sVsebinaMemo)
                End If
            End If
        ElseIf (uMojHiText._sDataField = "SIFRA" And uMojHiText._Vsebina <> uMojHiText._StaraVred) And _sTabelaDic = "BRANOLIO_STRANKA_RAMPA" Then
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "select e.*, st.Naziv1 from Branolio_Stranka_Rampa e LEFT JOIN stranke st ON e.Sifra=St.Sifra where e.sifra='" & _VAR("SIFRA", Me) & "'"
                hdb._FillDataReader()
                If hdb._objDataReader.HasRows = True Then
                    hdb._objDataReader.Read()
                    _VAR("NAZIV", Me, JeNul(hdb._objDataReader("Naziv"), ""))
                    _VAR("RAMPA", Me, JeNul(hdb._objDataReader("Rampa"), ""))
                    _VrniHitext("SIFRA", Me, "HiText")._ulblOpisSifre.Text = JeNul(hdb._objDataReader("Naziv1"), "")
                End If
            End Using
        ElseIf uMojHiText._sDataField = "RAMPA" And _sTabelaDic = "BRANOLIO_STRANKA_RAMPA" Then
            uMojHiText._Vsebina = _JeCifraSifra(uMojHiText._Vsebina, 7)
        ElseIf uMojHiText._sDataField.ToUpper = "STEVILKA" And _sTabelaDic = "Sladoled_GP" Then
            Using Hdb As New HDABase("P", 120)
                Hdb._sSQL = "select * from Sladoled_GP where stevilka='" & _VAR("STEVILKA", Me) & "'"
                Hdb._FillDataReader()
                If Hdb._objDataReader.HasRows = True Then
                    Hdb._objDataReader.Read()
                    _VAR("DATUM", Me, Hdb._objDataReader("Datum"))
                    _VAR("SADNI", Me, JeNul(Hdb._objDataReader("sadni"), 0))
                    _VAR("MLECNI", Me, JeNul(Hdb._objDataReader("mlecni"), 0))
                    _VAR("OSTANEKSADNI", Me, JeNul(Hdb._objDataReader("ostaneksadni"), 0))
                    _VAR("OSTANEKMLECNI", Me, JeNul(Hdb._objDataReader("ostanekmlecni"), 0))
                Else
                    _VAR("DATUM", Me, Now.Date)
                    _VAR("SADNI", Me, 0)
                    _VAR("MLECNI", Me, 0)
                    _VAR("OSTANEKSADNI", Me, 0)
                    _VAR("OSTANEKMLECNI", Me, 0)
                End If
            End Using
        ElseIf uMojHiText._sDataField.ToUpper = "STEVILKARACUNA" And _sTabelaDic = "HitraBlagajna_GPF5" Then
            Dim ZapDok As String = ""
            ZapDok = _MyYear(SplosneFinP._MojDATE()).ToString.Trim & "H00" & SplosneFinP._Right("000000" & Trim(_VAR("STEVILKARACUNA", Me)), 6)
            Dim dt As New DataTable
            Using Hdb As New HDABase("P", 120)
                Hdb._sSQL = "select * from HRACUN where stevilka='" & ZapDok & "'"
                Hdb._FillDataTable(dt)
            End Using
            If dt.Rows.Count = 0 Then
                _MojMsg(Prevodi._Prevedi("RAČUN: ") & ZapDok & Prevodi._Prevedi(" NE OBSTAJA!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                        MessageBoxDefaultButton.Button1, "", "")
                e.Cancel = True
                dt.Dispose()
                dt = Nothing
            Else
                If dt.Rows(0).Item("Kumulativa") <> 0 Then
                    _MojMsg(Prevodi._Prevedi("RAČUN: ") & ZapDok & Prevodi._Prevedi(" JE ŽE ZAKLJUČEN!") & vbCrLf & Prevodi._Prevedi("POPRAVLJANJE NI DOVOLJENO!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                        MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                    dt.Dispose()
                    dt = Nothing
                Else
                    Dim dt1 As New DataTable
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select * from SEZNAMNP where stevilka='" & ZapDok & "' and sifra<>' 1'"
                        Hdb._FillDataTable(dt1)
                        If dt1.Rows.Count > 0 Then
                            _VAR("VRSTAPLACI", Me, dt1.Rows(0).Item("SIFRA"))
                            _VAR("ZNESEKPLAC", Me, dt1.Rows(0).Item("ZNESEK"))
                            _VAR("MIZA", Me, dt.Rows(0).Item("MIZA"))
                            _VAR("DATUM", Me, dt.Rows(0).Item("DATUM"))
                            _VAR("ZNESEK", Me, dt.Rows(0).Item("ZNESEK"))
                            _VAR("STRANKA", Me, dt.Rows(0).Item("STRANKA"))
                            _VAR("OPISKUPCA", Me, dt.Rows(0).Item("OPISKUPCA"))
                        Else
                            dt1.Clear()
                            Hdb._sSQL = "select * from SEZNAMNP where stevilka='" & ZapDok & "' and sifra=' 1' and razlika=0"
                            Hdb._FillDataTable(dt1)
                            If dt1.Rows.Count > 0 Then
                                _VAR("VRSTAPLACI", Me, dt1.Rows(0).Item("SIFRA"))
                                _VAR("ZNESEKPLAC", Me, dt1.Rows(0).Item("ZNESEK"))
                            Else
                                _VAR("VRSTAPLACI", Me, " 1")
                                _VAR("ZNESEKPLAC", Me, 0)
                            End If
                            _VAR("MIZA", Me, dt.Rows(0).Item("MIZA"))
                            _VAR("DATUM", Me, dt.Rows(0).Item("DATUM"))
                            _VAR("ZNESEK", Me, dt.Rows(0).Item("ZNESEK"))
                            _VAR("STRANKA", Me, dt.Rows(0).Item("STRANKA"))
                            _VAR("OPISKUPCA", Me, dt.Rows(0).Item("OPISKUPCA"))
                        End If
                    End Using
                    dt1.Dispose()
                    dt1 = Nothing
                    dt.Dispose()
                    dt = Nothing
                End If
            End If
        ElseIf uMojHiText._sDataField.ToUpper = "STEVILKARACUNA" And _sTabelaDic = "HitraBlagajna_TPF5" Then
            Dim ZapDok As String = ""
            Dim sOBRE As String = "00"
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "SELECT OBRE FROM DOKUMENTI WHERE TABELA='HRACUN' AND OBRE<>'' "
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    sOBRE = Glava._objDataReader(0).ToString
                End If
            End Using
            If sOBRE = "" Then sOBRE = "00"
            ZapDok = _MyYear(SplosneFinP._MojDATE()).ToString.Trim & "H" & sOBRE & SplosneFinP._Right("000000" & Trim(_VAR("STEVILKARACUNA", Me)), 6)
            Dim dt As New DataTable
            Using Hdb As New HDABase("P", 120)
                Hdb._sSQL = "select * from HRACUN where stevilka='" & ZapDok & "'"
                Hdb._FillDataTable(dt)
            End Using
            If dt.Rows.Count = 0 Then
                _MojMsg(Prevodi._Prevedi("RAČUN: ") & ZapDok & Prevodi._Prevedi(" NE OBSTAJA!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                        MessageBoxDefaultButton.Button1, "", "")
                e.Cancel = True
                dt.Dispose()
                dt = Nothing
            Else
                If dt.Rows(0).Item("Kumulativa") <> 0 Then
                    _MojMsg(Prevodi._Prevedi("RAČUN: ") & ZapDok & Prevodi._Prevedi(" JE ŽE ZAKLJUČEN!") & vbCrLf & Prevodi._Prevedi("POPRAVLJANJE NI DOVOLJENO!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                        MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                    dt.Dispose()
                    dt = Nothing
                Else

                    Dim dt1 As New DataTable
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select * from SEZNAMNP where stevilka='" & ZapDok & "' and sifra<>' 1'"
                        Hdb._FillDataTable(dt1)
                        If dt1.Rows.Count > 0 Then
                            _VAR("VRSTAPLACI", Me, dt1.Rows(0).Item("SIFRA"))
                            _VAR("ZNESEKPLAC", Me, dt1.Rows(0).Item("ZNESEK"))
                            _VAR("CAS", Me, dt.Rows(0).Item("CAS"))
                            _VAR("DATUM", Me, dt.Rows(0).Item("DATUM"))
                            _VAR("ZNESEK", Me, dt.Rows(0).Item("ZNESEK"))
                            _VAR("STRANKA", Me, dt.Rows(0).Item("STRANKA"))
                            _VAR("OPISKUPCA", Me, dt.Rows(0).Item("OPISKUPCA"))
                        Else
                            dt1.Clear()
                            Hdb._sSQL = "select * from SEZNAMNP where stevilka='" & ZapDok & "' and sifra=' 1' and razlika=0"
                            Hdb._FillDataTable(dt1)
                            If dt1.Rows.Count > 0 Then
                                _VAR("VRSTAPLACI", Me, dt1.Rows(0).Item("SIFRA"))
                                _VAR("ZNESEKPLAC", Me, dt1.Rows(0).Item("ZNESEK"))
                            Else
                                _VAR("VRSTAPLACI", Me, " 1")
                                _VAR("ZNESEKPLAC", Me, 0)
                            End If
                            _VAR("CAS", Me, dt.Rows(0).Item("CAS"))
                            _VAR("DATUM", Me, dt.Rows(0).Item("DATUM"))
                            _VAR("ZNESEK", Me, dt.Rows(0).Item("ZNESEK"))
                            _VAR("STRANKA", Me, dt.Rows(0).Item("STRANKA"))
                            _VAR("OPISKUPCA", Me, dt.Rows(0).Item("OPISKUPCA"))
                        End If
                    End Using
                    dt1.Dispose()
                    dt1 = Nothing
                    dt.Dispose()
                    dt = Nothing
                End If
            End If
        ElseIf uMojHiText._sDataField.ToUpper = "STEVILKADOBAVNICE" And _sTabelaDic = "HitraBlagajna_TPDOBINT" Then
            uMojHiText._OpisSifre = _MyYear(SplosneFinP._MojDATE()) & "A50" & SplosneFinP._Right("000000" & Trim(uMojHiText._Vsebina), 6)
        ElseIf uMojHiText._sDataField.ToUpper = "STRANKA" And (_sTabelaDic = "HitraBlagajna_GPF5" Or _sTabelaDic = "HitraBlagajna_TPF5") Then
            Using Hdb As New HDABase("P", 120)
                Hdb._sSQL = "select NAZIV1 from STRANKE where SIFRA='" & _VAR("STRANKA", Me) & "'"
                Hdb._FillDataReader()
                If Hdb._objDataReader.HasRows = True Then
                    Hdb._objDataReader.Read()
                    _VAR("OPISKUPCA", Me, Hdb._objDataReader("Naziv1"))
                Else
                    _VAR("OPISKUPCA", Me, "")
                End If
            End Using
        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC_PRE" And uMojHiText._sDataField.ToUpper = "ZAPOREDJE" Then
            Dim dTbl As New DataTable

            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "select * from obrokiplac where stevilka='" & _VAR("STEVILKA", Me) & "' and zaporedje='" & Replace(uMojHiText._Vsebina, "'", "''") & "' order by zaporedje desc"
                hdb._FillDataTable(dTbl)
            End Using
            If dTbl.Rows.Count > 0 Then
                _VAR("znesek", Me, dTbl.Rows(0).Item("znesek"))
                _VAR("ZAPOREDJE", Me, dTbl.Rows(0).Item("zaporedje"))
                _VAR("datum", Me, dTbl.Rows(0).Item("datum"))
                _VAR("banka", Me, dTbl.Rows(0).Item("banka"))
                _VAR("dokument", Me, dTbl.Rows(0).Item("dokument"))
            End If
            If Not dTbl Is Nothing Then
                dTbl.Dispose()
                dTbl = Nothing
            End If
        ElseIf uMojHiText._sDataField.ToUpper = "ZAPOREDJE" And uMojHiText._StaraVred <> uMojHiText._Vsebina And UCase(_sTabelaDic) <> "OBROKIPLAC" And UCase(_sTabelaDic) <> "OBROKIPLAC_PR" Then
            Exit Sub
        ElseIf (uMojHiText._sDataField.ToUpper = "DEVIZA" Or uMojHiText._sDataField.ToUpper = "DATUM") And _sTabelaDic = "TECAJ" Then
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "SELECT * FROM TECAJ WHERE DATUM=" & _PretvoriV_SQLDatum(_VAR("DATUM", Me), False) & " and deviza='" & _VAR("DEVIZA", Me) & "'"
                hdb._FillDataReader()
                If hdb._objDataReader.HasRows = True Then
                    hdb._objDataReader.Read()
                    _VAR("DEVIZA", Me, hdb._objDataReader("DEVIZA"))
                    _VAR("ENOTA", Me, hdb._objDataReader("ENOTA"))
                    _VAR("DATUM", Me, hdb._objDataReader("DATUM"))
                    _VAR("SREDNJI", Me, hdb._objDataReader("SREDNJI"))
                Else
                    _VAR("SREDNJI", Me, 0)
                End If
            End Using
        ElseIf uMojHiText._sDataField.ToUpper = "SIFRABLAGA" And _sTabelaDic = "Doloci_sifro_gumbu_HB_GP" Then
            _VAR("Naziv", Me, uMojHiText._ulblOpisSifre.Text)
        ElseIf uMojHiText._sDataField.ToUpper = "STCS_PREJEM" And _sTabelaDic = "PRENOS_CS_PREJEM_NA_PREJEM" Then
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "SELECT * FROM TECAJ WHERE DATUM in (SELECT DATUM FROM CS_PREJEM WHERE Stevilka='" & _VAR("STCS_PREJEM", Me) & "') and deviza in (SELECT IMEVAL FROM CS_PREJEM WHERE Stevilka='" & _VAR("STCS_PREJEM", Me) & "')"
                hdb._FillDataReader()
                If hdb._objDataReader.HasRows = True Then
                    hdb._objDataReader.Read()
                    _VAR("IMETECAJA", Me, hdb._objDataReader("DEVIZA"))
                    _VAR("DATUM", Me, hdb._objDataReader("DATUM"))
                    _VAR("SREDNJI", Me, hdb._objDataReader("SREDNJI"))
                Else
                    _VAR("SREDNJI", Me, 0)
                End If
            End Using
        ElseIf _sTabelaDic.ToUpper = "PRENOS_DOS_PREJEM_NA_RACUN" And uMojHiText._sDataField.ToUpper = "STRANKA" Then
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "SELECT TPPOT FROM STRANKE WHERE SIFRA='" & _VAR("STRANKA", Me) & "'"
                hdb._FillDataReader()
                If hdb._objDataReader.HasRows = True Then
                    hdb._objDataReader.Read()
                    If hdb._objDataReader("TPPOT").ToString = "" Then
                        _MojMsg("STRANKA: " & _VAR("STRANKA", Me) & " NIMA VPISANE POTI!" & vbCrLf & "NADALJEVANJE ZAVRNJENO!", "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                    MessageBoxDefaultButton.Button1, "", "")
                        _VAR("STRANKA", Me, "")
                        e.Cancel = True
                    Else
                        _gsDBF = hdb._objDataReader("TPPOT").ToString
                    End If
                Else
                    _MojMsg(Prevodi._Prevedi("STRANKA: ") & _VAR("STRANKA", Me) & Prevodi._Prevedi(" NIMA VPISANE POTI!") & vbCrLf & Prevodi._Prevedi("NADALJEVANJE ZAVRNJENO!"), "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                    MessageBoxDefaultButton.Button1, "", "")
                    _VAR("STRANKA", Me, "")
                    e.Cancel = True
                End If

            End Using
        ElseIf (uMojHiText._sDataField.ToUpper = "IMEVAL" Or uMojHiText._sDataField.ToUpper = "LETO" Or uMojHiText._sDataField.ToUpper = "MESEC") And _sTabelaDic = "CS_TECAJCARINSKI" Then
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "SELECT * FROM CS_TECAJCARINSKI WHERE MESEC=" & Val(_VAR("MESEC", Me)) & " AND LETO=" & Val(_VAR("LETO", Me)) & " and IMEVAL='" & Replace(_VAR("IMEVAL", Me), "'", "''") & "'"
                hdb._FillDataReader()
                If hdb._objDataReader.HasRows = True Then
                    hdb._objDataReader.Read()
                    _VAR("IMEVAL", Me, hdb._objDataReader("IMEVAL"))
                    _VAR("ENOTA", Me, hdb._objDataReader("ENOTA"))
                    _VAR("MESEC", Me, hdb._objDataReader("MESEC"))
                    _VAR("LETO", Me, hdb._objDataReader("LETO"))
                    _VAR("SREDNJI", Me, hdb._objDataReader("SREDNJI"))
                Else
                    _VAR("SREDNJI", Me, 0)
                End If
            End Using
        ElseIf _sTabelaDic = "BPOROCI" Then
            If uMojHiText._sDataField.ToUpper = "CZNESEK" Then
                _VAR("CNAKAZILO", Me, uMojHiText._Vsebina)
            ElseIf uMojHiText._sDataField.ToUpper = "KZNESEK" Then
                _VAR("KNAKAZILO", Me, uMojHiText._Vsebina)
            ElseIf uMojHiText._sDataField.ToUpper = "TZNESEK" Then
                _VAR("TNAKAZILO", Me, uMojHiText._Vsebina)
            ElseIf uMojHiText._sDataField.ToUpper = "KZNESEK_P" Then
                _VAR("KNAKAZILO_P", Me, uMojHiText._Vsebina)
            End If
            _VAR("SUMNAKAZIL", Me, CDbl(_VAR("GNAKAZILO", Me)) + _VAR("KNAKAZILO", Me) + _VAR("CNAKAZILO", Me) + _VAR("SNAKAZILO", Me) + _VAR("TNAKAZILO", Me) + _VAR("KNAKAZILO_P", Me))
            _VAR("BOSTANEK", Me, CDbl(_VAR("ZSTANJE", Me)) + _VAR("GZNESEK", Me) + _VAR("KZNESEK", Me) + _VAR("CZNESEK", Me) + _VAR("tZNESEK", Me) + _VAR("GZNESEK_P", Me) + _VAR("KZNESEK_P", Me) - _VAR("SUMNAKAZIL", Me))
            If uMojHiText._sDataField.ToUpper = "GZNESEK" Or uMojHiText._sDataField.ToUpper = "KZNESEK" Or uMojHiText._sDataField.ToUpper = "CZNESEK" Or _
                uMojHiText._sDataField.ToUpper = "TZNESEK" Or uMojHiText._sDataField.ToUpper = "GZNESEK_P" Or uMojHiText._sDataField.ToUpper = "KZNESEK_P" Then
                _VAR("BSTANJE", Me, CDbl(_VAR("ZSTANJE", Me)) + _VAR("GZNESEK", Me) + _VAR("KZNESEK", Me) + _VAR("CZNESEK", Me) + _VAR("TZNESEK", Me) + _VAR("GZNESEK_P", Me) + _VAR("KZNESEK_P", Me))
            ElseIf uMojHiText._sDataField.ToUpper = "STEVILKA1" And uMojHiText._Vsebina <> uMojHiText._StaraVred Then

            End If

        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC" And uMojHiText._sDataField.ToUpper = "ZAPDOK" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then 'zapdok OBROKIPLACANJE
            Dim sOBRE As String = "00"

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select obre from dokumenti where tabela='NRACUN' AND oznakaSKUPAJ='N'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    sOBRE = Glava._objDataReader(0).ToString
                    If sOBRE = "" Then sOBRE = "00"

                End If
            End Using
            _sStevilka = _MyYear(Now.Date) & "N" & sOBRE & SplosneFinP._Right("000000" & Trim(Str(CLng(uMojHiText._Vsebina))), 6)
            Dim dtMojaTabela As New DataTable
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select a.*, b.naziv1  from nracun a, stranke b where a.stranka=b.sifra and a.stevilka='" & _sStevilka & "'"
                Glava._FillDataTable(dtMojaTabela)
            End Using
            If dtMojaTabela.Rows.Count > 0 Then
                _VAR("STEVILKA", Me, _sStevilka)
                _VAR("STRANKA", Me, dtMojaTabela.Rows(0).Item("stranka"))
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = dtMojaTabela.Rows(0).Item("NAZIV1")
                _VAR("DATUMdok", Me, dtMojaTabela.Rows(0).Item("DATUM"))
                _VAR("VALUTA", Me, dtMojaTabela.Rows(0).Item("VALUTA"))
                If JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) = 0 Or JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0) - JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) > 0.5 Or _
                JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0) - JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) < -0.5 Then
                    _VAR("SUMZNESEK", Me, JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0))
                Else
                    _VAR("SUMZNESEK", Me, dtMojaTabela.Rows(0).Item("DZNESEK"))
                End If
            Else
                _VAR("STEVILKA", Me, "")
                _VAR("STRANKA", Me, "")
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = ""
                _VAR("DATUMdok", Me, "")
                _VAR("VALUTA", Me, "")
                _VAR("SUMZNESEK", Me, "")

            End If

            dtMojaTabela.Dispose()
            dtMojaTabela = Nothing

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znesek), max(zaporedje) from obrokiplac where stevilka='" & _sStevilka & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("PLZNESEK", Me, JeNul(Glava._objDataReader(0), 0))
                    _VAR("ZAPOREDJE", Me, Val(JeNul(Glava._objDataReader(1), 0)) + 1)
                End If
            End Using

            _VAR("RAZZNESEK", Me, _VAR("SUMZNESEK", Me) - _VAR("PLZNESEK", Me))
            _VAR("ZNESEK", Me, _VAR("RAZZNESEK", Me))

            Dim dTbl As New DataTable
            If Not dTbl Is Nothing Then
                dTbl.Clear()
                dTbl.Dispose()
                dTbl = Nothing
            End If


            dTbl = New DataTable
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select zaporedje, datum,znesek, dokument,banka from obrokiplac where stevilka='" & _sStevilka & "'  order by zaporedje"
                Glava._FillDataTable(dTbl)
            End Using

            Dim cMojaTB() As Control = Me.Controls.Find("_objPlacilaDGV", True)
            If cMojaTB.GetLength(0) > 0 Then
                _objPlacilaDGV = cMojaTB(0)
                _objPlacilaDGV.DataSource = dTbl
                _objPlacilaDGV.Refresh()
            End If


        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC" And uMojHiText._sDataField.ToUpper = "ZAPOREDJE" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select * FROM OBROKIPLAC  where stevilka='" & _VAR("STEVILKA", Me) & "' AND ZAPOREDJE='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("DATUM", Me, Glava._objDataReader("DATUM"))
                    _VAR("ZNESEK", Me, Glava._objDataReader("ZNESEK"))
                    _VAR("banka", Me, Glava._objDataReader("banka"))
                    _VAR("dokument", Me, Glava._objDataReader("dokument"))
                End If
            End Using
        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC_PRE" And uMojHiText._sDataField.ToUpper = "ZAPDOK" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then 'zapdok OBROKIPLACANJE
            Dim sOBRE As String = "00"

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select obre from dokumenti where tabela='PREDRACUN' AND oznakaSKUPAJ='P'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    sOBRE = Glava._objDataReader(0).ToString
                    If sOBRE = "" Then sOBRE = "00"

                End If
            End Using
            _sStevilka = _MyYear(Now.Date) & "P" & sOBRE & SplosneFinP._Right("000000" & Trim(Str(CLng(uMojHiText._Vsebina))), 6)
            Dim dtMojaTabela As New DataTable
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select a.*, b.naziv1  from PREDracun a, stranke b where a.stranka=b.sifra and a.stevilka='" & _sStevilka & "'"
                Glava._FillDataTable(dtMojaTabela)
            End Using
            If dtMojaTabela.Rows.Count > 0 Then
                _VAR("STEVILKA", Me, _sStevilka)
                _VAR("STRANKA", Me, dtMojaTabela.Rows(0).Item("stranka"))
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = dtMojaTabela.Rows(0).Item("NAZIV1")
                _VAR("DATUMdok", Me, dtMojaTabela.Rows(0).Item("DATUM"))
                _VAR("VALUTA", Me, dtMojaTabela.Rows(0).Item("VALUTA"))
                If JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) = 0 Then
                    _VAR("SUMZNESEK", Me, JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0))
                Else
                    _VAR("SUMZNESEK", Me, dtMojaTabela.Rows(0).Item("DZNESEK"))
                End If
            Else
                _VAR("STEVILKA", Me, "")
                _VAR("STRANKA", Me, "")
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = ""
                _VAR("DATUMdok", Me, "")
                _VAR("VALUTA", Me, "")
                _VAR("SUMZNESEK", Me, "")

            End If

            dtMojaTabela.Dispose()
            dtMojaTabela = Nothing

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znesek), max(zaporedje) from obrokiplac where stevilka='" & _sStevilka & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("PLZNESEK", Me, JeNul(Glava._objDataReader(0), 0))
                    _VAR("ZAPOREDJE", Me, Val(JeNul(Glava._objDataReader(1), 0)) + 1)
                End If
            End Using

            _VAR("RAZZNESEK", Me, _VAR("SUMZNESEK", Me) - _VAR("PLZNESEK", Me))
            _VAR("ZNESEK", Me, _VAR("RAZZNESEK", Me))

        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC_PRE" And uMojHiText._sDataField.ToUpper = "ZAPOREDJE" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select * FROM OBROKIPLAC  where stevilka='" & _VAR("STEVILKA", Me) & "' AND ZAPOREDJE='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("DATUM", Me, Glava._objDataReader("DATUM"))
                    _VAR("ZNESEK", Me, Glava._objDataReader("ZNESEK"))
                End If
            End Using
        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC_PR" And uMojHiText._sDataField.ToUpper = "ZAPDOK" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then 'zapdok OBROKIPLACANJE
            Dim sOBRE As String = "00"

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select obre from dokumenti where tabela='PREJEM' AND oznakaSKUPAJ='D'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    sOBRE = Glava._objDataReader(0).ToString
                    If sOBRE = "" Then sOBRE = "00"

                End If
            End Using
            If IsNumeric(uMojHiText._Vsebina) Then
                _sStevilka = _MyYear(Now.Date) & "D" & sOBRE & SplosneFinP._Right("000000" & Trim(Str(CLng(uMojHiText._Vsebina))), 6)
            Else
                _sStevilka = uMojHiText._Vsebina
            End If
            Dim dtMojaTabela As New DataTable

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select a.*, b.naziv1  from PREJEM a, stranke b where a.stranka=b.sifra and a.stevilka='" & _sStevilka & "'"
                Glava._FillDataTable(dtMojaTabela)
            End Using
            If dtMojaTabela.Rows.Count > 0 Then
                _VAR("STEVILKA", Me, _sStevilka)
                _VAR("STRANKA", Me, dtMojaTabela.Rows(0).Item("stranka"))
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = dtMojaTabela.Rows(0).Item("NAZIV1")
                _VAR("DATUMdok", Me, dtMojaTabela.Rows(0).Item("DATUM"))
                _VAR("VALUTA", Me, dtMojaTabela.Rows(0).Item("VALUTA"))
                If JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) = 0 Or JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0) - JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) > 0.5 Or _
                    JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0) - JeNul(dtMojaTabela.Rows(0).Item("DZNESEK"), 0) < -0.5 Then
                    _VAR("SUMZNESEK", Me, JeNul(dtMojaTabela.Rows(0).Item("ZNESEK"), 0))
                Else
                    _VAR("SUMZNESEK", Me, dtMojaTabela.Rows(0).Item("DZNESEK"))
                End If

                If Mid(_sStevilka, 5, 1) = "D" Then
                    _VrniHitext("STRANKA", Me, "HiText")._Enabled = False
                    _VrniHitext("DATUMDOK", Me, "HiText")._Enabled = False
                    _VrniHitext("VALUTA", Me, "HiText")._Enabled = False
                    _VrniHitext("SUMZNESEK", Me, "HiText")._Enabled = False
                Else
                    _VrniHitext("STRANKA", Me, "HiText")._Enabled = True
                    _VrniHitext("DATUMDOK", Me, "HiText")._Enabled = True
                    _VrniHitext("VALUTA", Me, "HiText")._Enabled = True
                    _VrniHitext("SUMZNESEK", Me, "HiText")._Enabled = True
                End If
            Else
                Dim dtMojaTabela1 As New DataTable
                Using Glava As New HDABase("P", 120)
                    Glava._sSQL = "select a.*, b.naziv1  from obrokiplac_pr a, stranke b where a.stranka_PR=b.sifra and a.stevilka='" & _sStevilka & "'"
                    Glava._FillDataTable(dtMojaTabela1)
                End Using
                If dtMojaTabela1.Rows.Count > 0 Then
                    _VAR("STEVILKA", Me, _sStevilka)
                    _VAR("STRANKA", Me, dtMojaTabela1.Rows(0).Item("stranka_PR"))
                    _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = dtMojaTabela1.Rows(0).Item("NAZIV1")
                    _VAR("DATUMdok", Me, dtMojaTabela1.Rows(0).Item("DATUM_pr"))
                    _VAR("VALUTA", Me, dtMojaTabela1.Rows(0).Item("VALUTA_pr"))
                    _VAR("SUMZNESEK", Me, JeNul(dtMojaTabela1.Rows(0).Item("ZNESEK_PR"), 0))
                Else
                    _VAR("STEVILKA", Me, "")
                    _VAR("STRANKA", Me, "")
                    _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = ""
                    _VAR("DATUMdok", Me, "")
                    _VAR("VALUTA", Me, "")
                    _VAR("SUMZNESEK", Me, 0)
                End If
                _VrniHitext("STRANKA", Me, "HiText")._Enabled = True
                _VrniHitext("DATUMDOK", Me, "HiText")._Enabled = True
                _VrniHitext("VALUTA", Me, "HiText")._Enabled = True
                _VrniHitext("SUMZNESEK", Me, "HiText")._Enabled = True
                _VrniHitext("STRANKA", Me, "HiText").Focus()
            End If
            dtMojaTabela.Dispose()
            dtMojaTabela = Nothing

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znesek), max(zaporedje) from obrokiplac_PR where stevilka='" & _sStevilka & "' and znesek<>0"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("PLZNESEK", Me, JeNul(Glava._objDataReader(0), 0))
                    _VAR("ZAPOREDJE", Me, Val(JeNul(Glava._objDataReader(1), 0)) + 1)
                End If
            End Using

            _VAR("RAZZNESEK", Me, _VAR("SUMZNESEK", Me) - _VAR("PLZNESEK", Me))
            _VAR("ZNESEK", Me, _VAR("RAZZNESEK", Me))


        ElseIf UCase(_sTabelaDic) = "OBROKIPLAC_PR" And uMojHiText._sDataField.ToUpper = "ZAPOREDJE" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select * FROM OBROKIPLAC_PR  where stevilka='" & _VAR("STEVILKA", Me) & "' AND ZAPOREDJE='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("DATUM", Me, Glava._objDataReader("DATUM"))
                    _VAR("ZNESEK", Me, Glava._objDataReader("ZNESEK"))
                End If
            End Using
        ElseIf UCase(_sTabelaDic) = "HITRABLAGAJNA_VRSTICA" Then
            If uMojHiText._sDataField.ToUpper = "PRODCENA" Then
                _VAR("PRODCENAZDDV", Me, CDbl(uMojHiText._Vsebina) * (1 + CDbl(_VAR("PROCDAVKA", Me)) / 100))
            ElseIf uMojHiText._sDataField.ToUpper = "PRODCENAZDDV" Then
                _VAR("PRODCENA", Me, CDbl(uMojHiText._Vsebina) / (1 + CDbl(_VAR("PROCDAVKA", Me)) / 100))
            End If
        ElseIf UCase(_sTabelaDic) = "PREJEMEK" And uMojHiText._sDataField.ToUpper = "ZAPOBRE" And uMojHiText._StaraVred <> uMojHiText._Vsebina Then
            _sStevilka = _MyYear(Now.Date) & "000" & SplosneFinP._Right("000000" & Trim(Str(CLng(uMojHiText._Vsebina))), 6)
            Dim dtMojaTabela As New DataTable
            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select *  from PREJEMEK where  stevilka='" & _sStevilka & "'"
                Glava._FillDataTable(dtMojaTabela)
            End Using
            If dtMojaTabela.Rows.Count > 0 Then
                _VAR("STEVILKA", Me, _sStevilka)
                _VAR("STRANKA", Me, dtMojaTabela.Rows(0).Item("stranka"))
                _VAR("DATUM", Me, dtMojaTabela.Rows(0).Item("DATUM"))
                _VAR("RACUN", Me, dtMojaTabela.Rows(0).Item("RACUN").ToString)
                _VAR("OPOMBA", Me, dtMojaTabela.Rows(0).Item("OPOMBA").ToString)
                _VAR("ZNESEKGOT", Me, JeNul(dtMojaTabela.Rows(0).Item("ZNESEKGOT"), 0))
                _VAR("ZNESEKKARTIC", Me, dtMojaTabela.Rows(0).Item("ZNESEKKARTIC"))
                _VAR("NACINPLAC", Me, dtMojaTabela.Rows(0).Item("NACINPLAC").ToString)
            Else
                _VAR("STEVILKA", Me, _sStevilka)
                _VAR("STRANKA", Me, "")
                _VrniHitext("STRANKA", Me, "HiText")._ulblOpisSifre.Text = ""
                _VAR("DATUM", Me, Now.Date)
                _VAR("RACUN", Me, "")
                _VAR("OPOMBA", Me, "")
                _VAR("ZNESEKGOT", Me, 0)
                _VAR("ZNESEKKARTIC", Me, 0)
                _VAR("NACINPLAC", Me, "")
            End If

            dtMojaTabela.Dispose()
            dtMojaTabela = Nothing

            Using Glava As New HDABase("P", 120)
                Glava._sSQL = "select sum(znesek), max(zaporedje) from obrokiplac where stevilka='" & _sStevilka & "'"
                Glava._FillDataReader()
                If Glava._objDataReader.HasRows = True Then
                    Glava._objDataReader.Read()
                    _VAR("PLZNESEK", Me, JeNul(Glava._objDataReader(0), 0))
                    _VAR("ZAPOREDJE", Me, Val(JeNul(Glava._objDataReader(1), 0)) + 1)
                End If
            End Using

            _VAR("RAZZNESEK", Me, _VAR("SUMZNESEK", Me) - _VAR("PLZNESEK", Me))
            _VAR("ZNESEK", Me, _VAR("RAZZNESEK", Me))

        ElseIf UCase(_sTabelaDic) = "NALOG" Then
            If uMojHiText._sDataField.ToUpper = "SKLAD1" Or uMojHiText._sDataField.ToUpper = "ZAHKOLICINA" Then
                If uMojHiText._StaraVred <> uMojHiText._Vsebina Then

                    If _VARGLOB("UPORABASARZ", "L", Nothing, False) = True Then
                    End If
                    Dim sTip As String = ""
                    Using hdb As New HDABase("P", 120)
                        hdb._sSQL = "SELECT TIP FROM SKLAD WHERE SIFRA='" & _VAR("SKLAD1", Me) & "'"
                        hdb._FillDataReader()
                        If hdb._objDataReader.HasRows = True Then
                            hdb._objDataReader.Read()
                            sTip = hdb._objDataReader(0).ToString
                        End If
                    End Using
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select dbo._fnVrniZalogoSifre('" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "','" & sTip & "'," & _PretvoriV_SQLDatum(_VAR("datum", Me), False) & "," & _
                                                                        IIf(_VARGLOB("NERAZRAC", "L", Nothing, False) = False, 0, 1) & ",'" & _VAR("SKLAD1", Me) & "','" & _VAR("SKLAD1", Me) & "')"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("ZALOGA", Me, JeNul(Hdb._objDataReader(0), 0))
                        Else
                            _VAR("ZALOGA", Me, 0)
                        End If
                    End Using
                    _VAR("RAZLIKA", Me, _VAR("ZALOGA", Me) - _VAR("ZAHKOLICINA", Me))

                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select dbo._fnVrniZalogoSifre('" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "','" & sTip & "'," & _PretvoriV_SQLDatum(_VAR("datum", Me), False) & "," & _
                                                                    IIf(_VARGLOB("NERAZRAC", "L", Nothing, False) = False, 0, 1) & ",'','')"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("ZALOGACELA", Me, JeNul(Hdb._objDataReader(0), 0))
                        Else
                            _VAR("ZALOGACELA", Me, 0)
                        End If
                    End Using


                End If
            ElseIf uMojHiText._sDataField.ToUpper = "SIFRABLAGA" Then
                If uMojHiText._StaraVred <> uMojHiText._Vsebina Then
                    If _VARGLOB("UPORABASARZ", "L", Nothing, False) = True Then
                    End If
                    Dim sENOTA As String = ""
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "SELECT me, skladisce FROM blago WHERE SIFRABLAGA='" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "'"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("OPISENOTA", Me, Hdb._objDataReader(0).ToString)
                            sENOTA = Hdb._objDataReader(1).ToString
                        Else
                            _VAR("OPISENOTA", Me, "")
                        End If
                    End Using
                    _VAR("sklad1", Me, sENOTA)
                    Dim sTip As String = ""
                    Using hdb As New HDABase("P", 120)
                        hdb._sSQL = "SELECT TIP FROM SKLAD WHERE SIFRA='" & _VAR("SKLAD1", Me) & "'"
                        hdb._FillDataReader()
                        If hdb._objDataReader.HasRows = True Then
                            hdb._objDataReader.Read()
                            sTip = hdb._objDataReader(0).ToString
                        End If
                    End Using
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select dbo._fnVrniZalogoSifre('" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "','" & sTip & "'," & _PretvoriV_SQLDatum(_VAR("datum", Me), False) & "," & _
                                                                 IIf(_VARGLOB("NERAZRAC", "L", Nothing, False) = False, 0, 1) & ",'" & _VAR("SKLAD1", Me) & "','" & _VAR("SKLAD1", Me) & "')"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("ZALOGA", Me, JeNul(Hdb._objDataReader(0), 0))
                        Else
                            _VAR("ZALOGA", Me, 0)
                        End If
                    End Using
                    _VAR("RAZLIKA", Me, _VAR("ZALOGA", Me) - _VAR("ZAHKOLICINA", Me))
                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "select dbo._fnVrniZalogoSifre('" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "','" & sTip & "'," & _PretvoriV_SQLDatum(_VAR("datum", Me), False) & "," & _
                                                                        IIf(_VARGLOB("NERAZRAC", "L", Nothing, False) = False, 0, 1) & ",'','')"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("ZALOGACELA", Me, JeNul(Hdb._objDataReader(0), 0))
                        Else
                            _VAR("ZALOGACELA", Me, 0)
                        End If
                    End Using

                    Using Hdb As New HDABase("P", 120)
                        Hdb._sSQL = "SELECT SUM(ZALOGACELA) FROM BLAGOloc WHERE SIFRABLAGAL='" & Replace(_VAR("SIFRABLAGA", Me), "'", "''") & "'"
                        Hdb._FillDataReader()
                        If Hdb._objDataReader.HasRows = True Then
                            Hdb._objDataReader.Read()
                            _VAR("ZALOGAt", Me, JeNul(Hdb._objDataReader(0), 0))
                        Else
                            _VAR("ZALOGAt", Me, 0)
                        End If
                    End Using

                End If

            ElseIf uMojHiText._sDataField.ToUpper = "A.OBRENOTA='<<OBRENOTA>>'" Then
                _VrniHitext("a.zapobre>=<<stevilka>>", Me, "HiText")._sRTZamenjava1 = uMojHiText._Vsebina.ToString
                _VrniHitext("a.zapobre<=<<stevilka>>", Me, "HiText")._sRTZamenjava1 = uMojHiText._Vsebina.ToString
            End If

        ElseIf uMojHiText._sDataField.ToUpper = "A.OBRENOTA='<<OBRENOTA>>'" Then
            _VrniHitext("a.zapobre>=<<stevilka>>", Me, "HiText")._sRTZamenjava1 = uMojHiText._Vsebina.ToString
            _VrniHitext("a.zapobre<=<<stevilka>>", Me, "HiText")._sRTZamenjava1 = uMojHiText._Vsebina.ToString
        ElseIf UCase(_sTabelaDic) = "IZRACUN_CENE" Then
            If (uMojHiText._sDataField.ToUpper = "SIFRABLAGA" Or uMojHiText._sDataField.ToUpper = "KODA") And uMojHiText._Vsebina <> uMojHiText._StaraVred Then
                Dim dt As New DataTable
                Using hdb As New HDABase("P", 120)
                    If Not uMojHiText._objSifDT Is Nothing Then
                        uMojHiText._objSifDT.AcceptChanges()
                        If uMojHiText._objSifDT.Rows.Count > 0 And uMojHiText._sDataField.ToUpper = "KODA" Then
                            hdb._sSQL = "select cenik1,koda,sifrablaga, znabcena, dobavitelj  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where sifrablaga='" & uMojHiText._objSifDT.Rows(0).Item("sifrablaga") & "'"
                        Else
                            If uMojHiText._sDataField.ToUpper = "SIFRABLAGA" Then
                                hdb._sSQL = "select cenik1, koda,sifrablaga,znabcena, dobavitelj  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where sifrablaga='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                            Else
                                hdb._sSQL = "select cenik1,koda,sifrablaga, znabcena, dobavitelj  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where koda='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                            End If
                        End If
                    Else
                        If uMojHiText._sDataField.ToUpper = "SIFRABLAGA" Then
                            hdb._sSQL = "select cenik1,koda,sifrablaga, znabcena, dobavitelj  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where sifrablaga='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                        Else
                            hdb._sSQL = "select cenik1,koda,sifrablaga,  znabcena, dobavitelj  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where koda='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                        End If
                    End If
                    hdb._FillDataTable(dt)
                End Using
                If dt.Rows.Count > 0 Then
                    _VAR("koda", Me, dt.Rows(0).Item("koda"))
                    _VAR("dobavitelj", Me, dt.Rows(0).Item("dobavitelj"))
                    _VAR("sifrablaga", Me, dt.Rows(0).Item("sifrablaga"))
                    _VAR("Znabcena", Me, dt.Rows(0).Item("znabcena"))
                    _VAR("zprodcena", Me, dt.Rows(0).Item("CENIK1"))
                    _VAR("zprodcenazddv", Me, dt.Rows(0).Item("CENIK1") * 1.2)
                    _VAR("prodcena5", Me, dt.Rows(0).Item("CENIK1") * 0.95)
                    _VAR("prodcenazddv5", Me, dt.Rows(0).Item("CENIK1") * 0.95 * 1.2)
                    _VAR("prodcena10", Me, dt.Rows(0).Item("CENIK1") * 0.9)
                    _VAR("prodcenazddv10", Me, dt.Rows(0).Item("CENIK1") * 0.9 * 1.2)
                    _VAR("prodcena15", Me, dt.Rows(0).Item("CENIK1") * 0.85)
                    _VAR("prodcenazddv15", Me, dt.Rows(0).Item("CENIK1") * 0.85 * 1.2)
                    _VAR("prodcena20", Me, dt.Rows(0).Item("CENIK1") * 0.8)
                    _VAR("prodcenazddv20", Me, dt.Rows(0).Item("CENIK1") * 0.8 * 1.2)

                Else
                    _VAR("Znabcena", Me, 0)
                    _VAR("zprodcena", Me, 0)
                    _VAR("zprodcenazddv", Me, 0.0)
                    _VAR("prodcena5", Me, 0)
                    _VAR("prodcenazddv5", Me, 0)
                    _VAR("prodcena10", Me, 0)
                    _VAR("prodcenazddv10", Me, 0)
                    _VAR("prodcena15", Me, 0)
                    _VAR("prodcenazddv15", Me, 0)
                    _VAR("prodcena20", Me, 0)
                    _VAR("prodcenazddv20", Me, 0)


                End If
                If _VAR("Znabcena", Me) <> 0 Then
                    _VAR("zMARZA", Me, (_VAR("zprodcena", Me) - _VAR("Znabcena", Me)) / _VAR("Znabcena", Me) * 100)
                Else
                    _VAR("zMARZA", Me, 0)
                End If
                _VAR("nabcena", Me, 0)
                _VAR("popust1", Me, 0)
                _VAR("popust2", Me, 0)
                _VAR("dvigcene", Me, 0)
                _VAR("prodcena", Me, 0)
                _VAR("prodcenazddv", Me, 0)


            Else
                _VAR("prodcena", Me, _VAR("nabcena", Me) * (1 - _VAR("popust1", Me) / 100) * (1 - _VAR("popust2", Me) / 100) * (1 + _VAR("dvigcene", Me) / 100))
                _VAR("prodcenazddv", Me, _VAR("nabcena", Me) * (1 - _VAR("popust1", Me) / 100) * (1 - _VAR("popust2", Me) / 100) * (1 + _VAR("dvigcene", Me) / 100) * 1.2)
            End If
            If _VAR("Znabcena", Me) <> 0 Then
                _VAR("MARZA", Me, (_VAR("prodcena", Me) - _VAR("Znabcena", Me)) / _VAR("Znabcena", Me) * 100)
            Else
                _VAR("MARZA", Me, 0)
            End If
        ElseIf uMojHiText._sDataField.ToUpper = "SERIJSKA" Then
            Dim dt As New DataTable
            Using hdb As New HDABase("P", 120)
                hdb._sSQL = "SELECT * FROM SERIJA WHERE SERIJSKA='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                hdb._FillDataTable(dt)
            End Using
            If dt.Rows.Count > 0 Then
                Dim MyRow As DataRow = dt.Rows(0)
                If _sOznakaDok = "D" Then
                    If _VrniHitext("serijska", Me, "HiText")._StaraVred <> _VrniHitext("serijska", Me, "HiText")._Vsebina Then
                        _MojMsg(Prevodi._Prevedi("Serijska številka že obstaja na prejemu: ") & Val(SplosneFinP._Right(MyRow.Item("prejem"), 6)) & Prevodi._Prevedi(" PODVAJANJE NI DOVOLJENO!"), "", _
                                                          MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, "", "")
                        _VAR("SERIJSKA", Me, "")
                        _VrniHitext("serijska", Me, "HiText").Focus()
                        Exit Sub
                    End If
                End If
                If InStr("HGNA", _sOznakaDok) <> 0 Then
                    If MyRow.Item("sifrablaga") <> _VAR("sifrablaga", Me) Then
                        _MojMsg(Prevodi._Prevedi("Serijska številka pripada šifri blaga: ") & MyRow.Item("sifrablaga") & "! ", "", _
                                                          MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    Else
                        If MyRow.Item("RACUN").ToString <> "" Or MyRow.Item("DOBAVNICA").ToString <> "" Then
                            _MojMsg(Prevodi._Prevedi("Serijska številka je že prodana na (DOB./RAČ.): ") & MyRow.Item("dobavnica").ToString & " / " & MyRow.Item("RACUN").ToString, "", _
                                  MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                        Else
                            _VAR("serijska", Me, MyRow.Item("serijska"))
                            _VAR("garancija", Me, MyRow.Item("garancija"))
                            _VAR("PREJEM", Me, MyRow.Item("PREJEM"))
                        End If
                    End If
                End If
            Else
                If InStr("HGINA", _sOznakaDok) <> 0 Then
                    _MojMsg(Prevodi._Prevedi("Serijska številka se nima prejema!"), "", _
                                                                          MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    _VAR("SERIJSKA", Me, "")
                    _VrniHitext("SERIJSKA", Me, "HiText").Focus()
                End If
            End If
        ElseIf uMojHiText._sDataField.ToUpper = "SIFRA" And _sTabelaDic = "NALEPKE" Then
            Dim dtNal As New DataTable
            Using Nalepka As New HDABase("P", 120)
                Nalepka._sSQL = "select cenik1,koda,sifrablaga, znabcena, NAZIV, ZALOGACELA  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where sifrablaga='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                Nalepka._FillDataTable(dtNal)
            End Using
            If dtNal.Rows.Count > 0 Then
                _VAR("NAZIV", Me, dtNal.Rows(0).Item("NAZIV").ToString)
                _VAR("KODA", Me, dtNal.Rows(0).Item("KODA").ToString)
                _VAR("ZALOGACELA", Me, JeNul(dtNal.Rows(0).Item("ZALOGACELA"), 0))
            End If
            dtNal.Dispose()
            dtNal = Nothing
        ElseIf uMojHiText._sDataField.ToUpper = "KODA" And _sTabelaDic = "NALEPKE" Then
            Dim dtNal As New DataTable
            Using Nalepka As New HDABase("P", 120)
                Nalepka._sSQL = "select cenik1,koda,sifrablaga, znabcena, NAZIV  from blago a left join blagoloc b on a.sifrablaga=b.sifrablagal  where sifrablaga='" & uMojHiText._ulblOpisSifre.Text & "'"
                Nalepka._FillDataTable(dtNal)
            End Using
            If dtNal.Rows.Count > 0 Then
                _VAR("NAZIV", Me, dtNal.Rows(0).Item("NAZIV").ToString)
                _VAR("KODA", Me, dtNal.Rows(0).Item("KODA").ToString)
                _VAR("SIFRA", Me, dtNal.Rows(0).Item("SIFRABLAGA").ToString)
            End If
            dtNal.Dispose()
            dtNal = Nothing
        ElseIf uMojHiText._sDataField.ToUpper = "PODSIFRA" And _sTabelaDic = "NORMATIV" Then
            Dim dtNor As New DataTable
            Using Normativ As New HDABase("P", 120)
                Normativ._sSQL = "select ME  from blago a where sifrablaga='" & Replace(uMojHiText._Vsebina, "'", "''") & "'"
                Normativ._FillDataReader()
                If Normativ._objDataReader.HasRows = True Then
                    Normativ._objDataReader.Read()
                    _VAR("ENOTAN", Me, Normativ._objDataReader(0).ToString)
                Else
                    _VAR("ENOTAN", Me, "")
                End If
            End Using

        ElseIf _sTabelaDic = "RAZREZBLAGA" Then
            If uMojHiText._sDataField.ToUpper = "SIFRABLAGA" Then
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ1LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ2LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ3LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ4LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ5LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ6LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True
                End If
            ElseIf uMojHiText._sDataField.ToUpper = "RAZ7LUKNJA" Then
                If Len(_VAR("SIFRA1", Me) & _VAR("SIFRA2", Me) & " " & _VAR("SIFRA3", Me) & " " & uMojHiText._Vsebina) > 30 Then
                    _MojMsg("Skupna dolžina šifre je več kot 30 znakov!", "", _
                                                                                           MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
                    e.Cancel = True


                End If
            ElseIf uMojHiText._sDataField.ToUpper = "SIFRA1" Then
            ElseIf _sTabelaDic = "RAZREZBLAGA" And uMojHiText._sDataField.ToUpper = "SIFRA2" Then

            ElseIf _sTabelaDic = "RAZREZBLAGA" And uMojHiText._sDataField.ToUpper = "SIFRA3" Then
            End If
        ElseIf _sTabelaDic = "PRENOSDOKMIT" Then
            If uMojHiText._sDataField.ToUpper = "STVALUTA" Then
                _VAR("VALUTA", Me, CDate(_VAR("DATUM", Me)).AddDays(uMojHiText._Vsebina))
            ElseIf uMojHiText._sDataField.ToUpper = "DATUM" Then
                _VAR("VALUTA", Me, CDate(uMojHiText._Vsebina).AddDays(_VAR("STVALUTA", Me)))
            ElseIf uMojHiText._sDataField.ToUpper = "VALUTA" Then
                _VAR("STVALUTA", Me, DateDiff(DateInterval.Day, CDate(_VAR("DATUM", Me)), CDate(uMojHiText._Vsebina)))
            End If
        End If
    End Sub

End Class
