''' <summary>
''' One grid column as a dictionary row (F3_Stolpec, ...) describes it.
''' </summary>
Public Class _cDBGStolpecALL
    Public _sDataField As String = ""
    Public _nPoravnava As Integer
    Public _nSirina As Integer
    Public _sImeStolpca As String = ""
    Public _sNumberFormat As String = ""
    Public _sFormulaDataField As String = ""
    Public _sGlobnast As String = ""
    Public _nMaxDolzina As Integer
End Class
