''' <summary>
''' determines the type for a complete deletion of the structure
''' </summary>
<Serializable> _
Public Enum ObjectDeleteType
    ''' <summary>
    ''' Serialized by number, so keep these explicit values unchanged.
    ''' </summary>
    [Default] = 0
    [Object] = 1
    [Structure] = 2
    [Matrix] = 3
    [Line] = 4
    Keep = 5
End Enum

''' <summary>
''' The different types of MatrixHeaderUndo
''' </summary>
<Serializable> _
Public Enum MatrixHeaderUndoType
    ''' <summary>
    ''' Values follow declaration order; add new members only at the end.
    ''' </summary>
    Usual
    Delete
    Metadata
    Names
    Released
    None
End Enum
