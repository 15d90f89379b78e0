' Stand-in for Excel's part in starting a workbook customization: a new Excel application, the workbook (new or read from
' a file), the macro module, and the VSTO runtime's start of the StartupObject class. No window (see CMainForm).
Imports System.Reflection
Imports Microsoft.Office.Tools.Excel

''' <summary>Starts the workbook customization in a new stand-in Excel application.</summary>
Public NotInheritable Class HostLoader

    ''' <summary>The customization assembly whose class marked StartupObject the runtime creates.</summary>
    Public Const CustomizationAssembly As String = "BelriRen"

    Private Sub New()
    End Sub

    ''' <summary>Opens aFile (or adds a new workbook), creates ThisWorkbook and runs its start-up and ribbon.</summary>
    ''' <param name="aMacros">The workbook's own macro module (its macros beside the SAP functions); a plain one by default.</param>
    Public Shared Function Start(Optional aFile As String = Nothing, Optional aMacros As CMacroModule = Nothing) As HostSession
        Dim lApplication As New Excel.Application()
        Dim lMacros As CMacroModule = If(aMacros, New CMacroModule())
        lApplication.MacroModule = lMacros
        Dim lWorkbook As Excel.Workbook = If(String.IsNullOrEmpty(aFile), lApplication.Workbooks.Add(), lApplication.Workbooks.Open(aFile))
        ' The customization's document holds the list of the key cells' F4 validation beside the macro SAPF4Help.
        If String.IsNullOrEmpty(aFile) Then lWorkbook.Names.Add("SAPFuncF4Help", "=SAPF4Help()", True)
        Dim lRuntime As HostItemRuntime = HostItemRuntime.Start(Assembly.Load(CustomizationAssembly), lWorkbook)
        lMacros.AutomationObject = lRuntime.AutomationObject
        lWorkbook.RaiseActivate()
        Return New HostSession(lApplication, lWorkbook, lRuntime)
    End Function
End Class

''' <summary>One started workbook: the Excel objects, the host item (ThisWorkbook), its ribbons and automation object.</summary>
Public NotInheritable Class HostSession

    Friend Sub New(aApplication As Excel.Application, aWorkbook As Excel.Workbook, aRuntime As HostItemRuntime)
        Application = aApplication
        Workbook = aWorkbook
        Runtime = aRuntime
    End Sub

    Public ReadOnly Property Application As Excel.Application
    Public ReadOnly Property Workbook As Excel.Workbook
    Public ReadOnly Property Runtime As HostItemRuntime

    ''' <summary>The instance of the class marked StartupObject (ThisWorkbook).</summary>
    Public ReadOnly Property HostItem As WorkbookBase
        Get
            Return Runtime.HostItem
        End Get
    End Property

    ''' <summary>What GetAutomationObject returned; the macros and the macro box call it.</summary>
    Public ReadOnly Property AutomationObject As Object
        Get
            Return Runtime.AutomationObject
        End Get
    End Property

    ''' <summary>The ribbons that CreateRibbonExtensibilityObject returned.</summary>
    Public ReadOnly Property Ribbons As IList(Of IRibbonExtension)
        Get
            Return Runtime.Ribbons
        End Get
    End Property

    ''' <summary>Calls a public member of the automation object by name, as a macro of the workbook does.</summary>
    Public Function RunMacro(aName As String, ParamArray aArgs() As Object) As Object
        If AutomationObject Is Nothing Then Throw New InvalidOperationException("The workbook has no automation object.")
        Return CallByName(AutomationObject, aName, CallType.Method, aArgs)
    End Function

    ''' <summary>Closes the workbook (BeforeClose may cancel it) and then shuts the host item down (Shutdown).</summary>
    ''' <returns>False when BeforeClose cancelled the close.</returns>
    Public Function Close() As Boolean
        Workbook.Close()
        If Application.Workbooks.Cast(Of Excel.Workbook)().Contains(Workbook) Then Return False
        Runtime.Shutdown()
        Return True
    End Function
End Class
