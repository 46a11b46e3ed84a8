''' <summary>
''' Shared helpers for business dates, fixed-width text, character mapping, reference alignment and
''' access codes. _PoravnajSklic builds on _IsStevilka and the _Left/_Right wrappers. The database
''' lookup reads the DOKUMENTI and UPORABNIK tables through HDABase and uses the current user.
''' _VerSifra_Verifikacija checks a typed answer against _VerSifra_Odgovor, computed either from the
''' supplied code or from the midnight code built by _VerSifra_Vrni.
''' </summary>
Module SplosneFinP

    Function _MojDATE() As Date
        Dim nUra As Integer = 0
        ' The cutoff hour comes from _VARGLOB, with "7" passed in. With a cutoff of 7, a call at
        ' 06:30 still returns yesterday's date.
        nUra = _VARGLOB("ZAKLJUCEKPOSLOVNEGADNE", "N", "7", False)
        If Now.Hour < nUra Then
            Return Now.Date.AddDays(-1)
        Else
            Return Now.Date
        End If
    End Function

    Public Function _Replace(_sNiz As String, _sFind As String, _sReplace As String) As String
        ' The VB Replace returns Nothing for a zero-length input, so the check below guarantees a
        ' non-null string.
        _Replace = Replace(_sNiz, _sFind, _sReplace)
        If _Replace Is Nothing Then _Replace = ""
    End Function

    Public Function _Right(_sNiz As String, _nDolzina As Integer) As String
        Return Right(_sNiz, _nDolzina)
    End Function

    Public Function _Left(_sNiz As String, _nDolzina As Integer) As String
        Return Left(_sNiz, _nDolzina)
    End Function

    Function _PADC(_sNiz As String, _nDolzina As Integer, Optional _sPaddingChar As Char = " ") As String
        'VRne vse v sredino levo, vmes izgubi nekaj - niso sodi razlogi pri liha stcifri 
        If _sNiz.Length > _nDolzina Then Return Left(_sNiz, _nDolzina)
        ' Half the missing width goes on the left, rounded down, and the rest is filled on the
        ' right. For example, "ab" at width 5 gives " ab  ".
        _sNiz = _sNiz.PadLeft(_sNiz.Length + (_nDolzina - _sNiz.Length) \ 2, _sPaddingChar)
        _sNiz = _sNiz & StrDup(_nDolzina, _sPaddingChar)
        Return Left(_sNiz, _nDolzina)
    End Function

    Function _PADL(_sNiz As String, _nDolzina As Integer, Optional _sPaddingChar As Char = " ") As String
        ' Unlike _PADC, a string longer than the width is returned unchanged rather than cut.
        Return _sNiz.PadLeft(_nDolzina, _sPaddingChar)
    End Function

    Function _PADR(_sNiz As String, _nDolzina As Integer, Optional _sPaddingChar As Char = " ") As String
        Return _sNiz.PadRight(_nDolzina, _sPaddingChar)
    End Function

    Function _DTOC(_dDatum As Date) As String
        Return Format(_dDatum, "dd.MM.yy")
    End Function

    Public Function _MojSTR(_nStevilo As Double, _nDolzina As Integer, _nDecM As Integer) As String
        ' Separators follow the current culture, so with comma grouping, 1234.5 at width 10 and 2
        ' decimals gives "  1,234.50". A value that does not fit becomes all asterisks.
        _MojSTR = Format(_nStevilo, "###,##0." & StrDup(_nDecM, "0"))
        _MojSTR = _MojSTR.PadLeft(_nDolzina)
        If _MojSTR.Length > _nDolzina Then _MojSTR = StrDup(_nDolzina, "*")
    End Function

    Public Function _Vkljuke(_sKaj As String, Optional _sVKaj As String = "437") As String
        ' "437" maps the listed letters to bracket-like characters, "852" maps them back, and any
        ' other value returns the input untouched.
        If _sVKaj = "437" Then
            _Vkljuke = Replace(_sKaj, "š", "{")
            _Vkljuke = Replace(_Vkljuke, "Š", "[")
            _Vkljuke = Replace(_Vkljuke, "ć", "}")
            _Vkljuke = Replace(_Vkljuke, "Ć", "]")
            _Vkljuke = Replace(_Vkljuke, "ž", "`")
            _Vkljuke = Replace(_Vkljuke, "Ž", "@")
            _Vkljuke = Replace(_Vkljuke, "č", "~")
            _Vkljuke = Replace(_Vkljuke, "Č", "^")
            _Vkljuke = Replace(_Vkljuke, "đ", "|")
            _Vkljuke = Replace(_Vkljuke, "Đ", "\")
        ElseIf _sVKaj = "852" Then
            _Vkljuke = Replace(_sKaj, "{", "š")
            _Vkljuke = Replace(_Vkljuke, "[", "Š")
            _Vkljuke = Replace(_Vkljuke, "}", "ć")
            _Vkljuke = Replace(_Vkljuke, "]", "Ć")
            _Vkljuke = Replace(_Vkljuke, "`", "ž")
            _Vkljuke = Replace(_Vkljuke, "@", "Ž")
            _Vkljuke = Replace(_Vkljuke, "~", "č")
            _Vkljuke = Replace(_Vkljuke, "^", "Č")
            _Vkljuke = Replace(_Vkljuke, "|", "đ")
            _Vkljuke = Replace(_Vkljuke, "\", "Đ")
            ' Single quotes are doubled, in the form SQL string literals expect.
            _Vkljuke = Replace(_Vkljuke, "'", "''")
            _Vkljuke = Replace(_Vkljuke, "|", "' & chrw$(124) & '")
        Else
            Return _sKaj
        End If
    End Function

    Public Function _IsStevilka(_sStevilka As String, _nDolzina As Integer) As String
        ' Only numeric strings that have no leading zero and at most a leading minus are
        ' right-aligned. For example, "123" at width 6 gives "   123". Longer numbers keep only
        ' their rightmost digits.
        If IsNumeric(_sStevilka) And (InStr(_sStevilka, "-") = 1 Or InStr(_sStevilka, "-") = 0) And Left(Trim(_sStevilka), 1) <> "0" Then
            Return _Right(Space(_nDolzina) & _sStevilka, _nDolzina)
        Else
            Return _sStevilka
        End If
    End Function

    Public Function _PoravnajSklic(niz_sklic As String) As String
        Dim sTmp As String
        Dim nMesto As Integer
        nMesto = InStr(niz_sklic, "/")
        If nMesto <> 0 Then
            ' For "123/45" the slash sits at position 4, so the suffix is "/45". The part before
            ' the slash is aligned to 7 characters, which gives "    123/45".
            sTmp = _Right(niz_sklic, Len(niz_sklic) - nMesto + 1)
            Return _IsStevilka(_Left(niz_sklic, nMesto - 1), 10 - Len(sTmp)) & sTmp
        Else
            sTmp = ""
            Return _IsStevilka(niz_sklic, 10)
        End If
    End Function

    Public Function _VrniObrBlagajne() As String
        ' "00" is kept when no matching document row exists.
        Dim sObr As String = "00"
        Using _np As New HDABase("P", 120)
            _np._sSQL = "SELECT OBRE FROM DOKUMENTI WHERE TABELA='HRACUN' AND OBRE<>'' "
            _np._FillDataReader()
            If _np._objDataReader.HasRows Then
                _np._objDataReader.Read()
                sObr = _np._objDataReader.Item(0).ToString
            End If
        End Using
        ' Unless the BRUMAT flag is set, a non-empty OBRE_UP on the current user's row overrides
        ' the value taken from DOKUMENTI.
        If Not CBool(_VARGLOB("BRUMAT", "L", Nothing, False)) Then
            Using _np As New HDABase("P", 120)
                _np._sSQL = "SELECT OBRE_UP FROM UPORABNIK WHERE UPORABNIK='" & Replace(_gsUporabnik, "'", "''") & "'"
                _np._FillDataReader()
                If _np._objDataReader.HasRows Then
                    _np._objDataReader.Read()
                    If _np._objDataReader("OBRE_UP").ToString <> "" Then sObr = _np._objDataReader.Item(0).ToString
                End If
            End Using
        End If
        Return sObr
    End Function

    Function _VerSifra_Verifikacija(_sSifra, _sVerSifra) As Boolean
        Dim lVerSifra As Long = 0
        Dim bOK As Boolean = False
        ' Two empty strings are rejected outright instead of being compared.
        If _sSifra = "" And _sVerSifra = "" Then Return False
        _sSifra = _VerSifra_Odgovor(_sSifra)
        bOK = _sSifra = _sVerSifra
        If bOK = False Then
            ' As a fallback, the answer is compared with the response to today's midnight code.
            _sSifra = _VerSifra_Odgovor(_VerSifra_Vrni(True))
            bOK = _sSifra = _sVerSifra
        End If
        Return bOK
    End Function

    Public Function _VerSifra_Vrni(Optional ByVal _bPolnoc As Boolean = False) As String
        Dim sReturn, sNiz As String
        Dim nCnt As Integer
        Dim lVerSifra As Long = 0
        sReturn = ""

        If _bPolnoc Then
            ' Passing True fixes the time part at 00:00:00, so the code stays the same all day.
            sNiz = Format(Now, "dd.MM.yy") & "00:00:00"
        Else
            sNiz = Format(Now, "dd.MM.yy") & Format(Now, "hh:mm:ss")
        End If

        For nCnt = 1 To Len(sNiz)
            ' A dot or the last character multiplies the running total by its character code, and
            ' every other character adds its code.
            If Mid(sNiz, nCnt, 1) = "." Or nCnt = Len(sNiz) Then
                lVerSifra = lVerSifra * Asc(Mid(sNiz, nCnt, 1))
            Else
                lVerSifra = lVerSifra + Asc(Mid(sNiz, nCnt, 1))
            End If
        Next
        ' The last six digits of the total are zero-padded, so a total of 99 becomes "000099".
        sReturn = _PADL(Trim(_Right(lVerSifra, 6)), 6, "0")
        Return sReturn
    End Function

    Public Function _VerSifra_Odgovor(_sNiz As String) As String
        Dim sReturn As String
        Dim nCnt As Integer
        Dim lVerSifra As Long = 0
        sReturn = ""

        For nCnt = 1 To Len(_sNiz)
            ' Positions 3 and 6 multiply and the rest add. For example, "123456" gives 49, 99,
            ' then 5049 after multiplying, then 5101 and 5154, then 278316 after multiplying, so
            ' the result is "278316".
            If nCnt = 3 Or nCnt = 6 Then
                lVerSifra = lVerSifra * Asc(Mid(_sNiz, nCnt, 1))
            Else
                lVerSifra = lVerSifra + Asc(Mid(_sNiz, nCnt, 1))
            End If
        Next
        sReturn = _PADL(Trim(_Right(lVerSifra, 6)), 6, "0")
        Return sReturn
    End Function

End Module
