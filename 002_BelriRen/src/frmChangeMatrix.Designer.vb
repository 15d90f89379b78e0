<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeMatrix
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChangeMatrix))
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TabControlChangeMatrix = New System.Windows.Forms.TabControl()
        Me.Tab1_Characteristics = New System.Windows.Forms.TabPage()
        Me.gridCharacteristics = New System.Windows.Forms.DataGridView()
        Me.ColumnCharRequired = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueRequired = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnIsRequired = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LocationDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceCharacteristic = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStripCharacteristic = New System.Windows.Forms.ToolStrip()
        Me.ddbtInsert = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btRemove = New System.Windows.Forms.ToolStripButton()
        Me.Tab3_Settings = New System.Windows.Forms.TabPage()
        Me.grpMatrixProperties = New System.Windows.Forms.GroupBox()
        Me.tlpSettignsMatrixProperties = New System.Windows.Forms.TableLayoutPanel()
        Me.grpDataEntry = New System.Windows.Forms.GroupBox()
        Me.tlpSettignsDataEntry = New System.Windows.Forms.TableLayoutPanel()
        Me.chkDataEntry = New System.Windows.Forms.CheckBox()
        Me.cboUpdMode = New System.Windows.Forms.ComboBox()
        Me.chkPreparation = New System.Windows.Forms.CheckBox()
        Me.chkPostEmpty = New System.Windows.Forms.CheckBox()
        Me.lblUpdMode = New System.Windows.Forms.Label()
        Me.chkDisplayEmptyColumns = New System.Windows.Forms.CheckBox()
        Me.chkDisplayEmptyRows = New System.Windows.Forms.CheckBox()
        Me.chkShowCurrency = New System.Windows.Forms.CheckBox()
        Me.lblScale = New System.Windows.Forms.Label()
        Me.numUpDownScale = New System.Windows.Forms.NumericUpDown()
        Me.lblSign = New System.Windows.Forms.Label()
        Me.cboSign = New System.Windows.Forms.ComboBox()
        Me.Tab4_Constant = New System.Windows.Forms.TabPage()
        Me.gridConstants = New System.Windows.Forms.DataGridView()
        Me.FixedColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CharNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CharIDDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceConstant = New System.Windows.Forms.BindingSource(Me.components)
        Me.Tab5_DBListing = New System.Windows.Forms.TabPage()
        Me.gridDynamic = New System.Windows.Forms.DataGridView()
        Me.IsDynamicColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CharNameDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CharIDDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceDynamicChars = New System.Windows.Forms.BindingSource(Me.components)
        Me.chkAddDef = New System.Windows.Forms.CheckBox()
        Me.grpValue = New System.Windows.Forms.GroupBox()
        Me.RefEditTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.cmdConfirm = New System.Windows.Forms.Button()
        Me.RefEdit = New BelriRen.CRefEdit()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn27 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn28 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn29 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn30 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.TabControlChangeMatrix.SuspendLayout()
        Me.Tab1_Characteristics.SuspendLayout()
        CType(Me.gridCharacteristics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceCharacteristic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStripCharacteristic.SuspendLayout()
        Me.Tab3_Settings.SuspendLayout()
        Me.grpMatrixProperties.SuspendLayout()
        Me.tlpSettignsMatrixProperties.SuspendLayout()
        Me.grpDataEntry.SuspendLayout()
        Me.tlpSettignsDataEntry.SuspendLayout()
        CType(Me.numUpDownScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab4_Constant.SuspendLayout()
        CType(Me.gridConstants, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceConstant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab5_DBListing.SuspendLayout()
        CType(Me.gridDynamic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDynamicChars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpValue.SuspendLayout()
        Me.RefEditTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 3
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdSave, 1, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 333)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(484, 29)
        Me.TableLayoutPanelButtons.TabIndex = 2
        '
        'cmdSave
        '
        Me.cmdSave.AutoSize = True
        Me.cmdSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSave.Location = New System.Drawing.Point(335, 3)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(70, 23)
        Me.cmdSave.TabIndex = 1
        Me.cmdSave.Text = "Save D"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(411, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel D"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'TabControlChangeMatrix
        '
        Me.TabControlChangeMatrix.Controls.Add(Me.Tab1_Characteristics)
        Me.TabControlChangeMatrix.Controls.Add(Me.Tab3_Settings)
        Me.TabControlChangeMatrix.Controls.Add(Me.Tab4_Constant)
        Me.TabControlChangeMatrix.Controls.Add(Me.Tab5_DBListing)
        Me.TabControlChangeMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlChangeMatrix.Location = New System.Drawing.Point(0, 0)
        Me.TabControlChangeMatrix.Name = "TabControlChangeMatrix"
        Me.TabControlChangeMatrix.SelectedIndex = 0
        Me.TabControlChangeMatrix.Size = New System.Drawing.Size(484, 282)
        Me.TabControlChangeMatrix.TabIndex = 0
        '
        'Tab1_Characteristics
        '
        Me.Tab1_Characteristics.Controls.Add(Me.gridCharacteristics)
        Me.Tab1_Characteristics.Controls.Add(Me.ToolStripCharacteristic)
        Me.Tab1_Characteristics.Location = New System.Drawing.Point(4, 22)
        Me.Tab1_Characteristics.Name = "Tab1_Characteristics"
        Me.Tab1_Characteristics.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab1_Characteristics.Size = New System.Drawing.Size(476, 256)
        Me.Tab1_Characteristics.TabIndex = 0
        Me.Tab1_Characteristics.Text = "CharacteristicsD"
        Me.Tab1_Characteristics.UseVisualStyleBackColor = True
        '
        'gridCharacteristics
        '
        Me.gridCharacteristics.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.gridCharacteristics.AllowUserToAddRows = False
        Me.gridCharacteristics.AllowUserToDeleteRows = False
        Me.gridCharacteristics.AllowUserToResizeRows = False
        Me.gridCharacteristics.AutoGenerateColumns = False
        Me.gridCharacteristics.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnCharRequired, Me.ColumnValueRequired, Me.ColumnIsRequired, Me.LocationDataGridViewTextBoxColumn1})
        Me.gridCharacteristics.DataSource = Me.BindingSourceCharacteristic
        Me.gridCharacteristics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCharacteristics.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridCharacteristics.Location = New System.Drawing.Point(3, 28)
        Me.gridCharacteristics.MultiSelect = False
        Me.gridCharacteristics.Name = "gridCharacteristics"
        Me.gridCharacteristics.ReadOnly = True
        Me.gridCharacteristics.RowHeadersVisible = False
        Me.gridCharacteristics.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.gridCharacteristics.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCharacteristics.Size = New System.Drawing.Size(470, 225)
        Me.gridCharacteristics.TabIndex = 0
        '
        'ColumnCharRequired
        '
        Me.ColumnCharRequired.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnCharRequired.DataPropertyName = "CharName"
        Me.ColumnCharRequired.HeaderText = "Characteristic D"
        Me.ColumnCharRequired.Name = "ColumnCharRequired"
        Me.ColumnCharRequired.ReadOnly = True
        Me.ColumnCharRequired.Width = 98
        '
        'ColumnValueRequired
        '
        Me.ColumnValueRequired.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnValueRequired.DataPropertyName = "Location"
        Me.ColumnValueRequired.HeaderText = "Value/Value Reference D"
        Me.ColumnValueRequired.Name = "ColumnValueRequired"
        Me.ColumnValueRequired.ReadOnly = True
        '
        'ColumnIsRequired
        '
        Me.ColumnIsRequired.DataPropertyName = "IsRequired"
        Me.ColumnIsRequired.HeaderText = "Required D"
        Me.ColumnIsRequired.Name = "ColumnIsRequired"
        Me.ColumnIsRequired.ReadOnly = True
        Me.ColumnIsRequired.Width = 60
        '
        'LocationDataGridViewTextBoxColumn1
        '
        Me.LocationDataGridViewTextBoxColumn1.DataPropertyName = "Location"
        Me.LocationDataGridViewTextBoxColumn1.HeaderText = "Location"
        Me.LocationDataGridViewTextBoxColumn1.Name = "LocationDataGridViewTextBoxColumn1"
        Me.LocationDataGridViewTextBoxColumn1.ReadOnly = True
        Me.LocationDataGridViewTextBoxColumn1.Visible = False
        Me.LocationDataGridViewTextBoxColumn1.Width = 73
        '
        'BindingSourceCharacteristic
        '
        Me.BindingSourceCharacteristic.DataSource = GetType(BelriRen.frmChangeMatrix.Characteristic)
        Me.BindingSourceCharacteristic.Filter = ""
        '
        'ToolStripCharacteristic
        '
        Me.ToolStripCharacteristic.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ddbtInsert, Me.btRemove})
        Me.ToolStripCharacteristic.Location = New System.Drawing.Point(3, 3)
        Me.ToolStripCharacteristic.Name = "ToolStripCharacteristic"
        Me.ToolStripCharacteristic.Size = New System.Drawing.Size(470, 25)
        Me.ToolStripCharacteristic.TabIndex = 1
        Me.ToolStripCharacteristic.Text = "ToolStrip1"
        '
        'ddbtInsert
        '
        Me.ddbtInsert.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ddbtInsert.Image = CType(resources.GetObject("ddbtInsert.Image"), System.Drawing.Image)
        Me.ddbtInsert.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ddbtInsert.Name = "ddbtInsert"
        Me.ddbtInsert.Size = New System.Drawing.Size(29, 22)
        Me.ddbtInsert.Text = "Insert D"
        '
        'btRemove
        '
        Me.btRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btRemove.Image = CType(resources.GetObject("btRemove.Image"), System.Drawing.Image)
        Me.btRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(23, 22)
        Me.btRemove.Text = "Remove D"
        '
        'Tab3_Settings
        '
        Me.Tab3_Settings.Controls.Add(Me.grpMatrixProperties)
        Me.Tab3_Settings.Location = New System.Drawing.Point(4, 22)
        Me.Tab3_Settings.Name = "Tab3_Settings"
        Me.Tab3_Settings.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab3_Settings.Size = New System.Drawing.Size(476, 256)
        Me.Tab3_Settings.TabIndex = 2
        Me.Tab3_Settings.Text = "SettingsD"
        Me.Tab3_Settings.UseVisualStyleBackColor = True
        '
        'grpMatrixProperties
        '
        Me.grpMatrixProperties.AutoSize = True
        Me.grpMatrixProperties.Controls.Add(Me.tlpSettignsMatrixProperties)
        Me.grpMatrixProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpMatrixProperties.Location = New System.Drawing.Point(3, 3)
        Me.grpMatrixProperties.Name = "grpMatrixProperties"
        Me.grpMatrixProperties.Size = New System.Drawing.Size(470, 250)
        Me.grpMatrixProperties.TabIndex = 0
        Me.grpMatrixProperties.TabStop = False
        Me.grpMatrixProperties.Text = "Matrix Properties D"
        '
        'tlpSettignsMatrixProperties
        '
        Me.tlpSettignsMatrixProperties.AutoSize = True
        Me.tlpSettignsMatrixProperties.ColumnCount = 3
        Me.tlpSettignsMatrixProperties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettignsMatrixProperties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettignsMatrixProperties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.grpDataEntry, 0, 5)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.chkDisplayEmptyColumns, 0, 4)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.chkDisplayEmptyRows, 0, 3)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.chkShowCurrency, 0, 2)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.lblScale, 0, 1)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.numUpDownScale, 1, 1)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.lblSign, 0, 0)
        Me.tlpSettignsMatrixProperties.Controls.Add(Me.cboSign, 1, 0)
        Me.tlpSettignsMatrixProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSettignsMatrixProperties.Location = New System.Drawing.Point(3, 16)
        Me.tlpSettignsMatrixProperties.Name = "tlpSettignsMatrixProperties"
        Me.tlpSettignsMatrixProperties.RowCount = 7
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsMatrixProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettignsMatrixProperties.Size = New System.Drawing.Size(464, 231)
        Me.tlpSettignsMatrixProperties.TabIndex = 0
        '
        'grpDataEntry
        '
        Me.grpDataEntry.AutoSize = True
        Me.grpDataEntry.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpSettignsMatrixProperties.SetColumnSpan(Me.grpDataEntry, 3)
        Me.grpDataEntry.Controls.Add(Me.tlpSettignsDataEntry)
        Me.grpDataEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataEntry.Location = New System.Drawing.Point(3, 125)
        Me.grpDataEntry.Name = "grpDataEntry"
        Me.grpDataEntry.Size = New System.Drawing.Size(458, 115)
        Me.grpDataEntry.TabIndex = 7
        Me.grpDataEntry.TabStop = False
        Me.grpDataEntry.Text = "Data entry D"
        '
        'tlpSettignsDataEntry
        '
        Me.tlpSettignsDataEntry.AutoSize = True
        Me.tlpSettignsDataEntry.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpSettignsDataEntry.ColumnCount = 3
        Me.tlpSettignsDataEntry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettignsDataEntry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettignsDataEntry.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettignsDataEntry.Controls.Add(Me.chkDataEntry, 0, 0)
        Me.tlpSettignsDataEntry.Controls.Add(Me.cboUpdMode, 1, 1)
        Me.tlpSettignsDataEntry.Controls.Add(Me.chkPreparation, 0, 3)
        Me.tlpSettignsDataEntry.Controls.Add(Me.chkPostEmpty, 0, 2)
        Me.tlpSettignsDataEntry.Controls.Add(Me.lblUpdMode, 0, 1)
        Me.tlpSettignsDataEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSettignsDataEntry.Location = New System.Drawing.Point(3, 16)
        Me.tlpSettignsDataEntry.Name = "tlpSettignsDataEntry"
        Me.tlpSettignsDataEntry.RowCount = 4
        Me.tlpSettignsDataEntry.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsDataEntry.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsDataEntry.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsDataEntry.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettignsDataEntry.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpSettignsDataEntry.Size = New System.Drawing.Size(452, 96)
        Me.tlpSettignsDataEntry.TabIndex = 0
        '
        'chkDataEntry
        '
        Me.chkDataEntry.AutoSize = True
        Me.tlpSettignsDataEntry.SetColumnSpan(Me.chkDataEntry, 2)
        Me.chkDataEntry.Location = New System.Drawing.Point(3, 3)
        Me.chkDataEntry.Name = "chkDataEntry"
        Me.chkDataEntry.Size = New System.Drawing.Size(116, 17)
        Me.chkDataEntry.TabIndex = 0
        Me.chkDataEntry.Text = "Data entry matrix D"
        Me.chkDataEntry.UseVisualStyleBackColor = True
        '
        'cboUpdMode
        '
        Me.cboUpdMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboUpdMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUpdMode.Location = New System.Drawing.Point(91, 26)
        Me.cboUpdMode.Name = "cboUpdMode"
        Me.cboUpdMode.Size = New System.Drawing.Size(250, 21)
        Me.cboUpdMode.TabIndex = 2
        '
        'chkPreparation
        '
        Me.chkPreparation.AutoSize = True
        Me.tlpSettignsDataEntry.SetColumnSpan(Me.chkPreparation, 2)
        Me.chkPreparation.Location = New System.Drawing.Point(3, 76)
        Me.chkPreparation.Name = "chkPreparation"
        Me.chkPreparation.Size = New System.Drawing.Size(185, 17)
        Me.chkPreparation.TabIndex = 4
        Me.chkPreparation.Text = "Carry out data entry preparation D"
        Me.chkPreparation.UseVisualStyleBackColor = True
        '
        'chkPostEmpty
        '
        Me.chkPostEmpty.AutoSize = True
        Me.tlpSettignsDataEntry.SetColumnSpan(Me.chkPostEmpty, 2)
        Me.chkPostEmpty.Location = New System.Drawing.Point(3, 53)
        Me.chkPostEmpty.Name = "chkPostEmpty"
        Me.chkPostEmpty.Size = New System.Drawing.Size(137, 17)
        Me.chkPostEmpty.TabIndex = 3
        Me.chkPostEmpty.Text = "Post 0 for empty cells D"
        Me.chkPostEmpty.UseVisualStyleBackColor = True
        '
        'lblUpdMode
        '
        Me.lblUpdMode.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblUpdMode.AutoSize = True
        Me.lblUpdMode.Location = New System.Drawing.Point(3, 30)
        Me.lblUpdMode.Name = "lblUpdMode"
        Me.lblUpdMode.Size = New System.Drawing.Size(82, 13)
        Me.lblUpdMode.TabIndex = 1
        Me.lblUpdMode.Text = "Update mode D"
        '
        'chkDisplayEmptyColumns
        '
        Me.chkDisplayEmptyColumns.AutoSize = True
        Me.tlpSettignsMatrixProperties.SetColumnSpan(Me.chkDisplayEmptyColumns, 2)
        Me.chkDisplayEmptyColumns.Location = New System.Drawing.Point(3, 102)
        Me.chkDisplayEmptyColumns.Name = "chkDisplayEmptyColumns"
        Me.chkDisplayEmptyColumns.Size = New System.Drawing.Size(144, 17)
        Me.chkDisplayEmptyColumns.TabIndex = 6
        Me.chkDisplayEmptyColumns.Text = "Display empty columns D"
        Me.chkDisplayEmptyColumns.UseVisualStyleBackColor = True
        '
        'chkDisplayEmptyRows
        '
        Me.chkDisplayEmptyRows.AutoSize = True
        Me.tlpSettignsMatrixProperties.SetColumnSpan(Me.chkDisplayEmptyRows, 2)
        Me.chkDisplayEmptyRows.Location = New System.Drawing.Point(3, 79)
        Me.chkDisplayEmptyRows.Name = "chkDisplayEmptyRows"
        Me.chkDisplayEmptyRows.Size = New System.Drawing.Size(127, 17)
        Me.chkDisplayEmptyRows.TabIndex = 5
        Me.chkDisplayEmptyRows.Text = "Display empty rows D"
        Me.chkDisplayEmptyRows.UseVisualStyleBackColor = True
        '
        'chkShowCurrency
        '
        Me.chkShowCurrency.AutoSize = True
        Me.tlpSettignsMatrixProperties.SetColumnSpan(Me.chkShowCurrency, 2)
        Me.chkShowCurrency.Location = New System.Drawing.Point(3, 56)
        Me.chkShowCurrency.Name = "chkShowCurrency"
        Me.chkShowCurrency.Size = New System.Drawing.Size(108, 17)
        Me.chkShowCurrency.TabIndex = 4
        Me.chkShowCurrency.Text = "Show currency D"
        Me.chkShowCurrency.UseVisualStyleBackColor = True
        '
        'lblScale
        '
        Me.lblScale.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblScale.AutoSize = True
        Me.lblScale.Location = New System.Drawing.Point(3, 33)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.Size = New System.Drawing.Size(83, 13)
        Me.lblScale.TabIndex = 2
        Me.lblScale.Text = "Scaling factor D"
        '
        'numUpDownScale
        '
        Me.numUpDownScale.AccessibleRole = System.Windows.Forms.AccessibleRole.SpinButton
        Me.numUpDownScale.Location = New System.Drawing.Point(100, 30)
        Me.numUpDownScale.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numUpDownScale.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numUpDownScale.Name = "numUpDownScale"
        Me.numUpDownScale.Size = New System.Drawing.Size(80, 20)
        Me.numUpDownScale.TabIndex = 3
        Me.numUpDownScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numUpDownScale.ThousandsSeparator = True
        Me.numUpDownScale.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblSign
        '
        Me.lblSign.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSign.AutoSize = True
        Me.lblSign.Location = New System.Drawing.Point(3, 7)
        Me.lblSign.Name = "lblSign"
        Me.lblSign.Size = New System.Drawing.Size(91, 13)
        Me.lblSign.TabIndex = 0
        Me.lblSign.Text = "Dr/Cr sign logic D"
        '
        'cboSign
        '
        Me.cboSign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboSign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSign.FormattingEnabled = True
        Me.cboSign.Location = New System.Drawing.Point(100, 3)
        Me.cboSign.Name = "cboSign"
        Me.cboSign.Size = New System.Drawing.Size(180, 21)
        Me.cboSign.TabIndex = 1
        '
        'Tab4_Constant
        '
        Me.Tab4_Constant.Controls.Add(Me.gridConstants)
        Me.Tab4_Constant.Location = New System.Drawing.Point(4, 22)
        Me.Tab4_Constant.Name = "Tab4_Constant"
        Me.Tab4_Constant.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab4_Constant.Size = New System.Drawing.Size(476, 256)
        Me.Tab4_Constant.TabIndex = 3
        Me.Tab4_Constant.Text = "ConstantD"
        Me.Tab4_Constant.UseVisualStyleBackColor = True
        '
        'gridConstants
        '
        Me.gridConstants.AllowUserToAddRows = False
        Me.gridConstants.AllowUserToDeleteRows = False
        Me.gridConstants.AllowUserToResizeColumns = False
        Me.gridConstants.AllowUserToResizeRows = False
        Me.gridConstants.AutoGenerateColumns = False
        Me.gridConstants.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridConstants.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.gridConstants.BackgroundColor = System.Drawing.SystemColors.Window
        Me.gridConstants.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.gridConstants.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.gridConstants.ColumnHeadersVisible = False
        Me.gridConstants.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FixedColumn, Me.CharNameDataGridViewTextBoxColumn, Me.CharIDDataGridViewTextBoxColumn})
        Me.gridConstants.DataSource = Me.BindingSourceConstant
        Me.gridConstants.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridConstants.Location = New System.Drawing.Point(3, 3)
        Me.gridConstants.MultiSelect = False
        Me.gridConstants.Name = "gridConstants"
        Me.gridConstants.RowHeadersVisible = False
        Me.gridConstants.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridConstants.Size = New System.Drawing.Size(470, 250)
        Me.gridConstants.TabIndex = 0
        '
        'FixedColumn
        '
        Me.FixedColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.FixedColumn.DataPropertyName = "IsConstant"
        Me.FixedColumn.HeaderText = "Fixed D"
        Me.FixedColumn.Name = "FixedColumn"
        Me.FixedColumn.Width = 5
        '
        'CharNameDataGridViewTextBoxColumn
        '
        Me.CharNameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CharNameDataGridViewTextBoxColumn.DataPropertyName = "CharName"
        Me.CharNameDataGridViewTextBoxColumn.HeaderText = "CharName"
        Me.CharNameDataGridViewTextBoxColumn.Name = "CharNameDataGridViewTextBoxColumn"
        Me.CharNameDataGridViewTextBoxColumn.ReadOnly = True
        '
        'CharIDDataGridViewTextBoxColumn
        '
        Me.CharIDDataGridViewTextBoxColumn.DataPropertyName = "CharID"
        Me.CharIDDataGridViewTextBoxColumn.HeaderText = "CharID"
        Me.CharIDDataGridViewTextBoxColumn.Name = "CharIDDataGridViewTextBoxColumn"
        Me.CharIDDataGridViewTextBoxColumn.Visible = False
        Me.CharIDDataGridViewTextBoxColumn.Width = 5
        '
        'BindingSourceConstant
        '
        Me.BindingSourceConstant.DataSource = GetType(BelriRen.frmChangeMatrix.Characteristic)
        Me.BindingSourceConstant.Sort = ""
        '
        'Tab5_DBListing
        '
        Me.Tab5_DBListing.Controls.Add(Me.gridDynamic)
        Me.Tab5_DBListing.Controls.Add(Me.chkAddDef)
        Me.Tab5_DBListing.Location = New System.Drawing.Point(4, 22)
        Me.Tab5_DBListing.Name = "Tab5_DBListing"
        Me.Tab5_DBListing.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab5_DBListing.Size = New System.Drawing.Size(476, 256)
        Me.Tab5_DBListing.TabIndex = 4
        Me.Tab5_DBListing.Text = "Database Listing D"
        Me.Tab5_DBListing.UseVisualStyleBackColor = True
        '
        'gridDynamic
        '
        Me.gridDynamic.AllowUserToAddRows = False
        Me.gridDynamic.AllowUserToDeleteRows = False
        Me.gridDynamic.AllowUserToResizeColumns = False
        Me.gridDynamic.AllowUserToResizeRows = False
        Me.gridDynamic.AutoGenerateColumns = False
        Me.gridDynamic.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridDynamic.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.gridDynamic.BackgroundColor = System.Drawing.SystemColors.Window
        Me.gridDynamic.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.gridDynamic.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.gridDynamic.ColumnHeadersVisible = False
        Me.gridDynamic.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IsDynamicColumn, Me.CharNameDataGridViewTextBoxColumn1, Me.CharIDDataGridViewTextBoxColumn1})
        Me.gridDynamic.DataSource = Me.BindingSourceDynamicChars
        Me.gridDynamic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDynamic.Location = New System.Drawing.Point(3, 3)
        Me.gridDynamic.MultiSelect = False
        Me.gridDynamic.Name = "gridDynamic"
        Me.gridDynamic.RowHeadersVisible = False
        Me.gridDynamic.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridDynamic.Size = New System.Drawing.Size(470, 233)
        Me.gridDynamic.TabIndex = 0
        '
        'IsDynamicColumn
        '
        Me.IsDynamicColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IsDynamicColumn.DataPropertyName = "IsDynamic"
        Me.IsDynamicColumn.HeaderText = "IsDynamic D"
        Me.IsDynamicColumn.Name = "IsDynamicColumn"
        Me.IsDynamicColumn.Width = 5
        '
        'CharNameDataGridViewTextBoxColumn1
        '
        Me.CharNameDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CharNameDataGridViewTextBoxColumn1.DataPropertyName = "CharName"
        Me.CharNameDataGridViewTextBoxColumn1.HeaderText = "CharName"
        Me.CharNameDataGridViewTextBoxColumn1.Name = "CharNameDataGridViewTextBoxColumn1"
        Me.CharNameDataGridViewTextBoxColumn1.ReadOnly = True
        '
        'CharIDDataGridViewTextBoxColumn1
        '
        Me.CharIDDataGridViewTextBoxColumn1.DataPropertyName = "CharID"
        Me.CharIDDataGridViewTextBoxColumn1.HeaderText = "CharID"
        Me.CharIDDataGridViewTextBoxColumn1.Name = "CharIDDataGridViewTextBoxColumn1"
        Me.CharIDDataGridViewTextBoxColumn1.Visible = False
        Me.CharIDDataGridViewTextBoxColumn1.Width = 5
        '
        'BindingSourceDynamicChars
        '
        Me.BindingSourceDynamicChars.DataSource = GetType(BelriRen.frmChangeMatrix.Characteristic)
        '
        'chkAddDef
        '
        Me.chkAddDef.AutoSize = True
        Me.chkAddDef.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chkAddDef.Location = New System.Drawing.Point(3, 236)
        Me.chkAddDef.Name = "chkAddDef"
        Me.chkAddDef.Size = New System.Drawing.Size(470, 17)
        Me.chkAddDef.TabIndex = 1
        Me.chkAddDef.Text = "Generate default line D"
        Me.chkAddDef.UseVisualStyleBackColor = True
        '
        'grpValue
        '
        Me.grpValue.AutoSize = True
        Me.grpValue.Controls.Add(Me.RefEditTableLayoutPanel)
        Me.grpValue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpValue.Location = New System.Drawing.Point(0, 282)
        Me.grpValue.Name = "grpValue"
        Me.grpValue.Size = New System.Drawing.Size(484, 51)
        Me.grpValue.TabIndex = 1
        Me.grpValue.TabStop = False
        Me.grpValue.Text = "Current Value D"
        '
        'RefEditTableLayoutPanel
        '
        Me.RefEditTableLayoutPanel.AutoSize = True
        Me.RefEditTableLayoutPanel.ColumnCount = 3
        Me.RefEditTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.RefEditTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RefEditTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.RefEditTableLayoutPanel.Controls.Add(Me.lblLocation, 0, 0)
        Me.RefEditTableLayoutPanel.Controls.Add(Me.cmdConfirm, 2, 0)
        Me.RefEditTableLayoutPanel.Controls.Add(Me.RefEdit, 1, 0)
        Me.RefEditTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefEditTableLayoutPanel.Location = New System.Drawing.Point(3, 16)
        Me.RefEditTableLayoutPanel.Name = "RefEditTableLayoutPanel"
        Me.RefEditTableLayoutPanel.RowCount = 1
        Me.RefEditTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.RefEditTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.RefEditTableLayoutPanel.Size = New System.Drawing.Size(478, 32)
        Me.RefEditTableLayoutPanel.TabIndex = 1
        '
        'lblLocation
        '
        Me.lblLocation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocation.AutoSize = True
        Me.lblLocation.Location = New System.Drawing.Point(3, 9)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(136, 13)
        Me.lblLocation.TabIndex = 0
        Me.lblLocation.Text = "Value / Value Reference D"
        '
        'cmdConfirm
        '
        Me.cmdConfirm.AutoSize = True
        Me.cmdConfirm.Location = New System.Drawing.Point(405, 3)
        Me.cmdConfirm.Name = "cmdConfirm"
        Me.cmdConfirm.Size = New System.Drawing.Size(70, 23)
        Me.cmdConfirm.TabIndex = 2
        Me.cmdConfirm.Text = "Confirm D"
        Me.cmdConfirm.UseVisualStyleBackColor = True
        '
        'RefEdit
        '
        Me.RefEdit.Address = ""
        Me.RefEdit.AutoSize = True
        Me.RefEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefEdit.Location = New System.Drawing.Point(145, 3)
        Me.RefEdit.Name = "RefEdit"
        Me.RefEdit.Size = New System.Drawing.Size(254, 26)
        Me.RefEdit.TabIndex = 1
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn15.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn15.HeaderText = "Characteristic D"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.ReadOnly = True
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn16.DataPropertyName = "Location"
        Me.DataGridViewTextBoxColumn16.HeaderText = "Value/Value Reference D"
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        Me.DataGridViewTextBoxColumn16.ReadOnly = True
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn17.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn17.HeaderText = "Characteristic D"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.ReadOnly = True
        Me.DataGridViewTextBoxColumn17.Visible = False
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn18.DataPropertyName = "Location"
        Me.DataGridViewTextBoxColumn18.HeaderText = "Value/Value Reference D"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn19.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn19.HeaderText = "Name D"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.ReadOnly = True
        Me.DataGridViewTextBoxColumn19.Visible = False
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn20.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn20.HeaderText = "Name D"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn20.ReadOnly = True
        Me.DataGridViewTextBoxColumn20.Visible = False
        '
        'DataGridViewTextBoxColumn21
        '
        Me.DataGridViewTextBoxColumn21.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn21.DataPropertyName = "Location"
        Me.DataGridViewTextBoxColumn21.HeaderText = "Location"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        Me.DataGridViewTextBoxColumn21.ReadOnly = True
        Me.DataGridViewTextBoxColumn21.Visible = False
        '
        'DataGridViewTextBoxColumn22
        '
        Me.DataGridViewTextBoxColumn22.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn22.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn22.HeaderText = "Characteristic D"
        Me.DataGridViewTextBoxColumn22.Name = "DataGridViewTextBoxColumn22"
        Me.DataGridViewTextBoxColumn22.ReadOnly = True
        Me.DataGridViewTextBoxColumn22.Visible = False
        '
        'DataGridViewTextBoxColumn23
        '
        Me.DataGridViewTextBoxColumn23.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn23.DataPropertyName = "Location"
        Me.DataGridViewTextBoxColumn23.HeaderText = "Value/Value Reference D"
        Me.DataGridViewTextBoxColumn23.Name = "DataGridViewTextBoxColumn23"
        Me.DataGridViewTextBoxColumn23.ReadOnly = True
        '
        'DataGridViewTextBoxColumn24
        '
        Me.DataGridViewTextBoxColumn24.DataPropertyName = "CharID"
        Me.DataGridViewTextBoxColumn24.HeaderText = "Dummy"
        Me.DataGridViewTextBoxColumn24.Name = "DataGridViewTextBoxColumn24"
        Me.DataGridViewTextBoxColumn24.Visible = False
        Me.DataGridViewTextBoxColumn24.Width = 67
        '
        'DataGridViewTextBoxColumn25
        '
        Me.DataGridViewTextBoxColumn25.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn25.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn25.Name = "DataGridViewTextBoxColumn25"
        Me.DataGridViewTextBoxColumn25.Visible = False
        Me.DataGridViewTextBoxColumn25.Width = 60
        '
        'DataGridViewTextBoxColumn26
        '
        Me.DataGridViewTextBoxColumn26.DataPropertyName = "ID"
        Me.DataGridViewTextBoxColumn26.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn26.Name = "DataGridViewTextBoxColumn26"
        Me.DataGridViewTextBoxColumn26.Width = 43
        '
        'DataGridViewTextBoxColumn27
        '
        Me.DataGridViewTextBoxColumn27.DataPropertyName = "Value"
        Me.DataGridViewTextBoxColumn27.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn27.Name = "DataGridViewTextBoxColumn27"
        Me.DataGridViewTextBoxColumn27.Width = 59
        '
        'DataGridViewTextBoxColumn28
        '
        Me.DataGridViewTextBoxColumn28.DataPropertyName = "Location"
        Me.DataGridViewTextBoxColumn28.HeaderText = "Location"
        Me.DataGridViewTextBoxColumn28.Name = "DataGridViewTextBoxColumn28"
        Me.DataGridViewTextBoxColumn28.Width = 73
        '
        'DataGridViewTextBoxColumn29
        '
        Me.DataGridViewTextBoxColumn29.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn29.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn29.HeaderText = "Name D"
        Me.DataGridViewTextBoxColumn29.Name = "DataGridViewTextBoxColumn29"
        Me.DataGridViewTextBoxColumn29.ReadOnly = True
        '
        'DataGridViewTextBoxColumn30
        '
        Me.DataGridViewTextBoxColumn30.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn30.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn30.HeaderText = "Name D"
        Me.DataGridViewTextBoxColumn30.Name = "DataGridViewTextBoxColumn30"
        Me.DataGridViewTextBoxColumn30.ReadOnly = True
        '
        'frmChangeMatrix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 362)
        Me.Controls.Add(Me.TabControlChangeMatrix)
        Me.Controls.Add(Me.grpValue)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Name = "frmChangeMatrix"
        Me.ShowInTaskbar = False
        Me.Text = "Define Output Matrix D"
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.TabControlChangeMatrix.ResumeLayout(False)
        Me.Tab1_Characteristics.ResumeLayout(False)
        Me.Tab1_Characteristics.PerformLayout()
        CType(Me.gridCharacteristics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceCharacteristic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripCharacteristic.ResumeLayout(False)
        Me.ToolStripCharacteristic.PerformLayout()
        Me.Tab3_Settings.ResumeLayout(False)
        Me.Tab3_Settings.PerformLayout()
        Me.grpMatrixProperties.ResumeLayout(False)
        Me.grpMatrixProperties.PerformLayout()
        Me.tlpSettignsMatrixProperties.ResumeLayout(False)
        Me.tlpSettignsMatrixProperties.PerformLayout()
        Me.grpDataEntry.ResumeLayout(False)
        Me.grpDataEntry.PerformLayout()
        Me.tlpSettignsDataEntry.ResumeLayout(False)
        Me.tlpSettignsDataEntry.PerformLayout()
        CType(Me.numUpDownScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab4_Constant.ResumeLayout(False)
        CType(Me.gridConstants, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceConstant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab5_DBListing.ResumeLayout(False)
        Me.Tab5_DBListing.PerformLayout()
        CType(Me.gridDynamic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDynamicChars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpValue.ResumeLayout(False)
        Me.grpValue.PerformLayout()
        Me.RefEditTableLayoutPanel.ResumeLayout(False)
        Me.RefEditTableLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsCharDynamicDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsCharDynamicDataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameColumnC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameColumnDL As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents numUpDownScale As System.Windows.Forms.NumericUpDown
    Private WithEvents ddbtInsert As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents ToolStripCharacteristic As System.Windows.Forms.ToolStrip
    Private WithEvents gridCharacteristics As System.Windows.Forms.DataGridView
    Private WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents cmdSave As System.Windows.Forms.Button
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents TabControlChangeMatrix As System.Windows.Forms.TabControl
    Private WithEvents Tab1_Characteristics As System.Windows.Forms.TabPage
    Private WithEvents Tab3_Settings As System.Windows.Forms.TabPage
    Private WithEvents Tab4_Constant As System.Windows.Forms.TabPage
    Private WithEvents Tab5_DBListing As System.Windows.Forms.TabPage
    Private WithEvents lblLocation As System.Windows.Forms.Label
    Private WithEvents BindingSourceCharacteristic As System.Windows.Forms.BindingSource
    Private WithEvents RefEditTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents RefEdit As BelriRen.CRefEdit
    Private WithEvents cmdConfirm As System.Windows.Forms.Button
    Private WithEvents chkAddDef As System.Windows.Forms.CheckBox
    Private WithEvents BindingSourceConstant As System.Windows.Forms.BindingSource
    Private WithEvents BindingSourceDynamicChars As System.Windows.Forms.BindingSource
    Private WithEvents gridConstants As System.Windows.Forms.DataGridView
    Private WithEvents gridDynamic As System.Windows.Forms.DataGridView
    Private WithEvents DataGridViewTextBoxColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn19 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn20 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn27 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn28 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn29 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn30 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents FixedColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private WithEvents CharNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents CharIDDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents IsDynamicColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private WithEvents CharNameDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents CharIDDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents grpMatrixProperties As System.Windows.Forms.GroupBox
    Private WithEvents tlpSettignsMatrixProperties As System.Windows.Forms.TableLayoutPanel
    Private WithEvents grpDataEntry As System.Windows.Forms.GroupBox
    Private WithEvents tlpSettignsDataEntry As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkDataEntry As System.Windows.Forms.CheckBox
    Private WithEvents cboUpdMode As System.Windows.Forms.ComboBox
    Private WithEvents chkPreparation As System.Windows.Forms.CheckBox
    Private WithEvents chkPostEmpty As System.Windows.Forms.CheckBox
    Private WithEvents lblUpdMode As System.Windows.Forms.Label
    Private WithEvents chkDisplayEmptyColumns As System.Windows.Forms.CheckBox
    Private WithEvents chkDisplayEmptyRows As System.Windows.Forms.CheckBox
    Private WithEvents chkShowCurrency As System.Windows.Forms.CheckBox
    Private WithEvents lblScale As System.Windows.Forms.Label
    Private WithEvents lblSign As System.Windows.Forms.Label
    Private WithEvents cboSign As System.Windows.Forms.ComboBox
    Private WithEvents grpValue As System.Windows.Forms.GroupBox
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents btRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnCharRequired As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnValueRequired As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnIsRequired As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LocationDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
