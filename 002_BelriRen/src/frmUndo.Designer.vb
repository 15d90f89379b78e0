<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUndo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Toolbar1 = New System.Windows.Forms.ToolStrip()
        Me.btnAccept = New System.Windows.Forms.ToolStripButton()
        Me.btnReverse = New System.Windows.Forms.ToolStripButton()
        Me.btnIgnore = New System.Windows.Forms.ToolStripButton()
        Me.btnAcceptAll = New System.Windows.Forms.ToolStripButton()
        Me.btnReverseAll = New System.Windows.Forms.ToolStripButton()
        Me.btnIgnoreAll = New System.Windows.Forms.ToolStripButton()
        Me.tvList = New System.Windows.Forms.TreeView()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Toolbar1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(398, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(322, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK D"
        '
        'Toolbar1
        '
        Me.Toolbar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAccept, Me.btnReverse, Me.btnIgnore, Me.btnAcceptAll, Me.btnReverseAll, Me.btnIgnoreAll})
        Me.Toolbar1.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar1.Name = "Toolbar1"
        Me.Toolbar1.Size = New System.Drawing.Size(471, 25)
        Me.Toolbar1.TabIndex = 0
        '
        'btnAccept
        '
        Me.btnAccept.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(23, 22)
        Me.btnAccept.Text = "3"
        '
        'btnReverse
        '
        Me.btnReverse.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnReverse.Name = "btnReverse"
        Me.btnReverse.Size = New System.Drawing.Size(23, 22)
        Me.btnReverse.Text = "4"
        '
        'btnIgnore
        '
        Me.btnIgnore.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnIgnore.Name = "btnIgnore"
        Me.btnIgnore.Size = New System.Drawing.Size(23, 22)
        Me.btnIgnore.Text = "5"
        '
        'btnAcceptAll
        '
        Me.btnAcceptAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAcceptAll.Name = "btnAcceptAll"
        Me.btnAcceptAll.Size = New System.Drawing.Size(23, 22)
        Me.btnAcceptAll.Text = "6"
        '
        'btnReverseAll
        '
        Me.btnReverseAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnReverseAll.Name = "btnReverseAll"
        Me.btnReverseAll.Size = New System.Drawing.Size(23, 22)
        Me.btnReverseAll.Text = "7"
        '
        'btnIgnoreAll
        '
        Me.btnIgnoreAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnIgnoreAll.Name = "btnIgnoreAll"
        Me.btnIgnoreAll.Size = New System.Drawing.Size(23, 22)
        Me.btnIgnoreAll.Text = "8"
        '
        'tvList
        '
        Me.tvList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvList.LabelEdit = True
        Me.tvList.Location = New System.Drawing.Point(0, 25)
        Me.tvList.Name = "tvList"
        Me.tvList.Size = New System.Drawing.Size(471, 231)
        Me.tvList.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 256)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(471, 29)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'frmUndo
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(471, 285)
        Me.Controls.Add(Me.tvList)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Toolbar1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(327, 170)
        Me.Name = "frmUndo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Restore Grid / Confirm changes in released workbook D"
        Me.Toolbar1.ResumeLayout(False)
        Me.Toolbar1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents ToolTip1 As ToolTip
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Private WithEvents cmdCancel As Button
    Private WithEvents cmdOK As Button
    Private WithEvents btnAccept As ToolStripButton
    Private WithEvents btnReverse As ToolStripButton
    Private WithEvents btnIgnore As ToolStripButton
    Private WithEvents btnAcceptAll As ToolStripButton
    Private WithEvents btnReverseAll As ToolStripButton
    Private WithEvents btnIgnoreAll As ToolStripButton
    Private WithEvents Toolbar1 As ToolStrip
    Public WithEvents tvList As TreeView
End Class
