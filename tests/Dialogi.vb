''' <summary>Presses buttons of the modal dialogs that come up next, in order, as the user would.</summary>
Public Module Dialogi
    Public Sub _PritisniVDialogu(ByVal ParamArray _aGumbi() As String)
        Dim nNaslednji As Integer = 0
        Dim objUra As New Timer With {.Interval = 300}
        AddHandler objUra.Tick, Sub()
                                    For Each frm As Form In Application.OpenForms
                                        If frm.Modal Then
                                            Dim aGumb() As Control = frm.Controls.Find(_aGumbi(nNaslednji), True)
                                            If aGumb.Length > 0 AndAlso aGumb(0).Visible Then
                                                nNaslednji += 1
                                                If nNaslednji = _aGumbi.Length Then objUra.Stop()
                                                Dim objGumb As Button = aGumb(0)
                                                frm.BeginInvoke(New MethodInvoker(AddressOf objGumb.PerformClick))
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                End Sub
        objUra.Start()
    End Sub
End Module
