<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStructures
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents optRow As System.Windows.Forms.RadioButton
    Public WithEvents optMatrix As System.Windows.Forms.RadioButton
    Public WithEvents optHeader As System.Windows.Forms.RadioButton
    Public WithEvents frmOptions As System.Windows.Forms.GroupBox
    Public ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStructures))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmOptions = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanelOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanelGroup = New System.Windows.Forms.TableLayoutPanel()
        Me.optMatrix = New System.Windows.Forms.RadioButton()
        Me.optHeader = New System.Windows.Forms.RadioButton()
        Me.optRow = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanelChk = New System.Windows.Forms.TableLayoutPanel()
        Me.chkColor = New System.Windows.Forms.CheckBox()
        Me.chkDynamic = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanelGrids = New System.Windows.Forms.TableLayoutPanel()
        Me.gridStructureDetail = New System.Windows.Forms.DataGridView()
        Me.TypeNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StructureDetailBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridStructureChar = New System.Windows.Forms.DataGridView()
        Me.CharNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StructureCharBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TableLayoutPanelM = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbChange = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.frmOptions.SuspendLayout()
        Me.TableLayoutPanelOptions.SuspendLayout()
        Me.TableLayoutPanelGroup.SuspendLayout()
        Me.TableLayoutPanelChk.SuspendLayout()
        Me.TableLayoutPanelGrids.SuspendLayout()
        CType(Me.gridStructureDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StructureDetailBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridStructureChar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StructureCharBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelM.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmOptions
        '
        Me.frmOptions.AutoSize = True
        Me.frmOptions.Controls.Add(Me.TableLayoutPanelOptions)
        Me.frmOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmOptions.Location = New System.Drawing.Point(3, 161)
        Me.frmOptions.Name = "frmOptions"
        Me.frmOptions.Size = New System.Drawing.Size(378, 94)
        Me.frmOptions.TabIndex = 1
        Me.frmOptions.TabStop = False
        Me.frmOptions.Text = "Change options D"
        '
        'TableLayoutPanelOptions
        '
        Me.TableLayoutPanelOptions.AutoSize = True
        Me.TableLayoutPanelOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelOptions.ColumnCount = 3
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelOptions.Controls.Add(Me.TableLayoutPanelGroup, 1, 0)
        Me.TableLayoutPanelOptions.Controls.Add(Me.TableLayoutPanelChk, 0, 0)
        Me.TableLayoutPanelOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelOptions.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanelOptions.Name = "TableLayoutPanelOptions"
        Me.TableLayoutPanelOptions.RowCount = 1
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptions.Size = New System.Drawing.Size(372, 75)
        Me.TableLayoutPanelOptions.TabIndex = 0
        '
        'TableLayoutPanelGroup
        '
        Me.TableLayoutPanelGroup.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.TableLayoutPanelGroup.AutoSize = True
        Me.TableLayoutPanelGroup.ColumnCount = 1
        Me.TableLayoutPanelGroup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelGroup.Controls.Add(Me.optMatrix, 0, 1)
        Me.TableLayoutPanelGroup.Controls.Add(Me.optHeader, 0, 0)
        Me.TableLayoutPanelGroup.Controls.Add(Me.optRow, 0, 2)
        Me.TableLayoutPanelGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelGroup.Location = New System.Drawing.Point(137, 3)
        Me.TableLayoutPanelGroup.Name = "TableLayoutPanelGroup"
        Me.TableLayoutPanelGroup.RowCount = 3
        Me.TableLayoutPanelGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelGroup.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelGroup.Size = New System.Drawing.Size(172, 69)
        Me.TableLayoutPanelGroup.TabIndex = 2
        '
        'optMatrix
        '
        Me.optMatrix.AutoSize = True
        Me.optMatrix.Location = New System.Drawing.Point(3, 26)
        Me.optMatrix.Name = "optMatrix"
        Me.optMatrix.Size = New System.Drawing.Size(126, 17)
        Me.optMatrix.TabIndex = 2
        Me.optMatrix.TabStop = True
        Me.optMatrix.Text = "Rebuild matrix area D"
        '
        'optHeader
        '
        Me.optHeader.AutoSize = True
        Me.optHeader.Location = New System.Drawing.Point(3, 3)
        Me.optHeader.Name = "optHeader"
        Me.optHeader.Size = New System.Drawing.Size(130, 17)
        Me.optHeader.TabIndex = 1
        Me.optHeader.TabStop = True
        Me.optHeader.Text = "Rebuild header only D"
        '
        'optRow
        '
        Me.optRow.AutoSize = True
        Me.optRow.Location = New System.Drawing.Point(3, 49)
        Me.optRow.Name = "optRow"
        Me.optRow.Size = New System.Drawing.Size(166, 17)
        Me.optRow.TabIndex = 0
        Me.optRow.TabStop = True
        Me.optRow.Text = "Rebuild entire row / column D"
        '
        'TableLayoutPanelChk
        '
        Me.TableLayoutPanelChk.AutoSize = True
        Me.TableLayoutPanelChk.ColumnCount = 1
        Me.TableLayoutPanelChk.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelChk.Controls.Add(Me.chkColor, 0, 1)
        Me.TableLayoutPanelChk.Controls.Add(Me.chkDynamic, 0, 0)
        Me.TableLayoutPanelChk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelChk.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanelChk.Name = "TableLayoutPanelChk"
        Me.TableLayoutPanelChk.RowCount = 3
        Me.TableLayoutPanelChk.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelChk.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelChk.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelChk.Size = New System.Drawing.Size(128, 69)
        Me.TableLayoutPanelChk.TabIndex = 0
        '
        'chkColor
        '
        Me.chkColor.AutoSize = True
        Me.chkColor.Location = New System.Drawing.Point(3, 26)
        Me.chkColor.Name = "chkColor"
        Me.chkColor.Size = New System.Drawing.Size(95, 17)
        Me.chkColor.TabIndex = 1
        Me.chkColor.Text = "Format color D"
        '
        'chkDynamic
        '
        Me.chkDynamic.AutoSize = True
        Me.chkDynamic.Location = New System.Drawing.Point(3, 3)
        Me.chkDynamic.Name = "chkDynamic"
        Me.chkDynamic.Size = New System.Drawing.Size(122, 17)
        Me.chkDynamic.TabIndex = 0
        Me.chkDynamic.Text = "Dynamic structure D"
        '
        'TableLayoutPanelGrids
        '
        Me.TableLayoutPanelGrids.ColumnCount = 2
        Me.TableLayoutPanelGrids.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelGrids.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelGrids.Controls.Add(Me.gridStructureDetail, 1, 0)
        Me.TableLayoutPanelGrids.Controls.Add(Me.gridStructureChar, 0, 0)
        Me.TableLayoutPanelGrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelGrids.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanelGrids.Name = "TableLayoutPanelGrids"
        Me.TableLayoutPanelGrids.RowCount = 1
        Me.TableLayoutPanelGrids.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelGrids.Size = New System.Drawing.Size(378, 152)
        Me.TableLayoutPanelGrids.TabIndex = 0
        '
        'gridStructureDetail
        '
        Me.gridStructureDetail.AllowUserToAddRows = False
        Me.gridStructureDetail.AllowUserToDeleteRows = False
        Me.gridStructureDetail.AutoGenerateColumns = False
        Me.gridStructureDetail.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridStructureDetail.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.gridStructureDetail.ColumnHeadersVisible = False
        Me.gridStructureDetail.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TypeNameDataGridViewTextBoxColumn, Me.ValueDataGridViewTextBoxColumn, Me.Description})
        Me.gridStructureDetail.DataSource = Me.StructureDetailBindingSource
        Me.gridStructureDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridStructureDetail.Location = New System.Drawing.Point(192, 3)
        Me.gridStructureDetail.Name = "gridStructureDetail"
        Me.gridStructureDetail.ReadOnly = True
        Me.gridStructureDetail.RowHeadersVisible = False
        Me.gridStructureDetail.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridStructureDetail.Size = New System.Drawing.Size(183, 146)
        Me.gridStructureDetail.TabIndex = 1
        '
        'TypeNameDataGridViewTextBoxColumn
        '
        Me.TypeNameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.TypeNameDataGridViewTextBoxColumn.DataPropertyName = "TypeName"
        Me.TypeNameDataGridViewTextBoxColumn.HeaderText = "TypeName"
        Me.TypeNameDataGridViewTextBoxColumn.Name = "TypeNameDataGridViewTextBoxColumn"
        Me.TypeNameDataGridViewTextBoxColumn.ReadOnly = True
        Me.TypeNameDataGridViewTextBoxColumn.Width = 5
        '
        'ValueDataGridViewTextBoxColumn
        '
        Me.ValueDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ValueDataGridViewTextBoxColumn.DataPropertyName = "Value"
        Me.ValueDataGridViewTextBoxColumn.HeaderText = "Value"
        Me.ValueDataGridViewTextBoxColumn.Name = "ValueDataGridViewTextBoxColumn"
        Me.ValueDataGridViewTextBoxColumn.ReadOnly = True
        Me.ValueDataGridViewTextBoxColumn.Width = 5
        '
        'Description
        '
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Description.DataPropertyName = "Description"
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        '
        'StructureDetailBindingSource
        '
        Me.StructureDetailBindingSource.DataSource = GetType(BelriRen.CStructureDetail)
        '
        'gridStructureChar
        '
        Me.gridStructureChar.AllowUserToAddRows = False
        Me.gridStructureChar.AllowUserToDeleteRows = False
        Me.gridStructureChar.AutoGenerateColumns = False
        Me.gridStructureChar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridStructureChar.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.gridStructureChar.ColumnHeadersVisible = False
        Me.gridStructureChar.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CharNameDataGridViewTextBoxColumn})
        Me.gridStructureChar.DataSource = Me.StructureCharBindingSource
        Me.gridStructureChar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridStructureChar.Location = New System.Drawing.Point(3, 3)
        Me.gridStructureChar.Name = "gridStructureChar"
        Me.gridStructureChar.ReadOnly = True
        Me.gridStructureChar.RowHeadersVisible = False
        Me.gridStructureChar.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridStructureChar.Size = New System.Drawing.Size(183, 146)
        Me.gridStructureChar.TabIndex = 0
        '
        'CharNameDataGridViewTextBoxColumn
        '
        Me.CharNameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CharNameDataGridViewTextBoxColumn.DataPropertyName = "CharName"
        Me.CharNameDataGridViewTextBoxColumn.HeaderText = "CharName"
        Me.CharNameDataGridViewTextBoxColumn.Name = "CharNameDataGridViewTextBoxColumn"
        Me.CharNameDataGridViewTextBoxColumn.ReadOnly = True
        '
        'StructureCharBindingSource
        '
        Me.StructureCharBindingSource.AllowNew = False
        Me.StructureCharBindingSource.DataSource = GetType(BelriRen.frmStructures.CStructureChar)
        '
        'TableLayoutPanelM
        '
        Me.TableLayoutPanelM.AutoSize = True
        Me.TableLayoutPanelM.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelM.ColumnCount = 1
        Me.TableLayoutPanelM.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelM.Controls.Add(Me.TableLayoutPanelGrids, 0, 0)
        Me.TableLayoutPanelM.Controls.Add(Me.frmOptions, 0, 1)
        Me.TableLayoutPanelM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelM.Location = New System.Drawing.Point(0, 25)
        Me.TableLayoutPanelM.Name = "TableLayoutPanelM"
        Me.TableLayoutPanelM.RowCount = 2
        Me.TableLayoutPanelM.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelM.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelM.Size = New System.Drawing.Size(384, 258)
        Me.TableLayoutPanelM.TabIndex = 1
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRefresh, Me.tsbChange, Me.tsbDelete})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(384, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbRefresh
        '
        Me.tsbRefresh.Image = CType(resources.GetObject("tsbRefresh.Image"), System.Drawing.Image)
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Size = New System.Drawing.Size(77, 22)
        Me.tsbRefresh.Text = "Refresh D"
        '
        'tsbChange
        '
        Me.tsbChange.Image = CType(resources.GetObject("tsbChange.Image"), System.Drawing.Image)
        Me.tsbChange.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChange.Name = "tsbChange"
        Me.tsbChange.Size = New System.Drawing.Size(79, 22)
        Me.tsbChange.Text = "Change D"
        '
        'tsbDelete
        '
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(71, 22)
        Me.tsbDelete.Text = "Delete D"
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(311, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel D"
        '
        'OKButton
        '
        Me.OKButton.AutoSize = True
        Me.OKButton.Location = New System.Drawing.Point(235, 3)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(70, 23)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK D"
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 5
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.Controls.Add(Me.btnCancel, 4, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.OKButton, 1, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 283)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(384, 29)
        Me.TableLayoutPanelButtons.TabIndex = 2
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Text"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Text"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "Id"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "Description"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Description"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "TypeName"
        Me.DataGridViewTextBoxColumn4.HeaderText = "TypeName"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "Value"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'frmStructures
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(384, 312)
        Me.Controls.Add(Me.TableLayoutPanelM)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Location = New System.Drawing.Point(469, 124)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStructures"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Delete/Refresh/Join/Edit object D"
        Me.frmOptions.ResumeLayout(False)
        Me.frmOptions.PerformLayout()
        Me.TableLayoutPanelOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.PerformLayout()
        Me.TableLayoutPanelGroup.ResumeLayout(False)
        Me.TableLayoutPanelGroup.PerformLayout()
        Me.TableLayoutPanelChk.ResumeLayout(False)
        Me.TableLayoutPanelChk.PerformLayout()
        Me.TableLayoutPanelGrids.ResumeLayout(False)
        CType(Me.gridStructureDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StructureDetailBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridStructureChar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StructureCharBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelM.ResumeLayout(False)
        Me.TableLayoutPanelM.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanelGrids As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents gridStructureChar As System.Windows.Forms.DataGridView
    Friend WithEvents gridStructureDetail As System.Windows.Forms.DataGridView
    Private WithEvents StructureCharBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents StructureDetailBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TableLayoutPanelM As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanelGroup As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextDetailColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
    Public WithEvents OKButton As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents chkDynamic As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanelOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tsbChange As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanelChk As System.Windows.Forms.TableLayoutPanel
    Public WithEvents chkColor As System.Windows.Forms.CheckBox
    Friend WithEvents CharNameDataColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CharNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
