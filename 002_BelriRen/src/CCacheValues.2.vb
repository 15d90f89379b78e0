' Defines the XML shape of cached values: named text collections of id and description entries
' under TextCollections, plus attribute values under AttributeValues. Every list starts empty, so
' entries can be added to a new object directly.
Imports System.Xml.Serialization

<Serializable()> _
Public Class CCacheEntryXml
    Public Id As String
    Public Desc As String

End Class

<Serializable()> _
Public Class CCacheNamedCollectionXml
    Public Name As String
    <XmlArray("CacheEntries"), XmlArrayItem("CacheEntry", GetType(CCacheEntryXml))> _
    Public Collection As List(Of CCacheEntryXml) = New List(Of CCacheEntryXml)

End Class

<Serializable()> _
Public Class CCacheValuesXml
    <XmlArray("TextCollections"), XmlArrayItem("TextCollection", GetType(CCacheNamedCollectionXml))> _
    Public TextValues As List(Of CCacheNamedCollectionXml) = New List(Of CCacheNamedCollectionXml)
    <XmlArray("AttributeValues"), XmlArrayItem("AttributeValue", GetType(CCacheAttributeValueXml))> _
    Public AttributeValues As List(Of CCacheAttributeValueXml) = New List(Of CCacheAttributeValueXml)

End Class
