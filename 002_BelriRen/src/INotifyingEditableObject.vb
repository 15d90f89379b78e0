' Adds edit-begun, edit-cancelled and edit-ended events to the IEditableObject contract.
Imports System.ComponentModel

Public Interface INotifyingEditableObject
    Inherits IEditableObject

    Event EditBegun As EventHandler
    Event EditCancelled As EventHandler
    Event EditEnded As EventHandler

End Interface
