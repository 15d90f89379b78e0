Imports SAPConsBase
Imports System.Xml.Serialization

''' <summary>
''' The saved form of one pivot characteristic (frmPivot.CPivotChar).
''' </summary>
<Serializable()> _
Public Class CPivotTableCharXml
    Public Property CharId As String
    Public Property UsageType As UsageType
    Public Property ValueDesc As String

    ''' <summary>
    ''' XmlArray and XmlArrayItem set the element names: an ObjectIDs element wraps one ObjectID
    ''' element per string. PivotTableValues below follows the same pattern.
    ''' </summary>
    <XmlArray("ObjectIDs"), XmlArrayItem("ObjectID", GetType(String))> _
    Public ReadOnly Property ObjectIDs As New List(Of String)

    <XmlArray("PivotTableValues"), XmlArrayItem("PivotTableValue", GetType(CPivotTableValueXml))> _
    Public ReadOnly Property PivotTableValues As New List(Of CPivotTableValueXml)

End Class
