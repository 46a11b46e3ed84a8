''' <summary>
''' The bookkeeping settings and journal dialogs, built by _Azuriraj from _sTabelaDic (fields are
''' named "HiText", combos "Dok_Combo"). Two hidden lists show periods and journals on request.
''' </summary>
Public Class KnjSplosna
    Inherits Splosna
End Class
