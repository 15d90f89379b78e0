' Wraps a list of backup matrix headers, serialized as MatrixHeader elements inside MatrixHeaders.
Imports System.Xml.Serialization

<Serializable()> _
Public Class CMatrixBackupHeaderCollectionXml

    <XmlArray("MatrixHeaders"), XmlArrayItem("MatrixHeader", GetType(CMatrixBackupHeaderXml))> _
    Public Property MatrixHeaders() As List(Of CMatrixBackupHeaderXml) = New List(Of CMatrixBackupHeaderXml)

End Class
