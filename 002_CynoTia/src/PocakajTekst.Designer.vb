<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PocakajTekst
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
        Me._objlblOpis = New System.Windows.Forms.Label()
        Me._objlblTekoce = New System.Windows.Forms.Label()
        Me._objTrak = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        '_objlblOpis
        '
        Me._objlblOpis.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objlblOpis.Location = New System.Drawing.Point(12, 9)
        Me._objlblOpis.Name = "_objlblOpis"
        Me._objlblOpis.Size = New System.Drawing.Size(420, 23)
        Me._objlblOpis.TabIndex = 0
        Me._objlblOpis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_objlblTekoce
        '
        Me._objlblTekoce.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objlblTekoce.Location = New System.Drawing.Point(12, 38)
        Me._objlblTekoce.Name = "_objlblTekoce"
        Me._objlblTekoce.Size = New System.Drawing.Size(420, 20)
        Me._objlblTekoce.TabIndex = 1
        Me._objlblTekoce.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_objTrak
        '
        Me._objTrak.Location = New System.Drawing.Point(12, 64)
        Me._objTrak.Name = "_objTrak"
        Me._objTrak.Size = New System.Drawing.Size(420, 20)
        Me._objTrak.TabIndex = 2
        Me._objTrak.Visible = False
        '
        'PocakajTekst
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(444, 96)
        Me.ControlBox = False
        Me.Controls.Add(Me._objTrak)
        Me.Controls.Add(Me._objlblTekoce)
        Me.Controls.Add(Me._objlblOpis)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PocakajTekst"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Počakaj"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _objlblOpis As System.Windows.Forms.Label
    Friend WithEvents _objlblTekoce As System.Windows.Forms.Label
    Friend WithEvents _objTrak As System.Windows.Forms.ProgressBar
End Class
