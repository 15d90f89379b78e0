' Stand-in for Excel's window: the workbook's ribbon, a grid of the active sheet with sheet tabs, the "Cell" context
' menu, the drop-down of list-validation cells, the hot keys bound with OnKey, a formula bar and a macro box (Excel's "run macro").
Public Class CMainForm
    Inherits Form

    Private ReadOnly m_Session As HostSession
    Private ReadOnly m_Ribbon As New TabControl With {.Dock = DockStyle.Top, .Height = 150}
    Private ReadOnly m_Bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 30}
    Private ReadOnly m_MacroBox As New TextBox With {.Width = 260}
    Private ReadOnly m_Address As New Label With {.Width = 60, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly m_FormulaBar As New TextBox With {.Width = 460}
    Private ReadOnly m_Grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .RowHeadersWidth = 56, .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing}
    Private ReadOnly m_SheetTabs As New ToolStrip With {.Dock = DockStyle.Bottom, .GripStyle = ToolStripGripStyle.Hidden}
    Private ReadOnly m_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly m_Timer As New Timer With {.Interval = 500}
    Private ReadOnly m_DropDown As New Button With {.Text = ChrW(&H25BE), .Visible = False, .FlatStyle = FlatStyle.Flat, .TabStop = False}
    Private ReadOnly m_Watched As New List(Of RibbonComponent)
    Private m_Sheet As Excel.Worksheet
    Private m_Syncing As Boolean
    Private m_RibbonPending As Boolean

    Public Sub New(aSession As HostSession)
        m_Session = aSession
        Text = aSession.Application.Caption & " - " & aSession.Workbook.Name
        Size = New Size(1100, 720)
        KeyPreview = True
        Dim lRun As New Button With {.Text = "Run macro", .AutoSize = True}
        AddHandler lRun.Click, Sub() RunMacroBox()
        m_Bar.Controls.AddRange(New Control() {m_MacroBox, lRun, m_Address, m_FormulaBar})
        Dim lStatus As New StatusStrip()
        lStatus.Items.Add(m_Status)
        Controls.AddRange(New Control() {m_Grid, m_SheetTabs, lStatus, m_Bar, m_Ribbon})
        AddHandler m_MacroBox.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then RunMacroBox()
        AddHandler m_FormulaBar.KeyDown, AddressOf FormulaBar_KeyDown
        AddHandler m_Grid.CellValueNeeded, AddressOf Grid_CellValueNeeded
        AddHandler m_Grid.CellValuePushed, AddressOf Grid_CellValuePushed
        AddHandler m_Grid.EditingControlShowing, Sub(s, e) e.Control.Text = CStr(m_Sheet.Cells(m_Grid.CurrentCell.RowIndex + 1, m_Grid.CurrentCell.ColumnIndex + 1).Formula)
        AddHandler m_Grid.SelectionChanged, AddressOf Grid_SelectionChanged
        AddHandler m_Grid.CellMouseDown, AddressOf Grid_CellMouseDown
        AddHandler m_Grid.Scroll, Sub() PlaceDropDown()
        AddHandler m_DropDown.Click, Sub() ShowDropDown()
        m_Grid.Controls.Add(m_DropDown)
        AddHandler m_Timer.Tick, AddressOf Timer_Tick
        Dim lApplication As Excel.Application = aSession.Application
        AddHandler lApplication.SheetActivate, Sub(aSheet) Perform(AddressOf ShowSheet)
        AddHandler lApplication.WorkbookNewSheet, Sub(aBook, aSheet) Perform(AddressOf ShowSheet)
        AddHandler lApplication.SheetSelectionChange, Sub(aSheet, aTarget) Perform(AddressOf FollowSelection)
        lApplication.InputBoxHandler = Function(aPrompt, aTitle, aDefault) NothingIfEmpty(InputBox(aPrompt, aTitle, aDefault))
        lApplication.SaveAsFilenameHandler = Function(aName, aFilter) AskFileName(aName)
        BuildRibbon()
        ShowSheet()
        m_Timer.Start()
    End Sub

