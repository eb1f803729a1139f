''' <summary>
''' Bundles a MoveType, cell index and digit; assignment copies it by value.
''' </summary>
Public Structure MoveEffect
    Public Type As MoveType
    Public CellIndex As Integer
    Public Digit As Integer
End Structure
