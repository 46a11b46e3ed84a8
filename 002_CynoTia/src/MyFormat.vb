''' <summary>
''' Formats values when this instance is passed as the provider to composite formatting such as
''' String.Format. GetFormat returns the instance itself only when an ICustomFormatter is requested,
''' and Format then turns each argument into text. A format starting with "B" writes an integer in
''' the base that follows. Any other format fills an "@" template or falls back to the argument's
''' own text.
''' </summary>
Public Class MyFormat
    Implements IFormatProvider
    Implements ICustomFormatter
    Public Function GetFormat(ByVal service As System.Type) As Object Implements IFormatProvider.GetFormat
        ' Types are compared by their full-name strings, and any other requested service gets
        ' Nothing, so default formatting applies.
        If service.ToString = GetType(ICustomFormatter).ToString Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    Public Function Format(ByVal theformat As String, _
       ByVal arg As Object, _
       ByVal provider As IFormatProvider) _
       As String Implements ICustomFormatter.Format
        Dim Str As String
        If theformat Is Nothing Then
            Str = String.Format("{0}", arg)
        Else
            Dim cnt As Integer = theformat.Length
            If Not theformat.StartsWith("B") Then
                If TypeOf arg Is IFormattable Then
                    ' vrni privzeto obliko za to vrsto podatka
                    Str = DirectCast(arg, IFormattable).ToString(Str, provider)
                    Return Str
                ElseIf InStr(UCase(theformat), "@") > 0 Then
                    ' vrni formatirano vrednost (ki je v vnosnem polju zapolnjena samo z enakim stevilom cifer)
                    Dim sSource As String = theformat
                    Dim sInsert As String = If(arg Is Nothing, "", arg.ToString())
                    Dim i As Integer
                    Dim lSkokov As Integer = 0
                    ' Each "@" takes the next insert character, and lSkokov skips separators, so
                    ' template "@@-@@" with "1234" gives "12-34".
                    For i = 0 To sSource.Length - 1
                        If Mid(sSource, i + 1, 1) = "@" Then
                            ' pomembne so stevilke
                            sSource = _Left(sSource, i) & Mid(sInsert, i - lSkokov + 1, 1) & _Right(sSource, sSource.Length - i - 1)
                        Else
                            ' nepomembni separatorji
                            lSkokov = lSkokov + 1
                        End If
                    Next i
                    ' preostale @ spremeni v presledke
                    sSource = Replace(sSource, "@", " ")
                    Str = sSource.Trim
                    Return Str
                Else
                    ' Other arguments without a template keep their own text.
                    Return String.Format("{0}", arg)
                End If
            ElseIf arg Is Nothing Then
                Str = ""
                Return Str
            End If

            ' The "B" is removed from both ends and the rest is read as the base, so "B2" with 5
            ' gives "101"; Convert.ToString accepts only bases 2, 8, 10 and 16.
            theformat = theformat.Trim(New Char(0) {CChar("B")})
            Dim toBase As Integer = Convert.ToInt32(theformat)
            Str = Convert.ToString(CInt(arg), toBase)
        End If

        Return Str
    End Function
End Class
