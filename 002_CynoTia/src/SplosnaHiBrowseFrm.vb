''' <summary>
''' A dictionary dialog over a browse grid (_objOSDIDGV): _Azuriraj builds the dialog and fills the
''' grid with the F3_Stolpec columns and the rows of the F3_Forma row's c_select.
''' </summary>
Public Class SplosnaHiBrowseFrm

    Public Overrides Sub _Azuriraj()
        Dim _dt As New DataTable
        MyBase._Azuriraj()
        Using _hDa As New HDABase("D", 120)
            _hDa._sSQL = "select * from " & _sTabelaDic & " where tip='F3_Stolpec' or tip='F3_Forma' order by tip, zapst"
            _hDa._FillDataTable(_dt)
        End Using
        For Each _dr As DataRow In _dt.Select("tip='F3_Stolpec'")
            _objOSDIDGV.Columns.Add(_dr("datafield").ToString, _Prevedi(_dr("opis").ToString))
            _objOSDIDGV.Columns(_dr("datafield").ToString).DataPropertyName = _dr("datafield").ToString
            _objOSDIDGV.Columns(_dr("datafield").ToString).Width = _dr("width") * _gnVelikostFonta
        Next
        For Each _dr As DataRow In _dt.Select("tip='F3_Forma'")
            _objOSDIDGV._ImeTabele = _dr("c_select").ToString
        Next
    End Sub
End Class
