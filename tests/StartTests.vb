Imports CynoTia

''' <summary>The start: settings, the menu from the MENU table and its dispatch.</summary>
<Collection("Baza")>
Public Class StartTests
    <Fact>
    Public Sub Start_BuildsTheMenuAndAMenuItemOpensItsCodeList()
        Baza._Zacni()
        Dim frm As MDIParent = AppVars._MDIParent
        frm.Show()
        Assert.Contains("2026", frm.ToolStripLabel1.Text)
        Dim objBlago As ToolStripMenuItem = Nothing
        ' Only top-level menus and their direct drop-down items are searched, and if several items
        ' carry the BLAGO tag the last one found is kept.
        For Each objTop As ToolStripMenuItem In frm.MenuStrip.Items
            For Each objItem As ToolStripItem In objTop.DropDownItems
                If JeNul(objItem.Tag, "") = "BLAGO" Then objBlago = objItem
            Next
        Next
        Assert.NotNull(objBlago)
        objBlago.PerformClick()
        ' Single throws unless exactly one such child form is open, so the click must have opened
        ' one and only one.
        Dim objSifrant As SifrantF3Parcialno = frm.MdiChildren.OfType(Of SifrantF3Parcialno).Single
        ' The code list must have loaded at least one row.
        Assert.True(objSifrant._objDataGridView.RowCount > 0)
        objSifrant.Close()
    End Sub
End Class
