''' <summary>
''' Stores Cage objects in the base list and returns each one by index, cast back to Cage.
''' </summary>
Public Class CageCollection
    Inherits CollectionBase

    Public Overloads Sub Add(ByVal cg As Cage)
        List.Add(cg)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Cage
        Get
            Return CType(List(index), Cage)
        End Get
    End Property
End Class
