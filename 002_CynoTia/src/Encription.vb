''' <summary>
''' Decoding of the licence code kept in PROGINF.Sifra (Nadgradi._Nadgradi). The scheme of that
''' code is not part of this program's sources and is not made up here: _Decrypt gives back an
''' empty string, so the licence check fails as it does for a wrong code.
''' </summary>
Public Class Encription

    Public Function _Decrypt(ByVal _sSifra As String) As String
        Return ""
    End Function

End Class
