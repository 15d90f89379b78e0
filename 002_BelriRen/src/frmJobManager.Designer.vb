<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJobManager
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
        Me.gridJobs = New System.Windows.Forms.DataGridView()
        Me.ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnCharId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnOperation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceJobs = New System.Windows.Forms.BindingSource(Me.components)
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdRun = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        CType(Me.gridJobs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceJobs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridJobs
        '
        Me.gridJobs.AllowUserToAddRows = False
        Me.gridJobs.AllowUserToDeleteRows = False
        Me.gridJobs.AllowUserToResizeRows = False
        Me.gridJobs.AutoGenerateColumns = False
        Me.gridJobs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnName, Me.ColumnCharId, Me.ColumnOperation})
        Me.gridJobs.DataSource = Me.BindingSourceJobs
        Me.gridJobs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridJobs.Location = New System.Drawing.Point(0, 0)
        Me.gridJobs.MultiSelect = False
        Me.gridJobs.Name = "gridJobs"
        Me.gridJobs.ReadOnly = True
        Me.gridJobs.RowHeadersVisible = False
        Me.gridJobs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridJobs.Size = New System.Drawing.Size(434, 233)
        Me.gridJobs.TabIndex = 0
        '
        'ColumnName
        '
        Me.ColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnName.DataPropertyName = "Name"
        Me.ColumnName.HeaderText = "Name"
        Me.ColumnName.Name = "ColumnName"
        Me.ColumnName.ReadOnly = True
        '
        'ColumnCharId
        '
        Me.ColumnCharId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnCharId.DataPropertyName = "CharId"
        Me.ColumnCharId.HeaderText = "Characteristic D"
        Me.ColumnCharId.Name = "ColumnCharId"
        Me.ColumnCharId.ReadOnly = True
        '
        'ColumnOperation
        '
        Me.ColumnOperation.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnOperation.DataPropertyName = "Operation"
        Me.ColumnOperation.HeaderText = "Operation"
        Me.ColumnOperation.Name = "ColumnOperation"
        Me.ColumnOperation.ReadOnly = True
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 6
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdNew, 0, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdEdit, 1, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdDelete, 2, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdRun, 3, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdClose, 5, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 233)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(434, 29)
        Me.TableLayoutPanelButtons.TabIndex = 1
        '
        'cmdNew
        '
        Me.cmdNew.AutoSize = True
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(70, 23)
        Me.cmdNew.TabIndex = 0
        Me.cmdNew.Text = "New"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.AutoSize = True
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(70, 23)
        Me.cmdEdit.TabIndex = 1
        Me.cmdEdit.Text = "Change D"
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.AutoSize = True
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(70, 23)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete D"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdRun
        '
        Me.cmdRun.AutoSize = True
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.Size = New System.Drawing.Size(70, 23)
        Me.cmdRun.TabIndex = 3
        Me.cmdRun.Text = "Run"
        Me.cmdRun.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = True
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(70, 23)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close D"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmJobManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(434, 262)
        Me.Controls.Add(Me.gridJobs)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Name = "frmJobManager"
        Me.ShowInTaskbar = False
        Me.Text = "Job manager D"
        CType(Me.gridJobs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceJobs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents gridJobs As System.Windows.Forms.DataGridView
    Private WithEvents ColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnCharId As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnOperation As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents BindingSourceJobs As System.Windows.Forms.BindingSource
    Private WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents cmdNew As System.Windows.Forms.Button
    Private WithEvents cmdEdit As System.Windows.Forms.Button
    Private WithEvents cmdDelete As System.Windows.Forms.Button
    Private WithEvents cmdRun As System.Windows.Forms.Button
    Private WithEvents cmdClose As System.Windows.Forms.Button
End Class
