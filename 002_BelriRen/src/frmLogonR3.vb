' Collects the connection and logon parameters of a CLogonData in a dialog, edits them through the
' nested bindable R3LogonData object and copies them back. SetLogonData has to run before the form
' loads: it builds a new R3LogonData, copies the values in while IsInitializing blocks the server
' lookup and parameter fill, then binds the object through R3LogonDataBindingSource and fills the
' connection-type combo. Validation text comes from the IDataErrorInfo indexer, and HasError and
' ShowControlTab use R3LogonErrorProvider to find and show the first bound control with an error,
' both on load and on OK. GetLogonData copies the edited values back after the dialog closes. The
' shared m_SystemServers map feeds both the system combo and the automatic server fill.
Imports SAPConsBase.GeneralTools
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsR3
Imports System.ComponentModel

Imports SAPConsBase.Logging

Friend Class frmLogonR3

    ''' <summary>
    ''' Shared logger for every instance of the form; it records the dialog start and any exception
    ''' caught in btnOK_Click.
    ''' </summary>
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmLogonR3))

#Region "class R3LoginData"
    ''' <summary>
    ''' Bindable model behind the form's controls. Every string getter returns String.Empty instead
    ''' of Nothing, so validation and name building can test and concatenate values without null
    ''' checks. Each setter acts only when the value really changes, so assigning the same value
    ''' again raises no PropertyChanged and runs no side effects.
    ''' </summary>
    Private Class R3LogonData
        Implements INotifyPropertyChanged
        Implements IDataErrorInfo

        Private m_Name As String
        Private m_SAPRouter As String
        Private m_User As String
        Private m_Password As String
        Private m_SystemID As String
        Private m_Langu As String
        Private m_Client As String
        Private m_Group As String
        Private m_Server As String
        Private m_InstanceNumber As String
        Private m_CodePage As String

        Private m_IsSNC As Boolean
        Private m_SNCName As String

        Private m_ConnectionType As LogonSubtype

        ''' <summary>
        ''' When True, only the Name validation error is suppressed; every other rule in the indexer
        ''' still applies.
        ''' </summary>
        Private m_Silent As Boolean
        ''' <summary>
        ''' In edit mode an empty password is not reported as an error, and the form keeps the
        ''' password box disabled.
        ''' </summary>
        Private m_IsEditMode As Boolean = False

        Public Sub New(Optional ByVal aSilent As Boolean = False)
            m_Silent = aSilent
        End Sub

        ''' <summary>
        ''' While True, UpdateServer and UpdateParameters return at once, so values copied in by
        ''' SetLogonData are not overwritten by lookups that their own setters trigger.
        ''' </summary>
        Public Property IsInitializing As Boolean

        Public Property Name As String
            Get
                If m_Name Is Nothing Then
                    Return String.Empty
                End If
                Return m_Name
            End Get
            Set(ByVal value As String)
                ' After storing the new name, the setter hands it and the current connection
                ' fields to CSapLogonIni.FillR3Parameters through UpdateParameters. That call is
                ' skipped during initialization.
                If String.Compare(m_Name, value, StringComparison.InvariantCulture) <> 0 Then
                    m_Name = value
                    UpdateParameters()
                    NotifyPropertyChanged("Name")
                End If
            End Set
        End Property

        Public Property SystemID As String
            Get
                If m_SystemID Is Nothing Then
                    Return String.Empty
                End If
                Return m_SystemID
            End Get
            Set(ByVal value As String)
                ' The order matters: BuildName refreshes a generated title first, then
                ' UpdateServer looks up the new id in m_SystemServers. When the server changes,
                ' the Server setter raises its own notification before "SystemID" is raised.
                If String.Compare(m_SystemID, value, StringComparison.InvariantCulture) <> 0 Then
                    m_SystemID = value
                    BuildName()
                    UpdateServer()
                    NotifyPropertyChanged("SystemID")
                End If
            End Set
        End Property

        Public Property User As String
            Get
                If m_User Is Nothing Then
                    Return String.Empty
                End If
                Return m_User
            End Get
            Set(ByVal value As String)
                ' The user is part of a generated title, so a change rebuilds it. Password, group
                ' and server changes do not.
                If String.Compare(m_User, value, StringComparison.InvariantCulture) <> 0 Then
                    m_User = value
                    BuildName()
                    NotifyPropertyChanged("User")
                End If
            End Set
        End Property

        Public Property Password As String
            Get
                If m_Password Is Nothing Then
                    Return String.Empty
                End If
                Return m_Password
            End Get
            Set(ByVal value As String)
                ' String.Compare treats Nothing as less than any string. On a fresh instance,
                ' setting String.Empty (as SetLogonData does) therefore still counts as a change
                ' and raises "Password".
                If String.Compare(m_Password, value, StringComparison.InvariantCulture) <> 0 Then
                    m_Password = value
                    NotifyPropertyChanged("Password")
                End If
            End Set
        End Property

        Public Property Group As String
            Get
                If m_Group Is Nothing Then
                    Return String.Empty
                End If
                Return m_Group
            End Get
            Set(ByVal value As String)
                If String.Compare(m_Group, value, StringComparison.InvariantCulture) <> 0 Then
                    m_Group = value
                    NotifyPropertyChanged("Group")
                End If
            End Set
        End Property

        Public Property Client As String
            Get
                If m_Client Is Nothing Then
                    Return String.Empty
                End If
                Return m_Client
            End Get
            Set(ByVal value As String)
                ' The arguments are in the reverse order to the other setters, but only equality
                ' with zero is tested, so the outcome is the same.
                If String.Compare(value, m_Client, StringComparison.InvariantCulture) <> 0 Then
                    m_Client = value
                    BuildName()
                    NotifyPropertyChanged("Client")
                End If
            End Set
        End Property

        Public Property Server As String
            Get
                If m_Server Is Nothing Then
                    Return String.Empty
                End If
                Return m_Server
            End Get
            Set(ByVal value As String)
                If String.Compare(m_Server, value, StringComparison.InvariantCulture) <> 0 Then
                    m_Server = value
                    NotifyPropertyChanged("Server")
                End If
            End Set
        End Property

        Public Property SAPRouter As String
            Get
                If m_SAPRouter Is Nothing Then
                    Return String.Empty
                End If
                Return m_SAPRouter
            End Get
            Set(ByVal value As String)
                If String.Compare(m_SAPRouter, value, StringComparison.InvariantCulture) <> 0 Then
                    m_SAPRouter = value
                    NotifyPropertyChanged("SAPRouter")
                End If
            End Set
        End Property

        Public Property InstanceNumber As String
            Get
                If m_InstanceNumber Is Nothing Then
                    Return String.Empty
                End If
                Return m_InstanceNumber
            End Get
            Set(ByVal value As String)
                If String.Compare(m_InstanceNumber, value, StringComparison.InvariantCulture) <> 0 Then
                    m_InstanceNumber = value
                    NotifyPropertyChanged("InstanceNumber")
                End If
            End Set
        End Property

        Public Property Language As String
            Get
                If m_Langu Is Nothing Then
                    Return String.Empty
                End If
                Return m_Langu
            End Get
            Set(ByVal value As String)
                If String.Compare(m_Langu, value, StringComparison.InvariantCulture) <> 0 Then
                    m_Langu = value
                    NotifyPropertyChanged("Language")
                End If
            End Set
        End Property

        Public Property SNCName As String
            Get
                If m_SNCName Is Nothing Then
                    Return String.Empty
                End If

                Return m_SNCName
            End Get
            Set(ByVal value As String)
                If String.Compare(m_SNCName, value, StringComparison.InvariantCulture) <> 0 Then
                    m_SNCName = value
                    NotifyPropertyChanged("SNCName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Switching IsSNC does not rebuild the title by itself. The " SNC " form of the name
        ''' appears only at the next BuildName call.
        ''' </summary>
        Public Property IsSNC As Boolean
            Get
                Return m_IsSNC
            End Get
            Set(ByVal value As Boolean)
                If m_IsSNC <> value Then
                    m_IsSNC = value
                    NotifyPropertyChanged("IsSNC")
                End If
            End Set
        End Property

        Public Property CodePage As String
            Get
                If m_CodePage Is Nothing Then
                    Return String.Empty
                End If

                Return m_CodePage
            End Get
            Set(ByVal value As String)
                If String.Compare(m_CodePage, value, StringComparison.InvariantCulture) <> 0 Then
                    m_CodePage = value
                    NotifyPropertyChanged("CodePage")
                End If
            End Set
        End Property

        Public Property ConnectionType As LogonSubtype
            Get
                Return m_ConnectionType
            End Get
            Set(ByVal value As LogonSubtype)
                If m_ConnectionType <> value Then
                    m_ConnectionType = value
                    NotifyPropertyChanged("ConnectionType")
                End If
            End Set
        End Property

        Public Property IsEditMode As Boolean
            Get
                Return m_IsEditMode
            End Get
            Set(ByVal value As Boolean)
                ' Raises no PropertyChanged, so bound controls are not refreshed. The form sets
                ' txtPassword.Enabled itself in SetLogonData and chbSNC_CheckedChanged.
                m_IsEditMode = value
            End Set
        End Property

        ''' <summary>
        ''' Gate for BuildName. It stays False unless chbTitleGen sets it, so a title loaded by
        ''' SetLogonData is kept.
        ''' </summary>
        Public Property CanGenerateName As Boolean
        ''' <summary>Bound to the hidden check box chbSavePassw; passwords are not saved.</summary>
        Public Property SavePassword As Boolean
#Region "PropertyChanged"
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Writes m_Name directly rather than through the Name setter, so UpdateParameters is not
        ''' run for a generated title. Example: User "U1", SystemID "ABC", Client "100" gives "U1 @
        ''' ABC(100)". With IsSNC set, the same values give "SNC  @ ABC(100)", with two spaces from
        ''' the joined literals.
        ''' </summary>
        Public Sub BuildName()
            If Not Me.CanGenerateName Then
                Return
            End If

            If Me.IsSNC Then
                m_Name = "SNC " & " @ " & Me.SystemID & "(" & Me.Client & ")"
            Else
                m_Name = Me.User & " @ " & Me.SystemID & "(" & Me.Client & ")"
            End If
            NotifyPropertyChanged("Name")
        End Sub

        ''' <summary>
        ''' The server is replaced only when the id is a key in the map. An unknown id leaves the
        ''' previous server in place. SystemID never returns Nothing, so the lookup key is never
        ''' null.
        ''' </summary>
        Private Sub UpdateServer()
            If Me.IsInitializing Then
                Return
            End If

            Dim lServer As String = String.Empty
            If m_SystemServers.TryGetValue(Me.SystemID, lServer) Then
                Me.Server = lServer
            End If
        End Sub

        Private Sub UpdateParameters()
            If Me.IsInitializing Then
                Return
            End If

            CSapLogonIni.FillR3Parameters(Me.Name, Me.SystemID, Me.SAPRouter, Me.InstanceNumber, Me.Server, Me.ConnectionType, Me.Group, Me.SNCName, Me.IsSNC, Me.CodePage)
        End Sub

        ''' <summary>
        ''' Bound controls and the error provider re-read the named property when this event is
        ''' raised.
        ''' </summary>
        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub
#End Region
#Region "IDataErrorInfo"

        ''' <summary>
        ''' The object-level error is always Nothing, so only per-property messages are ever
        ''' reported.
        ''' </summary>
        ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the message text for the named property, or Nothing when the value is
        ''' acceptable. Property names not listed below are never in error.
        ''' </summary>
        Default ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get

                Select Case columnName

                    Case "Name"
                        ' An empty title is an error only for a non-silent instance.
                        If m_Silent OrElse Not String.IsNullOrEmpty(Me.Name) Then
                            Return Nothing
                        Else
                            Return Declaration.R3Text("LOJ", Nothing)
                        End If

                    Case "User"
                        ' The user may be empty only when IsSNC is set.
                        If String.IsNullOrEmpty(Me.User) AndAlso Not Me.IsSNC Then
                            Return Declaration.R3Text("LOZ", Nothing)
                        Else
                            Return Nothing
                        End If

                    Case "Password"
                        ' The password is required only without IsSNC and outside edit mode. A
                        ' stored entry opened for editing therefore validates with an empty
                        ' password.
                        If String.IsNullOrEmpty(Me.Password) AndAlso Not Me.IsSNC AndAlso Not Me.IsEditMode Then
                            Return Declaration.R3Text("924", Nothing)
                        Else
                            Return Nothing
                        End If
                    Case "SNCName"
                        ' The SNC name is the counterpart of the user check: it is required only
                        ' when IsSNC is set, and it reuses the same message key.
                        If String.IsNullOrEmpty(Me.SNCName) AndAlso Me.IsSNC Then
                            Return Declaration.R3Text("LOZ", Nothing)
                        Else
                            Return Nothing
                        End If
                    Case "Client"
                        If String.IsNullOrEmpty(Me.Client) Then
                            Return Declaration.R3Text("LOG", Nothing)
                        Else
                            Return Nothing
                        End If
                    Case "Server"
                        ' The server is always required. The message key depends on the type: R3
                        ' shares its key with the group error, and R3Logon shares its key with the
                        ' instance-number error.
                        If String.IsNullOrEmpty(Me.Server) Then
                            If Me.ConnectionType = LogonSubtype.R3 Then
                                Return Declaration.R3Text("LOY", Nothing)
                            Else
                                Return Declaration.R3Text("LOX", Nothing)
                            End If
                        Else
                            Return Nothing
                        End If
                    Case "Group"
                        ' The group is required only for the R3 connection type.
                        If String.IsNullOrEmpty(Me.Group) AndAlso Me.ConnectionType = LogonSubtype.R3 Then
                            Return Declaration.R3Text("LOY", Nothing)
                        Else
                            Return Nothing
                        End If
                    Case "InstanceNumber"
                        ' The instance number is required only for R3Logon, mirroring the group
                        ' rule for R3.
                        If String.IsNullOrEmpty(Me.InstanceNumber) And Me.ConnectionType = LogonSubtype.R3Logon Then
                            Return Declaration.R3Text("LOX", Nothing)
                        Else
                            Return Nothing
                        End If
                    Case "SystemID"
                        If String.IsNullOrEmpty(Me.SystemID) Then
                            Return Declaration.R3Text("LOH", Nothing)
                        Else
                            Return Nothing
                        End If
                End Select

                Return Nothing
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "Members"
    ''' <summary>
    ''' Replaced by each SetLogonData call, and reassigned in btnOK_Click from the binding source's
    ''' current item.
    ''' </summary>
    Private m_R3LogonData As R3LogonData
    ''' <summary>
    ''' Items of the connection-type combo: exactly two entries, cleared and rebuilt on every
    ''' SetLogonData.
    ''' </summary>
    Private ReadOnly m_ConnectionTypeCollection As New BindingList(Of CLookupData(Of LogonSubtype, String))
    ''' <summary>
    ''' Shared map from system id to server. Every constructor call replaces it, and
    ''' R3LogonData.UpdateServer reads it.
    ''' </summary>
    Private Shared m_SystemServers As Dictionary(Of String, String)


#End Region

#Region "Constructor"
    Public Sub New()

        InitializeComponent()

        m_Log.Info("R/3 Logon: start")

        ' The window icon is taken from the ribbon image list entry "saplogon".
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("saplogon"))

        Utils.SetFontSettings(Me)

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = Declaration.R3Text("LOR", Nothing)
        Me.AccessibleName = Me.Text

        ' All captions and tooltips below are looked up by key through Declaration.R3Text.
        Me.btnOK.Text = Declaration.R3Text("OKY", Nothing)
        Me.btnCancel.Text = Declaration.R3Text("CNL", Nothing)

        Me.lbClient.Text = Declaration.R3Text("LO4", Nothing)
        Me.lbCodepage.Text = Declaration.R3Text("LOP", Nothing)
        Me.lbServer.Text = Declaration.R3Text("LO8", Nothing)
        Me.lbInstanceNumber.Text = Declaration.R3Text("LO9", Nothing)
        Me.lbGroup.Text = Declaration.R3Text("LO6", Nothing)
        Me.lbLanguage.Text = Declaration.R3Text("LO7", Nothing)
        Me.lbUser.Text = Declaration.R3Text("USN", Nothing)
        Me.lbPassword.Text = Declaration.R3Text("PW1", Nothing)
        Me.lbSystem.Text = Declaration.R3Text("SYS", Nothing)
        Me.lblConnectionType.Text = Declaration.R3Text("LOT", Nothing)

        Me.chbTitleGen.Text = Declaration.R3Text("GDS", Nothing)
        Me.lbSAPRouter.Text = Declaration.R3Text("SRT", Nothing)
        Me.lbSNCName.Text = Declaration.R3Text("SNC", Nothing)
        Me.chbSNC.Text = Declaration.R3Text("SNE", Nothing)
        Me.lbTitle.Text = Declaration.R3Text("DSC", Nothing)
        Me.chbSavePassw.Text = Declaration.R3Text("PWS", Nothing)

        ' tbUser and tbConnection are tab pages of tabR3Logon. tbConnection is the page the Load
        ' handler selects.
        Me.tbUser.Text = Declaration.R3Text("USN", Nothing)
        Me.tbConnection.Text = Declaration.R3Text("STG", Nothing)

        Me.R3LogonToolTip.SetToolTip(Me.btnOK, Declaration.R3Text("900", Nothing))
        Me.R3LogonToolTip.SetToolTip(Me.btnCancel, Declaration.R3Text("901", Nothing))

        ' The system box is sized to fit three wide characters plus 25 pixels, and the instance
        ' box to two digits plus 5. The Graphics object is only needed for measuring and is
        ' disposed at once.
        Dim g As Graphics = Me.CreateGraphics
        cboSystem.Width = CInt(g.MeasureString("MMM", Me.Font).Width) + 25
        txtInstanceNumber.Width = CInt(g.MeasureString("00", Me.Font).Width) + 5
        g.Dispose()

        ' The title combo lists the saved connections returned by CSapLogonIni.
        cboTitle.Items.AddRange(CSapLogonIni.GetSAPLogonConnections().ToArray)

        ' The same map fills the system combo and later drives the automatic server fill.
        m_SystemServers = CSapLogonIni.GetR3SystemServers()
        cboSystem.Items.AddRange(m_SystemServers.Keys.ToArray)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' The designed size becomes the minimum, so the form can grow but not shrink. The maximum is
    ''' the working area of the screen that shows it.
    ''' </summary>
    Private Sub frmR3Logon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim aScreen As Screen = Screen.FromControl(Me)
        Me.MinimumSize = New Size(Me.Width, Me.Height)
        Me.MaximumSize = New Size(aScreen.WorkingArea.Width, aScreen.WorkingArea.Height)

        Dim lFirstErroControl As Control = Nothing
        ' With no system or no server, the connection tab is opened and no error search is made.
        ' Otherwise, the tab of the first control in error is shown and that control gets focus.
        If String.IsNullOrEmpty(m_R3LogonData.SystemID) OrElse String.IsNullOrEmpty(m_R3LogonData.Server) Then
            Me.tabR3Logon.SelectTab(Me.tbConnection)
        ElseIf HasError(Me, Me.R3LogonErrorProvider, lFirstErroControl) Then
            ShowControlTab(lFirstErroControl, Me.tabR3Logon)
            Me.ActiveControl = lFirstErroControl
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' The binding source's current item is the object that SetLogonData bound, so this
            ' normally reassigns the same instance.
            m_R3LogonData = CType(R3LogonDataBindingSource.Current, R3LogonData)

            Dim lFirstControl As Control = Nothing
            If HasError(Me, Me.R3LogonErrorProvider, lFirstControl) Then
                ShowControlTab(lFirstControl, Me.tabR3Logon)
                lFirstControl.Focus()

                ' Resetting DialogResult to None keeps the dialog open, so the user must clear
                ' every error before OK can close it.
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        Catch ex As Exception
            ' On an exception the dialog result is left as it was, and a warning box is shown
            ' after the error is logged.
            m_Log.Error("btnOK_Click", ex)
            MessageBox.Show("An error occured", Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first, in Controls order. A parent is tested before its children, and only controls
    ''' that have data bindings count. The first match is returned ByRef, and the search stops
    ''' there. Example: a bound textbox on the second tab page is found only after every control on
    ''' the first page has been checked.
    ''' </summary>
    Private Function HasError(ByVal aControl As Control, ByVal aErrorProvider As ErrorProvider, Optional ByRef aFirstErrorControl As Control = Nothing) As Boolean
        For Each lControl As Control In aControl.Controls
            If lControl.DataBindings.Count > 0 AndAlso Not String.IsNullOrEmpty(aErrorProvider.GetError(lControl)) Then
                aFirstErrorControl = lControl
                Return True
            ElseIf HasError(lControl, aErrorProvider, aFirstErrorControl) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Walks up the Parent chain until it reaches a TabPage contained in aTabs and selects it. It
    ''' returns False when the chain ends without such a page, for example for a control outside the
    ''' tab control.
    ''' </summary>
    Private Function ShowControlTab(ByVal aControl As Control, ByVal aTabs As TabControl) As Boolean
        If aControl IsNot Nothing Then
            Dim aTab As TabPage = TryCast(aControl, TabPage)
            If aTab IsNot Nothing AndAlso aTabs.Contains(aTab) Then
                aTabs.SelectedTab = aTab
                Return True
            End If

            If ShowControlTab(aControl.Parent, aTabs) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The order matters: IsInitializing is set before any property, so setters neither look up
    ''' servers nor fill parameters. The Finally block clears it even if copying or binding throws.
    ''' </summary>
    Friend Sub SetLogonData(ByVal aLogonData As CLogonData, Optional ByVal aIsEditMode As Boolean = False, Optional ByVal aSilent As Boolean = False)
        m_R3LogonData = New R3LogonData(aSilent)
        m_R3LogonData.IsInitializing = True
        Try
            With m_R3LogonData
                .SystemID = aLogonData.SystemId
                .SAPRouter = aLogonData.SAProuter
                .User = aLogonData.User
                ' The password is always blank at the start and is never taken from aLogonData.
                .Password = String.Empty
                .Language = aLogonData.Langu
                .Client = aLogonData.Client
                .ConnectionType = aLogonData.Subtype
                .Server = aLogonData.Server

                ' Only R3Logon keeps its subtype and hides the group fields. Every other subtype
                ' is stored as R3 and gets its group copied.
                If .ConnectionType = LogonSubtype.R3Logon Then ' R3Logon
                    lbGroup.Visible = False
                    txtGroup.Visible = False
                    lbServer.Text = Declaration.R3Text("LO3", Nothing) ' "Message Server:"
                Else ' "PublicR3Logon", "CustomR3Logon", "R3Logon"
                    .ConnectionType = LogonSubtype.R3 ' fix for PublicR3Logon and CustomR3Logon
                    .Group = aLogonData.Group
                    lbServer.Text = Declaration.R3Text("LO8", Nothing) 'Application Server:"
                End If
                .InstanceNumber = aLogonData.Number
                .CodePage = aLogonData.CodePage

                ' A non-empty SNC name in the input decides IsSNC and which of the user, password
                ' and SNC boxes are enabled.
                If Not String.IsNullOrEmpty(aLogonData.SNCName) Then
                    .SNCName = aLogonData.SNCName
                    .IsSNC = True
                    txtUser.Enabled = False
                    txtPassword.Enabled = False
                Else
                    .IsSNC = False
                    txtSNCName.Enabled = False
                End If

                ' The title is set last, still during initialization, so its UpdateParameters call
                ' is skipped.
                .Name = aLogonData.Name
                .CanGenerateName = False
            End With

            m_R3LogonData.IsEditMode = aIsEditMode
            ' Edit mode overrides the SNC-based enabling above: the password box is disabled
            ' whenever aIsEditMode is True.
            Me.txtPassword.Enabled = Not aIsEditMode

            R3LogonDataBindingSource.DataSource = m_R3LogonData

            ' A retry after a refused logon sets the data again on the same dialog.
            m_ConnectionTypeCollection.Clear()
            ' Clearing the bindings first avoids binding SelectedValue twice when the data is set
            ' again, which WinForms rejects.
            cboConnectionType.DataBindings.Clear()
            m_ConnectionTypeCollection.Add(New CLookupData(Of LogonSubtype, String) With {.Key = LogonSubtype.R3, .Value = Declaration.R3Text("LOE", Nothing)})
            m_ConnectionTypeCollection.Add(New CLookupData(Of LogonSubtype, String) With {.Key = LogonSubtype.R3Logon, .Value = Declaration.R3Text("LOB", Nothing)})

            ' The member names are set before the data source, so the combo shows Value text and
            ' reports Key as SelectedValue.
            cboConnectionType.ValueMember = "Key"
            cboConnectionType.DisplayMember = "Value"
            cboConnectionType.DataSource = m_ConnectionTypeCollection


            ' Two-way binding: picking an entry writes ConnectionType, and SelectedValueChanged
            ' updates the visible fields.
            cboConnectionType.DataBindings.Add("SelectedValue", m_R3LogonData, "ConnectionType")
        Finally
            m_R3LogonData.IsInitializing = False
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing target is ignored. Otherwise every field is overwritten from the edited model.
    ''' </summary>
    Friend Sub GetLogonData(ByVal aLogonData As CLogonData)
        If aLogonData Is Nothing Then
            Return
        End If

        aLogonData.Name = m_R3LogonData.Name
        ' Fallback title when none was entered. Example: User "U1", SystemID "ABC" and an empty
        ' client give "U1 @ ABC"; with client "100" the result is "U1 @ ABC(100)".
        If String.IsNullOrEmpty(aLogonData.Name) Then
            If String.IsNullOrEmpty(m_R3LogonData.Client) Then
                aLogonData.Name = m_R3LogonData.User & " @ " & m_R3LogonData.SystemID
            Else
                aLogonData.Name = m_R3LogonData.User & " @ " & m_R3LogonData.SystemID & "(" & m_R3LogonData.Client & ")"
            End If
        End If
        aLogonData.SystemId = m_R3LogonData.SystemID
        aLogonData.SAProuter = m_R3LogonData.SAPRouter
        aLogonData.User = m_R3LogonData.User
        aLogonData.Password = m_R3LogonData.Password
        aLogonData.Langu = m_R3LogonData.Language
        aLogonData.Client = m_R3LogonData.Client
        aLogonData.Subtype = m_R3LogonData.ConnectionType
        aLogonData.Server = m_R3LogonData.Server

        ' Only the field that matters for the subtype is written: Group for R3, Number otherwise.
        ' The other field keeps whatever aLogonData already held.
        If aLogonData.Subtype = LogonSubtype.R3 Then
            aLogonData.Group = m_R3LogonData.Group
        Else
            aLogonData.Number = m_R3LogonData.InstanceNumber
        End If
        aLogonData.CodePage = m_R3LogonData.CodePage

        ' The SNC name is written only when IsSNC is set and the name is non-empty. Otherwise it
        ' is cleared, so unchecking SNC drops a stored name.
        If m_R3LogonData.IsSNC AndAlso Not String.IsNullOrEmpty(m_R3LogonData.SNCName) Then
            aLogonData.SNCName = m_R3LogonData.SNCName
        Else
            aLogonData.SNCName = String.Empty
        End If
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' For R3, the group fields are shown and the instance number is disabled. For any other value,
    ''' the group is hidden, the server label switches, and the instance number becomes editable.
    ''' </summary>
    Private Sub cboConnectionType_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboConnectionType.SelectedValueChanged
        If CInt(cboConnectionType.SelectedValue) = LogonSubtype.R3 Then
            lbGroup.Visible = True
            txtGroup.Visible = True
            lbServer.Text = Declaration.R3Text("LO8", Nothing)
            txtInstanceNumber.Enabled = False
        Else
            lbGroup.Visible = False
            txtGroup.Visible = False
            lbServer.Text = Declaration.R3Text("LO3", Nothing)
            txtInstanceNumber.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checking SNC disables user and password input. Unchecking re-enables the password box only
    ''' outside edit mode, matching the password validation rule.
    ''' </summary>
    Private Sub chbSNC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbSNC.CheckedChanged
        Dim lCheckBox As CheckBox = CType(sender, CheckBox)
        If lCheckBox.Checked Then
            txtUser.Enabled = False
            txtPassword.Enabled = False

            txtSNCName.Enabled = True
        Else
            txtUser.Enabled = True
            txtPassword.Enabled = Not m_R3LogonData.IsEditMode
            txtSNCName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' BuildName runs in both branches, but it does nothing while CanGenerateName is False. When
    ''' the box is checked, the title becomes generated and the title combo is locked.
    ''' </summary>
    Private Sub chbTitleGen_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbTitleGen.CheckedChanged

        Dim lCheckBox As CheckBox = CType(sender, CheckBox)
        If lCheckBox.Checked Then
            Me.m_R3LogonData.CanGenerateName = True
            Me.cboTitle.Enabled = False
        Else
            Me.m_R3LogonData.CanGenerateName = False
            Me.cboTitle.Enabled = True
        End If
        Me.m_R3LogonData.BuildName()
    End Sub

    ''' <summary>
    ''' Only digits and control keys such as Backspace are accepted from typed input.
    ''' </summary>
    Private Sub txtInstanceNumber_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInstanceNumber.KeyPress
        If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Typed letters are upper-cased as they are entered.
    ''' </summary>
    Private Sub cboSystem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboSystem.KeyPress
        If Char.IsLetter(e.KeyChar) Then
            e.KeyChar = Char.ToUpper(e.KeyChar)
        End If
    End Sub
#End Region

End Class
