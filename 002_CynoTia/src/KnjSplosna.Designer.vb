<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KnjSplosna
    Inherits Splosna

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._lvObdobja = New System.Windows.Forms.ListView()
        Me._lvOdprteTemelj = New System.Windows.Forms.ListView()
        Me._objPanelZgornji.SuspendLayout()
        Me.SuspendLayout()
        '
        '_lvObdobja
        '
        Me._lvObdobja.FullRowSelect = True
        Me._lvObdobja.HideSelection = False
        Me._lvObdobja.Location = New System.Drawing.Point(12, 12)
        Me._lvObdobja.Name = "_lvObdobja"
        Me._lvObdobja.Size = New System.Drawing.Size(250, 200)
        Me._lvObdobja.TabIndex = 90
        Me._lvObdobja.View = System.Windows.Forms.View.Details
        Me._lvObdobja.Visible = False
        '
        '_lvOdprteTemelj
        '
        Me._lvOdprteTemelj.FullRowSelect = True
        Me._lvOdprteTemelj.HideSelection = False
        Me._lvOdprteTemelj.Location = New System.Drawing.Point(270, 12)
        Me._lvOdprteTemelj.Name = "_lvOdprteTemelj"
        Me._lvOdprteTemelj.Size = New System.Drawing.Size(300, 200)
        Me._lvOdprteTemelj.TabIndex = 91
        Me._lvOdprteTemelj.View = System.Windows.Forms.View.Details
        Me._lvOdprteTemelj.Visible = False
        '
        'KnjSplosna
        '
        Me._objPanelZgornji.Controls.Add(Me._lvObdobja)
        Me._objPanelZgornji.Controls.Add(Me._lvOdprteTemelj)
        Me.Name = "KnjSplosna"
        Me.Text = "KnjSplosna"
        Me._objPanelZgornji.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _lvObdobja As System.Windows.Forms.ListView
    Friend WithEvents _lvOdprteTemelj As System.Windows.Forms.ListView
End Class
