' Keeps the workbook's settings in its custom document properties and ties the workbook's lifetime
' and activation to the SAP add-in. The typed get and set pairs look up a property by exact,
' case-sensitive name, and the properties below build on them, storing enums as integers and
' versions as text. Startup registers this workbook as the home workbook, sets up logging, the
' helper and the editor-mode publisher, runs the open handler, builds the ribbon and calls the
' customer's auto-open macro. Activate, deactivate and shutdown handlers act only for the home
' workbook, and only while events are enabled. Shutdown closes the SAP workbook before disposing
' the publisher and resetting logging.
Imports ADODB
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Imports SAPConsBase
Imports SAPConsBase.Extensions
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging

Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

#Region "Document properties"

    ''' <summary>
    ''' Scans every custom property and overwrites the first one whose name matches exactly
    ''' (InvariantCulture comparison is case-sensitive). When none matches, a new string property is
    ''' added, unlinked to content, so a name never gets two entries through this method.
    ''' </summary>
    Friend Sub SetStringPropertyValue(ByVal aPropertyName As String, ByVal aValue As String)
        Dim found As Boolean = False
        Dim properties As DocumentProperties = CType(CustomDocumentProperties, DocumentProperties)
        For Each prop As DocumentProperty In properties
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                prop.Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            CType(CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeString, aValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns aDefaultValue only when no property has that name. A stored value that CBool cannot
    ''' convert throws to the caller instead of yielding the default.
    ''' </summary>
    Friend Function GetBooleanPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Boolean = False) As Boolean
        Dim result As Boolean = aDefaultValue
        Dim properties As DocumentProperties = CType(CustomDocumentProperties, DocumentProperties)
        For Each prop As DocumentProperty In properties
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                result = CBool(prop.Value)
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same find-or-add pattern as SetStringPropertyValue, but a newly added property gets the
    ''' Boolean type.
    ''' </summary>
    Friend Sub SetBooleanPropertyValue(ByVal aPropertyName As String, ByVal aValue As Boolean)
        Dim found As Boolean = False
        For Each prop As DocumentProperty In CType(CustomDocumentProperties, DocumentProperties)
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                prop.Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            CType(CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeBoolean, aValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' CInt rounds a fractional stored number to the nearest whole number, with halves going to
    ''' even (2.5 gives 2), and it throws when the value lies outside the Integer range.
    ''' </summary>
    Friend Function GetIntPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Integer = 0) As Integer
        Dim result As Integer = aDefaultValue
        For Each prop As DocumentProperty In CType(CustomDocumentProperties, DocumentProperties)
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                result = CInt(prop.Value)
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' New properties get the Number type, the same type SetLongPropertyValue uses.
    ''' </summary>
    Friend Sub SetIntPropertyValue(ByVal aPropertyName As String, ByVal aValue As Integer)
        Dim found As Boolean = False
        For Each prop As DocumentProperty In CType(CustomDocumentProperties, DocumentProperties)
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                prop.Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            CType(CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeNumber, aValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' CLng converts whatever numeric type the stored value comes back as, and it throws on text
    ''' that cannot be read as a number.
    ''' </summary>
    Friend Function GetLongPropertyValue(ByVal aPropertyName As String, Optional ByVal aDefaultValue As Long = 0L) As Long
        Dim result As Long = aDefaultValue
        For Each prop As DocumentProperty In CType(CustomDocumentProperties, DocumentProperties)
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                result = CLng(prop.Value)
                Exit For
            End If
        Next
        Return result
    End Function

    Friend Sub SetLongPropertyValue(ByVal aPropertyName As String, ByVal aValue As Long)
        Dim found As Boolean = False
        For Each prop As DocumentProperty In CType(CustomDocumentProperties, DocumentProperties)
            If String.Compare(prop.Name, aPropertyName, StringComparison.InvariantCulture) = 0 Then
                prop.Value = aValue
                found = True
                Exit For
            End If
        Next
        If Not found Then
            CType(CustomDocumentProperties, DocumentProperties).Add(aPropertyName, False, MsoDocProperties.msoPropertyTypeNumber, aValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Empty when the workbook has no aspect stored.
    ''' </summary>
    Friend Property AspectId As String
        Get
            Return GetStringPropertyValue(ASPECT_ID, "")
        End Get
        Set(ByVal value As String)
            ' The ribbon is updated right after the write so it shows the new aspect. None of the
            ' other setters here refresh it.
            SetStringPropertyValue(ASPECT_ID, value)
            UpdateRibbon()
        End Set
    End Property

    Friend Property AspectDescription As String
        Get
            Return GetStringPropertyValue(ASPECT_DESC, "")
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(ASPECT_DESC, value)
        End Set
    End Property

    Public Property TextReadTime As String
        Get
            Return GetStringPropertyValue(TEXT_READ_TIME, "")
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_READ_TIME, value)
        End Set
    End Property

    Public Property TextLogon As String
        Get
            ' A workbook not yet logged on from has none stored: the program text LON then.
            Return GetStringPropertyValue(TEXT_SAP_LOGON, Declaration.R3Text("LON"))
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_SAP_LOGON, value)
        End Set
    End Property

    Public Property TextSapInteractiveExcel As String
        Get
            Return GetStringPropertyValue(TEXT_SAP_INTERACTIVE_EXCEL, "")
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(TEXT_SAP_INTERACTIVE_EXCEL, value)
        End Set
    End Property

    ''' <summary>
    ''' The version text is stored as a string property and parsed on every read.
    ''' </summary>
    Friend Property TemplateVersion As System.Version
        Get
            Dim result As System.Version
            Dim versionText As String = GetStringPropertyValue(VERSION_ATTR, "")
            ' Parse needs two to four numeric parts: "2.1" gives 2.1, while "2", "abc" or an empty
            ' text throw. Any such failure falls back to the running add-in's own four-part
            ' version.
            Try
                result = System.Version.Parse(versionText)
            Catch ex As Exception
                result = New System.Version(My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
            End Try
            Return result
        End Get
        Set(ByVal value As System.Version)
            ' Version.ToString writes only the parts that were set, so a value like 2.1 reads back
            ' unchanged.
            SetStringPropertyValue(VERSION_ATTR, value.ToString())
        End Set
    End Property

    Friend Property F4Key As String
        Get
            ' When nothing is stored, the getter returns "h" without writing it to the workbook.
            Return GetStringPropertyValue(F4_KEY, "h")
        End Get
        Set(ByVal value As String)
            SetStringPropertyValue(F4_KEY, value)
        End Set
    End Property

    Public Property CanRefreshDataAutomatically As Boolean
        Get
            ' Automatic refresh is allowed unless the workbook explicitly stores False.
            Return GetBooleanPropertyValue(CAN_REFRESH_DATA_AUTOMATICALLY, True)
        End Get
        Set(ByVal value As Boolean)
            SetBooleanPropertyValue(CAN_REFRESH_DATA_AUTOMATICALLY, value)
        End Set
    End Property

    Friend Property ObjectNumber As Integer
        Get
            Return GetIntPropertyValue(OBJECT_NUMBER, 0)
        End Get
        Set(ByVal value As Integer)
            SetIntPropertyValue(OBJECT_NUMBER, value)
        End Set
    End Property

    Friend Property MessageModeSaveSet As SAPConsBase.MessageModeType
        Get
            ' The stored integer is cast to the enum with no range check, so an absent property
            ' gives the member with value 0 and an unknown number passes through as is.
            Return CType(GetIntPropertyValue(MESSAGE_MODE_SET, 0), SAPConsBase.MessageModeType)
        End Get
        Set(ByVal value As SAPConsBase.MessageModeType)
            SetIntPropertyValue(MESSAGE_MODE_SET, CInt(value))
        End Set
    End Property

    Friend Property MessageModeSaveGet As SAPConsBase.MessageModeType
        Get
            Return CType(GetIntPropertyValue(MESSAGE_MODE_GET, 0), SAPConsBase.MessageModeType)
        End Get
        Set(ByVal value As SAPConsBase.MessageModeType)
            SetIntPropertyValue(MESSAGE_MODE_GET, CInt(value))
        End Set
    End Property

    Friend Property MessageTypesToSave As SAPConsBase.MessageType
        Get
            ' Stored as a plain integer, so any combination of enum values survives the round trip
            ' through CInt and CType.
            Return CType(GetIntPropertyValue(MESSAGE_TYPES_TO_SAVE, 0), SAPConsBase.MessageType)
        End Get
        Set(ByVal value As SAPConsBase.MessageType)
            SetIntPropertyValue(MESSAGE_TYPES_TO_SAVE, CInt(value))
        End Set
    End Property

#End Region

#Region "Workbook start-up and shutdown"

    ''' <summary>
    ''' Created in Startup from the Excel application and disposed in Shutdown.
    ''' </summary>
    Private m_ExcelModeEditor As CExcelEditorModeEventPublisher

    Private Sub ThisWorkbook_Startup() Handles Me.Startup
        Try
            ' Installs a Windows Forms synchronization context on the startup thread, so code that
            ' captures SynchronizationContext.Current posts back to this thread.
            System.Threading.SynchronizationContext.SetSynchronizationContext(New System.Windows.Forms.WindowsFormsSynchronizationContext())

            ' Registered before anything else because the activate and deactivate handlers use
            ' IsHomeWorkbook to ignore every other workbook.
            Singleton.Instance.HomeWorkbook = Me.Application.ActiveWorkbook

            Try
                ' A logging setup failure is only shown to the user. Startup goes on so the add-in
                ' still loads.
                CLogManager.ConfigureInteractiveExcel()
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End Try

            m_Log.Info("--------------------------------------------------------------------------------.")
            m_Log.Info("Plugin is starting for workbook: " & FullNameURLEncoded)

            ' The helper must exist before the open handler runs on the next lines.
            m_SapHelper = New Main
            m_ExcelModeEditor = New CExcelEditorModeEventPublisher(Me.Application)

            ' With events disabled, the open handler is skipped, but the ribbon is still built and
            ' the customer macro still runs.
            If m_EventsDisabled = False Then
                Try
                    m_SapHelper.WorkbookOpenEventHandler(Me.Application.ActiveWorkbook)
                Catch exc As Exception
                    m_Log.Error("Application_WorkbookOpen", exc)
                    System.Windows.Forms.MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If

            BuildRibbon()

            Try
                ' Application.Run throws when the workbook has no such macro, so a missing or
                ' failing customer macro is only logged and never stops startup.
                Me.Application.Run(MACRO_CUSTOMER_AUTO_OPEN)
            Catch exc As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_auto_open'.", exc)
            End Try
        Catch exc As Exception
            m_Log.Error("ThisAddIn_Startup", exc)
            System.Windows.Forms.MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ThisWorkbook_Shutdown() Handles Me.Shutdown
        Try
            m_Log.Info("Plugin is finishing its work for workbook: " & FullNameURLEncoded)
            m_Log.Info("--------------------------------------------------------------------------------.")

            ' The SAP workbook is closed first, while the editor-mode publisher and logging are
            ' still in place for it.
            Globals.ThisWorkbook.CloseSapWorkbook()

            m_ExcelModeEditor.Dispose()

            ' Logging is reset last, after the steps that may still write to the log.
            CLogManager.ResetConfiguration()
        Catch exc As Exception
            m_Log.Error("ThisAddIn_Shutdown", exc)
            System.Windows.Forms.MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "WorkbookActivate/WorkbookDeactivate"

    Private Sub Application_WorkbookActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles ThisApplication.WorkbookActivate
        ' Workbook events fire for every open workbook, so this filter limits the work to the one
        ' registered at startup.
        If m_EventsDisabled = False AndAlso Singleton.Instance.IsHomeWorkbook(Wb) Then
            Try
                ' The ribbon is refreshed before the customer macro runs. A macro failure is
                ' logged only, while a ribbon failure is also shown to the user.
                UpdateRibbon()

                Try
                    Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_ACTIVATE_NAME)
                Catch exc As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_workbook_activate'.", exc)
                End Try
            Catch exc As Exception
                m_Log.Error("Application_WorkbookActivate", exc)
                System.Windows.Forms.MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub Application_WorkbookDeactivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles ThisApplication.WorkbookDeactivate
        If m_EventsDisabled = False AndAlso Singleton.Instance.IsHomeWorkbook(Wb) Then
            Try
                ' The inner Try only logs a failing customer macro. The outer one catches anything
                ' else and shows it.
                Try
                    Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_DEACTIVATE_NAME)
                Catch exc As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_workbook_deactivate'.", exc)
                End Try
            Catch exc As Exception
                m_Log.Error("Application_WorkbookDeactivate", exc)
                System.Windows.Forms.MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End If
    End Sub

#End Region

#Region "Ribbon Extensibility"

    ''' <summary>
    ''' Office calls this when it loads the ribbon. The manager wraps one SAPRibbon instance.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
        Return Globals.Factory.GetRibbonFactory().CreateRibbonManager(New Microsoft.Office.Tools.Ribbon.IRibbonExtension() {New SAPRibbon()})
    End Function

#End Region

End Class
