Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ValueDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.CompoundBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TextsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.Tab1_Values = New System.Windows.Forms.TabPage()
        Me.Tab2_Compound = New System.Windows.Forms.TabPage()
        Me.Panel1_Values = New System.Windows.Forms.Panel()
        Me.Panel2_Dependencies = New System.Windows.Forms.Panel()
        Me.ButtonToolbar = New System.Windows.Forms.ToolStrip()
        Me.tbButtonSelectAll = New System.Windows.Forms.ToolStripButton()
        Me.tbButtonUnselectAll = New System.Windows.Forms.ToolStripButton()
        Me.TbSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbDdBtFilter = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsMenuID = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuDescription = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbtxtFilter = New System.Windows.Forms.ToolStripTextBox()
        Me.tbButtonApplyFilter = New System.Windows.Forms.ToolStripButton()
        Me.tbButtonClearFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbButtonPosition = New System.Windows.Forms.ToolStripButton()
        Me.TbSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbButtonExpand = New System.Windows.Forms.ToolStripButton()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.gridData = New System.Windows.Forms.DataGridView()
        Me.ValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescriptionDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridCompound = New System.Windows.Forms.DataGridView()
        Me.gridcolCharDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridcolValue = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.gridcolCharId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.groupControl = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkShowID = New System.Windows.Forms.CheckBox()
        Me.cboText = New System.Windows.Forms.ComboBox()
        Me.chkAgg = New System.Windows.Forms.CheckBox()
        Me.chkLazy = New System.Windows.Forms.CheckBox()
        Me.chkFormat = New System.Windows.Forms.CheckBox()
        Me.chkColor = New System.Windows.Forms.CheckBox()
        Me.chkInvert = New System.Windows.Forms.CheckBox()
        Me.FlowLayoutPanelHryLevel = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblShowLevel = New System.Windows.Forms.Label()
        Me.numLevel = New System.Windows.Forms.NumericUpDown()
        Me.flpOrientation = New System.Windows.Forms.FlowLayoutPanel()
        Me.optVertical = New System.Windows.Forms.RadioButton()
        Me.optHorizontal = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSubTree = New System.Windows.Forms.Button()
        CType(Me.ValueDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompoundBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridCompound, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.Tab1_Values.SuspendLayout()
        Me.Tab2_Compound.SuspendLayout()
        Me.Panel1_Values.SuspendLayout()
        Me.Panel2_Dependencies.SuspendLayout()
        Me.ButtonToolbar.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.groupControl.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.FlowLayoutPanelHryLevel.SuspendLayout()
        Me.flpOrientation.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.Tab1_Values)
        Me.tabMain.Controls.Add(Me.Tab2_Compound)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Name = "tabMain"
        Me.tabMain.TabIndex = 0
        '
        'Tab1_Values, Tab2_Compound
        '
        Me.Tab1_Values.Controls.Add(Me.Panel1_Values)
        Me.Tab1_Values.Name = "Tab1_Values"
        Me.Tab1_Values.Text = "Values"
        Me.Tab1_Values.UseVisualStyleBackColor = True
        Me.Tab2_Compound.Controls.Add(Me.Panel2_Dependencies)
        Me.Tab2_Compound.Name = "Tab2_Compound"
        Me.Tab2_Compound.Text = "Dependencies"
        Me.Tab2_Compound.UseVisualStyleBackColor = True
        '
        'Panel1_Values: the grid fills, label and toolbar are docked on top
        '
        Me.Panel1_Values.Controls.Add(Me.gridData)
        Me.Panel1_Values.Controls.Add(Me.lblDescription)
        Me.Panel1_Values.Controls.Add(Me.ButtonToolbar)
        Me.Panel1_Values.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1_Values.Name = "Panel1_Values"
        Me.Panel2_Dependencies.Controls.Add(Me.gridCompound)
        Me.Panel2_Dependencies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2_Dependencies.Name = "Panel2_Dependencies"
        '
        'ButtonToolbar
        '
        Me.ButtonToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ButtonToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbButtonSelectAll, Me.tbButtonUnselectAll, Me.TbSeparator1, Me.tbDdBtFilter, Me.tbtxtFilter, Me.tbButtonApplyFilter, Me.tbButtonClearFilter, Me.ToolStripSeparator1, Me.tbButtonPosition, Me.TbSeparator2, Me.tbButtonExpand})
        Me.ButtonToolbar.Name = "ButtonToolbar"
        Me.ButtonToolbar.TabIndex = 0
        Me.tbButtonSelectAll.Name = "tbButtonSelectAll"
        Me.tbButtonSelectAll.Text = "All"
        Me.tbButtonUnselectAll.Name = "tbButtonUnselectAll"
        Me.tbButtonUnselectAll.Text = "None"
        Me.tbDdBtFilter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMenuID, Me.tsMenuDescription})
        Me.tbDdBtFilter.Name = "tbDdBtFilter"
        Me.tbDdBtFilter.Text = "Filter"
        Me.tsMenuID.Checked = True
        Me.tsMenuID.CheckOnClick = True
        Me.tsMenuID.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsMenuID.Name = "tsMenuID"
        Me.tsMenuID.Text = "ID"
        Me.tsMenuDescription.Checked = True
        Me.tsMenuDescription.CheckOnClick = True
        Me.tsMenuDescription.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsMenuDescription.Name = "tsMenuDescription"
        Me.tsMenuDescription.Text = "Description"
        Me.tbtxtFilter.Name = "tbtxtFilter"
        Me.tbtxtFilter.Size = New System.Drawing.Size(90, 25)
        Me.tbButtonApplyFilter.Name = "tbButtonApplyFilter"
        Me.tbButtonApplyFilter.Text = "Apply"
        Me.tbButtonClearFilter.Name = "tbButtonClearFilter"
        Me.tbButtonClearFilter.Text = "Clear"
        Me.tbButtonPosition.Name = "tbButtonPosition"
        Me.tbButtonPosition.Text = "Find"
        Me.tbButtonExpand.Name = "tbButtonExpand"
        Me.tbButtonExpand.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.AutoEllipsis = True
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Padding = New System.Windows.Forms.Padding(3)
        Me.lblDescription.Size = New System.Drawing.Size(400, 22)
        '
        'gridData
        '
        Me.gridData.AllowUserToAddRows = False
        Me.gridData.AllowUserToDeleteRows = False
        Me.gridData.AllowUserToResizeRows = False
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.BackgroundColor = System.Drawing.SystemColors.Window
        Me.gridData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValueDataGridViewTextBoxColumn, Me.DescriptionDataGridViewTextBoxColumn, Me.ValueIdDataGridViewTextBoxColumn})
        Me.gridData.DataSource = Me.ValueDataBindingSource
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridData.Name = "gridData"
        Me.gridData.ReadOnly = True
        Me.gridData.RowHeadersVisible = False
        Me.gridData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridData.TabIndex = 1
        Me.ValueDataGridViewTextBoxColumn.DataPropertyName = "Value"
        Me.ValueDataGridViewTextBoxColumn.HeaderText = "ID"
        Me.ValueDataGridViewTextBoxColumn.Name = "ValueDataGridViewTextBoxColumn"
        Me.DescriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DescriptionDataGridViewTextBoxColumn.DataPropertyName = "Description"
        Me.DescriptionDataGridViewTextBoxColumn.HeaderText = "Description"
        Me.DescriptionDataGridViewTextBoxColumn.Name = "DescriptionDataGridViewTextBoxColumn"
        Me.ValueIdDataGridViewTextBoxColumn.DataPropertyName = "ValueId"
        Me.ValueIdDataGridViewTextBoxColumn.Name = "ValueIdDataGridViewTextBoxColumn"
        Me.ValueIdDataGridViewTextBoxColumn.Visible = False
        '
        'gridCompound
        '
        Me.gridCompound.AllowUserToAddRows = False
        Me.gridCompound.AllowUserToDeleteRows = False
        Me.gridCompound.AllowUserToResizeRows = False
        Me.gridCompound.AutoGenerateColumns = False
        Me.gridCompound.BackgroundColor = System.Drawing.SystemColors.Window
        Me.gridCompound.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridCompound.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.gridcolCharDescription, Me.gridcolValue, Me.gridcolCharId})
        Me.gridCompound.DataSource = Me.CompoundBindingSource
        Me.gridCompound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCompound.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridCompound.MultiSelect = False
        Me.gridCompound.Name = "gridCompound"
        Me.gridCompound.RowHeadersVisible = False
        Me.gridCompound.TabIndex = 0
        Me.gridcolCharDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.gridcolCharDescription.DataPropertyName = "CharDescription"
        Me.gridcolCharDescription.HeaderText = "Characteristic"
        Me.gridcolCharDescription.Name = "gridcolCharDescription"
        Me.gridcolCharDescription.ReadOnly = True
        Me.gridcolValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.gridcolValue.DataPropertyName = "Value"
        Me.gridcolValue.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.gridcolValue.HeaderText = "Value"
        Me.gridcolValue.Name = "gridcolValue"
        Me.gridcolCharId.DataPropertyName = "CharId"
        Me.gridcolCharId.Name = "gridcolCharId"
        Me.gridcolCharId.Visible = False
        '
        'TableLayoutPanel2: options on the left, buttons on the right
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.groupControl, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(440, 160)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'groupControl
        '
        Me.groupControl.Controls.Add(Me.TableLayoutPanel3)
        Me.groupControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.groupControl.Name = "groupControl"
        Me.groupControl.TabStop = False
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.chkShowID, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cboText, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.chkAgg, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.chkLazy, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.chkFormat, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.chkColor, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.chkInvert, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.FlowLayoutPanelHryLevel, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.flpOrientation, 0, 4)
        Me.TableLayoutPanel3.SetColumnSpan(Me.flpOrientation, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        For aRow As Integer = 1 To 5
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Next
        '
        'option controls
        '
        Me.chkShowID.AutoSize = True
        Me.chkShowID.Name = "chkShowID"
        Me.chkShowID.Text = "Show ID"
        Me.cboText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboText.DataSource = Me.TextsBindingSource
        Me.cboText.DisplayMember = "Value"
        Me.cboText.ValueMember = "Key"
        Me.cboText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboText.Name = "cboText"
        Me.chkAgg.AutoSize = True
        Me.chkAgg.Name = "chkAgg"
        Me.chkAgg.Text = "Aggregated"
        Me.chkLazy.AutoSize = True
        Me.chkLazy.Name = "chkLazy"
        Me.chkLazy.Tag = "0"
        Me.chkLazy.Text = "Lazy"
        Me.chkFormat.AutoSize = True
        Me.chkFormat.Checked = True
        Me.chkFormat.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFormat.Name = "chkFormat"
        Me.chkFormat.Text = "Indent"
        Me.chkColor.AutoSize = True
        Me.chkColor.Name = "chkColor"
        Me.chkColor.Text = "Color"
        Me.chkInvert.AutoSize = True
        Me.chkInvert.Name = "chkInvert"
        Me.chkInvert.Text = "Invert"
        Me.FlowLayoutPanelHryLevel.AutoSize = True
        Me.FlowLayoutPanelHryLevel.Controls.Add(Me.lblShowLevel)
        Me.FlowLayoutPanelHryLevel.Controls.Add(Me.numLevel)
        Me.FlowLayoutPanelHryLevel.Name = "FlowLayoutPanelHryLevel"
        Me.lblShowLevel.AutoSize = True
        Me.lblShowLevel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblShowLevel.Name = "lblShowLevel"
        Me.lblShowLevel.Text = "Level"
        Me.numLevel.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.numLevel.Name = "numLevel"
        Me.numLevel.Size = New System.Drawing.Size(45, 20)
        Me.numLevel.Value = New Decimal(New Integer() {8, 0, 0, 0})
        Me.flpOrientation.AutoSize = True
        Me.flpOrientation.Controls.Add(Me.optVertical)
        Me.flpOrientation.Controls.Add(Me.optHorizontal)
        Me.flpOrientation.Name = "flpOrientation"
        Me.optVertical.AutoSize = True
        Me.optVertical.Checked = True
        Me.optVertical.Name = "optVertical"
        Me.optVertical.Text = "Vertical"
        Me.optHorizontal.AutoSize = True
        Me.optHorizontal.Name = "optHorizontal"
        Me.optHorizontal.Text = "Horizontal"
        '
        'TableLayoutPanel1: the buttons
        '
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdSubTree, 0, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        For aRow As Integer = 1 To 3
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Next
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 23)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 23)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdSubTree.Name = "cmdSubTree"
        Me.cmdSubTree.Size = New System.Drawing.Size(80, 23)
        Me.cmdSubTree.Text = "Subtree"
        Me.cmdSubTree.Visible = False
        '
        'frmValue
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 540)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(360, 420)
        Me.Name = "frmValue"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        '
        'handlers of the other parts that have no Handles clause
        '
        AddHandler Me.FormClosing, AddressOf frmValue_FormClosing
        AddHandler Me.tabMain.SelectedIndexChanged, AddressOf tabMain_SelectedIndexChanged
        AddHandler Me.gridData.DoubleClick, AddressOf gridData_DoubleClick
        AddHandler Me.gridCompound.EditingControlShowing, AddressOf gridCompound_EditingControlShowing
        AddHandler Me.gridCompound.CellBeginEdit, AddressOf gridCompound_CellBeginEdit
        AddHandler Me.gridCompound.RowPostPaint, AddressOf gridCompound_RowPostPaint
        AddHandler Me.gridCompound.SelectionChanged, AddressOf gridCompound_SelectionChanged
        AddHandler Me.gridCompound.CellParsing, AddressOf gridCompound_CellParsing
        AddHandler Me.numLevel.ValueChanged, AddressOf numLevel_ValueChanged
        AddHandler Me.tbButtonApplyFilter.Click, AddressOf Toolbar1_ButtonClick
        AddHandler Me.tbtxtFilter.TextChanged, AddressOf tbtxtFilter_TextChanged
        AddHandler Me.tbtxtFilter.KeyUp, AddressOf tbtxtFilter_KeyUp
        AddHandler Me.tbtxtFilter.Enter, AddressOf tbtxtFilter_Enter
        AddHandler Me.tbtxtFilter.Leave, AddressOf tbtxtFilter_Leave
        AddHandler Me.tsMenuID.Click, AddressOf tsMenuID_Click
        AddHandler Me.tsMenuDescription.Click, AddressOf tsMenuID_Click
        CType(Me.ValueDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompoundBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridCompound, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.Tab1_Values.ResumeLayout(False)
        Me.Tab2_Compound.ResumeLayout(False)
        Me.Panel1_Values.ResumeLayout(False)
        Me.Panel1_Values.PerformLayout()
        Me.Panel2_Dependencies.ResumeLayout(False)
        Me.ButtonToolbar.ResumeLayout(False)
        Me.ButtonToolbar.PerformLayout()
        Me.FlowLayoutPanelHryLevel.ResumeLayout(False)
        Me.FlowLayoutPanelHryLevel.PerformLayout()
        Me.flpOrientation.ResumeLayout(False)
        Me.flpOrientation.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.groupControl.ResumeLayout(False)
        Me.groupControl.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
