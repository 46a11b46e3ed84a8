<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NadgradiPrimerjava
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
        Me._objTBLogFile2 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        '_objTBLogFile2
        '
        Me._objTBLogFile2.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objTBLogFile2.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTBLogFile2.Location = New System.Drawing.Point(0, 0)
        Me._objTBLogFile2.Multiline = True
        Me._objTBLogFile2.Name = "_objTBLogFile2"
        Me._objTBLogFile2.ReadOnly = True
        Me._objTBLogFile2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me._objTBLogFile2.Size = New System.Drawing.Size(600, 400)
        Me._objTBLogFile2.TabIndex = 0
        '
        'NadgradiPrimerjava
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.ControlBox = False
        Me.Controls.Add(Me._objTBLogFile2)
        Me.Name = "NadgradiPrimerjava"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nadgradnja programa"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _objTBLogFile2 As System.Windows.Forms.TextBox
End Class
