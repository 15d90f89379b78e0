' Shows the aspects of the workbook's connection in a tree and writes the chosen one back to the
' workbook. The constructor sets captions, tooltips and images, and Initialize must then be called
' to fill the tree. Aspects whose ID has more than three characters are grouped under a node for
' their first three characters. OK stores the ID and description of a leaf, or empty strings for a
' group node. Closing passes back the window handle saved in the constructor.
Imports SAPConsBase
Imports SAPConsBase.Logging

Friend Class frmAspect
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmAspect))
    ''' <summary>
    ''' Set once from FocusChild in the constructor and handed to FocusParent when the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    Public Sub New()

        InitializeComponent()
        m_Log.Info("Select aspect: start")
        SetFontSettings(Me) 'Check Fonts installation, if needed, redefine all form fonts 

        m_OriginalParenthWnd = FocusChild(Handle)

        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("XLS"))

        Text = R3Text("SAC", Nothing)
        AccessibleName = Text

        cmdOK.Text = R3Text("OKY", Nothing)
        cmdCancel.Text = R3Text("CNL", Nothing)

        ToolTip1.SetToolTip(lvAspects, R3Text("9A0", Nothing))
        ToolTip1.SetToolTip(cmdOK, R3Text("900", Nothing))
        ToolTip1.SetToolTip(cmdCancel, R3Text("901", Nothing))

        ' The node image keys "cube" and "application" used in Initialize come from this list.
        lvAspects.ImageList = Globals.Ribbons.SAPRibbon.ImgListMagenta
    End Sub

    ''' <summary>
    ''' Any failure closes the form and rethrows, so the caller sees the exception.
    ''' </summary>
    Public Sub Initialize()
        Try
            Dim aspId = Globals.ThisWorkbook.AspectId

            Dim treeNodes As New List(Of TreeNode)()
            Dim aspectsList = Globals.ThisWorkbook.SAPConnection.AspectList()
            For Each asp As CAspectInstance In aspectsList
                Dim treeNode As New TreeNode()
                Dim hs = asp.AspectID
                ' IDs of up to three characters become top-level nodes named "@" plus the ID.
                If hs.Length <= 3 Then
                    treeNode.Name = "@" & hs
                    treeNode.Text = hs & ": " & asp.AspectDescription
                    treeNode.ImageKey = "cube"
                    treeNode.SelectedImageKey = "cube"
                    lvAspects.Nodes.Add(treeNode)
                    If String.Equals(hs, Globals.ThisWorkbook.AspectId, StringComparison.InvariantCulture) Then lvAspects.SelectedNode = treeNode
                Else
                    ' Any node already in treeNodes with the name "@" plus the first three
                    ' characters is used as the parent, including a top-level aspect node.
                    ' If two such nodes exist, the first one is used.
                    Dim parentNode = treeNodes.FirstOrDefault(Function(p) String.Compare(p.Name, "@" & hs.Substring(0, 3), StringComparison.InvariantCulture) = 0)
                    ' Example: "ABC01" with no "@ABC" node yet gets a new group node "@ABC", and
                    ' its own text becomes "01: " plus the description.
                    If parentNode Is Nothing Then
                        parentNode = New TreeNode
                        parentNode.Name = "@" & hs.Substring(0, 3)
                        'Check translation R3 needed for embedding aspect
                        parentNode.Text = R3Text(hs.Substring(0, 3), Nothing)
                        parentNode.ImageKey = "application"
                        parentNode.SelectedImageKey = "application"
                        lvAspects.Nodes.Add(parentNode)
                        treeNodes.Add(parentNode)
                    End If

                    treeNode.Name = "@" & hs
                    treeNode.Text = hs.Substring(3) & ": " & asp.AspectDescription
                    treeNode.ImageKey = "cube"
                    treeNode.SelectedImageKey = "cube"
                    parentNode.Nodes.Add(treeNode)
                    If String.Equals(hs, Globals.ThisWorkbook.AspectId, StringComparison.InvariantCulture) Then lvAspects.SelectedNode = treeNode
                End If
                ' Top-level nodes are added here too, so a later longer ID can nest under an
                ' earlier aspect with the same three-character ID.
                treeNodes.Add(treeNode)
                If String.Compare(treeNode.Name, aspId, StringComparison.InvariantCulture) = 0 Then lvAspects.SelectedNode = treeNode
            Next

            ' Only root nodes are expanded, and ExpandAll also opens their children.
            For Each v In treeNodes
                If v.Parent Is Nothing Then
                    v.ExpandAll()
                End If
            Next

            ' With no match for the current aspect, the first root node is preselected.
            If lvAspects.SelectedNode Is Nothing Then
                If lvAspects.Nodes.Count > 0 Then
                    lvAspects.SelectedNode = lvAspects.Nodes.Item(0)
                End If
            End If
        Catch
            Close()
            Throw
        End Try
    End Sub

    Private Sub frmAspect_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load
        Dim scr = Screen.FromControl(Me)
        ' The size the form opens with becomes its minimum, and it may grow no larger than the
        ' screen's working area.
        MinimumSize = New Size(Width, Height)
        MaximumSize = New Size(scr.WorkingArea.Width, scr.WorkingArea.Height)
    End Sub

    Private Sub CMDok_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        Try
            Dim node = lvAspects.SelectedNode

            Dim aspId As String
            Dim aspDescription As String
            ' Only leaves carry an aspect. Example: Text "01: Sales" has its colon at index 2, so
            ' the description starts at index 4 and reads "Sales". The ID is the node name without
            ' its leading "@".
            If node.Nodes.Count = 0 Then
                aspId = node.Name.Substring(1)
                aspDescription = node.Text.Substring(node.Text.IndexOf(":"c) + 2)
            Else
                aspId = String.Empty
                aspDescription = String.Empty
            End If
            Globals.ThisWorkbook.AspectId = aspId
            Globals.ThisWorkbook.AspectDescription = aspDescription
            m_Log.Info("Select aspect: aspect has been selected: " & aspId & " " & aspDescription)
            Close()
        Catch ex As Exception
            ' With no selected node the access above throws, and the message is shown here with
            ' nothing stored.
            m_Log.Error("CMDok_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            Close()
            m_Log.Info("Select aspect: CANCEL")
        Catch ex As Exception
            m_Log.Error("cmdCancel_Click", ex)
        End Try
    End Sub

    Private Sub lvAspects_DoubleClick(eventSender As Object, eventArgs As EventArgs) Handles lvAspects.DoubleClick
        ' A disabled OK button (a group node is selected) ignores PerformClick, so double-clicking
        ' a group node only expands or collapses it.
        cmdOK.PerformClick()
    End Sub

    Private Sub lvAspects_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles lvAspects.AfterSelect
        cmdOK.Enabled = e.Node.Nodes.Count = 0
    End Sub

    Private Sub frmAspect_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Errors are only logged so that the form still closes.
            FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmAspect1_FormClosing", ex)
        End Try
    End Sub
End Class
