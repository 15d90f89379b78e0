<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPivot
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private WithEvents cboChartType As System.Windows.Forms.ComboBox
    Private WithEvents cboSign As System.Windows.Forms.ComboBox
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents chk3D As System.Windows.Forms.CheckBox
    Private WithEvents chkPivotChart As System.Windows.Forms.CheckBox
    Private WithEvents inpPVTName As System.Windows.Forms.TextBox
    Private WithEvents lblChartType As System.Windows.Forms.Label
    Private WithEvents lblPVTName As System.Windows.Forms.Label
    Private WithEvents lblSign As System.Windows.Forms.Label
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents tabPivot As System.Windows.Forms.TabControl
    Private WithEvents TabPage1_Chars As System.Windows.Forms.TabPage
    Private WithEvents TabPage2_Settings As System.Windows.Forms.TabPage
    Private WithEvents gridChar As System.Windows.Forms.DataGridView
    Private WithEvents CharDataBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents tlpSettings As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents OptionsDataBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents ToolStripCharacteristics As System.Windows.Forms.ToolStrip
    Private WithEvents btRemove As System.Windows.Forms.ToolStripButton
    Private WithEvents ddbtInsert As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnIcon As System.Windows.Forms.DataGridViewImageColumn
    Private WithEvents ColumnCharDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnButton As System.Windows.Forms.DataGridViewButtonColumn
    Private WithEvents ColumnDisplayedValueId As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnDisplayedValueDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnUsageType As System.Windows.Forms.DataGridViewComboBoxColumn
    Private WithEvents ColumnPosition As System.Windows.Forms.DataGridViewComboBoxColumn

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPivot))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chk3D = New System.Windows.Forms.CheckBox()
        Me.OptionsDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cboChartType = New System.Windows.Forms.ComboBox()
        Me.chkPivotChart = New System.Windows.Forms.CheckBox()
        Me.inpPVTName = New System.Windows.Forms.TextBox()
        Me.cboSign = New System.Windows.Forms.ComboBox()
        Me.lblChartType = New System.Windows.Forms.Label()
        Me.lblPVTName = New System.Windows.Forms.Label()
        Me.lblSign = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tabPivot = New System.Windows.Forms.TabControl()
        Me.TabPage1_Chars = New System.Windows.Forms.TabPage()
        Me.gridChar = New System.Windows.Forms.DataGridView()
        Me.ColumnIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ColumnCharDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnButton = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.ColumnDisplayedValueId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDisplayedValueDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnUsageType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnPosition = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.CharDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStripCharacteristics = New System.Windows.Forms.ToolStrip()
        Me.ddbtInsert = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btRemove = New System.Windows.Forms.ToolStripButton()
        Me.TabPage2_Settings = New System.Windows.Forms.TabPage()
        Me.tlpSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.OptionsDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPivot.SuspendLayout()
        Me.TabPage1_Chars.SuspendLayout()
        CType(Me.gridChar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CharDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStripCharacteristics.SuspendLayout()
        Me.TabPage2_Settings.SuspendLayout()
        Me.tlpSettings.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'chk3D
        '
        Me.chk3D.AutoSize = True
        Me.tlpSettings.SetColumnSpan(Me.chk3D, 2)
        Me.chk3D.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.OptionsDataBindingSource, "Is3d", True))
        Me.chk3D.Enabled = False
        Me.chk3D.Location = New System.Drawing.Point(3, 106)
        Me.chk3D.Name = "chk3D"
        Me.chk3D.Size = New System.Drawing.Size(101, 17)
        Me.chk3D.TabIndex = 7
        Me.chk3D.Text = "3-dimensional D"
        '
        'OptionsDataBindingSource
        '
        Me.OptionsDataBindingSource.AllowNew = False
        Me.OptionsDataBindingSource.DataSource = GetType(frmPivot.OptionsData)
        '
        'cboChartType
        '
        Me.cboChartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChartType.Enabled = False
        Me.cboChartType.Location = New System.Drawing.Point(93, 79)
        Me.cboChartType.Name = "cboChartType"
        Me.cboChartType.Size = New System.Drawing.Size(225, 21)
        Me.cboChartType.TabIndex = 6
        '
        'chkPivotChart
        '
        Me.chkPivotChart.AutoSize = True
        Me.tlpSettings.SetColumnSpan(Me.chkPivotChart, 2)
        Me.chkPivotChart.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.OptionsDataBindingSource, "IsChart", True))
        Me.chkPivotChart.Location = New System.Drawing.Point(3, 56)
        Me.chkPivotChart.Name = "chkPivotChart"
        Me.chkPivotChart.Size = New System.Drawing.Size(88, 17)
        Me.chkPivotChart.TabIndex = 4
        Me.chkPivotChart.Text = "Pivot chart D"
        '
        'inpPVTName
        '
        Me.inpPVTName.AcceptsReturn = True
        Me.inpPVTName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.OptionsDataBindingSource, "PivotName", True))
        Me.inpPVTName.Location = New System.Drawing.Point(93, 3)
        Me.inpPVTName.MaxLength = 0
        Me.inpPVTName.Name = "inpPVTName"
        Me.inpPVTName.Size = New System.Drawing.Size(225, 20)
        Me.inpPVTName.TabIndex = 1
        '
        'cboSign
        '
        Me.cboSign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSign.Location = New System.Drawing.Point(93, 29)
        Me.cboSign.Name = "cboSign"
        Me.cboSign.Size = New System.Drawing.Size(225, 21)
        Me.cboSign.TabIndex = 3
        '
        'lblChartType
        '
        Me.lblChartType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblChartType.AutoSize = True
        Me.lblChartType.Enabled = False
        Me.lblChartType.Location = New System.Drawing.Point(3, 83)
        Me.lblChartType.Name = "lblChartType"
        Me.lblChartType.Size = New System.Drawing.Size(81, 13)
        Me.lblChartType.TabIndex = 5
        Me.lblChartType.Text = "Type of chart D"
        '
        'lblPVTName
        '
        Me.lblPVTName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPVTName.AutoSize = True
        Me.lblPVTName.Location = New System.Drawing.Point(3, 6)
        Me.lblPVTName.Name = "lblPVTName"
        Me.lblPVTName.Size = New System.Drawing.Size(71, 13)
        Me.lblPVTName.TabIndex = 0
        Me.lblPVTName.Text = "Pivot name D"
        '
        'lblSign
        '
        Me.lblSign.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSign.AutoSize = True
        Me.lblSign.Location = New System.Drawing.Point(3, 33)
        Me.lblSign.Name = "lblSign"
        Me.lblSign.Size = New System.Drawing.Size(84, 13)
        Me.lblSign.TabIndex = 2
        Me.lblSign.Text = "Sign Handling D"
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(411, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.Location = New System.Drawing.Point(335, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK D"
        '
        'tabPivot
        '
        Me.tabPivot.Controls.Add(Me.TabPage1_Chars)
        Me.tabPivot.Controls.Add(Me.TabPage2_Settings)
        Me.tabPivot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPivot.Location = New System.Drawing.Point(0, 0)
        Me.tabPivot.Name = "tabPivot"
        Me.tabPivot.SelectedIndex = 0
        Me.tabPivot.Size = New System.Drawing.Size(484, 283)
        Me.tabPivot.TabIndex = 0
        '
        'TabPage1_Chars
        '
        Me.TabPage1_Chars.Controls.Add(Me.gridChar)
        Me.TabPage1_Chars.Controls.Add(Me.ToolStripCharacteristics)
        Me.TabPage1_Chars.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1_Chars.Name = "TabPage1_Chars"
        Me.TabPage1_Chars.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1_Chars.Size = New System.Drawing.Size(476, 257)
        Me.TabPage1_Chars.TabIndex = 0
        Me.TabPage1_Chars.Text = "Characteristics D"
        '
        'gridChar
        '
        Me.gridChar.AllowUserToAddRows = False
        Me.gridChar.AllowUserToDeleteRows = False
        Me.gridChar.AllowUserToResizeRows = False
        Me.gridChar.AutoGenerateColumns = False
        Me.gridChar.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnIcon, Me.ColumnCharDesc, Me.ColumnButton, Me.ColumnDisplayedValueId, Me.ColumnDisplayedValueDesc, Me.ColumnUsageType, Me.ColumnPosition})
        Me.gridChar.DataSource = Me.CharDataBindingSource
        Me.gridChar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridChar.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridChar.Location = New System.Drawing.Point(3, 28)
        Me.gridChar.MultiSelect = False
        Me.gridChar.Name = "gridChar"
        Me.gridChar.RowHeadersVisible = False
        Me.gridChar.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridChar.Size = New System.Drawing.Size(470, 226)
        Me.gridChar.TabIndex = 0
        '
        'ColumnIcon
        '
        Me.ColumnIcon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.ColumnIcon.DataPropertyName = "Icon"
        Me.ColumnIcon.HeaderText = "Origin of data D"
        Me.ColumnIcon.MinimumWidth = 20
        Me.ColumnIcon.Name = "ColumnIcon"
        Me.ColumnIcon.ReadOnly = True
        Me.ColumnIcon.Width = 20
        '
        'ColumnCharDesc
        '
        Me.ColumnCharDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnCharDesc.DataPropertyName = "CharDesc"
        Me.ColumnCharDesc.HeaderText = "Characteristic D"
        Me.ColumnCharDesc.Name = "ColumnCharDesc"
        Me.ColumnCharDesc.ReadOnly = True
        Me.ColumnCharDesc.Width = 107
        '
        'ColumnButton
        '
        Me.ColumnButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.ColumnButton.HeaderText = "Value D"
        Me.ColumnButton.Name = "ColumnButton"
        Me.ColumnButton.ReadOnly = True
        Me.ColumnButton.Text = "..."
        Me.ColumnButton.UseColumnTextForButtonValue = True
        Me.ColumnButton.Width = 5
        '
        'ColumnDisplayedValueId
        '
        Me.ColumnDisplayedValueId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnDisplayedValueId.DataPropertyName = "ValueId"
        Me.ColumnDisplayedValueId.HeaderText = "Value ID D"
        Me.ColumnDisplayedValueId.MinimumWidth = 50
        Me.ColumnDisplayedValueId.Name = "ColumnDisplayedValueId"
        Me.ColumnDisplayedValueId.ReadOnly = True
        '
        'ColumnDisplayedValueDesc
        '
        Me.ColumnDisplayedValueDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnDisplayedValueDesc.DataPropertyName = "ValueDesc"
        Me.ColumnDisplayedValueDesc.HeaderText = "Long text D"
        Me.ColumnDisplayedValueDesc.Name = "ColumnDisplayedValueDesc"
        Me.ColumnDisplayedValueDesc.ReadOnly = True
        Me.ColumnDisplayedValueDesc.Width = 87
        '
        'ColumnUsageType
        '
        Me.ColumnUsageType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnUsageType.DataPropertyName = "UsageType"
        Me.ColumnUsageType.HeaderText = "Usage D"
        Me.ColumnUsageType.Name = "ColumnUsageType"
        Me.ColumnUsageType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnUsageType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColumnUsageType.Width = 74
        '
        'ColumnPosition
        '
        Me.ColumnPosition.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnPosition.DataPropertyName = "Position"
        Me.ColumnPosition.HeaderText = "Position D"
        Me.ColumnPosition.Name = "ColumnPosition"
        Me.ColumnPosition.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnPosition.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColumnPosition.Width = 80
        '
        'CharDataBindingSource
        '
        Me.CharDataBindingSource.AllowNew = False
        Me.CharDataBindingSource.DataSource = GetType(frmPivot.CPivotChar)
        '
        'ToolStripCharacteristics
        '
        Me.ToolStripCharacteristics.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ddbtInsert, Me.btRemove})
        Me.ToolStripCharacteristics.Location = New System.Drawing.Point(3, 3)
        Me.ToolStripCharacteristics.Name = "ToolStripCharacteristics"
        Me.ToolStripCharacteristics.Size = New System.Drawing.Size(470, 25)
        Me.ToolStripCharacteristics.TabIndex = 0
        Me.ToolStripCharacteristics.Text = "ToolStripButtons"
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
        'TabPage2_Settings
        '
        Me.TabPage2_Settings.Controls.Add(Me.tlpSettings)
        Me.TabPage2_Settings.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2_Settings.Name = "TabPage2_Settings"
        Me.TabPage2_Settings.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2_Settings.Size = New System.Drawing.Size(476, 257)
        Me.TabPage2_Settings.TabIndex = 1
        Me.TabPage2_Settings.Text = "Settings D"
        '
        'tlpSettings
        '
        Me.tlpSettings.AutoSize = True
        Me.tlpSettings.ColumnCount = 3
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.Controls.Add(Me.chk3D, 0, 4)
        Me.tlpSettings.Controls.Add(Me.inpPVTName, 1, 0)
        Me.tlpSettings.Controls.Add(Me.chkPivotChart, 0, 2)
        Me.tlpSettings.Controls.Add(Me.cboChartType, 1, 3)
        Me.tlpSettings.Controls.Add(Me.lblChartType, 0, 3)
        Me.tlpSettings.Controls.Add(Me.cboSign, 1, 1)
        Me.tlpSettings.Controls.Add(Me.lblPVTName, 0, 0)
        Me.tlpSettings.Controls.Add(Me.lblSign, 0, 1)
        Me.tlpSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSettings.Location = New System.Drawing.Point(3, 3)
        Me.tlpSettings.Name = "tlpSettings"
        Me.tlpSettings.RowCount = 6
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.Size = New System.Drawing.Size(470, 251)
        Me.tlpSettings.TabIndex = 0
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 3
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpButtons.Controls.Add(Me.cmdOK, 1, 0)
        Me.tlpButtons.Controls.Add(Me.cmdCancel, 2, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpButtons.Location = New System.Drawing.Point(0, 283)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(484, 29)
        Me.tlpButtons.TabIndex = 1
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "CharDesc"
        Me.DataGridViewTextBoxColumn1.HeaderText = "CharDesc"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "DisplayedValueId"
        Me.DataGridViewTextBoxColumn2.HeaderText = "DisplayedValueId"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "DisplayedValueDesc"
        Me.DataGridViewTextBoxColumn3.HeaderText = "DisplayedValueDesc"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'frmPivot
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 312)
        Me.Controls.Add(Me.tabPivot)
        Me.Controls.Add(Me.tlpButtons)
        Me.Location = New System.Drawing.Point(267, 109)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPivot"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pivot Table D"
        CType(Me.OptionsDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPivot.ResumeLayout(False)
        Me.TabPage1_Chars.ResumeLayout(False)
        Me.TabPage1_Chars.PerformLayout()
        CType(Me.gridChar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CharDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripCharacteristics.ResumeLayout(False)
        Me.ToolStripCharacteristics.PerformLayout()
        Me.TabPage2_Settings.ResumeLayout(False)
        Me.TabPage2_Settings.PerformLayout()
        Me.tlpSettings.ResumeLayout(False)
        Me.tlpSettings.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
