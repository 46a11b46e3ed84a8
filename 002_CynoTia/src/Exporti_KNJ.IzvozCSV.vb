' Helpers for exporting data. Two functions escape text into numeric character references for
' markup output. One checks whether a file is locked by trying an exclusive write open. One writes
' a DataGridView to a semicolon-separated file the user picks and can then open it. The functions
' share no state and can be called in any order.
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Module Exporti_KNJ
    ''' <summary>
    ''' Rewrites a fixed set of single-byte characters and the characters &amp;, &lt;, &gt;,
    ''' apostrophe and double quote as numeric references. An empty string is returned unchanged,
    ''' and Nothing throws at x.ToString.
    ''' </summary>
    Public Function _cp1250_UTF8(ByVal x As String) As String
        If x.ToString <> "" Then
            ' The "&" replacement must run first; otherwise the "&" in every inserted reference
            ' would be escaped again, e.g. "Č" would end up as "&#38;#268;" instead of "&#268;".
            x = Replace(x, "&", "&#38;")
            x = Replace(x, Chr(200), "&#268;")
            x = Replace(x, Chr(232), "&#269;")
            x = Replace(x, Chr(198), "&#262;")
            x = Replace(x, Chr(230), "&#263;")
            x = Replace(x, Chr(138), "&#352;")
            x = Replace(x, Chr(154), "&#353;")
            x = Replace(x, Chr(142), "&#381;")
            x = Replace(x, Chr(158), "&#382;")
            x = Replace(x, Chr(208), "&#272;")
            x = Replace(x, Chr(240), "&#273;")
            x = Replace(x, Chr(196), "&#196;")
            x = Replace(x, Chr(228), "&#228;")
            x = Replace(x, Chr(203), "&#203;")
            x = Replace(x, Chr(235), "&#235;")
            x = Replace(x, Chr(214), "&#214;")
            x = Replace(x, Chr(246), "&#246;")
            x = Replace(x, Chr(220), "&#220;")
            x = Replace(x, Chr(252), "&#252;")
            ' The references inserted above contain none of these four characters, so these last
            ' replacements cannot corrupt them.
            x = Replace(x, ">", "&#62;")
            x = Replace(x, "<", "&#60;")
            x = Replace(x, "'", "&#39;")
            x = Replace(x, """", "&#34;")

        End If

        Return x
    End Function
    ''' <summary>
    ''' Does the same markup escaping as _cp1250_UTF8, but maps one fixed multi-character sequence
    ''' to a single letter instead of using the byte table.
    ''' </summary>
    Public Function _cpVASCO(ByVal x As String) As String
        If x.ToString <> "" Then
            x = Replace(x, "&", "&#38;")
            x = Replace(x, "ďż˝", "Š")
            x = Replace(x, ">", "&#62;")
            x = Replace(x, "<", "&#60;")
            x = Replace(x, "'", "&#39;")
            x = Replace(x, """", "&#34;")

        End If

        Return x
    End Function
    ''' <summary>
    ''' Returns True only when an existing file cannot be opened for exclusive write and an
    ''' IOException results, for example when another process holds it. A missing file gives False.
    ''' Other exception types are not caught and propagate.
    ''' </summary>
    Public Function _IsFileOpen(ByVal filename As String) As Boolean
        Dim fi As New FileInfo(filename)
        Dim fs As FileStream = Nothing
        Try
            If fi.Exists Then
                fi = Nothing
                fs = System.IO.File.Open(filename, FileMode.Open, FileAccess.Write, FileShare.None)
                fs.Close()
            End If
            Return False
        Catch ex As IOException
            Return True
        End Try
    End Function
    Public Sub _IzvozCSV_DGV(ByVal _objDGV As DataGridView)
        Dim Row As DataGridViewRow
        Dim DGVColumn As DataGridViewColumn
        Dim strPodatki As String
        Dim i As Integer
        Dim dl_ As Integer
        ' The header text is written unquoted, and each value is followed by ";", so every line
        ' ends with a trailing semicolon.
        For Each DGVColumn In _objDGV.Columns
            strPodatki = strPodatki & DGVColumn.HeaderText & ";"
        Next
        strPodatki = strPodatki & vbCr & vbLf
        For i = 0 To _objDGV.Rows.Count - 1
            For dl_ = 0 To _objDGV.Columns.Count - 1
                ' Convert.ToString turns Nothing or DBNull into "", so an empty cell yields just
                ' ";".
                Dim sCelica As String = Convert.ToString(_objDGV.Rows(i).Cells(dl_).Value)
                ' For example, a"b;c becomes "a""b;c", so the embedded separator and quote survive
                ' parsing.
                If sCelica.IndexOfAny(New Char() {";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then sCelica = """" & Replace(sCelica, """", """""") & """"
                strPodatki = strPodatki & sCelica & ";"
            Next dl_
            strPodatki = strPodatki & vbCr & vbLf
        Next i
        Dim objsdf As New SaveFileDialog
        objsdf.Filter = "CSV datoteke(*.csv)|*.csv"
        objsdf.FileName = "EXCEL_CSV.csv"
        ' Cancelling exits before anything is written.
        If objsdf.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' False overwrites any existing file instead of appending.
        My.Computer.FileSystem.WriteAllText(objsdf.FileName, strPodatki, False)

        Dim pb As DialogResult = _MojMsg("Odprem zdaj? Za pravilen prenos podatkov je bolje odpreti prazen excel in uvoziti kot besedilne podatke!", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")
        If pb = Windows.Forms.DialogResult.Yes Then
            Dim procKoda As New Process()
            procKoda.StartInfo.FileName = objsdf.FileName
            procKoda.Start()
            procKoda.Dispose()
            procKoda = Nothing
        End If
    End Sub
End Module
