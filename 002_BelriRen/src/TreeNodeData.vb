' Copies a TreeNode and its whole subtree into a serializable structure and rebuilds new TreeNodes
' from it. The constructor recurses through the child nodes, and ToTreeNode recurses back,
' creating one fresh, expanded, unchecked node per entry.
Imports System.Windows.Forms

<Serializable()>
Public Structure TreeNodeData
    Public Text As String
    Public ImageKey As String
    Public Tag As Object
    Public Nodes As TreeNodeData()

    Public Sub New(ByVal node As TreeNode)
        ' Retrieves text, ImageKey and Tag information from node.
        Text = node.Text
        ImageKey = node.ImageKey

        ' A tag whose runtime type is not serializable is dropped, so Tag stays Nothing and the
        ' structure can still be serialized.
        If node.Tag IsNot Nothing AndAlso node.Tag.GetType().IsSerializable Then
            Tag = node.Tag
        End If

        If node.Nodes.Count <> 0 Then
            ' ReDim takes the upper bound, so three children give indices 0 to 2; a leaf leaves
            ' Nodes as Nothing.
            ReDim Nodes(node.Nodes.Count - 1)
            For i As Integer = 0 To node.Nodes.Count - 1
                Nodes(i) = New TreeNodeData(node.Nodes(i))
            Next
        End If
    End Sub

    Public Function ToTreeNode() As TreeNode
        Dim node As New TreeNode(Text, -1, -1)
        node.ImageKey = ImageKey
        node.Checked = False

        node.Tag = Tag
        node.Expand()

        If Nodes IsNot Nothing AndAlso Nodes.Length <> 0 Then
            For i As Integer = 0 To Nodes.Length - 1
                node.Nodes.Add(Nodes(i).ToTreeNode())
            Next
        End If

        Return node
    End Function
End Structure
