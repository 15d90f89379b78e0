''' <summary>
''' What the right-clicked range is; a context menu entry is shown when its tag shares a flag with it.
''' </summary>
<Flags()> _
Friend Enum ContextOptions
    [Nothing] = 0
    NotLogged = 1
    MultiRowMultiCol = 2
    NormalCell = 4
    NormalRange = 8
    OneDimRange = 16
    RangeIntersectingMatrix = 32
    MatrixCell = 64
    Compound = 128
    Hierarchy = 256
    [Structure] = 512
    Locked = 1024
End Enum
