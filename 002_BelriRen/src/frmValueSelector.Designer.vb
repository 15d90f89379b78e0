<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmValueSelector
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.btnOk = New System.Windows.Forms.Button()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.gridData = New System.Windows.Forms.DataGridView()
		Me.ValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ValueIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DescriptionDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.BindingSourceData = New System.Windows.Forms.BindingSource(Me.components)
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.TableLayoutPanel1.SuspendLayout()
		CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.BindingSourceData, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.AutoSize = True
		Me.TableLayoutPanel1.ColumnCount = 3
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 1, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 0)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 326)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 1
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(325, 29)
		Me.TableLayoutPanel1.TabIndex = 1
		'
		'btnOk
		'
		Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOk.Enabled = False
		Me.btnOk.Location = New System.Drawing.Point(176, 3)
		Me.btnOk.Name = "btnOk"
		Me.btnOk.Size = New System.Drawing.Size(70, 23)
		Me.btnOk.TabIndex = 0
		Me.btnOk.Text = "Ok D"
		Me.btnOk.UseVisualStyleBackColor = True
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(252, 3)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(70, 23)
		Me.btnCancel.TabIndex = 1
		Me.btnCancel.Text = "Cancel D"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'gridData
		'
		Me.gridData.AllowUserToAddRows = False
		Me.gridData.AllowUserToDeleteRows = False
		Me.gridData.AllowUserToResizeRows = False
		Me.gridData.AutoGenerateColumns = False
		Me.gridData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.gridData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValueDataGridViewTextBoxColumn, Me.ValueIdDataGridViewTextBoxColumn, Me.DescriptionDataGridViewTextBoxColumn})
		Me.gridData.DataSource = Me.BindingSourceData
		Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridData.Location = New System.Drawing.Point(0, 0)
		Me.gridData.Name = "gridData"
		Me.gridData.ReadOnly = True
		Me.gridData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.gridData.Size = New System.Drawing.Size(325, 326)
		Me.gridData.TabIndex = 0
		'
		'ValueDataGridViewTextBoxColumn
		'
		Me.ValueDataGridViewTextBoxColumn.DataPropertyName = "Value"
		Me.ValueDataGridViewTextBoxColumn.HeaderText = "Value"
		Me.ValueDataGridViewTextBoxColumn.Name = "ValueDataGridViewTextBoxColumn"
		Me.ValueDataGridViewTextBoxColumn.ReadOnly = True
		Me.ValueDataGridViewTextBoxColumn.Width = 59
		'
		'ValueIdDataGridViewTextBoxColumn
		'
		Me.ValueIdDataGridViewTextBoxColumn.DataPropertyName = "ValueId"
		Me.ValueIdDataGridViewTextBoxColumn.HeaderText = "ValueId"
		Me.ValueIdDataGridViewTextBoxColumn.Name = "ValueIdDataGridViewTextBoxColumn"
		Me.ValueIdDataGridViewTextBoxColumn.ReadOnly = True
		Me.ValueIdDataGridViewTextBoxColumn.Visible = False
		'
		'DescriptionDataGridViewTextBoxColumn
		'
		Me.DescriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.DescriptionDataGridViewTextBoxColumn.DataPropertyName = "Description"
		Me.DescriptionDataGridViewTextBoxColumn.HeaderText = "Description"
		Me.DescriptionDataGridViewTextBoxColumn.Name = "DescriptionDataGridViewTextBoxColumn"
		Me.DescriptionDataGridViewTextBoxColumn.ReadOnly = True
		'
		'BindingSourceData
		'
		Me.BindingSourceData.AllowNew = False
		Me.BindingSourceData.DataSource = GetType(Global.SAPConsBase.CValue)
		'
		'frmValueSelector
		'
		Me.AcceptButton = Me.btnOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(325, 355)
		Me.Controls.Add(Me.gridData)
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.Name = "frmValueSelector"
		Me.ShowInTaskbar = False
		Me.Text = "frmSelectValueIds"
		Me.TableLayoutPanel1.ResumeLayout(False)
		CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.BindingSourceData, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gridData As System.Windows.Forms.DataGridView
    Friend WithEvents BindingSourceData As System.Windows.Forms.BindingSource
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueIdDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
