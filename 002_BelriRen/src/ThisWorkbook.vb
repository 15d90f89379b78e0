' Customizes an Excel workbook. The host constructs it and calls Initialize, which connects the
' Excel application, creates the actions pane and restores the document's cached data, and later
' calls FinishInitialization, which runs OnStartup. Public Formula functions are reached through
' the automation object. FormulaSapEcho returns its argument directly; the others either read a
' matrix header or forward to the helper in m_SapHelper. Every one of those others catches
' exceptions, logs them, shows a message box and returns a default value instead of rethrowing.
Imports BelriRen.[Declaration]
Imports SAPConsBase.Runtime
Imports BelriRen.CExcelHelper
Imports SAPConsBase.Configuration
Imports SAPConsBase.Enums
Imports BelriRen.CApplicationState
Imports BelriRen.CApplication
Imports System.Runtime.InteropServices
Imports SAPConsBase.CConnection
Imports SAPConsBase.Functions
Imports BelriRen.CMatrix
Imports SAPConsBase.Authorization
Imports Microsoft.Office.Tools.Ribbon
Imports SAPConsAccess
Imports System.Security.Permissions
Imports BelriRen.CRequestDetails
Imports BelriRen.CCustomXmlPart
Imports SAPConsBase
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObject(0)>
<ComClass()>
<ComVisible(True)>
<PermissionSet(SecurityAction.Demand, Name:="FullTrust")>
Partial Public NotInheritable Class ThisWorkbook
    Inherits Global.Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' One logger shared by all instances and named after this type; every catch block below writes
    ''' to it before showing its dialog.
    ''' </summary>
    Private Shared m_Log As ILog = CLogManager.GetLogger(GetType(ThisWorkbook))

    ''' <summary>
    ''' Created in InitializeControls; Begin/EndInitialization and OnShutdown all dereference it, so
    ''' they depend on that creation having run first.
    ''' </summary>
    Friend WithEvents ActionsPane As Global.Microsoft.Office.Tools.ActionsPane

    ''' <summary>
    ''' Resolved from the host in Initialize before any other startup step, so handlers declared
    ''' through WithEvents can only fire after that point.
    ''' </summary>
    Friend WithEvents ThisApplication As Excel.Application

    ''' <summary>
    ''' Target of nearly every public Formula function and of IsF4Disabled; those members
    ''' dereference it directly, with no null check.
    ''' </summary>
    Private m_SapHelper As Main
    ''' <summary>
    ''' Toggled only by EnableExcelEvents and DisableExcelEvents in this file.
    ''' </summary>
    Private m_EventsDisabled As Boolean

#Region "Designer"

    ''' <summary>
    ''' Stores the factory in Globals.Factory before anything else runs, because InitializeControls
    ''' later creates the actions pane through Globals.Factory rather than through this parameter.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub New(factory As Global.Microsoft.Office.Tools.Excel.Factory, serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "ThisWorkbook", "ThisWorkbook")
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        ' The order matters: the application object and Globals.ThisWorkbook must be set before
        ' the cached data is filled, and the actions pane must exist (InitializeControls) before
        ' InitializeComponents sets its properties.
        MyBase.Initialize()
        Me.ThisApplication = Me.GetHostItem(Of Excel.Application)(GetType(Excel.Application), "Application")
        ' Publishes this instance globally so that code such as the FormulaSap* functions can
        ' reach it through Globals.ThisWorkbook.
        Globals.ThisWorkbook = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        ' Restores the Cached-attributed properties before controls are built, so that later
        ' startup code sees the persisted values.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        ' OnStartup runs only here, after the host has finished Initialize and the data-binding
        ' phase.
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        ' The initialization brackets nest: the workbook is opened first and closed last, and the
        ' actions pane is opened and closed inside that pair.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        ' The cached properties are filled only when a data host exists and its cache is
        ' initialized; otherwise they stay Nothing, and code reading them must handle that.
        If Me.DataHost IsNot Nothing AndAlso Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' StartCaching, StopCaching, IsCached and NeedsFill all delegate to DataHost with this
    ''' instance as the owner, keyed by a member name such as "LockInfoStorage".
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StartCaching(MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StopCaching(MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function IsCached(MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        ' Closes in the reverse order of BeginInitialization, so the pane finishes before the
        ' workbook it belongs to.
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        ' The last argument makes this workbook the pane's host. InitializeComponents then turns
        ' off AutoSize and sets validation to EnablePreventFocusChange, so invalid input keeps
        ' focus in the pane.
        Me.ActionsPane = Globals.Factory.CreateActionsPane(Nothing, Nothing, "ActionsPane", "ActionsPane", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
        Me.ActionsPane.AutoSize = False
        Me.ActionsPane.AutoValidate = Global.System.Windows.Forms.AutoValidate.EnablePreventFocusChange
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function NeedsFill(MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        ' The pane is disposed before the base shutdown runs, while the workbook that hosts it
        ' still exists.
        Me.ActionsPane.Dispose()
        MyBase.OnShutdown()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode(),
     Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0"),
     Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Function GetAutomationObject() As Object
        ' Returning this instance makes the ComVisible public members, including the Formula
        ' functions, reachable through the workbook's automation interface.
        Return Me
    End Function

#End Region

    ''' <summary>
    ''' Holds no state of its own; both read and write go straight to m_SapHelper.
    ''' </summary>
    Friend Property IsF4Disabled As Boolean
        Get
            Return m_SapHelper.IsF4Disabled
        End Get
        Set(Value As Boolean)
            m_SapHelper.IsF4Disabled = Value
        End Set
    End Property

