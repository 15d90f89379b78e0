Imports System.ComponentModel

''' <summary>
''' A filtered view of a list for data binding. The rows are CObjectView items that wrap the
''' source items; the grid columns bind to the properties of T. A source that is an IBindingList
''' keeps the view up to date when items are added or removed.
''' </summary>
Public Class CBindingListView(Of T)
    Inherits BindingList(Of CObjectView(Of T))
    Implements ITypedList

    ''' <summary>
    ''' The list the rows are built from; Refresh walks it in its own order, so the rows keep the
    ''' source order minus the filtered-out items.
    ''' </summary>
    Private ReadOnly m_Source As IList(Of T)
    ''' <summary>
    ''' Nothing means no filter, so every source item gets a row.
    ''' </summary>
    Private m_Filter As Predicate(Of T)
    ''' <summary>
    ''' These descriptors are built once in the constructor and handed out for the top-level list by
    ''' GetItemProperties.
    ''' </summary>
    Private ReadOnly m_Properties As PropertyDescriptorCollection

    Public Sub New(ByVal aSource As IList(Of T))
        If aSource Is Nothing Then
            Throw New ArgumentNullException("aSource", "Parameter aSource is nothing.")
        End If
        m_Source = aSource
        Dim lProperties As New List(Of PropertyDescriptor)
        For Each lProperty As PropertyDescriptor In TypeDescriptor.GetProperties(GetType(T))
            ' Each property of T is wrapped so that the grid, whose rows are CObjectView items,
            ' still reads and writes the values of the wrapped T items.
            lProperties.Add(New CViewPropertyDescriptor(lProperty))
        Next
        m_Properties = New PropertyDescriptorCollection(lProperties.ToArray(), True)
        ' Only an IBindingList source raises ListChanged; with any other IList the view changes
        ' only when Refresh or ApplyFilter is called.
        Dim lBindingList As IBindingList = TryCast(aSource, IBindingList)
        If lBindingList IsNot Nothing Then
            AddHandler lBindingList.ListChanged, AddressOf SourceListChanged
        End If
        ' Fills the rows for the first time, using no filter.
        Refresh()
    End Sub

    ''' <summary>
    ''' Shows only the source items for which aFilter returns True; Nothing shows all.
    ''' </summary>
    Public Sub ApplyFilter(ByVal aFilter As Predicate(Of T))
        m_Filter = aFilter
        Refresh()
    End Sub

    Public Sub ApplyFilter(ByVal aFilter As IItemFilter(Of T))
        ' An IItemFilter is adapted to a Predicate through its Include method, and a Nothing
        ' filter is passed on as Nothing so that every item is shown again.
        ApplyFilter(If(aFilter Is Nothing, Nothing, New Predicate(Of T)(AddressOf aFilter.Include)))
    End Sub

    ''' <summary>
    ''' Builds the rows again from the source and the current filter.
    ''' </summary>
    Public Sub Refresh()
        ' Per-item ListChanged events are switched off while rebuilding, so bound controls get one
        ' reset at the end instead of one event per cleared or added row.
        RaiseListChangedEvents = False
        Try
            For Each lView As CObjectView(Of T) In Me
                ' Detach is called on each old row before ClearItems drops it from the list.
                lView.Detach()
            Next
            ClearItems()
            For Each lItem As T In m_Source
                ' OrElse short-circuits, so the predicate is never called while no filter is set.
                If m_Filter Is Nothing OrElse m_Filter(lItem) Then
                    Add(New CObjectView(Of T)(lItem))
                End If
            Next
        Finally
            ' Restored in Finally, so an exception thrown by the filter does not leave change
            ' events switched off.
            RaiseListChangedEvents = True
        End Try
        ' Raised only after events are back on; this single reset is the only notification the
        ' rebuild sends.
        ResetBindings()
    End Sub

    Private Sub SourceListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        ' ItemChanged does not rebuild the view, so a changed item stays in or out of the view by
        ' the old filter result until the next Refresh. Adds, deletes, moves and resets rebuild
        ' every row.
        If e.ListChangedType <> ListChangedType.ItemChanged Then
            Refresh()
        End If
    End Sub

    Public Function GetItemProperties(ByVal listAccessors() As PropertyDescriptor) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        If listAccessors Is Nothing OrElse listAccessors.Length = 0 Then
            Return m_Properties
        End If
        ' For a nested list the descriptors come from the last accessor's property type and are
        ' not wrapped.
        Return ListBindingHelper.GetListItemProperties(listAccessors(listAccessors.Length - 1).PropertyType)
    End Function

    Public Function GetListName(ByVal listAccessors() As PropertyDescriptor) As String Implements ITypedList.GetListName
        Return GetType(T).Name
    End Function

    ''' <summary>
    ''' A property of T, read and written through the CObjectView row.
    ''' </summary>
    Private Class CViewPropertyDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly m_Inner As PropertyDescriptor

        Public Sub New(ByVal aInner As PropertyDescriptor)
            MyBase.New(aInner)
            m_Inner = aInner
        End Sub

        Private Shared Function Unwrap(ByVal aComponent As Object) As Object
            Dim lView As CObjectView(Of T) = TryCast(aComponent, CObjectView(Of T))
            ' A CObjectView row yields the T item it wraps. Any other component is passed through
            ' unchanged, so the descriptor also works on plain T items.
            Return If(lView Is Nothing, aComponent, lView.Object)
        End Function

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                ' Reports the row type rather than T, so binding applies the descriptor to
                ' CObjectView rows.
                Return GetType(CObjectView(Of T))
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return m_Inner.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return m_Inner.PropertyType
            End Get
        End Property

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return m_Inner.CanResetValue(Unwrap(component))
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return m_Inner.GetValue(Unwrap(component))
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
            m_Inner.ResetValue(Unwrap(component))
        End Sub

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            m_Inner.SetValue(Unwrap(component), value)
            ' The change is reported on the row, not on the unwrapped item, so listeners on the
            ' view row are notified.
            OnValueChanged(component, EventArgs.Empty)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return m_Inner.ShouldSerializeValue(Unwrap(component))
        End Function
    End Class

End Class
