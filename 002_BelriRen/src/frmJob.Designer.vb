<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJob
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblCharid As System.Windows.Forms.Label
	Public WithEvents inpName As System.Windows.Forms.TextBox
	Public WithEvents lblJobId As System.Windows.Forms.Label
	Public WithEvents lblResume As System.Windows.Forms.Label
	Public WithEvents inpTo As System.Windows.Forms.TextBox
	Public WithEvents inpFrom As System.Windows.Forms.TextBox
	Public WithEvents cboSheets As System.Windows.Forms.ComboBox
	Public WithEvents inpMacro As System.Windows.Forms.TextBox
	Public WithEvents cboOperation As System.Windows.Forms.ComboBox
	Public WithEvents inpTarget As System.Windows.Forms.TextBox
	Public WithEvents lblFrom As System.Windows.Forms.Label
	Public WithEvents lblTo As System.Windows.Forms.Label
	Public WithEvents lblPages As System.Windows.Forms.Label
	Public WithEvents lblSheets As System.Windows.Forms.Label
	Public WithEvents lblTarget As System.Windows.Forms.Label
	Public WithEvents lblMacro As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdNext As System.Windows.Forms.Button
    Public WithEvents cmdBack As System.Windows.Forms.Button
    Public WithEvents _cboDependency_3 As System.Windows.Forms.ComboBox
    Public WithEvents _cboDependency_2 As System.Windows.Forms.ComboBox
    Public WithEvents _cboDependency_1 As System.Windows.Forms.ComboBox
    Public WithEvents _cboDependency_0 As System.Windows.Forms.ComboBox
    Public WithEvents _lblDependency_3 As System.Windows.Forms.Label
    Public WithEvents _lblDependency_2 As System.Windows.Forms.Label
    Public WithEvents _lblDependency_1 As System.Windows.Forms.Label
    Public WithEvents _lblDependency_0 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.BindingSourceValues = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourceSummary = New System.Windows.Forms.BindingSource(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.CWizardPages1 = New CWizardPages()
        Me.TabPageCharId = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.optAttributes = New System.Windows.Forms.RadioButton()
        Me.cboChar = New System.Windows.Forms.ComboBox()
        Me.optSets = New System.Windows.Forms.RadioButton()
        Me.lblSelectCharID = New System.Windows.Forms.Label()
        Me.optHierarchy = New System.Windows.Forms.RadioButton()
        Me.lblCharid = New System.Windows.Forms.Label()
        Me.optSingleValues = New System.Windows.Forms.RadioButton()
        Me.TabPageCharVal = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me._cboDependency_3 = New System.Windows.Forms.ComboBox()
        Me._lblDependency_0 = New System.Windows.Forms.Label()
        Me._cboDependency_2 = New System.Windows.Forms.ComboBox()
        Me._cboDependency_0 = New System.Windows.Forms.ComboBox()
        Me._lblDependency_3 = New System.Windows.Forms.Label()
        Me._cboDependency_1 = New System.Windows.Forms.ComboBox()
        Me._lblDependency_1 = New System.Windows.Forms.Label()
        Me._lblDependency_2 = New System.Windows.Forms.Label()
        Me.gridValues = New System.Windows.Forms.DataGridView()
        Me.ValueIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueDescDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPageAction = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.inpFrom = New System.Windows.Forms.TextBox()
        Me.inpTo = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.cboOperation = New System.Windows.Forms.ComboBox()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.cboSheets = New System.Windows.Forms.ComboBox()
        Me.lblMacro = New System.Windows.Forms.Label()
        Me.lblPages = New System.Windows.Forms.Label()
        Me.inpMacro = New System.Windows.Forms.TextBox()
        Me.lblSheets = New System.Windows.Forms.Label()
        Me.inpTarget = New System.Windows.Forms.TextBox()
        Me.TabPageSummary = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblJobId = New System.Windows.Forms.Label()
        Me.inpName = New System.Windows.Forms.TextBox()
        Me.lblResume = New System.Windows.Forms.Label()
        Me.gridSummary = New System.Windows.Forms.DataGridView()
        Me.ValueIdDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueDescDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceDependencies = New System.Windows.Forms.BindingSource(Me.components)
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.BindingSourceValues, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CWizardPages1.SuspendLayout()
        Me.TabPageCharId.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabPageCharVal.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.gridValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageAction.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TabPageSummary.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.gridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDependencies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(387, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdNext
        '
        Me.cmdNext.AutoSize = True
        Me.cmdNext.Location = New System.Drawing.Point(290, 3)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(70, 23)
        Me.cmdNext.TabIndex = 1
        Me.cmdNext.Text = "Next D"
        '
        'cmdBack
        '
        Me.cmdBack.AutoSize = True
        Me.cmdBack.Location = New System.Drawing.Point(214, 3)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(70, 23)
        Me.cmdBack.TabIndex = 0
        Me.cmdBack.Text = "Back D"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 5
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 90.90909!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 9.090909!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.cmdCancel, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdNext, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdBack, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 367)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(461, 29)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'BindingSourceValues
        '
        Me.BindingSourceValues.DataSource = GetType(frmJob.CValueData)
        '
        'BindingSourceSummary
        '
        Me.BindingSourceSummary.DataSource = GetType(frmJob.CValueData)
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.ErrorProvider1.ContainerControl = Me
        '
        'CWizardPages1
        '
        Me.CWizardPages1.Controls.Add(Me.TabPageCharId)
        Me.CWizardPages1.Controls.Add(Me.TabPageCharVal)
        Me.CWizardPages1.Controls.Add(Me.TabPageAction)
        Me.CWizardPages1.Controls.Add(Me.TabPageSummary)
        Me.CWizardPages1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CWizardPages1.Location = New System.Drawing.Point(0, 0)
        Me.CWizardPages1.Name = "CWizardPages1"
        Me.CWizardPages1.SelectedIndex = 0
        Me.CWizardPages1.Size = New System.Drawing.Size(461, 367)
        Me.CWizardPages1.TabIndex = 0
        '
        'TabPageCharId
        '
        Me.TabPageCharId.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPageCharId.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCharId.Name = "TabPageCharId"
        Me.TabPageCharId.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCharId.Size = New System.Drawing.Size(453, 341)
        Me.TabPageCharId.TabIndex = 0
        Me.TabPageCharId.Text = "CharId"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.optAttributes, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.cboChar, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.optSets, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSelectCharID, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.optHierarchy, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCharid, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.optSingleValues, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(447, 335)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'optAttributes
        '
        Me.optAttributes.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.optAttributes, 2)
        Me.optAttributes.Location = New System.Drawing.Point(3, 112)
        Me.optAttributes.Name = "optAttributes"
        Me.optAttributes.Size = New System.Drawing.Size(62, 17)
        Me.optAttributes.TabIndex = 6
        Me.optAttributes.TabStop = True
        Me.optAttributes.Text = "Option1"
        '
        'cboChar
        '
        Me.cboChar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChar.Location = New System.Drawing.Point(48, 16)
        Me.cboChar.Name = "cboChar"
        Me.cboChar.Size = New System.Drawing.Size(200, 21)
        Me.cboChar.TabIndex = 2
        '
        'optSets
        '
        Me.optSets.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.optSets, 2)
        Me.optSets.Location = New System.Drawing.Point(3, 89)
        Me.optSets.Name = "optSets"
        Me.optSets.Size = New System.Drawing.Size(62, 17)
        Me.optSets.TabIndex = 5
        Me.optSets.TabStop = True
        Me.optSets.Text = "Option2"
        '
        'lblSelectCharID
        '
        Me.lblSelectCharID.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblSelectCharID, 2)
        Me.lblSelectCharID.Location = New System.Drawing.Point(3, 0)
        Me.lblSelectCharID.Name = "lblSelectCharID"
        Me.lblSelectCharID.Size = New System.Drawing.Size(39, 13)
        Me.lblSelectCharID.TabIndex = 0
        Me.lblSelectCharID.Text = "Label1"
        '
        'optHierarchy
        '
        Me.optHierarchy.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.optHierarchy, 2)
        Me.optHierarchy.Location = New System.Drawing.Point(3, 66)
        Me.optHierarchy.Name = "optHierarchy"
        Me.optHierarchy.Size = New System.Drawing.Size(62, 17)
        Me.optHierarchy.TabIndex = 4
        Me.optHierarchy.TabStop = True
        Me.optHierarchy.Text = "Option1"
        '
        'lblCharid
        '
        Me.lblCharid.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblCharid.AutoSize = True
        Me.lblCharid.Location = New System.Drawing.Point(3, 20)
        Me.lblCharid.Name = "lblCharid"
        Me.lblCharid.Size = New System.Drawing.Size(39, 13)
        Me.lblCharid.TabIndex = 1
        Me.lblCharid.Text = "Label1"
        '
        'optSingleValues
        '
        Me.optSingleValues.AutoSize = True
        Me.optSingleValues.Checked = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.optSingleValues, 2)
        Me.optSingleValues.Location = New System.Drawing.Point(3, 43)
        Me.optSingleValues.Name = "optSingleValues"
        Me.optSingleValues.Size = New System.Drawing.Size(62, 17)
        Me.optSingleValues.TabIndex = 3
        Me.optSingleValues.TabStop = True
        Me.optSingleValues.Text = "Option1"
        '
        'TabPageCharVal
        '
        Me.TabPageCharVal.Controls.Add(Me.TableLayoutPanel3)
        Me.TabPageCharVal.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCharVal.Name = "TabPageCharVal"
        Me.TabPageCharVal.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCharVal.Size = New System.Drawing.Size(453, 339)
        Me.TabPageCharVal.TabIndex = 1
        Me.TabPageCharVal.Text = "CharVal"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me._cboDependency_3, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me._lblDependency_0, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me._cboDependency_2, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me._cboDependency_0, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me._lblDependency_3, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me._cboDependency_1, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me._lblDependency_1, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me._lblDependency_2, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.gridValues, 0, 4)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(447, 333)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        '_cboDependency_3
        '
        Me._cboDependency_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboDependency_3.Location = New System.Drawing.Point(48, 84)
        Me._cboDependency_3.Name = "_cboDependency_3"
        Me._cboDependency_3.Size = New System.Drawing.Size(121, 21)
        Me._cboDependency_3.TabIndex = 7
        Me._cboDependency_3.Visible = False
        '
        '_lblDependency_0
        '
        Me._lblDependency_0.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me._lblDependency_0.AutoSize = True
        Me._lblDependency_0.Location = New System.Drawing.Point(3, 7)
        Me._lblDependency_0.Name = "_lblDependency_0"
        Me._lblDependency_0.Size = New System.Drawing.Size(39, 13)
        Me._lblDependency_0.TabIndex = 0
        Me._lblDependency_0.Text = "Label3"
        '
        '_cboDependency_2
        '
        Me._cboDependency_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboDependency_2.Location = New System.Drawing.Point(48, 57)
        Me._cboDependency_2.Name = "_cboDependency_2"
        Me._cboDependency_2.Size = New System.Drawing.Size(121, 21)
        Me._cboDependency_2.TabIndex = 5
        Me._cboDependency_2.Visible = False
        '
        '_cboDependency_0
        '
        Me._cboDependency_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboDependency_0.Location = New System.Drawing.Point(48, 3)
        Me._cboDependency_0.Name = "_cboDependency_0"
        Me._cboDependency_0.Size = New System.Drawing.Size(121, 21)
        Me._cboDependency_0.TabIndex = 1
        Me._cboDependency_0.Visible = False
        '
        '_lblDependency_3
        '
        Me._lblDependency_3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me._lblDependency_3.AutoSize = True
        Me._lblDependency_3.Location = New System.Drawing.Point(3, 88)
        Me._lblDependency_3.Name = "_lblDependency_3"
        Me._lblDependency_3.Size = New System.Drawing.Size(39, 13)
        Me._lblDependency_3.TabIndex = 6
        Me._lblDependency_3.Text = "Label3"
        '
        '_cboDependency_1
        '
        Me._cboDependency_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboDependency_1.Location = New System.Drawing.Point(48, 30)
        Me._cboDependency_1.Name = "_cboDependency_1"
        Me._cboDependency_1.Size = New System.Drawing.Size(121, 21)
        Me._cboDependency_1.TabIndex = 3
        Me._cboDependency_1.Visible = False
        '
        '_lblDependency_1
        '
        Me._lblDependency_1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me._lblDependency_1.AutoSize = True
        Me._lblDependency_1.Location = New System.Drawing.Point(3, 34)
        Me._lblDependency_1.Name = "_lblDependency_1"
        Me._lblDependency_1.Size = New System.Drawing.Size(39, 13)
        Me._lblDependency_1.TabIndex = 2
        Me._lblDependency_1.Text = "Label3"
        '
        '_lblDependency_2
        '
        Me._lblDependency_2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me._lblDependency_2.AutoSize = True
        Me._lblDependency_2.Location = New System.Drawing.Point(3, 61)
        Me._lblDependency_2.Name = "_lblDependency_2"
        Me._lblDependency_2.Size = New System.Drawing.Size(39, 13)
        Me._lblDependency_2.TabIndex = 4
        Me._lblDependency_2.Text = "Label3"
        '
        'gridValues
        '
        Me.gridValues.AllowUserToAddRows = False
        Me.gridValues.AllowUserToDeleteRows = False
        Me.gridValues.AllowUserToOrderColumns = True
        Me.gridValues.AllowUserToResizeRows = False
        Me.gridValues.AutoGenerateColumns = False
        Me.gridValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridValues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValueIdDataGridViewTextBoxColumn, Me.ValueDescDataGridViewTextBoxColumn})
        Me.TableLayoutPanel3.SetColumnSpan(Me.gridValues, 3)
        Me.gridValues.DataSource = Me.BindingSourceValues
        Me.gridValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridValues.Location = New System.Drawing.Point(3, 111)
        Me.gridValues.Name = "gridValues"
        Me.gridValues.ReadOnly = True
        Me.gridValues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridValues.Size = New System.Drawing.Size(441, 219)
        Me.gridValues.TabIndex = 8
        '
        'ValueIdDataGridViewTextBoxColumn
        '
        Me.ValueIdDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ValueIdDataGridViewTextBoxColumn.DataPropertyName = "ValueId"
        Me.ValueIdDataGridViewTextBoxColumn.HeaderText = "Id D"
        Me.ValueIdDataGridViewTextBoxColumn.Name = "ValueIdDataGridViewTextBoxColumn"
        Me.ValueIdDataGridViewTextBoxColumn.ReadOnly = True
        Me.ValueIdDataGridViewTextBoxColumn.Width = 52
        '
        'ValueDescDataGridViewTextBoxColumn
        '
        Me.ValueDescDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValueDescDataGridViewTextBoxColumn.DataPropertyName = "ValueDesc"
        Me.ValueDescDataGridViewTextBoxColumn.HeaderText = "Description D"
        Me.ValueDescDataGridViewTextBoxColumn.Name = "ValueDescDataGridViewTextBoxColumn"
        Me.ValueDescDataGridViewTextBoxColumn.ReadOnly = True
        '
        'TabPageAction
        '
        Me.TabPageAction.Controls.Add(Me.TableLayoutPanel4)
        Me.TabPageAction.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAction.Name = "TabPageAction"
        Me.TabPageAction.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAction.Size = New System.Drawing.Size(453, 339)
        Me.TabPageAction.TabIndex = 2
        Me.TabPageAction.Text = "Action"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel5, 1, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.cboOperation, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblTarget, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.cboSheets, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.lblMacro, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblPages, 0, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.inpMacro, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblSheets, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.inpTarget, 1, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 6
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(447, 333)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.ColumnCount = 4
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.lblFrom, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.inpFrom, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.inpTo, 3, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.lblTo, 2, 0)
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(48, 109)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(200, 26)
        Me.TableLayoutPanel5.TabIndex = 8
        '
        'lblFrom
        '
        Me.lblFrom.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(3, 6)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(39, 13)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.Text = "Label1"
        '
        'inpFrom
        '
        Me.inpFrom.AcceptsReturn = True
        Me.inpFrom.Location = New System.Drawing.Point(48, 3)
        Me.inpFrom.MaxLength = 0
        Me.inpFrom.Name = "inpFrom"
        Me.inpFrom.Size = New System.Drawing.Size(57, 20)
        Me.inpFrom.TabIndex = 1
        '
        'inpTo
        '
        Me.inpTo.AcceptsReturn = True
        Me.inpTo.Location = New System.Drawing.Point(156, 3)
        Me.inpTo.MaxLength = 0
        Me.inpTo.Name = "inpTo"
        Me.inpTo.Size = New System.Drawing.Size(41, 20)
        Me.inpTo.TabIndex = 3
        '
        'lblTo
        '
        Me.lblTo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(111, 6)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(39, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "Label1"
        '
        'cboOperation
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.cboOperation, 2)
        Me.cboOperation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperation.Location = New System.Drawing.Point(3, 3)
        Me.cboOperation.Name = "cboOperation"
        Me.cboOperation.Size = New System.Drawing.Size(305, 21)
        Me.cboOperation.TabIndex = 0
        '
        'lblTarget
        '
        Me.lblTarget.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTarget.AutoSize = True
        Me.lblTarget.Location = New System.Drawing.Point(3, 33)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(39, 13)
        Me.lblTarget.TabIndex = 1
        Me.lblTarget.Text = "Label3"
        '
        'cboSheets
        '
        Me.cboSheets.Location = New System.Drawing.Point(48, 82)
        Me.cboSheets.Name = "cboSheets"
        Me.cboSheets.Size = New System.Drawing.Size(177, 21)
        Me.cboSheets.TabIndex = 6
        '
        'lblMacro
        '
        Me.lblMacro.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblMacro.AutoSize = True
        Me.lblMacro.Location = New System.Drawing.Point(3, 59)
        Me.lblMacro.Name = "lblMacro"
        Me.lblMacro.Size = New System.Drawing.Size(39, 13)
        Me.lblMacro.TabIndex = 3
        Me.lblMacro.Text = "Label3"
        '
        'lblPages
        '
        Me.lblPages.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPages.AutoSize = True
        Me.lblPages.Location = New System.Drawing.Point(3, 115)
        Me.lblPages.Name = "lblPages"
        Me.lblPages.Size = New System.Drawing.Size(39, 13)
        Me.lblPages.TabIndex = 7
        Me.lblPages.Text = "Label1"
        '
        'inpMacro
        '
        Me.inpMacro.AcceptsReturn = True
        Me.inpMacro.Location = New System.Drawing.Point(48, 56)
        Me.inpMacro.MaxLength = 0
        Me.inpMacro.Name = "inpMacro"
        Me.inpMacro.Size = New System.Drawing.Size(177, 20)
        Me.inpMacro.TabIndex = 4
        '
        'lblSheets
        '
        Me.lblSheets.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSheets.AutoSize = True
        Me.lblSheets.Location = New System.Drawing.Point(3, 86)
        Me.lblSheets.Name = "lblSheets"
        Me.lblSheets.Size = New System.Drawing.Size(39, 13)
        Me.lblSheets.TabIndex = 5
        Me.lblSheets.Text = "Label1"
        '
        'inpTarget
        '
        Me.inpTarget.AcceptsReturn = True
        Me.inpTarget.Location = New System.Drawing.Point(48, 30)
        Me.inpTarget.MaxLength = 0
        Me.inpTarget.Name = "inpTarget"
        Me.inpTarget.ReadOnly = True
        Me.inpTarget.Size = New System.Drawing.Size(177, 20)
        Me.inpTarget.TabIndex = 2
        '
        'TabPageSummary
        '
        Me.TabPageSummary.Controls.Add(Me.TableLayoutPanel6)
        Me.TabPageSummary.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSummary.Name = "TabPageSummary"
        Me.TabPageSummary.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageSummary.Size = New System.Drawing.Size(453, 339)
        Me.TabPageSummary.TabIndex = 3
        Me.TabPageSummary.Text = "Summary"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.ColumnCount = 3
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.lblJobId, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.inpName, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.lblResume, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.gridSummary, 0, 2)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 3
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(447, 333)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'lblJobId
        '
        Me.lblJobId.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblJobId.AutoSize = True
        Me.lblJobId.Location = New System.Drawing.Point(3, 6)
        Me.lblJobId.Name = "lblJobId"
        Me.lblJobId.Size = New System.Drawing.Size(39, 13)
        Me.lblJobId.TabIndex = 0
        Me.lblJobId.Text = "Label2"
        '
        'inpName
        '
        Me.inpName.AcceptsReturn = True
        Me.inpName.Location = New System.Drawing.Point(48, 3)
        Me.inpName.MaxLength = 0
        Me.inpName.Name = "inpName"
        Me.inpName.Size = New System.Drawing.Size(169, 20)
        Me.inpName.TabIndex = 1
        Me.inpName.Text = "Text2"
        '
        'lblResume
        '
        Me.lblResume.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblResume.AutoSize = True
        Me.TableLayoutPanel6.SetColumnSpan(Me.lblResume, 2)
        Me.lblResume.Location = New System.Drawing.Point(3, 26)
        Me.lblResume.Name = "lblResume"
        Me.lblResume.Size = New System.Drawing.Size(39, 13)
        Me.lblResume.TabIndex = 2
        Me.lblResume.Text = "Label2"
        Me.lblResume.Visible = False
        '
        'gridSummary
        '
        Me.gridSummary.AllowUserToAddRows = False
        Me.gridSummary.AllowUserToDeleteRows = False
        Me.gridSummary.AutoGenerateColumns = False
        Me.gridSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValueIdDataGridViewTextBoxColumn1, Me.ValueDescDataGridViewTextBoxColumn1})
        Me.TableLayoutPanel6.SetColumnSpan(Me.gridSummary, 3)
        Me.gridSummary.DataSource = Me.BindingSourceSummary
        Me.gridSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSummary.Location = New System.Drawing.Point(3, 42)
        Me.gridSummary.MultiSelect = False
        Me.gridSummary.Name = "gridSummary"
        Me.gridSummary.ReadOnly = True
        Me.gridSummary.RowHeadersVisible = False
        Me.gridSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridSummary.Size = New System.Drawing.Size(441, 288)
        Me.gridSummary.TabIndex = 3
        '
        'ValueIdDataGridViewTextBoxColumn1
        '
        Me.ValueIdDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ValueIdDataGridViewTextBoxColumn1.DataPropertyName = "ValueId"
        Me.ValueIdDataGridViewTextBoxColumn1.HeaderText = "ValueId"
        Me.ValueIdDataGridViewTextBoxColumn1.Name = "ValueIdDataGridViewTextBoxColumn1"
        Me.ValueIdDataGridViewTextBoxColumn1.ReadOnly = True
        Me.ValueIdDataGridViewTextBoxColumn1.Width = 68
        '
        'ValueDescDataGridViewTextBoxColumn1
        '
        Me.ValueDescDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValueDescDataGridViewTextBoxColumn1.DataPropertyName = "ValueDesc"
        Me.ValueDescDataGridViewTextBoxColumn1.HeaderText = "ValueDesc"
        Me.ValueDescDataGridViewTextBoxColumn1.Name = "ValueDescDataGridViewTextBoxColumn1"
        Me.ValueDescDataGridViewTextBoxColumn1.ReadOnly = True
        '
        'frmJob
        '
        Me.AcceptButton = Me.cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(461, 396)
        Me.Controls.Add(Me.CWizardPages1)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Location = New System.Drawing.Point(428, 61)
        Me.Name = "frmJob"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.BindingSourceValues, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CWizardPages1.ResumeLayout(False)
        Me.TabPageCharId.ResumeLayout(False)
        Me.TabPageCharId.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabPageCharVal.ResumeLayout(False)
        Me.TabPageCharVal.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.gridValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageAction.ResumeLayout(False)
        Me.TabPageAction.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TabPageSummary.ResumeLayout(False)
        Me.TabPageSummary.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        CType(Me.gridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDependencies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents CWizardPages1 As CWizardPages
    Private WithEvents TabPageCharId As System.Windows.Forms.TabPage
    Private WithEvents TabPageCharVal As System.Windows.Forms.TabPage
    Private WithEvents TabPageAction As System.Windows.Forms.TabPage
    Private WithEvents TabPageSummary As System.Windows.Forms.TabPage
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblSelectCharID As System.Windows.Forms.Label
    Private WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents gridValues As System.Windows.Forms.DataGridView
    Private WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents cboChar As System.Windows.Forms.ComboBox
    Private WithEvents optAttributes As System.Windows.Forms.RadioButton
    Private WithEvents optSets As System.Windows.Forms.RadioButton
    Private WithEvents optHierarchy As System.Windows.Forms.RadioButton
    Private WithEvents optSingleValues As System.Windows.Forms.RadioButton
    Private WithEvents BindingSourceValues As System.Windows.Forms.BindingSource
    Private WithEvents ValueIdDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ValueDescDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents BindingSourceSummary As System.Windows.Forms.BindingSource
    Private WithEvents gridSummary As System.Windows.Forms.DataGridView
    Private WithEvents ValueIdDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ValueDescDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Private WithEvents BindingSourceDependencies As System.Windows.Forms.BindingSource
#End Region 
End Class
