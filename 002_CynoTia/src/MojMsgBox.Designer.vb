<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MojMsgBox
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
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me._YesButton = New System.Windows.Forms.Button()
        Me._NoButton = New System.Windows.Forms.Button()
        Me._AbortButton = New System.Windows.Forms.Button()
        Me._RetryButton = New System.Windows.Forms.Button()
        Me._IgnorButton = New System.Windows.Forms.Button()
        Me._OKButton = New System.Windows.Forms.Button()
        Me._CancelButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(56, 12)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBox1.Size = New System.Drawing.Size(352, 50)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.TabStop = False
        Me.RichTextBox1.Text = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 7
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me._YesButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._NoButton, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._AbortButton, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._RetryButton, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._IgnorButton, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._OKButton, 5, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._CancelButton, 6, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 70)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.TabIndex = 2
        '
        '_YesButton
        '
        Me._YesButton.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me._YesButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._YesButton.Name = "_YesButton"
        Me._YesButton.Size = New System.Drawing.Size(90, 28)
        Me._YesButton.TabIndex = 0
        Me._YesButton.Text = "&Da"
        Me._YesButton.UseVisualStyleBackColor = True
        Me._YesButton.Visible = False
        '
        '_NoButton
        '
        Me._NoButton.DialogResult = System.Windows.Forms.DialogResult.No
        Me._NoButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._NoButton.Name = "_NoButton"
        Me._NoButton.Size = New System.Drawing.Size(90, 28)
        Me._NoButton.TabIndex = 1
        Me._NoButton.Text = "&Ne"
        Me._NoButton.UseVisualStyleBackColor = True
        Me._NoButton.Visible = False
        '
        '_AbortButton
        '
        Me._AbortButton.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me._AbortButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._AbortButton.Name = "_AbortButton"
        Me._AbortButton.Size = New System.Drawing.Size(90, 28)
        Me._AbortButton.TabIndex = 2
        Me._AbortButton.Text = "P&rekini"
        Me._AbortButton.UseVisualStyleBackColor = True
        Me._AbortButton.Visible = False
        '
        '_RetryButton
        '
        Me._RetryButton.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me._RetryButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._RetryButton.Name = "_RetryButton"
        Me._RetryButton.Size = New System.Drawing.Size(90, 28)
        Me._RetryButton.TabIndex = 3
        Me._RetryButton.Text = "&Ponovi"
        Me._RetryButton.UseVisualStyleBackColor = True
        Me._RetryButton.Visible = False
        '
        '_IgnorButton
        '
        Me._IgnorButton.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me._IgnorButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._IgnorButton.Name = "_IgnorButton"
        Me._IgnorButton.Size = New System.Drawing.Size(90, 28)
        Me._IgnorButton.TabIndex = 4
        Me._IgnorButton.Text = "P&rezri"
        Me._IgnorButton.UseVisualStyleBackColor = True
        Me._IgnorButton.Visible = False
        '
        '_OKButton
        '
        Me._OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._OKButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._OKButton.Name = "_OKButton"
        Me._OKButton.Size = New System.Drawing.Size(90, 28)
        Me._OKButton.TabIndex = 5
        Me._OKButton.Text = "&V redu"
        Me._OKButton.UseVisualStyleBackColor = True
        Me._OKButton.Visible = False
        '
        '_CancelButton
        '
        Me._CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._CancelButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._CancelButton.Name = "_CancelButton"
        Me._CancelButton.Size = New System.Drawing.Size(90, 28)
        Me._CancelButton.TabIndex = 6
        Me._CancelButton.Text = "Prekl&iči"
        Me._CancelButton.UseVisualStyleBackColor = True
        Me._CancelButton.Visible = False
        '
        'MojMsgBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._CancelButton
        Me.ClientSize = New System.Drawing.Size(420, 110)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.RichTextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MojMsgBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _YesButton As System.Windows.Forms.Button
    Friend WithEvents _NoButton As System.Windows.Forms.Button
    Friend WithEvents _AbortButton As System.Windows.Forms.Button
    Friend WithEvents _RetryButton As System.Windows.Forms.Button
    Friend WithEvents _IgnorButton As System.Windows.Forms.Button
    Friend WithEvents _OKButton As System.Windows.Forms.Button
    Friend WithEvents _CancelButton As System.Windows.Forms.Button
End Class
