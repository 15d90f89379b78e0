''' <summary>
''' Serializable menu command codes fixed at 0 to 7, plus three pivot actions numbered implicitly
''' from 0.
''' </summary>
<Serializable> _
Friend Enum ContextMenuCommand
    Notext = 0
    ShortText = 1
    MediumText = 2
    LongText = 3
    HryIntendYes = 4
    HryIntendNo = 5
    HryForSelectionYes = 6
    HryForSelectionNo = 7
End Enum

Friend Enum PivotAction
    Refresh
    Change
    Delete
End Enum
