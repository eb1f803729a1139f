' Typed list of BorderCage entries, each built from a sum group and a cage by Add.
Option Explicit
Option Strict

Public Class BorderCageCollection
  Inherits System.Collections.CollectionBase

  Public Sub New()
    MyBase.New()
  End Sub

  Public ReadOnly Property Item(ByVal index As Integer) As BorderCage
    Get
      Return CType(List(index), BorderCage)
    End Get
  End Property

  Public Sub Add(ByVal sg As SumGroup, ByVal cg As Cage)
    List.Add(New BorderCage(sg, cg))
  End Sub

  ''' <summary>
  ''' Adds up the placed sums of every cage's innies; PlacedOutieSum does the same for outies, and
  ''' an empty collection gives 0.
  ''' </summary>
  Public ReadOnly Property PlacedInnieSum() As Integer
    Get
      Dim i As Integer = 0
      Dim bc As BorderCage
      For Each bc In Me
        i += bc.Innies.PlacedSum
      Next
      Return i
    End Get
  End Property

  Public ReadOnly Property PlacedOutieSum() As Integer
    Get
      Dim i As Integer = 0
      Dim bc As BorderCage
      For Each bc In Me
        i += bc.Outies.PlacedSum
      Next
      Return i
    End Get
  End Property

End Class
