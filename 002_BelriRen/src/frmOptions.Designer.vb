Partial Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Vom Windows Form Designer generierter Code"
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._frmTab_4 = New System.Windows.Forms.Panel()
        Me.tlpGlobalParameters = New System.Windows.Forms.TableLayoutPanel()
        Me.lblAspect = New System.Windows.Forms.Label()
        Me.gridGlobalParameters = New System.Windows.Forms.DataGridView()
        Me.ColumnCharDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueId = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnValueDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GlobalParameterDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me._frmTab_3 = New System.Windows.Forms.Panel()
        Me.tlpFont = New System.Windows.Forms.TableLayoutPanel()
        Me.lblFixedFont = New System.Windows.Forms.GroupBox()
        Me.tlpMonospacedFont = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdFixedFont = New System.Windows.Forms.Button()
        Me.lblFixedMuster = New System.Windows.Forms.TextBox()
        Me.inpFixedName = New System.Windows.Forms.TextBox()
        Me.inpFixedStyle = New System.Windows.Forms.TextBox()
        Me.inpFixedSize = New System.Windows.Forms.TextBox()
        Me.inpFixedCharset = New System.Windows.Forms.TextBox()
        Me.lblVariableFont = New System.Windows.Forms.GroupBox()
        Me.tlpProportionalFont = New System.Windows.Forms.TableLayoutPanel()
        Me.lblVariableMuster = New System.Windows.Forms.Label()
        Me.cmdVariableFont = New System.Windows.Forms.Button()
        Me.inpVariableName = New System.Windows.Forms.TextBox()
        Me.inpVariableSize = New System.Windows.Forms.TextBox()
        Me.inpVariableStyle = New System.Windows.Forms.TextBox()
        Me.inpVariableCharset = New System.Windows.Forms.TextBox()
        Me.tlpWindowSize = New System.Windows.Forms.TableLayoutPanel()
        Me.lblZoom = New System.Windows.Forms.Label()
        Me.lblProzent = New System.Windows.Forms.Label()
        Me.inpZoom = New System.Windows.Forms.NumericUpDown()
        Me.tlpFontButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdDefaultFont = New System.Windows.Forms.Button()
        Me._frmTab_2 = New System.Windows.Forms.Panel()
        Me.tlpSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.fraKey = New System.Windows.Forms.GroupBox()
        Me.tlpShortcutKeyF4 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblF4 = New System.Windows.Forms.Label()
        Me.inpF4 = New System.Windows.Forms.TextBox()
        Me.lblCtrl = New System.Windows.Forms.Label()
        Me.grpWriteData = New System.Windows.Forms.GroupBox()
        Me.tlpWriteData = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpWriteDataCheckBoxes = New System.Windows.Forms.TableLayoutPanel()
        Me.chkEmptyDataArea = New System.Windows.Forms.CheckBox()
        Me.chkRequestImport = New System.Windows.Forms.CheckBox()
        Me.cboMsgTypeRI = New System.Windows.Forms.ComboBox()
        Me.cboMsgTypeCEDA = New System.Windows.Forms.ComboBox()
        Me.lblMsgModeSet = New System.Windows.Forms.Label()
        Me.lblMsgShowSet = New System.Windows.Forms.Label()
        Me.cboMsgShowSet = New System.Windows.Forms.ComboBox()
        Me.cboMsgModeSet = New System.Windows.Forms.ComboBox()
        Me.grpImportData = New System.Windows.Forms.GroupBox()
        Me.tpReadData = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMsgModeGet = New System.Windows.Forms.Label()
        Me.cboMsgModeGet = New System.Windows.Forms.ComboBox()
        Me.chkDisableAutomaticRefresh = New System.Windows.Forms.CheckBox()
        Me._frmTab_1 = New System.Windows.Forms.Panel()
        Me.tlpFormatMatrixCells = New System.Windows.Forms.TableLayoutPanel()
        Me.lblStyle0 = New System.Windows.Forms.Label()
        Me.lblStyle1 = New System.Windows.Forms.Label()
        Me.lblStyle2 = New System.Windows.Forms.Label()
        Me.lblStyle3 = New System.Windows.Forms.Label()
        Me.lblStyle4 = New System.Windows.Forms.Label()
        Me.cmdStyle0 = New System.Windows.Forms.Button()
        Me.cmdStyle1 = New System.Windows.Forms.Button()
        Me.cmdStyle2 = New System.Windows.Forms.Button()
        Me.cmdStyle3 = New System.Windows.Forms.Button()
        Me.cmdStyle4 = New System.Windows.Forms.Button()
        Me.cmdStyle5 = New System.Windows.Forms.Button()
        Me.lblStyle5 = New System.Windows.Forms.Label()
        Me._frmTab_0 = New System.Windows.Forms.Panel()
        Me.tlpFormatHry = New System.Windows.Forms.TableLayoutPanel()
        Me.gridColor = New System.Windows.Forms.DataGridView()
        Me.LevelDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CColorPickerColumn1 = New BelriRen.CColorPickerColumn()
        Me.HierarchyColorDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblIndent = New System.Windows.Forms.Label()
        Me.inpIndent = New System.Windows.Forms.NumericUpDown()
        Me.cmdDefault = New System.Windows.Forms.Button()
        Me.TabOptions = New System.Windows.Forms.TabControl()
        Me.tabHryFormat = New System.Windows.Forms.TabPage()
        Me.tabFormat = New System.Windows.Forms.TabPage()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.tabFont = New System.Windows.Forms.TabPage()
        Me.tabGlobalParameters = New System.Windows.Forms.TabPage()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LevelDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColorDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Color = New BelriRen.CColorPickerColumn()
        Me._frmTab_4.SuspendLayout()
        Me.tlpGlobalParameters.SuspendLayout()
        CType(Me.gridGlobalParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GlobalParameterDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._frmTab_3.SuspendLayout()
        Me.tlpFont.SuspendLayout()
        Me.lblFixedFont.SuspendLayout()
        Me.tlpMonospacedFont.SuspendLayout()
        Me.lblVariableFont.SuspendLayout()
        Me.tlpProportionalFont.SuspendLayout()
        Me.tlpWindowSize.SuspendLayout()
        CType(Me.inpZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpFontButtons.SuspendLayout()
        Me._frmTab_2.SuspendLayout()
        Me.tlpSettings.SuspendLayout()
        Me.fraKey.SuspendLayout()
        Me.tlpShortcutKeyF4.SuspendLayout()
        Me.grpWriteData.SuspendLayout()
        Me.tlpWriteData.SuspendLayout()
        Me.tlpWriteDataCheckBoxes.SuspendLayout()
        Me.grpImportData.SuspendLayout()
        Me.tpReadData.SuspendLayout()
        Me._frmTab_1.SuspendLayout()
        Me.tlpFormatMatrixCells.SuspendLayout()
        Me._frmTab_0.SuspendLayout()
        Me.tlpFormatHry.SuspendLayout()
        CType(Me.gridColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HierarchyColorDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.inpIndent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabOptions.SuspendLayout()
        Me.tabHryFormat.SuspendLayout()
        Me.tabFormat.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.tabFont.SuspendLayout()
        Me.tabGlobalParameters.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        '_frmTab_4
        '
        Me._frmTab_4.Controls.Add(Me.tlpGlobalParameters)
        Me._frmTab_4.Dock = System.Windows.Forms.DockStyle.Fill
        Me._frmTab_4.Location = New System.Drawing.Point(3, 3)
        Me._frmTab_4.Name = "_frmTab_4"
        Me._frmTab_4.Size = New System.Drawing.Size(490, 311)
        Me._frmTab_4.TabIndex = 58
        '
        'tlpGlobalParameters
        '
        Me.tlpGlobalParameters.ColumnCount = 1
        Me.tlpGlobalParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpGlobalParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpGlobalParameters.Controls.Add(Me.lblAspect, 0, 0)
        Me.tlpGlobalParameters.Controls.Add(Me.gridGlobalParameters, 0, 1)
        Me.tlpGlobalParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpGlobalParameters.Location = New System.Drawing.Point(0, 0)
        Me.tlpGlobalParameters.Name = "tlpGlobalParameters"
        Me.tlpGlobalParameters.RowCount = 2
        Me.tlpGlobalParameters.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGlobalParameters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpGlobalParameters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpGlobalParameters.Size = New System.Drawing.Size(490, 311)
        Me.tlpGlobalParameters.TabIndex = 0
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.Location = New System.Drawing.Point(3, 0)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Size = New System.Drawing.Size(80, 13)
        Me.lblAspect.TabIndex = 0
        Me.lblAspect.Text = "Aspect name D"
        '
        'gridGlobalParameters
        '
        Me.gridGlobalParameters.AllowUserToAddRows = False
        Me.gridGlobalParameters.AllowUserToDeleteRows = False
        Me.gridGlobalParameters.AllowUserToResizeRows = False
        Me.gridGlobalParameters.AutoGenerateColumns = False
        Me.gridGlobalParameters.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridGlobalParameters.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.gridGlobalParameters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridGlobalParameters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnCharDesc, Me.ColumnValueId, Me.ColumnValueDesc})
        Me.gridGlobalParameters.DataSource = Me.GlobalParameterDataBindingSource
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridGlobalParameters.DefaultCellStyle = DataGridViewCellStyle7
        Me.gridGlobalParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridGlobalParameters.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridGlobalParameters.Location = New System.Drawing.Point(3, 16)
        Me.gridGlobalParameters.MultiSelect = False
        Me.gridGlobalParameters.Name = "gridGlobalParameters"
        Me.gridGlobalParameters.RowHeadersVisible = False
        Me.gridGlobalParameters.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridGlobalParameters.Size = New System.Drawing.Size(484, 292)
        Me.gridGlobalParameters.TabIndex = 1
        '
        'ColumnCharDesc
        '
        Me.ColumnCharDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnCharDesc.DataPropertyName = "CharDesc"
        Me.ColumnCharDesc.Frozen = True
        Me.ColumnCharDesc.HeaderText = "Characteristic D"
        Me.ColumnCharDesc.Name = "ColumnCharDesc"
        Me.ColumnCharDesc.ReadOnly = True
        Me.ColumnCharDesc.Width = 98
        '
        'ColumnValueId
        '
        Me.ColumnValueId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnValueId.DropDownWidth = 250
        Me.ColumnValueId.HeaderText = "ValueId D"
        Me.ColumnValueId.Name = "ColumnValueId"
        Me.ColumnValueId.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnValueId.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColumnValueId.Width = 73
        '
        'ColumnValueDesc
        '
        Me.ColumnValueDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnValueDesc.DataPropertyName = "ValueDesc"
        Me.ColumnValueDesc.HeaderText = "ValueDesc D"
        Me.ColumnValueDesc.Name = "ColumnValueDesc"
        Me.ColumnValueDesc.ReadOnly = True
        Me.ColumnValueDesc.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'GlobalParameterDataBindingSource
        '
        Me.GlobalParameterDataBindingSource.AllowNew = False
        '
        '_frmTab_3
        '
        Me._frmTab_3.AutoSize = True
        Me._frmTab_3.Controls.Add(Me.tlpFont)
        Me._frmTab_3.Dock = System.Windows.Forms.DockStyle.Fill
        Me._frmTab_3.Location = New System.Drawing.Point(3, 3)
        Me._frmTab_3.Name = "_frmTab_3"
        Me._frmTab_3.Size = New System.Drawing.Size(490, 311)
        Me._frmTab_3.TabIndex = 38
        '
        'tlpFont
        '
        Me.tlpFont.AutoSize = True
        Me.tlpFont.ColumnCount = 1
        Me.tlpFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFont.Controls.Add(Me.lblFixedFont, 0, 0)
        Me.tlpFont.Controls.Add(Me.lblVariableFont, 0, 1)
        Me.tlpFont.Controls.Add(Me.tlpWindowSize, 0, 2)
        Me.tlpFont.Controls.Add(Me.tlpFontButtons, 0, 4)
        Me.tlpFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFont.Location = New System.Drawing.Point(0, 0)
        Me.tlpFont.Name = "tlpFont"
        Me.tlpFont.RowCount = 5
        Me.tlpFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFont.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFont.Size = New System.Drawing.Size(490, 311)
        Me.tlpFont.TabIndex = 0
        '
        'lblFixedFont
        '
        Me.lblFixedFont.AutoSize = True
        Me.lblFixedFont.Controls.Add(Me.tlpMonospacedFont)
        Me.lblFixedFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFixedFont.Location = New System.Drawing.Point(3, 3)
        Me.lblFixedFont.Name = "lblFixedFont"
        Me.lblFixedFont.Size = New System.Drawing.Size(484, 74)
        Me.lblFixedFont.TabIndex = 0
        Me.lblFixedFont.TabStop = False
        Me.lblFixedFont.Text = "Monospaced font D"
        '
        'tlpMonospacedFont
        '
        Me.tlpMonospacedFont.AutoSize = True
        Me.tlpMonospacedFont.ColumnCount = 6
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMonospacedFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMonospacedFont.Controls.Add(Me.cmdFixedFont, 5, 0)
        Me.tlpMonospacedFont.Controls.Add(Me.lblFixedMuster, 0, 1)
        Me.tlpMonospacedFont.Controls.Add(Me.inpFixedName, 0, 0)
        Me.tlpMonospacedFont.Controls.Add(Me.inpFixedStyle, 1, 0)
        Me.tlpMonospacedFont.Controls.Add(Me.inpFixedSize, 2, 0)
        Me.tlpMonospacedFont.Controls.Add(Me.inpFixedCharset, 3, 0)
        Me.tlpMonospacedFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMonospacedFont.Location = New System.Drawing.Point(3, 16)
        Me.tlpMonospacedFont.Name = "tlpMonospacedFont"
        Me.tlpMonospacedFont.RowCount = 2
        Me.tlpMonospacedFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMonospacedFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMonospacedFont.Size = New System.Drawing.Size(478, 55)
        Me.tlpMonospacedFont.TabIndex = 0
        '
        'cmdFixedFont
        '
        Me.cmdFixedFont.AutoSize = True
        Me.cmdFixedFont.Location = New System.Drawing.Point(405, 3)
        Me.cmdFixedFont.Name = "cmdFixedFont"
        Me.cmdFixedFont.Size = New System.Drawing.Size(70, 23)
        Me.cmdFixedFont.TabIndex = 4
        Me.cmdFixedFont.Text = "Change D"
        '
        'lblFixedMuster
        '
        Me.lblFixedMuster.AcceptsReturn = True
        Me.tlpMonospacedFont.SetColumnSpan(Me.lblFixedMuster, 5)
        Me.lblFixedMuster.Location = New System.Drawing.Point(3, 32)
        Me.lblFixedMuster.MaxLength = 0
        Me.lblFixedMuster.Name = "lblFixedMuster"
        Me.lblFixedMuster.Size = New System.Drawing.Size(225, 20)
        Me.lblFixedMuster.TabIndex = 5
        Me.lblFixedMuster.Text = "Text1"
        '
        'inpFixedName
        '
        Me.inpFixedName.AcceptsReturn = True
        Me.inpFixedName.Enabled = False
        Me.inpFixedName.Location = New System.Drawing.Point(3, 3)
        Me.inpFixedName.MaxLength = 0
        Me.inpFixedName.Name = "inpFixedName"
        Me.inpFixedName.Size = New System.Drawing.Size(121, 20)
        Me.inpFixedName.TabIndex = 0
        Me.inpFixedName.Text = "Text1"
        '
        'inpFixedStyle
        '
        Me.inpFixedStyle.Enabled = False
        Me.inpFixedStyle.Location = New System.Drawing.Point(130, 3)
        Me.inpFixedStyle.Name = "inpFixedStyle"
        Me.inpFixedStyle.Size = New System.Drawing.Size(100, 20)
        Me.inpFixedStyle.TabIndex = 1
        Me.inpFixedStyle.Text = "Text1"
        '
        'inpFixedSize
        '
        Me.inpFixedSize.AcceptsReturn = True
        Me.inpFixedSize.Enabled = False
        Me.inpFixedSize.Location = New System.Drawing.Point(236, 3)
        Me.inpFixedSize.MaxLength = 0
        Me.inpFixedSize.Name = "inpFixedSize"
        Me.inpFixedSize.Size = New System.Drawing.Size(49, 20)
        Me.inpFixedSize.TabIndex = 2
        Me.inpFixedSize.Text = "Text1"
        '
        'inpFixedCharset
        '
        Me.inpFixedCharset.Enabled = False
        Me.inpFixedCharset.Location = New System.Drawing.Point(291, 3)
        Me.inpFixedCharset.Name = "inpFixedCharset"
        Me.inpFixedCharset.Size = New System.Drawing.Size(100, 20)
        Me.inpFixedCharset.TabIndex = 3
        Me.inpFixedCharset.Text = "Text1"
        '
        'lblVariableFont
        '
        Me.lblVariableFont.AutoSize = True
        Me.lblVariableFont.Controls.Add(Me.tlpProportionalFont)
        Me.lblVariableFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblVariableFont.Location = New System.Drawing.Point(3, 83)
        Me.lblVariableFont.Name = "lblVariableFont"
        Me.lblVariableFont.Size = New System.Drawing.Size(484, 61)
        Me.lblVariableFont.TabIndex = 1
        Me.lblVariableFont.TabStop = False
        Me.lblVariableFont.Text = "Proportional font D"
        '
        'tlpProportionalFont
        '
        Me.tlpProportionalFont.AutoSize = True
        Me.tlpProportionalFont.ColumnCount = 6
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProportionalFont.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProportionalFont.Controls.Add(Me.lblVariableMuster, 0, 1)
        Me.tlpProportionalFont.Controls.Add(Me.cmdVariableFont, 5, 0)
        Me.tlpProportionalFont.Controls.Add(Me.inpVariableName, 0, 0)
        Me.tlpProportionalFont.Controls.Add(Me.inpVariableSize, 2, 0)
        Me.tlpProportionalFont.Controls.Add(Me.inpVariableStyle, 1, 0)
        Me.tlpProportionalFont.Controls.Add(Me.inpVariableCharset, 3, 0)
        Me.tlpProportionalFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpProportionalFont.Location = New System.Drawing.Point(3, 16)
        Me.tlpProportionalFont.Name = "tlpProportionalFont"
        Me.tlpProportionalFont.RowCount = 2
        Me.tlpProportionalFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProportionalFont.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProportionalFont.Size = New System.Drawing.Size(478, 42)
        Me.tlpProportionalFont.TabIndex = 0
        '
        'lblVariableMuster
        '
        Me.lblVariableMuster.AutoSize = True
        Me.tlpProportionalFont.SetColumnSpan(Me.lblVariableMuster, 6)
        Me.lblVariableMuster.Location = New System.Drawing.Point(3, 29)
        Me.lblVariableMuster.Name = "lblVariableMuster"
        Me.lblVariableMuster.Size = New System.Drawing.Size(73, 13)
        Me.lblVariableMuster.TabIndex = 5
        Me.lblVariableMuster.Text = "Sample text D"
        '
        'cmdVariableFont
        '
        Me.cmdVariableFont.AutoSize = True
        Me.cmdVariableFont.Location = New System.Drawing.Point(405, 3)
        Me.cmdVariableFont.Name = "cmdVariableFont"
        Me.cmdVariableFont.Size = New System.Drawing.Size(70, 23)
        Me.cmdVariableFont.TabIndex = 4
        Me.cmdVariableFont.Text = "Change D"
        '
        'inpVariableName
        '
        Me.inpVariableName.AcceptsReturn = True
        Me.inpVariableName.Enabled = False
        Me.inpVariableName.Location = New System.Drawing.Point(3, 3)
        Me.inpVariableName.MaxLength = 0
        Me.inpVariableName.Name = "inpVariableName"
        Me.inpVariableName.Size = New System.Drawing.Size(121, 20)
        Me.inpVariableName.TabIndex = 0
        Me.inpVariableName.Text = "Text1"
        '
        'inpVariableSize
        '
        Me.inpVariableSize.AcceptsReturn = True
        Me.inpVariableSize.Enabled = False
        Me.inpVariableSize.Location = New System.Drawing.Point(236, 3)
        Me.inpVariableSize.MaxLength = 0
        Me.inpVariableSize.Name = "inpVariableSize"
        Me.inpVariableSize.Size = New System.Drawing.Size(49, 20)
        Me.inpVariableSize.TabIndex = 2
        Me.inpVariableSize.Text = "Text1"
        '
        'inpVariableStyle
        '
        Me.inpVariableStyle.Enabled = False
        Me.inpVariableStyle.Location = New System.Drawing.Point(130, 3)
        Me.inpVariableStyle.Name = "inpVariableStyle"
        Me.inpVariableStyle.Size = New System.Drawing.Size(100, 20)
        Me.inpVariableStyle.TabIndex = 1
        Me.inpVariableStyle.Text = "Text1"
        '
        'inpVariableCharset
        '
        Me.inpVariableCharset.Enabled = False
        Me.inpVariableCharset.Location = New System.Drawing.Point(291, 3)
        Me.inpVariableCharset.Name = "inpVariableCharset"
        Me.inpVariableCharset.Size = New System.Drawing.Size(100, 20)
        Me.inpVariableCharset.TabIndex = 3
        Me.inpVariableCharset.Text = "Text1"
        '
        'tlpWindowSize
        '
        Me.tlpWindowSize.AutoSize = True
        Me.tlpWindowSize.ColumnCount = 4
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWindowSize.Controls.Add(Me.lblZoom, 0, 0)
        Me.tlpWindowSize.Controls.Add(Me.lblProzent, 3, 0)
        Me.tlpWindowSize.Controls.Add(Me.inpZoom, 2, 0)
        Me.tlpWindowSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpWindowSize.Location = New System.Drawing.Point(3, 150)
        Me.tlpWindowSize.Name = "tlpWindowSize"
        Me.tlpWindowSize.RowCount = 1
        Me.tlpWindowSize.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWindowSize.Size = New System.Drawing.Size(484, 26)
        Me.tlpWindowSize.TabIndex = 58
        '
        'lblZoom
        '
        Me.lblZoom.AutoSize = True
        Me.lblZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblZoom.Location = New System.Drawing.Point(3, 0)
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.Size = New System.Drawing.Size(78, 26)
        Me.lblZoom.TabIndex = 0
        Me.lblZoom.Text = "Window size D"
        Me.lblZoom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblProzent
        '
        Me.lblProzent.AutoSize = True
        Me.lblProzent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProzent.Location = New System.Drawing.Point(466, 0)
        Me.lblProzent.Name = "lblProzent"
        Me.lblProzent.Size = New System.Drawing.Size(15, 26)
        Me.lblProzent.TabIndex = 2
        Me.lblProzent.Text = "%"
        Me.lblProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'inpZoom
        '
        Me.inpZoom.AutoSize = True
        Me.inpZoom.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.inpZoom.Location = New System.Drawing.Point(419, 3)
        Me.inpZoom.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.inpZoom.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.inpZoom.Name = "inpZoom"
        Me.inpZoom.Size = New System.Drawing.Size(41, 20)
        Me.inpZoom.TabIndex = 1
        Me.inpZoom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inpZoom.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'tlpFontButtons
        '
        Me.tlpFontButtons.AutoSize = True
        Me.tlpFontButtons.ColumnCount = 4
        Me.tlpFontButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpFontButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFontButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFontButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpFontButtons.Controls.Add(Me.cmdApply, 1, 0)
        Me.tlpFontButtons.Controls.Add(Me.cmdDefaultFont, 2, 0)
        Me.tlpFontButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFontButtons.Location = New System.Drawing.Point(3, 277)
        Me.tlpFontButtons.Name = "tlpFontButtons"
        Me.tlpFontButtons.RowCount = 1
        Me.tlpFontButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFontButtons.Size = New System.Drawing.Size(484, 31)
        Me.tlpFontButtons.TabIndex = 2
        '
        'cmdApply
        '
        Me.cmdApply.AutoSize = True
        Me.cmdApply.Location = New System.Drawing.Point(156, 3)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(74, 25)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Apply D"
        '
        'cmdDefaultFont
        '
        Me.cmdDefaultFont.AutoSize = True
        Me.cmdDefaultFont.Location = New System.Drawing.Point(236, 3)
        Me.cmdDefaultFont.Name = "cmdDefaultFont"
        Me.cmdDefaultFont.Size = New System.Drawing.Size(91, 25)
        Me.cmdDefaultFont.TabIndex = 1
        Me.cmdDefaultFont.Text = "SAP Defaults D"
        '
        '_frmTab_2
        '
        Me._frmTab_2.Controls.Add(Me.tlpSettings)
        Me._frmTab_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me._frmTab_2.Location = New System.Drawing.Point(3, 3)
        Me._frmTab_2.Name = "_frmTab_2"
        Me._frmTab_2.Size = New System.Drawing.Size(490, 311)
        Me._frmTab_2.TabIndex = 37
        '
        'tlpSettings
        '
        Me.tlpSettings.AutoSize = True
        Me.tlpSettings.ColumnCount = 2
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.Controls.Add(Me.fraKey, 0, 0)
        Me.tlpSettings.Controls.Add(Me.grpWriteData, 0, 2)
        Me.tlpSettings.Controls.Add(Me.grpImportData, 0, 1)
        Me.tlpSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSettings.Location = New System.Drawing.Point(0, 0)
        Me.tlpSettings.Name = "tlpSettings"
        Me.tlpSettings.RowCount = 4
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpSettings.Size = New System.Drawing.Size(490, 311)
        Me.tlpSettings.TabIndex = 0
        '
        'fraKey
        '
        Me.fraKey.AutoSize = True
        Me.fraKey.Controls.Add(Me.tlpShortcutKeyF4)
        Me.fraKey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraKey.Location = New System.Drawing.Point(3, 3)
        Me.fraKey.Name = "fraKey"
        Me.fraKey.Size = New System.Drawing.Size(375, 45)
        Me.fraKey.TabIndex = 0
        Me.fraKey.TabStop = False
        Me.fraKey.Text = "Shortcut key D"
        '
        'tlpShortcutKeyF4
        '
        Me.tlpShortcutKeyF4.AutoSize = True
        Me.tlpShortcutKeyF4.ColumnCount = 3
        Me.tlpShortcutKeyF4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpShortcutKeyF4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpShortcutKeyF4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpShortcutKeyF4.Controls.Add(Me.lblF4, 0, 0)
        Me.tlpShortcutKeyF4.Controls.Add(Me.inpF4, 2, 0)
        Me.tlpShortcutKeyF4.Controls.Add(Me.lblCtrl, 1, 0)
        Me.tlpShortcutKeyF4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpShortcutKeyF4.Location = New System.Drawing.Point(3, 16)
        Me.tlpShortcutKeyF4.Name = "tlpShortcutKeyF4"
        Me.tlpShortcutKeyF4.RowCount = 1
        Me.tlpShortcutKeyF4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpShortcutKeyF4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tlpShortcutKeyF4.Size = New System.Drawing.Size(369, 26)
        Me.tlpShortcutKeyF4.TabIndex = 0
        '
        'lblF4
        '
        Me.lblF4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblF4.AutoSize = True
        Me.lblF4.Location = New System.Drawing.Point(3, 6)
        Me.lblF4.Name = "lblF4"
        Me.lblF4.Size = New System.Drawing.Size(91, 13)
        Me.lblF4.TabIndex = 0
        Me.lblF4.Text = "Possible entries D"
        '
        'inpF4
        '
        Me.inpF4.AcceptsReturn = True
        Me.inpF4.Location = New System.Drawing.Point(334, 3)
        Me.inpF4.MaxLength = 1
        Me.inpF4.Name = "inpF4"
        Me.inpF4.Size = New System.Drawing.Size(32, 20)
        Me.inpF4.TabIndex = 2
        Me.inpF4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCtrl
        '
        Me.lblCtrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCtrl.AutoSize = True
        Me.lblCtrl.Location = New System.Drawing.Point(284, 0)
        Me.lblCtrl.Name = "lblCtrl"
        Me.lblCtrl.Size = New System.Drawing.Size(44, 26)
        Me.lblCtrl.TabIndex = 1
        Me.lblCtrl.Text = "CTRL +"
        Me.lblCtrl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpWriteData
        '
        Me.grpWriteData.AutoSize = True
        Me.grpWriteData.Controls.Add(Me.tlpWriteData)
        Me.grpWriteData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpWriteData.Location = New System.Drawing.Point(3, 129)
        Me.grpWriteData.Name = "grpWriteData"
        Me.grpWriteData.Size = New System.Drawing.Size(375, 133)
        Me.grpWriteData.TabIndex = 4
        Me.grpWriteData.TabStop = False
        Me.grpWriteData.Text = "Write Data D"
        '
        'tlpWriteData
        '
        Me.tlpWriteData.AutoSize = True
        Me.tlpWriteData.ColumnCount = 3
        Me.tlpWriteData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWriteData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWriteData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWriteData.Controls.Add(Me.tlpWriteDataCheckBoxes, 0, 0)
        Me.tlpWriteData.Controls.Add(Me.lblMsgModeSet, 0, 1)
        Me.tlpWriteData.Controls.Add(Me.lblMsgShowSet, 0, 2)
        Me.tlpWriteData.Controls.Add(Me.cboMsgShowSet, 1, 2)
        Me.tlpWriteData.Controls.Add(Me.cboMsgModeSet, 1, 1)
        Me.tlpWriteData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpWriteData.Location = New System.Drawing.Point(3, 16)
        Me.tlpWriteData.Name = "tlpWriteData"
        Me.tlpWriteData.RowCount = 3
        Me.tlpWriteData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWriteData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWriteData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWriteData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpWriteData.Size = New System.Drawing.Size(369, 114)
        Me.tlpWriteData.TabIndex = 0
        '
        'tlpWriteDataCheckBoxes
        '
        Me.tlpWriteDataCheckBoxes.AutoSize = True
        Me.tlpWriteDataCheckBoxes.ColumnCount = 2
        Me.tlpWriteData.SetColumnSpan(Me.tlpWriteDataCheckBoxes, 3)
        Me.tlpWriteDataCheckBoxes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWriteDataCheckBoxes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWriteDataCheckBoxes.Controls.Add(Me.chkEmptyDataArea, 0, 1)
        Me.tlpWriteDataCheckBoxes.Controls.Add(Me.chkRequestImport, 0, 0)
        Me.tlpWriteDataCheckBoxes.Controls.Add(Me.cboMsgTypeRI, 1, 0)
        Me.tlpWriteDataCheckBoxes.Controls.Add(Me.cboMsgTypeCEDA, 1, 1)
        Me.tlpWriteDataCheckBoxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpWriteDataCheckBoxes.Location = New System.Drawing.Point(3, 3)
        Me.tlpWriteDataCheckBoxes.Name = "tlpWriteDataCheckBoxes"
        Me.tlpWriteDataCheckBoxes.RowCount = 2
        Me.tlpWriteDataCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWriteDataCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWriteDataCheckBoxes.Size = New System.Drawing.Size(363, 54)
        Me.tlpWriteDataCheckBoxes.TabIndex = 5
        '
        'chkEmptyDataArea
        '
        Me.chkEmptyDataArea.AutoSize = True
        Me.chkEmptyDataArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEmptyDataArea.Location = New System.Drawing.Point(3, 30)
        Me.chkEmptyDataArea.Name = "chkEmptyDataArea"
        Me.chkEmptyDataArea.Size = New System.Drawing.Size(251, 21)
        Me.chkEmptyDataArea.TabIndex = 5
        Me.chkEmptyDataArea.Text = "Check for empty data area D"
        Me.chkEmptyDataArea.UseVisualStyleBackColor = True
        '
        'chkRequestImport
        '
        Me.chkRequestImport.AutoSize = True
        Me.chkRequestImport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkRequestImport.Location = New System.Drawing.Point(3, 3)
        Me.chkRequestImport.Name = "chkRequestImport"
        Me.chkRequestImport.Size = New System.Drawing.Size(251, 21)
        Me.chkRequestImport.TabIndex = 5
        Me.chkRequestImport.Text = "Request import of data for data entry matrices D"
        Me.chkRequestImport.UseVisualStyleBackColor = True
        '
        'cboMsgTypeRI
        '
        Me.cboMsgTypeRI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMsgTypeRI.FormattingEnabled = True
        Me.cboMsgTypeRI.Location = New System.Drawing.Point(260, 3)
        Me.cboMsgTypeRI.Name = "cboMsgTypeRI"
        Me.cboMsgTypeRI.Size = New System.Drawing.Size(100, 21)
        Me.cboMsgTypeRI.TabIndex = 7
        '
        'cboMsgTypeCEDA
        '
        Me.cboMsgTypeCEDA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMsgTypeCEDA.FormattingEnabled = True
        Me.cboMsgTypeCEDA.Location = New System.Drawing.Point(260, 30)
        Me.cboMsgTypeCEDA.Name = "cboMsgTypeCEDA"
        Me.cboMsgTypeCEDA.Size = New System.Drawing.Size(100, 21)
        Me.cboMsgTypeCEDA.TabIndex = 8
        '
        'lblMsgModeSet
        '
        Me.lblMsgModeSet.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblMsgModeSet.AutoSize = True
        Me.lblMsgModeSet.Location = New System.Drawing.Point(3, 67)
        Me.lblMsgModeSet.Name = "lblMsgModeSet"
        Me.lblMsgModeSet.Size = New System.Drawing.Size(107, 13)
        Me.lblMsgModeSet.TabIndex = 0
        Me.lblMsgModeSet.Text = "Save messages as D"
        '
        'lblMsgShowSet
        '
        Me.lblMsgShowSet.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblMsgShowSet.AutoSize = True
        Me.lblMsgShowSet.Location = New System.Drawing.Point(3, 94)
        Me.lblMsgShowSet.Name = "lblMsgShowSet"
        Me.lblMsgShowSet.Size = New System.Drawing.Size(84, 13)
        Me.lblMsgShowSet.TabIndex = 2
        Me.lblMsgShowSet.Text = "Message type D"
        '
        'cboMsgShowSet
        '
        Me.cboMsgShowSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMsgShowSet.Location = New System.Drawing.Point(116, 90)
        Me.cboMsgShowSet.Name = "cboMsgShowSet"
        Me.cboMsgShowSet.Size = New System.Drawing.Size(150, 21)
        Me.cboMsgShowSet.TabIndex = 3
        '
        'cboMsgModeSet
        '
        Me.cboMsgModeSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMsgModeSet.Location = New System.Drawing.Point(116, 63)
        Me.cboMsgModeSet.Name = "cboMsgModeSet"
        Me.cboMsgModeSet.Size = New System.Drawing.Size(150, 21)
        Me.cboMsgModeSet.TabIndex = 1
        '
        'grpImportData
        '
        Me.grpImportData.AutoSize = True
        Me.grpImportData.Controls.Add(Me.tpReadData)
        Me.grpImportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpImportData.Location = New System.Drawing.Point(3, 54)
        Me.grpImportData.Name = "grpImportData"
        Me.grpImportData.Size = New System.Drawing.Size(375, 69)
        Me.grpImportData.TabIndex = 3
        Me.grpImportData.TabStop = False
        Me.grpImportData.Text = "Import Data D"
        '
        'tpReadData
        '
        Me.tpReadData.AutoSize = True
        Me.tpReadData.ColumnCount = 2
        Me.tpReadData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tpReadData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tpReadData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tpReadData.Controls.Add(Me.lblMsgModeGet, 0, 1)
        Me.tpReadData.Controls.Add(Me.cboMsgModeGet, 1, 1)
        Me.tpReadData.Controls.Add(Me.chkDisableAutomaticRefresh, 0, 0)
        Me.tpReadData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpReadData.Location = New System.Drawing.Point(3, 16)
        Me.tpReadData.Name = "tpReadData"
        Me.tpReadData.RowCount = 2
        Me.tpReadData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tpReadData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tpReadData.Size = New System.Drawing.Size(369, 50)
        Me.tpReadData.TabIndex = 0
        '
        'lblMsgModeGet
        '
        Me.lblMsgModeGet.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblMsgModeGet.AutoSize = True
        Me.lblMsgModeGet.Location = New System.Drawing.Point(3, 30)
        Me.lblMsgModeGet.Name = "lblMsgModeGet"
        Me.lblMsgModeGet.Size = New System.Drawing.Size(107, 13)
        Me.lblMsgModeGet.TabIndex = 4
        Me.lblMsgModeGet.Text = "Save messages as D"
        '
        'cboMsgModeGet
        '
        Me.cboMsgModeGet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMsgModeGet.Location = New System.Drawing.Point(116, 26)
        Me.cboMsgModeGet.Name = "cboMsgModeGet"
        Me.cboMsgModeGet.Size = New System.Drawing.Size(150, 21)
        Me.cboMsgModeGet.TabIndex = 5
        '
        'chkDisableAutomaticRefresh
        '
        Me.chkDisableAutomaticRefresh.AutoSize = True
        Me.tpReadData.SetColumnSpan(Me.chkDisableAutomaticRefresh, 2)
        Me.chkDisableAutomaticRefresh.Location = New System.Drawing.Point(3, 3)
        Me.chkDisableAutomaticRefresh.Name = "chkDisableAutomaticRefresh"
        Me.chkDisableAutomaticRefresh.Size = New System.Drawing.Size(178, 17)
        Me.chkDisableAutomaticRefresh.TabIndex = 1
        Me.chkDisableAutomaticRefresh.Text = "Only read the values manually D"
        '
        '_frmTab_1
        '
        Me._frmTab_1.Controls.Add(Me.tlpFormatMatrixCells)
        Me._frmTab_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._frmTab_1.Location = New System.Drawing.Point(3, 3)
        Me._frmTab_1.Name = "_frmTab_1"
        Me._frmTab_1.Size = New System.Drawing.Size(490, 311)
        Me._frmTab_1.TabIndex = 36
        '
        'tlpFormatMatrixCells
        '
        Me.tlpFormatMatrixCells.ColumnCount = 3
        Me.tlpFormatMatrixCells.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFormatMatrixCells.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFormatMatrixCells.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle0, 0, 0)
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle1, 0, 1)
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle2, 0, 2)
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle3, 0, 3)
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle4, 0, 4)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle0, 1, 0)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle1, 1, 1)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle2, 1, 2)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle3, 1, 3)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle4, 1, 4)
        Me.tlpFormatMatrixCells.Controls.Add(Me.cmdStyle5, 1, 5)
        Me.tlpFormatMatrixCells.Controls.Add(Me.lblStyle5, 0, 5)
        Me.tlpFormatMatrixCells.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFormatMatrixCells.Location = New System.Drawing.Point(0, 0)
        Me.tlpFormatMatrixCells.Name = "tlpFormatMatrixCells"
        Me.tlpFormatMatrixCells.RowCount = 7
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatMatrixCells.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFormatMatrixCells.Size = New System.Drawing.Size(490, 311)
        Me.tlpFormatMatrixCells.TabIndex = 0
        '
        'lblStyle0
        '
        Me.lblStyle0.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle0.AutoSize = True
        Me.lblStyle0.Location = New System.Drawing.Point(3, 9)
        Me.lblStyle0.Name = "lblStyle0"
        Me.lblStyle0.Size = New System.Drawing.Size(78, 13)
        Me.lblStyle0.TabIndex = 0
        Me.lblStyle0.Text = "Locked cells D"
        '
        'lblStyle1
        '
        Me.lblStyle1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle1.AutoSize = True
        Me.lblStyle1.Location = New System.Drawing.Point(3, 40)
        Me.lblStyle1.Name = "lblStyle1"
        Me.lblStyle1.Size = New System.Drawing.Size(105, 13)
        Me.lblStyle1.TabIndex = 2
        Me.lblStyle1.Text = "Cells for data entry D"
        '
        'lblStyle2
        '
        Me.lblStyle2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle2.AutoSize = True
        Me.lblStyle2.Location = New System.Drawing.Point(3, 71)
        Me.lblStyle2.Name = "lblStyle2"
        Me.lblStyle2.Size = New System.Drawing.Size(109, 13)
        Me.lblStyle2.TabIndex = 4
        Me.lblStyle2.Text = "Output cells in reports"
        '
        'lblStyle3
        '
        Me.lblStyle3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle3.AutoSize = True
        Me.lblStyle3.Location = New System.Drawing.Point(3, 102)
        Me.lblStyle3.Name = "lblStyle3"
        Me.lblStyle3.Size = New System.Drawing.Size(84, 13)
        Me.lblStyle3.TabIndex = 6
        Me.lblStyle3.Text = "Filled key field D"
        '
        'lblStyle4
        '
        Me.lblStyle4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle4.AutoSize = True
        Me.lblStyle4.Location = New System.Drawing.Point(3, 133)
        Me.lblStyle4.Name = "lblStyle4"
        Me.lblStyle4.Size = New System.Drawing.Size(87, 13)
        Me.lblStyle4.TabIndex = 8
        Me.lblStyle4.Text = "Blank key field D"
        '
        'cmdStyle0
        '
        Me.cmdStyle0.AutoSize = True
        Me.cmdStyle0.Location = New System.Drawing.Point(118, 3)
        Me.cmdStyle0.Name = "cmdStyle0"
        Me.cmdStyle0.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle0.TabIndex = 1
        Me.cmdStyle0.Tag = "0"
        Me.cmdStyle0.Text = "Change D"
        '
        'cmdStyle1
        '
        Me.cmdStyle1.AutoSize = True
        Me.cmdStyle1.Location = New System.Drawing.Point(118, 34)
        Me.cmdStyle1.Name = "cmdStyle1"
        Me.cmdStyle1.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle1.TabIndex = 3
        Me.cmdStyle1.Tag = "1"
        Me.cmdStyle1.Text = "Change D"
        '
        'cmdStyle2
        '
        Me.cmdStyle2.AutoSize = True
        Me.cmdStyle2.Location = New System.Drawing.Point(118, 65)
        Me.cmdStyle2.Name = "cmdStyle2"
        Me.cmdStyle2.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle2.TabIndex = 5
        Me.cmdStyle2.Tag = "2"
        Me.cmdStyle2.Text = "Change D"
        '
        'cmdStyle3
        '
        Me.cmdStyle3.AutoSize = True
        Me.cmdStyle3.Location = New System.Drawing.Point(118, 96)
        Me.cmdStyle3.Name = "cmdStyle3"
        Me.cmdStyle3.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle3.TabIndex = 7
        Me.cmdStyle3.Tag = "3"
        Me.cmdStyle3.Text = "Change D"
        '
        'cmdStyle4
        '
        Me.cmdStyle4.AutoSize = True
        Me.cmdStyle4.Location = New System.Drawing.Point(118, 127)
        Me.cmdStyle4.Name = "cmdStyle4"
        Me.cmdStyle4.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle4.TabIndex = 9
        Me.cmdStyle4.Tag = "4"
        Me.cmdStyle4.Text = "Change D"
        '
        'cmdStyle5
        '
        Me.cmdStyle5.AutoSize = True
        Me.cmdStyle5.Location = New System.Drawing.Point(118, 158)
        Me.cmdStyle5.Name = "cmdStyle5"
        Me.cmdStyle5.Size = New System.Drawing.Size(113, 25)
        Me.cmdStyle5.TabIndex = 11
        Me.cmdStyle5.Tag = "5"
        Me.cmdStyle5.Text = "Change D"
        '
        'lblStyle5
        '
        Me.lblStyle5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblStyle5.AutoSize = True
        Me.lblStyle5.Location = New System.Drawing.Point(3, 164)
        Me.lblStyle5.Name = "lblStyle5"
        Me.lblStyle5.Size = New System.Drawing.Size(103, 13)
        Me.lblStyle5.TabIndex = 10
        Me.lblStyle5.Text = "Description of key D"
        '
        '_frmTab_0
        '
        Me._frmTab_0.Controls.Add(Me.tlpFormatHry)
        Me._frmTab_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._frmTab_0.Location = New System.Drawing.Point(3, 3)
        Me._frmTab_0.Name = "_frmTab_0"
        Me._frmTab_0.Size = New System.Drawing.Size(490, 311)
        Me._frmTab_0.TabIndex = 35
        '
        'tlpFormatHry
        '
        Me.tlpFormatHry.ColumnCount = 3
        Me.tlpFormatHry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFormatHry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFormatHry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFormatHry.Controls.Add(Me.gridColor, 0, 0)
        Me.tlpFormatHry.Controls.Add(Me.lblIndent, 0, 1)
        Me.tlpFormatHry.Controls.Add(Me.inpIndent, 1, 1)
        Me.tlpFormatHry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFormatHry.Location = New System.Drawing.Point(0, 0)
        Me.tlpFormatHry.Name = "tlpFormatHry"
        Me.tlpFormatHry.RowCount = 2
        Me.tlpFormatHry.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFormatHry.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFormatHry.Size = New System.Drawing.Size(490, 311)
        Me.tlpFormatHry.TabIndex = 0
        '
        'gridColor
        '
        Me.gridColor.AllowUserToAddRows = False
        Me.gridColor.AllowUserToDeleteRows = False
        Me.gridColor.AllowUserToResizeRows = False
        Me.gridColor.AutoGenerateColumns = False
        Me.gridColor.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridColor.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.gridColor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridColor.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LevelDataGridViewTextBoxColumn1, Me.CColorPickerColumn1})
        Me.tlpFormatHry.SetColumnSpan(Me.gridColor, 3)
        Me.gridColor.DataSource = Me.HierarchyColorDataBindingSource
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridColor.DefaultCellStyle = DataGridViewCellStyle9
        Me.gridColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridColor.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridColor.Location = New System.Drawing.Point(3, 3)
        Me.gridColor.MultiSelect = False
        Me.gridColor.Name = "gridColor"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridColor.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.gridColor.RowHeadersVisible = False
        Me.gridColor.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridColor.Size = New System.Drawing.Size(484, 279)
        Me.gridColor.TabIndex = 0
        '
        'LevelDataGridViewTextBoxColumn1
        '
        Me.LevelDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.LevelDataGridViewTextBoxColumn1.DataPropertyName = "Level"
        Me.LevelDataGridViewTextBoxColumn1.HeaderText = "Level D"
        Me.LevelDataGridViewTextBoxColumn1.Name = "LevelDataGridViewTextBoxColumn1"
        Me.LevelDataGridViewTextBoxColumn1.ReadOnly = True
        Me.LevelDataGridViewTextBoxColumn1.Width = 69
        '
        'CColorPickerColumn1
        '
        Me.CColorPickerColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CColorPickerColumn1.DataPropertyName = "Color"
        Me.CColorPickerColumn1.HeaderText = "Color D"
        Me.CColorPickerColumn1.Name = "CColorPickerColumn1"
        '
        'HierarchyColorDataBindingSource
        '
        Me.HierarchyColorDataBindingSource.AllowNew = False
        Me.HierarchyColorDataBindingSource.DataSource = GetType(frmOptions.HierarchyColorData)
        '
        'lblIndent
        '
        Me.lblIndent.AutoSize = True
        Me.lblIndent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIndent.Location = New System.Drawing.Point(3, 285)
        Me.lblIndent.Name = "lblIndent"
        Me.lblIndent.Size = New System.Drawing.Size(96, 26)
        Me.lblIndent.TabIndex = 1
        Me.lblIndent.Text = "Hierarchieebene D"
        Me.lblIndent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'inpIndent
        '
        Me.inpIndent.AutoSize = True
        Me.inpIndent.Location = New System.Drawing.Point(105, 288)
        Me.inpIndent.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.inpIndent.Name = "inpIndent"
        Me.inpIndent.Size = New System.Drawing.Size(41, 20)
        Me.inpIndent.TabIndex = 2
        Me.inpIndent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inpIndent.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cmdDefault
        '
        Me.cmdDefault.AutoSize = True
        Me.cmdDefault.Location = New System.Drawing.Point(239, 3)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(90, 23)
        Me.cmdDefault.TabIndex = 2
        Me.cmdDefault.Text = "SAP Def D"
        '
        'TabOptions
        '
        Me.TabOptions.Controls.Add(Me.tabHryFormat)
        Me.TabOptions.Controls.Add(Me.tabFormat)
        Me.TabOptions.Controls.Add(Me.tabSettings)
        Me.TabOptions.Controls.Add(Me.tabFont)
        Me.TabOptions.Controls.Add(Me.tabGlobalParameters)
        Me.TabOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabOptions.Location = New System.Drawing.Point(0, 0)
        Me.TabOptions.Name = "TabOptions"
        Me.TabOptions.SelectedIndex = 0
        Me.TabOptions.Size = New System.Drawing.Size(504, 343)
        Me.TabOptions.TabIndex = 0
        '
        'tabHryFormat
        '
        Me.tabHryFormat.Controls.Add(Me._frmTab_0)
        Me.tabHryFormat.Location = New System.Drawing.Point(4, 22)
        Me.tabHryFormat.Name = "tabHryFormat"
        Me.tabHryFormat.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHryFormat.Size = New System.Drawing.Size(496, 317)
        Me.tabHryFormat.TabIndex = 0
        Me.tabHryFormat.Text = "Formats for hierarchies D"
        '
        'tabFormat
        '
        Me.tabFormat.Controls.Add(Me._frmTab_1)
        Me.tabFormat.Location = New System.Drawing.Point(4, 22)
        Me.tabFormat.Name = "tabFormat"
        Me.tabFormat.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFormat.Size = New System.Drawing.Size(496, 317)
        Me.tabFormat.TabIndex = 1
        Me.tabFormat.Text = "Formats for grid cells D"
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me._frmTab_2)
        Me.tabSettings.Location = New System.Drawing.Point(4, 22)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSettings.Size = New System.Drawing.Size(496, 317)
        Me.tabSettings.TabIndex = 2
        Me.tabSettings.Text = "Settings D"
        '
        'tabFont
        '
        Me.tabFont.Controls.Add(Me._frmTab_3)
        Me.tabFont.Location = New System.Drawing.Point(4, 22)
        Me.tabFont.Name = "tabFont"
        Me.tabFont.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFont.Size = New System.Drawing.Size(496, 317)
        Me.tabFont.TabIndex = 3
        Me.tabFont.Text = "Font D"
        '
        'tabGlobalParameters
        '
        Me.tabGlobalParameters.Controls.Add(Me._frmTab_4)
        Me.tabGlobalParameters.Location = New System.Drawing.Point(4, 22)
        Me.tabGlobalParameters.Name = "tabGlobalParameters"
        Me.tabGlobalParameters.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGlobalParameters.Size = New System.Drawing.Size(496, 317)
        Me.tabGlobalParameters.TabIndex = 4
        Me.tabGlobalParameters.Text = "Global parameters D"
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 5
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.cmdCancel, 4, 0)
        Me.tlpButtons.Controls.Add(Me.cmdOK, 3, 0)
        Me.tlpButtons.Controls.Add(Me.cmdDefault, 1, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpButtons.Location = New System.Drawing.Point(0, 343)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(504, 29)
        Me.tlpButtons.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(431, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(355, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK D"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Level"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Level D"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "CharDesc"
        Me.DataGridViewTextBoxColumn2.Frozen = True
        Me.DataGridViewTextBoxColumn2.HeaderText = "Characteristic D"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "ValueDesc"
        Me.DataGridViewTextBoxColumn3.HeaderText = "ValueDesc D"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'LevelDataGridViewTextBoxColumn
        '
        Me.LevelDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.LevelDataGridViewTextBoxColumn.DataPropertyName = "Level"
        Me.LevelDataGridViewTextBoxColumn.HeaderText = "Level"
        Me.LevelDataGridViewTextBoxColumn.Name = "LevelDataGridViewTextBoxColumn"
        Me.LevelDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ColorDataGridViewTextBoxColumn
        '
        Me.ColorDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColorDataGridViewTextBoxColumn.DataPropertyName = "Color"
        Me.ColorDataGridViewTextBoxColumn.HeaderText = "Color"
        Me.ColorDataGridViewTextBoxColumn.MinimumWidth = 32
        Me.ColorDataGridViewTextBoxColumn.Name = "ColorDataGridViewTextBoxColumn"
        Me.ColorDataGridViewTextBoxColumn.ReadOnly = True
        '
        'Color
        '
        Me.Color.DataPropertyName = "Color"
        Me.Color.HeaderText = "Color"
        Me.Color.Name = "Color"
        Me.Color.ReadOnly = True
        Me.Color.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Color.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(504, 372)
        Me.Controls.Add(Me.TabOptions)
        Me.Controls.Add(Me.tlpButtons)
        Me.Location = New System.Drawing.Point(444, 48)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings D"
        Me._frmTab_4.ResumeLayout(False)
        Me.tlpGlobalParameters.ResumeLayout(False)
        Me.tlpGlobalParameters.PerformLayout()
        CType(Me.gridGlobalParameters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GlobalParameterDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me._frmTab_3.ResumeLayout(False)
        Me._frmTab_3.PerformLayout()
        Me.tlpFont.ResumeLayout(False)
        Me.tlpFont.PerformLayout()
        Me.lblFixedFont.ResumeLayout(False)
        Me.lblFixedFont.PerformLayout()
        Me.tlpMonospacedFont.ResumeLayout(False)
        Me.tlpMonospacedFont.PerformLayout()
        Me.lblVariableFont.ResumeLayout(False)
        Me.lblVariableFont.PerformLayout()
        Me.tlpProportionalFont.ResumeLayout(False)
        Me.tlpProportionalFont.PerformLayout()
        Me.tlpWindowSize.ResumeLayout(False)
        Me.tlpWindowSize.PerformLayout()
        CType(Me.inpZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpFontButtons.ResumeLayout(False)
        Me.tlpFontButtons.PerformLayout()
        Me._frmTab_2.ResumeLayout(False)
        Me._frmTab_2.PerformLayout()
        Me.tlpSettings.ResumeLayout(False)
        Me.tlpSettings.PerformLayout()
        Me.fraKey.ResumeLayout(False)
        Me.fraKey.PerformLayout()
        Me.tlpShortcutKeyF4.ResumeLayout(False)
        Me.tlpShortcutKeyF4.PerformLayout()
        Me.grpWriteData.ResumeLayout(False)
        Me.grpWriteData.PerformLayout()
        Me.tlpWriteData.ResumeLayout(False)
        Me.tlpWriteData.PerformLayout()
        Me.tlpWriteDataCheckBoxes.ResumeLayout(False)
        Me.tlpWriteDataCheckBoxes.PerformLayout()
        Me.grpImportData.ResumeLayout(False)
        Me.grpImportData.PerformLayout()
        Me.tpReadData.ResumeLayout(False)
        Me.tpReadData.PerformLayout()
        Me._frmTab_1.ResumeLayout(False)
        Me.tlpFormatMatrixCells.ResumeLayout(False)
        Me.tlpFormatMatrixCells.PerformLayout()
        Me._frmTab_0.ResumeLayout(False)
        Me.tlpFormatHry.ResumeLayout(False)
        Me.tlpFormatHry.PerformLayout()
        CType(Me.gridColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HierarchyColorDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.inpIndent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabOptions.ResumeLayout(False)
        Me.tabHryFormat.ResumeLayout(False)
        Me.tabFormat.ResumeLayout(False)
        Me.tabSettings.ResumeLayout(False)
        Me.tabFont.ResumeLayout(False)
        Me.tabFont.PerformLayout()
        Me.tabGlobalParameters.ResumeLayout(False)
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
