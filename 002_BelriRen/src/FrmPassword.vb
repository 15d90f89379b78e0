' Shows a password dialog in one of two modes: a single "enter" box, or a "specify" mode with a
' password box plus a confirmation box. All captions and tooltips come from R3Text. The
' constructor records a window handle from Utils.FocusChild, and the FormClosing handler hands
' that handle back to Utils.FocusParent. Callers set IsInputOnly before showing the dialog, then
' read Password after it closes with OK.
Option Explicit On

Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging


''' <summary>
''' Form to enter/specify password of SAP
''' </summary>
Partial Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handle returned by Utils.FocusChild during construction, kept so the same value can be
    ''' passed to Utils.FocusParent on close.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
    ''' <summary>
    ''' When True, only the first box is used and the equality check on OK is skipped.
    ''' </summary>
    Private m_InputOnly As Boolean

    ' ReSharper disable once InconsistentNaming
    Private Shared ReadOnly m_log As ILog = CLogManager.GetLogger(GetType(frmPassword))

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Utils.SetFontSettings(Me)
        ' Reading Me.Handle here forces the window handle to be created before the form is shown.
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("security"))

        cmdOk.Text = R3Text("OKY", Nothing)
        ToolTip1.SetToolTip(cmdOk, R3Text("900", Nothing))

        cmdCancel.Text = R3Text("CNL", Nothing)
        ToolTip1.SetToolTip(cmdCancel, R3Text("901", Nothing))

        txtPwd1.Text = String.Empty
        ToolTip1.SetToolTip(txtPwd1, R3Text("924", Nothing))


        txtPwd2.Text = String.Empty
        ToolTip1.SetToolTip(txtPwd2, R3Text("925", Nothing))

        lblPwd1.Text = R3Text("PW1", Nothing) 'Password
        lblPwd2.Text = R3Text("PW2", Nothing) 'Confirmation

    End Sub

    Private Sub CMDok_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        If Not m_InputOnly Then
            ' Invariant-culture comparison is case-sensitive, so "abc" against "ABC" gives a
            ' nonzero result and counts as a mismatch.
            If String.Compare(txtPwd1.Text, txtPwd2.Text, StringComparison.InvariantCulture) <> 0 Then
                MessageBox.Show(R3Text("PNE", Nothing)) 'Password and Confirmation Not Equal
                ' Resetting the result to None cancels the OK close, so the user stays in the
                ' dialog to correct the entries.
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        End If

    End Sub

    Public ReadOnly Property Password() As String
        Get
            ' Returns only the first box; in confirm mode it has matched the second once OK
            ' succeeded.
            Password = txtPwd1.Text
        End Get
    End Property

    Public Property IsInputOnly() As Boolean
        Get
            Return m_InputOnly
        End Get
        Set(ByVal value As Boolean)
            m_InputOnly = value
            ' Input-only mode hides the confirmation label and box, and the caption switches
            ' between the "enter" and "specify" texts.
            If m_InputOnly Then
                Me.Text = R3Text("EPW", Nothing) 'Enter Password
                txtPwd2.Visible = False
                lblPwd2.Visible = False
            Else
                Me.Text = R3Text("SPW", Nothing) 'Specify Password
            End If
            ' Keeps the accessibility name in step with the caption just chosen.
            Me.AccessibleName = Me.Text
        End Set
    End Property

    Private Sub frmPassword_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any exception is logged and swallowed, so restoring focus can never block the form from
        ' closing.
        Try
			Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_log.Error("frmPassword_FormClosing", ex)
        End Try
    End Sub

End Class
