''' <summary>
''' The saved form of one cached attribute value (CCacheValues.CAttributeEntry).
''' </summary>
<Serializable()> _
Public Class CCacheAttributeValueXml
    Public AspectId As String
    Public CharId As String
    Public ValueId As String
    Public AttributeId As String
    Public AttributeValue As String

End Class
