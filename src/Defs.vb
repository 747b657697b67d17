Public Enum Direction
    Up
    Down
    Left
    Right
End Enum
''' <summary>
''' Unknown comes first, so new or unset values default to it.
''' </summary>
Public Enum PairStatus
    Unknown
    Joined
    Separated
End Enum
''' <summary>
''' What a hint marks on a cell or pair. None comes first, so a cleared HintSet is 0.
''' </summary>
Public Enum HintTarget
    None
    Source
    Peer
    Removed
End Enum
