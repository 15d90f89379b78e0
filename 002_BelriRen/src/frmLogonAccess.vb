' Shows a logon dialog for a database file: SetLogonData fills an AccessLogonData object from a
' passed logon record, with fallbacks from the stored access settings, and binds it to the form's
' controls. Validation comes from IDataErrorInfo on that object and shows through an
' ErrorProvider; OK_Click keeps the dialog open while any bound control still shows an error.
' GetLogondata copies the edited values back afterwards, so SetLogonData must run before the form
' is used. The form's height stays fixed, through its size limits and through the WndProc hit-test
' remapping.
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging

Friend Class frmLogonAccess
    ''' <summary>
    ''' One shared logger for the class; every handler below writes its caught exceptions here
    ''' before showing a generic message.
    ''' </summary>
    Private Shared ReadOnly m_Logger As ILog = CLogManager.GetLogger(GetType(frmLogonAccess))

    ''' <summary>
    ''' Data object behind AccessLogonBindingSource, holding the logon values that the form's
    ''' controls are bound to.
    ''' </summary>
    Public Class AccessLogonData
        Implements System.ComponentModel.INotifyPropertyChanged
        Implements System.ComponentModel.IDataErrorInfo


        ' Fields
        Private m_User As String
        Private m_Password As String
        Private m_Database As String
        Private m_AccessUser As String
        Private m_AccessPassword As String
        ''' <summary>
        ''' Only read by the Password validation; changing it raises no PropertyChanged, so it is
        ''' set before the object is bound.
        ''' </summary>
        Private m_EditMode As Boolean = False

        ' Properties
        Public Property User() As String
            Get
                Return m_User
            End Get
            Set(ByVal aValue As String)
                ' The event fires only on a real change. Two Nothing values compare equal, but
                ' Nothing against an empty string compares unequal, so that change still raises
                ' it.
                If String.Compare(m_User, aValue, StringComparison.InvariantCulture) <> 0 Then
                    m_User = aValue
                    NotifyPropertyChanged("User")
                End If
            End Set
        End Property

        Public Property Password() As String
            Get
                Return m_Password
            End Get
            Set(ByVal aValue As String)
                If String.Compare(m_Password, aValue, StringComparison.InvariantCulture) <> 0 Then
                    m_Password = aValue
                    NotifyPropertyChanged("Password")
                End If
            End Set
        End Property

        Public Property Database() As String
            Get
                Return m_Database
            End Get
            Set(ByVal aValue As String)
                If String.Compare(m_Database, aValue, StringComparison.InvariantCulture) <> 0 Then
                    m_Database = aValue
                    NotifyPropertyChanged("Database")
                End If
            End Set
        End Property

        Public Property AccessUser() As String
            Get
                Return m_AccessUser
            End Get
            Set(ByVal aValue As String)
                If String.Compare(m_AccessUser, aValue, StringComparison.InvariantCulture) <> 0 Then
                    m_AccessUser = aValue
                    NotifyPropertyChanged("AccessUser")
                End If
            End Set
        End Property

        Public Property AccessPassword() As String
            Get
                Return m_AccessPassword
            End Get
            Set(ByVal aValue As String)
                If String.Compare(m_AccessPassword, aValue, StringComparison.InvariantCulture) <> 0 Then
                    m_AccessPassword = aValue
                    NotifyPropertyChanged("AccessPassword")
                End If
            End Set
        End Property

        Public Property EditMode() As Boolean
            Get
                Return m_EditMode
            End Get
            Set(ByVal value As Boolean)
                m_EditMode = value
            End Set
        End Property

        ' Events
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ' Methods
        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub

        ''' <summary>
        ''' Always Nothing, so the object reports no error for itself as a whole; all messages come
        ''' per property from Item.
        ''' </summary>
        Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get

                ' Returns a message for an invalid property and Nothing otherwise. User and
                ' Database must not be empty. Password may be empty only in edit mode. AccessUser
                ' and AccessPassword are never checked, so they never block OK.
                Select Case columnName
                    Case "User"
                        If String.IsNullOrEmpty(User) Then Return R3Text("LOU", Nothing)
                    Case "Password"
                        If String.IsNullOrEmpty(Password) AndAlso Not EditMode Then Return R3Text("924", Nothing)
                    Case "Database"
                        If String.IsNullOrEmpty(Database) Then Return R3Text("LOV", Nothing)
                End Select
                Return Nothing
            End Get
        End Property

    End Class

    Private m_AccessLogonData As AccessLogonData
    Private m_HeightOrig As Integer

    Friend Sub SetLogonData(ByVal aLogonData As SAPConsBase.CLogonData, Optional ByVal aEditMode As Boolean = False)
        Dim loAccessSettings As CAccessConfigSection = CSettings.LoadAccessSettings()
        ' Each value comes from the passed record when it is not empty. Otherwise User and
        ' Database fall back to the stored access settings, AccessUser to "Admin", and the
        ' passwords to an empty string. Example: a record with an empty User and a settings user
        ' "u1" gives User = "u1".
        m_AccessLogonData = New AccessLogonData With {.User = If(Not String.IsNullOrEmpty(aLogonData.User), aLogonData.User, loAccessSettings.AccessElement.User), _
                                                      .Password = If(Not String.IsNullOrEmpty(aLogonData.Password), aLogonData.Password, String.Empty), _
                                                      .Database = If(Not String.IsNullOrEmpty(aLogonData.SystemId), aLogonData.SystemId, loAccessSettings.AccessElement.Database), _
                                                      .AccessUser = If(Not String.IsNullOrEmpty(aLogonData.AccessUser), aLogonData.AccessUser, "Admin"), _
                                                      .AccessPassword = If(Not String.IsNullOrEmpty(aLogonData.AccessPassword), aLogonData.AccessPassword, String.Empty)}
        m_AccessLogonData.EditMode = aEditMode
        ' Binding happens only after EditMode is set, so the first validation of Password already
        ' knows whether an empty value is allowed.
        AccessLogonBindingSource.DataSource = m_AccessLogonData

        ' The access credential fields start hidden on every call; only More_Click shows them
        ' again.
        AccessUser.Visible = False
        AccessPassword.Visible = False
        lblAccessUser.Visible = False
        lblAccessPwd.Visible = False
    End Sub

    ''' <summary>
    ''' Does nothing when passed Nothing. The display name is built from the user and the database,
    ''' e.g. "u1" and "C:\a.mdb" give "u1 @ C:\a.mdb".
    ''' </summary>
    Friend Sub GetLogondata(ByRef aLogonData As SAPConsBase.CLogonData)
        If aLogonData IsNot Nothing Then
            With m_AccessLogonData
                aLogonData.Name = .User & " @ " & .Database
                aLogonData.User = .User
                aLogonData.Password = .Password
                aLogonData.SystemId = .Database
                aLogonData.AccessUser = .AccessUser
                aLogonData.AccessPassword = .AccessPassword
            End With
        End If
    End Sub

