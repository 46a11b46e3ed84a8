<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HiText
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me._ulblOpis = New System.Windows.Forms.Label()
        Me._uTextBox = New System.Windows.Forms.TextBox()
        Me._uConCheckBox = New System.Windows.Forms.CheckBox()
        Me._uGumb = New System.Windows.Forms.Button()
        Me._ulblOpisSifre = New System.Windows.Forms.Label()
        Me._uToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        '_ulblOpis
        '
        Me._ulblOpis.Location = New System.Drawing.Point(0, 0)
        Me._ulblOpis.Name = "_ulblOpis"
        Me._ulblOpis.Size = New System.Drawing.Size(100, 22)
        Me._ulblOpis.TabIndex = 0
        Me._ulblOpis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_uTextBox
        '
        Me._uTextBox.Location = New System.Drawing.Point(100, 1)
        Me._uTextBox.Name = "_uTextBox"
        Me._uTextBox.Size = New System.Drawing.Size(100, 21)
        Me._uTextBox.TabIndex = 1
        '
        '_uConCheckBox
        '
        Me._uConCheckBox.Location = New System.Drawing.Point(100, 0)
        Me._uConCheckBox.Name = "_uConCheckBox"
        Me._uConCheckBox.Size = New System.Drawing.Size(20, 22)
        Me._uConCheckBox.TabIndex = 2
        Me._uConCheckBox.UseVisualStyleBackColor = True
        Me._uConCheckBox.Visible = False
        '
        '_uGumb
        '
        Me._uGumb.CausesValidation = False
        Me._uGumb.Location = New System.Drawing.Point(200, 0)
        Me._uGumb.Name = "_uGumb"
        Me._uGumb.Size = New System.Drawing.Size(22, 22)
        Me._uGumb.TabIndex = 3
        Me._uGumb.TabStop = False
        Me._uGumb.Text = "..."
        Me._uGumb.UseVisualStyleBackColor = True
        '
        '_ulblOpisSifre
        '
        Me._ulblOpisSifre.Location = New System.Drawing.Point(222, 0)
        Me._ulblOpisSifre.Name = "_ulblOpisSifre"
        Me._ulblOpisSifre.Size = New System.Drawing.Size(150, 22)
        Me._ulblOpisSifre.TabIndex = 4
        Me._ulblOpisSifre.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HiText
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me._ulblOpisSifre)
        Me.Controls.Add(Me._uGumb)
        Me.Controls.Add(Me._uConCheckBox)
        Me.Controls.Add(Me._uTextBox)
        Me.Controls.Add(Me._ulblOpis)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "HiText"
        Me.Size = New System.Drawing.Size(372, 22)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _ulblOpis As System.Windows.Forms.Label
    Friend WithEvents _uTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _uConCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _uGumb As System.Windows.Forms.Button
    Friend WithEvents _ulblOpisSifre As System.Windows.Forms.Label
    Friend WithEvents _uToolTip As System.Windows.Forms.ToolTip
End Class
