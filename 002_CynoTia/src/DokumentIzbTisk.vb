Imports System.Drawing.Printing

''' <summary>
''' Printer and copies before printing: the installed printers (the default one chosen) and the
''' number of copies. Tag is the number of copies after "Tiskaj" and 0 after "Prekini".
''' </summary>
Public Class DokumentIzbTisk

    Public _sTabelaGlava As String = ""
    Public _sObrenota As String = ""

    Private Sub DokumentIzbTisk_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Tag = 0
        _objPrintersCB.Items.Clear()
        For Each _sTiskalnik As String In PrinterSettings.InstalledPrinters
            _objPrintersCB.Items.Add(_sTiskalnik)
        Next
        _objPrintersCB.SelectedItem = New PrinterSettings().PrinterName
        If _objPrintersCB.SelectedIndex < 0 And _objPrintersCB.Items.Count > 0 Then _objPrintersCB.SelectedIndex = 0
    End Sub

    Private Sub _objTiskajBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _objTiskajBtn.Click
        Me.Tag = CInt(NumericUpDown1.Value)
        Me.Close()
    End Sub

    Private Sub _objPrekiniBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _objPrekiniBtn.Click
        Me.Tag = 0
        Me.Close()
    End Sub
End Class
