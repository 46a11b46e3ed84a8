Imports CynoTia

''' <summary>Answers the modal dialogs that come up next, in order, as the user would.</summary>
Public Module Dialogi
    Private _objUstavi As Func(Of Integer) = Function() 0

    ''' <summary>Each step acts on the topmost modal dialog: the name or caption of a button presses it
    ''' ("field|value" steps before it type into that dialog first), "=text" answers an InputBox (its OK
    ''' is the AcceptButton), "&lt;zapri&gt;" closes a dialog without buttons, and a Sub or Function(frm As Form)
    ''' is a step of the test's own (a Function is done when it gives True). A dialog that takes no step
    ''' for 30 s is closed, so CI cannot hang; _Odgovorjenih tells how many steps were done.</summary>
    Public Sub _PritisniVDialogu(ByVal ParamArray aKoraki() As Object)
        Dim n As Integer = 0, nTikov As Integer = 0
        Dim objUra As New Timer With {.Interval = 300}
        AddHandler objUra.Tick, Sub()
                                    Dim frm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                    If frm Is Nothing Then Exit Sub
                                    objUra.Stop()
                                    nTikov = If(_Korak(frm, aKoraki, n), 0, nTikov + 1)
                                    If nTikov > 100 Then
                                        frm.Close()
                                    ElseIf n < aKoraki.Length Then
                                        objUra.Start()
                                    End If
                                End Sub
        _objUstavi = Function()
                         objUra.Stop()
                         Return n
                     End Function
        If aKoraki.Length > 0 Then objUra.Start()
    End Sub

    ''' <summary>Stops the answering started last and gives the number of its steps done: fewer than
    ''' given means an expected dialog never came.</summary>
    Public Function _Odgovorjenih() As Integer
        Return _objUstavi()
    End Function

    Private Function _Korak(ByVal frm As Form, ByVal aKoraki() As Object, ByRef n As Integer) As Boolean
        Dim k As Integer = n
        Do While TypeOf aKoraki(k) Is String AndAlso CStr(aKoraki(k)).Contains("|")
            k += 1
        Loop
        Dim s As String = TryCast(aKoraki(k), String)
        Dim objGumb As IButtonControl = Nothing
        If s IsNot Nothing AndAlso s.StartsWith("=") Then
            Dim aBesedilo() As TextBox = frm.Controls.OfType(Of TextBox).ToArray
            If frm.AcceptButton Is Nothing OrElse aBesedilo.Length <> 1 Then Return False
            aBesedilo(0).Text = s.Substring(1)
            objGumb = frm.AcceptButton
        ElseIf s IsNot Nothing AndAlso s <> "<zapri>" Then
            objGumb = _Gumb(frm, s)
            If objGumb Is Nothing Then Return False
        End If
        For i As Integer = n To k - 1
            Dim a() As String = Split(aKoraki(i), "|", 2)
            mDic._VAR(a(0), frm, a(1))
        Next
        If s Is Nothing Then
            Dim o As Object = CType(aKoraki(k), [Delegate]).DynamicInvoke(frm)
            If o IsNot Nothing AndAlso Not CBool(o) Then Return False
        ElseIf objGumb Is Nothing Then
            frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
        Else
            frm.BeginInvoke(New MethodInvoker(AddressOf objGumb.PerformClick))
        End If
        n = k + 1
        Return True
    End Function

    ''' <summary>A step: runs objDelo on the next modal dialog of type T, then closes it.</summary>
    Public Function _VOknu(Of T As Form)(ByVal objDelo As Action(Of T)) As Func(Of Form, Boolean)
        Return Function(frm)
                   If Not TypeOf frm Is T Then Return False
                   Try
                       objDelo(CType(frm, T))
                   Finally
                       frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
                   End Try
                   Return True
               End Function
    End Function

    ''' <summary>The visible button named or else captioned s on objStars or inside it.</summary>
    Public Function _Gumb(ByVal objStars As Control, ByVal s As String) As Button
        Return If(objStars.Controls.Find(s, True).OfType(Of Button).FirstOrDefault(Function(b) b.Visible),
                  _Vse(objStars).OfType(Of Button).FirstOrDefault(Function(b) b.Visible AndAlso Replace(b.Text, "&", "") = s))
    End Function

    ''' <summary>Every control inside c, each before its own.</summary>
    Public Function _Vse(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(_Vse(x)))
    End Function
End Module
