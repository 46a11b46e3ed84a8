''' <summary>
''' The compensations: the grid of dictionary KOMPENZACIJE (its F3_Forma query, F3_Stolpec
''' columns and F3_Button buttons), built when the form is first shown.
''' </summary>
Public Class Kompenzacije
    Inherits SplosnaGrid

    Private Sub Kompenzacije_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        _sTabelaDic = "KOMPENZACIJE"
        _Prikazi()
    End Sub
End Class
