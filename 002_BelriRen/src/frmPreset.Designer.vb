<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPreset
    Inherits System.Windows.Forms.Form

    'Form overrides Dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreset))
        Me.ToolTipPreset = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolbarPreset = New System.Windows.Forms.ToolStrip()
        Me.chkAll = New System.Windows.Forms.ToolStripButton()
        Me.chkNone = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.tbReference = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripMenuItemLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.gridData = New System.Windows.Forms.DataGridView()
        Me.ColumnIsChecked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnReference = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolbarPreset.SuspendLayout()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolbarPreset
        '
        Me.ToolbarPreset.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.chkAll, Me.chkNone, Me.ToolbarSeparator, Me.tbReference})
        Me.ToolbarPreset.Location = New System.Drawing.Point(0, 0)
        Me.ToolbarPreset.Name = "ToolbarPreset"
        Me.ToolbarPreset.Size = New System.Drawing.Size(484, 25)
        Me.ToolbarPreset.TabIndex = 0
        Me.ToolbarPreset.TabStop = True
        '
        'chkAll
        '
        Me.chkAll.Image = CType(resources.GetObject("chkAll.Image"), System.Drawing.Image)
        Me.chkAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.chkAll.Name = "chkAll"
        Me.chkAll.Size = New System.Drawing.Size(23, 22)
        Me.chkAll.Tag = "cmd"
        Me.chkAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'chkNone
        '
        Me.chkNone.Image = CType(resources.GetObject("chkNone.Image"), System.Drawing.Image)
        Me.chkNone.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.chkNone.Name = "chkNone"
        Me.chkNone.Size = New System.Drawing.Size(23, 22)
        Me.chkNone.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolbarSeparator"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'tbReference
        '
        Me.tbReference.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemLink, Me.ToolStripMenuItemCopy})
        Me.tbReference.Image = CType(resources.GetObject("tbReference.Image"), System.Drawing.Image)
        Me.tbReference.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbReference.Name = "tbReference"
        Me.tbReference.Size = New System.Drawing.Size(29, 22)
        Me.tbReference.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripMenuItemLink
        '
        Me.ToolStripMenuItemLink.Image = CType(resources.GetObject("ToolStripMenuItemLink.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemLink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItemLink.Name = "ToolStripMenuItemLink"
        Me.ToolStripMenuItemLink.Size = New System.Drawing.Size(174, 22)
        Me.ToolStripMenuItemLink.Text = "Reference Values D"
        '
        'ToolStripMenuItemCopy
        '
        Me.ToolStripMenuItemCopy.Image = CType(resources.GetObject("ToolStripMenuItemCopy.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItemCopy.Name = "ToolStripMenuItemCopy"
        Me.ToolStripMenuItemCopy.Size = New System.Drawing.Size(174, 22)
        Me.ToolStripMenuItemCopy.Text = "Insert values D"
        '
        'btnContinue
        '
        Me.btnContinue.AutoSize = True
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnContinue.Location = New System.Drawing.Point(335, 3)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(70, 23)
        Me.btnContinue.TabIndex = 0
        Me.btnContinue.Text = "Continue D"
        '
        'gridData
        '
        Me.gridData.AccessibleRole = System.Windows.Forms.AccessibleRole.ListItem
        Me.gridData.AllowUserToAddRows = False
        Me.gridData.AllowUserToDeleteRows = False
        Me.gridData.AllowUserToResizeRows = False
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnIsChecked, Me.ColumnDesc, Me.ColumnReference, Me.ColumnValueID, Me.ColumnValueDesc})
        Me.gridData.DataSource = Me.DataBindingSource
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridData.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridData.Location = New System.Drawing.Point(0, 25)
        Me.gridData.MultiSelect = False
        Me.gridData.Name = "gridData"
        Me.gridData.RowHeadersVisible = False
        Me.gridData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridData.Size = New System.Drawing.Size(484, 208)
        Me.gridData.TabIndex = 1
        '
        'ColumnIsChecked
        '
        Me.ColumnIsChecked.DataPropertyName = "IsChecked"
        Me.ColumnIsChecked.HeaderText = "Preset chars. D"
        Me.ColumnIsChecked.MinimumWidth = 20
        Me.ColumnIsChecked.Name = "ColumnIsChecked"
        Me.ColumnIsChecked.Width = 20
        '
        'ColumnDesc
        '
        Me.ColumnDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnDesc.DataPropertyName = "Desc"
        Me.ColumnDesc.HeaderText = "Characteristics D"
        Me.ColumnDesc.Name = "ColumnDesc"
        Me.ColumnDesc.ReadOnly = True
        Me.ColumnDesc.Width = 112
        '
        'ColumnReference
        '
        Me.ColumnReference.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnReference.DataPropertyName = "Reference"
        Me.ColumnReference.HeaderText = "Cell reference D"
        Me.ColumnReference.Name = "ColumnReference"
        Me.ColumnReference.ReadOnly = True
        Me.ColumnReference.Width = 108
        '
        'ColumnValueID
        '
        Me.ColumnValueID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnValueID.DataPropertyName = "ValueID"
        Me.ColumnValueID.HeaderText = "ValueID D"
        Me.ColumnValueID.Name = "ColumnValueID"
        Me.ColumnValueID.ReadOnly = True
        Me.ColumnValueID.Width = 81
        '
        'ColumnValueDesc
        '
        Me.ColumnValueDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnValueDesc.DataPropertyName = "ValueDesc"
        Me.ColumnValueDesc.HeaderText = "Long text D"
        Me.ColumnValueDesc.Name = "ColumnValueDesc"
        Me.ColumnValueDesc.ReadOnly = True
        '
        'DataBindingSource
        '
        Me.DataBindingSource.AllowNew = False
        Me.DataBindingSource.DataSource = GetType(frmPreset.PresetData)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnContinue, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 233)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(484, 29)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(411, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel D"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Desc"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Characteristics D"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "Reference"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Cell reference D"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "ValueID"
        Me.DataGridViewTextBoxColumn3.HeaderText = "ValueID D"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "ValueDesc"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Long text D"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        '
        'frmPreset
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(484, 262)
        Me.Controls.Add(Me.gridData)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ToolbarPreset)
        Me.Location = New System.Drawing.Point(203, 157)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPreset"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Selected charateristics D"
        Me.ToolbarPreset.ResumeLayout(False)
        Me.ToolbarPreset.PerformLayout()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents ToolbarPreset As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripMenuItemLink As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCopy As ToolStripMenuItem
    Private WithEvents chkAll As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolTipPreset As System.Windows.Forms.ToolTip
    Friend WithEvents gridData As DataGridView
    Friend WithEvents DataBindingSource As BindingSource
    Private WithEvents btnContinue As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Private WithEvents btnCancel As Button
    Private WithEvents chkNone As ToolStripButton
    Private WithEvents ToolbarSeparator As ToolStripSeparator
    Private WithEvents tbReference As ToolStripDropDownButton
    Friend WithEvents ColumnIsChecked As DataGridViewCheckBoxColumn
    Friend WithEvents ColumnDesc As DataGridViewTextBoxColumn
    Friend WithEvents ColumnReference As DataGridViewTextBoxColumn
    Friend WithEvents ColumnValueID As DataGridViewTextBoxColumn
    Friend WithEvents ColumnValueDesc As DataGridViewTextBoxColumn
End Class
