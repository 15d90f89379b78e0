''' <summary>
''' Pairs a sheet name with a matrix name as one XML-serializable record.
''' </summary>
<Serializable()> _
Public Class CActiveMatrixEntryXml
    Public SheetName As String
    Public MatrixName As String

End Class
