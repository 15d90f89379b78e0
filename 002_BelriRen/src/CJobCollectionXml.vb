''' <summary>
''' The saved form of the job collection.
''' </summary>
<Serializable()> _
Public Class CJobCollectionXml

End Class
