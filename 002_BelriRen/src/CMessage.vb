''' <summary>
''' Holds one message: its SAPConsBase message type, text and CellRef.
''' </summary>
Class CMessage
    Public MessageType As SAPConsBase.MessageType
    Public MessageText As String
    Public CellRef As String
End Class
