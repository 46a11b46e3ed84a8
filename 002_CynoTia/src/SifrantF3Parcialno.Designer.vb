<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SifrantF3Parcialno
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
        Me.components = New System.ComponentModel.Container()
        Me._objBindingNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me._objMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBox1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripTextBox2 = New System.Windows.Forms.ToolStripTextBox()
        Me._objButtonExcel = New System.Windows.Forms.ToolStripButton()
        Me._objSplitContainer = New System.Windows.Forms.SplitContainer()
        Me._objDataGridView = New HiDataGridView()
        Me._objListView = New System.Windows.Forms.ListView()
        CType(Me._objBindingNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._objBindingNavigator.SuspendLayout()
        Me._objSplitContainer.Panel1.SuspendLayout()
        Me._objSplitContainer.Panel2.SuspendLayout()
        Me._objSplitContainer.SuspendLayout()
        CType(Me._objDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_objBindingNavigator
        '
        Me._objBindingNavigator.AddNewItem = Nothing
        Me._objBindingNavigator.CountItem = Me.BindingNavigatorCountItem
        Me._objBindingNavigator.DeleteItem = Nothing
        Me._objBindingNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me._objMenu, Me.ToolStripLabel1, Me.ToolStripTextBox1, Me.ToolStripLabel2, Me.ToolStripLabel3, Me.ToolStripComboBox1, Me.ToolStripTextBox2, Me._objButtonExcel})
        Me._objBindingNavigator.Location = New System.Drawing.Point(0, 0)
        Me._objBindingNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me._objBindingNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me._objBindingNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me._objBindingNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me._objBindingNavigator.Name = "_objBindingNavigator"
        Me._objBindingNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me._objBindingNavigator.Size = New System.Drawing.Size(984, 25)
        Me._objBindingNavigator.TabIndex = 0
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveFirstItem.Text = "|<"
        Me.BindingNavigatorMoveFirstItem.ToolTipText = "Na začetek"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMovePreviousItem.Text = "<"
        Me.BindingNavigatorMovePreviousItem.ToolTipText = "Nazaj"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 25)
        Me.BindingNavigatorPositionItem.Text = "0"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem.Text = " od 0"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveNextItem.Text = ">"
        Me.BindingNavigatorMoveNextItem.ToolTipText = "Naprej"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveLastItem.Text = ">|"
        Me.BindingNavigatorMoveLastItem.ToolTipText = "Na konec"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        '_objMenu
        '
        Me._objMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objMenu.Name = "_objMenu"
        Me._objMenu.Size = New System.Drawing.Size(60, 22)
        Me._objMenu.Text = "Pogledi"
        Me._objMenu.Visible = False
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(35, 22)
        Me.ToolStripLabel1.Text = "Išči:"
        '
        'ToolStripTextBox1
        '
        Me.ToolStripTextBox1.Name = "ToolStripTextBox1"
        Me.ToolStripTextBox1.Size = New System.Drawing.Size(200, 25)
        Me.ToolStripTextBox1.TextBox.MinimumSize = New System.Drawing.Size(200, 0) ' Mono sizes a tool strip text box to its text
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.ForeColor = System.Drawing.Color.Blue
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(0, 22)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(40, 22)
        Me.ToolStripLabel3.Text = "Filter:"
        '
        'ToolStripComboBox1
        '
        Me.ToolStripComboBox1.Name = "ToolStripComboBox1"
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(150, 25)
        '
        'ToolStripTextBox2
        '
        Me.ToolStripTextBox2.Name = "ToolStripTextBox2"
        Me.ToolStripTextBox2.Size = New System.Drawing.Size(150, 25)
        Me.ToolStripTextBox2.TextBox.MinimumSize = New System.Drawing.Size(150, 0) ' Mono sizes a tool strip text box to its text
        '
        '_objButtonExcel
        '
        Me._objButtonExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._objButtonExcel.Name = "_objButtonExcel"
        Me._objButtonExcel.Size = New System.Drawing.Size(40, 22)
        Me._objButtonExcel.Text = "Excel"
        Me._objButtonExcel.ToolTipText = "Izvoz v Excel"
        '
        '_objSplitContainer
        '
        Me._objSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objSplitContainer.Location = New System.Drawing.Point(0, 25)
        Me._objSplitContainer.Name = "_objSplitContainer"
        Me._objSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        '_objSplitContainer.Panel1
        '
        Me._objSplitContainer.Panel1.Controls.Add(Me._objDataGridView)
        '
        '_objSplitContainer.Panel2
        '
        Me._objSplitContainer.Panel2.Controls.Add(Me._objListView)
        Me._objSplitContainer.Panel2MinSize = 0
        Me._objSplitContainer.Size = New System.Drawing.Size(984, 536)
        Me._objSplitContainer.SplitterDistance = 420
        Me._objSplitContainer.TabIndex = 1
        '
        '_objDataGridView
        '
        Me._objDataGridView.AllowUserToAddRows = False
        Me._objDataGridView.AllowUserToDeleteRows = False
        Me._objDataGridView.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._objDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._objDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me._objDataGridView.Location = New System.Drawing.Point(0, 0)
        Me._objDataGridView.Name = "_objDataGridView"
        Me._objDataGridView.ReadOnly = True
        Me._objDataGridView.RowHeadersWidth = 15
        Me._objDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._objDataGridView.Size = New System.Drawing.Size(984, 420)
        Me._objDataGridView.TabIndex = 0
        Me._objDataGridView.Visible = False
        '
        '_objListView
        '
        Me._objListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me._objListView.FullRowSelect = True
        Me._objListView.Location = New System.Drawing.Point(0, 0)
        Me._objListView.Name = "_objListView"
        Me._objListView.Size = New System.Drawing.Size(984, 112)
        Me._objListView.TabIndex = 0
        Me._objListView.UseCompatibleStateImageBehavior = False
        Me._objListView.View = System.Windows.Forms.View.Details
        '
        'SifrantF3Parcialno
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me._objSplitContainer)
        Me.Controls.Add(Me._objBindingNavigator)
        Me.KeyPreview = True
        Me.Name = "SifrantF3Parcialno"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Šifrant"
        CType(Me._objBindingNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me._objBindingNavigator.ResumeLayout(False)
        Me._objBindingNavigator.PerformLayout()
        Me._objSplitContainer.Panel1.ResumeLayout(False)
        Me._objSplitContainer.Panel2.ResumeLayout(False)
        Me._objSplitContainer.ResumeLayout(False)
        CType(Me._objDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel

End Class
