<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewMatrix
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
        Me.TableLayoutPanelName = New System.Windows.Forms.TableLayoutPanel()
        Me.lblName = New System.Windows.Forms.Label()
        Me.inpName = New System.Windows.Forms.TextBox()
        Me.gridCharacteristics = New System.Windows.Forms.DataGridView()
        Me.ColumnCharDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValueDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnSheetSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnIsRequired = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.BindingSourceCharacteristic = New System.Windows.Forms.BindingSource(Me.components)
        Me.grpValue = New System.Windows.Forms.GroupBox()
        Me.RefEditTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.RefEdit = New BelriRen.CRefEdit()
        Me.cmdConfirm = New System.Windows.Forms.Button()
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanelName.SuspendLayout()
        CType(Me.gridCharacteristics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceCharacteristic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpValue.SuspendLayout()
        Me.RefEditTableLayoutPanel.SuspendLayout()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanelName
        '
        Me.TableLayoutPanelName.AutoSize = True
        Me.TableLayoutPanelName.ColumnCount = 2
        Me.TableLayoutPanelName.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelName.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelName.Controls.Add(Me.lblName, 0, 0)
        Me.TableLayoutPanelName.Controls.Add(Me.inpName, 1, 0)
        Me.TableLayoutPanelName.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelName.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelName.Name = "TableLayoutPanelName"
        Me.TableLayoutPanelName.RowCount = 1
        Me.TableLayoutPanelName.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelName.Size = New System.Drawing.Size(484, 26)
        Me.TableLayoutPanelName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblName.AutoSize = True
        Me.lblName.Name = "lblName"
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Data matrix name D"
        '
        'inpName
        '
        Me.inpName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.inpName.Name = "inpName"
        Me.inpName.TabIndex = 1
        '
        'gridCharacteristics
        '
        Me.gridCharacteristics.AllowUserToAddRows = False
        Me.gridCharacteristics.AllowUserToDeleteRows = False
        Me.gridCharacteristics.AllowUserToResizeRows = False
        Me.gridCharacteristics.AutoGenerateColumns = False
        Me.gridCharacteristics.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnCharDesc, Me.ColumnValueId, Me.ColumnValueDesc, Me.ColumnSheetSource, Me.ColumnIsRequired})
        Me.gridCharacteristics.DataSource = Me.BindingSourceCharacteristic
        Me.gridCharacteristics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCharacteristics.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridCharacteristics.Location = New System.Drawing.Point(0, 26)
        Me.gridCharacteristics.MultiSelect = False
        Me.gridCharacteristics.Name = "gridCharacteristics"
        Me.gridCharacteristics.RowHeadersVisible = False
        Me.gridCharacteristics.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCharacteristics.Size = New System.Drawing.Size(484, 256)
        Me.gridCharacteristics.TabIndex = 1
        '
        'ColumnCharDesc
        '
        Me.ColumnCharDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnCharDesc.DataPropertyName = "CharDesc"
        Me.ColumnCharDesc.HeaderText = "Characteristic D"
        Me.ColumnCharDesc.Name = "ColumnCharDesc"
        Me.ColumnCharDesc.ReadOnly = True
        '
        'ColumnValueId
        '
        Me.ColumnValueId.DataPropertyName = "ValueId"
        Me.ColumnValueId.HeaderText = "Value D"
        Me.ColumnValueId.Name = "ColumnValueId"
        '
        'ColumnValueDesc
        '
        Me.ColumnValueDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnValueDesc.DataPropertyName = "ValueDesc"
        Me.ColumnValueDesc.HeaderText = "Description D"
        Me.ColumnValueDesc.Name = "ColumnValueDesc"
        Me.ColumnValueDesc.ReadOnly = True
        '
        'ColumnSheetSource
        '
        Me.ColumnSheetSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnSheetSource.DataPropertyName = "SheetSource"
        Me.ColumnSheetSource.HeaderText = "Location D"
        Me.ColumnSheetSource.Name = "ColumnSheetSource"
        Me.ColumnSheetSource.ReadOnly = True
        '
        'ColumnIsRequired
        '
        Me.ColumnIsRequired.DataPropertyName = "IsRequired"
        Me.ColumnIsRequired.HeaderText = "Required D"
        Me.ColumnIsRequired.Name = "ColumnIsRequired"
        Me.ColumnIsRequired.ReadOnly = True
        Me.ColumnIsRequired.Width = 60
        '
        'BindingSourceCharacteristic
        '
        Me.BindingSourceCharacteristic.DataSource = GetType(BelriRen.frmNewMatrix.CCharUI)
        '
        'grpValue
        '
        Me.grpValue.AutoSize = True
        Me.grpValue.Controls.Add(Me.RefEditTableLayoutPanel)
        Me.grpValue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpValue.Location = New System.Drawing.Point(0, 282)
        Me.grpValue.Name = "grpValue"
        Me.grpValue.Size = New System.Drawing.Size(484, 51)
        Me.grpValue.TabIndex = 2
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
        Me.RefEditTableLayoutPanel.Controls.Add(Me.RefEdit, 1, 0)
        Me.RefEditTableLayoutPanel.Controls.Add(Me.cmdConfirm, 2, 0)
        Me.RefEditTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RefEditTableLayoutPanel.Location = New System.Drawing.Point(3, 16)
        Me.RefEditTableLayoutPanel.Name = "RefEditTableLayoutPanel"
        Me.RefEditTableLayoutPanel.RowCount = 1
        Me.RefEditTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.RefEditTableLayoutPanel.Size = New System.Drawing.Size(478, 32)
        Me.RefEditTableLayoutPanel.TabIndex = 0
        '
        'lblLocation
        '
        Me.lblLocation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocation.AutoSize = True
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.TabIndex = 0
        Me.lblLocation.Text = "Value / Value Reference D"
        '
        'RefEdit
        '
        Me.RefEdit.Address = ""
        Me.RefEdit.AutoSize = True
        Me.RefEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefEdit.Name = "RefEdit"
        Me.RefEdit.TabIndex = 1
        '
        'cmdConfirm
        '
        Me.cmdConfirm.AutoSize = True
        Me.cmdConfirm.Name = "cmdConfirm"
        Me.cmdConfirm.Size = New System.Drawing.Size(70, 23)
        Me.cmdConfirm.TabIndex = 2
        Me.cmdConfirm.Text = "Confirm D"
        Me.cmdConfirm.UseVisualStyleBackColor = True
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 3
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdOK, 1, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 333)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(484, 29)
        Me.TableLayoutPanelButtons.TabIndex = 3
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK D"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmNewMatrix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 362)
        Me.Controls.Add(Me.gridCharacteristics)
        Me.Controls.Add(Me.TableLayoutPanelName)
        Me.Controls.Add(Me.grpValue)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Name = "frmNewMatrix"
        Me.ShowInTaskbar = False
        Me.Text = "Define Output Matrix D"
        Me.TableLayoutPanelName.ResumeLayout(False)
        Me.TableLayoutPanelName.PerformLayout()
        CType(Me.gridCharacteristics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceCharacteristic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpValue.ResumeLayout(False)
        Me.grpValue.PerformLayout()
        Me.RefEditTableLayoutPanel.ResumeLayout(False)
        Me.RefEditTableLayoutPanel.PerformLayout()
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TableLayoutPanelName As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblName As System.Windows.Forms.Label
    Private WithEvents inpName As System.Windows.Forms.TextBox
    Private WithEvents gridCharacteristics As System.Windows.Forms.DataGridView
    Private WithEvents ColumnCharDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnValueId As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnValueDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnSheetSource As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnIsRequired As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private WithEvents BindingSourceCharacteristic As System.Windows.Forms.BindingSource
    Private WithEvents grpValue As System.Windows.Forms.GroupBox
    Private WithEvents RefEditTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblLocation As System.Windows.Forms.Label
    Private WithEvents RefEdit As BelriRen.CRefEdit
    Private WithEvents cmdConfirm As System.Windows.Forms.Button
    Private WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
