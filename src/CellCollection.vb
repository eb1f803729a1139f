Public Class CellCollection
  ' A collection of cells.
  Inherits CollectionBase

  '-------------------------------------------------------------------
  Sub New()
    ' Initialise the collection.
    MyBase.New()
  End Sub

  '-------------------------------------------------------------------
  Default Public ReadOnly Property Item(ByVal index As Integer) As Cell
    ' Indexing operator.
    Get
      Return CType(List.Item(index), Cell)
    End Get
  End Property

  '-------------------------------------------------------------------
  Sub Reset(ByVal ce As Cell)
    ' Empty the list and add a single cell.
    InnerList.Clear()
    ' A single cell is already in order, so no sort is needed here.
    InnerList.Add(ce)
  End Sub

  '-------------------------------------------------------------------
  Sub Add(ByVal ce As Cell)
    ' Add a new cell and sort the list.
    InnerList.Add(ce)
    ' Sorting after every add keeps First, Last and FirstEmpty in the order set by Cell's own
    ' comparison; ArrayList.Sort throws if Cell cannot be compared.
    InnerList.Sort()
  End Sub

  '----------------------------------------------------------------
  ReadOnly Property First() As Cell
    ' Return the first cell.
    Get
      ' An empty collection gives Nothing rather than an index error, so callers must check for
      ' it.
      If Count = 0 Then
        Return Nothing
      Else
        Return CType(InnerList(0), Cell)
      End If
    End Get
  End Property

  '----------------------------------------------------------------
  ReadOnly Property Last() As Cell
    ' Return the last cell.
    Get
      If Count = 0 Then
        Return Nothing
      Else
        Return CType(InnerList(Count - 1), Cell)
      End If
    End Get
  End Property

  '-------------------------------------------------------------------
  Function FirstEmpty() As Cell
    ' Return the first empty cell.
    Dim ce As Cell
    For Each ce In List
      ' A digit of 0 marks an empty cell, and the scan follows sorted order.
      If ce.Digit = 0 Then Return ce
    Next ce
    Return Nothing
  End Function

  '-------------------------------------------------------------------
  ReadOnly Property EmptyCount() As Integer
    ' Return the count of empty cells.
    Get
      Dim ce As Cell
      Dim count As Integer = 0
      For Each ce In List
        If ce.Digit = 0 Then count = count + 1
      Next ce
      Return count
    End Get
  End Property

  '-------------------------------------------------------------------
  ReadOnly Property PlacedSum() As Integer
    ' Return the sum of values that have been written.
    Get
      Dim ce As Cell
      Dim sum As Integer = 0
      For Each ce In List
        ' Empty cells hold 0 and add nothing, so cells 3, 0 and 5 give 8.
        sum = sum + ce.Digit
      Next ce
      Return sum
    End Get
  End Property

  '-------------------------------------------------------------------
  Sub Remove(ByVal ce As Cell)
    ' Remove one cell from the collection.
    List.Remove(ce)
  End Sub

End Class
