<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplosnaHiBrowseFrm
    Inherits Splosna

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._objOSDIDGV = New CynoTia.HiDataGridView()
        CType(Me._objOSDIDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._objPanelZgornji.SuspendLayout()
        Me.SuspendLayout()
        '
        '_objOSDIDGV
        '
        Me._objOSDIDGV.AllowUserToAddRows = False
        Me._objOSDIDGV.AllowUserToDeleteRows = False
        Me._objOSDIDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objOSDIDGV.Location = New System.Drawing.Point(0, 0)
        Me._objOSDIDGV.Name = "_objOSDIDGV"
        Me._objOSDIDGV.ReadOnly = True
        Me._objOSDIDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._objOSDIDGV.Size = New System.Drawing.Size(584, 316)
        Me._objOSDIDGV.TabIndex = 0
        '
        'SplosnaHiBrowseFrm
        '
        Me._objPanelZgornji.Controls.Add(Me._objOSDIDGV)
        Me.MaximizeBox = True
        Me.Name = "SplosnaHiBrowseFrm"
        Me.Text = "SplosnaHiBrowseFrm"
        CType(Me._objOSDIDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me._objPanelZgornji.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _objOSDIDGV As CynoTia.HiDataGridView
End Class
