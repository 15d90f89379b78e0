<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRefreshPvt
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents BindingSourcePivotTables As System.Windows.Forms.BindingSource
    Friend WithEvents gridPivotTableNames As System.Windows.Forms.DataGridView
    Friend WithEvents PivotTableNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.  
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.BindingSourcePivotTables = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridPivotTableNames = New System.Windows.Forms.DataGridView()
        Me.PivotTableNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.BindingSourcePivotTables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPivotTableNames, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(199, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(123, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK D"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 308)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(272, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'BindingSourcePivotTables
        '
        Me.BindingSourcePivotTables.AllowNew = False
        Me.BindingSourcePivotTables.DataSource = GetType(frmRefreshPvt.CData)
        '
        'gridPivotTableNames
        '
        Me.gridPivotTableNames.AllowUserToAddRows = False
        Me.gridPivotTableNames.AllowUserToDeleteRows = False
        Me.gridPivotTableNames.AutoGenerateColumns = False
        Me.gridPivotTableNames.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridPivotTableNames.ColumnHeadersVisible = False
        Me.gridPivotTableNames.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PivotTableNameDataGridViewTextBoxColumn})
        Me.gridPivotTableNames.DataSource = Me.BindingSourcePivotTables
        Me.gridPivotTableNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPivotTableNames.Location = New System.Drawing.Point(0, 0)
        Me.gridPivotTableNames.Name = "gridPivotTableNames"
        Me.gridPivotTableNames.ReadOnly = True
        Me.gridPivotTableNames.Size = New System.Drawing.Size(272, 308)
        Me.gridPivotTableNames.TabIndex = 2
        '
        'PivotTableNameDataGridViewTextBoxColumn
        '
        Me.PivotTableNameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PivotTableNameDataGridViewTextBoxColumn.DataPropertyName = "PivotTableName"
        Me.PivotTableNameDataGridViewTextBoxColumn.HeaderText = "PivotTableName"
        Me.PivotTableNameDataGridViewTextBoxColumn.Name = "PivotTableNameDataGridViewTextBoxColumn"
        Me.PivotTableNameDataGridViewTextBoxColumn.ReadOnly = True
        '
        'frmRefreshPvt
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(272, 337)
        Me.Controls.Add(Me.gridPivotTableNames)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Location = New System.Drawing.Point(643, 387)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRefreshPvt"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Refresh D"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.BindingSourcePivotTables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPivotTableNames, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
