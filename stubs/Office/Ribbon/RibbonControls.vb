' Stand-in for the VSTO ribbon controls (Microsoft.Office.Tools.Ribbon: RibbonComponent, RibbonControl, RibbonTab,
' RibbonGroup, RibbonButton, RibbonMenu, RibbonDropDown, RibbonDropDownItem, RibbonCheckBox, RibbonSeparator).
Imports System.Collections.ObjectModel

Namespace Microsoft.Office.Tools.Ribbon

    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)

    Public Class RibbonControlEventArgs
        Inherits EventArgs

        Public Sub New(aControl As RibbonControl)
            Control = aControl
        End Sub

        Public ReadOnly Property Control As RibbonControl
    End Class

    ''' <summary>
    ''' Base of all ribbon parts. Changed is raised when a shown property or a child list changes,
    ''' except between SuspendLayout and ResumeLayout/PerformLayout.
    ''' </summary>
    Public MustInherit Class RibbonComponent
        Private m_Label As String = ""
        Private m_Visible As Boolean = True
        Private m_LayoutSuspended As Integer

        Public Event Changed As EventHandler

        Public Property Name As String = ""
        Public Property Tag As Object
        ''' <summary>
        ''' Parent is settable in this stub so that RibbonItems can link each child to its owner; in
        ''' VSTO, RibbonComponent.Parent is read-only.
        ''' </summary>
        Public Property Parent As RibbonComponent

        Public Property Label As String
            Get
                Return m_Label
            End Get
            Set(aValue As String)
                SetValue(m_Label, aValue)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(aValue As Boolean)
                SetValue(m_Visible, aValue)
            End Set
        End Property

        Public Sub SuspendLayout()
            m_LayoutSuspended += 1
        End Sub

        Public Sub ResumeLayout(Optional performLayout As Boolean = True)
            If m_LayoutSuspended > 0 Then m_LayoutSuspended -= 1
            If performLayout Then Me.PerformLayout()
        End Sub

        Public Sub PerformLayout()
            If m_LayoutSuspended = 0 Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Sub SetValue(Of T)(ByRef aField As T, aValue As T)
            If Not Equals(aField, aValue) Then
                aField = aValue
                PerformLayout()
            End If
        End Sub

        Protected Function NewItems(Of T As RibbonComponent)() As IList(Of T)
            Return New RibbonItems(Of T)(Me)
        End Function
    End Class

    ''' <summary>Child list of a ribbon part: sets the children's Parent and reports changes.</summary>
    Friend Class RibbonItems(Of T As RibbonComponent)
        Inherits Collection(Of T)

        Private ReadOnly m_Owner As RibbonComponent

        Public Sub New(aOwner As RibbonComponent)
            m_Owner = aOwner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))
            MyBase.InsertItem(index, item)
            item.Parent = m_Owner
            m_Owner.PerformLayout()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))
            Me(index).Parent = Nothing
            MyBase.SetItem(index, item)
            item.Parent = m_Owner
            m_Owner.PerformLayout()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
            m_Owner.PerformLayout()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each lItem As T In Me
                lItem.Parent = Nothing
            Next
            MyBase.ClearItems()
            m_Owner.PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent

        Private m_Enabled As Boolean = True
        Private m_Image As System.Drawing.Image

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(aValue As Boolean)
                SetValue(m_Enabled, aValue)
            End Set
        End Property

        Public Property Image As System.Drawing.Image
            Get
                Return m_Image
            End Get
            Set(aValue As System.Drawing.Image)
                SetValue(m_Image, aValue)
            End Set
        End Property

        Public Property ShowImage As Boolean
        Public Property ShowLabel As Boolean = True
        Public Property ScreenTip As String = ""
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent

        Public Sub New()
            Groups = NewItems(Of RibbonGroup)()
        End Sub

        Public ReadOnly Property Groups As IList(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent

        Public Sub New()
            Items = NewItems(Of RibbonControl)()
        End Sub

        Public ReadOnly Property Items As IList(Of RibbonControl)
    End Class

    Public Class RibbonSeparator
        Inherits RibbonControl
    End Class

    Public Class RibbonButton
        Inherits RibbonControl

        Public Event Click As RibbonControlEventHandler

        ''' <summary>Raises Click as a click of the user does (only when the button is enabled).</summary>
        Public Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonControl

        Private m_Checked As Boolean

        Public Event Click As RibbonControlEventHandler

        Public Property Checked As Boolean
            Get
                Return m_Checked
            End Get
            Set(aValue As Boolean)
                SetValue(m_Checked, aValue)
            End Set
        End Property

        ''' <summary>Toggles Checked and raises Click, as a click of the user does (only when enabled).</summary>
        Public Sub PerformClick()
            If Not Enabled Then Exit Sub
            Checked = Not Checked
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonMenu
        Inherits RibbonControl

        Public Sub New()
            Items = NewItems(Of RibbonControl)()
        End Sub

        Public ReadOnly Property Items As IList(Of RibbonControl)
        ''' <summary>
        ''' Dynamic is only stored in this stub, and Items can be changed whatever its value. In
        ''' VSTO, a menu's items can be changed at run time only when Dynamic is true.
        ''' </summary>
        Public Property Dynamic As Boolean
    End Class

    Public Class RibbonDropDownItem
        Inherits RibbonComponent
    End Class

    Public Class RibbonDropDown
        Inherits RibbonControl

        Private m_SelectedItem As RibbonDropDownItem

        Public Event SelectionChanged As RibbonControlEventHandler

        Public Sub New()
            Items = NewItems(Of RibbonDropDownItem)()
        End Sub

        Public ReadOnly Property Items As IList(Of RibbonDropDownItem)

        Public Property SelectedItem As RibbonDropDownItem
            Get
                If m_SelectedItem IsNot Nothing AndAlso Items.Contains(m_SelectedItem) Then Return m_SelectedItem
                Return If(Items.Count > 0, Items(0), Nothing)
            End Get
            Set(aValue As RibbonDropDownItem)
                If aValue IsNot Nothing AndAlso Not Items.Contains(aValue) Then Throw New ArgumentException("The item is not in the drop-down.")
                SetValue(m_SelectedItem, aValue)
            End Set
        End Property

        ''' <summary>Selects the item and raises SelectionChanged, as a choice of the user does.</summary>
        Public Sub PerformSelect(aItem As RibbonDropDownItem)
            If Not Enabled Then Exit Sub
            SelectedItem = aItem
            RaiseEvent SelectionChanged(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

End Namespace
