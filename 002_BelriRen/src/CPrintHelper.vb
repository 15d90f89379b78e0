Imports System.Drawing.Printing

''' <summary>
''' Prints the nodes of a tree view, indented by level, with a header and a footer on every page.
''' </summary>
Friend Class CPrintHelper

    ''' <summary>
    ''' Each entry holds a node's depth as Key and its text as Value, in the depth-first order in
    ''' which AddNodes collects them.
    ''' </summary>
    Private ReadOnly m_Lines As New List(Of KeyValuePair(Of Integer, String))
    Private m_Header As String
    Private m_Footer As String
    Private m_Font As Font
    ''' <summary>
    ''' Index into m_Lines of the next line to print; it is kept between PrintPage calls, so each
    ''' page continues where the previous one stopped.
    ''' </summary>
    Private m_NextLine As Integer
    Private m_Page As Integer

    ''' <summary>
    ''' Asks for the printer and prints the expanded and collapsed nodes of aTree.
    ''' </summary>
    Public Sub PrintTree(ByVal aTree As TreeView, ByVal aHeader As String, ByVal aFooter As String)
        If aTree Is Nothing Then
            Throw New ArgumentNullException("aTree", "Parameter aTree is nothing.")
        End If
        m_Lines.Clear()
        ' Every node is collected, collapsed ones included, before the dialog is shown.
        AddNodes(aTree.Nodes, 0)
        m_Header = aHeader
        m_Footer = aFooter
        m_Font = aTree.Font
        Using lDocument As New PrintDocument(), lDialog As New PrintDialog()
            lDialog.Document = lDocument
            lDialog.UseEXDialog = True
            If lDialog.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If
            ' The counters are reset only after the user confirms, just before printing starts.
            m_NextLine = 0
            m_Page = 0
            AddHandler lDocument.PrintPage, AddressOf PrintPage
            lDocument.Print()
        End Using
    End Sub

    ''' <summary>
    ''' Depth-first: each node is followed by all of its descendants, one level deeper. Example:
    ''' root A with child B gives (0, A), then (1, B).
    ''' </summary>
    Private Sub AddNodes(ByVal aNodes As TreeNodeCollection, ByVal aLevel As Integer)
        For Each lNode As TreeNode In aNodes
            m_Lines.Add(New KeyValuePair(Of Integer, String)(aLevel, lNode.Text))
            AddNodes(lNode.Nodes, aLevel + 1)
        Next
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim lBounds As Rectangle = e.MarginBounds
        Dim lHeight As Single = m_Font.GetHeight(e.Graphics)
        ' Each level is indented by the width of "WWW" in the tree's font; a level-2 line starts
        ' two such widths right of the margin.
        Dim lIndent As Single = e.Graphics.MeasureString("WWW", m_Font).Width
        m_Page += 1
        e.Graphics.DrawString(m_Header, m_Font, Brushes.Black, lBounds.Left, lBounds.Top)
        ' The body starts two line heights below the header and stops two line heights above the
        ' bottom margin, which leaves room for the footer drawn at Bottom minus one line height.
        Dim lY As Single = lBounds.Top + 2 * lHeight
        While m_NextLine < m_Lines.Count AndAlso lY + lHeight <= lBounds.Bottom - 2 * lHeight
            Dim lLine As KeyValuePair(Of Integer, String) = m_Lines(m_NextLine)
            e.Graphics.DrawString(lLine.Value, m_Font, Brushes.Black, lBounds.Left + lLine.Key * lIndent, lY)
            lY += lHeight
            m_NextLine += 1
        End While
        e.Graphics.DrawString(m_Footer & "  " & m_Page.ToString(Globalization.CultureInfo.InvariantCulture), m_Font, Brushes.Black, lBounds.Left, lBounds.Bottom - lHeight)
        ' PrintPage is called again while lines remain. An empty tree still prints one page with
        ' its header and footer.
        e.HasMorePages = m_NextLine < m_Lines.Count
    End Sub

End Class
