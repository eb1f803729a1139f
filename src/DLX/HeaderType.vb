' Lists eight header kinds, numbered implicitly from zero in declared order.
Namespace DLX
Public Enum HeaderType
    Root
    Cell
    Row
    Col
    Nonet
    Diag
    Cage
    Word
End Enum
End Namespace
