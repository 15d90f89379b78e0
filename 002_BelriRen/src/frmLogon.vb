' Presents the saved connection entries in a grid, lets the user add, edit or delete them, and
' logs on with the chosen one. m_LogonData is the in-memory list shared by every handler and bound
' to the grid through BindingSourceData. Every change to it is persisted by SaveSettings, which
' rebuilds the whole logon config section from the list. Logon picks a connector by entry type
' and, for R3 and Access, re-shows the entry dialog until the connector accepts the data or the
' user cancels. On success the form closes with DialogResult OK and leaves the connector in
' SAPConnection for the caller.
Imports System.ComponentModel
Imports System.Configuration
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports XlMousePointer = Microsoft.Office.Interop.Excel.XlMousePointer

Friend Class frmLogon


    ''' <summary>
    ''' Value returned by FocusChild in the constructor and handed back to FocusParent in
    ''' FormClosing, so the two calls pair over the form's lifetime.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmLogon))

    ''' <summary>
    ''' BindingList raises change notifications, so Add and Remove on this list show up in the grid
    ''' and fire its RowsAdded and RowsRemoved handlers.
    ''' </summary>
    Private ReadOnly m_LogonData As BindingList(Of CLogonData) = New BindingList(Of CLogonData)

    ''' <summary>
    ''' Each Logon call replaces this connector; it is set to Nothing only when Logon catches an
    ''' exception.
    ''' </summary>
    Private m_SAPConnection As ISAPConsConnector
    ''' <summary>
    ''' Get the ISAPConsConnector implementing SAP connection, or Nothing
    ''' when no connection established.
    ''' </summary>
    Public ReadOnly Property SAPConnection() As ISAPConsConnector
        Get
            Return m_SAPConnection
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Set Font
        SetFontSettings(Me)

        ' Reading Me.Handle here makes WinForms create the window handle before the form is shown.
        m_OriginalParenthWnd = FocusChild(Me.Handle)

        ' Runs after InitializeComponent because it sets texts and tooltips on the
        ' designer-created controls.
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("XLS"))

        Me.Text = R3Text("LO0")
        'Set accessible name, allows JAWS to say the Form name
        Me.AccessibleName = Me.Text

        btLogon.Text = Globals.ThisWorkbook.TextLogon
        btLogon.ToolTipText = $"{Globals.ThisWorkbook.TextLogon}: {R3Text("900")}"

        btNewR3.Text = R3Text("LOR")
        btNewR3.ToolTipText = R3Text("LO1")
        btNewAccess.Text = R3Text("LOS")
        btNewAccess.ToolTipText = R3Text("LO2")
        btEdit.ToolTipText = R3Text("EDT")
        btDelete.ToolTipText = R3Text("DEL")
        ' Mono leaves the strip laid out for the designer's texts until told.
        ToolStripButtons.PerformLayout()

        btClose.Text = R3Text("CLS")
        ToolTipLogon.SetToolTip(Me.btClose, R3Text("CLW"))

        m_LogonData.Clear()
        ' read logon data from config
        Dim aLogonDataConfig As CLogonConfigSection = CSettings.LoadLogonSettingsConfig()

        ' check if any settings have been found
        If aLogonDataConfig.LogonSettings.Count = 0 Then
            ' try to load from saplogon.ini if possible
            Try
                ' Reads into the same section object, so the loop below also sees whatever this
                ' adds. A failure is only logged and shown as a warning, and the form still opens
                ' with whatever the section holds.
                SAPConsR3.CSapLogonIni.ReadOldLogonData(aLogonDataConfig)
            Catch ex As Exception
                m_Log.Error("Exception during reading of logon data from registry/saplogon.ini", ex)
                MessageBox.Show("Unable to read logon data from registry/saplogon.ini.",
                                R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
        For Each aLogonConfigElement As CLogonConfigElement In aLogonDataConfig.LogonSettings
            Dim aLogonData = New SAPConsBase.CLogonData(aLogonConfigElement.LogonType) With {
                .Name = aLogonConfigElement.Title,
                .Subtype = aLogonConfigElement.LogonSubtype,
                .User = aLogonConfigElement.User,
                .SystemId = aLogonConfigElement.Id,
                .Langu = aLogonConfigElement.Language,
                .CodePage = aLogonConfigElement.Codepage,
                .Client = aLogonConfigElement.Client,
                .Group = aLogonConfigElement.Group,
                .Server = aLogonConfigElement.Server,
                .Number = aLogonConfigElement.Number,
                .GwHost = aLogonConfigElement.GWHost,
                .GwService = aLogonConfigElement.GWService,
                .SNCName = aLogonConfigElement.SNCName,
                .SAProuter = aLogonConfigElement.SAProuter
            }

            ' Entries without a title get a generated name, e.g. User "USR1", SystemId "PRD",
            ' Client "100" gives "USR1 @ PRD(100)", and an empty Client gives "USR1 @ PRD". The
            ' generated name is written back as Title on the next SaveSettings.
            If String.IsNullOrEmpty(aLogonData.Name) Then
                If String.IsNullOrEmpty(aLogonData.Client) Then
                    aLogonData.Name = $"{aLogonData.User} @ {aLogonData.SystemId}"
                Else
                    aLogonData.Name = $"{aLogonData.User} @ {aLogonData.SystemId}({aLogonData.Client})"
                End If
            End If
            m_LogonData.Add(aLogonData)
        Next
        ' With no entries these buttons stay off until a row is added, when the RowsAdded handler
        ' enables them again.
        If m_LogonData.Count = 0 Then
            btEdit.Enabled = False
            btDelete.Enabled = False
            btLogon.Enabled = False
        End If
        ' Bound only after the list is filled, so the grid starts with the complete set of
        ' entries.
        Me.BindingSourceData.DataSource = m_LogonData
    End Sub

    ''' <summary>
    ''' Show the form with logon data.
    ''' </summary>
    Private Sub frmLogon_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim aScreen = Screen.FromControl(Me)
        ' Resizing
        ' set minimum size to the initial size of the form which is the layout size
        Me.MinimumSize = Me.Size
        ' The form may grow up to the screen's working area, never beyond it.
        Me.MaximumSize = New Size(aScreen.WorkingArea.Width, aScreen.WorkingArea.Height)

        ' Vertical scrollbar can't be disabled in DataGridView. Therefore detection
        ' is on-Screen bounds, and adjusting size of the window accordingly.
        Dim aVScrollbar = DataGridView_LogonData.Controls.OfType(Of VScrollBar)().SingleOrDefault()

        ' Grows the form 10 pixels at a time while the grid still shows its vertical scrollbar.
        ' With a working height of 1040 and a start height of 400, it can reach 1040 at most,
        ' because 1040 + 10 fails the test.
        While aVScrollbar IsNot Nothing AndAlso aVScrollbar.Visible _
                 AndAlso Me.Size.Height + 10 <= aScreen.WorkingArea.Height
            Me.Size = New Size(Me.Size.Width, Me.Size.Height + 10)
        End While
    End Sub

    Private Sub frmLogon_FormClosing(ByVal sender As Object, ByVal e As Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Re-enable parent form locked during showing of the dialog
            FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmLogon_FormClosing", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Modify the configuration of existing system.
    ''' </summary>
    Private Sub btEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) _
                             Handles btEdit.Click
        ' Current is Nothing when the list is empty, and DirectCast passes Nothing through, which
        ' the check below catches.
        Dim aLogonData As CLogonData = DirectCast(BindingSourceData.Current, SAPConsBase.CLogonData)
        If aLogonData Is Nothing Then
            Return
        End If
        ' Only R3 entries use the R3 dialog; every other type is edited in the Access dialog.
        If aLogonData.Type = LogonType.R3 Then
            Using frmLogonR3 = New frmLogonR3
                frmLogonR3.SetLogonData(aLogonData, True)
                frmLogonR3.ShowDialog()
                If frmLogonR3.DialogResult = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                ' Copies the edits into the same object held in m_LogonData, so no list change is
                ' needed before saving. On Cancel nothing is copied and nothing is saved.
                frmLogonR3.GetLogonData(aLogonData)
            End Using
        Else
            Using frmLogonAccess = New frmLogonAccess
                frmLogonAccess.SetLogonData(aLogonData, True)

                frmLogonAccess.ShowDialog()
                If frmLogonAccess.DialogResult = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                frmLogonAccess.GetLogondata(aLogonData)
            End Using
        End If
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Delete configuration of existing system.
    ''' </summary>
    Private Sub btDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) _
                               Handles btDelete.Click
        Dim aLogonData As SAPConsBase.CLogonData = DirectCast(BindingSourceData.Current, SAPConsBase.CLogonData)
        If aLogonData Is Nothing Then
            Return
        End If
        ' Nothing is removed unless the user answers Yes.
        If (MessageBox.Show("Do you really want to delete selected connection?",
                               R3Text("SAX"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) _
               = Windows.Forms.DialogResult.Yes) Then
            Try
                ' Removing from the bound list fires RowsRemoved, which disables the buttons when
                ' this was the last entry.
                m_LogonData.Remove(aLogonData)
                SaveSettings()
            Catch ex As Exception
                m_Log.Error("cmdDelete_Click", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Runs in Finally so the grid is refreshed even when SaveSettings throws. In that
                ' case the entry is already gone from memory, but the stored settings still hold
                ' it until the next successful save.
                BindingSourceData.ResetBindings(True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Create logon data for a new SAP System.
    ''' </summary>
    Private Sub btNewR3_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btNewR3.Click
        Dim aLogonData As CLogonData = New SAPConsBase.CLogonData(LogonType.R3)
        Try
            Using frmLogonR3 = New frmLogonR3
                frmLogonR3.SetLogonData(aLogonData, True)
                frmLogonR3.ShowDialog()
                If frmLogonR3.DialogResult = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                frmLogonR3.GetLogonData(aLogonData)
                ' An entry whose SystemId is left empty is dropped without a message.
                If Not String.IsNullOrEmpty(aLogonData.SystemId) Then
                    ' True lets a new entry be appended. An existing entry with the same name,
                    ' type and subtype, plus the same SystemId and the same User or SNCName, is
                    ' updated instead.
                    UpdateOrCreateLogonRecord(aLogonData, True)
                End If
            End Using
        Catch ex As Exception
            ' Show detailed message to user
            m_Log.Error("cmdNewR3_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Create logon data for a new MS Access database.
    ''' </summary>
    Private Sub btNewAccess_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btNewAccess.Click
        Dim aLogonData As CLogonData = New SAPConsBase.CLogonData(LogonType.Access)
        Try
            Using frmLogonAccess = New frmLogonAccess
                frmLogonAccess.SetLogonData(aLogonData, True)

                frmLogonAccess.ShowDialog()
                If frmLogonAccess.DialogResult = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                ' GetLogondata fills the fresh object, and only a non-empty SystemId makes it a
                ' stored entry.
                frmLogonAccess.GetLogondata(aLogonData)
                If Not String.IsNullOrEmpty(aLogonData.SystemId) Then
                    UpdateOrCreateLogonRecord(aLogonData, True)
                End If
            End Using
        Catch ex As Exception
            ' Show detailed message to user
            m_Log.Error("cmdNewAccess_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Provide possibility to select Trace file created by SAPConsR3.
    ''' </summary>
    Private Sub btFileLogon_Click(sender As System.Object, e As EventArgs) Handles btFileLogon.Click
        Try
            ' This entry is never added to m_LogonData or saved; it lives only for this logon.
            Dim aLogonData As CLogonData = New CLogonData(LogonType.File)
            ' On a modal form any DialogResult other than None closes it. Starting at None keeps
            ' the dialog open when the file pick is cancelled or the logon fails.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            If (OpenFileDialog_Trace.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ' The chosen trace file path travels to the connector in SystemId.
                aLogonData.SystemId = OpenFileDialog_Trace.FileName

                If Logon(aLogonData) Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If
        Catch ex As Exception
            m_Log.Error("btFileLogon_Click", ex)
            MessageBox.Show("Cannot logon to the trace file due to the following exception:" & System.Environment.NewLine & ex.Message,
                            R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Logon to SAP system.
    ''' </summary>
    Private Sub btLogon_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btLogon.Click
        Try
            Dim aLogonData As CLogonData = DirectCast(BindingSourceData.Current, SAPConsBase.CLogonData)
            If aLogonData Is Nothing Then
                Return
            End If
            If Logon(aLogonData) Then
                ' False means only an existing matching entry is updated, e.g. with corrections
                ' typed into the retry dialog; no new entry is created.
                UpdateOrCreateLogonRecord(aLogonData, False)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' None keeps the dialog open after a failed or cancelled logon.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            End If
        Catch ex As Exception
            m_Log.Error("btLogon_Click", ex)
            MessageBox.Show("Cannot logon to the system." & System.Environment.NewLine & ex.Message,
                            R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the connector's Logon succeeds; the connector is then in
    ''' m_SAPConnection. The password on aLogonData is cleared on every path, and aSilent is passed
    ''' only to the R3 dialog.
    ''' </summary>
    Friend Function Logon(ByRef aLogonData As CLogonData, Optional aSilent As Boolean = False) As Boolean
        Dim aLogonResult As Boolean = False
        ' The previous cursor is kept so Finally can restore it whatever happens.
        Dim aCursor = Globals.ThisWorkbook.AppCursor
        Globals.ThisWorkbook.AppCursor = XlMousePointer.xlWait
        Try
            Globals.ThisWorkbook.StatusBarText = R3Text("LGP")
            ' A type not listed here creates no connector, and none of the branches below run, so
            ' the result stays False.
            Select Case aLogonData.Type
                Case LogonType.R3, LogonType.File
                    ' The trace file of a File entry is written by SAPConsR3, which also replays it.
                    m_SAPConnection = New SAPConsR3.GAXL()
                Case LogonType.Access
                    m_SAPConnection = New SAPConsAccess.GAXL()
            End Select

            '---------------------------------------------
            'Do connect here to show error message
            '---------------------------------------------
            '
            If aLogonData.Type = LogonType.Access Then
                ' Starts as success and stays so unless the user cancels. For example, if the
                ' first Logon fails, the dialog opens prefilled, the corrected data is read back
                ' and Logon is tried again, until it succeeds or Cancel sets False.
                aLogonResult = True
                Using frmLogonAccess = New frmLogonAccess
                    While Not m_SAPConnection.Logon(aLogonData)
                        frmLogonAccess.SetLogonData(aLogonData, False)
                        frmLogonAccess.ShowDialog()
                        If frmLogonAccess.DialogResult <> Windows.Forms.DialogResult.Cancel Then
                            frmLogonAccess.GetLogondata(aLogonData)
                        Else
                            aLogonResult = False
                            Exit While
                        End If
                        ' Puts the wait cursor back before the next connection attempt.
                        Globals.ThisWorkbook.AppCursor = XlMousePointer.xlWait
                    End While
                End Using
            ElseIf aLogonData.Type = LogonType.R3 Then
                aLogonResult = True
                Using frmLogonR3 = New frmLogonR3
                    While Not m_SAPConnection.Logon(aLogonData)
                        ' Same retry loop as for Access, with aSilent forwarded to the R3 dialog.
                        frmLogonR3.SetLogonData(aLogonData, False, aSilent)
                        frmLogonR3.ShowDialog()
                        If frmLogonR3.DialogResult <> Windows.Forms.DialogResult.Cancel Then
                            frmLogonR3.GetLogonData(aLogonData)
                        Else
                            aLogonResult = False
                            Exit While
                        End If
                        Globals.ThisWorkbook.AppCursor = XlMousePointer.xlWait
                    End While
                End Using
            ElseIf aLogonData.Type = LogonType.File Then
                ' A trace file gets a single attempt and no retry dialog.
                aLogonResult = m_SAPConnection.Logon(aLogonData)
            End If

        Catch ex As Exception
            ' Exceptions from creating the connector or from Logon end up here. The connector is
            ' dropped so SAPConnection does not return a half-connected object.
            m_Log.Warn("Could not connect to database", ex)
            MessageBox.Show($"Could not connect to database.{Environment.NewLine}{ex.Message}",
                                R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            m_SAPConnection = Nothing
            aLogonResult = False

        Finally
            ' Restores the cursor and clears the status bar on success, failure and exception
            ' alike.
            Globals.ThisWorkbook.AppCursor = aCursor
            Globals.ThisWorkbook.StatusBarText = String.Empty

            'clear the password immediately after the use
            aLogonData.Password = String.Empty
        End Try

        Return aLogonResult
    End Function

    Private Sub DataGridView1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) _
            Handles DataGridView_LogonData.DoubleClick
        ' Double-click takes the same path as the Logon button. PerformClick does nothing while
        ' that button is disabled.
        btLogon.PerformClick()
    End Sub


    ''' <summary>
    ''' An entry matches when Name, Type and Subtype are equal, SystemId is equal, and either User
    ''' or SNCName is equal (culture-invariant, case-sensitive compares). For example, a saved "DEV"
    ''' entry for user A with an empty SNCName matches a logon as user B with an empty SNCName, so
    ''' its User becomes B. Only the first match is updated; Name, Type and Subtype are not copied
    ''' because they already match.
    ''' </summary>
    Private Sub UpdateOrCreateLogonRecord(ByVal aLogonData As CLogonData, ByVal aCanCreateNew As Boolean)
        For Each aLogon As CLogonData In m_LogonData
            If String.Compare(aLogon.Name, aLogonData.Name, StringComparison.InvariantCulture) = 0 AndAlso
                            aLogon.Type = aLogonData.Type AndAlso
                            aLogon.Subtype = aLogonData.Subtype Then
                If (String.Compare(aLogon.User, aLogonData.User, StringComparison.InvariantCulture) = 0 OrElse
                    String.Compare(aLogon.SNCName, aLogonData.SNCName, StringComparison.InvariantCulture) = 0) AndAlso
                    String.Compare(aLogon.SystemId, aLogonData.SystemId, StringComparison.InvariantCulture) = 0 Then
                    aLogon.User = aLogonData.User
                    aLogon.SystemId = aLogonData.SystemId
                    aLogon.Langu = aLogonData.Langu
                    aLogon.Client = aLogonData.Client
                    aLogon.Group = aLogonData.Group
                    aLogon.Server = aLogonData.Server
                    aLogon.Number = aLogonData.Number
                    aLogon.GwHost = aLogonData.GwHost
                    aLogon.GwService = aLogonData.GwService
                    aLogon.CodePage = aLogonData.CodePage
                    aLogon.SNCName = aLogonData.SNCName
                    aLogon.SAProuter = aLogonData.SAProuter
                    ' Saved before moving the selection, so the stored settings already hold the
                    ' update when the grid reselects the row.
                    SaveSettings()
                    'select updated record
                    BindingSourceData.Position = m_LogonData.IndexOf(aLogon)
                    Return
                End If
            End If
        Next

        ' With no match, an entry of the same name but a different SystemId, or a different User
        ' and SNCName, is appended, so entries with the same name can coexist.
        If aCanCreateNew Then
            'add new record
            m_LogonData.Add(aLogonData)
            SaveSettings()
            'select newly created record
            BindingSourceData.Position = m_LogonData.IndexOf(aLogonData)
        End If
    End Sub

    ''' <summary>
    ''' Loads a fresh section and empties it, then refills it in list order, so the stored order
    ''' always follows m_LogonData. There is no password field in the element, so passwords are
    ''' never written.
    ''' </summary>
    Private Sub SaveSettings()
        Dim aLogonDataConfig As CLogonConfigSection = CSettings.LoadLogonSettingsConfig()
        ' clear all old logon data
        While aLogonDataConfig.LogonSettings.Count > 0
            ' Removes from the front until the section is empty.
            aLogonDataConfig.LogonSettings.RemoveAt(0)
        End While
        For Each aLogonData As CLogonData In m_LogonData
            Dim aLogonConfigElement As New CLogonConfigElement() With {
                .Title = aLogonData.Name,
                .LogonType = aLogonData.Type,
                .LogonSubtype = aLogonData.Subtype,
                .User = aLogonData.User,
                .Id = aLogonData.SystemId,
                .Language = aLogonData.Langu,
                .Codepage = aLogonData.CodePage,
                .Client = aLogonData.Client,
                .Group = aLogonData.Group,
                .Server = aLogonData.Server,
                .Number = aLogonData.Number,
                .GWHost = aLogonData.GwHost,
                .GWService = aLogonData.GwService,
                .SNCName = aLogonData.SNCName,
                .SAProuter = aLogonData.SAProuter
            }
            aLogonDataConfig.LogonSettings.Add(aLogonConfigElement)
        Next
        ' ConfigurationSaveMode.Minimal writes only the values that differ from inherited
        ' configuration.
        aLogonDataConfig.CurrentConfiguration.Save(ConfigurationSaveMode.Minimal)
    End Sub

    Private Sub DataGridView_LogonData_RowsRemoved(ByVal sender As Object,
                                                   ByVal e As DataGridViewRowsRemovedEventArgs) _
        Handles DataGridView_LogonData.RowsRemoved
        ' Checks the bound list rather than the grid rows, so the buttons go off only once the
        ' last entry is gone.
        If m_LogonData.Count = 0 Then
            btEdit.Enabled = False
            btDelete.Enabled = False
            btLogon.Enabled = False
        End If
    End Sub

    Private Sub DataGridView_LogonData_RowsAdded(ByVal sender As Object,
                                                   ByVal e As DataGridViewRowsAddedEventArgs) _
        Handles DataGridView_LogonData.RowsAdded
        ' Any added row means there is something to edit, delete or log on with.
        btEdit.Enabled = True
        btDelete.Enabled = True
        btLogon.Enabled = True
    End Sub

    Private Sub DataGridView_LogonData_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles DataGridView_LogonData.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the grid logs on with the current row, just like the Logon button.
            btLogon.PerformClick()
            ' No key sound
            e.Handled = True
        End If
    End Sub


End Class
