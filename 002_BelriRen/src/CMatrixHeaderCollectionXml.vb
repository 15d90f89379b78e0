''' <summary>
''' XML-serializable container that holds stored matrix headers as a MatrixHeaders array of
''' MatrixHeader elements, starting empty.
''' </summary>
<Serializable()> _
Public Class CMatrixHeaderCollectionXml
    <Xml.Serialization.XmlArray("MatrixHeaders"), Xml.Serialization.XmlArrayItem("MatrixHeader", GetType(CMatrixHeaderXml))> _
    Public Property MatrixHeaders As Collections.Generic.List(Of CMatrixHeaderXml)

    Public Sub New()
        MatrixHeaders = New Collections.Generic.List(Of CMatrixHeaderXml)
    End Sub

End Class