#Region "private"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Der Bitmap Handle liefert die Ikone zurück
        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
        Text = R3Text("LOS", Nothing)
        AccessibleName = Text
        'Texte im Formular setzen
        btOK.Text = R3Text("OKY", Nothing)             'IDOK
        btCancel.Text = R3Text("CNL", Nothing)         'IDCANCEL
        btBrowse.Text = R3Text("BRW", Nothing)         '&Browse
        btMore.Text = R3Text("MOR", Nothing)           '&More

        lblUser.Text = R3Text("USN", Nothing)          '&User
        lblPwd.Text = R3Text("PW1", Nothing)           '&Password
        lblDB.Text = R3Text("LO5", Nothing)            '&Database
        lblAccessUser.Text = R3Text("USA", Nothing)    '&Access User
        lblAccessPwd.Text = R3Text("PWA", Nothing)     'Access P&wd

        'Appearance setzen
        SetFontSettings(Me)
        ' A negative padding pulls the error icon back over the right edge of each text box
        ' instead of beside it.
        AccessLogonErrorProvider.SetIconPadding(User, -20)
        AccessLogonErrorProvider.SetIconPadding(Password, -20)
        AccessLogonErrorProvider.SetIconPadding(Database, -20)

    End Sub


    Private Sub LogonForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim loFormScreen As Screen = Screen.FromControl(Me)
        ' Restrict size to visible area on current screen
        MinimumSize = New Size(Width, Height)
        MaximumSize = New Size(loFormScreen.WorkingArea.Width, Height)
        m_HeightOrig = Height

        ' Focus goes to the first empty field of user then password; if both are filled, the
        ' default focus is kept.
        If String.IsNullOrEmpty(User.Text) Then
            ActiveControl = User
        ElseIf String.IsNullOrEmpty(Password.Text) Then
            ActiveControl = Password
        End If

    End Sub

    Private Sub Browse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btBrowse.Click
        Try

            Using lOpenFileDlg As OpenFileDialog = New OpenFileDialog
                lOpenFileDlg.Filter = "MS Access Database (*.mdb)|*.mdb|All files (*.*)|*.*"
                lOpenFileDlg.Title = R3Text("LGA", Nothing)
                If lOpenFileDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' Setting the property on the data object raises PropertyChanged, which
                    ' updates the bound Database field and its validation.
                    m_AccessLogonData.Database = lOpenFileDlg.FileName
                End If
            End Using
        Catch ex As Exception
            m_Logger.Error("btnBrowse_Click", ex)
            MessageBox.Show("An error occured", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    Private Sub More_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btMore.Click
        Try
            Dim loFormScreen As Screen = Screen.FromControl(Me)
            Dim liMinWidth As Integer = MinimumSize.Width
            ' Restrict size to visible area on current screen
            MaximumSize = New Size(0, 0)
            MinimumSize = New Size(0, 0)
            ' Disabled so the expansion happens only once per dialog.
            btMore.Enabled = False
            AccessUser.Visible = True
            AccessPassword.Visible = True
            lblAccessUser.Visible = True
            lblAccessPwd.Visible = True
            MinimumSize = New Size(liMinWidth, Height)
            MaximumSize = New Size(loFormScreen.WorkingArea.Width, Height)
        Catch ex As Exception
            m_Logger.Error("btnMore_Click", ex)
            MessageBox.Show("An error occured", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOK.Click
        Try
            Dim loErrCtrl As Control = Nothing
            ' If a bound control still shows an error, it gets the focus, and resetting
            ' DialogResult to None keeps the form open.
            If HasError(Me, AccessLogonErrorProvider, loErrCtrl) Then
                loErrCtrl.Focus()
                DialogResult = System.Windows.Forms.DialogResult.None
            End If
        Catch ex As Exception
            m_Logger.Error("btnOpen_Click", ex)
            MessageBox.Show("An error occured", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


    ''' <summary>
    ''' Searches depth first through all nested controls and returns at the first control that has
    ''' data bindings and a non-empty error text. Controls without bindings are not checked
    ''' themselves, but their children still are. aFirstErrorControl is only assigned when an error
    ''' is found.
    ''' </summary>
    Private Function HasError(ByVal aControl As Control, ByVal aErrorProvider As ErrorProvider, Optional ByRef aFirstErrorControl As Control = Nothing) As Boolean
        For Each loControl As Control In aControl.Controls
            If loControl.DataBindings.Count > 0 AndAlso Not String.IsNullOrEmpty(aErrorProvider.GetError(loControl)) Then
                aFirstErrorControl = loControl
                Return True
            End If
            If HasError(loControl, aErrorProvider, aFirstErrorControl) Then
                Return True
            End If
        Next
        Return False
    End Function


    ' WM_NCHITTEST:
    ' The height stays fixed: the vertical sizing areas of the border are
    ' answered as caption, side borders or client area.
    Protected Overrides Sub WndProc(ByRef aMess As System.Windows.Forms.Message)
        ' The default handling runs first, so that its hit-test result exists and can be remapped
        ' below; any other message passes through unchanged.
        MyBase.WndProc(aMess)
        If aMess.Msg = &H84 Then
            ' WM_NCHITTEST
            Select Case aMess.Result.ToInt32
                Case 12 ' HTTOP
                    aMess.Result = New IntPtr(2) ' HTCAPTION
                Case 13 ' HTTOPLEFT
                    aMess.Result = New IntPtr(10) ' HTLEFT
                Case 14 ' HTTOPRIGHT
                    aMess.Result = New IntPtr(11) ' HTRIGHT
                Case 15 ' HTBOTTOM
                    ' The bottom edge counts as client area, so it shows no resize cursor and
                    ' dragging there does nothing.
                    aMess.Result = New IntPtr(1) ' HTCLIENT
                Case 16 ' HTBOTTOMLEFT
                    aMess.Result = New IntPtr(10) ' HTLEFT
                Case 17 ' HTBOTTOMRIGHT
                    aMess.Result = New IntPtr(11) ' HTRIGHT
            End Select
        End If

    End Sub

#End Region
End Class
