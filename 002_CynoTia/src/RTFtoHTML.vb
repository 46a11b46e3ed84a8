''' <summary>Turns an RTF text (rtf) into an HTML page (html): runs of one font and colour become spans.</summary>
Public Class RTFtoHTML

    Public rtf As String = ""

    Public ReadOnly Property html() As String
        Get
            Dim sb As New System.Text.StringBuilder("<html><body>")
            Using rb As New RichTextBox
                rb.Rtf = rtf
                Dim _sBesedilo As String = rb.Text, i As Integer = 0
                While i < _sBesedilo.Length
                    rb.Select(i, 1)
                    Dim f As Font = rb.SelectionFont, c As Color = rb.SelectionColor
                    Dim j As Integer = i + 1
                    Do While j < _sBesedilo.Length
                        rb.Select(j, 1)
                        ' The run grows while the colour and font stay the same, and it needs both
                        ' fonts to be non-null; when the first character's font is Nothing, the
                        ' run is that one character.
                        If Not (rb.SelectionColor = c AndAlso rb.SelectionFont IsNot Nothing AndAlso f IsNot Nothing AndAlso rb.SelectionFont.Equals(f)) Then Exit Do
                        j += 1
                    Loop
                    ' The text is HTML-encoded before the line breaks are changed, so the added
                    ' <br> is not escaped; "a" & vbLf & "b" becomes "a<br>" & vbCrLf & "b".
                    Dim t As String = System.Net.WebUtility.HtmlEncode(_sBesedilo.Substring(i, j - i)).Replace(vbCr, "").Replace(vbLf, "<br>" & vbCrLf)
                    If f Is Nothing Then
                        sb.Append(t)
                    Else
                        ' The colour is written as two hex digits per channel, so R=255, G=0, B=0
                        ' gives #FF0000, and the font size is rounded by CInt.
                        sb.AppendFormat("<span style=""font-family:'{0}';font-size:{1}pt;color:#{2:X2}{3:X2}{4:X2}{5}{6}{7}"">{8}</span>", f.Name, CInt(f.SizeInPoints), c.R, c.G, c.B,
                                        IIf(f.Bold, ";font-weight:bold", ""), IIf(f.Italic, ";font-style:italic", ""), IIf(f.Underline, ";text-decoration:underline", ""), t)
                    End If
                    ' j is always at least i + 1, so the outer loop always moves forward.
                    i = j
                End While
            End Using
            Return sb.Append("</body></html>").ToString
        End Get
    End Property
End Class
