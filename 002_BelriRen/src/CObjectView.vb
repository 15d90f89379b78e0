Imports System.ComponentModel

''' <summary>
''' One row of a CBindingListView: wraps an item of the source list, passes its edits through
''' and reports its property changes to the view.
''' </summary>
Public Class CObjectView(Of T)
    Implements INotifyingEditableObject, INotifyPropertyChanged

    ''' <summary>
    ''' Set once in the constructor, so a row always stands for the same source item.
    ''' </summary>
    Private ReadOnly m_Object As T

    Public Event EditBegun As EventHandler Implements INotifyingEditableObject.EditBegun
    Public Event EditCancelled As EventHandler Implements INotifyingEditableObject.EditCancelled
    Public Event EditEnded As EventHandler Implements INotifyingEditableObject.EditEnded
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(ByVal aObject As T)
        m_Object = aObject
        ' Only items that implement INotifyPropertyChanged are listened to; a plain item raises no
        ' PropertyChanged through its row. The handler lets the item hold a reference to this row
        ' until Detach is called.
        Dim lNotifying As INotifyPropertyChanged = TryCast(aObject, INotifyPropertyChanged)
        If lNotifying IsNot Nothing Then
            AddHandler lNotifying.PropertyChanged, AddressOf ObjectPropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' The wrapped item of the source list.
    ''' </summary>
    Public ReadOnly Property [Object]() As T
        Get
            Return m_Object
        End Get
    End Property

    ''' <summary>
    ''' Undoes the subscription made in New; without it the source item keeps a reference to this
    ''' row and keeps forwarding its changes to it.
    ''' </summary>
    Friend Sub Detach()
        Dim lNotifying As INotifyPropertyChanged = TryCast(m_Object, INotifyPropertyChanged)
        If lNotifying IsNot Nothing Then
            RemoveHandler lNotifying.PropertyChanged, AddressOf ObjectPropertyChanged
        End If
    End Sub

    Private Sub ObjectPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' The event is raised again with the row as sender, so listeners see the row and not the
        ' item; the event args, with the property name, pass through unchanged.
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The item's own BeginEdit runs first when it supports IEditableObject; EditBegun is raised in
    ''' either case, so the view learns of the edit even for a plain item.
    ''' </summary>
    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        Dim lEditable As IEditableObject = TryCast(m_Object, IEditableObject)
        If lEditable IsNot Nothing Then lEditable.BeginEdit()
        RaiseEvent EditBegun(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Same order as BeginEdit: the item cancels first, then EditCancelled is raised whether or not
    ''' the item is editable.
    ''' </summary>
    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        Dim lEditable As IEditableObject = TryCast(m_Object, IEditableObject)
        If lEditable IsNot Nothing Then lEditable.CancelEdit()
        RaiseEvent EditCancelled(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The item commits first, then EditEnded is raised, so handlers see the committed state.
    ''' </summary>
    Public Sub EndEdit() Implements IEditableObject.EndEdit
        Dim lEditable As IEditableObject = TryCast(m_Object, IEditableObject)
        If lEditable IsNot Nothing Then lEditable.EndEdit()
        RaiseEvent EditEnded(Me, EventArgs.Empty)
    End Sub

    Public Overrides Function ToString() As String
        ' A Nothing item gives an empty string instead of a NullReferenceException.
        Return If(m_Object Is Nothing, String.Empty, m_Object.ToString())
    End Function

End Class