#Region "Ribbon"

    ''' <summary>Builds the ribbon's visible tabs, groups and controls; any change of a shown part builds it again.</summary>
    Private Sub BuildRibbon()
        m_RibbonPending = False
        Dim lSelected As Integer = m_Ribbon.SelectedIndex
        For Each lComponent As RibbonComponent In m_Watched
            RemoveHandler lComponent.Changed, AddressOf Ribbon_Changed
        Next
        m_Watched.Clear()
        m_Ribbon.TabPages.Clear()
        For Each lTab As RibbonTab In m_Session.Ribbons.SelectMany(Function(r) r.Tabs)
            If Not Watch(lTab) Then Continue For
            Dim lGroups As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True}
            For Each lGroup As RibbonGroup In lTab.Groups.Where(AddressOf Watch)
                Dim lItems As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .MaximumSize = New Size(0, 96), .Location = New Point(4, 16)}
                lItems.Controls.AddRange(lGroup.Items.Where(AddressOf Watch).Select(AddressOf CreateRibbonControl).Where(Function(c) c IsNot Nothing).ToArray())
                ' Mono sizes a wrapping top-down panel too narrow: take the width of its laid-out columns.
                lItems.AutoSize = False
                lItems.Size = New Size(lItems.Controls.Cast(Of Control)().Select(Function(c) c.Right + c.Margin.Right).DefaultIfEmpty(0).Max(), 96)
                Dim lBox As New GroupBox With {.Text = lGroup.Label, .AutoSize = True}
                lBox.Controls.Add(lItems)
                lGroups.Controls.Add(lBox)
            Next
            Dim lPage As New TabPage(lTab.Label)
            lPage.Controls.Add(lGroups)
            m_Ribbon.TabPages.Add(lPage)
        Next
        If lSelected >= 0 AndAlso lSelected < m_Ribbon.TabCount Then m_Ribbon.SelectedIndex = lSelected
    End Sub

    ''' <summary>Follows the component's changes; returns whether it is visible.</summary>
    Private Function Watch(aComponent As RibbonComponent) As Boolean
        AddHandler aComponent.Changed, AddressOf Ribbon_Changed
        m_Watched.Add(aComponent)
        Return aComponent.Visible
    End Function

    Private Sub Ribbon_Changed(sender As Object, e As EventArgs)
        If m_RibbonPending Then Return
        m_RibbonPending = True
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf BuildRibbon))
    End Sub

    Private Function CreateRibbonControl(aItem As RibbonControl) As Control
        Dim lControl As Control = Nothing
        If TypeOf aItem Is RibbonButton Then
            lControl = New Button With {.Text = aItem.Label, .AutoSize = True}
            AddHandler lControl.Click, Sub() Perform(AddressOf DirectCast(aItem, RibbonButton).PerformClick)
        ElseIf TypeOf aItem Is RibbonCheckBox Then
            lControl = New CheckBox With {.Text = aItem.Label, .AutoSize = True, .AutoCheck = False, .Checked = DirectCast(aItem, RibbonCheckBox).Checked}
            AddHandler lControl.Click, Sub() Perform(AddressOf DirectCast(aItem, RibbonCheckBox).PerformClick)
        ElseIf TypeOf aItem Is RibbonDropDown Then
            Dim lDropDown As RibbonDropDown = DirectCast(aItem, RibbonDropDown)
            Dim lCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
            For Each lItem As RibbonDropDownItem In lDropDown.Items
                Watch(lItem)
                lCombo.Items.Add(lItem.Label)
            Next
            lCombo.SelectedIndex = lDropDown.Items.IndexOf(lDropDown.SelectedItem)
            AddHandler lCombo.SelectionChangeCommitted, Sub() Perform(Sub() lDropDown.PerformSelect(lDropDown.Items(lCombo.SelectedIndex)))
            lControl = lCombo
        ElseIf TypeOf aItem Is RibbonMenu Then
            lControl = New Button With {.Text = aItem.Label & " " & ChrW(&H25BE), .AutoSize = True}
            AddHandler lControl.Click, Sub(s, e) CreateMenu(New ContextMenuStrip(), DirectCast(aItem, RibbonMenu).Items).Show(lControl, New Point(0, lControl.Height))
        End If
        If lControl IsNot Nothing Then lControl.Enabled = aItem.Enabled
        Return lControl
    End Function

    ''' <summary>Fills a drop-down with the visible items of a ribbon menu (menus of buttons added at run time too).</summary>
    Private Function CreateMenu(aMenu As ToolStripDropDown, aItems As IList(Of RibbonControl)) As ToolStripDropDown
        For Each lItem As RibbonControl In aItems.Where(Function(i) i.Visible)
            If TypeOf lItem Is RibbonSeparator Then
                aMenu.Items.Add(New ToolStripSeparator())
                Continue For
            End If
            Dim lEntry As New ToolStripMenuItem(lItem.Label) With {.Enabled = lItem.Enabled}
            If TypeOf lItem Is RibbonMenu Then
                CreateMenu(lEntry.DropDown, DirectCast(lItem, RibbonMenu).Items)
            ElseIf TypeOf lItem Is RibbonButton Then
                AddHandler lEntry.Click, Sub() Perform(AddressOf DirectCast(lItem, RibbonButton).PerformClick)
            ElseIf TypeOf lItem Is RibbonCheckBox Then
                lEntry.Checked = DirectCast(lItem, RibbonCheckBox).Checked
                AddHandler lEntry.Click, Sub() Perform(AddressOf DirectCast(lItem, RibbonCheckBox).PerformClick)
            End If
            aMenu.Items.Add(lEntry)
        Next
        Return aMenu
    End Function

#End Region

#Region "Sheet"

    ''' <summary>Shows the active worksheet in the grid and its sheet tabs.</summary>
    Private Sub ShowSheet()
        m_SheetTabs.Items.Clear()
        For Each lSheet As Excel.Worksheet In m_Session.Workbook.Worksheets
            If lSheet.Visible <> Excel.XlSheetVisibility.xlSheetVisible Then Continue For
            Dim lTab As New ToolStripButton(lSheet.Name) With {.Checked = lSheet Is m_Session.Application.ActiveSheet}
            AddHandler lTab.Click, Sub() Perform(AddressOf lSheet.Activate)
            m_SheetTabs.Items.Add(lTab)
        Next
        Dim lActive As Excel.Worksheet = TryCast(m_Session.Application.ActiveSheet, Excel.Worksheet)
        If lActive Is m_Sheet Then Return
        m_Sheet = lActive
        m_Syncing = True
        Try
            m_Grid.RowCount = 0
            m_Grid.ColumnCount = 0
            EnsureSize()
        Finally
            m_Syncing = False
        End Try
        FollowSelection()
    End Sub

    ''' <summary>Grows the grid to the sheet's used range and its active cell (with a margin), with Excel's headers.</summary>
    Private Sub EnsureSize()
        If m_Sheet Is Nothing Then Return
        Dim lUsed As Excel.Range = m_Sheet.UsedRange
        Dim lCell As Excel.Range = If(m_Session.Application.ActiveCell, lUsed)
        Dim lColumns As Integer = m_Grid.ColumnCount, lRows As Integer = m_Grid.RowCount
        ' The grid spans at least 26 columns and 100 rows, or the used range and the active cell
        ' plus 4 columns and 20 rows. It only grows, on selection and on each timer tick, whereas
        ' an Excel sheet always shows its whole grid.
        Dim lNewColumns As Integer = {26, lUsed.Column + lUsed.Columns.Count + 4, lCell.Column + 4}.Max()
        Dim lNewRows As Integer = {100, lUsed.Row + lUsed.Rows.Count + 20, lCell.Row + 20}.Max()
        If lNewColumns > lColumns Then m_Grid.ColumnCount = lNewColumns
        If lNewRows > lRows Then m_Grid.RowCount = lNewRows
        For Each lColumn As DataGridViewColumn In m_Grid.Columns.Cast(Of DataGridViewColumn)().Skip(lColumns)
            lColumn.HeaderText = CStr(m_Sheet.Cells(1, lColumn.Index + 1).Address(False, False)).TrimEnd("0123456789".ToCharArray())
            lColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        For i As Integer = lRows To m_Grid.RowCount - 1
            m_Grid.Rows(i).HeaderCell.Value = CStr(i + 1)
        Next
    End Sub

    ''' <summary>Moves the grid's current cell to Excel's active cell (after a selection made by the code).</summary>
    Private Sub FollowSelection()
        Dim lCell As Excel.Range = m_Session.Application.ActiveCell
        If m_Syncing OrElse lCell Is Nothing OrElse lCell.Worksheet IsNot m_Sheet Then Return
        m_Syncing = True
        Try
            EnsureSize()
            m_Grid.CurrentCell = m_Grid(lCell.Column - 1, lCell.Row - 1)
        Finally
            m_Syncing = False
        End Try
        ShowFormula()
    End Sub

    Private Sub ShowFormula()
        Dim lCell As Excel.Range = m_Session.Application.ActiveCell
        If lCell Is Nothing Then Return
        m_Address.Text = CStr(lCell.Address(False, False))
        m_FormulaBar.Text = CStr(lCell.Formula)
        PlaceDropDown()
    End Sub

    ''' <summary>The list source of the cell's list validation (Formula1), Nothing when it has none.</summary>
    Private Shared Function ListSource(aCell As Excel.Range) As String
        Try
            Return If(aCell.Validation.Type = Excel.XlDVType.xlValidateList, aCell.Validation.Formula1, Nothing)
        Catch ex As Runtime.InteropServices.COMException
            Return Nothing
        End Try
    End Function

    ''' <summary>Opens the cell's drop-down as Excel does: a "=" source is evaluated (a macro may run), its range gives the values
    ''' to pick; other text is the list itself. None when the cell has no list validation or the source gives no range.</summary>
    Public Shared Function DropDownValues(aCell As Excel.Range) As String()
        Dim lSource As String = ListSource(aCell)
        If lSource Is Nothing Then Return {}
        If Not lSource.StartsWith("=") Then Return lSource.Split(","c).Select(Function(v) v.Trim()).ToArray()
        Dim lList As Excel.Range = TryCast(aCell.Application.Evaluate(lSource), Excel.Range)
        If lList Is Nothing Then Return {}
        Return lList.Cells.Cast(Of Excel.Range)().Select(Function(c) Convert.ToString(c.Value)).ToArray()
    End Function

    ''' <summary>Shows the drop-down button at the active cell when it has a list validation.</summary>
    Private Sub PlaceDropDown()
        Dim lCell As Excel.Range = m_Session.Application.ActiveCell
        m_DropDown.Visible = False
        If lCell Is Nothing OrElse lCell.Worksheet IsNot m_Sheet OrElse ListSource(lCell) Is Nothing Then Return
        Dim lRect As Rectangle = m_Grid.GetCellDisplayRectangle(lCell.Column - 1, lCell.Row - 1, False)
        m_DropDown.Bounds = New Rectangle(lRect.Right, lRect.Top, lRect.Height, lRect.Height)
        m_DropDown.Visible = lRect.Width > 0
    End Sub

    ''' <summary>The drop-down button or Alt+Down: the values of the list to pick; picking one writes it into the cell.</summary>
    Private Sub ShowDropDown()
        Dim lCell As Excel.Range = m_Session.Application.ActiveCell
        If lCell Is Nothing Then Return
        Dim lValues As String() = {}
        Perform(Sub() lValues = DropDownValues(lCell))
        If lValues.Length = 0 Then Return
        Dim lMenu As New ContextMenuStrip()
        For Each lValue As String In lValues
            lMenu.Items.Add(lValue, Nothing, Sub() Perform(Sub() lCell.Value = lValue))
        Next
        Dim lRect As Rectangle = m_Grid.GetCellDisplayRectangle(lCell.Column - 1, lCell.Row - 1, False)
        lMenu.Show(m_Grid, New Point(lRect.Left, lRect.Bottom))
    End Sub

    Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
        If m_Sheet Is Nothing Then Return
        ' The raw Value is shown, not the formatted text Excel displays, so number formats and
        ' dates appear unformatted here.
        e.Value = m_Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1).Value
        If TypeOf e.Value Is Integer Then e.Value = ErrorText(CInt(e.Value))
    End Sub

    ''' <summary>The text Excel shows for an error value (Value gives it as an Int32 code).</summary>
    Private Shared Function ErrorText(aValue As Integer) As String
        Select Case aValue + 2146828288
            Case 2000 : Return "#NULL!"
            Case 2007 : Return "#DIV/0!"
            Case 2023 : Return "#REF!"
            Case 2029 : Return "#NAME?"
            Case 2036 : Return "#NUM!"
            Case 2042 : Return "#N/A"
            Case Else : Return "#VALUE!"
        End Select
    End Function

    ''' <summary>Typing into a cell writes its formula (the stand-in raises SheetChange).</summary>
    Private Sub Grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
        Perform(Sub() m_Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1).Formula = If(CStr(e.Value), ""))
        ShowFormula()
    End Sub

    Private Sub FormulaBar_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter OrElse m_Session.Application.ActiveCell Is Nothing Then Return
        e.SuppressKeyPress = True
        ' The active cell stays where it is after Enter, whereas Excel by default moves the
        ' selection down one row.
        Perform(Sub() m_Session.Application.ActiveCell.Formula = m_FormulaBar.Text)
        m_Grid.Invalidate()
    End Sub

    ''' <summary>Selecting cells in the grid selects them on the sheet (SheetSelectionChange).</summary>
    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs)
        If m_Syncing OrElse m_Sheet Is Nothing OrElse m_Grid.SelectedCells.Count = 0 Then Return
        Dim lCells As IEnumerable(Of DataGridViewCell) = m_Grid.SelectedCells.Cast(Of DataGridViewCell)()
        Dim lRange As Excel.Range = m_Sheet.Range(m_Sheet.Cells(lCells.Min(Function(c) c.RowIndex) + 1, lCells.Min(Function(c) c.ColumnIndex) + 1),
                                                  m_Sheet.Cells(lCells.Max(Function(c) c.RowIndex) + 1, lCells.Max(Function(c) c.ColumnIndex) + 1))
        m_Syncing = True
        Try
            Perform(Sub() lRange.Select())
        Finally
            m_Syncing = False
        End Try
        ShowFormula()
    End Sub

    ''' <summary>Right-click: raises SheetBeforeRightClick and, unless cancelled, shows the "Cell" command bar.</summary>
    Private Sub Grid_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If Not m_Grid(e.ColumnIndex, e.RowIndex).Selected Then m_Grid.CurrentCell = m_Grid(e.ColumnIndex, e.RowIndex)
        Dim lTarget As Excel.Range = TryCast(m_Session.Application.Selection, Excel.Range)
        Dim lCancel As Boolean = True
        Perform(Sub() lCancel = m_Session.Workbook.RaiseBeforeRightClick(lTarget))
        If Not lCancel AndAlso m_Session.Application.CommandBars("Cell").Controls.Any(Function(c) c.Visible) Then CreateCommandMenu(New ContextMenuStrip(), m_Session.Application.CommandBars("Cell").Controls).Show(Cursor.Position)
    End Sub

    Private Function CreateCommandMenu(aMenu As ToolStripDropDown, aControls As Office.CommandBarControls) As ToolStripDropDown
        For Each lControl As Office.CommandBarControl In aControls.Where(Function(c) c.Visible)
            If lControl.BeginGroup AndAlso aMenu.Items.Count > 0 Then aMenu.Items.Add(New ToolStripSeparator())
            Dim lEntry As New ToolStripMenuItem(lControl.Caption) With {.Enabled = lControl.Enabled}
            If TypeOf lControl Is Office.CommandBarPopup Then
                CreateCommandMenu(lEntry.DropDown, DirectCast(lControl, Office.CommandBarPopup).Controls)
            Else
                AddHandler lEntry.Click, Sub() Perform(AddressOf DirectCast(lControl, Office.CommandBarButton).Execute)
            End If
            aMenu.Items.Add(lEntry)
        Next
        Return aMenu
    End Function

#End Region

#Region "Keys, macros, save and close"

    ''' <summary>Alt+Down opens the cell's drop-down; Ctrl+S runs Save (BeforeSave, AfterSave); other Ctrl keys run the macro that OnKey bound to them ("^{F4}").</summary>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.Alt AndAlso e.KeyCode = Keys.Down Then
            e.Handled = True
            ShowDropDown()
        End If
        ' Only Ctrl combinations are looked up in OnKey, and Shift or Alt pressed with Ctrl build
        ' the same "^{key}" text. Bindings Excel allows for plain, Shift or Alt keys therefore
        ' never run in this stub.
        If Not e.Control Then Return
        ' Ctrl+S saves before OnKey is consulted, so no macro bound to it runs, while in Excel
        ' OnKey can take over Ctrl+S.
        If e.KeyCode = Keys.S Then
            e.Handled = True
            Perform(AddressOf m_Session.Workbook.Save)
            Return
        End If
        Dim lMacro As String = m_Session.Application.OnKeyMacro("^{" & e.KeyCode.ToString() & "}")
        If lMacro Is Nothing Then Return
        e.Handled = True
        Perform(Sub() m_Session.Application.Run(lMacro))
    End Sub

    Private Shared Function AskFileName(aName As String) As String
        Using lDialog As New SaveFileDialog With {.FileName = aName}
            Return If(lDialog.ShowDialog() = DialogResult.OK, lDialog.FileName, Nothing)
        End Using
    End Function

    Private Shared Function NothingIfEmpty(aText As String) As String
        Return If(aText = "", Nothing, aText)
    End Function

    ''' <summary>Runs the macro box: a public member of the automation object by name, then its arguments.</summary>
    Private Sub RunMacroBox()
        Dim lText As String = m_MacroBox.Text.Trim()
        If lText = "" Then Return
        Dim lNameEnd As Integer = lText.IndexOfAny(" (".ToCharArray())
        Dim lName As String = If(lNameEnd < 0, lText, lText.Substring(0, lNameEnd))
        ' Excel's macro dialog runs only macros without parameters, but this box also passes
        ' arguments, each as a string. For example, "Foo 3" calls Foo with "3", not with the
        ' number 3.
        Dim lArgs As Object() = SplitArguments(If(lNameEnd < 0, "", lText.Substring(lNameEnd).Trim().TrimStart("("c).TrimEnd(")"c)))
        Perform(Sub() m_Status.Text = lName & ": " & Convert.ToString(m_Session.RunMacro(lName, lArgs)))
    End Sub

    ''' <summary>Splits "a, ""b, c"", 3" into its arguments (quotes keep commas; "" is a quote).</summary>
    Friend Shared Function SplitArguments(aText As String) As Object()
        Dim lArgs As New List(Of Object)
        If aText.Trim() = "" Then Return lArgs.ToArray()
        Dim lPart As New System.Text.StringBuilder()
        Dim lQuoted As Boolean
        Dim i As Integer = 0
        While i <= aText.Length
            Dim ch As Char = If(i < aText.Length, aText(i), ","c)
            If ch = """"c AndAlso lQuoted AndAlso i + 1 < aText.Length AndAlso aText(i + 1) = """"c Then
                lPart.Append(ch)
                i += 1
            ElseIf ch = """"c Then
                lQuoted = Not lQuoted
            ElseIf ch = ","c AndAlso Not lQuoted Then
                lArgs.Add(lPart.ToString())
                lPart.Clear()
            ElseIf lQuoted OrElse Not Char.IsWhiteSpace(ch) Then
                lPart.Append(ch)
            End If
            i += 1
        End While
        Return lArgs.ToArray()
    End Function

    ''' <summary>Runs what the user started; an error of the workbook is shown as Excel shows it.</summary>
    Private Sub Perform(aAction As Action)
        Try
            aAction()
        Catch ex As Exception
            Dim lError As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            MessageBox.Show(Me, lError.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        m_Grid.Invalidate()
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs)
        If Not m_Syncing Then
            m_Syncing = True
            EnsureSize()
            m_Syncing = False
        End If
        ' The grid, the status text and the caption are refreshed by this 500 ms poll rather than
        ' on each change. Values changed outside a user action can therefore show up to half a
        ' second late, while Excel repaints at once.
        m_Grid.Invalidate()
        Dim lStatus As Object = m_Session.Application.StatusBar
        If TypeOf lStatus Is String Then m_Status.Text = CStr(lStatus)
        If m_Session.Workbook IsNot Nothing Then Text = m_Session.Application.Caption & " - " & m_Session.Workbook.Name
    End Sub

    ''' <summary>Closing the window closes the workbook (BeforeClose, may cancel) and shuts the customization down.</summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        Dim lClosed As Boolean = False
        Perform(Sub() lClosed = m_Session.Close())
        e.Cancel = Not lClosed
        If lClosed Then m_Timer.Stop()
    End Sub

#End Region

End Class
