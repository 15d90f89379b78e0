<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDoc
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdPrint As System.Windows.Forms.Button
	Public WithEvents lblInterfaceVersion As System.Windows.Forms.Label
	Public WithEvents lblDBVersion As System.Windows.Forms.Label
	Public WithEvents lblDLLVersion As System.Windows.Forms.Label
	Public WithEvents cmdMatrixDefinition As System.Windows.Forms.Button
	Public WithEvents cmdLocked As System.Windows.Forms.Button
	Public WithEvents ColumnChar As System.Windows.Forms.ColumnHeader
	Public WithEvents lvCharID As System.Windows.Forms.ListView
	Public WithEvents lblScalingFactor As System.Windows.Forms.Label
	Public WithEvents lblLastRefresh As System.Windows.Forms.Label
	Public WithEvents lblSystem As System.Windows.Forms.Label
	Public WithEvents lblUser As System.Windows.Forms.Label
	Public WithEvents lblCharNoRef As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        ToolTip1 = New ToolTip(components)
        cmdClose = New Button()
        cmdPrint = New Button()
        lblInterfaceVersion = New Label()
        lblDBVersion = New Label()
        lblDLLVersion = New Label()
        lblTemplateVersion = New Label()
        cmdMatrixDefinition = New Button()
        cmdLocked = New Button()
        lvCharID = New ListView()
        ColumnChar = CType(New ColumnHeader(), ColumnHeader)
        ColumnValue = CType(New ColumnHeader(), ColumnHeader)
        lblScalingFactor = New Label()
        lblLastRefresh = New Label()
        lblSystem = New Label()
        lblUser = New Label()
        lblCharNoRef = New Label()
        TableLayoutPanel1 = New TableLayoutPanel()
        tabDoc = New TabControl()
        TabPage1 = New TabPage()
        TableLayoutPanel2 = New TableLayoutPanel()
        TableLayoutPanel5 = New TableLayoutPanel()
        TableLayoutPanel3 = New TableLayoutPanel()
        txtUser = New TextBox()
        txtSystem = New TextBox()
        txtLastRefresh = New TextBox()
        txtScalingFactor = New TextBox()
        TabPage2 = New TabPage()
        TableLayoutPanel4 = New TableLayoutPanel()
        lblQueryDate = New Label()
        txtTemplateVersion = New TextBox()
        txtDLLVersion = New TextBox()
        txtDBVersion = New TextBox()
        txtInterfaceVersion = New TextBox()
        txtQueryDate = New TextBox()
        TableLayoutPanel1.SuspendLayout()
        tabDoc.SuspendLayout()
        TabPage1.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        TableLayoutPanel5.SuspendLayout()
        TableLayoutPanel3.SuspendLayout()
        TabPage2.SuspendLayout()
        TableLayoutPanel4.SuspendLayout()
        SuspendLayout()
        '
        'cmdClose
        '
        cmdClose.AutoSize = True
        cmdClose.DialogResult = DialogResult.Cancel
        cmdClose.Location = New Point(291, 3)
        cmdClose.Name = "cmdClose"
        cmdClose.Size = New System.Drawing.Size(70, 23)
        cmdClose.TabIndex = 0
        cmdClose.Text = "Close D"
        '
        'cmdPrint
        '
        cmdPrint.AutoSize = True
        cmdPrint.Location = New Point(137, 3)
        cmdPrint.Name = "cmdPrint"
        cmdPrint.Size = New System.Drawing.Size(70, 23)
        cmdPrint.TabIndex = 0
        cmdPrint.Text = "Insert D"
        '
        'lblInterfaceVersion
        '
        lblInterfaceVersion.AutoSize = True
        lblInterfaceVersion.BackColor = SystemColors.Control
        lblInterfaceVersion.Dock = DockStyle.Fill
        lblInterfaceVersion.Location = New Point(3, 26)
        lblInterfaceVersion.Name = "lblInterfaceVersion"
        lblInterfaceVersion.Size = New System.Drawing.Size(101, 26)
        lblInterfaceVersion.TabIndex = 2
        lblInterfaceVersion.Text = "Interface version D"
        lblInterfaceVersion.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblDBVersion
        '
        lblDBVersion.AutoSize = True
        lblDBVersion.BackColor = SystemColors.Control
        lblDBVersion.Dock = DockStyle.Fill
        lblDBVersion.Location = New Point(3, 78)
        lblDBVersion.Name = "lblDBVersion"
        lblDBVersion.Size = New System.Drawing.Size(101, 26)
        lblDBVersion.TabIndex = 6
        lblDBVersion.Text = "Database version D"
        lblDBVersion.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblDLLVersion
        '
        lblDLLVersion.AutoSize = True
        lblDLLVersion.BackColor = SystemColors.Control
        lblDLLVersion.Dock = DockStyle.Fill
        lblDLLVersion.Location = New Point(3, 52)
        lblDLLVersion.Name = "lblDLLVersion"
        lblDLLVersion.Size = New System.Drawing.Size(101, 26)
        lblDLLVersion.TabIndex = 4
        lblDLLVersion.Text = "DLL version D"
        lblDLLVersion.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblTemplateVersion
        '
        lblTemplateVersion.AutoSize = True
        lblTemplateVersion.BackColor = SystemColors.Control
        lblTemplateVersion.Dock = DockStyle.Fill
        lblTemplateVersion.Location = New Point(3, 0)
        lblTemplateVersion.Name = "lblTemplateVersion"
        lblTemplateVersion.Size = New System.Drawing.Size(101, 26)
        lblTemplateVersion.TabIndex = 0
        lblTemplateVersion.Text = "Template Version D"
        lblTemplateVersion.TextAlign = ContentAlignment.MiddleLeft
        '
        'cmdMatrixDefinition
        '
        cmdMatrixDefinition.AutoSize = True
        cmdMatrixDefinition.Location = New Point(169, 3)
        cmdMatrixDefinition.Name = "cmdMatrixDefinition"
        cmdMatrixDefinition.Size = New System.Drawing.Size(101, 23)
        cmdMatrixDefinition.TabIndex = 1
        cmdMatrixDefinition.Text = "Matrix definition D"
        '
        'cmdLocked
        '
        cmdLocked.AutoSize = True
        cmdLocked.Location = New Point(73, 3)
        cmdLocked.Name = "cmdLocked"
        cmdLocked.Size = New System.Drawing.Size(90, 23)
        cmdLocked.TabIndex = 0
        cmdLocked.Text = "Locked cells D"
        '
        'lvCharID
        '
        lvCharID.BackColor = SystemColors.Window
        lvCharID.Columns.AddRange(New ColumnHeader() {ColumnChar, ColumnValue})
        TableLayoutPanel2.SetColumnSpan(lvCharID, 2)
        lvCharID.Dock = DockStyle.Fill
        lvCharID.HideSelection = False
        lvCharID.LabelEdit = True
        lvCharID.Location = New Point(3, 16)
        lvCharID.Name = "lvCharID"
        lvCharID.Size = New System.Drawing.Size(344, 158)
        lvCharID.TabIndex = 1
        lvCharID.UseCompatibleStateImageBehavior = False
        lvCharID.View = View.Details
        '
        'ColumnChar
        '
        ColumnChar.Text = "Chars. D"
        ColumnChar.Width = 170
        '
        'ColumnValue
        '
        ColumnValue.Text = "Value ID D"
        ColumnValue.Width = 170
        '
        'lblScalingFactor
        '
        lblScalingFactor.AutoSize = True
        lblScalingFactor.BackColor = SystemColors.Control
        lblScalingFactor.Dock = DockStyle.Fill
        lblScalingFactor.Location = New Point(3, 255)
        lblScalingFactor.Name = "lblScalingFactor"
        lblScalingFactor.Size = New System.Drawing.Size(109, 26)
        lblScalingFactor.TabIndex = 8
        lblScalingFactor.Text = "Scaling Factor D"
        lblScalingFactor.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblLastRefresh
        '
        lblLastRefresh.AutoSize = True
        lblLastRefresh.BackColor = SystemColors.Control
        lblLastRefresh.Dock = DockStyle.Fill
        lblLastRefresh.Location = New Point(3, 229)
        lblLastRefresh.Name = "lblLastRefresh"
        lblLastRefresh.Size = New System.Drawing.Size(109, 26)
        lblLastRefresh.TabIndex = 6
        lblLastRefresh.Text = "Last Refresh D"
        lblLastRefresh.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblSystem
        '
        lblSystem.AutoSize = True
        lblSystem.BackColor = SystemColors.Control
        lblSystem.Dock = DockStyle.Fill
        lblSystem.Location = New Point(3, 203)
        lblSystem.Name = "lblSystem"
        lblSystem.Size = New System.Drawing.Size(109, 26)
        lblSystem.TabIndex = 4
        lblSystem.Text = "System / Database D"
        lblSystem.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblUser
        '
        lblUser.AutoSize = True
        lblUser.BackColor = SystemColors.Control
        lblUser.Dock = DockStyle.Fill
        lblUser.Location = New Point(3, 177)
        lblUser.Name = "lblUser"
        lblUser.Size = New System.Drawing.Size(109, 26)
        lblUser.TabIndex = 2
        lblUser.Text = "User D"
        lblUser.TextAlign = ContentAlignment.MiddleLeft
        '
        'lblCharNoRef
        '
        lblCharNoRef.AutoSize = True
        lblCharNoRef.BackColor = SystemColors.Control
        TableLayoutPanel2.SetColumnSpan(lblCharNoRef, 2)
        lblCharNoRef.Location = New Point(3, 0)
        lblCharNoRef.Name = "lblCharNoRef"
        lblCharNoRef.Size = New System.Drawing.Size(135, 13)
        lblCharNoRef.TabIndex = 0
        lblCharNoRef.Text = "Chars without references D"
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.AutoSize = True
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel1.Controls.Add(cmdClose, 1, 0)
        TableLayoutPanel1.Dock = DockStyle.Bottom
        TableLayoutPanel1.Location = New Point(0, 383)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.Size = New System.Drawing.Size(364, 29)
        TableLayoutPanel1.TabIndex = 1
        '
        'tabDoc
        '
        tabDoc.Controls.Add(TabPage1)
        tabDoc.Controls.Add(TabPage2)
        tabDoc.Dock = DockStyle.Fill
        tabDoc.Location = New Point(0, 0)
        tabDoc.Name = "tabDoc"
        tabDoc.SelectedIndex = 0
        tabDoc.Size = New System.Drawing.Size(364, 383)
        tabDoc.TabIndex = 0
        '
        'TabPage1
        '
        TabPage1.Controls.Add(TableLayoutPanel2)
        TabPage1.Location = New Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New System.Drawing.Size(356, 357)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Active grid D"
        '
        'TableLayoutPanel2
        '
        TableLayoutPanel2.ColumnCount = 2
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        TableLayoutPanel2.Controls.Add(TableLayoutPanel5, 0, 7)
        TableLayoutPanel2.Controls.Add(lvCharID, 0, 1)
        TableLayoutPanel2.Controls.Add(lblCharNoRef, 0, 0)
        TableLayoutPanel2.Controls.Add(lblUser, 0, 2)
        TableLayoutPanel2.Controls.Add(lblScalingFactor, 0, 5)
        TableLayoutPanel2.Controls.Add(lblSystem, 0, 3)
        TableLayoutPanel2.Controls.Add(lblLastRefresh, 0, 4)
        TableLayoutPanel2.Controls.Add(TableLayoutPanel3, 0, 6)
        TableLayoutPanel2.Controls.Add(txtUser, 1, 2)
        TableLayoutPanel2.Controls.Add(txtSystem, 1, 3)
        TableLayoutPanel2.Controls.Add(txtLastRefresh, 1, 4)
        TableLayoutPanel2.Controls.Add(txtScalingFactor, 1, 5)
        TableLayoutPanel2.Dock = DockStyle.Fill
        TableLayoutPanel2.Location = New Point(3, 3)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 8
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel2.Size = New System.Drawing.Size(350, 351)
        TableLayoutPanel2.TabIndex = 0
        '
        'TableLayoutPanel5
        '
        TableLayoutPanel5.AutoSize = True
        TableLayoutPanel5.ColumnCount = 3
        TableLayoutPanel2.SetColumnSpan(TableLayoutPanel5, 2)
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        TableLayoutPanel5.Controls.Add(cmdPrint, 1, 0)
        TableLayoutPanel5.Dock = DockStyle.Fill
        TableLayoutPanel5.Location = New Point(3, 319)
        TableLayoutPanel5.Name = "TableLayoutPanel5"
        TableLayoutPanel5.RowCount = 1
        TableLayoutPanel5.RowStyles.Add(New RowStyle())
        TableLayoutPanel5.Size = New System.Drawing.Size(344, 29)
        TableLayoutPanel5.TabIndex = 11
        '
        'TableLayoutPanel3
        '
        TableLayoutPanel3.AutoSize = True
        TableLayoutPanel3.ColumnCount = 4
        TableLayoutPanel2.SetColumnSpan(TableLayoutPanel3, 2)
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        TableLayoutPanel3.Controls.Add(cmdLocked, 1, 0)
        TableLayoutPanel3.Controls.Add(cmdMatrixDefinition, 2, 0)
        TableLayoutPanel3.Dock = DockStyle.Fill
        TableLayoutPanel3.Location = New Point(3, 284)
        TableLayoutPanel3.Name = "TableLayoutPanel3"
        TableLayoutPanel3.RowCount = 1
        TableLayoutPanel3.RowStyles.Add(New RowStyle())
        TableLayoutPanel3.RowStyles.Add(New RowStyle(SizeType.Absolute, 31.0!))
        TableLayoutPanel3.Size = New System.Drawing.Size(344, 29)
        TableLayoutPanel3.TabIndex = 10
        '
        'txtUser
        '
        txtUser.Dock = DockStyle.Fill
        txtUser.Location = New Point(118, 180)
        txtUser.Name = "txtUser"
        txtUser.ReadOnly = True
        txtUser.Size = New System.Drawing.Size(229, 20)
        txtUser.TabIndex = 3
        '
        'txtSystem
        '
        txtSystem.Dock = DockStyle.Fill
        txtSystem.Location = New Point(118, 206)
        txtSystem.Name = "txtSystem"
        txtSystem.ReadOnly = True
        txtSystem.Size = New System.Drawing.Size(229, 20)
        txtSystem.TabIndex = 5
        '
        'txtLastRefresh
        '
        txtLastRefresh.Dock = DockStyle.Fill
        txtLastRefresh.Location = New Point(118, 232)
        txtLastRefresh.Name = "txtLastRefresh"
        txtLastRefresh.ReadOnly = True
        txtLastRefresh.Size = New System.Drawing.Size(229, 20)
        txtLastRefresh.TabIndex = 7
        '
        'txtScalingFactor
        '
        txtScalingFactor.Dock = DockStyle.Fill
        txtScalingFactor.Location = New Point(118, 258)
        txtScalingFactor.Name = "txtScalingFactor"
        txtScalingFactor.ReadOnly = True
        txtScalingFactor.Size = New System.Drawing.Size(229, 20)
        txtScalingFactor.TabIndex = 9
        '
        'TabPage2
        '
        TabPage2.Controls.Add(TableLayoutPanel4)
        TabPage2.Location = New Point(4, 22)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(3)
        TabPage2.Size = New System.Drawing.Size(356, 355)
        TabPage2.TabIndex = 1
        TabPage2.Text = "Version D"
        '
        'TableLayoutPanel4
        '
        TableLayoutPanel4.ColumnCount = 2
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        TableLayoutPanel4.Controls.Add(lblTemplateVersion, 0, 0)
        TableLayoutPanel4.Controls.Add(lblQueryDate, 0, 4)
        TableLayoutPanel4.Controls.Add(lblDLLVersion, 0, 2)
        TableLayoutPanel4.Controls.Add(lblInterfaceVersion, 0, 1)
        TableLayoutPanel4.Controls.Add(lblDBVersion, 0, 3)
        TableLayoutPanel4.Controls.Add(txtTemplateVersion, 1, 0)
        TableLayoutPanel4.Controls.Add(txtDLLVersion, 1, 2)
        TableLayoutPanel4.Controls.Add(txtDBVersion, 1, 3)
        TableLayoutPanel4.Controls.Add(txtInterfaceVersion, 1, 1)
        TableLayoutPanel4.Controls.Add(txtQueryDate, 1, 4)
        TableLayoutPanel4.Dock = DockStyle.Fill
        TableLayoutPanel4.Location = New Point(3, 3)
        TableLayoutPanel4.Name = "TableLayoutPanel4"
        TableLayoutPanel4.RowCount = 6
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
        TableLayoutPanel4.Size = New System.Drawing.Size(350, 349)
        TableLayoutPanel4.TabIndex = 0
        '
        'lblQueryDate
        '
        lblQueryDate.AutoSize = True
        lblQueryDate.BackColor = SystemColors.Control
        lblQueryDate.Dock = DockStyle.Fill
        lblQueryDate.Location = New Point(3, 104)
        lblQueryDate.Name = "lblQueryDate"
        lblQueryDate.Size = New System.Drawing.Size(101, 26)
        lblQueryDate.TabIndex = 8
        lblQueryDate.Text = "Function modules D"
        lblQueryDate.TextAlign = ContentAlignment.MiddleLeft
        '
        'txtTemplateVersion
        '
        txtTemplateVersion.Dock = DockStyle.Fill
        txtTemplateVersion.Location = New Point(110, 3)
        txtTemplateVersion.Name = "txtTemplateVersion"
        txtTemplateVersion.ReadOnly = True
        txtTemplateVersion.Size = New System.Drawing.Size(237, 20)
        txtTemplateVersion.TabIndex = 1
        '
        'txtDLLVersion
        '
        txtDLLVersion.Dock = DockStyle.Fill
        txtDLLVersion.Location = New Point(110, 55)
        txtDLLVersion.Name = "txtDLLVersion"
        txtDLLVersion.ReadOnly = True
        txtDLLVersion.Size = New System.Drawing.Size(237, 20)
        txtDLLVersion.TabIndex = 5
        '
        'txtDBVersion
        '
        txtDBVersion.Dock = DockStyle.Fill
        txtDBVersion.Location = New Point(110, 81)
        txtDBVersion.Name = "txtDBVersion"
        txtDBVersion.ReadOnly = True
        txtDBVersion.Size = New System.Drawing.Size(237, 20)
        txtDBVersion.TabIndex = 7
        '
        'txtInterfaceVersion
        '
        txtInterfaceVersion.Dock = DockStyle.Fill
        txtInterfaceVersion.Location = New Point(110, 29)
        txtInterfaceVersion.Name = "txtInterfaceVersion"
        txtInterfaceVersion.ReadOnly = True
        txtInterfaceVersion.Size = New System.Drawing.Size(237, 20)
        txtInterfaceVersion.TabIndex = 3
        '
        'txtQueryDate
        '
        txtQueryDate.Dock = DockStyle.Fill
        txtQueryDate.Location = New Point(110, 107)
        txtQueryDate.Name = "txtQueryDate"
        txtQueryDate.ReadOnly = True
        txtQueryDate.Size = New System.Drawing.Size(237, 20)
        txtQueryDate.TabIndex = 9
        '
        'frmDoc
        '
        Me.AcceptButton = cmdClose
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        AutoSize = True
        CancelButton = cmdClose
        ClientSize = New System.Drawing.Size(364, 412)
        Controls.Add(tabDoc)
        Controls.Add(TableLayoutPanel1)
        Location = New Point(473, 62)
        Name = "frmDoc"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "Technical Information D"
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        tabDoc.ResumeLayout(False)
        TabPage1.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        TableLayoutPanel5.ResumeLayout(False)
        TableLayoutPanel5.PerformLayout()
        TableLayoutPanel3.ResumeLayout(False)
        TableLayoutPanel3.PerformLayout()
        TabPage2.ResumeLayout(False)
        TableLayoutPanel4.ResumeLayout(False)
        TableLayoutPanel4.PerformLayout()
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents tabDoc As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Private WithEvents lblTemplateVersion As Label
    Private WithEvents ColumnValue As ColumnHeader
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents txtUser As TextBox
    Friend WithEvents txtSystem As TextBox
    Friend WithEvents txtLastRefresh As TextBox
    Friend WithEvents txtScalingFactor As TextBox
    Friend WithEvents txtTemplateVersion As TextBox
    Friend WithEvents txtDLLVersion As TextBox
    Friend WithEvents txtDBVersion As TextBox
    Friend WithEvents txtInterfaceVersion As TextBox
    Friend WithEvents txtQueryDate As TextBox
    Public WithEvents lblQueryDate As Label
#End Region
End Class
