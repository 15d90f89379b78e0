' Describes sheet structures for XML persistence: a collection of structures, each tied to a sheet
' and to assigned matrix names, with flags and a list of characteristics whose values carry an
' object type, compound value, value and sub-value.
Imports SAPConsBase
Imports System.Xml.Serialization

<Serializable()> _
Public Class CStructureCharValueXml
    ''' <summary>
    ''' The attribute and the initializer agree, so ChaObjectType is omitted on writing and restored
    ''' on reading when the element is absent.
    ''' </summary>
    <ComponentModel.DefaultValue(ObjectType.ChaObjectType)> _
    Public ObjectType As ObjectType = ObjectType.ChaObjectType
    Public CompoundCharVal As String
    Public Value As String
    Public SubValue As String

End Class

<Serializable()> _
Public Class CStructureCharXml
    Public CharId As String
    <XmlArray("Values"), XmlArrayItem("Value", GetType(CStructureCharValueXml))> _
    Public ReadOnly Values As New List(Of CStructureCharValueXml)

End Class

<Serializable()> _
Public Class CStructureXml
    ''' <summary>
    ''' An ObjectId of 0 is left out of the XML.
    ''' </summary>
    <ComponentModel.DefaultValue(0)> _
    Public ObjectId As Integer
    Public SheetName As String
    <XmlArray("AssignedMatrixNames"), XmlArrayItem("AssignedMatrixName", GetType(String))> _
    Public AssignedMatrixNames As New List(Of String)
    <ComponentModel.DefaultValue(False)> _
    Public IsDynamic As Boolean
    <ComponentModel.DefaultValue(ObjectDeleteType.Keep)> _
    Public DeleteMode As ObjectDeleteType
    <ComponentModel.DefaultValue(False)> _
    Public HasColor As Boolean
    <XmlArray("Chars"), XmlArrayItem("Char", GetType(CStructureCharXml))> _
    Public Chars As New List(Of CStructureCharXml)
End Class

<Serializable()> _
Public Class CStructureCollectionXml
    <XmlArray("Structures"), XmlArrayItem("Structure", GetType(CStructureXml))> _
    Public Structures As New List(Of CStructureXml)

End Class
