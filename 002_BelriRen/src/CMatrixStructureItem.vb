''' <summary>
''' One item of a matrix layout, identified by CharId and ValueId.
''' </summary>
Friend Class CMatrixStructureItem


    Public CharId As String
    Public ValueId As String
    Public ObjectId As Integer                                    ' Take care the property descendant is stored as integer and use at Characteristic level only 
    Public Direction As SAPConsBase.DirectionType = 0
    Public RangeSize As Integer

    ''' <summary>
    ''' ReadOnly fixes the list reference only; its contents can still change.
    ''' </summary>
    Public ReadOnly NewFormulas As New List(Of String)
    Public TopLeft As Integer
    Public KeyReference As Integer
    Public TextReference As Integer
    Public TextTypeKeyColumn As SAPConsBase.TextType
    Public TextTypeTextColumn As SAPConsBase.TextType
    Public CanIndentHierarchy As Boolean
    Public CanIndentText As Boolean
    Public LazyCompound As SAPConsBase.LazyCompoundType
    Public HasHierarchy As Boolean

End Class
