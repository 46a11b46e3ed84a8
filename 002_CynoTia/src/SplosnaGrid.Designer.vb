<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplosnaGrid
    Inherits Splosna

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._objDataGridView = New System.Windows.Forms.DataGridView()
        Me._objBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me._objDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._objBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._objPanelZgornji.SuspendLayout()
        Me.SuspendLayout()
        '
        '_objDataGridView
        '
        Me._objDataGridView.AllowUserToAddRows = False
        Me._objDataGridView.AllowUserToDeleteRows = False
        Me._objDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objDataGridView.Location = New System.Drawing.Point(0, 0)
        Me._objDataGridView.MultiSelect = False
        Me._objDataGridView.Name = "_objDataGridView"
        Me._objDataGridView.ReadOnly = True
        Me._objDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._objDataGridView.Size = New System.Drawing.Size(584, 316)
        Me._objDataGridView.TabIndex = 0
        '
        'SplosnaGrid
        '
        Me._objPanelZgornji.Controls.Add(Me._objDataGridView)
        Me.MaximizeBox = True
        Me.Name = "SplosnaGrid"
        Me.Text = "SplosnaGrid"
        CType(Me._objDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._objBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me._objPanelZgornji.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _objDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents _objBindingSource As System.Windows.Forms.BindingSource
End Class
