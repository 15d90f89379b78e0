''' <summary>
''' One sort line of a dynamic structure: a characteristic and its values in the order they are listed.
''' </summary>
Friend Class CSortDef
    Public Property CharId As String
    Public ReadOnly Property ValueIds As New List(Of String)

    Public Sub New(ByVal aCharId As String)
        CharId = aCharId
    End Sub

End Class
