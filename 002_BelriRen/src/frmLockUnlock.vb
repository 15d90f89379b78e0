' Shows a dialog that locks the workbook with a new password or unlocks it with the current one,
' choosing the mode from whether the workbook already has a password. Initialize fills the
' controls for the current mode, and cmdLock_Click runs the lock or unlock and then calls
' Initialize again so the form matches the workbook's new state. In lock mode, the user, database
' and time captured by Initialize become the workbook's lock record. In unlock mode, that record
' is shown read-only. When the form closes, focus goes back to the window that held it when the
' form was built.
Imports SAPConsBase.Configuration
Imports SAPConsBase
Imports SAPConsBase.Logging

Friend Class frmLockUnlock

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmLockUnlock))
    Private m_User As String
    Private m_Database As String
    ''' <summary>
    ''' Set by Initialize in lock mode and later copied into LockInfo.Released, so the recorded time
    ''' is when the dialog was prepared.
    ''' </summary>
    Private m_Date As Date
    ''' <summary>
    ''' Set once in the constructor and used in FormClosing to hand focus back.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' Sets only the texts that are the same in both modes; Initialize sets the mode-specific
    ''' texts.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("security"))
        cmdClose.Text = R3Text("CLS", Nothing)
        ToolTip1.SetToolTip(cmdClose, R3Text("CLW", Nothing))
        lblStatus.Text = R3Text("STA", Nothing) & ": "
        lblDate.Text = R3Text("DAT", Nothing) & ": "
        lblUser.Text = R3Text("USN", Nothing) & ": "
        lblDatabase.Text = R3Text("DBN", Nothing) & ": "
        lblComment.Text = R3Text("CMT", Nothing) & ": "
        ToolTip1.SetToolTip(txtBoxComment, R3Text("993", Nothing))
        lblPwd1.Text = R3Text("PW1", Nothing) & ": "
        lblPwd2.Text = R3Text("PW2", Nothing) & ": "
        ToolTip1.SetToolTip(txtPwd1, R3Text("924", Nothing))
        ToolTip1.SetToolTip(txtPwd2, R3Text("925", Nothing))
        txtPwd1.AutoSize = True
        txtPwd2.AutoSize = True
        txtBoxComment.AutoSize = True

        SetFontSettings(Me)

        ' stores the originally focus object
        m_OriginalParenthWnd = FocusChild(Me.Handle)

    End Sub

    ''' <summary>
    ''' Clears both password boxes and disables cmdLock until txtPwd1_TextChanged finds enough
    ''' input. If anything fails, the form is closed and the exception is rethrown to the caller.
    ''' </summary>
    Public Sub Initialize()
        Dim l_Documentation As CDocuInstance

        Try
            txtPwd1.Text = String.Empty
            txtPwd2.Text = String.Empty
            cmdLock.Enabled = False
            ' Caps the heading width so long text wraps; frmLockUnlock_SizeChanged recalculates
            ' this cap on resize.
            lblHeading.MaximumSize = New Drawing.Size(lblHeading.Size.Width, Me.Height)
            If Not Globals.ThisWorkbook.HasMyPassword Then
                Me.Text = R3Text("LOK", Nothing)
                Me.AccessibleName = Me.Text
                cmdLock.Text = R3Text("LOK", Nothing)
                ToolTip1.SetToolTip(cmdLock, R3Text("LOK", Nothing))
                l_Documentation = Globals.ThisWorkbook.SAPConnection.Documentation()
                m_Date = Now
                m_User = l_Documentation.User
                m_Database = l_Documentation.Database
                lblHeading.Text = R3Text("NPD", Nothing)
                lblDateValue.Text = m_Date.ToShortDateString & ", " & m_Date.ToShortTimeString
                lblUserValue.Text = m_User
                lblDatabaseValue.Text = m_Database
                grpPassword.Text = R3Text("LOK", Nothing)
                txtBoxComment.Text = String.Empty
                txtBoxComment.Enabled = True
                txtBoxComment.MaxLength = 255
                grpPassword.Text = R3Text("SPW", Nothing)
                ' The second box is a confirmation that is enabled only in lock mode, and
                ' txtPwd1_TextChanged checks it only while it is enabled.
                txtPwd2.Enabled = True
                lblPwd2.Enabled = True
            Else
                Me.Text = R3Text("ULK", Nothing)
                Me.AccessibleName = Me.Text
                cmdLock.Text = R3Text("ULK", Nothing)
                ToolTip1.SetToolTip(cmdLock, R3Text("ULK", Nothing))
                lblHeading.Text = R3Text("PG1", Nothing) & " " & R3Text("PG2", Nothing)
                ' Unlock mode shows the record stored when the workbook was locked, not fresh
                ' connection data.
                lblDateValue.Text = Globals.ThisWorkbook.LockInfo.Released.ToShortDateString & ", " & Globals.ThisWorkbook.LockInfo.Released.ToShortTimeString
                lblUserValue.Text = Globals.ThisWorkbook.LockInfo.User
                lblDatabaseValue.Text = Globals.ThisWorkbook.LockInfo.Database
                grpPassword.Text = R3Text("ULK", Nothing)
                txtBoxComment.Text = Globals.ThisWorkbook.LockInfo.Comment
                txtBoxComment.Enabled = False
                txtBoxComment.MaxLength = 255
                grpPassword.Text = R3Text("EPW", Nothing)
                txtPwd2.Enabled = False
                lblPwd2.Enabled = False
            End If
        Catch
            Me.Close()
            Throw
        End Try
    End Sub

    Private Sub cmdLock_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdLock.Click
        Dim l_Exception As Exception

        Try
            If Globals.ThisWorkbook.HasMyPassword Then
                ' On a wrong password, the workbook stays locked, so Initialize keeps unlock mode
                ' and only clears the boxes. Setting DialogResult to None keeps a modal form open.
                If Not Globals.ThisWorkbook.UnlockWorkbook(txtPwd1.Text) Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Initialize()
                End If
            Else
                ' An invariant-culture comparison that is case-sensitive, so "Abc" and "abc" count
                ' as a mismatch; both boxes keep their text.
                If String.Compare(txtPwd1.Text, txtPwd2.Text, StringComparison.InvariantCulture) <> 0 Then
                    MessageBox.Show(R3Text("PNE", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                Else
                    ' The lock record is written only when LockWorkbook locked the workbook. Its
                    ' date is m_Date, taken when Initialize ran, not the moment the button was
                    ' clicked.
                    If Globals.ThisWorkbook.LockWorkbook(txtPwd1.Text) Then
                        Globals.ThisWorkbook.LockInfo.Released = m_Date
                        Globals.ThisWorkbook.LockInfo.User = m_User
                        Globals.ThisWorkbook.LockInfo.Database = m_Database
                        Globals.ThisWorkbook.LockInfo.Comment = txtBoxComment.Text
                    End If
                    ' After a successful lock, HasMyPassword is expected to be true, so Initialize
                    ' switches the form into unlock mode.
                    Initialize()
                End If
            End If
        Catch ex As Exception
            l_Exception = ex
            m_Log.Error("CMDok_Click", l_Exception)
            MessageBox.Show(l_Exception.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub

    Private Sub frmRelease_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim l_Exception As Exception

        Try
            ' Runs on every close path, including the Close call in Initialize's error handler;
            ' errors are only logged, so closing always proceeds.
            FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            l_Exception = ex
            m_Log.Error("frmRelease_FormClosing", l_Exception)
        End Try
    End Sub

    Private Sub txtPwd1_TextChanged(sender As Object, e As EventArgs) Handles txtPwd1.TextChanged, txtPwd2.TextChanged
        ' In lock mode, "a" with an empty confirmation keeps the button disabled. In unlock mode
        ' txtPwd2 is disabled, so a non-empty txtPwd1 alone enables it.
        If String.IsNullOrEmpty(txtPwd1.Text) OrElse (txtPwd2.Enabled AndAlso String.IsNullOrEmpty(txtPwd2.Text)) Then
            cmdLock.Enabled = False
        Else
            cmdLock.Enabled = True
        End If
    End Sub

    Private Sub frmLockUnlock_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged
        ' Heading width runs from its left edge to tlpMain's right edge, less 5 pixels: with
        ' tlpMain at X 10 and width 400 and the heading at X 20, the cap is 385.
        lblHeading.MaximumSize = New Drawing.Size(tlpMain.Location.X + tlpMain.Size.Width - lblHeading.Location.X - 5, Me.Height)
    End Sub

End Class
