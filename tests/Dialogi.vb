''' <summary>Presses a button of the next modal dialog, as the user would.</summary>
Public Module Dialogi
    Public Sub _PritisniVDialogu(ByVal _sGumb As String)
        Dim objUra As New Timer With {.Interval = 300}
        AddHandler objUra.Tick, Sub()
                                    For Each frm As Form In Application.OpenForms
                                        If frm.Modal Then
                                            Dim aGumb() As Control = frm.Controls.Find(_sGumb, True)
                                            If aGumb.Length > 0 AndAlso aGumb(0).Visible Then
                                                objUra.Stop()
                                                CType(aGumb(0), Button).PerformClick()
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                End Sub
        objUra.Start()
    End Sub
End Module
