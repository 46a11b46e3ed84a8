<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplosnaRTFTabelaOblika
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
        Me._objStolpciDGV = New System.Windows.Forms.DataGridView()
        Me._objShrani = New System.Windows.Forms.Button()
        Me._objPrekini = New System.Windows.Forms.Button()
        CType(Me._objStolpciDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_objStolpciDGV
        '
        Me._objStolpciDGV.AllowUserToAddRows = False
        Me._objStolpciDGV.AllowUserToDeleteRows = False
        Me._objStolpciDGV.Location = New System.Drawing.Point(12, 12)
        Me._objStolpciDGV.Name = "_objStolpciDGV"
        Me._objStolpciDGV.Size = New System.Drawing.Size(300, 220)
        '
        '_objShrani
        '
        Me._objShrani.Location = New System.Drawing.Point(126, 240)
        Me._objShrani.Name = "_objShrani"
        Me._objShrani.Size = New System.Drawing.Size(90, 26)
        Me._objShrani.Text = "Shrani"
        '
        '_objPrekini
        '
        Me._objPrekini.Location = New System.Drawing.Point(222, 240)
        Me._objPrekini.Name = "_objPrekini"
        Me._objPrekini.Size = New System.Drawing.Size(90, 26)
        Me._objPrekini.Text = "Prekini"
        '
        'SplosnaRTFTabelaOblika
        '
        Me.AcceptButton = Me._objShrani
        Me.CancelButton = Me._objPrekini
        Me.ClientSize = New System.Drawing.Size(324, 276)
        Me.Controls.Add(Me._objStolpciDGV)
        Me.Controls.Add(Me._objShrani)
        Me.Controls.Add(Me._objPrekini)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "SplosnaRTFTabelaOblika"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Širina stolpcev tabele"
        CType(Me._objStolpciDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents _objStolpciDGV As System.Windows.Forms.DataGridView
    Friend WithEvents _objShrani As System.Windows.Forms.Button
    Friend WithEvents _objPrekini As System.Windows.Forms.Button
End Class
