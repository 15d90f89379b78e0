' Holds an overall message type and text, plus a list of detailed messages.
Imports SAPConsBase

Class CHeaderMessage

    Public MessageType As MessageType = MessageType.Successfull
    Public MessageText As String = String.Empty
    Public ReadOnly Messages As ICollection(Of CMessage) = New List(Of CMessage)

End Class
