' Turns a report-layout DataTable, or failing that a plain DataTable, into an HTML document that a
' spreadsheet program can open. The HTML is saved as UTF-16 under the given name plus ".xls" and
' then opened. Before writing, it waits until neither the .xls nor the .xlsx copy is open and
' deletes both. The Pocakaj progress form is shown while rows are converted and is closed in
' Finally on every path. A per-user OPENOFFICE setting decides whether _OdpriOpenOffice opens the
' file or a new process is started on the file itself.
Imports System.IO
Partial Module Exporti_KNJ

    ''' <summary>
    ''' _sOutputFileName has no extension, because ".xls" and ".xlsx" are appended to it. When
    ''' _objDataTable is not Nothing it is used and _objPodatkiDT is ignored. When both are Nothing,
    ''' only the html and head opening is written, and the file is still saved and opened.
    ''' </summary>
    Public Sub _xxCreateExcelFile(ByVal _sOutputFileName As String, ByVal _objDataTable As DataTable, Optional ByVal _objPodatkiDT As DataTable = Nothing)

        Dim _fiExcelFileInfo As System.IO.FileInfo
        Dim _objStreamWritter As System.IO.StreamWriter
        Dim i, j, _iR As Integer
        Dim fDime As Decimal
        Dim HeaderArray() As String
        Dim pocakaj As New Pocakaj
        Dim maxVisina As Single
        Dim result As DialogResult = Windows.Forms.DialogResult.No
        Dim sVsebina As String
        Dim bJeDatum As Boolean

        ' The whole document is built in memory before anything is written. A failure while
        ' building therefore leaves no new .xls, though the old one may already have been deleted.
        Dim sBuilder As New System.Text.StringBuilder

        Try

            ' Retry checks the file again. Abort or Ignore leaves the sub without exporting, and
            ' Finally still closes the progress form.
            Do While _IsFileOpen(_sOutputFileName & ".xls") = True
                result = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If result = Windows.Forms.DialogResult.Retry Then
                Else
                    Exit Sub
                End If
            Loop


            ' The .xls is deleted as soon as it is no longer open, even if the .xlsx check that
            ' follows then ends the export.
            _fiExcelFileInfo = New System.IO.FileInfo(_sOutputFileName & ".xls")
            If _fiExcelFileInfo.Exists = True Then
                _fiExcelFileInfo.Delete()
            End If

            Do While _IsFileOpen(_sOutputFileName & ".xlsx") = True
                result = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If result = Windows.Forms.DialogResult.Retry Then
                Else
                    Exit Sub
                End If
            Loop


            Dim _fiExcelFileInfo2 As System.IO.FileInfo
            _fiExcelFileInfo2 = New System.IO.FileInfo(_sOutputFileName & ".xlsx")
            If _fiExcelFileInfo2.Exists = True Then
                _fiExcelFileInfo2.Delete()
            End If

            ' Pocakaj's progress text is set to "1" here and updated with each row's PAGE value,
            ' or with the row index for the plain table.
            pocakaj.Show()
            pocakaj._sNaslov = "IZVOZ V EXCEL"
            pocakaj._Spremeni("1")

            sBuilder.Append("<html xmlns:v='urn:schemas-microsoft-com:vml'" &
       "xmlns:o='urn:schemas-microsoft-com:office:office'" &
        "xmlns:x='urn:schemas-microsoft-com:office:excel'" &
        "xmlns=' http://www.w3.org/TR/REC-html40 - http://www.w3.org/TR/REC-html40" &
"'>")

            ' The style gives every table the spreadsheet number format '0'.
            sBuilder.Append("<head><style> table { mso-number-format:'0';" &
     " } </style></head>")


            If _objDataTable IsNot Nothing Then
                ' Kolona is the total column count, including non-Col columns. It sets how many
                ' empty cells pad a /LINE/ row.
                Dim Kolona As Integer = _objDataTable.Columns.Count
                For j = 0 To _objDataTable.Rows.Count - 1


                    ' Each source row becomes its own table. A /LINE/ or /DLINE/ row is a bordered
                    ' table holding one 1pt-high row of Kolona empty cells. A /SLIKA/ row opens a
                    ' borderless table with no TR, because the image branch below writes its own
                    ' TR.
                    If (_objDataTable.Rows(j).Item(0).ToString = "/LINE/" Or _objDataTable.Rows(j).Item(0).ToString = "/DLINE/") Then
                        sBuilder.Append("<TABLE  Border=1>")
                        sBuilder.Append("<TR height=1  style='height:1pt'>")
                        For i = 1 To Kolona
                            sBuilder.Append("<TD></TD>")
                        Next
                    ElseIf Microsoft.VisualBasic.Left(_objDataTable.Rows(j).Item(0).ToString.ToUpper, 7) = "/SLIKA/" Then
                        sBuilder.Append("<TABLE Border=0>")

                    Else
                        sBuilder.Append("<TABLE Border=0>")
                        ' The row height is MAXHEIGHTCRLF (passed through JeNul with 0) times
                        ' 5.91, rounded by CInt. For example, 10 gives 59.1, which becomes 59.
                        sBuilder.Append("<TR height=" & CInt(JeNul(_objDataTable.Rows(j).Item("MAXHEIGHTCRLF"), 0) * 5.91) & ">")

                    End If


                    pocakaj._Spremeni(_objDataTable.Rows(j)("PAGE").ToString)


                    i = 0

' The empty-cell branch jumps back to this label after advancing i by 4, which bypasses the i += 1
' at the end of the loop.
_ispocriLabels:


                    Do While i <= _objDataTable.Columns.Count - 1

                        If i = _objDataTable.Columns.Count Then Exit Do


                        ' Only columns whose name contains "Col" (case-sensitive), except MaxCol,
                        ' produce cells. FontC columns do not match, because "FontC" has no "ol"
                        ' after the C.
                        If _objDataTable.Columns(i).ColumnName.Contains("Col") And _objDataTable.Columns(i).ColumnName <> "MaxCol" Then
                            ' An empty value writes one empty TD, or nothing on a line row whose
                            ' cells are already written. It then skips this column and the next
                            ' three: i = 5 continues at i = 9. A non-empty value steps by only
                            ' one.
                            If _objDataTable.Rows(j).Item(i).ToString = "" Then

                                If _objDataTable.Rows(j).Item(0).ToString = "/LINE/" Or _objDataTable.Rows(j).Item(0).ToString = "/DLINE/" Then

                                Else
                                    sBuilder.Append("<TD></TD>")
                                End If
                                i = i + 4
                                GoTo _ispocriLabels
                            End If
                            ' The "Col" text is removed and the rest is converted to Integer, so
                            ' "Col12" gives 12. A non-numeric remainder throws and ends the export
                            ' through the Catch.
                            _iR = Replace(_objDataTable.Columns(i).ColumnName, "Col", "")

                            ' A cell of the form "/SLIKA/;name" takes its file name from the
                            ' second ';' field. Without a ';', indexing (1) throws. The image from
                            ' _VrniSlikoFromLogotipi replaces any file of that name in the current
                            ' directory. The file stays there, because the HTML references it by
                            ' that absolute path.
                            If Microsoft.VisualBasic.Left(_objDataTable.Rows(j).Item(i).ToString.ToUpper, 7) = "/SLIKA/" Then

                                If System.IO.File.Exists(CurDir().ToString & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1)) Then
                                    System.IO.File.Delete(CurDir().ToString & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                End If
                                Dim slika As System.Drawing.Image = _VrniSlikoFromLogotipi(Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                slika.Save(CurDir().ToString & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1))
                                ' Pixel sizes are divided by 3.3. For example, a 330-pixel-high
                                ' image gives a row and image height of 100.
                                sBuilder.Append("<TR height=" & CInt(slika.Height / 3.3) & ">")

                                sBuilder.Append("<IMG SRC='" & (CurDir().ToString & "\" & Split(_objDataTable.Rows(j).Item(i).ToString, ";")(1)) & "' width=" & CInt(slika.Width / 3.3) & " height=" & CInt(slika.Height / 3.3) & "/>")
                                slika.Dispose()

                            ElseIf Microsoft.VisualBasic.Mid(_objDataTable.Rows(j).Item(i).ToString.ToUpper, 1, 18) = "/EANKODADOKUMENTA/" Then

                            Else

                                If _objDataTable.Rows(j).Item(i).ToString <> "/LINE/" And _objDataTable.Rows(j).Item(i).ToString <> "/DLINE/" Then

                                    ' Line breaks become spaces and the value is trimmed, so a
                                    ' whitespace-only cell ends up as "".
                                    If LTrim(_objDataTable.Rows(j).Item(i).ToString) <> "" Then
                                        sVsebina = Replace(_objDataTable.Rows(j).Item(i).ToString, vbCrLf, " ")
                                    Else
                                        sVsebina = ""
                                    End If
                                    sVsebina = Trim(sVsebina)

                                    bJeDatum = False
                                    ' A value counts as a date only if characters 3 and 6 are both
                                    ' "." or both "/" and IsDate accepts it under the current
                                    ' culture. For example, "05.03.2021" qualifies.
                                    If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                     Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And IsDate(sVsebina) Then
                                        bJeDatum = True
                                    End If

                                    Dim bJeNumeric As Boolean = False

                                    Dim _iRow As Integer

                                    ' The first three characters ("Col") are dropped, so "Col12"
                                    ' looks up "FontC12". Str(12) gives " 12", and Trim removes
                                    ' that leading space.
                                    _iRow = Microsoft.VisualBasic.Right(_objDataTable.Columns(i).ColumnName, Len(_objDataTable.Columns(i).ColumnName) - 3)
                                    If _objDataTable.Rows(j).Item("FontC" & Trim(Str(_iRow))).ToString <> "" Then
                                        ' HeaderArray is declared outside the loops, so an empty
                                        ' FontC cell clears it.
                                        HeaderArray = Split(_objDataTable.Rows(j).Item("FontC" & Trim(Str(_iRow))).ToString, ";")
                                    Else
                                        HeaderArray = Nothing
                                    End If


                                    ' Dates are never treated as numeric, so they fall to the
                                    ' left-aligned text cells.
                                    If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                                            Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And bJeDatum = True Then

                                    ElseIf IsNumeric(sVsebina) And (Left(sVsebina, 1) <> "0" Or (Left(sVsebina, 1) = "0" And (InStr(sVsebina.ToString, ".") <> 0 Or InStr(sVsebina.ToString, ",") <> 0))) Then
                                        bJeNumeric = True

                                    End If

                                    bJeDatum = False
                                    If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                                            Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And IsDate(sVsebina) Then
                                        bJeDatum = True
                                    End If


                                    ' Encoding happens after the date and number tests, so those
                                    ' tests see the raw text. Only the output is escaped.
                                    sVsebina = System.Net.WebUtility.HtmlEncode(sVsebina)
                                    If Not HeaderArray Is Nothing Then


                                        ' The third ';' field of the FontC value selects bold when
                                        ' it is "True". A FontC value with fewer than three fields
                                        ' throws here.
                                        If HeaderArray(2) = "True" Then
                                            If bJeNumeric = True Then
                                                sBuilder.Append("<TD align='right'><B>" & sVsebina.ToString & "</B></TD>")
                                            Else

                                                sBuilder.Append("<TD align='left' NOWRAP><B>" & sVsebina.ToString & "</B></TD>")
                                            End If


                                        Else
                                            If bJeNumeric = True Then
                                                sBuilder.Append("<TD  align='right'>" & sVsebina.ToString & "</TD>")
                                            Else
                                                ' An all-digit value with a leading zero, such as
                                                ' "0123", gets a "'" written in front. This is the
                                                ' same case the numeric test above excluded.
                                                sBuilder.Append("<TD align='left' NOWRAP>" & IIf(IsNumeric(sVsebina.ToString) And Left(sVsebina.ToString, 1) = "0" And InStr(sVsebina.ToString, ".") = 0 And InStr(sVsebina.ToString, ",") = 0, "'", "") & sVsebina.ToString & "</TD>")
                                            End If
                                        End If
                                    Else:

                                        If bJeNumeric = True Then
                                            sBuilder.Append("<TD  align='right'>" & sVsebina.ToString & "</TD>")
                                        Else
                                            ' Cells without a FontC value use align='char' instead
                                            ' of 'left'.
                                            sBuilder.Append("<TD align='char' NOWRAP>" & IIf(IsNumeric(sVsebina.ToString) And Left(sVsebina.ToString, 1) = "0" And InStr(sVsebina.ToString, ".") = 0 And InStr(sVsebina.ToString, ",") = 0, "'", "") & sVsebina.ToString & "</TD>")
                                        End If

                                    End If

                                Else
                                    If _objDataTable.Rows(j).Item(i).ToString = "/LINE/" Or _objDataTable.Rows(j).Item(i).ToString = "/DLINE/" Then

                                    Else


                                    End If

                                End If
                            End If
' No GoTo in the shown code targets this label.
_IzpustiLineuT:

                        ElseIf _objDataTable.Columns(i).ColumnName.Contains("Font") Then


                            ' result only ever holds a prompt answer, and both branches of this
                            ' test are empty, so Font columns add nothing to the output.
                            If _objDataTable.Rows(j).Item(i).ToString <> "" And result = Windows.Forms.DialogResult.Yes Then

                            Else

                            End If
                        End If

                        i += 1
                    Loop
                    sBuilder.Append("</TR>")
                    sBuilder.Append("</TABLE>")
                Next

                sBuilder.Append("</html>")

            ElseIf _objPodatkiDT IsNot Nothing Then

                ' The header row of column names is written as its own bordered table, separate
                ' from the data table that follows.
                sBuilder.Append("<TABLE Border=1>")
                sBuilder.Append("<TR>")
                For i = 0 To _objPodatkiDT.Columns.Count - 1
                    sBuilder.Append("<TD><B>" & System.Net.WebUtility.HtmlEncode(_objPodatkiDT.Columns(i).ColumnName) & "</B></TD>")
                Next
                sBuilder.Append("</TR>")
                sBuilder.Append("</TABLE>")
                sBuilder.Append("<TABLE Border=1>")

                For j = 0 To _objPodatkiDT.Rows.Count - 1

                    sBuilder.Append("<TR>")

                    ' For the plain table, the progress form shows the zero-based row index.
                    pocakaj._Spremeni(j)

                    For i = 0 To _objPodatkiDT.Columns.Count - 1


                        If LTrim(_objPodatkiDT.Rows(j).Item(i).ToString) <> "" Then
                            sVsebina = Replace(_objPodatkiDT.Rows(j).Item(i).ToString, vbCrLf, " ")
                        Else
                            sVsebina = ""
                        End If

                        sVsebina = Trim(sVsebina)


                        bJeDatum = False
                        If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                          Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And IsDate(sVsebina) Then
                            bJeDatum = True
                        End If

                        Dim bJepiskaNum As Boolean = False

                        If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                                Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And bJeDatum = True Then

                        ElseIf IsNumeric(sVsebina) And (Left(sVsebina, 1) <> "0" Or (Left(sVsebina, 1) = "0" And (InStr(sVsebina.ToString, ".") <> 0 Or InStr(sVsebina.ToString, ",") <> 0 Or Len(sVsebina.ToString) = 1))) Then
                            bJepiskaNum = True

                        End If

                        bJeDatum = False
                        If (Mid(sVsebina, 3, 1) = "." And Mid(sVsebina, 6, 1) = "." Or
                                                Mid(sVsebina, 3, 1) = "/" And Mid(sVsebina, 6, 1) = "/") And IsDate(sVsebina) Then
                            bJeDatum = True
                        End If


                        If bJepiskaNum = True Then
                            sBuilder.Append("<TD  align='right'>" & System.Net.WebUtility.HtmlEncode(sVsebina.ToString) & "</TD>")
                        Else
                            sBuilder.Append("<TD align='left' NOWRAP>" & IIf(IsNumeric(sVsebina.ToString) And Left(sVsebina.ToString, 1) = "0" And InStr(sVsebina.ToString, ".") = 0 And InStr(sVsebina.ToString, ",") = 0, "'", "") & System.Net.WebUtility.HtmlEncode(sVsebina.ToString) & "</TD>")
                        End If


                    Next
                    sBuilder.Append("</TR>")

                Next


                sBuilder.Append("</TABLE>")
                sBuilder.Append("</html>")
            End If

            Dim bOpenOffice As Boolean = False
            Using _ObjHda As New HDABase("P")
                ' Single quotes in the user name are doubled, so the name stays one SQL string
                ' literal.
                _ObjHda._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE " &
                    "SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                _ObjHda._FillDataReader()

                ' If there is no row for the user, bOpenOffice stays False. Only a VREDNOST equal
                ' to 1 selects OpenOffice.
                If _ObjHda._objDataReader.HasRows Then
                    _ObjHda._objDataReader.Read()
                    If _ObjHda._objDataReader.Item("VREDNOST") = 1 Then
                        bOpenOffice = True
                    End If
                End If
            End Using

            ' The HTML is written under the .xls name whatever the user's OFFICE2007 setting, as a
            ' spreadsheet program refuses HTML named .xlsx. Append mode adds nothing to old content,
            ' because the file was deleted above. Encoding.Unicode writes UTF-16 with a byte-order
            ' mark.
            _objStreamWritter = New StreamWriter(_sOutputFileName & ".xls", True, System.Text.Encoding.Unicode)

            _objStreamWritter.Write(sBuilder.ToString)

            ' The writer is closed before the file is opened, so all the content is flushed before
            ' another program reads it.
            _objStreamWritter.Close()


            If bOpenOffice = True Then
                _OdpriOpenOffice(_sOutputFileName & ".xls")
            Else

                Dim processekselfiles As Process
                ' Every EXCEL process with an empty main window title is killed before the new
                ' file is launched.
                For Each processekselfiles In System.Diagnostics.Process.GetProcessesByName("EXCEL")
                    If processekselfiles.MainWindowTitle = "" Then processekselfiles.Kill()
                Next

                Dim procStartExcel As New System.Diagnostics.Process()

                ' The process is started on the document itself, so the program associated with
                ' .xls opens it.
                procStartExcel.StartInfo.FileName = _sOutputFileName & ".xls"
                procStartExcel.Start()
                procStartExcel.Dispose()
                procStartExcel = Nothing
            End If

        Catch ex As Exception
            ' Errors are logged and shown to the user but not rethrown, so the caller cannot tell
            ' whether the file was written.
            _HisLog(ex.Message + " / " + ex.ToString + " StackTrace: " + ex.StackTrace.ToString())
            _MojMsg(ex.Message, "Opozorilo", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Finally
            ' This runs after success, after a caught error and after the early Exit Sub from the
            ' open-file prompts. In the last case the form was never shown.
            pocakaj.Close()
            pocakaj.Dispose()
            pocakaj = Nothing
        End Try

    End Sub

End Module
