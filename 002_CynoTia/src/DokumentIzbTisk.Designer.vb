<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DokumentIzbTisk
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me._objPrintersCB = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me._objTiskajBtn = New System.Windows.Forms.Button()
        Me._objPrekiniBtn = New System.Windows.Forms.Button()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tiskalnik:"
        '
        '_objPrintersCB
        '
        Me._objPrintersCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._objPrintersCB.Location = New System.Drawing.Point(100, 15)
        Me._objPrintersCB.Name = "_objPrintersCB"
        Me._objPrintersCB.Size = New System.Drawing.Size(260, 21)
        Me._objPrintersCB.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Število kopij:"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(100, 50)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDown1.TabIndex = 3
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        '_objTiskajBtn
        '
        Me._objTiskajBtn.Location = New System.Drawing.Point(100, 90)
        Me._objTiskajBtn.Name = "_objTiskajBtn"
        Me._objTiskajBtn.Size = New System.Drawing.Size(107, 32)
        Me._objTiskajBtn.TabIndex = 4
        Me._objTiskajBtn.Text = "&Tiskaj"
        Me._objTiskajBtn.UseVisualStyleBackColor = True
        '
        '_objPrekiniBtn
        '
        Me._objPrekiniBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._objPrekiniBtn.Location = New System.Drawing.Point(253, 90)
        Me._objPrekiniBtn.Name = "_objPrekiniBtn"
        Me._objPrekiniBtn.Size = New System.Drawing.Size(107, 32)
        Me._objPrekiniBtn.TabIndex = 5
        Me._objPrekiniBtn.Text = "&Prekini"
        Me._objPrekiniBtn.UseVisualStyleBackColor = True
        '
        'DokumentIzbTisk
        '
        Me.AcceptButton = Me._objTiskajBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._objPrekiniBtn
        Me.ClientSize = New System.Drawing.Size(384, 136)
        Me.Controls.Add(Me._objPrekiniBtn)
        Me.Controls.Add(Me._objTiskajBtn)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._objPrintersCB)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DokumentIzbTisk"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = 0
        Me.Text = "Tiskanje"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _objPrintersCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _objTiskajBtn As System.Windows.Forms.Button
    Friend WithEvents _objPrekiniBtn As System.Windows.Forms.Button
End Class
