Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Partial Module Exporti_KNJ

    ''' <summary>
    ''' _objDataTable takes priority: _objPodatkiDT is used only when _objDataTable is Nothing, and
    ''' _bBrezHeaderja affects only the layout-table path.
    ''' </summary>
    Public Sub xx_CreateExcelFile(ByVal _sOutputFileName As String, ByVal _objDataTable As System.Data.DataTable, Optional ByVal _objPodatkiDT As System.Data.DataTable = Nothing, Optional ByVal _bBrezHeaderja As Boolean = False)

        Dim iSt, i, j As Integer
        Dim kk As Decimal = 0
        Dim sText As String


        Dim xPocakaj As New Pocakaj
        Dim dgTIP As DialogResult = DialogResult.No

        Dim InputString As New System.Text.StringBuilder

        Dim bExcel12 As Boolean

        Try

            ' bExcel12 becomes True only when a settings row exists for the user and its VREDNOST
            ' equals 1; apostrophes in the user name are doubled for the SQL literal.
            Using objHDA As New HDABase("P", 120)
                objHDA._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OFFICE2007' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                objHDA._FillDataReader()
                If objHDA._objDataReader.HasRows Then
                    objHDA._objDataReader.Read()
                    If objHDA._objDataReader("VREDNOST") = 1 Then
                        bExcel12 = True
                    End If
                End If
            End Using


            ' Both the .xls and the .xlsx variant of the target name are checked and deleted, so
            ' no earlier export with either extension is left next to the new file.
            Dim _sImeBrezXls As String = _Replace(_sOutputFileName, ".xls", "")
            ' Only Retry repeats the check. Abort or Ignore leave the sub with nothing written,
            ' and Finally still closes the Pocakaj window.
            Do While _IsFileOpen(_sImeBrezXls & ".xls")
                dgTIP = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")

                If dgTIP = DialogResult.Retry Then
                Else
                    Exit Sub
                End If
            Loop
            Dim fFile As New IO.FileInfo(_sImeBrezXls & ".xls")
            If fFile.Exists Then
                fFile.Delete()
            End If

            Do While _IsFileOpen(_sImeBrezXls & ".xlsx")
                dgTIP = _MojMsg(_Prevedi("Excel datoteka s tem imenom je že odprta! Zapri obstoječo datoteko!"), "Opozorilo", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, "", "")

                If dgTIP = DialogResult.Retry Then
                Else
                    Exit Sub
                End If
            Loop
            Dim fFilex As New IO.FileInfo(_sImeBrezXls & ".xlsx")
            If fFilex.Exists Then
                fFilex.Delete()
            End If

            ' The window starts at 1 and is updated once per row below.
            xPocakaj.Show()
            xPocakaj._sNaslov = "IZVOZ V EXCEL"
            xPocakaj._Spremeni("1")

            InputString.Append("<html xmlns:v='urn:schemas-microsoft-com:vml'" & _
                                "xmlns:o='urn:schemas-microsoft-com:office:office'" & _
                                "xmlns:x='urn:schemas-microsoft-com:office:excel'" & _
                                "xmlns=' http://www.w3.org/TR/REC-html40 - http://www.w3.org/TR/REC-html40'>")

            If Not _objDataTable Is Nothing Then
                Dim iColCount As Integer = _objDataTable.Columns.Count

                For iSt = 0 To _objDataTable.Rows.Count - 1

                    ' VB evaluates And before Or. So with _bBrezHeaderja set, HEADER1 and HEADERN
                    ' rows are always dropped, while other values starting with HEADER are dropped
                    ' only on pages above 1. Or and And do not short-circuit, so Page goes through
                    ' CDbl for every row, and a non-numeric Page raises an error that the Catch
                    ' logs.
                    If _objDataTable.Rows(iSt).Item(112).ToString.ToUpper = "HEADER1" Or _objDataTable.Rows(iSt).Item(112).ToString.ToUpper = "HEADERN" Or _Left(_objDataTable.Rows(iSt).Item(112).ToString.ToUpper, 6) = "HEADER" And CDbl(_objDataTable.Rows(iSt).Item("Page").ToString) > 1 Then
                        ' The GoTo jumps past all output for the row, including its TABLE and
                        ' closing tags.
                        If _bBrezHeaderja Then GoTo SkipRow1
                    End If


                    ' Each source row becomes its own one-row HTML table. A /LINE/ or /DLINE/ row
                    ' becomes a 1pt-high bordered row with one empty cell per DataTable column.
                    If _objDataTable.Rows(iSt).Item(0).ToString = "/LINE/" Or _objDataTable.Rows(iSt).Item(0).ToString = "/DLINE/" Then
                        InputString.Append("<TABLE  Border=1>")
                        InputString.Append("<TR height=1  style='height:1pt'>")

                        For j = 1 To iColCount
                            InputString.Append("<TD></TD>")
                        Next
                    Else
                        ' A /SLIKA/ row opens a table without a TR; the image cell further down
                        ' emits the TR itself.
                        If Left(_objDataTable.Rows(iSt).Item(0).ToString.ToUpper, 7) = "/SLIKA/" Then
                            InputString.Append("<TABLE Border=0>")

                        Else
                            InputString.Append("<TABLE Border=0>")
                            ' Row height is MAXHEIGHTCRLF times 5.91, rounded by CInt; a value of
                            ' 10 gives height=59.
                            InputString.Append("<TR height=" & CInt(JeNul(_objDataTable.Rows(iSt).Item("MAXHEIGHTCRLF"), 0) * 5.91) & ">")
                        End If
                    End If

                    xPocakaj._Spremeni(_objDataTable.Rows(iSt).Item("PAGE").ToString)

                    j = 0
                    While Not (j > _objDataTable.Columns.Count - 1)

                        If j = _objDataTable.Columns.Count Then Exit While

                        ' Only columns whose name contains Col, except MaxCol, produce cells.
                        ' FontC columns fall to the Font branch, which appends nothing.
                        If _objDataTable.Columns.Item(j).ColumnName.Contains("Col") And _objDataTable.Columns.Item(j).ColumnName <> "MaxCol" Then

                            If _objDataTable.Rows(iSt).Item(j).ToString = "" Then
                                If _objDataTable.Rows(iSt).Item(0).ToString = "/LINE/" Or _objDataTable.Rows(iSt).Item(0).ToString = "/DLINE/" Then
                                Else
                                    InputString.Append("<TD></TD>")
                                End If
                                ' An empty cell writes one empty TD (none on line rows), then
                                ' moves j ahead by four and skips the usual increment, so the
                                ' three columns after it are not visited. An empty cell at index 5
                                ' continues at index 9.
                                j = j + 4
                                Continue While
                            End If

                            i = Replace(_objDataTable.Columns.Item(j).ColumnName, "Col", "")

                            ' In a /SLIKA/;name cell, the second ;-separated part is a file name
                            ' in the current directory. Any file already there is deleted, the
                            ' image from _VrniSlikoFromLogotipi is saved under that name, and an
                            ' IMG tag points to it by full path.
                            If Left(_objDataTable.Rows(iSt).Item(j).ToString.ToUpper, 7) = "/SLIKA/" Then
                                If IO.File.Exists(CurDir().ToString & "\" & Split(_objDataTable.Rows(iSt).Item(j).ToString, ";")(1)) Then
                                    IO.File.Delete(CurDir().ToString & "\" & Split(_objDataTable.Rows(iSt).Item(j).ToString, ";")(1))
                                End If

                                Dim bLogo As Image = _VrniSlikoFromLogotipi(Split(_objDataTable.Rows(iSt).Item(j).ToString, ";")(1), False)
                                bLogo.Save(CurDir().ToString & "\" & Split(_objDataTable.Rows(iSt).Item(j).ToString, ";")(1))
                                ' The image size is divided by 3.3 for both the row height and the
                                ' IMG size; a 330x99 image gives width 100 and height 30.
                                InputString.Append("<TR height=" & CInt(bLogo.Height / 3.3) & ">")
                                InputString.Append("<IMG SRC='" & CurDir().ToString & "\" & Split(_objDataTable.Rows(iSt).Item(j).ToString, ";")(1) & "' width=" & CInt(bLogo.Width / 3.3) & " height=" & CInt(bLogo.Height / 3.3) & "/>")
                                bLogo.Dispose()

                            Else
                                ' /EANKODADOKUMENTA/ cells and in-cell /LINE/ or /DLINE/ markers
                                ' produce no TD at all.
                                If Mid(_objDataTable.Rows(iSt).Item(j).ToString.ToUpper, 1, 18) = "/EANKODADOKUMENTA/" Then
                                Else
                                    If _objDataTable.Rows(iSt).Item(j).ToString <> "/LINE/" And _objDataTable.Rows(iSt).Item(j).ToString <> "/DLINE/" Then

                                        ' Line breaks become spaces, the text is trimmed, and then
                                        ' any ß is removed.
                                        If LTrim(_objDataTable.Rows(iSt).Item(j).ToString) <> "" Then
                                            sText = Replace(_objDataTable.Rows(iSt).Item(j).ToString, vbCrLf, " ")
                                        Else
                                            sText = ""
                                        End If

                                        sText = Trim(sText)
                                        If sText <> "" Then
                                            sText = Replace(sText, "ß", "")
                                        End If

                                        Dim vejDate As Boolean = False
                                        ' A value counts as a date when positions 3 and 6 are both
                                        ' . or both / and IsDate accepts it, as with 12.03.2021.
                                        If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And IsDate(sText) Then vejDate = True

                                        Dim iSt1 As Integer
                                        Dim bBez01 As Boolean = False
                                        ' The characters after the first three of the column name
                                        ' pick the font column: Col7 reads FontC7.
                                        iSt1 = Microsoft.VisualBasic.Right(_objDataTable.Columns.Item(j).ColumnName, Microsoft.VisualBasic.Len(_objDataTable.Columns.Item(j).ColumnName) - 3)

                                        Dim iFont() As String = Nothing
                                        ' An empty FontC value leaves iFont as Nothing. A
                                        ' non-empty value needs at least three ;-separated parts,
                                        ' because the third part decides bold.
                                        If _objDataTable.Rows(iSt).Item("FontC" & Trim(Str(iSt1))).ToString <> "" Then
                                            iFont = Split(_objDataTable.Rows(iSt).Item("FontC" & Trim(Str(iSt1))).ToString, ";")
                                        End If

                                        ' bBez01 marks values to be written right-aligned as
                                        ' numbers. Dates are excluded, and a leading 0 is allowed
                                        ' only when the text holds a . or a comma. So 0,5 and 123
                                        ' qualify, but 0012 does not.
                                        If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And vejDate Then
                                        ElseIf IsNumeric(sText) And (Left(sText, 1) <> "0" Or (Left(sText, 1) = "0" And (InStr(sText.ToString, ".") <> 0 Or InStr(sText.ToString, ",") <> 0))) Then
                                            bBez01 = True
                                        End If

                                        Dim vejDate1 As Boolean = False
                                        If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And IsDate(sText) Then vejDate1 = True

                                        ' Encoding happens after classification, so the checks
                                        ' above see the raw text.
                                        sText = System.Net.WebUtility.HtmlEncode(sText)

                                        If iFont IsNot Nothing Then
                                            If iFont(2) = "True" Then
                                                If bBez01 Then
                                                    InputString.Append("<TD align='right'><B>" & sText.ToString & "</B></TD>")
                                                Else
                                                    ' Bold text that is not numeric is written as a
                                                    ' ="..." formula. Encoded quotes are doubled so that
                                                    ' a quote in the text stays literal inside the
                                                    ' formula string.
                                                    InputString.Append("<TD align='left' NOWRAP><B>=""" & Replace(sText, "&quot;", "&quot;&quot;") & """</B></TD>")
                                                End If
                                            Else
                                                If bBez01 Then
                                                    InputString.Append("<TD  align='right'>" & sText.ToString & "</TD>")
                                                Else
                                                    ' A numeric value with a leading 0 and no separator
                                                    ' gets an apostrophe prefix instead of being written
                                                    ' as a bare number, so 0012 becomes '0012.
                                                    InputString.Append("<TD align='left' NOWRAP>" & IIf(IsNumeric(sText.ToString) And Left(sText.ToString, 1) = "0" And InStr(sText.ToString, ".") = 0 And InStr(sText.ToString, ",") = 0, "'", "") & sText.ToString & "</TD>")
                                                End If
                                            End If
                                        Else
                                            If bBez01 Then
                                                InputString.Append("<TD  align='right'>" & sText.ToString & "</TD>")
                                            Else
                                                ' Without font settings, text that is not numeric
                                                ' uses align='char' instead of left.
                                                InputString.Append("<TD align='char' NOWRAP>" & IIf(IsNumeric(sText.ToString) And Left(sText.ToString, 1) = "0" And InStr(sText.ToString, ".") = 0 And InStr(sText.ToString, ",") = 0, "'", "") & sText.ToString & "</TD>")
                                            End If
                                        End If

                                    Else
                                        If _objDataTable.Rows(iSt).Item(j).ToString = "/LINE/" Or _objDataTable.Rows(iSt).Item(j).ToString = "/DLINE/" Then

                                        End If
                                    End If

                                End If

                            End If

                        Else
                            If _objDataTable.Columns.Item(j).ColumnName.Contains("Font") Then

                                If _objDataTable.Rows(iSt).Item(j).ToString <> "" And dgTIP = DialogResult.Yes Then

                                Else

                                End If
                            End If

                        End If

                        j = j + 1

                    End While

                    ' Closes the row and its one-row table; for a /SLIKA/ row this closes the TR
                    ' that the image cell opened.
                    InputString.Append("</TR>")
                    InputString.Append("</TABLE>")

SkipRow1:
                Next
                ' Only this path closes the html element after its last row.
                InputString.Append("</html>")
            Else
                ' Here _objPodatkiDT is written as a bordered table of bold column names, taken as
                ' given, followed by one bordered table holding all data rows. If both tables are
                ' Nothing, the file holds only the opening html tag.
                If _objPodatkiDT IsNot Nothing Then

                    InputString.Append("<TABLE Border=1>")
                    InputString.Append("<TR>")
                    For j = 0 To _objPodatkiDT.Columns.Count - 1
                        InputString.Append("<TD><B>" & _objPodatkiDT.Columns(j).ColumnName & "</B></TD>")
                    Next
                    InputString.Append("</TR>")
                    InputString.Append("</TABLE>")

                    InputString.Append("<TABLE Border=1>")

                    For iSt = 0 To _objPodatkiDT.Rows.Count - 1
                        InputString.Append("<TR>")
                        ' On this path the window shows the zero-based row index, not a page
                        ' number.
                        xPocakaj._Spremeni(iSt)
                        j = 0

                        While Not (j > _objPodatkiDT.Columns.Count - 1)
                            If LTrim(_objPodatkiDT.Rows(iSt).Item(j).ToString) <> "" Then
                                sText = Replace(_objPodatkiDT.Rows(iSt).Item(j).ToString, vbCrLf, " ")
                            Else
                                sText = ""
                            End If

                            sText = Trim(sText)

                            Dim vejDate As Boolean = False
                            If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And IsDate(sText) Then vejDate = True

                            Dim bBez01 As Boolean = False
                            ' Same classification as the layout path, except that a lone 0 also
                            ' counts as a number and is right-aligned.
                            If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And vejDate Then
                            ElseIf IsNumeric(sText) And (Left(sText, 1) <> "0" Or (Left(sText, 1) = "0" And (InStr(sText.ToString, ".") <> 0 Or InStr(sText.ToString, ",") <> 0 Or Len(sText.ToString) = 1))) Then
                                bBez01 = True
                            End If

                            Dim vejDate1 As Boolean = False
                            If (Mid(sText, 3, 1) = "." And Mid(sText, 6, 1) = "." Or Mid(sText, 3, 1) = "/" And Mid(sText, 6, 1) = "/") And IsDate(sText) Then vejDate1 = True

                            If bBez01 Then
                                InputString.Append("<TD  align='right'>" & sText.ToString & "</TD>")
                            Else
                                ' Only left-aligned text is HTML-encoded; right-aligned values
                                ' have already passed IsNumeric.
                                InputString.Append("<TD align='left' NOWRAP>" & IIf(IsNumeric(sText.ToString) And Left(sText.ToString, 1) = "0" And InStr(sText.ToString, ".") = 0 And InStr(sText.ToString, ",") = 0, "'", "") & System.Net.WebUtility.HtmlEncode(sText) & "</TD>")
                            End If

                            j = j + 1
                        End While

                        InputString.Append("</TR>")

                    Next
                    InputString.Append("</TABLE>")
                    InputString.Append("</html>")
                End If

            End If

            Dim bOffice As Boolean = False
            Using objHDA As New HDABase("P", 120)
                ' OPENOFFICE is read the same way as OFFICE2007 and decides below whether the file
                ' goes to _OdpriOpenOffice.
                objHDA._sSQL = "SELECT VREDNOST FROM NASTAVITVE WHERE SPREMENLJIVKA='OPENOFFICE' AND UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                objHDA._FillDataReader()
                If objHDA._objDataReader.HasRows Then
                    objHDA._objDataReader.Read()
                    If objHDA._objDataReader("VREDNOST") = 1 Then
                        bOffice = True
                    End If
                End If
            End Using

            ' Both settings write the same .xls name as UTF-16 text (Encoding.Unicode). The writer
            ' appends, but the file was deleted above, so normally it starts empty.
            Dim oWrite As IO.StreamWriter
            If bExcel12 Then
                oWrite = New IO.StreamWriter(_sImeBrezXls & ".xls", True, System.Text.Encoding.Unicode)
            Else
                oWrite = New IO.StreamWriter(_sImeBrezXls & ".xls", True, System.Text.Encoding.Unicode)
            End If
            oWrite.Write(InputString.ToString)
            oWrite.Close()

            ' The OpenOffice path leaves before any Excel process is touched; Finally still closes
            ' the window.
            If bOffice Then
                _OdpriOpenOffice(_sImeBrezXls & ".xls")
                Exit Sub
            End If

            Dim ProcArray() As Process
            Dim ProcArrayY As Process
            Dim iProcess As Integer

            ProcArray = Process.GetProcessesByName("EXCEL")

            For iProcess = 0 To ProcArray.Length - 1
                ProcArrayY = ProcArray(iProcess)
                ' Running EXCEL processes whose main window title is empty are killed before the
                ' new file is opened.
                If ProcArrayY.MainWindowTitle = "" Then
                    ProcArrayY.Kill()
                End If
            Next

            ' The process is started by file name only and disposed right away, and the method
            ' does not wait for it.
            Dim Proc As New Process
            If bExcel12 Then
                Proc.StartInfo.FileName = _sImeBrezXls & ".xls"
            Else
                Proc.StartInfo.FileName = _sImeBrezXls & ".xls"
            End If
            Proc.Start()

            Proc.Dispose()
            Proc = Nothing

        Catch ex As Exception
            ' Errors are logged with the message, the full exception text and the stack trace, and
            ' are not rethrown, so the caller sees no exception. An error raised before the
            ' StreamWriter step leaves no file written.
            CynoTia.HLovilecNapak._HisLog(ex.Message & " / " & ex.ToString & " StackTrace: " & ex.StackTrace.ToString, False)
        Finally
            xPocakaj.Close()
            xPocakaj.Dispose()
            xPocakaj = Nothing
        End Try
    End Sub


End Module
