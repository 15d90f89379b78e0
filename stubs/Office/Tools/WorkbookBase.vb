' Stand-in for the VSTO document host (Microsoft.Office.Tools.Excel: Factory, WorkbookBase) and for the runtime step that
' creates the workbook's startup class (HostItemRuntime).
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports XL = Microsoft.Office.Interop.Excel

Namespace Microsoft.Office.Tools.Excel

    ''' <summary>Creates the VSTO objects of one workbook customization.</summary>
    Public NotInheritable Class Factory
        Private ReadOnly m_RibbonFactory As New RibbonFactory()

        Friend Sub New()
        End Sub

        Public Function GetRibbonFactory() As RibbonFactory
            Return m_RibbonFactory
        End Function

        Public Function CreateActionsPane(hostItemProvider As Object, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String, containerComponent As Object) As ActionsPane
            Return New ActionsPane() With {.Name = identifier}
        End Function
    End Class

    ''' <summary>
    ''' The host item of a workbook: the workbook's members, the start-up and shut-down events and the data cache
    ''' of the class that derives from it.
    ''' </summary>
    Public Class WorkbookBase
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_Workbook As XL.Workbook
        Private ReadOnly m_DataHost As CachedDataHost
        Private m_InitCount As Integer

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        ''' <summary>serviceProvider must serve the Excel workbook (GetService(GetType(Workbook))).</summary>
        Public Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            If factory Is Nothing Then Throw New ArgumentNullException(NameOf(factory))
            m_Workbook = TryCast(serviceProvider?.GetService(GetType(XL.Workbook)), XL.Workbook)
            If m_Workbook Is Nothing Then Throw New ArgumentException("The service provider serves no workbook.", NameOf(serviceProvider))
            m_DataHost = New CachedDataHost(m_Workbook.CachedData, Me.GetType())
        End Sub

        Public ReadOnly Property InnerObject As XL.Workbook
            Get
                Return m_Workbook
            End Get
        End Property

        Public ReadOnly Property DataHost As ICachedDataProvider
            Get
                Return m_DataHost
            End Get
        End Property

#Region "Workbook members"

        Public ReadOnly Property Application As XL.Application
            Get
                Return m_Workbook.Application
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return m_Workbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveChart As XL.Chart
            Get
                Return m_Workbook.ActiveChart
            End Get
        End Property

        Public ReadOnly Property Charts As XL.Sheets
            Get
                Return m_Workbook.Charts
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return m_Workbook.CustomDocumentProperties
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return m_Workbook.FullName
            End Get
        End Property

        Public ReadOnly Property FullNameURLEncoded As String
            Get
                Return m_Workbook.FullNameURLEncoded
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_Workbook.Name
            End Get
        End Property

        Public ReadOnly Property Names As XL.Names
            Get
                Return m_Workbook.Names
            End Get
        End Property

        Public ReadOnly Property ProtectStructure As Boolean
            Get
                Return m_Workbook.ProtectStructure
            End Get
        End Property

        Public ReadOnly Property Worksheets As XL.Sheets
            Get
                Return m_Workbook.Worksheets
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return m_Workbook.Path
            End Get
        End Property

        Public ReadOnly Property Styles As XL.Styles
            Get
                Return m_Workbook.Styles
            End Get
        End Property

        Public ReadOnly Property Windows As XL.Windows
            Get
                Return m_Workbook.Windows
            End Get
        End Property

        Public Sub Save()
            m_Workbook.Save()
        End Sub

        Public Sub SaveCopyAs(Optional Filename As Object = Nothing)
            m_Workbook.SaveCopyAs(Filename)
        End Sub

        Public Sub PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing)
            m_Workbook.PrintOut(From, [To], Copies, Preview)
        End Sub

        Public Function PivotCaches() As XL.PivotCaches
            Return m_Workbook.PivotCaches()
        End Function

        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
            m_Workbook.Protect(Password, [Structure], Windows)
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            m_Workbook.Unprotect(Password)
        End Sub

        Public Sub Activate()
            m_Workbook.Activate()
        End Sub

#End Region

