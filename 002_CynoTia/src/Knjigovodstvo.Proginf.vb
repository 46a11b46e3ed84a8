Partial Module Knjigovodstvo

    ''' <summary>
    ''' One column of the company row in PROGINF; an empty value reads as 0.
    ''' </summary>
    Public Function _PreberiProginf(ByVal _sPolje As String) As Object
        Dim _sVrednost As String = _IsciPodatek("PROGINF", "1=1", _sPolje)
        Return IIf(_sVrednost = "", 0, _sVrednost)
    End Function

End Module
