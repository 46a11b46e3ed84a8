''' <summary>The formula evaluation that the balance sheet and mDic._MyEval rest on.</summary>
Public Class FormulaTests
    <Fact>
    Public Sub Evaluate_TakesTheFormulaWithItsDecimalCommaTurnedToADot()
        Dim objJ As New JPackage.JClass()
        Assert.Equal("3", objJ.Evaluate(Replace("1,5*2", ",", ".")))
        Assert.Equal("1.5", objJ.Evaluate("(10-4)/4"))
    End Sub
End Class
