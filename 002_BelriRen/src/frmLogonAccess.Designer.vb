<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmLogonAccess
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblPwd = New System.Windows.Forms.Label()
        Me.lblDB = New System.Windows.Forms.Label()
        Me.lblAccessUser = New System.Windows.Forms.Label()
        Me.lblAccessPwd = New System.Windows.Forms.Label()
        Me.User = New System.Windows.Forms.TextBox()
        Me.AccessLogonBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Password = New System.Windows.Forms.TextBox()
        Me.Database = New System.Windows.Forms.TextBox()
        Me.AccessUser = New System.Windows.Forms.TextBox()
        Me.AccessPassword = New System.Windows.Forms.TextBox()
        Me.MainPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.btBrowse = New System.Windows.Forms.Button()
        Me.ButtonPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btMore = New System.Windows.Forms.Button()
        Me.AccessLogonErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.AccessLogonBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        CType(Me.AccessLogonErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblUser
        '
        Me.lblUser.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(3, 6)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(43, 13)
        Me.lblUser.TabIndex = 0
        Me.lblUser.Text = "&User: D"
        '
        'lblPwd
        '
        Me.lblPwd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPwd.AutoSize = True
        Me.lblPwd.Location = New System.Drawing.Point(3, 32)
        Me.lblPwd.Name = "lblPwd"
        Me.lblPwd.Size = New System.Drawing.Size(67, 13)
        Me.lblPwd.TabIndex = 2
        Me.lblPwd.Text = "&Password: D"
        '
        'lblDB
        '
        Me.lblDB.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDB.AutoSize = True
        Me.lblDB.Location = New System.Drawing.Point(3, 61)
        Me.lblDB.Name = "lblDB"
        Me.lblDB.Size = New System.Drawing.Size(67, 13)
        Me.lblDB.TabIndex = 4
        Me.lblDB.Text = "&Database: D"
        '
        'lblAccessUser
        '
        Me.lblAccessUser.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAccessUser.AutoSize = True
        Me.lblAccessUser.Location = New System.Drawing.Point(3, 94)
        Me.lblAccessUser.Name = "lblAccessUser"
        Me.lblAccessUser.Size = New System.Drawing.Size(81, 13)
        Me.lblAccessUser.TabIndex = 7
        Me.lblAccessUser.Text = "&Access User: D"
        Me.lblAccessUser.Visible = False
        '
        'lblAccessPwd
        '
        Me.lblAccessPwd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAccessPwd.AutoSize = True
        Me.lblAccessPwd.Location = New System.Drawing.Point(3, 120)
        Me.lblAccessPwd.Name = "lblAccessPwd"
        Me.lblAccessPwd.Size = New System.Drawing.Size(80, 13)
        Me.lblAccessPwd.TabIndex = 9
        Me.lblAccessPwd.Text = "Access P&wd: D"
        Me.lblAccessPwd.Visible = False
        '
        'User
        '
        Me.User.AcceptsReturn = True
        Me.User.AcceptsTab = True
        Me.MainPanel.SetColumnSpan(Me.User, 2)
        Me.User.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.AccessLogonBindingSource, "User", True))
        Me.User.Dock = System.Windows.Forms.DockStyle.Fill
        Me.User.Location = New System.Drawing.Point(90, 3)
        Me.User.Name = "User"
        Me.User.Size = New System.Drawing.Size(301, 20)
        Me.User.TabIndex = 1
        '
        'AccessLogonBindingSource
        '
        Me.AccessLogonBindingSource.DataSource = GetType(BelriRen.frmLogonAccess.AccessLogonData)
        '
        'Password
        '
        Me.Password.AcceptsReturn = True
        Me.Password.AcceptsTab = True
        Me.MainPanel.SetColumnSpan(Me.Password, 2)
        Me.Password.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.AccessLogonBindingSource, "Password", True))
        Me.Password.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Password.Location = New System.Drawing.Point(90, 29)
        Me.Password.Name = "Password"
        Me.Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Password.Size = New System.Drawing.Size(301, 20)
        Me.Password.TabIndex = 3
        '
        'Database
        '
        Me.Database.AcceptsReturn = True
        Me.Database.AcceptsTab = True
        Me.Database.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.AccessLogonBindingSource, "Database", True))
        Me.Database.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Database.Location = New System.Drawing.Point(90, 55)
        Me.Database.Name = "Database"
        Me.Database.Size = New System.Drawing.Size(215, 20)
        Me.Database.TabIndex = 5
        '
        'AccessUser
        '
        Me.AccessUser.AcceptsReturn = True
        Me.AccessUser.AcceptsTab = True
        Me.MainPanel.SetColumnSpan(Me.AccessUser, 2)
        Me.AccessUser.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.AccessLogonBindingSource, "AccessUser", True))
        Me.AccessUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccessUser.Location = New System.Drawing.Point(90, 91)
        Me.AccessUser.Name = "AccessUser"
        Me.AccessUser.Size = New System.Drawing.Size(301, 20)
        Me.AccessUser.TabIndex = 8
        Me.AccessUser.Text = "admin"
        Me.AccessUser.Visible = False
        '
        'AccessPassword
        '
        Me.AccessPassword.AcceptsReturn = True
        Me.AccessPassword.AcceptsTab = True
        Me.MainPanel.SetColumnSpan(Me.AccessPassword, 2)
        Me.AccessPassword.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.AccessLogonBindingSource, "AccessPassword", True))
        Me.AccessPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccessPassword.Location = New System.Drawing.Point(90, 117)
        Me.AccessPassword.Name = "AccessPassword"
        Me.AccessPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.AccessPassword.Size = New System.Drawing.Size(301, 20)
        Me.AccessPassword.TabIndex = 10
        Me.AccessPassword.Visible = False
        '
        'MainPanel
        '
        Me.MainPanel.AutoSize = True
        Me.MainPanel.ColumnCount = 3
        Me.MainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.MainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.MainPanel.Controls.Add(Me.lblAccessPwd, 0, 5)
        Me.MainPanel.Controls.Add(Me.btBrowse, 2, 2)
        Me.MainPanel.Controls.Add(Me.lblUser, 0, 0)
        Me.MainPanel.Controls.Add(Me.Database, 1, 2)
        Me.MainPanel.Controls.Add(Me.lblAccessUser, 0, 4)
        Me.MainPanel.Controls.Add(Me.Password, 1, 1)
        Me.MainPanel.Controls.Add(Me.User, 1, 0)
        Me.MainPanel.Controls.Add(Me.AccessUser, 1, 4)
        Me.MainPanel.Controls.Add(Me.AccessPassword, 1, 5)
        Me.MainPanel.Controls.Add(Me.lblDB, 0, 2)
        Me.MainPanel.Controls.Add(Me.lblPwd, 0, 1)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.RowCount = 7
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainPanel.Size = New System.Drawing.Size(394, 159)
        Me.MainPanel.TabIndex = 0
        '
        'btBrowse
        '
        Me.btBrowse.AutoSize = True
        Me.btBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btBrowse.Location = New System.Drawing.Point(311, 55)
        Me.btBrowse.Name = "btBrowse"
        Me.btBrowse.Size = New System.Drawing.Size(80, 25)
        Me.btBrowse.TabIndex = 6
        Me.btBrowse.Text = "&Browse D"
        Me.btBrowse.UseVisualStyleBackColor = True
        '
        'ButtonPanel
        '
        Me.ButtonPanel.AutoSize = True
        Me.ButtonPanel.ColumnCount = 5
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ButtonPanel.Controls.Add(Me.btOK, 3, 0)
        Me.ButtonPanel.Controls.Add(Me.btCancel, 4, 0)
        Me.ButtonPanel.Controls.Add(Me.btMore, 1, 0)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 159)
        Me.ButtonPanel.Name = "ButtonPanel"
        Me.ButtonPanel.RowCount = 1
        Me.ButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ButtonPanel.Size = New System.Drawing.Size(394, 29)
        Me.ButtonPanel.TabIndex = 1
        '
        'btOK
        '
        Me.btOK.AutoSize = True
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(245, 3)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(70, 23)
        Me.btOK.TabIndex = 0
        Me.btOK.Text = "&OK D"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.AutoSize = True
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(321, 3)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(70, 23)
        Me.btCancel.TabIndex = 2
        Me.btCancel.Text = "Cancel D"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btMore
        '
        Me.btMore.AutoSize = True
        Me.btMore.Location = New System.Drawing.Point(149, 3)
        Me.btMore.Name = "btMore"
        Me.btMore.Size = New System.Drawing.Size(70, 23)
        Me.btMore.TabIndex = 1
        Me.btMore.Text = "&More D"
        Me.btMore.UseVisualStyleBackColor = True
        '
        'AccessLogonErrorProvider
        '
        Me.AccessLogonErrorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.AccessLogonErrorProvider.ContainerControl = Me
        Me.AccessLogonErrorProvider.DataSource = Me.AccessLogonBindingSource
        '
        'frmLogonAccess
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(394, 188)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.ButtonPanel)
        Me.MaximizeBox = False
        Me.Name = "frmLogonAccess"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MS Access Logon D"
        CType(Me.AccessLogonBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ButtonPanel.PerformLayout()
        CType(Me.AccessLogonErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblPwd As System.Windows.Forms.Label
    Friend WithEvents lblDB As System.Windows.Forms.Label
    Friend WithEvents lblAccessUser As System.Windows.Forms.Label
    Friend WithEvents lblAccessPwd As System.Windows.Forms.Label
    Friend WithEvents User As System.Windows.Forms.TextBox
    Friend WithEvents Password As System.Windows.Forms.TextBox
    Friend WithEvents Database As System.Windows.Forms.TextBox
    Friend WithEvents AccessUser As System.Windows.Forms.TextBox
    Friend WithEvents AccessPassword As System.Windows.Forms.TextBox
    Friend WithEvents MainPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btBrowse As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btMore As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents AccessLogonBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents AccessLogonErrorProvider As System.Windows.Forms.ErrorProvider
End Class
