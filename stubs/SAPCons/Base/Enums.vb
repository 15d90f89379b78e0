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
    <Flags> Public Enum LazyCompoundType
        Aggrid = 1
        CompoundOnly = 2
        [Default] = 4
        Formatted = 8
        Hide = 16
        Hierarchy = 32
        LazyPossible = 64
        LazyPossibleCompound = 128
        LazyPossibleHry = 256
        LazyRequested = 512
        NodeLazy = 1024
        Standard = 2048
        lcFromSelection = Hierarchy
        lcLazy = 8192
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
