''' <summary>
''' Event data that carries a page, row and column number, a text value, a status text and a
''' DataRow.
''' </summary>
Public Class HBPPCellClickEventArgs
    Inherits EventArgs
    Public Property _nStran() As Integer
    Public Property _nVrstica() As Integer

    Public Property _nStolpec() As Integer

    Public Property _sVsebina() As String

    Public Property _sStatus() As String

    Public Property _objDR() As DataRow

End Class