#Region "Member declarations"

    ''' <summary>
    ''' Starts empty; ribbon buttons are collected here at run time.
    ''' </summary>
    Private m_MenuCollection As New List(Of RibbonButton)

    ''' <summary>
    ''' Forty text keys, in a fixed order; any code that pairs them with buttons by index depends on
    ''' this order.
    ''' </summary>
    Private m_ButtonTextIDs() As String = {
        "SAX", "CON", "LON", "LOF", "QAC", "DEA", "DLT", "UDO", "DOB", "SST",
        "WKS", "WKB", "STN", "TDC", "ATM", "CEL", "SEC", "SIG", "ULK", "LOK",
        "RLW", "JOB", "NEW", "EDT", "REF", "PVT", "AXL", "AST", "NDM", "PRF",
        "BLD", "SNL", "SET", "HIE", "ATT", "JOI", "SEP", "OBJ", "DEL", "M23"
    }

    ''' <summary>
    ''' Declared without a value, so it is Nothing until some code assigns the text dictionary.
    ''' </summary>
    Private m_ButtonTexts As IDictionary(Of String, String)

    ''' <summary>
    ''' Holds the 26 uppercase letters A to Z as a read-only list, so callers can read the set of
    ''' letters but cannot add to or remove from it.
    ''' </summary>
    Private m_AllAvailableShortcuts As System.Collections.ObjectModel.ReadOnlyCollection(Of Char) = Array.AsReadOnly("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray())

    ''' <summary>
    ''' Together with m_ContextMenuBars, this holds the buttons and popups added to the cell context
    ''' menu.
    ''' </summary>
    Private m_ContextMenuButtons As List(Of ContextMenuButtons) = New List(Of ContextMenuButtons)

    ' Object containing all controls associated with the right click context menu on spreadsheet cells
    Private m_ContextMenuBars As List(Of Office.CommandBarPopup) = New List(Of Office.CommandBarPopup)

    ''' <summary>
    ''' Object containing all remembered cell values and formats
    ''' </summary>
    Private m_LocalCache As CCacheValues = New CCacheValues()

    ''' <summary>
    ''' Object containing backup values of matrix headers
    ''' </summary>
    Private m_MatrixHeaderCollection As New CMatrixHeaderCollection(Me)

    ''' <summary>
    ''' Like the other collection fields, this is created when the field initializers run, before
    ''' Initialize, so it is never Nothing.
    ''' </summary>
    Private m_Scheduler As CJobScheduler = New CJobScheduler

    ''' <summary>
    ''' The in-memory counterparts of the Cached storage properties below; each of these has a
    ''' matching Xml-typed property that carries its state in the document.
    ''' </summary>
    Private m_StructureCollection As New CStructureCollection
    Private m_ActiveMatrixCollection As New CActiveMatrixCollection
    Private m_LockInfo As New CLockInfo
    Private m_LineLayoutCollection As New CLineLayoutCollection

    ''' <summary>
    ''' Kept in memory only; no Cached storage property in this class matches it.
    ''' </summary>
    Private m_JobCollection As New CJobCollection

    ' Collection containing a reference to all non-modal forms
    Private m_NonmodalForms As New Dictionary(Of Type, Form)

    ''' <summary>
    ''' Starts as an empty list of matrix structure items.
    ''' </summary>
    Private m_MatrixStructure As New List(Of CMatrixStructureItem)

    ''' <summary>
    ''' Starts at zero.
    ''' </summary>
    Private m_freezesCount As Integer = 0

#End Region

#Region "Functions - Public"

    ''' <summary>
    '''    Show Debug Option dialog. It is only visible if debugversion is active.
    ''' </summary>
    Public Sub ShowDebugOption()
        Try
            ' Any exception from the helper is logged and shown using the caption text R3Text
            ' gives for "SAX".
            m_SapHelper.ShowDebugOptions()
        Catch ex As Exception
            m_Log.Error("ShowDebugOption", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' function to echo a value between the open quote and the close quote which is being tied that string 
    ''' </summary>
    ''' <remarks>The return value is necessary, but is in the case of the VSTO application not needed.</remarks>
    Public Function FormulaSapEcho(aMessage As String) As String
        ' Returns the argument unchanged, so a formula such as =FormulaSapEcho("abc") evaluates to
        ' "abc".
        Return aMessage
    End Function

    ''' <summary>
    '''     Wrapper method for retrieving the SAP user of the matrix' last editor
    ''' </summary>
    ''' <param name="aSheetCodeName">the matrix sheet's code name</param>
    ''' <param name="aMatrixName">the matrix' name</param>
    ''' <returns>String or the empty string in case of failure</returns>
    Public Function FormulaSapUser(aSheetCodeName As String, aMatrixName As String) As String

        ' Default result: if any exception is thrown, the function returns this empty string.
        Dim CachedUserName As String = String.Empty

        Try

            ' The False argument is passed unchanged to GetMatrixHeader; the header's UserName
            ' becomes the result.
            CachedUserName = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(aSheetCodeName, aMatrixName, False).UserName

        Catch ex As CSapWorkbookException

            ' A CSapWorkbookException is expected, so it is logged as a warning. The dialog names
            ' the active sheet and cell so the user can find the failing formula.
            m_Log.Warn("FormulaSapUser: " & ex.Message, ex)

            MessageBox.Show("Unable to execute formula SAPUser due to following exception:" & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & "Active Sheet: '" & Globals.ThisWorkbook.ActiveWorksheet.Name & "', " & Environment.NewLine & "Active Cell: '" & Globals.ThisWorkbook.ActiveCell.AddressLocal & "'", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch ex As Exception

            ' Any other exception is logged as an error and shown in an error dialog. The function
            ' still returns the empty default.
            m_Log.Error("FormulaSapUser ", ex)

            MessageBox.Show("Unexpected exception in formula SAPUser:: " & ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return CachedUserName

    End Function

    ''' <summary>
    '''     Wrapper method for retrieving the matrix' scaling factor setting
    ''' </summary>
    ''' <param name="aSheetCodeName">the matrix sheet's code name</param>
    ''' <param name="aMatrixName">the matrix' name</param>
    ''' <returns>Integer or 0 in case of error</returns>
    Public Function FormulaSapScale(aSheetCodeName As String, aMatrixName As String) As Integer


        ' Zero is both the failure result and a value a header could hold, so callers cannot tell
        ' the two apart.
        Dim CachedScalingFactor As Integer = 0

        Try

            ' Same lookup as FormulaSapUser, but reads the header's ScalingFactor.
            CachedScalingFactor = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(aSheetCodeName, aMatrixName, False).ScalingFactor

        Catch ex As CSapWorkbookException

            m_Log.Warn("FormulaSapScale: " & ex.Message, ex)

            MessageBox.Show("Unable to execute formula SAPScale due to following exception:" & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & "Active Sheet: '" & Globals.ThisWorkbook.ActiveWorksheet.Name & "', " & Environment.NewLine & "Active Cell: '" & Globals.ThisWorkbook.ActiveCell.AddressLocal & "'", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch ex As Exception

            m_Log.Error("FormulaSapScale ", ex)

            MessageBox.Show("Unexpected exception in formula SAPScale: " & ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return CachedScalingFactor

    End Function

    ''' <summary>
    '''     Wrapper method for retrieving the matrix' last update date
    ''' </summary>
    ''' <param name="aSheetCodeName">the matrix sheet's code name</param>
    ''' <param name="aMatrixName">the matrix' name</param>
    ''' <returns>String. In case of error, an emtpy string</returns>
    Public Function FormulaSapDate(aSheetCodeName As String, aMatrixName As String) As String

        ' Date.MinValue marks that no date was read; it stays in place if the lookup throws.
        Dim TimeLastUpdate As Date = Date.MinValue

        Try

            TimeLastUpdate = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(aSheetCodeName, aMatrixName, False).TimeLastUpdate

        Catch ex As CSapWorkbookException

            m_Log.Warn("FormulaSapDate: " & ex.Message, ex)

            MessageBox.Show("Unable to execute formula SAPDate due to following exception:" & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & "Active Sheet: '" & Globals.ThisWorkbook.ActiveWorksheet.Name & "', " & Environment.NewLine & "Active Cell: '" & Globals.ThisWorkbook.ActiveCell.AddressLocal & "'", R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch ex As Exception

            m_Log.Error("FormulaSapDate ", ex)

            MessageBox.Show("Unexpected exception in formula SAPDate: " & ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        ' A header whose TimeLastUpdate really is Date.MinValue also gives "", the same as a
        ' failure. Any other date is formatted with ToString in the current culture, so the same
        ' date can print differently on differently configured machines.
        If TimeLastUpdate = Date.MinValue Then
            Return String.Empty
        Else
            Return TimeLastUpdate.ToString()
        End If

    End Function

    ''' <summary>
    '''     Popup a dropdown list of available values from SAP
    ''' </summary>
    ''' <param name="aIsHier">hierarchy info. if hierarchy available.</param>
    ''' <returns>the cell range the F4 was started on</returns>
    Public Function FormulaSapF4Help(Optional aIsHier As Boolean = False) As Excel.Range

        ' Nothing is the result when the helper throws. Otherwise the result is the range the
        ' helper returns.
        FormulaSapF4Help = Nothing

        Try

            FormulaSapF4Help = m_SapHelper.SapF4Help(aIsHier)

        Catch ex As Exception

            m_Log.Error("FormulaSapF4Help", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    '''     Popup a dropdown list of string values from a user-defined cell reference
    ''' </summary>
    ''' <param name="aReference">the cell range to read the data from</param>
    ''' <param name="aHierLevel"> according to API NodLevel</param>
    ''' <param name="aHierId"> according to API NodID</param>
    ''' <param name="aParentCharId"> according to API ParCharID</param>
    ''' <param name="aNodeCharId"> according to API CharNodID</param>
    ''' <param name="aCompoundChar"> according to API ChaCompound</param>
    ''' <param name="aObjectId"> according to API ObjHierID</param>
    ''' <param name="aLazyCompound"> according to API LazyCmp</param>
    ''' <returns>the cell range the F4 was started on</returns>
    Public Function FormulaSapCellReference(aCharId As String, aReference As Excel.Range,
                                           aHierLevel As Integer, aHierId As String,
                                           aParentCharId As String, aNodeCharId As String,
                                           aCompoundChar As String, aObjectId As Integer, aLazyCompound As Integer,
                                           aCompCharId As String, aIndent As Integer, aIsSet As Integer,
                                           aIsNode As Integer, aTextType As TextType) As String

        ' Every argument is passed unchanged to FunctionSapCellReference; this wrapper only adds
        ' the empty-string default and the error handling.
        FormulaSapCellReference = String.Empty

        Try

            FormulaSapCellReference = m_SapHelper.FunctionSapCellReference(aCharId, aReference,
                                           aHierLevel, aHierId,
                                           aParentCharId, aNodeCharId,
                                           aCompoundChar, aObjectId, aLazyCompound,
                                           aCompCharId, aIndent, aIsSet, aIsNode, aTextType)

        Catch ex As Exception

            m_Log.Error("FormulaSapCellReference", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    '''     Write a string value between the open quote and the close quote which is pointing 
    '''     at a characteristic. This user-defined characteristic is then fetched with the SapDataset.
    ''' </summary>
    ''' <param name="aValue">Value of characteristic</param>
    ''' <param name="aHierLevel"> according to API NodLevel</param>
    ''' <param name="aHierId"> according to API NodID</param>
    ''' <param name="aParentCharId"> according to API ParCharID</param>
    ''' <param name="aNodeCharId"> according to API CharNodID</param>
    ''' <param name="aCompoundChar"> according to API ChaCompound</param>
    ''' <param name="aObjectId"> according to API ObjHierID</param>
    ''' <param name="aLazyCompound"> according to API LazyCmp</param>
    ''' <remarks>The return value is necessary, but is in the case of the VSTO application not needed.</remarks>
    Public Function FormulaSapCellValue(aCharid As String, aValue As String,
                                        aHierLevel As Integer, aHierId As String,
                                        aParentCharId As String, aNodeCharId As String,
                                        aCompoundChar As String, aObjectId As Integer, aLazyCompound As Integer,
                                        aCompCharId As String, aIndent As Integer, aIsSet As Integer,
                                        aIsNode As Integer, aTextType As TextType) As String
        ' Same pattern as FormulaSapCellReference, except the helper receives a literal value
        ' (aValue) instead of a cell range.
        FormulaSapCellValue = String.Empty

        Try

            FormulaSapCellValue = m_SapHelper.FunctionSapCellValue(aCharid, aValue,
                                        aHierLevel, aHierId,
                                        aParentCharId, aNodeCharId,
                                        aCompoundChar, aObjectId, aLazyCompound,
                                        aCompCharId, aIndent, aIsSet, aIsNode, aTextType)
        Catch ex As Exception

            m_Log.Error("FormulaSapCellValue", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' function to populate a matrix cell or a sheet cell with attribute data
    ''' </summary>
    ''' <returns>attribute value or attribute text depending on which type of text is set in the DynProA.BW_ATTR_TEXT parameter</returns>
    Public Function FormulaSapCellAttribute(aAspectId As String, aCharId As String, aAttrId As String,
                                            aAddress As Excel.Range, aDepCharArray As String(,)) As String

        FormulaSapCellAttribute = String.Empty

        Try

            ' Each row of the n-by-2 array becomes one pair: column 0 is CharId and column 1 is
            ' ValueId. For example, {{"A","1"},{"B","2"}} gives two pairs in row order. The list's
            ' initial capacity is the row count.
            Dim DepCharValIds As New List(Of CCharIdValueId)(aDepCharArray.GetLength(0))

            For charValueCount = 0 To aDepCharArray.GetLength(0) - 1
                DepCharValIds.Add(New CCharIdValueId With {.CharId = aDepCharArray(charValueCount, 0),
                                                           .ValueId = aDepCharArray(charValueCount, 1)})
            Next

            ' Exceptions from building the list are caught by the same handler as helper failures,
            ' so either one leaves the result empty.
            FormulaSapCellAttribute = m_SapHelper.FormulaSapCellAttribute(aAspectId, aCharId, aAttrId, aAddress, DepCharValIds)

        Catch ex As Exception
            m_Log.Error("FormulaSapCellAttribute", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

#End Region

#Region "Subs - Internals"

    Friend Sub EnableExcelEvents()
        ' EnableExcelEvents and DisableExcelEvents only set this flag.
        m_EventsDisabled = False
    End Sub

    Friend Sub DisableExcelEvents()
        m_EventsDisabled = True
    End Sub

    Protected Overrides Sub ProtectDocument()
        MyBase.ProtectDocument()
    End Sub

    Protected Overrides Sub UnprotectDocument()
        MyBase.UnprotectDocument()
    End Sub

#End Region

#Region "Cached storage"

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property MatrixCollectionStorage As CMatrixHeaderCollectionXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property CachedValuesStorage As CCacheValuesXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property LockInfoStorage As CLockInfoXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property MatrixHeadersBackups As CMatrixBackupHeaderCollectionXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property PivotTableStorage As CPivotTableCollectionXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property StructureCollectionStorage As CStructureCollectionXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property ActiveMatrixesStorage As CActiveMatrixCollectionXml

    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.Cached()>
    <ComVisible(False)>
    Public Property LineLayoutStorage As CLineLayoutCollectionXml

#End Region

    ''' <summary>
    ''' Reads a custom document property as string
    ''' </summary>
    ''' <param name="aPropertyName">the property's name</param>
    ''' <param name="aDefaultValue">value returned if the property doesn't exist</param>
    Friend Function GetStringPropertyValue(aPropertyName As String, Optional aDefaultValue As String = "") As String
        ' The default is returned when no property matches.
        Dim PropertyValue As String = aDefaultValue
        ' Custom document properties are scanned one by one, and the first property whose name
        ' matches is used.
        Dim Properties As Office.DocumentProperties = CType(Me.CustomDocumentProperties, Office.DocumentProperties)

        For Each DocProperty As Office.DocumentProperty In Properties
            ' InvariantCulture comparison is case-sensitive: a property named "Mode" is not
            ' matched by a request for "mode", so the default is returned.
            If String.Compare(DocProperty.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                ' CStr converts the stored value whatever its type, so a numeric property 5 comes
                ' back as "5".
                PropertyValue = CStr(DocProperty.Value)
                Exit For
            End If
        Next

        Return PropertyValue
    End Function

End Class
