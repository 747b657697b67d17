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
