Partial Class SifrantF4
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents _objPanelSpodnji As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents _cToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _GumbPrekini As System.Windows.Forms.Button
    Public WithEvents _GumbBrisi As System.Windows.Forms.Button
    Public WithEvents _GumbShrani As System.Windows.Forms.Button
    Friend WithEvents _objPanelZgornji As System.Windows.Forms.Panel
    Public WithEvents _GumbTiskaj As System.Windows.Forms.Button
    Friend WithEvents _objTS As System.Windows.Forms.ToolStrip
    Friend WithEvents _objTSCBImeFonta As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSCBVelikostFonta As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBItalic As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBUnderline As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBOzadje As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBBPisave As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTS2 As System.Windows.Forms.ToolStrip
    Friend WithEvents _objTSCBImeFonta_2 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSCBVelikostFonta_2 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBBold_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBItalic_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBUnderline_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBOzadje_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBBPisave_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBDatoteka_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objVDatoteko As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBDatoteka As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objSirinaStolpca As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objVDatoteko_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objSirinaStolpca_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objBullets_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objBullets As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objZoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objZoom_2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objShraniDodatniNaziv As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objBrisiDodatniNaziv As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objDatotekeDGV As System.Windows.Forms.DataGridView
End Class