#Region "Host item life cycle"

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
            OnStartup()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Function GetAutomationObject() As Object
            Return Nothing
        End Function

        Protected Overridable Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            Return Nothing
        End Function

        ''' <summary>Called after the runtime has written the cached data (hook for the derived class).</summary>
        Protected Overridable Sub ProtectDocument()
        End Sub

        ''' <summary>Called before the runtime writes the cached data (hook for the derived class).</summary>
        Protected Overridable Sub UnprotectDocument()
        End Sub

        ''' <summary>Returns the workbook member named primaryCookie (e.g. "Application").</summary>
        Protected Function GetHostItem(Of T)(primaryType As Type, primaryCookie As String) As T
            ' This stub resolves primaryCookie as the name of a public property on the workbook
            ' object's type by reflection; the VSTO runtime resolves the cookie through its host
            ' item provider.
            Dim lMember As PropertyInfo = m_Workbook.GetType().GetProperty(primaryCookie, BindingFlags.Public Or BindingFlags.Instance)
            If lMember Is Nothing OrElse Not primaryType.IsAssignableFrom(lMember.PropertyType) Then
                Throw New ArgumentException("The workbook has no host item '" & primaryCookie & "' of type " & primaryType.Name & ".")
            End If
            Return CType(lMember.GetValue(m_Workbook), T)
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_InitCount += 1
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_InitCount = 0 Then Throw New InvalidOperationException("EndInit without BeginInit.")
            m_InitCount -= 1
        End Sub

        Friend Sub RunStartup(aRuntime As HostItemRuntime)
            Initialize()
            InitializeDataBindings()
            aRuntime.m_RibbonExtensibility = CreateRibbonExtensibilityObject()
            aRuntime.m_AutomationObject = GetAutomationObject()
            FinishInitialization()
            AddHandler m_Workbook.Application.WorkbookBeforeSave, AddressOf Me.OnWorkbookBeforeSave
        End Sub

        ''' <summary>Subscribed after the derived class's handlers, so the cache holds what they left before the file is written.</summary>
        Private Sub OnWorkbookBeforeSave(Wb As XL.Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
            If Wb Is m_Workbook AndAlso Not Cancel Then SaveCachedData()
        End Sub

        Friend Sub RunShutdown()
            RemoveHandler m_Workbook.Application.WorkbookBeforeSave, AddressOf Me.OnWorkbookBeforeSave
            OnShutdown()
            Dispose()
        End Sub

        ''' <summary>Writes the members marked Cached into the workbook's cached data, between the protection hooks.</summary>
        Friend Sub SaveCachedData()
            UnprotectDocument()
            Try
                m_DataHost.SaveCachedData(Me)
            Finally
                ProtectDocument()
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Plays the VSTO runtime for one workbook: creates the class marked StartupObject in the customization assembly
    ''' for the workbook, runs its start-up, keeps its ribbon and automation object, and shuts it down.
    ''' </summary>
    Public NotInheritable Class HostItemRuntime
        Implements IServiceProvider

        Private ReadOnly m_Workbook As XL.Workbook

        Private Sub New(aWorkbook As XL.Workbook)
            m_Workbook = aWorkbook
        End Sub

        Friend m_HostItem As WorkbookBase
        Friend m_RibbonExtensibility As IRibbonExtensibility
        Friend m_AutomationObject As Object

        Public ReadOnly Property HostItem As WorkbookBase
            Get
                Return m_HostItem
            End Get
        End Property

        ''' <summary>What CreateRibbonExtensibilityObject returned (a RibbonManager; its Ribbons hold the ribbon objects).</summary>
        Public ReadOnly Property RibbonExtensibility As IRibbonExtensibility
            Get
                Return m_RibbonExtensibility
            End Get
        End Property

        ''' <summary>What GetAutomationObject returned; the workbook's macros call it.</summary>
        Public ReadOnly Property AutomationObject As Object
            Get
                Return m_AutomationObject
            End Get
        End Property

        ''' <summary>The ribbons of the workbook (RibbonBase objects with their tabs).</summary>
        Public ReadOnly Property Ribbons As IList(Of IRibbonExtension)
            Get
                Dim lManager As RibbonManager = TryCast(RibbonExtensibility, RibbonManager)
                Return If(lManager Is Nothing, New List(Of IRibbonExtension), lManager.Ribbons)
            End Get
        End Property

        ''' <summary>
        ''' Creates the startup class of aAssembly for aWorkbook with a new Factory, runs Initialize, InitializeDataBindings,
        ''' CreateRibbonExtensibilityObject, GetAutomationObject and FinishInitialization (which raises Startup).
        ''' </summary>
        Public Shared Function Start(aAssembly As Assembly, aWorkbook As XL.Workbook) As HostItemRuntime
            If aWorkbook Is Nothing Then Throw New ArgumentNullException(NameOf(aWorkbook))
            Dim lType As Type = aAssembly.GetTypes().FirstOrDefault(Function(t) GetType(WorkbookBase).IsAssignableFrom(t) AndAlso t.IsDefined(GetType(StartupObjectAttribute), False))
            If lType Is Nothing Then Throw New InvalidOperationException("No class marked StartupObject in " & aAssembly.GetName().Name & ".")
            Dim lRuntime As New HostItemRuntime(aWorkbook)
            lRuntime.m_HostItem = CType(Activator.CreateInstance(lType, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {New Factory(), lRuntime}, Nothing), WorkbookBase)
            lRuntime.HostItem.RunStartup(lRuntime)
            Return lRuntime
        End Function

        ''' <summary>Runs OnShutdown (which raises Shutdown) and disposes the host item.</summary>
        Public Sub Shutdown()
            HostItem.RunShutdown()
            For Each lRibbon As IDisposable In Ribbons.OfType(Of IDisposable)()
                lRibbon.Dispose()
            Next
        End Sub

        Private Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType.IsInstanceOfType(m_Workbook), m_Workbook, Nothing)
        End Function
    End Class

End Namespace
