''' <summary>
''' The payroll dialog of od_KlicFormePlaceSplosna, built by _Azuriraj from _sTabelaDic. Its
''' buttons return PREGLED, ZAPRI or IZRACUN_PLACE in Tag. It keeps the report condition and the
''' conditions form it was opened from.
''' </summary>
Public Class OSSplosna
    Inherits Splosna

    Public _sWherePogoj As String = ""
    Public _objFrmPogoji As PreglediPogoji = Nothing

End Class
