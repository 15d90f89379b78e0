' Stand-in for the VSTO ribbon framework (Microsoft.Office.Tools.Ribbon: IRibbonExtension, RibbonBase, RibbonFactory,
' RibbonManager, RibbonCollectionBase).
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools.Ribbon

    Public Interface IRibbonExtension
        ReadOnly Property Tabs As IList(Of RibbonTab)
    End Interface

    ''' <summary>Base of a designer ribbon: its tabs, made through the factory it was created with.</summary>
    Public Class RibbonBase
        Inherits System.ComponentModel.Component
        Implements IRibbonExtension

        Public Sub New(aFactory As RibbonFactory)
            If aFactory Is Nothing Then Throw New ArgumentNullException(NameOf(aFactory))
            Factory = aFactory
            Tabs = New List(Of RibbonTab)
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String = ""
        Public Property RibbonType As String = ""
        Public ReadOnly Property Tabs As IList(Of RibbonTab) Implements IRibbonExtension.Tabs
    End Class

    ''' <summary>What the workbook returns as its ribbon: the ribbons it was made from.</summary>
    Public NotInheritable Class RibbonManager
        Implements IRibbonExtensibility

        Friend Sub New(aRibbons As IRibbonExtension())
            Ribbons = New ReadOnlyCollection(Of IRibbonExtension)(aRibbons)
        End Sub

        Public ReadOnly Property Ribbons As IList(Of IRibbonExtension)
    End Class

    ''' <summary>Creates the ribbon controls and the ribbon manager of one workbook.</summary>
    Public NotInheritable Class RibbonFactory
        Friend Manager As RibbonManager

        ''' <summary>
        ''' In this stub, RibbonFactory is a class that only code in this assembly can create; in
        ''' VSTO, RibbonFactory is an interface that the runtime implements.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function

        Public Function CreateRibbonMenu() As RibbonMenu
            Return New RibbonMenu()
        End Function

        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator()
        End Function

        Public Function CreateRibbonCheckBox() As RibbonCheckBox
            Return New RibbonCheckBox()
        End Function

        Public Function CreateRibbonDropDown() As RibbonDropDown
            Return New RibbonDropDown()
        End Function

        Public Function CreateRibbonDropDownItem() As RibbonDropDownItem
            Return New RibbonDropDownItem()
        End Function

        Public Function CreateRibbonManager(ribbons As IRibbonExtension()) As IRibbonExtensibility
            Manager = New RibbonManager(ribbons)
            Return Manager
        End Function
    End Class

    ''' <summary>Base of Globals.Ribbons: finds the ribbons that the workbook's ribbon manager holds.</summary>
    Public Class RibbonCollectionBase
        Private ReadOnly m_Factory As RibbonFactory

        Public Sub New(aFactory As RibbonFactory)
            m_Factory = aFactory
        End Sub

        Protected Function GetRibbon(Of T As IRibbonExtension)() As T
            If m_Factory.Manager Is Nothing Then Return Nothing
            Return m_Factory.Manager.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

End Namespace
