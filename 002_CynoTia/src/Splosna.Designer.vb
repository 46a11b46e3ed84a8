<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Splosna
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._objPanelZgornji = New System.Windows.Forms.Panel()
        Me._objPanelSpodnji = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        '_objPanelZgornji
        '
        Me._objPanelZgornji.AutoScroll = True
        Me._objPanelZgornji.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objPanelZgornji.Location = New System.Drawing.Point(0, 0)
        Me._objPanelZgornji.Name = "_objPanelZgornji"
        Me._objPanelZgornji.Size = New System.Drawing.Size(584, 316)
        Me._objPanelZgornji.TabIndex = 0
        '
        '_objPanelSpodnji
        '
        Me._objPanelSpodnji.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._objPanelSpodnji.Location = New System.Drawing.Point(0, 316)
        Me._objPanelSpodnji.Name = "_objPanelSpodnji"
        Me._objPanelSpodnji.Size = New System.Drawing.Size(584, 45)
        Me._objPanelSpodnji.TabIndex = 1
        '
        'Splosna
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me._objPanelZgornji)
        Me.Controls.Add(Me._objPanelSpodnji)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Splosna"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.Text = "Splosna"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _objPanelZgornji As System.Windows.Forms.Panel
    Friend WithEvents _objPanelSpodnji As System.Windows.Forms.Panel
End Class
