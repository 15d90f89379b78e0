' Shows hierarchy items in a tree so the user can pick nodes, either by checking them or by
' selecting one node. Call AddItems with items ordered so each child follows its parent, then show
' the dialog. On OK, the checked and selected states of the tree nodes are copied back onto the
' same CHryData objects, through the node-to-item map. IsCompleteSubTree and SelectedData then
' report the choice. Opening and closing pass a window handle between FocusChild and FocusParent.
Imports System.Windows.Forms
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports SAPConsR3
Imports SAPConsR3.DescriptionDic
Imports SAPConsR3.MetaDataDic

Friend Class frmSubHierarchy

    ''' <summary>
    ''' Each tree node maps to the exact item it was built from, so cmdOK_Click can write the
    ''' results back onto the caller's objects.
    ''' </summary>
    Private ReadOnly m_NodesData As Dictionary(Of TreeNode, CHryData) = New Dictionary(Of TreeNode, CHryData)()
    ''' <summary>
    ''' The handle that FocusChild returns, which is handed back to FocusParent when the form
    ''' closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
#Disable Warning IDE1006
    '==== START R3Tools defined stuff do not remove ====
    'LibTools global defined stuff
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmUpload))
    'This form info
    '==== END of R3Tools defined stuff do not remove ====
#Enable Warning IDE1006
    ' Class which contains data about the hierarchy item in sapdata.
    Friend Class CHryData
        Public Property IsSelected As Boolean
        Public Property Checked As Boolean

        Public Property ValueId As String
        Public Property Description As String
        Public Property Level As Integer
        Public Property Formula As CSapCellFormula

        ''' <summary>
        ''' Combines ValueId, Description and Level with XOR, and a null string counts as 0. For
        ''' example, equal ValueId and Description hashes cancel out, leaving just Level.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim myValueId As Integer = If(ValueId Is Nothing, 0, ValueId.GetHashCode)
            Dim myDescription As Integer = If(Description Is Nothing, 0, Description.GetHashCode)
            Return myValueId Xor myDescription Xor Level
        End Function

    End Class

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        'R3Tools icon
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        Me.Text = R3Text("SHI", Nothing) 'Select parts of hierarchy

        Me.AccessibleName = Me.Text

        Me.cmdOK.Text = R3Text("OKY", Nothing)
        Me.ToolTip1.SetToolTip(Me.cmdOK, R3Text("900", Nothing))
        Me.cmdCancel.Text = R3Text("CNL", Nothing)
        Me.ToolTip1.SetToolTip(Me.cmdCancel, R3Text("901", Nothing))
        Me.chkSubTree.Text = R3Text("CST", Nothing)
        Me.ToolTip1.SetToolTip(Me.chkSubTree, R3Text("989", Nothing)) '989    If checkbox is checked the whole node or subtree will be add in upload.
        'Main List - tag with value id
        Me.ToolTip1.SetToolTip(Me.lvHier, R3Text("990", Nothing))

        SetFontSettings(Me)
        m_OriginalParenthWnd = FocusChild(Me.Handle)
    End Sub

    'Initialize the form for selection of one hierarchy node from hry upload.
    'Upload and Sel. sub-hierarchy / sellection of hierarchy node has different Initialization.
    Friend Sub Initialize(aSelectOnly As Boolean)
        lvHier.FullRowSelect = True
        ' Select-only mode forces the whole-subtree option on, hides it and removes the node
        ' checkboxes, so only the selected node matters.
        If aSelectOnly Then
            chkSubTree.Checked = True
            chkSubTree.Visible = False
            lvHier.CheckBoxes = False
        End If
    End Sub

#Region "Events Handlers, Validation"
    Private Sub LogonForm_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        Dim workingScreen As Screen
        workingScreen = Screen.FromControl(Me)
        ' The designed size becomes the minimum, and the screen's working area becomes the
        ' maximum.
        Me.MinimumSize = New System.Drawing.Size(Me.Width, Me.Height)
        Me.MaximumSize = New System.Drawing.Size(workingScreen.WorkingArea.Width, workingScreen.WorkingArea.Height)

    End Sub

#End Region

    'Add items to lvHier trieview.
    Friend Sub AddItems(aItems As IEnumerable(Of CHryData))

        If aItems Is Nothing Then Throw New ArgumentNullException("aItems", "Parameter aItems is nothing.")

        ' Holds the most recent node added at each level, which becomes the parent for the next
        ' item one level deeper.
        Dim nodes As Dictionary(Of Integer, TreeNode) = New Dictionary(Of Integer, TreeNode)()
        Dim i As Integer = 0
        For Each item As CHryData In aItems

            Dim myKey = "@" + i.ToString
            Dim myText = item.ValueId + " - " + item.Description
            Dim myNode As TreeNode
            ' Level-0 items go to the root, and so does any item with no node yet at the level
            ' above. For levels 0, 1, 2, 1, the second level-1 item attaches to the level-0 node.
            If item.Level = 0 OrElse
                Not nodes.ContainsKey(item.Level - 1) Then
                myNode = lvHier.Nodes.Add(myKey, myText)
            Else
                myNode = nodes.Item(item.Level - 1).Nodes.Add(myKey, myText)
            End If
            ' Replacing this entry means later deeper items attach under the newest node at this
            ' level.
            nodes.Item(item.Level) = myNode

            m_NodesData(myNode) = item

            i += 1
            myNode.Expand()
        Next item

    End Sub

    Private Sub frmSubHierarchy_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            FocusParent(Me.Handle, m_OriginalParenthWnd)

        Catch ex As Exception
            m_Log.Error("frmSubHierarchy_FormClosing", ex)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            For Each myDataItem As KeyValuePair(Of TreeNode, CHryData) In m_NodesData
                Dim myHData As CHryData = myDataItem.Value
                ' Copies the tree state onto the shared items, so callers read the results from
                ' the objects they passed in.
                myHData.IsSelected = myDataItem.Key.IsSelected
                myHData.Checked = myDataItem.Key.Checked
            Next myDataItem
        Catch ex As Exception
            m_Log.Error("cmdOK_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ' Clearing the result keeps the dialog from returning OK after a failure.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try

    End Sub

    Public ReadOnly Property IsCompleteSubTree As Boolean
        Get
            Return chkSubTree.Checked
        End Get
    End Property

    Public ReadOnly Property SelectedData As CHryData
        Get
            ' Returns Nothing when no node is selected. Otherwise it returns the item the selected
            ' node was built from.
            If lvHier.SelectedNode Is Nothing Then Return Nothing
            Return m_NodesData(lvHier.SelectedNode)
        End Get
    End Property
End Class
