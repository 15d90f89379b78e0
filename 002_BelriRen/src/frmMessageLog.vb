' Shows a message log as a two-level tree: each header message becomes a root node and its
' messages become child nodes, each given a green, yellow or red icon by message type. Callers
' fill the tree with AddMessages after ClearOldData, because AddMessages only appends, and can
' check the result with HasMessages. The constructor stores the value returned by
' Utils.FocusChild, and FormClosing hands it back to Utils.FocusParent. Double-clicking a child
' node selects the workbook range whose reference that node carries in its Tag. The print button
' sends the whole tree to CPrintHelper.
#Region " Option statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports statements "

Imports SAPConsBase
Imports SAPConsBase.Logging

#End Region

Friend Class frmMessageLog

#Region " Fields "

    Private Shared ReadOnly m_log As ILog = CLogManager.GetLogger(GetType(frmMessageLog))
    ''' <summary>
    ''' ReadOnly, so it is set only in the constructor and passed unchanged to Utils.FocusParent
    ''' when the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

#End Region

#Region " Successful initialization "
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Utils.SetFontSettings(Me)

        'Keep a reference to the original parent
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        'Set the Form Icon
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
        Me.Text = Declaration.R3Text("EXC", Nothing)
        Me.AccessibleName = Me.Text

        'Buttons
        cmdPrint.Text = Declaration.R3Text("PRP", Nothing)
        cmdOK.Text = Declaration.R3Text("OKY", Nothing)
        ToolTip1.SetToolTip(cmdOK, Declaration.R3Text("900", Nothing))
        ToolTip1.SetToolTip(cmdPrint, Declaration.R3Text("937", Nothing))
        ' The list tooltip joins two localized texts with a single space.
        ToolTip1.SetToolTip(lstTxtError, Declaration.R3Text("9O0", Nothing) & " " & Declaration.R3Text("9O1", Nothing))

        'Set the Images
        lstTxtError.ImageList = Globals.Ribbons.SAPRibbon.ImgListMagenta
    End Sub

    Private Sub frmMessageLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Scale the form to the working area
        Dim currentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromControl(Me)
        ' The designed size becomes the minimum, so the user can only enlarge the form, up to the
        ' working area of its screen; for example, a 600x400 form on a 1920x1040 working area
        ' resizes between those bounds.
        MinimumSize = New Size(Width, Height)
        MaximumSize = New Size(currentScreen.WorkingArea.Width, currentScreen.WorkingArea.Height)
    End Sub

#End Region

#Region " Message list handling "

    ''' <summary>
    ''' Returns False if the tree or its node collection is missing; otherwise only top-level nodes
    ''' are counted.
    ''' </summary>
    Public Function HasMessages() As Boolean
        If lstTxtError Is Nothing OrElse lstTxtError.Nodes Is Nothing Then
            Return False
        End If

        Return (lstTxtError.Nodes.Count > 0)
    End Function

    Public Sub ClearOldData()
        If Not lstTxtError Is Nothing Then
            lstTxtError.Nodes.Clear()
        End If
    End Sub

    Private Sub CMDok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Try
            Dim print As New CPrintHelper()
            ' The current time is formatted with the invariant culture, so the printed stamp does
            ' not depend on regional settings.
            print.PrintTree(lstTxtError, Date.Now.ToString(System.Globalization.CultureInfo.InvariantCulture), "")
        Catch ex As Exception
            m_log.Error("cmdPrint_Click", ex)
            ' A print failure is logged and reported, and the form stays open.
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The image keys name images in ImgListMagenta, which the constructor assigns to the tree; the
    ''' same key is used as the selected image, so the icon does not change on selection.
    ''' </summary>
    Public Sub AddMessages(ByVal aHeaderMessages As IEnumerable(Of CHeaderMessage))
        Dim topNode As System.Windows.Forms.TreeNode = Nothing
        Dim childNode As System.Windows.Forms.TreeNode = Nothing

        For Each HeaderMsg As CHeaderMessage In aHeaderMessages

            'Level 0
            Select Case HeaderMsg.MessageType

                Case MessageType.Congestion
                    topNode = lstTxtError.Nodes.Add(String.Empty, HeaderMsg.MessageText, "green", "green")

                Case MessageType.Warning
                    topNode = lstTxtError.Nodes.Add(String.Empty, HeaderMsg.MessageText, "yellow", "yellow")

                ' A header whose type matches none of these cases adds no node, and topNode keeps
                ' its earlier value.
                Case MessageType.Fatal
                    topNode = lstTxtError.Nodes.Add(String.Empty, HeaderMsg.MessageText, "red", "red")

            End Select

            'Level 1
            For Each msg As CMessage In HeaderMsg.Messages
                Select Case msg.MessageType

                    Case MessageType.Congestion
                        childNode = topNode.Nodes.Add(String.Empty, msg.MessageText, "green", "green")

                    Case MessageType.Warning
                        childNode = topNode.Nodes.Add(String.Empty, msg.MessageText, "yellow", "yellow")

                    Case MessageType.Fatal
                        childNode = topNode.Nodes.Add(String.Empty, msg.MessageText, "red", "red")

                End Select

                ' Only child nodes get a Tag, so double-clicking a header node does nothing.
                childNode.Tag = msg.CellRef
            Next
        Next

        'Expand all tree
        lstTxtError.ExpandAll()
    End Sub

    Private Sub frmMessageLog_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Errors are only logged, so a failure here does not stop the form from closing.
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_log.Error("frmMessageLog_FormClosing", ex)
        End Try
    End Sub

    Private Sub lstTxtError_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstTxtError.DoubleClick
        Dim oSelectedNode As TreeNode = lstTxtError.SelectedNode
        If oSelectedNode IsNot Nothing Then
            ' TryCast yields Nothing for a missing or non-string Tag, and that case is skipped
            ' below.
            Dim VBLineRef As String = TryCast(oSelectedNode.Tag, String)
            If Not String.IsNullOrEmpty(VBLineRef) Then
                Application.DoEvents()
                Globals.ThisWorkbook.Activate()
                ' The range's worksheet is activated before Select, because Excel cannot select a
                ' range on a sheet that is not active.
                Globals.ThisWorkbook.Application.Range(VBLineRef).Worksheet.Activate()
                Globals.ThisWorkbook.Application.Range(VBLineRef).Select()
                Globals.ThisWorkbook.Windows(1).Activate()
                Utils.FocusExcelWindow()
            End If
        End If
    End Sub

#End Region

End Class
