' Stands in for the enums of the maker's SAPConsBase library (member names as the built files use them).
Namespace SAPConsBase
    Public Enum TextType
        None = 0
        Any
        BO_TEXT_LONG
        BO_TEXT_MEDIUM
        [Char]
        Characteristic
        CharacteristicLong
        CharacteristicValue
        CharacteristicsText
        Comparison
        [Default]
        Description
        Key = None
        [Long] = 13
        LongText
        Medium
        NODE_CHARNAM
        Normal
        Selection
        [Short]
        TEXT_40
        Technical
        ValueId
        Notext = None
        ttNone = None
    End Enum
    <Flags> Public Enum TextTypes
        None = 0
        [Short] = 1
        Medium = 2
        [Long] = 4
    End Enum
    Public Enum UsageType
        CharacteristicValues = 0
        HierarchyNodes = 1
        HierarchySets = 2
        ContextDependentAttributes = 3
        None
        Attribute
        CHAR_VALUE
        FICO
        Hierarchy
        Read
        SET_values
        [Set]
        SimpleValue
        SingleValue
        ValueSet
        Values
        RngRF = Attribute
    End Enum
    Public Enum MessageType
        Quiet
        Displayed
        Any
        Inform
        Warn
        ErrorMessage
        Congestion
        Warning
        Fatal
        Successfull
        All
    End Enum
    Public Enum MessageModeType
        ID0
        ID1
        ID2
        ID3
        [Stop]
    End Enum
    Public Enum SignHandlingType
        AsIs = 0
        Plus = 1
        Minus = 2
        Keep = AsIs
        Reverse = Plus
        ReverseIfNegative = Plus
        Invert = Minus
    End Enum
    <Flags> Public Enum UpdateModeType
        ValueUpdate = 1
    End Enum
    ''' <summary>Numbered from the callers: frmValue parses the lazy box's CheckState (0, 1, 2) into it, frmTraceSource
    ''' reads bit 1 (lazy: the compound key is not written in full) and bit 8 (formatted); CSapRange.F4Help hides the lazy
    ''' box above LazyPossibleHry (only Hide, which frmValue writes for a hidden box, lies there), disables it below
    ''' LazyPossibleCompound (the flags of ordinary formulas) and checks it while no LazyPossible bit is set.</summary>
    <Flags> Public Enum LazyCompoundType
        [Default] = 0
        lcLazy = 1
        CompoundOnly = 2
        Aggrid = 4
        Formatted = 8
        Standard = 16
        Hierarchy = 32
        NodeLazy = 64
        LazyRequested = 128
        LazyPossibleCompound = 256
        LazyPossibleHry = 512
        LazyPossible = LazyPossibleCompound Or LazyPossibleHry
        Hide = 1024
        lcFromSelection = Hierarchy
        lcShortcutsOnly = Hide
    End Enum
    Public Enum DirectionType
        None = 0
        DIR_INPUT
        Display
        Hidden
        Horizontal
        Left
        Multi
        Upper
        Vertical
    End Enum
    Public Enum MatrixModeType
        Initial
        Loaded
        Requested
        Update
        [Error]
        [ReadOnly]
        BorderMode
        CellReading
        Initialization = Initial
        eInsert = Initial
        Edit = Loaded
        eModify = Loaded
    End Enum
    Public Enum SetDataResultType
        AllVectorsUpLoaded
        AllVectorsTested
        PartialUpload
        PartialUploadWithErrors
        TestRunFaulty
        MissingRequiredChar
    End Enum
    Public Enum ObjectType
        ChaObjectType
        CharacteristicsValues
        Hierarchies
        otHierarchy
        Hierarchy
        Attribute
        Node
    End Enum
    Public Enum LogonType
        R3
        Access
        File
    End Enum
    Public Enum LogonSubtype
        Standard
        LoadBalancing
        R3
        R3Logon
    End Enum
End Namespace
