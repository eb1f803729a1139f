''' <summary>
''' Four move kinds, implicitly numbered zero to three in declared order.
''' </summary>
Public Enum MoveType
    Eliminate
    Available
    PlaceDigit
    ClearDigit
End Enum
