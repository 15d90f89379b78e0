<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeleteMatrix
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeleteMatrix))
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TableLayoutPanelmain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpboxRefEdit = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanelRefEdit = New System.Windows.Forms.TableLayoutPanel()
        Me.RefMatrix = New BelriRen.CRefEdit()
        Me.lstMatrixName = New System.Windows.Forms.ListBox()
        Me.CMatrixHeaderBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.TableLayoutPanelmain.SuspendLayout()
        Me.grpboxRefEdit.SuspendLayout()
        Me.TableLayoutPanelRefEdit.SuspendLayout()
        CType(Me.CMatrixHeaderBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 2
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelButtons.Controls.Add(Me.btnClose, 1, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 233)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(284, 29)
        Me.TableLayoutPanelButtons.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.AutoSize = True
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(211, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(70, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close D"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'TableLayoutPanelmain
        '
        Me.TableLayoutPanelmain.ColumnCount = 1
        Me.TableLayoutPanelmain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelmain.Controls.Add(Me.grpboxRefEdit, 0, 1)
        Me.TableLayoutPanelmain.Controls.Add(Me.lstMatrixName, 0, 0)
        Me.TableLayoutPanelmain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelmain.Location = New System.Drawing.Point(0, 25)
        Me.TableLayoutPanelmain.Name = "TableLayoutPanelmain"
        Me.TableLayoutPanelmain.RowCount = 2
        Me.TableLayoutPanelmain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelmain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelmain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelmain.Size = New System.Drawing.Size(284, 208)
        Me.TableLayoutPanelmain.TabIndex = 0
        '
        'grpboxRefEdit
        '
        Me.grpboxRefEdit.AutoSize = True
        Me.grpboxRefEdit.Controls.Add(Me.TableLayoutPanelRefEdit)
        Me.grpboxRefEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpboxRefEdit.Location = New System.Drawing.Point(3, 154)
        Me.grpboxRefEdit.Name = "grpboxRefEdit"
        Me.grpboxRefEdit.Size = New System.Drawing.Size(278, 51)
        Me.grpboxRefEdit.TabIndex = 0
        Me.grpboxRefEdit.TabStop = False
        Me.grpboxRefEdit.Text = "Please select whole data matrix D"
        '
        'TableLayoutPanelRefEdit
        '
        Me.TableLayoutPanelRefEdit.AutoSize = True
        Me.TableLayoutPanelRefEdit.ColumnCount = 1
        Me.TableLayoutPanelRefEdit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelRefEdit.Controls.Add(Me.RefMatrix, 0, 0)
        Me.TableLayoutPanelRefEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelRefEdit.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanelRefEdit.Name = "TableLayoutPanelRefEdit"
        Me.TableLayoutPanelRefEdit.RowCount = 1
        Me.TableLayoutPanelRefEdit.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRefEdit.Size = New System.Drawing.Size(272, 32)
        Me.TableLayoutPanelRefEdit.TabIndex = 0
        '
        'RefMatrix
        '
        Me.RefMatrix.Address = ""
        Me.RefMatrix.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RefMatrix.AutoSize = True
        Me.RefMatrix.Location = New System.Drawing.Point(3, 3)
        Me.RefMatrix.Name = "RefMatrix"
        Me.RefMatrix.Size = New System.Drawing.Size(266, 26)
        Me.RefMatrix.TabIndex = 0
        '
        'lstMatrixName
        '
        Me.lstMatrixName.DataSource = Me.CMatrixHeaderBindingSource
        Me.lstMatrixName.DisplayMember = "MatrixName"
        Me.lstMatrixName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMatrixName.FormattingEnabled = True
        Me.lstMatrixName.Location = New System.Drawing.Point(3, 3)
        Me.lstMatrixName.Name = "lstMatrixName"
        Me.lstMatrixName.Size = New System.Drawing.Size(278, 145)
        Me.lstMatrixName.TabIndex = 0
        '
        'CMatrixHeaderBindingSource
        '
        Me.CMatrixHeaderBindingSource.DataSource = GetType(BelriRen.CMatrixHeader)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbDelete})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(284, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.TabStop = True
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(23, 22)
        Me.tsbDelete.Text = "Delete D"
        '
        'frmDeleteMatrix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.TableLayoutPanelmain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Name = "frmDeleteMatrix"
        Me.ShowInTaskbar = False
        Me.Text = "Delete data matrix D"
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.TableLayoutPanelmain.ResumeLayout(False)
        Me.TableLayoutPanelmain.PerformLayout()
        Me.grpboxRefEdit.ResumeLayout(False)
        Me.grpboxRefEdit.PerformLayout()
        Me.TableLayoutPanelRefEdit.ResumeLayout(False)
        Me.TableLayoutPanelRefEdit.PerformLayout()
        CType(Me.CMatrixHeaderBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanelmain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lstMatrixName As System.Windows.Forms.ListBox
    Friend WithEvents CMatrixHeaderBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents grpboxRefEdit As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanelRefEdit As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RefMatrix As BelriRen.CRefEdit
    Private WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
End Class
