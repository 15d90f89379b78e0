''' <summary>
''' Records a lock's release time, user, database, comment and optional password for XML.
''' </summary>
<Serializable()> _
Public Class CLockInfoXml
    Public Released As DateTime
    Public User As String
    Public Database As String
    Public Comment As String
    <ComponentModel.DefaultValue(CStr(Nothing))> _
    Public Password As String

End Class
