''' <summary>
''' Pairs a matrix header with its header message for an upload. Both are passed once to the
''' constructor and exposed only through read-only properties.
''' </summary>
Friend Class CUploadMatrixInfo

    Public Sub New(ByVal aMatrixHeader As CMatrixHeader, ByVal aHeaderMessage As CHeaderMessage)
        m_MatrixHeader = aMatrixHeader
        m_HeaderMessage = aHeaderMessage
    End Sub

    Private ReadOnly m_MatrixHeader As CMatrixHeader
    Public ReadOnly Property MatrixHeader() As CMatrixHeader
        Get
            Return m_MatrixHeader
        End Get
    End Property

    Private ReadOnly m_HeaderMessage As CHeaderMessage
    Public ReadOnly Property HeaderMessage() As CHeaderMessage
        Get
            Return m_HeaderMessage
        End Get
    End Property

End Class
