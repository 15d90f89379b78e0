' Holds active sheet and matrix pairs for XmlSerializer, written as ActiveMatrix elements inside
' an ActiveMatrixes element.
Imports System.Xml.Serialization

<Serializable()> _
Public Class CActiveMatrixCollectionXml
    Private _ActiveMatrixes As New List(Of CActiveMatrixEntryXml)

    <XmlArray("ActiveMatrixes"), XmlArrayItem("ActiveMatrix", GetType(CActiveMatrixEntryXml))> _
    Public Property ActiveMatrixes() As List(Of CActiveMatrixEntryXml)
        Get
            Return _ActiveMatrixes
        End Get
        Set(ByVal value As List(Of CActiveMatrixEntryXml))
            ' Swaps the list reference, so a list obtained earlier is no longer the one
            ' serialized.
            _ActiveMatrixes = value
        End Set
    End Property
End Class
