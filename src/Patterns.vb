''' <summary>
''' Lists every way to take one cell from each of the nine rows where no later cell lies in an
''' earlier chosen cell's PeerMask, and stores each pattern as a BitMask copy in Items.
''' </summary>
Public Class Patterns
  Implements System.Collections.IEnumerable
  Public Items As New System.Collections.ArrayList
  Public Sub New(ByVal gd As Puzzle)
    AddRow(gd, 0, New BitMask(False), New BitMask(True))
  End Sub
  Private Sub AddRow(ByVal gd As Puzzle, ByVal rx As Integer, ByVal bmCombi As BitMask, ByVal bmAvail As BitMask)
    Dim t As Integer
    Dim cx As Integer
    For t = 0 To 8
      cx = rx * 9 + t
      If bmAvail(cx) Then
        bmCombi(cx) = True
        If rx = 8 Then
          ' bmCombi is shared across the recursion and is cleared again below, so a finished
          ' pattern must be copied.
          Items.Add(bmCombi.GetCopy)
        Else
          AddRow(gd, rx + 1, bmCombi, bmAvail.And(gd.Cells(cx).PeerMask.GetComplement))
        End If
        bmCombi(cx) = False
      End If
    Next
  End Sub
  Public ReadOnly Property Count() As Integer
    Get
      Return Items.Count
    End Get
  End Property
  Public Overloads Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return Items.GetEnumerator
  End Function
End Class
