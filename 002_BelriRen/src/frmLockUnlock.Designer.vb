<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLockUnlock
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
    Public ToolTip1 As ToolTip

    Friend WithEvents tlpMain As TableLayoutPanel
    Private WithEvents txtBoxComment As TextBox
    Private WithEvents lblDatabase As Label
    Private WithEvents lblUser As Label
    Private WithEvents lblDate As Label
    Friend WithEvents grpPassword As GroupBox
    Friend WithEvents lblHeading As Label
    Private WithEvents txtPwd1 As TextBox
    Public WithEvents lblPwd1 As Label
    Friend WithEvents tlpPassword As TableLayoutPanel
    Friend WithEvents lblComment As Label
    Private WithEvents txtPwd2 As TextBox
    Public WithEvents lblPwd2 As Label
    Friend WithEvents tlpButtons As TableLayoutPanel
    Private WithEvents cmdClose As Button
    Private WithEvents cmdLock As Button
    Friend WithEvents lblDateValue As Label
    Friend WithEvents lblUserValue As Label
    Friend WithEvents lblDatabaseValue As Label
    Friend WithEvents lblStatus As Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtBoxComment = New System.Windows.Forms.TextBox()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblHeading = New System.Windows.Forms.Label()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.grpPassword = New System.Windows.Forms.GroupBox()
        Me.tlpPassword = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPwd2 = New System.Windows.Forms.Label()
        Me.lblPwd1 = New System.Windows.Forms.Label()
        Me.txtPwd2 = New System.Windows.Forms.TextBox()
        Me.txtPwd1 = New System.Windows.Forms.TextBox()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdLock = New System.Windows.Forms.Button()
        Me.lblDateValue = New System.Windows.Forms.Label()
        Me.lblUserValue = New System.Windows.Forms.Label()
        Me.lblDatabaseValue = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tlpMain.SuspendLayout()
        Me.grpPassword.SuspendLayout()
        Me.tlpPassword.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtBoxComment
        '
        Me.txtBoxComment.AcceptsReturn = True
        Me.txtBoxComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBoxComment.Location = New System.Drawing.Point(73, 55)
        Me.txtBoxComment.MaxLength = 255
        Me.txtBoxComment.Multiline = True
        Me.txtBoxComment.Name = "txtBoxComment"
        Me.txtBoxComment.Size = New System.Drawing.Size(308, 67)
        Me.txtBoxComment.TabIndex = 9
        '
        'lblDatabase
        '
        Me.lblDatabase.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(3, 39)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(64, 13)
        Me.lblDatabase.TabIndex = 6
        Me.lblDatabase.Text = "Database D"
        '
        'lblUser
        '
        Me.lblUser.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(3, 26)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(40, 13)
        Me.lblUser.TabIndex = 4
        Me.lblUser.Text = "User D"
        '
        'lblDate
        '
        Me.lblDate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(3, 13)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(41, 13)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Date D"
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.lblDate, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblUser, 0, 2)
        Me.tlpMain.Controls.Add(Me.lblDatabase, 0, 3)
        Me.tlpMain.Controls.Add(Me.lblHeading, 1, 0)
        Me.tlpMain.Controls.Add(Me.lblComment, 0, 4)
        Me.tlpMain.Controls.Add(Me.grpPassword, 0, 5)
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 6)
        Me.tlpMain.Controls.Add(Me.txtBoxComment, 1, 4)
        Me.tlpMain.Controls.Add(Me.lblDateValue, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblUserValue, 1, 2)
        Me.tlpMain.Controls.Add(Me.lblDatabaseValue, 1, 3)
        Me.tlpMain.Controls.Add(Me.lblStatus, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 7
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(384, 237)
        Me.tlpMain.TabIndex = 0
        '
        'lblHeading
        '
        Me.lblHeading.AutoSize = True
        Me.lblHeading.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHeading.Location = New System.Drawing.Point(73, 0)
        Me.lblHeading.MaximumSize = New System.Drawing.Size(308, 13)
        Me.lblHeading.Name = "lblHeading"
        Me.lblHeading.Size = New System.Drawing.Size(277, 13)
        Me.lblHeading.TabIndex = 1
        Me.lblHeading.Text = "This document is currently locked / unlocked D"
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(3, 52)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(62, 13)
        Me.lblComment.TabIndex = 8
        Me.lblComment.Text = "Comment D"
        '
        'grpPassword
        '
        Me.grpPassword.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.grpPassword, 2)
        Me.grpPassword.Controls.Add(Me.tlpPassword)
        Me.grpPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPassword.Location = New System.Drawing.Point(3, 128)
        Me.grpPassword.Name = "grpPassword"
        Me.grpPassword.Size = New System.Drawing.Size(378, 71)
        Me.grpPassword.TabIndex = 10
        Me.grpPassword.TabStop = False
        Me.grpPassword.Text = "Enter/Specify password D"
        '
        'tlpPassword
        '
        Me.tlpPassword.AutoSize = True
        Me.tlpPassword.ColumnCount = 2
        Me.tlpPassword.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPassword.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPassword.Controls.Add(Me.lblPwd2, 0, 1)
        Me.tlpPassword.Controls.Add(Me.lblPwd1, 0, 0)
        Me.tlpPassword.Controls.Add(Me.txtPwd2, 1, 1)
        Me.tlpPassword.Controls.Add(Me.txtPwd1, 1, 0)
        Me.tlpPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpPassword.Location = New System.Drawing.Point(3, 16)
        Me.tlpPassword.Name = "tlpPassword"
        Me.tlpPassword.RowCount = 2
        Me.tlpPassword.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPassword.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPassword.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpPassword.Size = New System.Drawing.Size(372, 52)
        Me.tlpPassword.TabIndex = 0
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
        'txtPwd2
        '
        Me.txtPwd2.AcceptsReturn = True
        Me.txtPwd2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPwd2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPwd2.Location = New System.Drawing.Point(85, 29)
        Me.txtPwd2.Name = "txtPwd2"
        Me.txtPwd2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd2.Size = New System.Drawing.Size(284, 20)
        Me.txtPwd2.TabIndex = 3
        '
        'txtPwd1
        '
        Me.txtPwd1.AcceptsReturn = True
        Me.txtPwd1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPwd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPwd1.Location = New System.Drawing.Point(85, 3)
        Me.txtPwd1.Name = "txtPwd1"
        Me.txtPwd1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd1.Size = New System.Drawing.Size(284, 20)
        Me.txtPwd1.TabIndex = 1
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 3
        Me.tlpMain.SetColumnSpan(Me.tlpButtons, 2)
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpButtons.Controls.Add(Me.cmdClose, 2, 0)
        Me.tlpButtons.Controls.Add(Me.cmdLock, 1, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpButtons.Location = New System.Drawing.Point(3, 205)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(378, 29)
        Me.tlpButtons.TabIndex = 11
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = True
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(305, 3)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(70, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close D"
        '
        'cmdLock
        '
        Me.cmdLock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLock.AutoSize = True
        Me.cmdLock.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLock.Location = New System.Drawing.Point(229, 3)
        Me.cmdLock.Name = "cmdLock"
        Me.cmdLock.Size = New System.Drawing.Size(70, 23)
        Me.cmdLock.TabIndex = 0
        Me.cmdLock.Text = "Un/LockD"
        '
        'lblDateValue
        '
        Me.lblDateValue.AutoSize = True
        Me.lblDateValue.Location = New System.Drawing.Point(73, 13)
        Me.lblDateValue.Name = "lblDateValue"
        Me.lblDateValue.Size = New System.Drawing.Size(71, 13)
        Me.lblDateValue.TabIndex = 3
        Me.lblDateValue.Text = "Date Value D"
        '
        'lblUserValue
        '
        Me.lblUserValue.AutoSize = True
        Me.lblUserValue.Location = New System.Drawing.Point(73, 26)
        Me.lblUserValue.Name = "lblUserValue"
        Me.lblUserValue.Size = New System.Drawing.Size(69, 13)
        Me.lblUserValue.TabIndex = 5
        Me.lblUserValue.Text = "User name D"
        '
        'lblDatabaseValue
        '
        Me.lblDatabaseValue.AutoSize = True
        Me.lblDatabaseValue.Location = New System.Drawing.Point(73, 39)
        Me.lblDatabaseValue.Name = "lblDatabaseValue"
        Me.lblDatabaseValue.Size = New System.Drawing.Size(93, 13)
        Me.lblDatabaseValue.TabIndex = 7
        Me.lblDatabaseValue.Text = "Database value D"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(3, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(48, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Status D"
        '
        'frmLockUnlock
        '
        Me.AcceptButton = Me.cmdLock
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(384, 237)
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "frmLockUnlock"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lock/Unlock D"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.grpPassword.ResumeLayout(False)
        Me.grpPassword.PerformLayout()
        Me.tlpPassword.ResumeLayout(False)
        Me.tlpPassword.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
