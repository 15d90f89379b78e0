' Upload options dialog that reports a test-run checkbox and a validation checkbox to its caller.
' The constructor sets captions and tooltips through R3Text codes and saves a window handle, which
' the closing handler passes back to Utils.FocusParent. Initialize must run after construction to
' decide whether validation is offered.
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports System.Windows.Forms

Friend Class frmUpload
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmUpload))

    ''' <summary>
    ''' Set once from Utils.FocusChild in the constructor and read only when the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    Public ReadOnly Property CanValidate() As Boolean
        Get
            Return chkValidate.Checked
        End Get
    End Property

    Public ReadOnly Property IsTestrun() As Boolean
        Get
            Return chkTestrun.Checked
        End Get
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Utils.SetFontSettings(Me)
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)
        ' The form gets its own icon
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("XLS"))
        Me.Text = R3Text("ULD")
        Me.AccessibleName = Me.Text
        'Add any initialization after the InitializeComponent() call
        chkTestrun.Text = R3Text("SIM")
        cmdOK.Text = R3Text("OKY")
        ToolTip1.SetToolTip(cmdOK, R3Text("900"))
        ToolTip1.SetToolTip(cmdCancel, R3Text("901"))
        cmdCancel.Text = R3Text("CNL")
        chkValidate.Text = R3Text("VAL")
        ToolTip1.SetToolTip(chkTestrun, R3Text("979"))
        ToolTip1.SetToolTip(chkValidate, R3Text("980"))
        ' Only Initialize can show this checkbox again, so without that call validation is never
        ' offered.
        chkValidate.Visible = False
    End Sub
    Friend Sub Initialize()
        Try
            ' The loop stops at the first header whose aspect allows validation, and with no
            ' headers the checkbox stays hidden.
            For Each headLine As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                If Not Globals.ThisWorkbook.SAPConnection.Aspect(headLine.AspectId).NoValidate Then
                    chkValidate.Visible = True
                    Exit For
                End If
            Next
        Catch
            ' Closing first lets FormClosing restore focus before the exception reaches the
            ' caller.
            Me.Close()
            Throw
        End Try
    End Sub

    Private Sub frmUpload_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            BelriRen.Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmUpload_FormClosing", ex)
        End Try
    End Sub

End Class
