' Splits one cage's cells by a sum group: cells that the group contains go to Innies and the rest
' to Outies, while Sum starts at the cage's StartSum.
Option Explicit
Option Strict

Public Class BorderCage
  Public SumGroup As SumGroup
  Public Cage As Cage
  Public Sum As Integer
  Public Innies As New CellCollection
  Public Outies As New CellCollection
  Public SelectInside As Boolean

  Public Sub New(ByVal sg As SumGroup, ByVal cg As Cage)
    Me.SumGroup = sg
    Me.Cage = cg
    Me.Sum = cg.StartSum
    Dim c As Cell
    For Each c In cg.Cells
      If sg.ContainsCell(c.Index) Then
        Me.Innies.Add(c)
      Else
        Me.Outies.Add(c)
      End If
    Next
  End Sub
End Class
