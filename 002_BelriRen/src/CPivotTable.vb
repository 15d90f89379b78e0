' Describes pivot tables for XML persistence. CPivotTableCollectionXml holds the tables,
' serialized as PivotTable elements. Each CPivotTableXml carries a name, a sign-handling setting,
' an aspect id and its characteristics as PivotChar elements. CPivotTableValueXml is a separate id
' and description pair exposed through properties.
Imports SAPConsBase
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable()> _
Public Class CPivotTableValueXml
    Private _ValueID As String
    Private _ValueDesc As String

    Public Property ValueID() As String
        Get
            Return _ValueID
        End Get
        Set(ByVal value As String)
            _ValueID = value
        End Set
    End Property

    Public Property ValueDesc() As String
        Get
            Return _ValueDesc
        End Get
        Set(ByVal value As String)
            _ValueDesc = value
        End Set
    End Property

End Class

<Serializable()> _
Public Class CPivotTableCollectionXml
    Private _PivotTables As New List(Of CPivotTableXml)

    <XmlArray("PivotTables"), XmlArrayItem("PivotTable", GetType(CPivotTableXml))> _
    Public Property PivotTables() As List(Of CPivotTableXml)
        Get
            Return _PivotTables
        End Get
        Set(ByVal value As List(Of CPivotTableXml))
            _PivotTables = value
        End Set
    End Property
End Class

<Serializable()> _
Public Class CPivotTableXml
    Private _Name As String
    Private _SignHandling As SignHandlingType
    Private _AspectId As String
    ''' <summary>
    ''' Starts empty, so characteristics can be added without assigning a list first.
    ''' </summary>
    Private _PivotChars As New List(Of CPivotTableCharXml)

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer omits SignHandling when it equals 0, and on reading a missing element leaves
    ''' the backing field at its zero default.
    ''' </summary>
    <DefaultValue(0)> _
    Public Property SignHandling() As SignHandlingType
        Get
            Return _SignHandling
        End Get
        Set(ByVal value As SignHandlingType)
            _SignHandling = value
        End Set
    End Property

    Public Property AspectId() As String
        Get
            Return _AspectId
        End Get
        Set(ByVal value As String)
            _AspectId = value
        End Set
    End Property

    <XmlArray("PivotChars"), XmlArrayItem("PivotChar", GetType(CPivotTableCharXml))> _
    Public Property PivotChars() As List(Of CPivotTableCharXml)
        Get
            Return _PivotChars
        End Get
        Set(ByVal value As List(Of CPivotTableCharXml))
            ' Replaces the list reference, so a list obtained earlier is no longer the one
            ' serialized.
            _PivotChars = value
        End Set
    End Property

End Class
