<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogonR3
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
        Me.tabR3Logon = New System.Windows.Forms.TabControl()
        Me.tbUser = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.lbSNCName = New System.Windows.Forms.Label()
        Me.txtSNCName = New System.Windows.Forms.TextBox()
        Me.R3LogonDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.chbSNC = New System.Windows.Forms.CheckBox()
        Me.lbUser = New System.Windows.Forms.Label()
        Me.lbPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtLanguage = New System.Windows.Forms.TextBox()
        Me.chbSavePassw = New System.Windows.Forms.CheckBox()
        Me.lbLanguage = New System.Windows.Forms.Label()
        Me.lbClient = New System.Windows.Forms.Label()
        Me.txtClient = New System.Windows.Forms.TextBox()
        Me.tbConnection = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.chbTitleGen = New System.Windows.Forms.CheckBox()
        Me.lbTitle = New System.Windows.Forms.Label()
        Me.lbInstanceNumber = New System.Windows.Forms.Label()
        Me.lbSystem = New System.Windows.Forms.Label()
        Me.lbGroup = New System.Windows.Forms.Label()
        Me.lbServer = New System.Windows.Forms.Label()
        Me.txtGroup = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lbSAPRouter = New System.Windows.Forms.Label()
        Me.txtInstanceNumber = New System.Windows.Forms.TextBox()
        Me.lblConnectionType = New System.Windows.Forms.Label()
        Me.cboConnectionType = New System.Windows.Forms.ComboBox()
        Me.lbCodepage = New System.Windows.Forms.Label()
        Me.txtCodepage = New System.Windows.Forms.TextBox()
        Me.txtSAProuter = New System.Windows.Forms.TextBox()
        Me.cboSystem = New System.Windows.Forms.ComboBox()
        Me.cboTitle = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txtHost = New System.Windows.Forms.TextBox()
        Me.R3LogonErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.R3LogonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabR3Logon.SuspendLayout()
        Me.tbUser.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.R3LogonDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbConnection.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.R3LogonErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabR3Logon
        '
        Me.tabR3Logon.Controls.Add(Me.tbUser)
        Me.tabR3Logon.Controls.Add(Me.tbConnection)
        Me.tabR3Logon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabR3Logon.Location = New System.Drawing.Point(0, 0)
        Me.tabR3Logon.Name = "tabR3Logon"
        Me.tabR3Logon.SelectedIndex = 0
        Me.tabR3Logon.Size = New System.Drawing.Size(404, 283)
        Me.tabR3Logon.TabIndex = 0
        '
        'tbUser
        '
        Me.tbUser.Controls.Add(Me.TableLayoutPanel5)
        Me.tbUser.Location = New System.Drawing.Point(4, 22)
        Me.tbUser.Name = "tbUser"
        Me.tbUser.Padding = New System.Windows.Forms.Padding(3)
        Me.tbUser.Size = New System.Drawing.Size(396, 257)
        Me.tbUser.TabIndex = 3
        Me.tbUser.Text = "UserD"
        Me.tbUser.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.lbSNCName, 0, 7)
        Me.TableLayoutPanel5.Controls.Add(Me.txtSNCName, 1, 7)
        Me.TableLayoutPanel5.Controls.Add(Me.chbSNC, 0, 6)
        Me.TableLayoutPanel5.Controls.Add(Me.lbUser, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.lbPassword, 0, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.txtPassword, 1, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.txtUser, 1, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.txtLanguage, 1, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.chbSavePassw, 1, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.lbLanguage, 0, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.lbClient, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.txtClient, 1, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 9
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(390, 251)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'lbSNCName
        '
        Me.lbSNCName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbSNCName.AutoSize = True
        Me.lbSNCName.Location = New System.Drawing.Point(3, 170)
        Me.lbSNCName.Name = "lbSNCName"
        Me.lbSNCName.Size = New System.Drawing.Size(68, 26)
        Me.lbSNCName.TabIndex = 10
        Me.lbSNCName.Text = "SNC NameD"
        Me.lbSNCName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSNCName
        '
        Me.txtSNCName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "SNCName", True))
        Me.txtSNCName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSNCName.Location = New System.Drawing.Point(77, 173)
        Me.txtSNCName.Margin = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.txtSNCName.Name = "txtSNCName"
        Me.txtSNCName.Size = New System.Drawing.Size(293, 20)
        Me.txtSNCName.TabIndex = 11
        '
        'R3LogonDataBindingSource
        '
        Me.R3LogonDataBindingSource.DataSource = GetType(BelriRen.frmLogonR3)
        '
        'chbSNC
        '
        Me.chbSNC.AutoSize = True
        Me.TableLayoutPanel5.SetColumnSpan(Me.chbSNC, 2)
        Me.chbSNC.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.R3LogonDataBindingSource, "IsSNC", True))
        Me.chbSNC.Location = New System.Drawing.Point(3, 150)
        Me.chbSNC.Name = "chbSNC"
        Me.chbSNC.Size = New System.Drawing.Size(231, 17)
        Me.chbSNC.TabIndex = 9
        Me.chbSNC.Text = "Activate Secure Network Communication D"
        Me.chbSNC.UseVisualStyleBackColor = True
        '
        'lbUser
        '
        Me.lbUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbUser.AutoSize = True
        Me.lbUser.Location = New System.Drawing.Point(3, 26)
        Me.lbUser.Name = "lbUser"
        Me.lbUser.Size = New System.Drawing.Size(37, 26)
        Me.lbUser.TabIndex = 2
        Me.lbUser.Text = "UserD"
        Me.lbUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPassword
        '
        Me.lbPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbPassword.AutoSize = True
        Me.lbPassword.Location = New System.Drawing.Point(3, 52)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(61, 26)
        Me.lbPassword.TabIndex = 4
        Me.lbPassword.Text = "PasswordD"
        Me.lbPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Password", True))
        Me.txtPassword.Location = New System.Drawing.Point(77, 55)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(97, 20)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUser
        '
        Me.txtUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtUser.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUser.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "User", True))
        Me.txtUser.Location = New System.Drawing.Point(77, 29)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(97, 20)
        Me.txtUser.TabIndex = 3
        '
        'txtLanguage
        '
        Me.txtLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtLanguage.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLanguage.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Language", True))
        Me.txtLanguage.Location = New System.Drawing.Point(77, 104)
        Me.txtLanguage.MaxLength = 2
        Me.txtLanguage.Name = "txtLanguage"
        Me.txtLanguage.Size = New System.Drawing.Size(47, 20)
        Me.txtLanguage.TabIndex = 8
        '
        'chbSavePassw
        '
        Me.chbSavePassw.AutoSize = True
        Me.chbSavePassw.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.R3LogonDataBindingSource, "SavePassword", True))
        Me.chbSavePassw.Location = New System.Drawing.Point(77, 81)
        Me.chbSavePassw.Name = "chbSavePassw"
        Me.chbSavePassw.Size = New System.Drawing.Size(107, 17)
        Me.chbSavePassw.TabIndex = 6
        Me.chbSavePassw.Text = "Save passwordD"
        Me.chbSavePassw.UseVisualStyleBackColor = True
        Me.chbSavePassw.Visible = False
        '
        'lbLanguage
        '
        Me.lbLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbLanguage.AutoSize = True
        Me.lbLanguage.Location = New System.Drawing.Point(3, 101)
        Me.lbLanguage.Name = "lbLanguage"
        Me.lbLanguage.Size = New System.Drawing.Size(63, 26)
        Me.lbLanguage.TabIndex = 7
        Me.lbLanguage.Text = "LanguageD"
        Me.lbLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbClient
        '
        Me.lbClient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbClient.AutoSize = True
        Me.lbClient.Location = New System.Drawing.Point(3, 0)
        Me.lbClient.Name = "lbClient"
        Me.lbClient.Size = New System.Drawing.Size(41, 26)
        Me.lbClient.TabIndex = 0
        Me.lbClient.Text = "ClientD"
        Me.lbClient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtClient
        '
        Me.txtClient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtClient.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Client", True))
        Me.txtClient.Location = New System.Drawing.Point(77, 3)
        Me.txtClient.MaxLength = 3
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Size = New System.Drawing.Size(47, 20)
        Me.txtClient.TabIndex = 1
        '
        'tbConnection
        '
        Me.tbConnection.Controls.Add(Me.TableLayoutPanel3)
        Me.tbConnection.Location = New System.Drawing.Point(4, 22)
        Me.tbConnection.Name = "tbConnection"
        Me.tbConnection.Padding = New System.Windows.Forms.Padding(3)
        Me.tbConnection.Size = New System.Drawing.Size(396, 257)
        Me.tbConnection.TabIndex = 1
        Me.tbConnection.Text = "ConnectionD"
        Me.tbConnection.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.chbTitleGen, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lbTitle, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lbInstanceNumber, 0, 7)
        Me.TableLayoutPanel3.Controls.Add(Me.lbSystem, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lbGroup, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.lbServer, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.txtGroup, 1, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.txtServer, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.lbSAPRouter, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.txtInstanceNumber, 1, 7)
        Me.TableLayoutPanel3.Controls.Add(Me.lblConnectionType, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.cboConnectionType, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lbCodepage, 0, 8)
        Me.TableLayoutPanel3.Controls.Add(Me.txtCodepage, 1, 8)
        Me.TableLayoutPanel3.Controls.Add(Me.txtSAProuter, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.cboSystem, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.cboTitle, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 10
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(390, 251)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'chbTitleGen
        '
        Me.chbTitleGen.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chbTitleGen.AutoSize = True
        Me.chbTitleGen.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.R3LogonDataBindingSource, "CanGenerateName", True))
        Me.chbTitleGen.Location = New System.Drawing.Point(280, 5)
        Me.chbTitleGen.Name = "chbTitleGen"
        Me.chbTitleGen.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.chbTitleGen.Size = New System.Drawing.Size(107, 17)
        Me.chbTitleGen.TabIndex = 2
        Me.chbTitleGen.Text = "Auto NameD"
        Me.chbTitleGen.UseVisualStyleBackColor = True
        '
        'lbTitle
        '
        Me.lbTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbTitle.AutoSize = True
        Me.lbTitle.Location = New System.Drawing.Point(3, 0)
        Me.lbTitle.Name = "lbTitle"
        Me.lbTitle.Size = New System.Drawing.Size(100, 27)
        Me.lbTitle.TabIndex = 0
        Me.lbTitle.Text = "Connection NameD"
        Me.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbInstanceNumber
        '
        Me.lbInstanceNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbInstanceNumber.AutoSize = True
        Me.lbInstanceNumber.Location = New System.Drawing.Point(3, 179)
        Me.lbInstanceNumber.Name = "lbInstanceNumber"
        Me.lbInstanceNumber.Size = New System.Drawing.Size(96, 26)
        Me.lbInstanceNumber.TabIndex = 13
        Me.lbInstanceNumber.Text = "Instance NumberD"
        Me.lbInstanceNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbSystem
        '
        Me.lbSystem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbSystem.AutoSize = True
        Me.lbSystem.Location = New System.Drawing.Point(3, 74)
        Me.lbSystem.Name = "lbSystem"
        Me.lbSystem.Size = New System.Drawing.Size(66, 27)
        Me.lbSystem.TabIndex = 5
        Me.lbSystem.Text = "System ID D"
        Me.lbSystem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbGroup
        '
        Me.lbGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbGroup.AutoSize = True
        Me.lbGroup.Location = New System.Drawing.Point(3, 153)
        Me.lbGroup.Name = "lbGroup"
        Me.lbGroup.Size = New System.Drawing.Size(44, 26)
        Me.lbGroup.TabIndex = 11
        Me.lbGroup.Text = "GroupD"
        Me.lbGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbServer
        '
        Me.lbServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbServer.AutoSize = True
        Me.lbServer.Location = New System.Drawing.Point(3, 101)
        Me.lbServer.Name = "lbServer"
        Me.lbServer.Size = New System.Drawing.Size(93, 26)
        Me.lbServer.TabIndex = 7
        Me.lbServer.Text = "Msg/App ServerD"
        Me.lbServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtGroup
        '
        Me.txtGroup.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Group", True))
        Me.txtGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGroup.Location = New System.Drawing.Point(109, 156)
        Me.txtGroup.Name = "txtGroup"
        Me.txtGroup.Size = New System.Drawing.Size(165, 20)
        Me.txtGroup.TabIndex = 12
        '
        'txtServer
        '
        Me.txtServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServer.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Server", True))
        Me.txtServer.Location = New System.Drawing.Point(109, 104)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(165, 20)
        Me.txtServer.TabIndex = 8
        '
        'lbSAPRouter
        '
        Me.lbSAPRouter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbSAPRouter.AutoSize = True
        Me.lbSAPRouter.Location = New System.Drawing.Point(3, 127)
        Me.lbSAPRouter.Name = "lbSAPRouter"
        Me.lbSAPRouter.Size = New System.Drawing.Size(71, 26)
        Me.lbSAPRouter.TabIndex = 9
        Me.lbSAPRouter.Text = "SAP RouterD"
        Me.lbSAPRouter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInstanceNumber
        '
        Me.txtInstanceNumber.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "InstanceNumber", True))
        Me.txtInstanceNumber.Location = New System.Drawing.Point(109, 182)
        Me.txtInstanceNumber.MaxLength = 2
        Me.txtInstanceNumber.Name = "txtInstanceNumber"
        Me.txtInstanceNumber.Size = New System.Drawing.Size(70, 20)
        Me.txtInstanceNumber.TabIndex = 14
        '
        'lblConnectionType
        '
        Me.lblConnectionType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblConnectionType.AutoSize = True
        Me.lblConnectionType.Location = New System.Drawing.Point(3, 47)
        Me.lblConnectionType.Name = "lblConnectionType"
        Me.lblConnectionType.Size = New System.Drawing.Size(96, 27)
        Me.lblConnectionType.TabIndex = 3
        Me.lblConnectionType.Text = "Connection TypeD"
        Me.lblConnectionType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboConnectionType
        '
        Me.cboConnectionType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.SetColumnSpan(Me.cboConnectionType, 2)
        Me.cboConnectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboConnectionType.FormattingEnabled = True
        Me.cboConnectionType.Location = New System.Drawing.Point(109, 50)
        Me.cboConnectionType.Name = "cboConnectionType"
        Me.cboConnectionType.Size = New System.Drawing.Size(278, 21)
        Me.cboConnectionType.TabIndex = 4
        '
        'lbCodepage
        '
        Me.lbCodepage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbCodepage.AutoSize = True
        Me.lbCodepage.Location = New System.Drawing.Point(3, 205)
        Me.lbCodepage.Name = "lbCodepage"
        Me.lbCodepage.Size = New System.Drawing.Size(67, 26)
        Me.lbCodepage.TabIndex = 15
        Me.lbCodepage.Text = "Code pageD"
        Me.lbCodepage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCodepage
        '
        Me.txtCodepage.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "CodePage", True))
        Me.txtCodepage.Location = New System.Drawing.Point(109, 208)
        Me.txtCodepage.MaxLength = 4
        Me.txtCodepage.Name = "txtCodepage"
        Me.txtCodepage.Size = New System.Drawing.Size(70, 20)
        Me.txtCodepage.TabIndex = 16
        '
        'txtSAProuter
        '
        Me.txtSAProuter.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "SAPRouter", True))
        Me.txtSAProuter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSAProuter.Location = New System.Drawing.Point(109, 130)
        Me.txtSAProuter.Name = "txtSAProuter"
        Me.txtSAProuter.Size = New System.Drawing.Size(165, 20)
        Me.txtSAProuter.TabIndex = 10
        '
        'cboSystem
        '
        Me.cboSystem.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboSystem.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboSystem.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSystem.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "SystemID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboSystem.FormattingEnabled = True
        Me.cboSystem.Location = New System.Drawing.Point(109, 77)
        Me.cboSystem.Name = "cboSystem"
        Me.cboSystem.Size = New System.Drawing.Size(50, 21)
        Me.cboSystem.TabIndex = 6
        '
        'cboTitle
        '
        Me.cboTitle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboTitle.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboTitle.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.R3LogonDataBindingSource, "Name", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboTitle.FormattingEnabled = True
        Me.cboTitle.Location = New System.Drawing.Point(109, 3)
        Me.cboTitle.Name = "cboTitle"
        Me.cboTitle.Size = New System.Drawing.Size(165, 21)
        Me.cboTitle.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 283)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(404, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(331, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(255, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(90, 29)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(100, 20)
        Me.txtHost.TabIndex = 5
        '
        'R3LogonErrorProvider
        '
        Me.R3LogonErrorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.R3LogonErrorProvider.ContainerControl = Me
        Me.R3LogonErrorProvider.DataSource = Me.R3LogonDataBindingSource
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(404, 0)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Title D"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 150
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "Group"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Group D"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "Server"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Server D"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "Client"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Client D"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "User"
        Me.DataGridViewTextBoxColumn5.HeaderText = "User D"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.DataPropertyName = "Language"
        Me.DataGridViewTextBoxColumn6.HeaderText = "Language D"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "SAPRouter"
        Me.DataGridViewTextBoxColumn7.HeaderText = "SAPRouter D"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "Host"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Host D"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.DataPropertyName = "SystemNumber"
        Me.DataGridViewTextBoxColumn9.HeaderText = "SystemNumber D"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.DataPropertyName = "SNCName"
        Me.DataGridViewTextBoxColumn10.HeaderText = "SNCName D"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "CodePage"
        Me.DataGridViewTextBoxColumn11.HeaderText = "CodePage D"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        '
        'frmLogonR3
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(404, 312)
        Me.Controls.Add(Me.tabR3Logon)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "frmLogonR3"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ERP Logon D"
        Me.tabR3Logon.ResumeLayout(False)
        Me.tbUser.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.R3LogonDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbConnection.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.R3LogonErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tabR3Logon As System.Windows.Forms.TabControl
    Friend WithEvents tbConnection As System.Windows.Forms.TabPage
    Friend WithEvents tbUser As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lbSystem As System.Windows.Forms.Label
    Friend WithEvents lbGroup As System.Windows.Forms.Label
    Friend WithEvents txtGroup As System.Windows.Forms.TextBox
    Friend WithEvents R3LogonDataBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lbInstanceNumber As System.Windows.Forms.Label
    Friend WithEvents txtInstanceNumber As System.Windows.Forms.TextBox
    Friend WithEvents cboConnectionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnectionType As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lbLanguage As System.Windows.Forms.Label
    Friend WithEvents txtLanguage As System.Windows.Forms.TextBox
    Friend WithEvents lbSNCName As System.Windows.Forms.Label
    Friend WithEvents txtSNCName As System.Windows.Forms.TextBox
    Friend WithEvents chbSNC As System.Windows.Forms.CheckBox
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents lbHost As System.Windows.Forms.Label
    Friend WithEvents lbUser As System.Windows.Forms.Label
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lbTitle As System.Windows.Forms.Label
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chbSavePassw As System.Windows.Forms.CheckBox
    Friend WithEvents R3LogonErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents ServerDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HostDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lbClient As System.Windows.Forms.Label
    Friend WithEvents txtClient As System.Windows.Forms.TextBox
    Friend WithEvents R3LogonToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chbTitleGen As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lbCodepage As System.Windows.Forms.Label
    Friend WithEvents txtCodepage As System.Windows.Forms.TextBox
    Friend WithEvents lbServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lbSAPRouter As System.Windows.Forms.Label
    Friend WithEvents txtSAProuter As System.Windows.Forms.TextBox
    Friend WithEvents cboSystem As System.Windows.Forms.ComboBox
    Friend WithEvents cboTitle As System.Windows.Forms.ComboBox
End Class
