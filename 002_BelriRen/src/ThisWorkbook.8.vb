Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports SAPConsBase
Imports BelriRen.WorksheetExtensions
Imports System.Linq


''' <summary>
''' Class which represents the workbook
''' </summary>
''' <remarks>
''' Adding project specific attributes to the workbook
''' </remarks>
Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

#Region "Public Methods"

#Region "Menu"

    ''' <summary>
    ''' Sets values for values in clicked column
    ''' </summary>
    ''' <param name="sender">clicked button</param>
    ''' <param name="e">event arguments</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RibbonButtonSet_Clicked(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        ProcessValues(sender, UsageType.SET_values)
    End Sub

    ''' <summary>
    ''' Sets values for displayattribute in clicked column
    ''' </summary>
    ''' <param name="sender">clicked button</param>
    ''' <param name="e">event arguments</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RibbonButtonHier_Clicked(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        ProcessValues(sender, UsageType.Hierarchy)
    End Sub

    ''' <summary>
    ''' Sets values for attribute in clicked column
    ''' </summary>
    ''' <param name="sender">clicked button</param>
    ''' <param name="e">event arguments</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RibbonButtonAttr_Clicked(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        ProcessValues(sender, UsageType.ATTRIBUTE)
    End Sub

    ''' <summary>
    ''' Common function to fill the listbox values to the selection in the worksheet ()
    ''' </summary>
    ''' <param name="sender">calling button</param>
    ''' <remarks></remarks>
    Private Sub ProcessValues(ByVal sender As Object, ByVal aUsage As UsageType)
        'if no SAP connection exists exit here
        If Not IsConnected Then
            ' Without a connection nothing is filled and the user only gets a warning.
            MessageBox.Show(R3Text("ZCL", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A sender that is not a ribbon button is ignored silently.
        Dim lButton As Microsoft.Office.Tools.Ribbon.RibbonButton = TryCast(sender, Microsoft.Office.Tools.Ribbon.RibbonButton)
        If lButton IsNot Nothing Then
            Try
                ' The button's Tag supplies the name passed on together with the usage type.
                m_SapHelper.Values(aUsage, lButton.Tag.ToString)

            Catch lExc As CSapWorkbookException
                'when exception occured, message is showed
                If lExc.MessageIcon <> 0 Then
                    MessageBox.Show(lExc.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, lExc.MessageIcon)
                End If
            Catch lException As Exception
                m_Log.Error(NameOf(ProcessValues), lException)
                MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

#End Region

#Region "Context menu"

    Private m_ContextMenuAspect As String
    Private m_ContextMenuLogonState As Boolean

    ''' <summary>
    ''' Creates the context menu
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateContextMenu(ByVal aRange As Excel.Range)
        'Gets active worksheet
        Dim lWorksheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
        Dim lHeader As CMatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(lWorksheet.GetCodeName)

        If lHeader IsNot Nothing Then
            'rebuild the context menu check the matrix id 
            'if matrix id or lock setting or logon state has changed 
            If String.Compare(lHeader.AspectId, m_ContextMenuAspect, StringComparison.InvariantCulture) <> 0 OrElse m_ContextMenuLogonState <> Globals.ThisWorkbook.IsConnected Then
                m_ContextMenuAspect = lHeader.AspectId
                m_ContextMenuLogonState = Globals.ThisWorkbook.IsConnected
                BuildContextMenu(aRange, lHeader)
            End If

            'gets the context for the active cell
            Dim lContext As ContextOptions = GetContext(aRange)

            'set the context menu enable and icon state
            Dim lInfoArray() As String

            Dim lContextOption As ContextOptions
            For Each lCommandBarPopup As Office.CommandBarPopup In m_ContextMenuBars
                ' The tag's text before the first "@" must be a ContextOptions member name,
                ' possibly a comma-separated flag list. Enum.Parse throws on anything else,
                ' and nothing here catches it.
                lInfoArray = lCommandBarPopup.Tag.Split("@"c)
                lContextOption = CType([Enum].Parse(GetType(ContextOptions), lInfoArray(0)), ContextOptions)

                ' The popup is shown when its flags and the current context share at least one
                ' bit, not when all of its flags match.
                lCommandBarPopup.Visible = (lContextOption And lContext) <> 0

                ' A popup is disabled only when its tag carries the Locked flag and the
                ' workbook structure is protected. Any other combination leaves it enabled.
                ' For example, a popup tagged NormalCell alone stays enabled even when the
                ' context holds Locked.
                lCommandBarPopup.Enabled = (lContextOption And ContextOptions.Locked) <> ContextOptions.Locked OrElse (lContext And ContextOptions.Locked) <> ContextOptions.Locked
            Next

            ' Buttons get only their visibility from the context. Their enabled state is left
            ' untouched here.
            For Each lClass As ContextMenuButtons In m_ContextMenuButtons
                lInfoArray = lClass.MenuButton.Tag.Split("@"c)
                lContextOption = CType([Enum].Parse(GetType(ContextOptions), lInfoArray(0)), ContextOptions)

                lClass.MenuButton.Visible = (lContextOption And lContext) <> 0
            Next
        End If
    End Sub

    ''' <summary>
    ''' Disables the context menu
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HideContextMenu()
        ' Only the popups are hidden and disabled. The buttons keep whatever visibility they
        ' last had.
        For Each lCommandBarPopup As Office.CommandBarPopup In m_ContextMenuBars
            lCommandBarPopup.Visible = False
            lCommandBarPopup.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Gets the context menu options for the selected range
    ''' </summary>
    ''' <param name="aRange">selected range</param>
    ''' <returns>context options</returns>
    ''' <remarks></remarks>
    Private Function GetContext(ByVal aRange As Excel.Range) As ContextOptions
        Dim lIsStructure As Boolean = False
        Dim lIsCompound As Boolean = False
        Dim lIsHierarchy As Boolean = False
        Dim lContext As ContextOptions = ContextOptions.Nothing

        'check for isconnected, set NotLogged flag, if false, show only a limited menu
        If Globals.ThisWorkbook.IsConnected = False Then
            lContext = lContext Or ContextOptions.NotLogged
            Return lContext
        End If

        ' The counts are taken from the full selection before it is clipped to the used range.
        ' The lCells = 1 and row/column tests further down therefore describe what the user
        ' selected, not the clipped range.
        Dim lCells As Long = CLng(aRange.Cells.CountLarge)
        Dim lRows As Integer = aRange.Rows.Count
        Dim lColumns As Integer = aRange.Columns.Count

        ' check for more than one row, more than one column
        ' if so, show only a limited menu
        If lRows > 1 AndAlso lColumns > 1 Then
            'set flag for a multi row multi col selection
            lContext = lContext Or ContextOptions.MultiRowMultiCol
            Return lContext
        End If

        'clip range to sheet
        aRange = Globals.ThisWorkbook.RangeIntersect(aRange, aRange.Worksheet.UsedRange)

        ' check for cleared range
        If aRange Is Nothing Then
            'set the flag for a normal cell 
            lContext = lContext Or ContextOptions.NormalCell

            Return lContext
        End If

        Dim lFormulas As Object = Nothing

        ' check for one cell or range
        If aRange.Cells.Count = 1 Then

            ' For a single cell, Formula is a String. It holds the formula, or the constant as
            ' text when the cell has no formula.
            lFormulas = aRange.Formula
        Else
            'get all cells which have formulas for multi-select,
            'multi-select may have some cells without reference and therefore no formula 
            'throw an error on none existing special cells, just ignore the expection
            'only formulas may contain Estruct/Ematch etc.
            Try
                ' SpecialCells throws when the range holds no formula cells. That case is
                ' treated as "no formulas" and the formula checks are skipped.
                lFormulas = aRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas).Formula
            Catch ex As Exception
                'if no cell found, share formula reference cell is not included
                'don't check further
                lFormulas = Nothing
            End Try
        End If

        'check for hierarchy, Estruct, Ematch formulas
        If lFormulas IsNot Nothing Then
            Dim lCellFormula As CSapCellFormula
            ' SpecialCells can return a single cell even for a multi-cell selection. Formula
            ' is then a String rather than an array, so both shapes are handled.
            If TypeOf lFormulas Is String Then
                If CSapCellFormula.IsValidFormula(CStr(lFormulas)) Then
                    lCellFormula = CSapCellFormula.ParseFormula(CStr(lFormulas))
                    lIsStructure = lCellFormula.ObjectId <> 0
                    lIsCompound = String.IsNullOrEmpty(lCellFormula.CompoundChar) = False
                    lIsHierarchy = String.IsNullOrEmpty(lCellFormula.HierId) = False
                End If
            Else
                Dim lSharedFormulas(,) As Object = CType(lFormulas, Object(,))
                ' Excel returns the Formula array with 1-based bounds, so the loops run from 1
                ' to GetLength inclusive.
                For lFormulaRow As Integer = 1 To lSharedFormulas.GetLength(0)
                    For lFormulaColumn As Integer = 1 To lSharedFormulas.GetLength(1)
                        If CSapCellFormula.IsValidFormula(CStr(lSharedFormulas(lFormulaRow, lFormulaColumn))) Then
                            lCellFormula = CSapCellFormula.ParseFormula(CStr(lSharedFormulas(lFormulaRow, lFormulaColumn)))
                            ' Each flag, once found, is kept. A later formula without that
                            ' part cannot reset it.
                            If lIsStructure = False Then lIsStructure = lCellFormula.ObjectId <> 0
                            If lIsCompound = False Then lIsCompound = String.IsNullOrEmpty(lCellFormula.CompoundChar) = False
                            If lIsHierarchy = False Then lIsHierarchy = String.IsNullOrEmpty(lCellFormula.HierId) = False
                            ' This Exit For leaves only the column loop, so the same test is
                            ' repeated after it to leave the row loop as well.
                            If lIsStructure AndAlso lIsCompound AndAlso lIsHierarchy Then Exit For
                        End If
                    Next
                    If lIsStructure AndAlso lIsCompound AndAlso lIsHierarchy Then Exit For
                Next
            End If
        End If

        Dim lInputUsage As String = String.Empty
        Dim lOutputUsage As String = String.Empty
        Dim lEmatchUsage As String = String.Empty
        Dim lHierUsage As String = String.Empty

        ' FindUsage fills all four usages by reference, but only the input usage is read here.
        ' An empty input usage means the range is not part of any matrix input area.
        CSapRange.FindUsage(aRange, lInputUsage, lOutputUsage, lEmatchUsage, lHierUsage)

        If String.IsNullOrEmpty(lInputUsage) Then
            If lCells = 1 Then
                lContext = lContext Or ContextOptions.NormalCell
                lContext = lContext Or ContextOptions.NormalRange
                lContext = lContext Or ContextOptions.OneDimRange
            Else
                lContext = lContext Or ContextOptions.NormalRange
                If lRows = 1 OrElse lColumns = 1 Then
                    lContext = lContext Or ContextOptions.OneDimRange
                End If
            End If
        Else
            ' A single matrix cell carries every cell and range flag, so menus meant for
            ' ranges still appear on it.
            If lCells = 1 Then
                lContext = lContext Or ContextOptions.NormalCell
                lContext = lContext Or ContextOptions.MatrixCell
                lContext = lContext Or ContextOptions.NormalRange
                lContext = lContext Or ContextOptions.OneDimRange
                lContext = lContext Or ContextOptions.RangeIntersectingMatrix
            Else
                lContext = lContext Or ContextOptions.NormalRange
                lContext = lContext Or ContextOptions.RangeIntersectingMatrix
                If lRows = 1 OrElse lColumns = 1 Then
                    lContext = lContext Or ContextOptions.OneDimRange
                End If
            End If
        End If

        If lIsCompound Then
            lContext = lContext Or ContextOptions.Compound
        End If

        If lIsStructure Then
            lContext = lContext Or ContextOptions.Structure
        End If

        If lIsHierarchy Then
            ' The Hierarchy flag is set only for a single row or column, even when a hierarchy
            ' formula was found.
            If lRows = 1 OrElse lColumns = 1 Then
                lContext = lContext Or ContextOptions.Hierarchy
            End If
        End If

        ' Locked comes from the workbook's ProtectStructure. It is what makes the enable test
        ' in CreateContextMenu disable popups tagged Locked.
        If ProtectStructure Then
            lContext = lContext Or ContextOptions.Locked
        End If

        GetContext = lContext
    End Function

#Region "Commands"

    ''' <summary>
    ''' Occurs when the command bar button sap_text context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonFormatCell_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            ' The command name is the text after the last "@" of the tag. A name that is not a
            ' ContextMenuCommand member makes Enum.Parse throw, which is logged together with
            ' the full tag.
            Dim lCommand As String = GetPartAfterLastAt(aCtrl.Tag)
            Dim lFormatCellOption As ContextMenuCommand = CType([Enum].Parse(GetType(ContextMenuCommand), lCommand), ContextMenuCommand)
            m_SapHelper.FormatCell(Application.Selection, lFormatCellOption)
        Catch lException As Exception
            m_Log.Error("Method CommandButtonFormatCell_Click, lTextType=" & aCtrl.Tag, lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button sap_hierarchygroup context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonHierarchyGroup_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            ' The tag's last part must read True or False, case-insensitively. Anything else
            ' raises a FormatException, which is logged and shown.
            Dim lCanGroup As Boolean = Boolean.Parse(GetPartAfterLastAt(aCtrl.Tag))
            m_SapHelper.GroupHierarchy(Application.Selection, lCanGroup)
        Catch lException As Exception
            m_Log.Error("Method CommandButtonHierarchyGroup_Click, lCanGroup=" & aCtrl.Tag, lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar Hierarchy fucntion context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonHierarchyFormula_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
            m_SapHelper.InsertFormula(lSheet)

        Catch lException As Exception
            m_Log.Error("Method CommandButtonHierarchyFormula_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button Call F4 help context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonF4Help_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lParamName As String = GetPartAfterLastAt(aCtrl.Tag)
            ' F4 help works on the active cell only, even when several cells are selected.
            m_SapHelper.CallSapF4Help(Application.ActiveCell, lParamName)
        Catch lException As Exception
            m_Log.Error("Method CommandButtonF4Help_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button trace source object context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonTraceSource_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            m_SapHelper.TraceSource()
        Catch lExc As CSapWorkbookException
            'when exception occured, message is showed
            If lExc.MessageIcon <> 0 Then
                MessageBox.Show(lExc.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, lExc.MessageIcon)
            End If
        Catch lException As Exception
            m_Log.Error("Method CommandButtonTraceSource_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button sap_assign, for defining a variable
    ''' in the selection is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonAssign_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lWorksheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet

            ' These CSapWorkbookExceptions are not filtered by icon. The general handler below
            ' catches them, so they are logged and shown with the Error icon.
            If lWorksheet Is Nothing Then Throw New CSapWorkbookException("No active worksheet found.", MessageBoxIcon.Error)

            Dim lMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(lWorksheet.GetCodeName)
            If lMatrixHeader Is Nothing Then Throw New CSapWorkbookException("No active matrix found.", MessageBoxIcon.Error)

            Dim lRange As Excel.Range = TryCast(Application.Selection, Excel.Range)
            If lRange Is Nothing Then Throw New CSapWorkbookException("No range selected.", MessageBoxIcon.Error)
            Dim lActionString As String = GetPartAfterLastAt(aCtrl.Tag)

            ' The range is assigned only when CheckNewRange accepts it for input direction on
            ' the active matrix.
            If CSapRange.CheckNewRange(lActionString, lMatrixHeader, lRange, DirectionType.DIR_INPUT) Then
                m_SapHelper.AssignRange(lRange, lActionString, lMatrixHeader)
            End If
        Catch lException As Exception
            m_Log.Error("Method CommandButtonAssign_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button sap_assign_globally is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonAssignGlobally_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            Dim lRange As Excel.Range = TryCast(Application.Selection, Excel.Range)
            If lRange Is Nothing Then Throw New CSapWorkbookException("No range selected.", MessageBoxIcon.Error)
            ' The query is deferred and runs when the loop starts. It keeps matrices that are
            ' placed on a sheet and belong to the workbook's current aspect.
            Dim lMatrices As IEnumerable(Of CMatrixHeader) = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False).Where(Function(p) String.IsNullOrEmpty(p.SheetCodeName) = False AndAlso String.Compare(p.AspectId, Globals.ThisWorkbook.AspectId, StringComparison.InvariantCulture) = 0)
            Dim lActionCommand As String = GetPartAfterLastAt(aCtrl.Tag)

            For Each lHeader As CMatrixHeader In lMatrices
                ' Each matrix is checked and assigned on its own. An exception from one of
                ' them ends the loop, and matrices already assigned stay assigned.
                If CSapRange.CheckNewRange(lActionCommand, lHeader, lRange, DirectionType.DIR_INPUT) Then
                    m_SapHelper.AssignRange(lRange, lActionCommand, lHeader)
                End If
            Next

        Catch lException As Exception
            m_Log.Error("Method CommandButtonAssignGlobally_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when the command bar button sap_refresh_object context menu is clicked
    ''' </summary>
    ''' <param name="aCtrl">The command bar button that fired the event</param>
    ''' <param name="CancelDefault">Sets whether or not the control has a default action associated with it.</param>
    ''' <remarks></remarks>
    Private Sub CommandButtonRefreshObject_Click(ByVal aCtrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            ' The selection is passed as is and may be something other than a Range.
            m_SapHelper.RefreshThisObject(Application.Selection)
        Catch lException As Exception
            m_Log.Error("Method CommandButtonRefreshObject_Click", lException)
            MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#End Region

#Region "Workbook"

    ''' <summary>
    ''' Cleanup before unload of the application
    ''' </summary>
    ''' <param name="sender">calling object</param>
    ''' <param name="e">system arguments</param>
    ''' <remarks></remarks>
    Private Sub ThisWorkbook_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        ' Both caches are emptied on dispose, so nothing from them survives into a later load.
        m_Log.Info("Clearing cache")
        LocalCache.Clear()
        MatrixHeaders.Clear()

    End Sub

#End Region

#Region "Properties"

    Private _SAPConnection As SAPConsBase.ISAPConsConnector

    ''' <summary>
    ''' Gets connection object to the R3 system
    ''' </summary>
    Friend Property SAPConnection As SAPConsBase.ISAPConsConnector
        Get
            Return _SAPConnection
        End Get
        Set(ByVal value As SAPConsBase.ISAPConsConnector)
            _SAPConnection = value
        End Set
    End Property

    ''' <summary>
    ''' Gets local cache for TEXT entries 
    ''' </summary>
    ''' <value>Hashtab of text table name, set of key/value pairs</value>
    ''' <returns>HashTable</returns>
    Friend ReadOnly Property LocalCache As CCacheValues
        Get
            Return m_LocalCache
        End Get
    End Property

    ''' <summary>
    ''' Get matrix header from embedded table MATRIX_HEADER
    ''' </summary>
    ''' <value>List of Matrix header objects</value>
    ''' <returns>List of Matrix header objects</returns>
    Friend ReadOnly Property MatrixHeaders As CMatrixHeaderCollection
        Get
            Return m_MatrixHeaderCollection
        End Get
    End Property

    ''' <summary>
    ''' Get matrix header from embedded table STRUCTURE
    ''' </summary>
    ''' <value>List of Matrix STRUCTURE objects</value>
    ''' <returns>List of Matrix STRUCTURE objects</returns>
    Friend ReadOnly Property Structures As CStructureCollection
        Get
            Return m_StructureCollection
        End Get
    End Property

    ''' <summary>
    ''' Get active matrix names from embedded table ACTIVE_MATRICES
    ''' </summary>
    ''' <value>List of active matrix names</value>
    ''' <returns>List of active matrix names</returns>
    Friend ReadOnly Property ActiveMatrixes As CActiveMatrixCollection
        Get
            Return m_ActiveMatrixCollection
        End Get
    End Property

    ''' <summary>
    ''' Get password information from workbook
    ''' </summary>
    ''' <value>LockInfo object</value>
    ''' <returns>LockInfo object</returns>
    Friend ReadOnly Property LockInfo As CLockInfo
        Get
            Return m_LockInfo
        End Get
    End Property

    ''' <summary>
    ''' Gets line layouts from workbook @see LINES_TEXT in workbook
    ''' </summary>
    ''' <value>List of line layout objects</value>
    ''' <returns>List of line layout objects</returns>
    Friend ReadOnly Property LineLayouts As CLineLayoutCollection
        Get
            Return m_LineLayoutCollection
        End Get
    End Property

    ''' <summary>
    ''' Get job collection for ABAP Job management
    ''' </summary>
    ''' <value>Object containing list of defined jobs</value>
    ''' <returns>Collection of defined jobs</returns>
    Friend ReadOnly Property JobCollection As CJobCollection
        Get
            Return m_JobCollection
        End Get
    End Property

    ''' <summary>
    ''' Gets application status bar text
    ''' </summary>
    ''' <value></value>
    ''' <returns>String with status bar text</returns>
    Friend Property StatusBarText As String
        Get
            Return CStr(Application.StatusBar)
        End Get
        Set(ByVal value As String)
            Application.StatusBar = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the connection state
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>True if active</returns>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Connected means only that a connector object is set. The connection itself is
            ' not probed.
            Return (SAPConnection IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets application caption from outside the workbook
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>Application caption as String</returns>
    Friend Property Caption As String
        Get
            Return Application.Caption
        End Get
        Set(ByVal value As String)
            Application.Caption = value
        End Set
    End Property

    Friend ReadOnly Property HasMyPassword As Boolean
        Get
            ' False when there is no lock info or its password is empty or Nothing.
            Return LockInfo IsNot Nothing AndAlso String.IsNullOrEmpty(LockInfo.Password) = False
        End Get
    End Property

    Friend Property MyPassword As String
        Get
            Return If(HasMyPassword, LockInfo.Password, String.Empty)
        End Get
        Set(ByVal value As String)
            ' Nothing and an empty string both store an empty password. When there is no lock
            ' info, there is nothing to clear.
            If String.IsNullOrEmpty(value) Then
                If LockInfo IsNot Nothing Then LockInfo.Password = String.Empty
            Else
                LockInfo.Password = value
            End If
        End Set
    End Property

#End Region

#Region "Worksheet"

    ''' <summary>
    ''' Code names are matched case-sensitively. An empty or Nothing code name, or no match,
    ''' returns an empty string.
    ''' </summary>
    Friend Function GetSheetNameForCodeName(ByVal aCodeName As String) As String

        If String.IsNullOrEmpty(aCodeName) Then Return String.Empty

        For Each lSheet As Excel.Worksheet In Me.Worksheets
            If String.Compare(lSheet.GetCodeName, aCodeName, StringComparison.InvariantCulture) = 0 Then Return lSheet.Name
        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' Asks the worksheet for a certain sheetname for a given sheet codename
    ''' </summary>
    ''' <param name="aCodename">Codename</param>
    ''' <returns>Worksheet object</returns>
    Friend Function GetSheetForCodeName(ByVal aCodename As String) As Excel.Worksheet
        ' Same matching as GetSheetNameForCodeName, but it returns Nothing instead of an empty
        ' string.
        If String.IsNullOrEmpty(aCodename) Then Return Nothing

        For Each lSheet As Excel.Worksheet In Me.Worksheets
            If String.Compare(lSheet.GetCodeName, aCodename, StringComparison.InvariantCulture) = 0 Then Return lSheet
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Determines if this is a valid MatrixHeader for a given sheets codename
    ''' </summary>
    ''' <param name="aSheetName">Sheet codename</param>
    ''' <returns>Matrix header or Nothing, none found or not active</returns>
    Friend Function GetActiveMatrixHeader(ByVal aSheetName As String) As CMatrixHeader
        Dim lHeader As CMatrixHeader = Nothing
        ' An empty active name means the sheet has no active matrix, and Nothing is returned.
        Dim lActiveMatrix As String = ActiveMatrixes.GetActiveMatrixName(aSheetName)

        If String.IsNullOrEmpty(lActiveMatrix) = False Then
            Try
                ' A CSapWorkbookException here means the active name points to a matrix that
                ' is not on the sheet. The stale name is cleared so later calls return Nothing
                ' without logging again. Other exception types propagate to the caller.
                lHeader = MatrixHeaders.GetMatrixHeader(aSheetName, lActiveMatrix, False)
            Catch ex As CSapWorkbookException
                'remove not available matrix-name from active matrices
                ActiveMatrixes.SetActiveMatrixName(aSheetName, String.Empty)

                'write a log warning
                m_Log.Warn("Matrix name """ & lActiveMatrix & """ does not exist on sheet """ & aSheetName & """. This matrix name was removed from the list of active matrix names.")
            End Try
        End If

        Return lHeader
    End Function

#End Region

#End Region

End Class
