' Hosts the SAP reporting logic inside one Excel workbook. Startup records the active workbook as
' the home workbook, configures logging and creates the helper objects. It then builds the ribbon.
' Excel application events are routed to that helper, the ribbon and optional customer macros.
' Most handlers return at once when m_EventsDisabled is set or when the event concerns a workbook
' other than the home one. The before-save handler performs the save itself and sets
' m_IsSavingInProgress, so the nested save events and the after-save handler can tell its own save
' apart. Workbook settings are exposed as typed properties whose getters fall back to defaults.
Option Explicit On
Imports SAPConsBase.Logging
Imports SAPConsBase
Imports System.Threading
Imports System.Windows.Forms

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
Global.System.Security.Permissions.PermissionSet(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust"), _
Global.System.Runtime.InteropServices.ComVisibleAttribute(True), _
Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
Global.Microsoft.VisualBasic.ComClassAttribute()> _
Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

#Region "Ribbon handling "

    ''' <summary>
    ''' Hands Office a ribbon manager built around a single SAPRibbon instance, so every ribbon
    ''' callback of this workbook goes through that one object.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility
        Return Globals.Factory.GetRibbonFactory().CreateRibbonManager(New Microsoft.Office.Tools.Ribbon.IRibbonExtension() {New SAPRibbon()})
    End Function
#End Region

#Region "Startup and Shutdown"
    ''' <summary>
    ''' Later handlers and Shutdown use m_SapHelper and m_ExcelModeEditor, so the order here
    ''' matters: home workbook first, then logging, then the helpers, then the open handler, the
    ''' ribbon and the customer macro. An exception outside the inner Try blocks skips every
    ''' remaining step and is shown to the user.
    ''' </summary>
    Private Sub ThisWorkbook_Startup() Handles Me.Startup
        Try
            ' Installs a Windows Forms synchronization context on the startup thread, so code that
            ' posts through SynchronizationContext.Current is marshalled back to this thread.
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)

            ' Set Home workbook
            Singleton.Instance.HomeWorkbook = Application.ActiveWorkbook
            ' A logging setup failure is only shown as a warning, and startup continues with the
            ' remaining steps.
            Try
                Logging.CLogManager.ConfigureInteractiveExcel()
            Catch excp As Exception
                MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            m_Log.Info("--------------------------------------------------------------------------------.")

            m_Log.Info("Plugin is starting for workbook: " & Me.FullNameURLEncoded)

            ' Both objects must exist before any workbook, save or sheet handler runs, because
            ' those handlers call into them without checking for Nothing.
            m_SapHelper = New Main()
            m_ExcelModeEditor = New CExcelEditorModeEventPublisher(Application)
            ' With events disabled, the helper's open handling is skipped, but the ribbon is still
            ' built and the customer auto-open macro still runs.
            If Not m_EventsDisabled Then
                Try
                    m_SapHelper.WorkbookOpenEventHandler(Application.ActiveWorkbook)
                Catch excp As Exception
                    m_Log.Error("Application_WorkbookOpen", excp)
                    MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
            BuildRibbon()
            Try
                ' Application.Run raises an error when the macro is not present. That error is
                ' logged and swallowed here, so a workbook without the customer macro still
                ' finishes startup.
                Application.Run(MACRO_CUSTOMER_AUTO_OPEN)
            Catch excp As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_auto_open'.", excp)
            End Try
        Catch excp As Exception
            m_Log.Error("ThisAddIn_Startup", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the SAP workbook, then disposes the editor-mode publisher, then resets logging last
    ''' so the earlier steps can still write to the log. If an earlier step throws, the later ones
    ''' are skipped and only the error is reported.
    ''' </summary>
    Private Sub ThisWorkbook_Shutdown() Handles Me.Shutdown
        Try
            m_Log.Info("Plugin is finishing its work for workbook: " & Me.FullNameURLEncoded)
            m_Log.Info("--------------------------------------------------------------------------------.")
            Globals.ThisWorkbook.CloseSapWorkbook()
            m_ExcelModeEditor.Dispose()
            Logging.CLogManager.ResetConfiguration()
        Catch excp As Exception
            m_Log.Error("ThisAddIn_Shutdown", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Workbook events"

    ''' <summary>
    ''' For the home workbook, refreshes the ribbon and then runs the customer activate macro. Macro
    ''' failures are only logged, while ribbon failures are also shown to the user.
    ''' </summary>
    Private Sub Application_WorkbookActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles Application.WorkbookActivate

        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If

        Try
            UpdateRibbon()
            Try
                Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_ACTIVATE_NAME)
            Catch excp As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_workbook_activate'.", excp)
            End Try
        Catch excp As Exception
            m_Log.Error("Application_WorkbookActivate", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The only work done on deactivation is running the customer deactivate macro, whose errors
    ''' are logged without a dialog.
    ''' </summary>
    Private Sub Application_WorkbookDeactivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles Application.WorkbookDeactivate

        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If

        Try
            Try
                Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_DEACTIVATE_NAME)
            Catch excp As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_workbook_deactivate'.", excp)
            End Try
        Catch excp As Exception
            m_Log.Error("Application_WorkbookDeactivate", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Takes over the save. The helper prepares the workbook, and then this handler itself calls
    ''' Save or SaveAs. Those calls raise this event again. The nested call finds
    ''' m_IsSavingInProgress set and does nothing, which also keeps the customer macro from running
    ''' twice.
    ''' </summary>
    Private Sub Application_WorkbookBeforeSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles Application.WorkbookBeforeSave

        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If

        Try
            ' Acts as a re-entrancy guard: only the outermost invocation does the work, and the
            ' flag stays set across the Save or SaveAs call below.
            If Not m_IsSavingInProgress Then
                m_IsSavingInProgress = True
                Try
                    m_SapHelper.WorkbookBeforeSaveEventHandler(Wb)
                    ' We need to perform Save or SaveAsUI ourselves. If we leave it to Excel it will call
                    ' Application_WorkbookAfterSave for the cascaded Save, which then would cause the notification dialog
                    ' after save occuring twice!
                    If SaveAsUI Then
                        ' Cancels Excel's own Save As dialog, because the file picker below
                        ' replaces it.
                        Cancel = True
                        ' GetSaveAsFilename returns the Boolean False when the user cancels. CStr
                        ' turns that into "False", which the case-insensitive compare below
                        ' detects, leaving the workbook unsaved.
                        Dim sFilename As String = CStr(Application.GetSaveAsFilename(, "Excel Macro-Enabled Workbook (*.xlsm), *.xlsm"))
                        If String.Compare(sFilename, Boolean.FalseString, StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                            Try
                                ' A name ending in ".xlsm" in any case, for example "Report.XLSM",
                                ' is saved as a macro-enabled workbook. Any other name, for
                                ' example "Report.xlsx", is saved in the workbook's current
                                ' format.
                                If sFilename.EndsWith(".xlsm", StringComparison.InvariantCultureIgnoreCase) Then
                                    Wb.SaveAs(sFilename, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                                Else
                                    Wb.SaveAs(sFilename) ' Fall back to current format, so that save never fails after an extension typo. Otherwise eg Wbome.txt.png would cause trouble.
                                End If
                            Catch excp As System.Runtime.InteropServices.COMException
                                ' Only COM errors from SaveAs are logged and swallowed here. Any
                                ' other exception reaches the outer catch, which cancels the save
                                ' and shows a dialog.
                                m_Log.Error("Application_WorkbookBeforeSave", excp)
                            End Try
                        End If
                    Else
                        Wb.Save() ' normal Save
                    End If
                Finally
                    ' Cleared even when the helper or the save throws; otherwise every later save
                    ' would take the nested path and be skipped.
                    m_IsSavingInProgress = False
                End Try
                ' The customer BeforeSave macro runs after the save has been performed, and only
                ' in the outermost invocation.
                Try
                    Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_BEFORESAVE_NAME)
                Catch excp As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_workbook_BeforeSave'.", excp)
                End Try
            End If
        Catch excp As Exception
            ' Any failure cancels Excel's pending save, so the workbook is not written after an
            ' error.
            Cancel = True
            m_Log.Error("Application_WorkbookBeforeSave", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' While m_IsSavingInProgress is set, this event comes from the Save or SaveAs issued by the
    ''' before-save handler. Only a failure of that save is reported, and success needs nothing
    ''' more. Saves started any other way go to the helper.
    ''' </summary>
    Private Sub Application_WorkbookAfterSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Success As Boolean) Handles Application.WorkbookAfterSave

        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If

        Try
            If m_IsSavingInProgress Then
                If Not Success Then
                    ' It is the manual saving, which failed, because user denied writing the file.
                    MessageBox.Show(R3Text("ZNW", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                'AfterSave is called on saving of the workbook. If user is not within Process (AP/AB) the workbook is saved NOT within process.
                'User may move the file to any place. However if there is File Transfer operation and the file is placed in another directory than
                'same as Excel report, then the Export file is not automatically attached to the Process. The User has to perform the
                'File Transfer again by hand.
                m_SapHelper.WorkbookAfterSaveEventHandler(Wb)
            End If
        Catch excp As Exception
            m_Log.Error("Application_WorkbookAfterSave", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each new visible worksheet in the home workbook a code name. The sheet's own name is
    ''' used when CSapWorksheet accepts it as unique; otherwise names are generated until one is
    ''' unique. Hidden sheets, and sheets that are not a Worksheet such as chart sheets, are left
    ''' alone.
    ''' </summary>
    Private Sub Application_WorkbookNewSheet(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Sh As Object) Handles Application.WorkbookNewSheet

        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If
        ' The BEGIN and END debug lines bracket the work, and END is still logged after a caught
        ' exception.
        m_Log.Debug("Application_WorkbookNewSheet url=" & Wb.FullNameURLEncoded & " BEGIN")
        Try
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = TryCast(Sh, Microsoft.Office.Interop.Excel.Worksheet)
            If sheet IsNot Nothing Then
                If sheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible Then
                    If CSapWorksheet.IsUniqueCodeName(sheet.Name) Then
                        sheet.SetCodeName(sheet.Name)
                    Else
                        ' Set new random name. Continue making random names until we find one unique in workbook.
                        ' It is dirty but when someone inserts old system-code sheet, then we want to ensure old - new sheet code-name unique mapping.
                        Dim randomNewWorksheetCodeName As String
                        ' Keeps generating names until IsUniqueCodeName accepts one, and only then
                        ' assigns it to the sheet.
                        Do
                            randomNewWorksheetCodeName = CSapWorksheet.GenerateSheetCodeName()
                        Loop While Not CSapWorksheet.IsUniqueCodeName(randomNewWorksheetCodeName)
                        sheet.SetCodeName(randomNewWorksheetCodeName)
                    End If
                End If
            End If
        Catch excp As Exception
            m_Log.Error("Application_WorkbookNewSheet", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        m_Log.Debug("Application_WorkbookNewSheet url=" & Wb.FullNameURLEncoded & " END")
    End Sub

    ''' <summary>
    ''' Obsolete.
    ''' </summary>
    ''' <param name="Wb">Opened workbook</param>
    ''' <remarks></remarks>
    Private Sub Application_WorkbookOpen(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles Application.WorkbookOpen

    End Sub

    ''' <summary>
    ''' With this, workbook can be closed, and within sap_customer_* macros it is used getactivewbtitle function
    ''' to determine the name of workbook (eg. "AP_....xls").
    ''' </summary>
    ''' <param name="Wb">Closing Excel workbook</param>
    Private Sub Application_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles Application.WorkbookBeforeClose

        ' Runs the customer auto-close macro, then refreshes the ribbon. Cancel is never set, so
        ' this handler never stops the close.
        If m_EventsDisabled Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Wb) Then
            Return
        End If

        Try

            Try
                Application.Run(MACRO_CUSTOMER_AUTO_CLOSE)
            Catch excp As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_auto_close'.", excp)
            End Try

            UpdateRibbon()

        Catch excp As Exception
            m_Log.Error("Application_WorkbookBeforeClose", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' When the activated sheet is not a worksheet, the ribbon is refreshed only if this workbook
    ''' has an active chart, and no home-workbook check is made on that path. For worksheets of the
    ''' home workbook, the matrix headers are updated before the ribbon.
    ''' </summary>
    Private Sub DocEventHandler_WorksheetActivate(ByVal Sh As Object)

        If m_EventsDisabled Then
            Return
        End If

        Dim Sheet As Microsoft.Office.Interop.Excel.Worksheet = TryCast(Sh, Microsoft.Office.Interop.Excel.Worksheet)
        If Sheet Is Nothing Then
            If Globals.ThisWorkbook.ActiveChart IsNot Nothing Then
                UpdateRibbon()
            End If
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Sheet.Parent) Then
            Return
        End If

        Try
            ' update on activate
            m_MatrixHeaderCollection.Update()

            ' Update also the ribbon according to the actual selected range
            UpdateRibbon()
        Catch excp As Exception
            m_Log.Error("DocEventHandler_WorksheetActivate", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Custom override of Right Click.
    ''' </summary>
    Private Sub DocEventHandler_WorksheetBeforeRightClick(ByVal Sh As Object, ByVal target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean)

        If m_EventsDisabled Then
            Return
        End If

        Dim Sheet As Microsoft.Office.Interop.Excel.Worksheet = TryCast(Sh, Microsoft.Office.Interop.Excel.Worksheet)
        If Sheet Is Nothing Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(Sheet.Parent) Then
            HideContextMenu()
            Return
        End If

        Try
            CreateContextMenu(target)
        Catch excp As Exception
            m_Log.Error("DocEventHandler_WorksheetBeforeRightClick", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' For sheets of the home workbook, calls the helper first, then refreshes the ribbon, then
    ''' runs the customer sheet-change macro with the sheet and the changed range. An error in the
    ''' helper or the ribbon skips the macro; a macro error is only logged.
    ''' </summary>
    Private Sub DocEventHandler_WorksheetChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range)

        If m_EventsDisabled Then
            Return
        End If

        Dim s As Microsoft.Office.Interop.Excel.Worksheet = TryCast(Sh, Microsoft.Office.Interop.Excel.Worksheet)
        If s Is Nothing Then
            Return
        End If

        If Not Singleton.Instance.IsHomeWorkbook(s.Parent) Then
            Return
        End If

        Try
            m_SapHelper.WorksheetChanged(s, Target)
            UpdateRibbon()

            Try
                Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_SHEETCHANGE_NAME, Sh, Target)
            Catch excp As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_workbook_sheetchange'.", excp)
            End Try
        Catch excp As Exception
            m_Log.Error("DocEventHandler_WorksheetChange", excp)
            MessageBox.Show(excp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Add-In proprietary methods"
    Friend Property TemplateVersion() As Version
        Get
            Dim defaultVersion As String = GetStringPropertyValue(ThisWorkbook.VERSION_ATTR, "")
            Try
                Return Version.Parse(defaultVersion)
            Catch excp As Exception
                ' By default, Workbook level Xml contains ProductVersion, which is the highest
                ' installed version of SAP Excel Reporting. So first version with Xml is does not contain
                ' the version attribute.
                Return New Version(My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
            End Try
        End Get
        Set(value As Version)
            ' Version.ToString writes all components that are set, and the getter's Parse reads
            ' that form back.
            SetStringPropertyValue(ThisWorkbook.VERSION_ATTR, value.ToString())
        End Set
    End Property

    ''' <summary>
    ''' Returns "h" when the workbook holds no F4 key value.
    ''' </summary>
    Friend Property F4Key() As String
        Get
            'always return default value. If workbook has its own, it is always loaded
            Return GetStringPropertyValue(ThisWorkbook.F4_KEY, "h")
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(ThisWorkbook.F4_KEY, value)
        End Set
    End Property

    ''' <summary>
    ''' Treated as True when the workbook has no stored value, so automatic refresh is on by
    ''' default.
    ''' </summary>
    Public Property CanRefreshDataAutomatically As Boolean
        Get
            Return GetBooleanPropertyValue(ThisWorkbook.CAN_REFRESH_DATA_AUTOMATICALLY, True)
        End Get
        Set(value As Boolean)
            SetBooleanPropertyValue(ThisWorkbook.CAN_REFRESH_DATA_AUTOMATICALLY, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads 0 when the workbook has no stored object number.
    ''' </summary>
    Friend Property ObjectNumber() As Integer
        Get
            Return GetIntPropertyValue(ThisWorkbook.OBJECT_NUMBER, 0)
        End Get
        Set(value As Integer)
            SetIntPropertyValue(ThisWorkbook.OBJECT_NUMBER, value)
        End Set
    End Property

    ''' <summary>
    ''' The enum is stored as an integer and converted implicitly in both directions. A missing
    ''' value reads back as MessageModeType 0.
    ''' </summary>
    Friend Property MessageModeSaveSet() As MessageModeType
        Get
            Return GetIntPropertyValue(ThisWorkbook.MESSAGE_MODE_SET, 0)
        End Get
        Set(value As MessageModeType)
            SetIntPropertyValue(ThisWorkbook.MESSAGE_MODE_SET, value)
        End Set
    End Property

    ''' <summary>
    ''' Same integer-backed storage as MessageModeSaveSet, but under its own key, so the two modes
    ''' are independent.
    ''' </summary>
    Friend Property MessageModeSaveGet() As MessageModeType
        Get
            Return GetIntPropertyValue(ThisWorkbook.MESSAGE_MODE_GET, 0)
        End Get
        Set(value As MessageModeType)
            SetIntPropertyValue(ThisWorkbook.MESSAGE_MODE_GET, value)
        End Set
    End Property

    ''' <summary>
    ''' The MessageType value is stored as a plain integer, so any combination the enum allows
    ''' round-trips as its numeric value. A missing value reads as 0.
    ''' </summary>
    Friend Property MessageTypesToSave() As MessageType
        Get
            Return GetIntPropertyValue(ThisWorkbook.MESSAGE_TYPES_TO_SAVE, 0)
        End Get
        Set(value As MessageType)
            SetIntPropertyValue(ThisWorkbook.MESSAGE_TYPES_TO_SAVE, value)
        End Set
    End Property
#End Region

End Class
