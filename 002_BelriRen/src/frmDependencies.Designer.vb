<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDependencies
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lblCaption As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btOK = New System.Windows.Forms.Button()
        Me.gridDependencies = New System.Windows.Forms.DataGridView()
        Me.gridcolCharDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridcolCharValue = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.CharIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DependencyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.gridDependencies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DependencyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblCaption, 2)
        Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCaption.Location = New System.Drawing.Point(3, 0)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCaption.Size = New System.Drawing.Size(274, 20)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "Select the values for the independent characteristics D"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btOK, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCaption, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.gridDependencies, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(384, 262)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btOK
        '
        Me.btOK.AutoSize = True
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btOK.Enabled = False
        Me.btOK.Location = New System.Drawing.Point(311, 236)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(70, 23)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "OK D"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'gridDependencies
        '
        Me.gridDependencies.AllowUserToAddRows = False
        Me.gridDependencies.AllowUserToDeleteRows = False
        Me.gridDependencies.AllowUserToResizeColumns = False
        Me.gridDependencies.AllowUserToResizeRows = False
        Me.gridDependencies.AutoGenerateColumns = False
        Me.gridDependencies.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridDependencies.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.gridDependencies.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridDependencies.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.gridcolCharDescription, Me.gridcolCharValue, Me.CharIdDataGridViewTextBoxColumn})
        Me.TableLayoutPanel1.SetColumnSpan(Me.gridDependencies, 2)
        Me.gridDependencies.DataSource = Me.DependencyBindingSource
        Me.gridDependencies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDependencies.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.gridDependencies.Location = New System.Drawing.Point(3, 23)
        Me.gridDependencies.MultiSelect = False
        Me.gridDependencies.Name = "gridDependencies"
        Me.gridDependencies.RowHeadersVisible = False
        Me.gridDependencies.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.gridDependencies.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridDependencies.Size = New System.Drawing.Size(378, 207)
        Me.gridDependencies.TabIndex = 1
        '
        'gridcolCharDescription
        '
        Me.gridcolCharDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.gridcolCharDescription.DataPropertyName = "CharDescription"
        Me.gridcolCharDescription.HeaderText = "CharDescription D"
        Me.gridcolCharDescription.Name = "gridcolCharDescription"
        Me.gridcolCharDescription.ReadOnly = True
        Me.gridcolCharDescription.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridcolCharDescription.Width = 108
        '
        'gridcolCharValue
        '
        Me.gridcolCharValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.gridcolCharValue.DataPropertyName = "Value"
        Me.gridcolCharValue.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.gridcolCharValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gridcolCharValue.HeaderText = "Value D"
        Me.gridcolCharValue.Name = "gridcolCharValue"
        Me.gridcolCharValue.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridcolCharValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'CharIdDataGridViewTextBoxColumn
        '
        Me.CharIdDataGridViewTextBoxColumn.DataPropertyName = "CharId"
        Me.CharIdDataGridViewTextBoxColumn.HeaderText = "CharId"
        Me.CharIdDataGridViewTextBoxColumn.Name = "CharIdDataGridViewTextBoxColumn"
        Me.CharIdDataGridViewTextBoxColumn.Visible = False
        Me.CharIdDataGridViewTextBoxColumn.Width = 63
        '
        'DependencyBindingSource
        '
        Me.DependencyBindingSource.DataSource = GetType(Global.BelriRen.frmValue.CCompound)
        '
        'frmDependencies
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btOK
        Me.ClientSize = New System.Drawing.Size(384, 262)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(511, 148)
        Me.Name = "frmDependencies"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Selection of independent characteristics D"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.gridDependencies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DependencyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents gridDependencies As System.Windows.Forms.DataGridView
    Friend WithEvents DependencyBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents gridcolCharDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridcolCharValue As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents CharIdDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
