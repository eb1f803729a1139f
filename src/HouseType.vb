''' <summary>
''' Names four house kinds, valued from zero in the order declared.
''' </summary>
Public Enum HouseType
    Row
    Column
    Nonet
    Diagonal
End Enum
