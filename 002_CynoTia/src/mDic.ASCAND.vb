' Searches a list late-bound for an item with a given code and stop date, and computes month
' boundaries.
Partial Module mDic

    Public Function _ASCAND(ByRef _aArray As ArrayList, _
                            ByVal cKaj As String, _
                            ByVal _dDatum As Date, _
                            Optional ByVal _nStart As Integer = 0) As Integer

        Dim _nCount As Integer = 0
        Dim _bFound As Boolean = False

        For Each mItem As Object In _aArray

            ' Skipped items still count, so the result is the index in the whole list, or -1 if
            ' none matches.
            If _nCount >= _nStart Then

                ' The code compares case-insensitively; a Nothing stop date never matches.
                If (mItem._sSifra.ToString.ToUpper = cKaj.ToUpper) And _
                    (IIf(mItem._dzaustavitve Is Nothing, False, mItem._dZaustavitve = _dDatum)) Then
                    _bFound = True
                    Exit For
                End If

            End If

            _nCount = _nCount + 1
        Next

        If _bFound Then
            Return _nCount
        Else
            Return -1
        End If

    End Function

    Public Function _GetLastDayOfMonth(ByVal dtDate As DateTime) As DateTime
        '// set return value to the last day of the month
        '// for any date passed in to the method

        Dim _datum As Date
        _datum = dtDate
        ' 15 Mar becomes 15 Apr, minus 15 days gives 31 Mar; 31 Jan clamps to 28 Feb, minus 28
        ' gives 31 Jan.
        _datum = _datum.AddMonths(1)
        _datum = _datum.AddDays(-_datum.Day)
        Return _datum
    End Function

    Public Function _GetFirstDayOfMonth(ByVal iMonth As Integer) As DateTime

        ' Uses the current year; a month outside 1 to 12 makes the Date constructor throw.
        Dim _datum As Date = New Date(DateTime.Now.Year, iMonth, 1)
        _datum = _datum.AddDays(-(_datum.Day - 1))
        Return _datum

    End Function

End Module
