' Drives the worksheet right-click menu, the ribbon value buttons and the workbook-wide accessors.
' CreateContextMenu rebuilds the menu only when the matrix aspect or logon state changes. It then
' asks GetContext for a ContextOptions flag set that describes the selection, and shows each popup
' or button whose tag flags overlap that set. Each click handler reads its parameter from the part
' of the control's tag after the last "@", passes the selection or active cell to m_SapHelper, and
' logs and displays any exception. The ribbon handlers ask before overwriting a non-empty active
' cell, and the properties expose the cached collections and pass straight through to Excel
' Application state.
Option Explicit On
Option Strict On

Imports System.Windows.Forms

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon

Imports SAPConsBase
Imports SAPConsBase.Configuration

Imports BelriRen.LogEntryError

Partial Public NotInheritable Class ThisWorkbook

#Region "Context Menu Handling"

    ''' <summary>
    ''' Called with the current selection; it needs an active matrix header on the active sheet and
    ''' otherwise leaves menu visibility as it was.
    ''' </summary>
    Private Sub CreateContextMenu(ByVal aRange As Excel.Range)

        Dim aWorksheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet

        ' Without a matrix header nothing is rebuilt or hidden, so popups keep whatever visibility
        ' the last call gave them.
        Dim lMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(aWorksheet.GetCodeName)
        If lMatrixHeader Is Nothing Then
            Exit Sub
        End If

        ' m_ContextMenuAspect and m_ContextMenuLogonState cache the state the menu was last built
        ' for, so BuildContextMenu runs only when the aspect id or the connection state differs;
        ' the cache is updated before building.
        If String.Compare(lMatrixHeader.AspectId, m_ContextMenuAspect, StringComparison.InvariantCulture) <> 0 OrElse m_ContextMenuLogonState <> Globals.ThisWorkbook.IsConnected Then

            m_ContextMenuAspect = lMatrixHeader.AspectId
            m_ContextMenuLogonState = Globals.ThisWorkbook.IsConnected

            BuildContextMenu(aRange, lMatrixHeader)

        End If

        ' The flags for the current selection are compared below against the flags encoded in each
        ' control's tag.
        Dim context As ContextOptions = GetContext(aRange)
        Dim cmnuSplit() As String
        Dim iWhichContext As ContextOptions

        For Each lMenuBar As Microsoft.Office.Core.CommandBarPopup In m_ContextMenuBars

            ' The tag's first "@"-separated segment holds ContextOptions name(s); Enum.Parse ORs
            ' comma-separated names together and throws on an unknown name.
            cmnuSplit = lMenuBar.Tag.Split("@"c)
            iWhichContext = CType([Enum].Parse(GetType(ContextOptions), cmnuSplit(0)), ContextOptions)
            ' A popup is visible when its flags share any bit with the context; for example, tag
            ' flags MatrixCell|NormalRange against context NormalRange|OneDimRange overlap on
            ' NormalRange, so it shows.
            lMenuBar.Visible = ((iWhichContext And context) <> ContextOptions.Nothing)
            ' Disabled only when both the popup and the current context carry Locked; a Locked
            ' popup in an unlocked context stays enabled.
            lMenuBar.Enabled = Not ((iWhichContext And ContextOptions.Locked) = ContextOptions.Locked AndAlso (context And ContextOptions.Locked) = ContextOptions.Locked)

        Next

        ' Individual buttons get the same overlap test for visibility, but their Enabled state is
        ' not touched here.
        For Each CtrlButton As ContextMenuButtons In m_ContextMenuButtons
            cmnuSplit = CtrlButton.MenuButton.Tag.Split("@"c)
            iWhichContext = CType([Enum].Parse(GetType(ContextOptions), cmnuSplit(0)), ContextOptions)
            CtrlButton.MenuButton.Visible = ((iWhichContext And context) <> ContextOptions.Nothing)
        Next

    End Sub

    ''' <summary>
    ''' Hides and disables only the popups in m_ContextMenuBars; entries in m_ContextMenuButtons are
    ''' left as they are.
    ''' </summary>
    Private Sub HideContextMenu()
        For Each lMenu As Microsoft.Office.Core.CommandBarPopup In m_ContextMenuBars
            lMenu.Visible = False
            lMenu.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Builds a ContextOptions bit set from the connection state, the selection's shape, any SAP
    ''' cell formulas in it and whether it lies in a named structure range.
    ''' </summary>
    Private Function GetContext(ByVal aRange As Excel.Range) As ContextOptions

        Dim lIsNamed As Boolean = False
        Dim lIsStructureMember As Boolean = False
        Dim lHasObjectId As Boolean = False
        Dim lHasCompound As Boolean = False
        Dim lHasHierarchy As Boolean = False

        Dim lContext As ContextOptions = ContextOptions.Nothing

        ' When disconnected the result is NotLogged alone, and the range is not inspected.
        If Not Globals.ThisWorkbook.IsConnected Then
            lContext = lContext Or ContextOptions.NotLogged
        Else

            ' CountLarge is used for the total because Cells.Count can overflow on very large
            ' selections; these three counts come from the unclipped selection and are reused
            ' after the intersection below.
            Dim lCellCount As Long = CLng(aRange.Cells.CountLarge)
            Dim lRowCount As Integer = aRange.Rows.Count
            Dim lColumnCount As Integer = aRange.Columns.Count

            ' A selection spanning several rows and several columns returns MultiRowMultiCol
            ' immediately, without formula inspection or the Locked flag.
            If lRowCount > 1 AndAlso lColumnCount > 1 Then
                lContext = lContext Or ContextOptions.MultiRowMultiCol
                Return lContext
            End If

            ' The selection is clipped to the sheet's used range, and Nothing means it lies wholly
            ' outside it, which yields NormalCell alone.
            aRange = Globals.ThisWorkbook.RangeIntersect(aRange, aRange.Worksheet.UsedRange)
            If aRange Is Nothing Then
                lContext = lContext Or ContextOptions.NormalCell
            Else

                Dim lCellFormula As Object = Nothing
                ' A single cell's Formula is a String; for a larger range only formula cells are
                ' read, and SpecialCells throws when there are none, which the Catch maps to
                ' Nothing.
                If aRange.Cells.Count = 1 Then
                    lCellFormula = aRange.Formula
                Else
                    Try
                        lCellFormula = aRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas).Formula
                    Catch
                        lCellFormula = Nothing
                    End Try
                End If

                If lCellFormula IsNot Nothing Then
                    ' A String means one formula; otherwise Excel returns a 1-based
                    ' two-dimensional Object array, handled in the Else branch.
                    If TypeOf lCellFormula Is String Then
                        If CSapCellFormula.IsValidFormula(CStr(lCellFormula)) Then
                            Dim lFormula As CSapCellFormula = CSapCellFormula.ParseFormula(CStr(lCellFormula))
                            lHasObjectId = lFormula.ObjectId <> 0
                            lHasCompound = Not String.IsNullOrEmpty(lFormula.CompoundChar)
                            lHasHierarchy = Not String.IsNullOrEmpty(lFormula.HierId)
                        End If
                    Else
                        ' Each flag is sticky once found true, and both loops exit as soon as
                        ' object id, compound and hierarchy have all been seen.
                        Dim formulas As Object(,) = DirectCast(lCellFormula, Object(,))
                        For loopRows As Integer = 1 To formulas.GetLength(0)
                            For loopColumns As Integer = 1 To formulas.GetLength(1)
                                If CSapCellFormula.IsValidFormula(CStr(formulas(loopRows, loopColumns))) Then
                                    Dim lFormula As CSapCellFormula = CSapCellFormula.ParseFormula(CStr(formulas(loopRows, loopColumns)))
                                    If Not lHasObjectId Then
                                        lHasObjectId = lFormula.ObjectId <> 0
                                    End If
                                    If Not lHasCompound Then
                                        lHasCompound = Not String.IsNullOrEmpty(lFormula.CompoundChar)
                                    End If
                                    If Not lHasHierarchy Then
                                        lHasHierarchy = Not String.IsNullOrEmpty(lFormula.HierId)
                                    End If
                                    If lHasObjectId AndAlso lHasCompound AndAlso lHasHierarchy Then
                                        Exit For
                                    End If
                                End If
                            Next loopColumns
                            If lHasObjectId AndAlso lHasCompound AndAlso lHasHierarchy Then
                                Exit For
                            End If
                        Next loopRows
                    End If
                End If

                Dim lStructureObject As String = String.Empty
                Dim lHierarchyObject As String = String.Empty
                Dim lHierarchyAttribute As String = String.Empty
                Dim lCompoundObject As String = String.Empty

                ' FindUsage fills the four strings by reference; only the structure object name is
                ' used to decide whether the range is named.
                CSapRange.FindUsage(aRange, lStructureObject, lHierarchyObject, lHierarchyAttribute, lCompoundObject)

                lIsNamed = Not String.IsNullOrEmpty(lStructureObject)
                ' Outside a named structure, a single cell gets NormalCell, NormalRange and
                ' OneDimRange; a 1x5 strip gets NormalRange and OneDimRange.
                If Not lIsNamed Then
                    If lCellCount = 1 Then
                        lContext = lContext Or ContextOptions.NormalCell Or ContextOptions.NormalRange Or ContextOptions.OneDimRange
                    Else
                        lContext = lContext Or ContextOptions.NormalRange
                        If lRowCount = 1 OrElse lColumnCount = 1 Then lContext = lContext Or ContextOptions.OneDimRange
                    End If
                ElseIf lCellCount = 1 Then
                    lContext = lContext Or ContextOptions.NormalCell Or ContextOptions.MatrixCell Or ContextOptions.NormalRange Or ContextOptions.OneDimRange Or ContextOptions.RangeIntersectingMatrix
                Else
                    lContext = lContext Or ContextOptions.NormalRange Or ContextOptions.RangeIntersectingMatrix
                    If lRowCount = 1 OrElse lColumnCount = 1 Then lContext = lContext Or ContextOptions.OneDimRange
                End If

                ' These flags come from the parsed formulas, so a range with no valid SAP formula
                ' gets none of Compound, Structure or Hierarchy.
                If lHasCompound Then lContext = lContext Or ContextOptions.Compound

                If lHasObjectId Then lContext = lContext Or ContextOptions.Structure

                If lHasHierarchy Then
                    If lRowCount = 1 OrElse lColumnCount = 1 Then
                        lContext = lContext Or ContextOptions.Hierarchy
                    End If
                End If

                ' ProtectStructure adds Locked, which CreateContextMenu uses to disable popups
                ' that are also tagged Locked.
                If ProtectStructure Then lContext = lContext Or ContextOptions.Locked

            End If

        End If

        Return lContext

    End Function

    ''' <summary>
    ''' Formats the selection with the ContextMenuCommand named after the last "@" in the tag; an
    ''' unknown name makes Enum.Parse throw, and the full tag is then logged.
    ''' </summary>
    Private Sub CommandButtonFormatCell_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lTextType As String = GetPartAfterLastAt(aCtrl.Tag)
            Dim lContextMenu As ContextMenuCommand = CType([Enum].Parse(GetType(ContextMenuCommand), lTextType), ContextMenuCommand)
            m_SapHelper.FormatCell(CType(Application.Selection, Excel.Range), lContextMenu)
        Catch ex As Exception
            m_Log.Error("Method CommandButtonFormatCell_Click, lTextType=" & aCtrl.Tag, ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The tag suffix must parse as a Boolean ("True" or "False", in any case); any other text
    ''' throws and is reported.
    ''' </summary>
    Private Sub CommandButtonHierarchyGroup_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lCanGroupText As String = GetPartAfterLastAt(aCtrl.Tag)
            Dim lCanGroup As Boolean = Boolean.Parse(lCanGroupText)
            m_SapHelper.GroupHierarchy(CType(Application.Selection, Excel.Range), lCanGroup)
        Catch ex As Exception
            m_Log.Error("Method CommandButtonHierarchyGroup_Click, lCanGroup=" & aCtrl.Tag, ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the whole active worksheet rather than the selection.
    ''' </summary>
    Private Sub CommandButtonHierarchyFormula_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lWorksheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
            m_SapHelper.InsertFormula(lWorksheet)
        Catch ex As Exception
            m_Log.Error("Method CommandButtonHierarchyFormula_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the active cell, not the full selection, with the compound object name carried in the
    ''' tag suffix.
    ''' </summary>
    Private Sub CommandButtonF4Help_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try

            Dim lCompoundObject As String = GetPartAfterLastAt(aCtrl.Tag)
            m_SapHelper.CallSapF4Help(Application.ActiveCell, lCompoundObject)

        Catch ex As Exception
            m_Log.Error("Method CommandButtonF4Help_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CommandButtonTraceSource_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            m_SapHelper.TraceSource(Application.ActiveCell)
        Catch ex As Exception
            m_Log.Error("Method CommandButtonTraceSource_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the selection to the active matrix under the range name from the tag; each missing
    ''' prerequisite throws CSapWorkbookException, which the Catch logs and shows.
    ''' </summary>
    Private Sub CommandButtonAssign_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lWorksheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
            If lWorksheet Is Nothing Then
                Throw New CSapWorkbookException("No active worksheet found.", MessageBoxIcon.Error)
            End If
            Dim lMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(lWorksheet.GetCodeName)
            If lMatrixHeader Is Nothing Then
                Throw New CSapWorkbookException("No active matrix found.", MessageBoxIcon.Error)
            End If
            Dim lRange As Excel.Range = TryCast(Application.Selection, Excel.Range)
            If lRange Is Nothing Then
                Throw New CSapWorkbookException("No range selected.", MessageBoxIcon.Error)
            End If
            Dim lRangeText As String = GetPartAfterLastAt(aCtrl.Tag)
            ' CheckNewRange decides whether the assignment goes ahead, and AssignRange runs only
            ' when it returns True.
            If CSapRange.CheckNewRange(lRangeText, lMatrixHeader, lRange, DirectionType.None) Then
                m_SapHelper.AssignRange(lRange, lRangeText, lMatrixHeader)
            End If
        Catch ex As Exception
            m_Log.Error("Method CommandButtonAssign_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the assignment for every matrix header on the selection's sheet whose aspect id
    ''' matches the selection's.
    ''' </summary>
    Private Sub CommandButtonAssignGlobally_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try

            Dim lRange As Excel.Range = TryCast(Application.Selection, Excel.Range)
            If lRange Is Nothing Then
                Throw New CSapWorkbookException("No range selected.", MessageBoxIcon.Error)
            End If

            ' The query is deferred and runs when the loop enumerates it, so the header list is
            ' filtered at that moment.
            Dim lMatrixHeaders As IEnumerable(Of CMatrixHeader) = _
                From lMH As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False) _
                Where lMH.AxMatrix.Worksheet Is lRange.Worksheet AndAlso lMH.AspectId = CSapRange.GetAspectId(lRange)

            Dim lRangeText As String = GetPartAfterLastAt(aCtrl.Tag)

            ' Each matching header is checked and assigned independently; when nothing matches,
            ' the handler ends without any message.
            For Each lMatrixHeader As CMatrixHeader In lMatrixHeaders
                If CSapRange.CheckNewRange(lRangeText, lMatrixHeader, lRange, DirectionType.None) Then
                    m_SapHelper.AssignRange(lRange, lRangeText, lMatrixHeader)
                End If
            Next

        Catch ex As Exception
            m_Log.Error("Method CommandButtonAssignGlobally_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A selection that is not a Range makes CType throw, and the failure is logged and shown.
    ''' </summary>
    Private Sub CommandButtonRefreshObject_Click(ByVal aCtrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            m_SapHelper.RefreshThisObject(CType(Application.Selection, Excel.Range))
        Catch ex As Exception
            m_Log.Error("Method CommandButtonRefreshObject_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Ribbon Buttons"

    ''' <summary>
    ''' The four ribbon handlers share one pattern: the button's Tag names the value and the
    ''' UsageType selects its kind for m_SapHelper.Values.
    ''' </summary>
    Private Sub RibbonButtonSingle_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        Dim b = TryCast(sender, RibbonButton)
        If b Is Nothing Then Return
        Try
            Dim lResult As DialogResult = System.Windows.Forms.DialogResult.Yes
            ' An empty cell converts to an empty or null string and skips the prompt; any other
            ' content asks before overwriting.
            If Not String.IsNullOrWhiteSpace(CStr(Application.ActiveCell.Value)) Then
                lResult = MessageBox.Show(R3Text("OWD"), R3Text("CEL") & ": " & ActiveCell.Address(RowAbsolute:=False, ColumnAbsolute:=False), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            End If
            ' Only Yes continues, and No and Cancel both leave the cell untouched.
            If lResult = System.Windows.Forms.DialogResult.Yes Then
                m_SapHelper.Values(UsageType.single, b.Tag.ToString, Globals.ThisWorkbook.ActiveWorksheet, Application.ActiveCell, Nothing)
            End If
        Catch ex As Exception
            m_Log.Error("Method RibbonButtonSingle_Clicked", ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub RibbonButtonSet_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        Dim b = TryCast(sender, RibbonButton)
        If b Is Nothing Then Return
        Try
            Dim lResult As DialogResult = System.Windows.Forms.DialogResult.Yes
            If Not String.IsNullOrWhiteSpace(CStr(Application.ActiveCell.Value)) Then
                lResult = MessageBox.Show(R3Text("OWD"), R3Text("CEL") & ": " & ActiveCell.Address(RowAbsolute:=False, ColumnAbsolute:=False), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            End If
            If lResult = System.Windows.Forms.DialogResult.Yes Then
                m_SapHelper.Values(UsageType.set, b.Tag.ToString, Globals.ThisWorkbook.ActiveWorksheet, Application.ActiveCell, Nothing)
            End If
        Catch ex As Exception
            m_Log.Error("Method RibbonButtonSet_Clicked", ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub RibbonButtonHier_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        Dim b = TryCast(sender, RibbonButton)
        If b Is Nothing Then Return
        Try
            Dim lResult As DialogResult = System.Windows.Forms.DialogResult.Yes
            If Not String.IsNullOrWhiteSpace(CStr(Application.ActiveCell.Value)) Then
                lResult = MessageBox.Show(R3Text("OWD"), R3Text("CEL") & ": " & ActiveCell.Address(RowAbsolute:=False, ColumnAbsolute:=False), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            End If
            If lResult = System.Windows.Forms.DialogResult.Yes Then
                m_SapHelper.Values(UsageType.hier, b.Tag.ToString, Globals.ThisWorkbook.ActiveWorksheet, Application.ActiveCell, Nothing)
            End If
        Catch ex As Exception
            m_Log.Error("Method RibbonButtonHier_Clicked", ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub RibbonButtonAttr_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        Dim b = TryCast(sender, RibbonButton)
        If b Is Nothing Then Return
        Try
            ' InputBox with Type 8 returns a Range reference, defaulting to the active cell's
            ' address; cancelling returns False, which TryCast turns into Nothing, so the handler
            ' exits.
            Dim lRange As Excel.Range = TryCast(Application.InputBox(R3Text("SVC"), R3Text("ATT"), ActiveCell.Address(), Type:=8), Excel.Range)
            If lRange Is Nothing Then Return
            Dim lResult As DialogResult = System.Windows.Forms.DialogResult.Yes
            If Not String.IsNullOrWhiteSpace(CStr(Application.ActiveCell.Value)) Then
                lResult = MessageBox.Show(R3Text("OWD"), R3Text("CEL") & ": " & ActiveCell.Address(RowAbsolute:=False, ColumnAbsolute:=False), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            End If
            If lResult = System.Windows.Forms.DialogResult.Yes Then
                ' The range the user picked is passed as the last argument, which the other ribbon
                ' handlers leave as Nothing.
                m_SapHelper.Values(UsageType.attr, b.Tag.ToString, Globals.ThisWorkbook.ActiveWorksheet, Application.ActiveCell, lRange)
            End If
        Catch ex As Exception
            m_Log.Error("Method RibbonButtonAttr_Clicked", ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Empties the value cache and the matrix header collection when the workbook object is
    ''' disposed.
    ''' </summary>
    Private Sub ThisWorkbook_Disposed(sender As Object, e As EventArgs)
        m_Log.Info("Clearing cache")
        Me.LocalCache.Clear()
        Me.MatrixHeaders.Clear()
    End Sub

    ''' <summary>
    ''' Set on logon; IsConnected is True exactly when this holds an instance.
    ''' </summary>
    Friend Property SAPConnection() As ISAPConsConnector
    Friend ReadOnly Property LocalCache() As CCacheValues
        Get
            Return m_LocalCache
        End Get
    End Property
    Friend ReadOnly Property MatrixHeaders() As CMatrixHeaderCollection
        Get
            Return m_MatrixHeaderCollection
        End Get
    End Property
    Friend ReadOnly Property Structures() As CStructureCollection
        Get
            Return m_StructureCollection
        End Get
    End Property
    Friend ReadOnly Property ActiveMatrixes() As CActiveMatrixCollection
        Get
            Return m_ActiveMatrixCollection
        End Get
    End Property
    Friend ReadOnly Property LockInfo() As CLockInfo
        Get
            Return m_LockInfo
        End Get
    End Property
    Friend ReadOnly Property LineLayouts() As CLineLayoutCollection
        Get
            Return m_LineLayoutCollection
        End Get
    End Property
    Friend ReadOnly Property JobCollection() As CJobCollection
        Get
            Return m_JobCollection
        End Get
    End Property

    ''' <summary>
    ''' Reads whatever Application.StatusBar holds, converted to String; Excel reports False when it
    ''' controls the bar itself, which reads back here as "False".
    ''' </summary>
    Friend Property StatusBarText() As String
        Get
            Return CType(Application.StatusBar, String)
        End Get
        Set(ByVal value As String)
            Application.StatusBar = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to Application.EnableEvents, so turning it off suspends event
    ''' handling for the whole Excel instance.
    ''' </summary>
    Friend Property EnableEvents() As Boolean
        Get
            Return Application.EnableEvents
        End Get
        Set(ByVal value As Boolean)
            Application.EnableEvents = value
        End Set
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return SAPConnection IsNot Nothing
        End Get
    End Property

    Friend Property Caption() As String
        Get
            Return Application.Caption
        End Get
        Set(ByVal value As String)
            Application.Caption = value
        End Set
    End Property

    ''' <summary>
    ''' False when there is no LockInfo or its password is null or empty.
    ''' </summary>
    Friend ReadOnly Property HasMyPassword() As Boolean
        Get
            If LockInfo Is Nothing OrElse String.IsNullOrEmpty(LockInfo.Password) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reading yields an empty string when no password is held; writing null or empty clears a
    ''' stored password, and a non-empty value is written to LockInfo.Password.
    ''' </summary>
    Friend Property MyPassword() As String
        Get
            If HasMyPassword Then
                Return LockInfo.Password
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                If LockInfo IsNot Nothing Then
                    LockInfo.Password = String.Empty
                End If
            Else
                LockInfo.Password = value
            End If
        End Set
    End Property

End Class
