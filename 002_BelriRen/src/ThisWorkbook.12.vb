Imports System.ComponentModel
Imports SAPConsBase
Imports SAPConsBase.Logging
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Core
Imports BelriRen.Utilities
Imports VSTO = Microsoft.VisualStudio.Tools.Applications.Runtime


<Global.Microsoft.VisualBasic.ComClass(), _
 Global.System.Runtime.InteropServices.ComVisible(True), _
 Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisWorkbook
    Inherits Global.Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' The logger is shared by all instances of the workbook class.
    ''' </summary>
    Shared ReadOnly m_Log As CLogger = CLogManager.GetLogger(GetType(ThisWorkbook))
    Private m_MenuCollection As New List(Of Microsoft.Office.Tools.Ribbon.RibbonButton)

    'retain order of buttons in SAP Excel tab
    Private m_ButtonTextIDs As String() = {"SAX", _
                                           "CON", "LON", "LOF", _
                                           "QAC", "DEA", "DLT", _
                                           "UDO", _
                                           "DOB", "SST", _
                                           "WKS", "WKB", "STN", "TDC", _
                                           "ATM", "CEL", "SEC", "SIG", "ULK", "LOK", "RLW", "JOB", _
                                           "NEW", "EDT", "REF", "PVT", _
                                           "AXL", "AST", "NDM", "PRF", "BLD", "SNL", "SET", "HIE", "ATT", "JOI", _
                                           "SEP", "OBJ", "DEL", "M23"}

    'New list of keys, based on list of R3Text buttons
    Private ReadOnly m_AllAvailableShortcuts As ReadOnlyCollection(Of Char) = Array.AsReadOnly("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray())
    Private ReadOnly m_ContextMenuBars As New List(Of Microsoft.Office.Core.CommandBarPopup)

    Private m_checkBoxIsChanging As Boolean = False

    Private WithEvents m_SapHelper As CExcelHelper

    Private m_EventsDisabled As Boolean

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Friend WithEvents ActionsPane As Global.Microsoft.Office.Tools.ActionsPane

    Friend ReadOnly Property ThisApplication() As Microsoft.Office.Interop.Excel.Application

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Excel.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "ThisWorkbook", "ThisWorkbook")
        ' InitializeControls creates the actions pane through Globals.Factory, so the factory must
        ' be stored here before Initialize runs.
        Globals.Factory = factory
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The steps below depend on their order. Cached data is filled before any control exists.
        ' InitializeControls must create the actions pane before InitializeComponents sets its
        ' properties. InitializeDataBindings later calls ActionsPane.BeginInit, so it relies on
        ' the pane created here.
        Me._ThisApplication = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Excel.Application)(GetType(Global.Microsoft.Office.Interop.Excel.Application), "Application")
        Globals.ThisWorkbook = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub InitializeDataBindings()
        ' The begin and end calls are nested. The workbook begins before the actions pane and ends
        ' after it, so pane initialization is completed inside the workbook's.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeCachedData()
        ' With no data host there is nothing to restore, and every cached storage property keeps
        ' its default of Nothing.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        ' The cached storage properties are filled from the document only when the cache was
        ' initialized. Otherwise they stay Nothing until code assigns them.
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BindToData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Unlike InitializeCachedData, this does not check DataHost for Nothing, so call it only
        ' when a data host is present. The same applies to StopCaching, IsCached and NeedsFill.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub EndInitialization()
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeControls()
        ' Passing Me as the last argument ties the new actions pane to this workbook. OnShutdown
        ' disposes it.
        Me.ActionsPane = Globals.Factory.CreateActionsPane(Nothing, Nothing, "ActionsPane", "ActionsPane", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeComponents()
        Me.ActionsPane.AutoSize = False
        Me.ActionsPane.AutoValidate = Global.System.Windows.Forms.AutoValidate.EnablePreventFocusChange
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub OnShutdown()
        ' The actions pane is disposed before the base shutdown runs, while the host is still
        ' alive.
        Me.ActionsPane.Dispose()
        MyBase.OnShutdown()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Function GetAutomationObject() As Object
        ' Returning the workbook itself makes its public members, including the Formula functions,
        ' reachable through automation. The storage properties are marked ComVisible(False) to
        ' keep them off that surface.
        Return Me
    End Function

#Region " Properties "
    Private m_LocalCache As New CCacheValues                    'cache of different values
    Private m_Scheduler As New CJobScheduler

    ''' <summary>
    ''' The dictionary is keyed by form type, so at most one non-modal form of each type is tracked
    ''' at a time.
    ''' </summary>
    Private m_NonmodalForms As New Dictionary(Of Type, System.Windows.Forms.Form)


#End Region

    Private Sub ThisWorkbook_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the globals means any code that runs after disposal sees Nothing rather than a
        ' dead workbook or factory.
        Globals.ThisWorkbook = Nothing
        Globals.Factory = Nothing
    End Sub

    Friend Property IsF4Disabled() As Boolean
        Get
            ' Delegates to the helper, so m_SapHelper must be assigned before this property is
            ' read or written.
            Return m_SapHelper.IsF4Disabled
        End Get
        Set(ByVal value As Boolean)
            m_SapHelper.IsF4Disabled = value
        End Set
    End Property

    Public Sub ShowDebugOption()
        Try
            m_SapHelper.ShowDebugOptions()
        Catch ex As Exception
            m_Log.Error("ShowDebugOption", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns its argument unchanged and never touches m_SapHelper, so it works even when the
    ''' helper is not set.
    ''' </summary>
    Public Function FormulaSapEcho(ByVal aMessage As String) As String
        Return aMessage
    End Function

    Public Function FormulaSapUser(ByVal aSheetCodeName As String, ByVal aMatrixName As String) As String
        Dim result As String = String.Empty
        Try
            ' Every formula wrapper follows the same rule. A failure is logged, shown in a message
            ' box, and the function returns its default: an empty string, 0 or Nothing. No
            ' exception reaches Excel.
            result = m_SapHelper.FunctionSapUser(aSheetCodeName, aMatrixName)
        Catch ex As Exception
            m_Log.Error("FormulaSapUser", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary> sapscale() </summary>
    ''' <param name="aSheetCodeName">   Name of the sheet code. </param>
    ''' <param name="aMatrixName">      Name of the matrix. </param>
    ''' <returns> Awaited number of lines in a structure </returns>
    Public Function FormulaSapScale(ByVal aSheetCodeName As String, ByVal aMatrixName As String) As Integer
        ' Nothing for an Integer is 0, so a failed call returns 0. The caller cannot tell that
        ' apart from a structure with no lines.
        Dim result As Integer = Nothing
        Try
            result = m_SapHelper.FunctionSapScale(aSheetCodeName, aMatrixName)
        Catch ex As Exception
            m_Log.Error("FormulaSapScale", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary> sapdate() </summary>
    ''' <param name="aSheetCodeName">   Name of the sheet code. </param>
    ''' <param name="aMatrixName">      Name of the matrix. </param>
    ''' <returns> Date of the structure synchronization </returns>
    Public Function FormulaSapDate(ByVal aSheetCodeName As String, ByVal aMatrixName As String) As String
        ' Date.MinValue marks "no date". It stays the value when the helper throws, and it is also
        ' the value when the helper itself returns MinValue.
        Dim result As Date = Date.MinValue
        Try
            result = m_SapHelper.FunctionSapDate(aSheetCodeName, aMatrixName)
        Catch ex As Exception
            m_Log.Error("FormulaSapDate", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Both the failure case and the MinValue case give an empty cell text rather than the
        ' MinValue date. Any other date is formatted with the current culture by ToString().
        If result = Date.MinValue Then
            Return String.Empty
        Else
            Return result.ToString()
        End If
    End Function

    ''' <summary> sapf4help() </summary>
    ''' <param name="aIsHier">  true to this object. This is used for displaying hierarchy nodes. </param>
    ''' <returns> The wanted S.H. Point to the range. </returns>
    Public Function FormulaSapF4Help(Optional ByVal aIsHier As Boolean = False) As Microsoft.Office.Interop.Excel.Range
        Dim result As Microsoft.Office.Interop.Excel.Range = Nothing
        Try
            ' On failure the range stays Nothing, so callers must handle a missing range.
            result = m_SapHelper.SapF4Help(aIsHier)
        Catch ex As Exception
            m_Log.Error("FormulaSapF4Help", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>   sapcellreference() </summary>
    ''' 
    ''' <param name="aCharId">          Unique identifier of a business object (TAC). </param>
    ''' <param name="aReference">       Excel range, starting cell of the matrix. </param>
    ''' <param name="aHierLevel">       This parameter is for the new hierarchies to specify the level 
    '''                                 of the master data cell in the structure. </param>
    ''' <param name="aHierId">          This parameter is for the new hierarchies to add the specified 
    '''                                 node of the master data line to the hierarchy tree. </param>
    ''' <param name="aParentCharId">    This parameter is for the hierarchy case. The name of the père characteristic. </param>
    ''' <param name="aNodeCharId">      This parameter is for the hierarchy case. The name of the nœud characteristic. </param>
    ''' <param name="aCompoundChar">    Compound characteristic. </param>
    ''' <param name="aObjectId">        Characteristic of type BO is an object that implements the 
    '''                                 Characteristic interface. </param>
    ''' <param name="aLazyCompound">    If the value of this parameter is -1, it verifies that the value 
    '''                                 already exists in the master data table of SAP. If it is correct, 
    '''                                 it inserts it in the same table. Otherwise, it returns an error. 
    '''                                 This makes it possible to avoid having an empty master data table. </param>
    ''' <param name="aCompCharId">      This parameter is for the compound characteristics case. </param>
    ''' <param name="aIndent">          Indicates the indent level of the text (from 0 to 9). Used for texts. </param>
    ''' <param name="aIsSet">           Identify set valued characteristic lines that have been expanded 
    '''                                 in a particular manner for this context. Since the aggregate 
    '''                                 values are read into the first cell for set valued characteristic 
    '''                                 row, the cell reference would be different. </param>
    ''' <param name="aIsNode">          This parameter is for the new hierarchies to specify if a hierarchy 
    '''                                 line has two nodes holding the same master data value. 
    '''                                 It's used in the hierarchy case. </param>
    ''' <param name="aTextType">        Text type transport parameter. </param>
    ''' <returns> The cell reference. </returns>
    Public Function FormulaSapCellReference(ByVal aCharId As String, ByVal aReference As Microsoft.Office.Interop.Excel.Range, ByVal aHierLevel As Integer, ByVal aHierId As String, ByVal aParentCharId As String, ByVal aNodeCharId As String, ByVal aCompoundChar As String, ByVal aObjectId As Integer, ByVal aLazyCompound As Integer, ByVal aCompCharId As String, ByVal aIndent As Integer, ByVal aIsSet As Integer, ByVal aIsNode As Integer, ByVal aTextType As SAPConsBase.TextType) As String
        Dim result As String = String.Empty
        Try
            result = m_SapHelper.FunctionSapCellReference(aCharId, aReference, aHierLevel, aHierId, aParentCharId, aNodeCharId, aCompoundChar, aObjectId, aLazyCompound, aCompCharId, aIndent, aIsSet, aIsNode, aTextType)
        Catch ex As Exception
            m_Log.Error("FormulaSapCellReference", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>   sapvalue() </summary>
    ''' 
    ''' <param name="aCharid">          The Char. </param>
    ''' <param name="aValue">           The value. </param>
    ''' <param name="aHierLevel">       This parameter is for the new hierarchies to specify the level 
    '''                                 of the master data cell in the structure. </param>
    ''' <param name="aHierId">          This parameter is for the new hierarchies to add the specified 
    '''                                 node of the master data line to the hierarchy tree. </param>
    ''' <param name="aParentCharId">    This parameter is for the hierarchy case. The name of the père characteristic. </param>
    ''' <param name="aNodeCharId">      This parameter is for the hierarchy case. The name of the nœud characteristic. </param>
    ''' <param name="aCompoundChar">    Compound characteristic. </param>
    ''' <param name="aObjectId">        Characteristic of type BO is an object that implements the 
    '''                                 Characteristic interface. </param>
    ''' <param name="aLazyCompound">    If the value of this parameter is -1, it verifies that the value 
    '''                                 already exists in the master data table of SAP. If it is correct, 
    '''                                 it inserts it in the same table. Otherwise, it returns an error. 
    '''                                 This makes it possible to avoid having an empty master data table. </param>
    ''' <param name="aCompCharId">      This parameter is for the compound characteristics case. </param>
    ''' <param name="aIndent">          Indicates the indent level of the text (from 0 to 9). Used for texts. </param>
    ''' <param name="aIsSet">           Identify set valued characteristic lines that have been expanded 
    '''                                 in a particular manner for this context. Since the aggregate 
    '''                                 values are read into the first cell for set valued characteristic 
    '''                                 row, the cell reference would be different. </param>
    ''' <param name="aIsNode">          This parameter is for the new hierarchies to specify if a hierarchy 
    '''                                 line has two nodes holding the same master data value. 
    '''                                 It's used in the hierarchy case. </param>
    ''' <param name="aTextType">        Text type transport parameter. </param>
    ''' <returns>   Message result </returns>
    Public Function FormulaSapCellValue(ByVal aCharid As String, ByVal aValue As String, ByVal aHierLevel As Integer, ByVal aHierId As String, ByVal aParentCharId As String, ByVal aNodeCharId As String, ByVal aCompoundChar As String, ByVal aObjectId As Integer, ByVal aLazyCompound As Integer, ByVal aCompCharId As String, ByVal aIndent As Integer, ByVal aIsSet As Integer, ByVal aIsNode As Integer, ByVal aTextType As SAPConsBase.TextType) As String
        Dim result As String = String.Empty
        Try
            result = m_SapHelper.FunctionSapCellValue(aCharid, aValue, aHierLevel, aHierId, aParentCharId, aNodeCharId, aCompoundChar, aObjectId, aLazyCompound, aCompCharId, aIndent, aIsSet, aIsNode, aTextType)
        Catch ex As Exception
            m_Log.Error("FormulaSapCellValue", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary> sapcellattribute() </summary>
    ''' <param name="aAspectId">    Identifier of an aspect. </param>
    ''' <param name="aCharId">      Identifier of a characteristic. </param>
    ''' <param name="aAttrId">      The attribute path defined as Characteristic_Name + "/" + Attribute_Name. </param>
    ''' <param name="aAddress">     Excel Range, starting range of the matrix. </param>
    ''' <param name="aDepCharArray">    The defining combination of characteristic and its value (e.g. country key) 
    '''                                 id pair ({{CHAR_ID1, VALUE_ID1}, {CHAR_ID2, VALUE_ID2}, ...}). </param>
    ''' <returns> Message result. </returns>
    Public Function FormulaSapCellAttribute(ByVal aAspectId As String, ByVal aCharId As String, ByVal aAttrId As String, ByVal aAddress As Microsoft.Office.Interop.Excel.Range, ByVal aDepCharArray As String(,)) As String
        Dim result As String = String.Empty

        Try
            ' aDepCharArray must be a two-dimensional array with at least two columns. Column 0 is
            ' the characteristic id and column 1 is the value id, and further columns are ignored.
            ' For example, {{"C1","V1"},{"C2","V2"}} gives two pairs: C1/V1 and C2/V2. Zero rows
            ' give an empty list. A Nothing array throws here, and the exception is caught below
            ' like any helper failure.
            Dim l_DepCharArrayId As New List(Of CCharIdValueId)(aDepCharArray.GetLength(0))
            For lIndex As Integer = 0 To aDepCharArray.GetLength(0) - 1
                l_DepCharArrayId.Add(New CCharIdValueId() With {.CharId = aDepCharArray(lIndex, 0), .ValueId = aDepCharArray(lIndex, 1)})
            Next
            result = m_SapHelper.FormulaSapCellAttribute(aAspectId, aCharId, aAttrId, aAddress, l_DepCharArrayId)
        Catch ex As Exception
            m_Log.Error("FormulaSapCellAttribute", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Only the flag changes; Excel's own event setting is left as it is. A handler that should
    ''' stay quiet has to check m_EventsDisabled itself.
    ''' </summary>
    Friend Sub EnableExcelEvents()
        m_EventsDisabled = False
    End Sub

    ''' <summary>
    ''' Disabling does not stack. One EnableExcelEvents call re-enables however many times this was
    ''' called.
    ''' </summary>
    Friend Sub DisableExcelEvents()
        m_EventsDisabled = True
    End Sub

    Protected Overrides Sub ProtectDocument()
        MyBase.ProtectDocument()
    End Sub

    Protected Overrides Sub UnprotectDocument()
        MyBase.UnprotectDocument()
    End Sub

#Region " XML Serializer. Document level properties "

    ''' <summary> Stores the collection of the matrix headers Used by serializer </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property MatrixCollectionStorage() As CMatrixHeaderCollectionXml

    ''' <summary> Stores some different values (such as Last Sync Date etc.) Used by serializer </summary>
    <System.Runtime.InteropServices.ComVisible(False), VSTO.Cached()> _
    Public Property CachedValuesStorage() As CCacheValuesXml

    ''' <summary>
    ''' Stores info about all commenters Used by serializer
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False), VSTO.Cached()> _
    Public Property LockInfoStorage() As CLockInfoXml

    ''' <summary> Stores the collection of the matrix headers Used by serializer @link(MatrixHeadersBackups) </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property MatrixHeadersBackups() As CMatrixBackupHeaderCollectionXml

    ''' <summary> for pivot tables XMLPO. Used by serializer </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property PivotTableStorage() As CPivotTableCollectionXml

    ''' <summary> for structure collection TCO. Used by serializer </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property StructureCollectionStorage() As CStructureCollectionXml

    ''' <summary> for active matrix collection TCC. Used by serializer </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property ActiveMatrixesStorage() As CActiveMatrixCollectionXml

    ''' <summary> for TZE collection. Used by serializer </summary>
    <VSTO.Cached(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Property LineLayoutStorage() As CLineLayoutCollectionXml

#Region " generic getters and setters "
    ''' <summary>
    ''' This is a linear scan of the custom document properties. The name match is culture-invariant
    ''' and case-sensitive, so "AspectId" and "aspectid" are different properties. If no property
    ''' matches, aDefaultValue is returned.
    ''' </summary>
    Friend Function GetStringPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As String = "") As String
        Dim result As String = aDefaultValue
        Dim properties As DocumentProperties = DirectCast(Me.CustomDocumentProperties, DocumentProperties)
        For Each [property] As DocumentProperty In properties
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                'string type
                result = CType([property].Value, String)
                Exit For
            End If
        Next
        Return result
    End Function

    Friend Sub SetStringPropertyValue(ByVal aPropertyName As String, ByVal aValue As String)
        Dim found As Boolean = False
        Dim properties As DocumentProperties = DirectCast(Me.CustomDocumentProperties, DocumentProperties)
        For Each [property] As DocumentProperty In properties
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                'string type
                [property].Value = aValue
                found = True
                Exit For
            End If
        Next

        If Not found Then
            ' Adds a new string property that is not linked to content. An existing property with
            ' the same name keeps its original type, and only its value is replaced.
            DirectCast(Me.CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeString, aValue, Nothing)
        End If
    End Sub

    Friend Function GetBooleanPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Boolean = False) As Boolean
        Dim result As Boolean = aDefaultValue
        Dim properties As DocumentProperties = DirectCast(Me.CustomDocumentProperties, DocumentProperties)
        For Each [property] As DocumentProperty In properties
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                'here we store it as -1 which is true, but treat anything 1 as a true, so need to convert it to boolean here
                result = CBool([property].Value)
                Exit For
            End If
        Next
        Return result
    End Function

    Friend Sub SetBooleanPropertyValue(ByVal aPropertyName As String, ByVal aValue As Boolean)
        Dim found As Boolean = False
        For Each [property] As DocumentProperty In DirectCast(Me.CustomDocumentProperties, DocumentProperties)
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                [property].Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            ' A new flag is stored with the Boolean property type. Later reads still go through
            ' CBool, so a flag created elsewhere as a number also works.
            DirectCast(Me.CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeBoolean, aValue, Nothing)
        End If
    End Sub

    Friend Function GetIntPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Integer = 0) As Integer
        Dim result As Integer = aDefaultValue
        For Each [property] As DocumentProperty In DirectCast(Me.CustomDocumentProperties, DocumentProperties)
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                ' CInt rounds to even, so 2.5 reads as 2 and 3.5 reads as 4. A value outside the
                ' Integer range throws OverflowException to the caller.
                result = CInt([property].Value)
                Exit For
            End If
        Next
        Return result
    End Function

    Friend Sub SetIntPropertyValue(ByVal aPropertyName As String, ByVal aValue As Integer)
        Dim found As Boolean = False
        For Each [property] As DocumentProperty In DirectCast(Me.CustomDocumentProperties, DocumentProperties)
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                [property].Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            ' Integers are stored with the Number property type, the same type
            ' SetLongPropertyValue uses. One property can therefore be read by either getter as
            ' long as the value fits.
            DirectCast(Me.CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeNumber, aValue, Nothing)
        End If
    End Sub

    Friend Function GetLongPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Long = 0) As Long
        Dim result As Long = aDefaultValue
        For Each [property] As DocumentProperty In DirectCast(Me.CustomDocumentProperties, DocumentProperties)
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                ' CLng also rounds to even, so 7.5 reads as 8, and a value that is not numeric
                ' throws InvalidCastException to the caller.
                result = CLng([property].Value)
                Exit For
            End If
        Next
        Return result
    End Function

    Friend Sub SetLongPropertyValue(ByVal aPropertyName As String, ByVal aValue As Long)
        Dim found As Boolean = False
        For Each [property] As DocumentProperty In DirectCast(Me.CustomDocumentProperties, DocumentProperties)
            If String.Compare([property].Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                [property].Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            DirectCast(Me.CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeNumber, aValue, Nothing)
        End If
    End Sub
#End Region

#Region " app naming conventions. "

    'Aspect ID_Persistence property
    Friend Property AspectId() As String
        Get
            Return GetStringPropertyValue(ASPECT_ID)
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(ASPECT_ID, value)
            ' The ribbon refresh runs after the write, so anything that reads AspectId during the
            ' refresh already gets the new value. AspectDescription has no such refresh.
            UpdateRibbon()
        End Set
    End Property

    ''' <summary> The name of the task pane </summary>
    ''' <value>   Description of the aspect </value>
    Friend Property AspectDescription() As String
        Get
            Return GetStringPropertyValue(ASPECT_DESC)
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(ASPECT_DESC, value)
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' R3 Text: Time of read
    ''' </summary>
    Public Property TextReadTime() As String
        Get
            Return GetStringPropertyValue(TEXT_READ_TIME)
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_READ_TIME, value)
        End Set
    End Property

    ''' <summary>
    ''' R3 Text: Logon.
    ''' </summary>
    Public Property TextLogon() As String
        Get
            Return GetStringPropertyValue(TEXT_SAP_LOGON)
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_SAP_LOGON, value)
        End Set
    End Property

    ''' <summary>
    ''' R3 Text: Running in interactive mode. Test and read data from SAP while working. No need for planned jobs and data upload into Bw. Savings possible only by local files.
    ''' </summary>
    Public Property TextSapInteractiveExcel() As String
        Get
            Return GetStringPropertyValue(TEXT_SAP_INTERACTIVE_EXCEL)
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_SAP_INTERACTIVE_EXCEL, value)
        End Set
    End Property

End Class
