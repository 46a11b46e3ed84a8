<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HiBrowsePreview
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me._objPrva = New System.Windows.Forms.ToolStripButton()
        Me._objNazaj = New System.Windows.Forms.ToolStripButton()
        Me._objStranLbl = New System.Windows.Forms.ToolStripLabel()
        Me._objNaprej = New System.Windows.Forms.ToolStripButton()
        Me._objZadnja = New System.Windows.Forms.ToolStripButton()
        Me._objPovecavaCB = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me._objIzvoz = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me._objZapri = New System.Windows.Forms.ToolStripButton()
        Me._objOkvir = New System.Windows.Forms.Panel()
        Me._objStran = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1.SuspendLayout()
        Me._objOkvir.SuspendLayout()
        CType(Me._objStran, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me._objPrva, Me._objNazaj, Me._objStranLbl, Me._objNaprej, Me._objZadnja, Me._objPovecavaCB, Me.ToolStripButton3, Me._objIzvoz, Me.ToolStripButton2, Me._objZapri})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(900, 25)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Text = "Tiskaj"
        '
        '_objPrva
        '
        Me._objPrva.Name = "_objPrva"
        Me._objPrva.Text = "|<"
        '
        '_objNazaj
        '
        Me._objNazaj.Name = "_objNazaj"
        Me._objNazaj.Text = "<"
        '
        '_objStranLbl
        '
        Me._objStranLbl.Name = "_objStranLbl"
        Me._objStranLbl.Text = "1 / 1"
        '
        '_objNaprej
        '
        Me._objNaprej.Name = "_objNaprej"
        Me._objNaprej.Text = ">"
        '
        '_objZadnja
        '
        Me._objZadnja.Name = "_objZadnja"
        Me._objZadnja.Text = ">|"
        '
        '_objPovecavaCB
        '
        Me._objPovecavaCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._objPovecavaCB.Items.AddRange(New Object() {"50%", "75%", "100%", "125%", "150%", "200%"})
        Me._objPovecavaCB.Name = "_objPovecavaCB"
        Me._objPovecavaCB.Size = New System.Drawing.Size(75, 25)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Text = "Pogoji"
        '
        '_objIzvoz
        '
        Me._objIzvoz.Name = "_objIzvoz"
        Me._objIzvoz.Text = "Izvoz"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Text = "E-pošta"
        '
        '_objZapri
        '
        Me._objZapri.Name = "_objZapri"
        Me._objZapri.Text = "Zapri"
        '
        '_objOkvir
        '
        Me._objOkvir.AutoScroll = True
        Me._objOkvir.BackColor = System.Drawing.Color.DimGray
        Me._objOkvir.Controls.Add(Me._objStran)
        Me._objOkvir.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objOkvir.Name = "_objOkvir"
        '
        '_objStran
        '
        Me._objStran.BackColor = System.Drawing.Color.White
        Me._objStran.Location = New System.Drawing.Point(10, 10)
        Me._objStran.Name = "_objStran"
        '
        'HiBrowsePreview
        '
        Me.ClientSize = New System.Drawing.Size(900, 700)
        Me.Controls.Add(Me._objOkvir)
        Me.Controls.Add(Me.ToolStrip1)
        Me.KeyPreview = True
        Me.Name = "HiBrowsePreview"
        Me.Text = "Pregled"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me._objOkvir.ResumeLayout(False)
        CType(Me._objStran, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objPrva As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objNazaj As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objStranLbl As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _objNaprej As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objZadnja As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objPovecavaCB As System.Windows.Forms.ToolStripComboBox
    Public WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objIzvoz As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objZapri As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objOkvir As System.Windows.Forms.Panel
    Friend WithEvents _objStran As System.Windows.Forms.PictureBox
End Class
