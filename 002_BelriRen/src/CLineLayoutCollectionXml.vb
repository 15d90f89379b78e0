' Stores row and column measurements per sheet for XML persistence. Each CLineLayoutEntryXml ties
' a sheet name to an ordered list of doubles. The collection keeps two separate lists, one
' serialized under RowLayouts and one under ColumnLayouts, so the same sheet can appear in both.
Imports System.Xml.Serialization

<Serializable()> _
Public Class CLineLayoutEntryXml
    Public SheetName As String
    Public Values As New List(Of Double)

End Class

<Serializable()> _
Public Class CLineLayoutCollectionXml
    Private _RowLayouts As New List(Of CLineLayoutEntryXml)
    Private _ColumnLayouts As New List(Of CLineLayoutEntryXml)

    <XmlArray("RowLayouts"), XmlArrayItem("RowLayout", GetType(CLineLayoutEntryXml))> _
    Public Property RowLayouts() As List(Of CLineLayoutEntryXml)
        Get
            Return _RowLayouts
        End Get
        Set(ByVal value As List(Of CLineLayoutEntryXml))
            _RowLayouts = value
        End Set
    End Property

    <XmlArray("ColumnLayouts"), XmlArrayItem("ColumnLayout", GetType(CLineLayoutEntryXml))> _
    Public Property ColumnLayouts() As List(Of CLineLayoutEntryXml)
        Get
            Return _ColumnLayouts
        End Get
        Set(ByVal value As List(Of CLineLayoutEntryXml))
            _ColumnLayouts = value
        End Set
    End Property

End Class
