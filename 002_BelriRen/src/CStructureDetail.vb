' Wraps one characteristic value of a CStructure as a CValue, keeping the structure, a
' characteristic id and that value together. The structure, id and value are fixed by the
' constructor. Only TypeName can be set afterwards.
Imports SAPConsBase


Friend Class CStructureDetail
    Inherits CValue

    ' fields:
    Private m_CharId As String

    ' construction
    Public Sub New(ByVal aStructure As CStructure, ByVal aCharId As String, ByVal aStructureValue As CStructure.CStructureCharValue)

        MyBase.New()
        Me.Structure = aStructure
        m_CharId = aCharId
        Me.StructureValue = aStructureValue

    End Sub

    ' properties:
    Public ReadOnly Property CharId As String
        Get
            Return m_CharId
        End Get
    End Property

    Public Property TypeName As String

    Public ReadOnly [Structure] As CStructure
    Public ReadOnly StructureValue As CStructure.CStructureCharValue

End Class
