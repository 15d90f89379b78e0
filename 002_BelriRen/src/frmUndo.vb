' Shows the differences between backed-up matrix headers and the workbook's current ones in a
' tree, lets the user mark each change to accept, reverse or ignore, and applies those marks when
' OK is clicked. Initialize must run before the form is shown, because Load closes a form whose
' tree is empty. Initialize builds sheet, report and group nodes from the backup collection, and
' CheckAttribute adds a compare node with old and new value children for each difference. A
' decision node's ImageKey is its state ("change" pending or ignored, "ok" accept, "undo"
' reverse): the buttons set it and CMDok_Click reads it, taking the operation from the Action of
' the backup header held in the node's Tag. getNodes gives a children-first snapshot of the tree
' for every pass that walks it or prunes it.
Imports Microsoft.VisualBasic.FileIO

Friend Class frmUndo
#Region "Nested classes"
    ''' <summary>
    ''' Only FromUndoButton counts as a user call; Initialize treats the other two values as
    ''' background calls, which hides background deletions and suppresses the empty-tree message
    ''' box.
    ''' </summary>
    Public Enum Mode
        FromUndoButton = 0
        LogonToReleasedSheet
        LogonToReleasedAndLockedSheet
    End Enum
#End Region

    ' ----------- Attributes -----------
    Private Shared ReadOnly m_Log As SAPConsBase.Logging.ILog = SAPConsBase.Logging.CLogManager.GetLogger(GetType(frmUndo))
    ''' <summary>
    ''' Set by Initialize from the mode it receives, before any password remapping, and read again
    ''' by Load, so Initialize has to run first.
    ''' </summary>
    Private m_IsCalledFromBackground As Boolean

    ''' <summary>
    ''' These keys index Globals.Ribbons.SAPRibbon.ImgListMagenta. The keys "change", "ok" and
    ''' "undo" also act as the decision state of a node, and every pass compares ImageKey against
    ''' them.
    ''' </summary>
    Private Const IMG_SHEET_NODE As String = "XLS"
    Private Const IMG_MATRIX_NODE As String = "report"
    Private Const IMG_OPERATION_NODE As String = "change"
    Private Const IMG_OK_NODE As String = "ok"
    Private Const IMG_UNDO_NODE As String = "undo"
    Private Const IMG_COMPARE_NODE As String = "compare"
    Private Const IMG_VALUE_NODE As String = "empty"

    ''' <summary>
    ''' Window handle returned by Utils.FocusChild at construction; FormClosing passes it back to
    ''' Utils.FocusParent.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
    ''' <summary>
    ''' Kept from Initialize so that CMDok_Click can remove accepted Delete entries from the same
    ''' collection.
    ''' </summary>
    Private m_MatrixHeaderUndoCollectionXml As CMatrixBackupHeaderCollectionXml

    ' ----------- Constructor and destructor -----------
#Region "Constructor and destructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' InitializeComponent must run before the lines below, which use tvList, the buttons and
        ' ToolTip1.
        MyBase.New()

        InitializeComponent()

        ' Make note of the original Excel Workbook Window
        m_OriginalParenthWnd = Utils.FocusChild(Handle)

        ' Set the form font
        Utils.SetFontSettings(Me)

        'Set Icon as excel icon so that in TaskBar we all get the same one.
        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images(IMG_SHEET_NODE))

        ' The image list is set before any node is added, because nodes are created by image key
        ' and those keys are only drawn once they match this list.
        tvList.ImageList = Globals.Ribbons.SAPRibbon.ImgListMagenta

        ' R3Text turns three-letter keys into display text; CheckAttribute uses the same length-3
        ' convention.
        cmdOK.Text = R3Text("OKY")
        ToolTip1.SetToolTip(cmdOK, R3Text("900"))
        cmdCancel.Text = R3Text("CNL")
        ToolTip1.SetToolTip(cmdCancel, R3Text("901"))

        btnAccept.Text = R3Text("ACK")
        btnReverse.Text = R3Text("RVT")
        btnIgnore.Text = R3Text("IGN")
        btnAcceptAll.Text = R3Text("ACA")
        btnReverseAll.Text = R3Text("RVA")
        btnIgnoreAll.Text = R3Text("IGA")
        ' The single-node buttons stay disabled until tvList_NodeClick sees a click on a decision
        ' node.
        btnAccept.Enabled = False
        btnReverse.Enabled = False
        btnIgnore.Enabled = False
    End Sub

    ''' <summary>
    ''' Close the form since no item were found in the UndoObjectStock so that this object is not usable!
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    Private Sub frmUndo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' An empty tree means Initialize added nothing, or every report and group was pruned
        ' because it had no differences.
        If tvList.Nodes.Count = 0 Then
            'No need to show it when called from background else it will close after 10 sec even if user has not looked at it.
            If Not m_IsCalledFromBackground Then
                ' The message appears only for a user-started undo; background calls close without
                ' it.
                MessageBox.Show(R3Text("NCH"), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Close inside Load ends the form before it is first displayed.
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Focuses the original WB window once a form is closed
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    Private Sub frmUndo_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' A focus failure is only logged, so the form can still close.
            Utils.FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmUndo_FormClosing", ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Initializes the users control
    ''' </summary>
    ''' <param name="aMode"></param>
    ''' <param name="aMatrixHeaderUndoCollection"></param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal aMode As Mode, ByVal aMatrixHeaderUndoCollection As CMatrixBackupHeaderCollectionXml)
        ' A Nothing collection leaves the form untouched, with an empty tree, so Load will then
        ' close it.
        If aMatrixHeaderUndoCollection IsNot Nothing Then
            m_MatrixHeaderUndoCollectionXml = aMatrixHeaderUndoCollection
            Try
                If aMode = Mode.FromUndoButton Then
                    m_IsCalledFromBackground = False
                Else
                    m_IsCalledFromBackground = True
                End If
                ' If the tree already has nodes they are cleared and nothing is rebuilt in this
                ' call; the tree is built only when it starts empty.
                If tvList.Nodes.Count > 0 Then
                    tvList.Nodes.Clear()
                Else
                    ' A workbook with a password turns a user undo into the locked mode. The
                    ' background flag set above stays False, so Load still shows its message and
                    ' background deletions stay visible.
                    If aMode = Mode.FromUndoButton AndAlso CType(Globals.ThisWorkbook.HasMyPassword, Boolean) Then
                        aMode = Mode.LogonToReleasedAndLockedSheet
                    End If

                    ' First we add nodes to the TreeView with corresponding sheet name as tag
                    ' We iterate from the last one -> last used first.
                    Dim lSheetNode As TreeNode
                    ' Node levels are sheet (keyed by code name), then report (keyed
                    ' "code@matrix"), then attribute and characteristic groups, then compare
                    ' nodes, then old and new value leaves.
                    Dim lMatrixNode As TreeNode
                    Dim lAttribNode As TreeNode
                    Dim lCharNode As TreeNode
                    Dim lMatricNodeTag As String
                    ' TAG is of type CMatrixBackupHeader
                    For Each lMatrixHeaderUndoXml As CMatrixBackupHeaderXml In m_MatrixHeaderUndoCollectionXml.MatrixHeaders
                        lSheetNode = Nothing
                        lMatrixNode = Nothing
                        Try
                            ' The string indexer returns Nothing for a missing key; the Catch
                            ' treats any other failure in the lookup as missing as well.
                            lSheetNode = tvList.Nodes(lMatrixHeaderUndoXml.SheetCodeName)
                        Catch ex As Exception
                            lSheetNode = Nothing
                        End Try
                        If lSheetNode Is Nothing Then
                            ' The node shows the sheet's display name, while the code name is its
                            ' key, so later headers find it with the lookup above.
                            Dim lSheetName As String = Globals.ThisWorkbook.GetSheetNameForCodeName(lMatrixHeaderUndoXml.SheetCodeName)
                            lSheetNode = tvList.Nodes.Add(lMatrixHeaderUndoXml.SheetCodeName, lSheetName, IMG_SHEET_NODE, IMG_SHEET_NODE)
                        End If

                        ' Example: sheet code "Sheet3" with matrix "M1" gives the key "Sheet3@M1".
                        lMatricNodeTag = lMatrixHeaderUndoXml.SheetCodeName & "@" & lMatrixHeaderUndoXml.MatrixName
                        lMatrixNode = lSheetNode.Nodes.Add(lMatricNodeTag, lMatrixHeaderUndoXml.MatrixName, IMG_MATRIX_NODE, IMG_MATRIX_NODE)

                        Dim lMatrixHeader As CMatrixHeader
                        Try
                            ' A header that no longer exists in the workbook comes back as
                            ' Nothing, whether by return value or by CSapWorkbookException, and
                            ' goes to the branch below that shows the report as deleted.
                            lMatrixHeader = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(lMatrixHeaderUndoXml.SheetCodeName, lMatrixHeaderUndoXml.MatrixName)
                        Catch ex As CSapWorkbookException
                            lMatrixHeader = Nothing
                        End Try

                        ' When this branch adds no node, the report node stays childless and the
                        ' first pruning pass removes it.
                        If lMatrixHeader Is Nothing Then

                            '
                            '   N E W :
                            '

                            If m_IsCalledFromBackground AndAlso lMatrixHeaderUndoXml.Action = MatrixHeaderUndoType.Delete Then
                                ' We don't show it here becasue it will be seen after 10 sec.
                            Else
                                ' This node is a decision node ("change" image) with no comparison
                                ' children; accepting it or reversing it works only through the
                                ' Action of its tagged header.
                                lAttribNode = lMatrixNode.Nodes.Add(String.Empty, R3Text("DLD"), IMG_OPERATION_NODE, IMG_OPERATION_NODE)
                                lAttribNode.Tag = lMatrixHeaderUndoXml ' Copy node for use in OK or undo
                            End If
                        Else

                            '
                            '   M O D I F Y
                            '

                            lAttribNode = lMatrixNode.Nodes.Add(String.Empty, R3Text("ATT"), IMG_SHEET_NODE, IMG_SHEET_NODE)
                            ' Both group nodes carry the same backup header, so if both are marked
                            ' they each run that header's Action in CMDok_Click, whichever group
                            ' was clicked.
                            lCharNode = lMatrixNode.Nodes.Add(String.Empty, R3Text("CEL"), IMG_SHEET_NODE, IMG_SHEET_NODE)
                            lAttribNode.Tag = lMatrixHeaderUndoXml ' Copy node for use in OK or undo
                            lCharNode.Tag = lMatrixHeaderUndoXml ' Copy node for use in OK or undo

                            ' If the two values are different, then expand the matrix node
                            ' Compare the differenet objects
                            ' 1. attributes
                            CheckAttribute(lMatrixHeaderUndoXml.AspectId, lMatrixHeader.AspectId, "ASP", lAttribNode)
                            ' Some pairs compare fields with different names on each side, such as
                            ' IsReturnUnit with IsShowCurrency and IsForUpload with IsDataEntry. A
                            ' pair whose boxed types differ always reports a change, because
                            ' Object.Equals returns False for them.
                            CheckAttribute(lMatrixHeaderUndoXml.IsReturnUnit, lMatrixHeader.IsShowCurrency, "RUN", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.SignHandling, lMatrixHeader.SignHandling, "DCS", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.OutputRow, lMatrixHeader.OutputRow, "ROW", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.OutputCol, lMatrixHeader.OutputCol, "CLM", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.IsForUpload, lMatrixHeader.IsDataEntry, "FUP", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.ScalingFactor, lMatrixHeader.ScalingFactor, "SCL", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.CanDisplayEmptyRow, lMatrixHeader.CanDisplayEmptyRow, "NUL", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.CanDisplayEmptyCol, lMatrixHeader.CanDisplayEmptyCol, "NUS", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.CanAddDefaults, lMatrixHeader.CanAddDefaults, "GDF", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.IsPostEmpty, lMatrixHeader.IsPostEmpty, "PEM", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.CanDoPreparation, lMatrixHeader.CanDoPreparation, "GUC", lAttribNode)
                            CheckAttribute(lMatrixHeaderUndoXml.UpdateMode, lMatrixHeader.UpdateMode, "UMS", lAttribNode)
                            ' 2. characteristic
                            Dim lChar As CCharacteristic
                            ' Only characteristics of the current header are walked, so a
                            ' characteristic that exists only in the backup adds no node here.
                            For Each lChar In lMatrixHeader.Characteristics
                                Dim lValue As String = lChar.Value
                                'If the value is a reference, get the address as string
                                If Globals.ThisWorkbook.IsRangeReferenced(lValue) Then
                                    ' A referenced value is replaced by the name's RefersTo
                                    ' formula text, so it can be compared with a backup RefersTo
                                    ' string.
                                    lValue = CStr(Globals.ThisWorkbook.Names.Item(lValue).RefersTo)
                                End If

                                Dim lCharacteristicId As String = lChar.CharId

                                ' check if Characteristic present
                                Dim lCharXml As CCharacteristicXml = lMatrixHeaderUndoXml.Characteristics.SingleOrDefault(Function(p As CCharacteristicXml) (String.Compare(lCharacteristicId, p.Id, StringComparison.InvariantCulture) = 0))

                                Dim lValueSaved As String
                                If lCharXml IsNot Nothing Then
                                    ' A saved RefersTo wins over the saved value. A saved value
                                    ' starting with "SAPRange" is set equal to the current value,
                                    ' so no difference is shown. Otherwise the raw saved value is
                                    ' compared.
                                    If Not String.IsNullOrEmpty(lCharXml.RefersTo) Then
                                        lValueSaved = lCharXml.RefersTo
                                    ElseIf Not String.IsNullOrEmpty(lCharXml.Value) AndAlso lCharXml.Value.StartsWith("SAPRange", StringComparison.InvariantCulture) Then
                                        lValueSaved = lValue
                                    Else
                                        lValueSaved = lCharXml.Value
                                    End If
                                Else
                                    ' With no backup characteristic, a non-empty current value is
                                    ' listed as a change from an empty old value, and the block
                                    ' below also adds a deleted node for it.
                                    lValueSaved = String.Empty
                                End If

                                ' check if value of characteristic changed
                                CheckAttribute(lValueSaved, lValue, Declaration.R3Text("DSO") & ": " & lChar.CharDesc, lCharNode)

                                ' IsConstant and IsDynamic are compared only when a backup
                                ' characteristic exists to compare against.
                                If lCharXml IsNot Nothing Then
                                    ' check if isConstant changed
                                    CheckAttribute(lCharXml.IsConstant, lChar.IsConstant, Declaration.R3Text("HID") & ": " & lChar.CharDesc, lCharNode)

                                    ' check if IsDynamic changed
                                    CheckAttribute(lCharXml.IsDynamic, lChar.IsDynamic, Declaration.R3Text("DBL") & ": " & lChar.CharDesc, lCharNode)
                                End If

                                ' A characteristic with an id and a value that the backup lacks is
                                ' listed as deleted, as undoing restores the backup without it.
                                If lCharXml Is Nothing AndAlso (Not String.IsNullOrEmpty(lChar.CharId) AndAlso Not String.IsNullOrEmpty(lChar.Value)) Then
                                    ' The id node and its "deleted" child get no Tag, so only the
                                    ' group node, which this block also marks as changed, can
                                    ' carry a decision.
                                    Dim lCharIdNode As TreeNode = lCharNode.Nodes.Add(String.Empty, lChar.CharId, IMG_SHEET_NODE, IMG_SHEET_NODE)
                                    lCharIdNode.Nodes.Add(String.Empty, Declaration.R3Text("DLD"), IMG_SHEET_NODE, IMG_SHEET_NODE)

                                    lCharNode.ImageKey = IMG_OPERATION_NODE
                                    lCharNode.SelectedImageKey = IMG_OPERATION_NODE
                                End If
                            Next lChar
                        End If
                    Next lMatrixHeaderUndoXml

                    ' second we go through list of Matrices and expand them
                    For Each lNode In getNodes()
                        ' This pass looks only at reports, to remove those left empty by a hidden
                        ' background deletion and to expand the rest.
                        If lNode.ImageKey = IMG_MATRIX_NODE Then
                            If lNode.Nodes.Count = 0 Then
                                lNode.Remove()
                            Else
                                lNode.Expand()
                            End If
                        End If
                    Next

                    ' second we go through list of Matrices and expand them
                    For Each lNode In getNodes()
                        ' Attribute and characteristic group nodes are also drawn with the sheet
                        ' image, so this pass removes every group that got no differences as well
                        ' as empty sheets. Reports are checked again here after their groups, so a
                        ' report that is empty only now is removed too.
                        If lNode.ImageKey = IMG_SHEET_NODE OrElse lNode.ImageKey = IMG_MATRIX_NODE Then
                            If lNode.Nodes.Count = 0 Then
                                lNode.Remove()
                            Else
                                lNode.Expand()
                            End If
                        End If
                    Next

                    'sets form's title
                    Select Case aMode
                        ' A user undo offers only reverse and ignore, because the accept buttons
                        ' are hidden.
                        Case Mode.FromUndoButton
                            Text = R3Text("UDO")
                            btnAccept.Visible = False
                            btnAcceptAll.Visible = False
                        Case Mode.LogonToReleasedSheet
                            Text = R3Text("CCR")
                        Case Mode.LogonToReleasedAndLockedSheet
                            ' The locked mode shows the same title as a released sheet but leaves
                            ' only the reverse buttons, and the loop below marks every decision
                            ' node as undo.
                            Text = R3Text("CCR")
                            btnAccept.Visible = False
                            btnAcceptAll.Visible = False
                            btnIgnore.Visible = False
                            btnIgnoreAll.Visible = False
                            'In case of this mode, since none of the operation can be confirmed, we undo
                            '   everything by default except the un modified matrix.
                            For Each iTreeNode As TreeNode In getNodes()
                                ' Compare nodes and value nodes have other image keys and keep
                                ' them; only decision nodes are set to undo.
                                If iTreeNode.ImageKey = IMG_OPERATION_NODE OrElse iTreeNode.ImageKey = IMG_OK_NODE OrElse iTreeNode.ImageKey = IMG_UNDO_NODE Then
                                    iTreeNode.ImageKey = IMG_UNDO_NODE
                                    iTreeNode.SelectedImageKey = IMG_UNDO_NODE
                                End If
                            Next
                    End Select

                    ' The accessible name follows whichever title the chosen mode set.
                    Me.AccessibleName = Text
                End If
            Catch
                ' Any failure while building closes the form and then passes the exception on to
                ' the caller unchanged.
                Me.Close()
                Throw
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Checks if objects are equals
    ''' </summary>
    ''' <param name="aValue1"></param>
    ''' <param name="aValue2"></param>
    ''' <param name="aMessage"></param>
    ''' <param name="aAttribNode"></param>
    ''' <remarks></remarks>
    Private Sub CheckAttribute(ByVal aValue1 As Object, ByVal aValue2 As Object, ByVal aMessage As String, ByVal aAttribNode As TreeNode)
        ' Two strings are compared by invariant culture, and any other pair by Object.Equals.
        ' Example: "10" against "12" is a change, boxed 5 against boxed 5 is not, and Nothing
        ' against Nothing is not.
        Dim lIsObjectChanged As Boolean
        If TypeOf aValue1 Is String AndAlso TypeOf aValue2 Is String Then
            lIsObjectChanged = (String.Compare(DirectCast(aValue1, String), DirectCast(aValue2, String), StringComparison.InvariantCulture) <> 0)
        Else
            lIsObjectChanged = Not Object.Equals(aValue1, aValue2)
        End If

        If lIsObjectChanged Then
            Dim lNewNode As TreeNode
            ' A message of exactly three characters is taken as an R3Text key, such as "ASP".
            ' Longer labels like "<text>: Desc" are shown as they are. An empty or Nothing message
            ' also goes to R3Text.
            If (Not String.IsNullOrEmpty(aMessage)) AndAlso aMessage.Length <> 3 Then
                lNewNode = aAttribNode.Nodes.Add(String.Empty, aMessage, IMG_COMPARE_NODE, IMG_COMPARE_NODE)
            Else
                lNewNode = aAttribNode.Nodes.Add(String.Empty, R3Text(aMessage), IMG_COMPARE_NODE, IMG_COMPARE_NODE)
            End If
            ' CStr turns both values into text for the "OLD" and "NWV" messages, so a Nothing
            ' value gives an empty string.
            lNewNode.Nodes.Add(String.Empty, R3Message("OLD", CStr(aValue1)), IMG_VALUE_NODE, IMG_VALUE_NODE)
            lNewNode.Nodes.Add(String.Empty, R3Message("NWV", CStr(aValue2)), IMG_VALUE_NODE, IMG_VALUE_NODE)
            ' Marking the group as "change" makes it a decision node, which both keeps it through
            ' pruning and lets the buttons act on it.
            aAttribNode.ImageKey = IMG_OPERATION_NODE
            aAttribNode.SelectedImageKey = IMG_OPERATION_NODE
        End If
    End Sub

    ''' <summary>
    ''' Every node with an "ok" or "undo" image is acted on, in children-first order. Each action
    ''' has its own Try, so one failed header is logged and shown, and the remaining nodes are still
    ''' processed.
    ''' </summary>
    Private Sub CMDok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Now load back metadata from backup table
        For Each lTreenode As TreeNode In getNodes()
            ' Accepted Delete entries are removed from the backup collection. Errors in this
            ' branch are logged and shown, and the loop goes on with the next node.
            If lTreenode.ImageKey = IMG_OK_NODE Then
                ' DirectCast of a Nothing Tag gives Nothing, which the check below skips.
                Dim lMatrixHeaderXmlBackup As CMatrixBackupHeaderXml = DirectCast(lTreenode.Tag, CMatrixBackupHeaderXml)

                If lMatrixHeaderXmlBackup Is Nothing Then
                    Continue For
                End If

                Try
                    Select Case lMatrixHeaderXmlBackup.Action
                        Case MatrixHeaderUndoType.Delete
                            ' Removing an entry from the backup collection during this loop does
                            ' not disturb it, because the loop walks a snapshot of tree nodes and
                            ' not this collection.
                            m_MatrixHeaderUndoCollectionXml.MatrixHeaders.Remove(lMatrixHeaderXmlBackup)
                        Case MatrixHeaderUndoType.Metadata
                            ' GetMatrixHeader can throw when the matrix is missing; the Catch
                            ' below reports that.
                            Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(lMatrixHeaderXmlBackup.SheetCodeName, lMatrixHeaderXmlBackup.MatrixName).AssignHeaderTo(lMatrixHeaderXmlBackup)
                        Case MatrixHeaderUndoType.Names
                            ' Unlike the undo path, this call passes the workbook as the second
                            ' argument.
                            Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(lMatrixHeaderXmlBackup.SheetCodeName, lMatrixHeaderXmlBackup.MatrixName).AssignCharacteristicsTo(lMatrixHeaderXmlBackup, Globals.ThisWorkbook)
                    End Select
                Catch ex As Exception
                    m_Log.Error("CMDok_Click, accept", ex)
                    MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            ElseIf lTreenode.ImageKey = IMG_UNDO_NODE Then
                ' Errors in the undo path are also caught per action, so a failed restore does not
                ' stop the loop.
                Dim lMatrixHeaderUndoXml As CMatrixBackupHeaderXml = DirectCast(lTreenode.Tag, CMatrixBackupHeaderXml)
                If lMatrixHeaderUndoXml IsNot Nothing Then
                    Select Case lMatrixHeaderUndoXml.Action
                        Case Is = MatrixHeaderUndoType.Delete
                            ' The matrix is deleted so UNDO should recover the deleted matrix.
                            Try
                                ' The deleted matrix is rebuilt from the backup entry itself.
                                Globals.ThisWorkbook.MatrixHeaders.AddMatrix(lMatrixHeaderUndoXml)
                            Catch ex As Exception
                                m_Log.Error("CMDok_Click, MatrixHeaderUndoType.Metadata", ex)
                                MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        Case Is = MatrixHeaderUndoType.Metadata
                            ' Attributes have been modified so resctore them
                            Try
                                ' From MatrixHeaderOldXML
                                ' To MatrixHeaderXML
                                Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(lMatrixHeaderUndoXml.SheetCodeName, lMatrixHeaderUndoXml.MatrixName).AssignHeaderFrom(lMatrixHeaderUndoXml)
                            Catch ex As Exception
                                m_Log.Error("CMDok_Click, MatrixHeaderUndoType.Metadata", ex)
                                MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        Case Is = MatrixHeaderUndoType.Names
                            ' Characteristics have been modified so resctore them
                            Try
                                ' From MatrixHeaderOldXML
                                ' To MatrixHeaderXML
                                Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(lMatrixHeaderUndoXml.SheetCodeName, lMatrixHeaderUndoXml.MatrixName).AssignCharacteristicsFrom(lMatrixHeaderUndoXml, Nothing)
                            Catch ex As Exception
                                m_Log.Error("CMDok_Click, MatrixHeaderUndoType.Names", ex)
                                MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                    End Select
                End If
            End If
        Next
    End Sub

    Private Sub tvList_NodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvList.NodeMouseClick
        Dim lNode As TreeNode = eventArgs.Node
        ' Only decision nodes enable the single-node buttons; clicking any other node disables all
        ' three again.
        If lNode.ImageKey = IMG_OPERATION_NODE OrElse lNode.ImageKey = IMG_OK_NODE OrElse lNode.ImageKey = IMG_UNDO_NODE Then
            btnReverse.Enabled = True
            btnAccept.Enabled = True
            btnIgnore.Enabled = True
        Else
            btnReverse.Enabled = False
            btnAccept.Enabled = False
            btnIgnore.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The list is a snapshot, so callers can remove nodes or change image keys while looping over
    ''' it without changing what they loop over.
    ''' </summary>
    Private Function getNodes() As IEnumerable(Of TreeNode)
        Dim nodesList As New List(Of TreeNode)
        CollectNodes(tvList.Nodes, nodesList)
        Return nodesList
    End Function

    ''' <summary>
    ''' Children are added before their parent. Example: sheet S holding report R with groups A and
    ''' C gives the order A's descendants, A, C's descendants, C, R, S, so in a pruning pass a
    ''' parent is checked only after its children have been removed.
    ''' </summary>
    Private Sub CollectNodes(ByVal aTreeNodeCollection As TreeNodeCollection, ByVal aNodeList As IList(Of TreeNode))
        ' Retursion function to go through all nodes
        If aTreeNodeCollection.Count > 0 Then
            For Each tNode As TreeNode In aTreeNodeCollection
                ' First add sub notes
                CollectNodes(tNode.Nodes, aNodeList)
                ' Then add current node
                aNodeList.Add(tNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only a decision node changes; selecting any other node leaves it as it is.
    ''' </summary>
    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Try
            ' SelectedNode is read three times; a failure here is logged and shown, and no mark is
            ' changed.
            If tvList.SelectedNode.ImageKey = IMG_OPERATION_NODE OrElse tvList.SelectedNode.ImageKey = IMG_OK_NODE OrElse tvList.SelectedNode.ImageKey = IMG_UNDO_NODE Then
                tvList.SelectedNode.ImageKey = IMG_OK_NODE
                tvList.SelectedNode.SelectedImageKey = IMG_OK_NODE
            End If
        Catch ex As Exception
            m_Log.Error("btnAccept_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReverse.Click
        Try
            ' A node marked here is undone by CMDok_Click according to the Action of its Tag.
            If tvList.SelectedNode.ImageKey = IMG_OPERATION_NODE OrElse tvList.SelectedNode.ImageKey = IMG_OK_NODE OrElse tvList.SelectedNode.ImageKey = IMG_UNDO_NODE Then
                tvList.SelectedNode.ImageKey = IMG_UNDO_NODE
                tvList.SelectedNode.SelectedImageKey = IMG_UNDO_NODE
            End If
        Catch ex As Exception
            m_Log.Error("btnReverse_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnIgnore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnore.Click
        Try
            ' Setting the image back to "change" is how a node is ignored: CMDok_Click acts only
            ' on "ok" and "undo".
            If tvList.SelectedNode.ImageKey = IMG_OPERATION_NODE OrElse tvList.SelectedNode.ImageKey = IMG_OK_NODE OrElse tvList.SelectedNode.ImageKey = IMG_UNDO_NODE Then
                tvList.SelectedNode.ImageKey = IMG_OPERATION_NODE
                tvList.SelectedNode.SelectedImageKey = IMG_OPERATION_NODE
            End If
        Catch ex As Exception
            m_Log.Error("btnIgnore_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAcceptAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAcceptAll.Click
        Try
            ' Compare nodes and value nodes keep their images; only decision nodes are marked for
            ' accept.
            For Each iTreeNode As TreeNode In getNodes()
                If iTreeNode.ImageKey = IMG_OPERATION_NODE OrElse iTreeNode.ImageKey = IMG_OK_NODE OrElse iTreeNode.ImageKey = IMG_UNDO_NODE Then
                    iTreeNode.ImageKey = IMG_OK_NODE
                    iTreeNode.SelectedImageKey = IMG_OK_NODE
                End If
            Next
        Catch ex As Exception
            m_Log.Error("btnAcceptAll_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnReverseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReverseAll.Click
        Try
            ' This gives the same result as the default that the locked mode sets during
            ' Initialize.
            For Each iTreeNode As TreeNode In getNodes()
                If iTreeNode.ImageKey = IMG_OPERATION_NODE OrElse iTreeNode.ImageKey = IMG_OK_NODE OrElse iTreeNode.ImageKey = IMG_UNDO_NODE Then
                    iTreeNode.ImageKey = IMG_UNDO_NODE
                    iTreeNode.SelectedImageKey = IMG_UNDO_NODE
                End If
            Next
        Catch ex As Exception
            m_Log.Error("btnReverseAll_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnIgnoreAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnoreAll.Click
        Try
            ' After this pass CMDok_Click finds no "ok" or "undo" nodes and changes nothing.
            For Each iTreeNode As TreeNode In getNodes()
                If iTreeNode.ImageKey = IMG_OPERATION_NODE OrElse iTreeNode.ImageKey = IMG_OK_NODE OrElse iTreeNode.ImageKey = IMG_UNDO_NODE Then
                    iTreeNode.ImageKey = IMG_OPERATION_NODE
                    iTreeNode.SelectedImageKey = IMG_OPERATION_NODE
                End If
            Next
        Catch ex As Exception
            m_Log.Error("btnIgnoreAll_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Nested Classes"
    Private Class TagClass
        Sub New()
        End Sub
        Public Property Matrix() As CMatrixBackupHeaderXml
    End Class
#End Region
End Class
