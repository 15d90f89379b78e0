Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPassword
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
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.txtPwd2 = New System.Windows.Forms.TextBox
        Me.txtPwd1 = New System.Windows.Forms.TextBox
        Me.lblPwd2 = New System.Windows.Forms.Label
        Me.lblPwd1 = New System.Windows.Forms.Label
        Me.TableLayoutPanelUI = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanelButtons = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanelUI.SuspendLayout()
        Me.TableLayoutPanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(171, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel D"
        '
        'cmdOk
        '
        Me.cmdOk.AutoSize = True
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(95, 3)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(70, 23)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "OK D"
        '
        'txtPwd2
        '
        Me.txtPwd2.AcceptsReturn = True
        Me.txtPwd2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPwd2.Location = New System.Drawing.Point(85, 29)
        Me.txtPwd2.Name = "txtPwd2"
        Me.txtPwd2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd2.Size = New System.Drawing.Size(105, 20)
        Me.txtPwd2.TabIndex = 3
        '
        'txtPwd1
        '
        Me.txtPwd1.AcceptsReturn = True
        Me.txtPwd1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPwd1.Location = New System.Drawing.Point(85, 3)
        Me.txtPwd1.Name = "txtPwd1"
        Me.txtPwd1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd1.Size = New System.Drawing.Size(105, 20)
        Me.txtPwd1.TabIndex = 1
        '
        'lblPwd2
        '
        Me.lblPwd2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPwd2.AutoSize = True
        Me.lblPwd2.Location = New System.Drawing.Point(3, 32)
        Me.lblPwd2.Name = "lblPwd2"
        Me.lblPwd2.Size = New System.Drawing.Size(76, 13)
        Me.lblPwd2.TabIndex = 2
        Me.lblPwd2.Text = "Confirmation D"
        '
        'lblPwd1
        '
        Me.lblPwd1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPwd1.AutoSize = True
        Me.lblPwd1.Location = New System.Drawing.Point(3, 6)
        Me.lblPwd1.Name = "lblPwd1"
        Me.lblPwd1.Size = New System.Drawing.Size(64, 13)
        Me.lblPwd1.TabIndex = 0
        Me.lblPwd1.Text = "Password D"
        '
        'TableLayoutPanelUI
        '
        Me.TableLayoutPanelUI.AutoSize = True
        Me.TableLayoutPanelUI.ColumnCount = 3
        Me.TableLayoutPanelUI.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelUI.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelUI.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelUI.Controls.Add(Me.lblPwd1, 0, 0)
        Me.TableLayoutPanelUI.Controls.Add(Me.lblPwd2, 0, 1)
        Me.TableLayoutPanelUI.Controls.Add(Me.txtPwd1, 1, 0)
        Me.TableLayoutPanelUI.Controls.Add(Me.txtPwd2, 1, 1)
        Me.TableLayoutPanelUI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelUI.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelUI.Name = "TableLayoutPanelUI"
        Me.TableLayoutPanelUI.RowCount = 3
        Me.TableLayoutPanelUI.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanelUI.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanelUI.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelUI.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelUI.Size = New System.Drawing.Size(244, 122)
        Me.TableLayoutPanelUI.TabIndex = 0
        '
        'TableLayoutPanelButtons
        '
        Me.TableLayoutPanelButtons.AutoSize = True
        Me.TableLayoutPanelButtons.ColumnCount = 3
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdOk, 1, 0)
        Me.TableLayoutPanelButtons.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanelButtons.Location = New System.Drawing.Point(0, 93)
        Me.TableLayoutPanelButtons.Name = "TableLayoutPanelButtons"
        Me.TableLayoutPanelButtons.RowCount = 1
        Me.TableLayoutPanelButtons.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanelButtons.Size = New System.Drawing.Size(244, 29)
        Me.TableLayoutPanelButtons.TabIndex = 1
        '
        'frmPassword
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(244, 122)
        Me.Controls.Add(Me.TableLayoutPanelButtons)
        Me.Controls.Add(Me.TableLayoutPanelUI)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(323, 226)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPassword"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Specify/Enter Password D"
        Me.TableLayoutPanelUI.ResumeLayout(False)
        Me.TableLayoutPanelUI.PerformLayout()
        Me.TableLayoutPanelButtons.ResumeLayout(False)
        Me.TableLayoutPanelButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblPwd2 As System.Windows.Forms.Label
	Public WithEvents lblPwd1 As System.Windows.Forms.Label
    Private WithEvents cmdOk As System.Windows.Forms.Button
    Private WithEvents txtPwd2 As System.Windows.Forms.TextBox
    Private WithEvents txtPwd1 As System.Windows.Forms.TextBox
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanelUI As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanelButtons As System.Windows.Forms.TableLayoutPanel
End Class
