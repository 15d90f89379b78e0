' Captures a TreeView's top-level nodes, and through TreeNodeData all their descendants, into a
' serializable array, then adds rebuilt copies to a given TreeView.
Imports System.Windows.Forms

<Serializable()>
Public Structure TreeViewData
    Public Nodes As TreeNodeData()

    Public Sub New(ByVal aTreeview As TreeView)
        If aTreeview.Nodes.Count <> 0 Then
            ReDim Nodes(aTreeview.Nodes.Count - 1)
            For i As Integer = 0 To aTreeview.Nodes.Count - 1
                Nodes(i) = New TreeNodeData(aTreeview.Nodes(i))
            Next
        End If
    End Sub

    Public Sub PopulateTree(ByVal aTreeView As TreeView)
        If Nodes IsNot Nothing AndAlso Nodes.Length <> 0 Then
            ' Repainting is suspended while the nodes are added, and nodes already in the target
            ' are kept.
            aTreeView.BeginUpdate()
            For i As Integer = 0 To Nodes.Length - 1
                aTreeView.Nodes.Add(Nodes(i).ToTreeNode())
            Next
            aTreeView.EndUpdate()
        End If
    End Sub

End Structure
