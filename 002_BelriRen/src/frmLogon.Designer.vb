<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogon))
        Me.ToolTipLogon = New System.Windows.Forms.ToolTip(Me.components)
        Me.btClose = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DataGridView_LogonData = New System.Windows.Forms.DataGridView()
        Me.TitleDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceData = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStripButtons = New System.Windows.Forms.ToolStrip()
        Me.btLogon = New System.Windows.Forms.ToolStripButton()
        Me.btFileLogon = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btEdit = New System.Windows.Forms.ToolStripButton()
        Me.btDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btNewR3 = New System.Windows.Forms.ToolStripButton()
        Me.btNewAccess = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.pctSapLogo = New System.Windows.Forms.PictureBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OpenFileDialog_Trace = New System.Windows.Forms.OpenFileDialog()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DataGridView_LogonData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStripButtons.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.pctSapLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btClose
        '
        Me.btClose.AutoSize = True
        Me.btClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btClose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btClose.Location = New System.Drawing.Point(282, 26)
        Me.btClose.Margin = New System.Windows.Forms.Padding(3, 3, 17, 3)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(85, 25)
        Me.btClose.TabIndex = 0
        Me.btClose.Text = "Close D"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.DataGridView_LogonData, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ToolStripButtons, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(384, 185)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'DataGridView_LogonData
        '
        Me.DataGridView_LogonData.AccessibleRole = System.Windows.Forms.AccessibleRole.List
        Me.DataGridView_LogonData.AllowUserToAddRows = False
        Me.DataGridView_LogonData.AllowUserToDeleteRows = False
        Me.DataGridView_LogonData.AllowUserToResizeColumns = False
        Me.DataGridView_LogonData.AllowUserToResizeRows = False
        Me.DataGridView_LogonData.AutoGenerateColumns = False
        Me.DataGridView_LogonData.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.DataGridView_LogonData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_LogonData.ColumnHeadersVisible = False
        Me.DataGridView_LogonData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TitleDataGridViewTextBoxColumn})
        Me.DataGridView_LogonData.DataSource = Me.BindingSourceData
        Me.DataGridView_LogonData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_LogonData.Location = New System.Drawing.Point(3, 28)
        Me.DataGridView_LogonData.MultiSelect = False
        Me.DataGridView_LogonData.Name = "DataGridView_LogonData"
        Me.DataGridView_LogonData.ReadOnly = True
        Me.DataGridView_LogonData.RowHeadersVisible = False
        Me.DataGridView_LogonData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_LogonData.ShowEditingIcon = False
        Me.DataGridView_LogonData.Size = New System.Drawing.Size(378, 154)
        Me.DataGridView_LogonData.TabIndex = 1
        '
        'TitleDataGridViewTextBoxColumn
        '
        Me.TitleDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TitleDataGridViewTextBoxColumn.DataPropertyName = "Name"
        Me.TitleDataGridViewTextBoxColumn.HeaderText = "Title D"
        Me.TitleDataGridViewTextBoxColumn.Name = "TitleDataGridViewTextBoxColumn"
        Me.TitleDataGridViewTextBoxColumn.ReadOnly = True
        '
        'BindingSourceData
        '
        Me.BindingSourceData.AllowNew = False
        Me.BindingSourceData.DataSource = GetType(SAPConsBase.CLogonData)
        '
        'ToolStripButtons
        '
        Me.ToolStripButtons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btLogon, Me.btFileLogon, Me.ToolStripSeparator1, Me.btEdit, Me.btDelete, Me.ToolStripSeparator3, Me.btNewR3, Me.btNewAccess})
        Me.ToolStripButtons.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripButtons.Name = "ToolStripButtons"
        Me.ToolStripButtons.Size = New System.Drawing.Size(384, 25)
        Me.ToolStripButtons.TabIndex = 0
        Me.ToolStripButtons.TabStop = True
        Me.ToolStripButtons.Text = "ToolStrip1"
        '
        'btLogon
        '
        Me.btLogon.Image = CType(resources.GetObject("btLogon.Image"), System.Drawing.Image)
        Me.btLogon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btLogon.Name = "btLogon"
        Me.btLogon.Size = New System.Drawing.Size(72, 22)
        Me.btLogon.Text = "Logon D"
        '
        'btFileLogon
        '
        Me.btFileLogon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btFileLogon.Image = CType(resources.GetObject("btFileLogon.Image"), System.Drawing.Image)
        Me.btFileLogon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btFileLogon.Name = "btFileLogon"
        Me.btFileLogon.Size = New System.Drawing.Size(23, 22)
        Me.btFileLogon.Text = "Trace File Logon"
        Me.btFileLogon.ToolTipText = "Logon to a Trace File"
        Me.btFileLogon.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btEdit
        '
        Me.btEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btEdit.Image = CType(resources.GetObject("btEdit.Image"), System.Drawing.Image)
        Me.btEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btEdit.Name = "btEdit"
        Me.btEdit.Size = New System.Drawing.Size(23, 22)
        Me.btEdit.Text = "Edit D"
        '
        'btDelete
        '
        Me.btDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btDelete.Image = CType(resources.GetObject("btDelete.Image"), System.Drawing.Image)
        Me.btDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btDelete.Name = "btDelete"
        Me.btDelete.Size = New System.Drawing.Size(23, 22)
        Me.btDelete.Text = "Delete D"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btNewR3
        '
        Me.btNewR3.Image = CType(resources.GetObject("btNewR3.Image"), System.Drawing.Image)
        Me.btNewR3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btNewR3.Name = "btNewR3"
        Me.btNewR3.Size = New System.Drawing.Size(96, 22)
        Me.btNewR3.Text = "SAP Logon D"
        Me.btNewR3.ToolTipText = "New SAP System D"
        '
        'btNewAccess
        '
        Me.btNewAccess.Image = CType(resources.GetObject("btNewAccess.Image"), System.Drawing.Image)
        Me.btNewAccess.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btNewAccess.Name = "btNewAccess"
        Me.btNewAccess.Size = New System.Drawing.Size(133, 22)
        Me.btNewAccess.Text = "MS-Access Logon D"
        Me.btNewAccess.ToolTipText = "New MS-Access database D"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.btClose, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.pctSapLogo, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 185)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(384, 77)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'pctSapLogo
        '
        Me.pctSapLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pctSapLogo.Image = CType(resources.GetObject("pctSapLogo.Image"), System.Drawing.Image)
        Me.pctSapLogo.InitialImage = CType(resources.GetObject("pctSapLogo.InitialImage"), System.Drawing.Image)
        Me.pctSapLogo.Location = New System.Drawing.Point(3, 3)
        Me.pctSapLogo.Name = "pctSapLogo"
        Me.pctSapLogo.Padding = New System.Windows.Forms.Padding(17)
        Me.TableLayoutPanel2.SetRowSpan(Me.pctSapLogo, 3)
        Me.pctSapLogo.Size = New System.Drawing.Size(106, 71)
        Me.pctSapLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pctSapLogo.TabIndex = 9
        Me.pctSapLogo.TabStop = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Title D"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'OpenFileDialog_Trace
        '
        Me.OpenFileDialog_Trace.Filter = "SAPConsR3 trace files|*.trc|All files|*.*"
        Me.OpenFileDialog_Trace.Title = "Select the trace file created by SAPConsR3"
        '
        'frmLogon
        '
        Me.CancelButton = Me.btClose
        Me.ClientSize = New System.Drawing.Size(384, 262)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Location = New System.Drawing.Point(367, 154)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogon"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connect to database D"
        Me.TransparencyKey = System.Drawing.Color.Magenta
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DataGridView_LogonData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripButtons.ResumeLayout(False)
        Me.ToolStripButtons.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.pctSapLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btClose As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BindingSourceData As System.Windows.Forms.BindingSource
    Friend WithEvents DataGridView_LogonData As System.Windows.Forms.DataGridView
    Friend WithEvents TitleDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pctSapLogo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripButtons As System.Windows.Forms.ToolStrip
    Friend WithEvents btLogon As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btNewAccess As System.Windows.Forms.ToolStripButton
    Friend WithEvents btNewR3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents btDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btFileLogon As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenFileDialog_Trace As OpenFileDialog
    Public ToolTipLogon As ToolTip
End Class
