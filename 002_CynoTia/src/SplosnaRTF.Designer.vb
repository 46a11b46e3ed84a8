<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplosnaRTF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._objPanelSpodnji = New System.Windows.Forms.Panel()
        Me._objPanelZgornji = New System.Windows.Forms.Panel()
        Me._objRichTextBox = New System.Windows.Forms.RichTextBox()
        Me._objTS = New System.Windows.Forms.ToolStrip()
        Me._objTSCBImeFonta = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSCBVelikostFonta = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBBold = New System.Windows.Forms.ToolStripButton()
        Me._objTSBItalic = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBDatoteka = New System.Windows.Forms.ToolStripButton()
        Me._objVDatoteko = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me._objSirinaStolpca = New System.Windows.Forms.ToolStripButton()
        Me._objBullets = New System.Windows.Forms.ToolStripButton()
        Me._objPrimer = New System.Windows.Forms.ToolStripButton()
        Me._objPanelZgornji.SuspendLayout()
        Me._objTS.SuspendLayout()
        Me.SuspendLayout()
        '
        '_objPanelSpodnji
        '
        Me._objPanelSpodnji.BackColor = System.Drawing.SystemColors.Control
        Me._objPanelSpodnji.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._objPanelSpodnji.Location = New System.Drawing.Point(0, 340)
        Me._objPanelSpodnji.Name = "_objPanelSpodnji"
        Me._objPanelSpodnji.Size = New System.Drawing.Size(884, 50)
        Me._objPanelSpodnji.TabIndex = 1
        '
        '_objPanelZgornji
        '
        Me._objPanelZgornji.BackColor = System.Drawing.SystemColors.Control
        Me._objPanelZgornji.Controls.Add(Me._objRichTextBox)
        Me._objPanelZgornji.Controls.Add(Me._objTS)
        Me._objPanelZgornji.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objPanelZgornji.Location = New System.Drawing.Point(0, 0)
        Me._objPanelZgornji.Name = "_objPanelZgornji"
        Me._objPanelZgornji.Size = New System.Drawing.Size(884, 340)
        Me._objPanelZgornji.TabIndex = 0
        '
        '_objRichTextBox
        '
        Me._objRichTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._objRichTextBox.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
        Me._objRichTextBox.Location = New System.Drawing.Point(4, 30)
        Me._objRichTextBox.Name = "RichTextBox"
        Me._objRichTextBox.Size = New System.Drawing.Size(876, 306)
        Me._objRichTextBox.TabIndex = 1
        Me._objRichTextBox.Text = ""
        '
        '_objTS
        '
        Me._objTS.Dock = System.Windows.Forms.DockStyle.None
        Me._objTS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._objTSCBImeFonta, Me.ToolStripSeparator1, Me._objTSCBVelikostFonta, Me.ToolStripSeparator2, Me._objTSBBold, Me._objTSBItalic, Me.ToolStripSeparator3, Me._objTSBDatoteka, Me._objVDatoteko, Me.ToolStripSeparator4, Me._objSirinaStolpca, Me._objBullets, Me._objPrimer})
        Me._objTS.Location = New System.Drawing.Point(4, 2)
        Me._objTS.Name = "_objTS"
        Me._objTS.Size = New System.Drawing.Size(560, 25)
        Me._objTS.TabIndex = 0
        Me._objTS.Text = "ToolStrip1"
        '
        '_objTSCBImeFonta
        '
        Me._objTSCBImeFonta.AutoSize = False
        Me._objTSCBImeFonta.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSCBImeFonta.Name = "_objTSCBImeFonta"
        Me._objTSCBImeFonta.Size = New System.Drawing.Size(195, 24)
        Me._objTSCBImeFonta.Sorted = True
        Me._objTSCBImeFonta.Text = "Arial"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        '_objTSCBVelikostFonta
        '
        Me._objTSCBVelikostFonta.AutoSize = False
        Me._objTSCBVelikostFonta.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSCBVelikostFonta.Items.AddRange(New Object() {"8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"})
        Me._objTSCBVelikostFonta.Name = "_objTSCBVelikostFonta"
        Me._objTSCBVelikostFonta.Size = New System.Drawing.Size(40, 24)
        Me._objTSCBVelikostFonta.Text = "9"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        '_objTSBBold
        '
        Me._objTSBBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBBold.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBBold.Name = "_objTSBBold"
        Me._objTSBBold.Size = New System.Drawing.Size(23, 22)
        Me._objTSBBold.Text = "B"
        '
        '_objTSBItalic
        '
        Me._objTSBItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBItalic.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBItalic.Name = "_objTSBItalic"
        Me._objTSBItalic.Size = New System.Drawing.Size(23, 22)
        Me._objTSBItalic.Text = "I"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        '_objTSBDatoteka
        '
        Me._objTSBDatoteka.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objTSBDatoteka.Image = My.Resources.Resources.Odpri
        Me._objTSBDatoteka.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBDatoteka.Name = "_objTSBDatoteka"
        Me._objTSBDatoteka.Size = New System.Drawing.Size(23, 22)
        Me._objTSBDatoteka.Text = "Naloži tekst iz datoteke"
        '
        '_objVDatoteko
        '
        Me._objVDatoteko.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objVDatoteko.Image = My.Resources.Resources.Shrani
        Me._objVDatoteko.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objVDatoteko.Name = "_objVDatoteko"
        Me._objVDatoteko.Size = New System.Drawing.Size(23, 22)
        Me._objVDatoteko.Text = "V_Datoteko"
        Me._objVDatoteko.ToolTipText = "Shrani besedilo v datoteko"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        '_objSirinaStolpca
        '
        Me._objSirinaStolpca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objSirinaStolpca.Name = "_objSirinaStolpca"
        Me._objSirinaStolpca.Size = New System.Drawing.Size(45, 22)
        Me._objSirinaStolpca.Text = "Tabela"
        Me._objSirinaStolpca.ToolTipText = "Spremeni širino stolpcev v tabeli"
        '
        '_objBullets
        '
        Me._objBullets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objBullets.Image = My.Resources.Resources.Bullets
        Me._objBullets.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objBullets.Name = "_objBullets"
        Me._objBullets.Size = New System.Drawing.Size(23, 22)
        Me._objBullets.Text = "Alineje"
        '
        '_objPrimer
        '
        Me._objPrimer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objPrimer.Name = "_objPrimer"
        Me._objPrimer.Size = New System.Drawing.Size(45, 22)
        Me._objPrimer.Text = "Primer"
        '
        'SplosnaRTF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 390)
        Me.Controls.Add(Me._objPanelZgornji)
        Me.Controls.Add(Me._objPanelSpodnji)
        Me.KeyPreview = True
        Me.Name = "SplosnaRTF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SplosnaRTF"
        Me._objPanelZgornji.ResumeLayout(False)
        Me._objPanelZgornji.PerformLayout()
        Me._objTS.ResumeLayout(False)
        Me._objTS.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _objPanelSpodnji As System.Windows.Forms.Panel
    Friend WithEvents _objPanelZgornji As System.Windows.Forms.Panel
    Friend WithEvents _objRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _objTS As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objTSBItalic As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objTSBDatoteka As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objVDatoteko As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _objSirinaStolpca As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objBullets As System.Windows.Forms.ToolStripButton
    Friend WithEvents _objPrimer As System.Windows.Forms.ToolStripButton

End Class
