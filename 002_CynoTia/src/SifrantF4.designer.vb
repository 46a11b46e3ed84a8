Partial Class SifrantF4
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SifrantF4))
        Me._objPanelSpodnji = New System.Windows.Forms.Panel()
        Me._GumbTiskaj = New System.Windows.Forms.Button()
        Me._GumbPrekini = New System.Windows.Forms.Button()
        Me._GumbBrisi = New System.Windows.Forms.Button()
        Me._GumbShrani = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me._cToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._objPanelZgornji = New System.Windows.Forms.Panel()
        Me._objTS2 = New System.Windows.Forms.ToolStrip()
        Me._objTSCBImeFonta_2 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSCBVelikostFonta_2 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBBold_2 = New System.Windows.Forms.ToolStripButton()
        Me._objTSBItalic_2 = New System.Windows.Forms.ToolStripButton()
        Me._objTSBUnderline_2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBOzadje_2 = New System.Windows.Forms.ToolStripButton()
        Me._objTSBBPisave_2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBDatoteka_2 = New System.Windows.Forms.ToolStripButton()
        Me._objVDatoteko_2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me._objSirinaStolpca_2 = New System.Windows.Forms.ToolStripButton()
        Me._objBullets_2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me._objZoom_2 = New System.Windows.Forms.ToolStripButton()
        Me._objTS = New System.Windows.Forms.ToolStrip()
        Me._objTSCBImeFonta = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSCBVelikostFonta = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBBold = New System.Windows.Forms.ToolStripButton()
        Me._objTSBItalic = New System.Windows.Forms.ToolStripButton()
        Me._objTSBUnderline = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBOzadje = New System.Windows.Forms.ToolStripButton()
        Me._objTSBBPisave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me._objTSBDatoteka = New System.Windows.Forms.ToolStripButton()
        Me._objVDatoteko = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me._objSirinaStolpca = New System.Windows.Forms.ToolStripButton()
        Me._objBullets = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me._objZoom = New System.Windows.Forms.ToolStripButton()
        Me._objShraniDodatniNaziv = New System.Windows.Forms.ToolStripButton()
        Me._objBrisiDodatniNaziv = New System.Windows.Forms.ToolStripButton()
        Me._objPanelSpodnji.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me._objPanelZgornji.SuspendLayout()
        Me._objTS2.SuspendLayout()
        Me._objTS.SuspendLayout()
        Me.SuspendLayout()
        '
        '_objPanelSpodnji
        '
        Me._objPanelSpodnji.BackColor = System.Drawing.SystemColors.Control
        Me._objPanelSpodnji.Controls.Add(Me._GumbTiskaj)
        Me._objPanelSpodnji.Controls.Add(Me._GumbPrekini)
        Me._objPanelSpodnji.Controls.Add(Me._GumbBrisi)
        Me._objPanelSpodnji.Controls.Add(Me._GumbShrani)
        Me._objPanelSpodnji.Controls.Add(Me.StatusStrip1)
        Me._objPanelSpodnji.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._objPanelSpodnji.Location = New System.Drawing.Point(0, 134)
        Me._objPanelSpodnji.Name = "_objPanelSpodnji"
        Me._objPanelSpodnji.Size = New System.Drawing.Size(969, 60)
        Me._objPanelSpodnji.TabIndex = 108
        '
        '_GumbTiskaj
        '
        Me._GumbTiskaj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._GumbTiskaj.AutoEllipsis = True
        Me._GumbTiskaj.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._GumbTiskaj.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._GumbTiskaj.Image = My.Resources.Resources.PrintHS
        Me._GumbTiskaj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._GumbTiskaj.Location = New System.Drawing.Point(301, 6)
        Me._GumbTiskaj.Name = "_GumbTiskaj"
        Me._GumbTiskaj.Size = New System.Drawing.Size(107, 30)
        Me._GumbTiskaj.TabIndex = 112
        Me._GumbTiskaj.Text = "&Tiskanje"
        Me._GumbTiskaj.UseVisualStyleBackColor = True
        '
        '_GumbPrekini
        '
        Me._GumbPrekini.AllowDrop = True
        Me._GumbPrekini.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._GumbPrekini.CausesValidation = False
        Me._GumbPrekini.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._GumbPrekini.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._GumbPrekini.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._GumbPrekini.Location = New System.Drawing.Point(416, 6)
        Me._GumbPrekini.Name = "_GumbPrekini"
        Me._GumbPrekini.Size = New System.Drawing.Size(107, 30)
        Me._GumbPrekini.TabIndex = 113
        Me._GumbPrekini.Text = "Pre&kini"
        Me._GumbPrekini.UseVisualStyleBackColor = True
        '
        '_GumbBrisi
        '
        Me._GumbBrisi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._GumbBrisi.AutoEllipsis = True
        Me._GumbBrisi.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._GumbBrisi.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._GumbBrisi.Image = My.Resources.Resources.DeleteHS
        Me._GumbBrisi.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._GumbBrisi.Location = New System.Drawing.Point(186, 7)
        Me._GumbBrisi.Name = "_GumbBrisi"
        Me._GumbBrisi.Size = New System.Drawing.Size(107, 30)
        Me._GumbBrisi.TabIndex = 111
        Me._GumbBrisi.Text = "&Briši"
        Me._GumbBrisi.UseVisualStyleBackColor = True
        '
        '_GumbShrani
        '
        Me._GumbShrani.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._GumbShrani.AutoEllipsis = True
        Me._GumbShrani.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me._GumbShrani.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._GumbShrani.Image = My.Resources.Resources.saveHS
        Me._GumbShrani.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._GumbShrani.Location = New System.Drawing.Point(71, 7)
        Me._GumbShrani.Name = "_GumbShrani"
        Me._GumbShrani.Size = New System.Drawing.Size(107, 30)
        Me._GumbShrani.TabIndex = 110
        Me._GumbShrani.Text = "&Shrani"
        Me._GumbShrani.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.SystemColors.Info
        Me.StatusStrip1.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._cToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 37)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(969, 23)
        Me.StatusStrip1.TabIndex = 106
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        '_cToolStripStatusLabel1
        '
        Me._cToolStripStatusLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._cToolStripStatusLabel1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._cToolStripStatusLabel1.Name = "_cToolStripStatusLabel1"
        Me._cToolStripStatusLabel1.Size = New System.Drawing.Size(58, 18)
        Me._cToolStripStatusLabel1.Text = "Pomoč"
        '
        '_objPanelZgornji
        '
        Me._objPanelZgornji.BackColor = System.Drawing.SystemColors.Control
        Me._objPanelZgornji.Controls.Add(Me._objTS2)
        Me._objPanelZgornji.Controls.Add(Me._objTS)
        Me._objPanelZgornji.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objPanelZgornji.Location = New System.Drawing.Point(0, 0)
        Me._objPanelZgornji.Name = "_objPanelZgornji"
        Me._objPanelZgornji.Size = New System.Drawing.Size(969, 134)
        Me._objPanelZgornji.TabIndex = 109
        '
        '_objTS2
        '
        Me._objTS2.Dock = System.Windows.Forms.DockStyle.None
        Me._objTS2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._objTSCBImeFonta_2, Me.ToolStripSeparator4, Me._objTSCBVelikostFonta_2, Me.ToolStripSeparator5, Me._objTSBBold_2, Me._objTSBItalic_2, Me._objTSBUnderline_2, Me.ToolStripSeparator6, Me._objTSBOzadje_2, Me._objTSBBPisave_2, Me.ToolStripSeparator8, Me._objTSBDatoteka_2, Me._objVDatoteko_2, Me.ToolStripSeparator9, Me._objSirinaStolpca_2, Me._objBullets_2, Me.ToolStripSeparator12, Me._objZoom_2})
        Me._objTS2.Location = New System.Drawing.Point(24, 63)
        Me._objTS2.Name = "_objTS2"
        Me._objTS2.Size = New System.Drawing.Size(626, 25)
        Me._objTS2.TabIndex = 14
        Me._objTS2.Text = "ToolStrip1"
        Me._objTS2.Visible = False
        '
        '_objTSCBImeFonta_2
        '
        Me._objTSCBImeFonta_2.AutoSize = False
        Me._objTSCBImeFonta_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSCBImeFonta_2.Name = "_objTSCBImeFonta_2"
        Me._objTSCBImeFonta_2.Size = New System.Drawing.Size(195, 24)
        Me._objTSCBImeFonta_2.Sorted = True
        Me._objTSCBImeFonta_2.Text = "Arial"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(30, 25)
        '
        '_objTSCBVelikostFonta_2
        '
        Me._objTSCBVelikostFonta_2.AutoSize = False
        Me._objTSCBVelikostFonta_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSCBVelikostFonta_2.Items.AddRange(New Object() {"8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"})
        Me._objTSCBVelikostFonta_2.Name = "_objTSCBVelikostFonta_2"
        Me._objTSCBVelikostFonta_2.Size = New System.Drawing.Size(40, 24)
        Me._objTSCBVelikostFonta_2.Text = "9"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(30, 25)
        '
        '_objTSBBold_2
        '
        Me._objTSBBold_2.CheckOnClick = True
        Me._objTSBBold_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBBold_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBBold_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBBold_2.Name = "_objTSBBold_2"
        Me._objTSBBold_2.Size = New System.Drawing.Size(23, 22)
        Me._objTSBBold_2.Text = "B"
        '
        '_objTSBItalic_2
        '
        Me._objTSBItalic_2.CheckOnClick = True
        Me._objTSBItalic_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBItalic_2.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBItalic_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBItalic_2.Name = "_objTSBItalic_2"
        Me._objTSBItalic_2.Size = New System.Drawing.Size(23, 22)
        Me._objTSBItalic_2.Text = "I"
        '
        '_objTSBUnderline_2
        '
        Me._objTSBUnderline_2.BackColor = System.Drawing.SystemColors.ControlDark
        Me._objTSBUnderline_2.CheckOnClick = True
        Me._objTSBUnderline_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBUnderline_2.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBUnderline_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBUnderline_2.Name = "_objTSBUnderline_2"
        Me._objTSBUnderline_2.Size = New System.Drawing.Size(23, 22)
        Me._objTSBUnderline_2.Text = "U"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(30, 25)
        '
        '_objTSBOzadje_2
        '
        Me._objTSBOzadje_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBOzadje_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBOzadje_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBOzadje_2.Name = "_objTSBOzadje_2"
        Me._objTSBOzadje_2.Size = New System.Drawing.Size(57, 22)
        Me._objTSBOzadje_2.Text = "Ozadje"
        '
        '_objTSBBPisave_2
        '
        Me._objTSBBPisave_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBBPisave_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBBPisave_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBBPisave_2.Name = "_objTSBBPisave_2"
        Me._objTSBBPisave_2.Size = New System.Drawing.Size(28, 22)
        Me._objTSBBPisave_2.Text = "A_"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        '_objTSBDatoteka_2
        '
        Me._objTSBDatoteka_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objTSBDatoteka_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me._objTSBDatoteka_2.Image = My.Resources.Resources.Odpri
        Me._objTSBDatoteka_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBDatoteka_2.Name = "_objTSBDatoteka_2"
        Me._objTSBDatoteka_2.Size = New System.Drawing.Size(23, 22)
        Me._objTSBDatoteka_2.Text = "Iz_datoteke"
        Me._objTSBDatoteka_2.ToolTipText = "Naloži tekst iz datoteke"
        '
        '_objVDatoteko_2
        '
        Me._objVDatoteko_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objVDatoteko_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me._objVDatoteko_2.Image = My.Resources.Resources.Shrani
        Me._objVDatoteko_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objVDatoteko_2.Name = "_objVDatoteko_2"
        Me._objVDatoteko_2.Size = New System.Drawing.Size(23, 22)
        Me._objVDatoteko_2.Text = "V_Datoteko"
        Me._objVDatoteko_2.ToolTipText = "Shrani besedilo v datoteko"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        '_objSirinaStolpca_2
        '
        Me._objSirinaStolpca_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objSirinaStolpca_2.Image = CType(resources.GetObject("_objSirinaStolpca_2.Image"), System.Drawing.Image)
        Me._objSirinaStolpca_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objSirinaStolpca_2.Name = "_objSirinaStolpca_2"
        Me._objSirinaStolpca_2.Size = New System.Drawing.Size(23, 22)
        Me._objSirinaStolpca_2.Text = "ToolStripButton3"
        Me._objSirinaStolpca_2.ToolTipText = "Spremeni širino stolpcev v tabeli"
        '
        '_objBullets_2
        '
        Me._objBullets_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objBullets_2.Image = My.Resources.Resources.Bullets
        Me._objBullets_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objBullets_2.Name = "_objBullets_2"
        Me._objBullets_2.Size = New System.Drawing.Size(23, 22)
        Me._objBullets_2.Text = "ToolStripButton4"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        '_objZoom_2
        '
        Me._objZoom_2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objZoom_2.Image = My.Resources.Resources.Zoom
        Me._objZoom_2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objZoom_2.Name = "_objZoom_2"
        Me._objZoom_2.Size = New System.Drawing.Size(23, 22)
        Me._objZoom_2.Text = "Odpri tekst v večjem oknu"
        '
        '_objTS
        '
        Me._objTS.Dock = System.Windows.Forms.DockStyle.None
        Me._objTS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._objTSCBImeFonta, Me.ToolStripSeparator3, Me._objTSCBVelikostFonta, Me.ToolStripSeparator2, Me._objTSBBold, Me._objTSBItalic, Me._objTSBUnderline, Me.ToolStripSeparator1, Me._objTSBOzadje, Me._objTSBBPisave, Me.ToolStripSeparator7, Me._objTSBDatoteka, Me._objVDatoteko, Me.ToolStripSeparator10, Me._objSirinaStolpca, Me._objBullets, Me.ToolStripSeparator11, Me._objZoom, Me._objShraniDodatniNaziv, Me._objBrisiDodatniNaziv})
        Me._objTS.Location = New System.Drawing.Point(16, 55)
        Me._objTS.Name = "_objTS"
        Me._objTS.Size = New System.Drawing.Size(856, 36)
        Me._objTS.TabIndex = 13
        Me._objTS.Text = "ToolStrip1"
        Me._objTS.Visible = False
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
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(30, 25)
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
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(30, 25)
        '
        '_objTSBBold
        '
        Me._objTSBBold.CheckOnClick = True
        Me._objTSBBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBBold.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBBold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBBold.Name = "_objTSBBold"
        Me._objTSBBold.Size = New System.Drawing.Size(23, 22)
        Me._objTSBBold.Text = "B"
        '
        '_objTSBItalic
        '
        Me._objTSBItalic.CheckOnClick = True
        Me._objTSBItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBItalic.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBItalic.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBItalic.Name = "_objTSBItalic"
        Me._objTSBItalic.Size = New System.Drawing.Size(23, 22)
        Me._objTSBItalic.Text = "I"
        '
        '_objTSBUnderline
        '
        Me._objTSBUnderline.CheckOnClick = True
        Me._objTSBUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBUnderline.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBUnderline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBUnderline.Name = "_objTSBUnderline"
        Me._objTSBUnderline.Size = New System.Drawing.Size(23, 22)
        Me._objTSBUnderline.Text = "U"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        '_objTSBOzadje
        '
        Me._objTSBOzadje.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBOzadje.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBOzadje.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBOzadje.Name = "_objTSBOzadje"
        Me._objTSBOzadje.Size = New System.Drawing.Size(57, 22)
        Me._objTSBOzadje.Text = "Ozadje"
        '
        '_objTSBBPisave
        '
        Me._objTSBBPisave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objTSBBPisave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me._objTSBBPisave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBBPisave.Name = "_objTSBBPisave"
        Me._objTSBBPisave.Size = New System.Drawing.Size(28, 22)
        Me._objTSBBPisave.Text = "A_"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        '_objTSBDatoteka
        '
        Me._objTSBDatoteka.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objTSBDatoteka.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me._objTSBDatoteka.Image = My.Resources.Resources.Odpri
        Me._objTSBDatoteka.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objTSBDatoteka.Name = "_objTSBDatoteka"
        Me._objTSBDatoteka.Size = New System.Drawing.Size(23, 22)
        Me._objTSBDatoteka.Text = "Naloži tekst iz datoteke"
        '
        '_objVDatoteko
        '
        Me._objVDatoteko.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objVDatoteko.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me._objVDatoteko.Image = My.Resources.Resources.Shrani
        Me._objVDatoteko.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objVDatoteko.Name = "_objVDatoteko"
        Me._objVDatoteko.Size = New System.Drawing.Size(23, 22)
        Me._objVDatoteko.Text = "V_Datoteko"
        Me._objVDatoteko.ToolTipText = "Shrani besedilo v datoteko"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        '_objSirinaStolpca
        '
        Me._objSirinaStolpca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objSirinaStolpca.Image = CType(resources.GetObject("_objSirinaStolpca.Image"), System.Drawing.Image)
        Me._objSirinaStolpca.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objSirinaStolpca.Name = "_objSirinaStolpca"
        Me._objSirinaStolpca.Size = New System.Drawing.Size(23, 22)
        Me._objSirinaStolpca.Text = "ToolStripButton3"
        Me._objSirinaStolpca.ToolTipText = "Spremeni širino stolpcev v tabeli"
        '
        '_objBullets
        '
        Me._objBullets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objBullets.Image = My.Resources.Resources.Bullets
        Me._objBullets.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objBullets.Name = "_objBullets"
        Me._objBullets.Size = New System.Drawing.Size(23, 22)
        Me._objBullets.Text = "ToolStripButton4"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        '_objZoom
        '
        Me._objZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._objZoom.Image = My.Resources.Resources.Zoom
        Me._objZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objZoom.Name = "_objZoom"
        Me._objZoom.Size = New System.Drawing.Size(23, 22)
        Me._objZoom.Text = "Odpri tekst v večjem oknu"
        '
        '_objShraniDodatniNaziv
        '
        Me._objShraniDodatniNaziv.Image = My.Resources.Resources.Shrani
        Me._objShraniDodatniNaziv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objShraniDodatniNaziv.Name = "_objShraniDodatniNaziv"
        Me._objShraniDodatniNaziv.Size = New System.Drawing.Size(102, 33)
        Me._objShraniDodatniNaziv.Text = "Shrani dodatni opis"
        Me._objShraniDodatniNaziv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        '_objBrisiDodatniNaziv
        '
        Me._objBrisiDodatniNaziv.Image = My.Resources.Resources.DeleteHS
        Me._objBrisiDodatniNaziv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._objBrisiDodatniNaziv.Name = "_objBrisiDodatniNaziv"
        Me._objBrisiDodatniNaziv.Size = New System.Drawing.Size(97, 33)
        Me._objBrisiDodatniNaziv.Text = "Brisi dodatni naziv"
        Me._objBrisiDodatniNaziv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SifrantF4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(969, 194)
        Me.Controls.Add(Me._objPanelZgornji)
        Me.Controls.Add(Me._objPanelSpodnji)
        Me.KeyPreview = True
        Me.Name = "SifrantF4"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SifrantF4"
        Me._objPanelSpodnji.ResumeLayout(False)
        Me._objPanelSpodnji.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me._objPanelZgornji.ResumeLayout(False)
        Me._objPanelZgornji.PerformLayout()
        Me._objTS2.ResumeLayout(False)
        Me._objTS2.PerformLayout()
        Me._objTS.ResumeLayout(False)
        Me._objTS.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
