''' <summary>
''' Keeps player actions as Move objects on undo and redo stacks and replays them against the
''' puzzle. LatestMove reuses the top undo move until ForceNew is set by construction, Reset, Undo
''' or Redo, so effects recorded in between group into one move. Starting a new move clears the redo
''' history. Undo and Redo apply a move and shift it to the other stack.
''' </summary>
Public Class Moves
  Private UndoStack As New ArrayList
  Private RedoStack As New ArrayList
  Private Puzzle As Puzzle
  Public ForceNew As Boolean
  Public Sub New(ByVal p As Puzzle)
    Me.Puzzle = p
    ForceNew = True
  End Sub
  Public ReadOnly Property CanUndo() As Boolean
    Get
      Return UndoStack.Count > 0
    End Get
  End Property
  Public ReadOnly Property CanRedo() As Boolean
    Get
      Return RedoStack.Count > 0
    End Get
  End Property
  Public ReadOnly Property LatestMove() As Move
    Get
      If ForceNew Then
        Return Add()
      ElseIf UndoStack.Count = 0 Then
        Return Add()
      Else
        Return UndoStack(UndoStack.Count - 1)
      End If
    End Get
  End Property
  Private ReadOnly Property LastUndoMove() As Move
    Get
      If UndoStack.Count = 0 Then
        Return Nothing
      Else
        Return UndoStack(UndoStack.Count - 1)
      End If
    End Get
  End Property
  Private ReadOnly Property NextMove() As Move
    Get
      If RedoStack.Count = 0 Then
        Return Nothing
      Else
        Return RedoStack(RedoStack.Count - 1)
      End If
    End Get
  End Property
  Public Sub Reset()
    UndoStack.Clear()
    RedoStack.Clear()
    ForceNew = True
  End Sub
  Public Function Add() As Move
    Dim m As New Move
    UndoStack.Add(m)
    If RedoStack.Count > 0 Then RedoStack.Clear()
    ForceNew = False
    Return m
  End Function
  Public Sub Undo()
    If UndoStack.Count > 0 Then
      ' LastUndoMove reads the top of the stack, so it must be used before the RemoveAt below.
      RedoStack.Add(LastUndoMove)
      LastUndoMove.Undo(Puzzle)
      UndoStack.RemoveAt(UndoStack.Count - 1)
      ForceNew = True
    End If
  End Sub
  Public Sub Redo()
    If RedoStack.Count > 0 Then
      UndoStack.Add(NextMove)
      NextMove.Redo(Puzzle)
      RedoStack.RemoveAt(RedoStack.Count - 1)
      ForceNew = True
    End If
  End Sub
End Class
''' <summary>
''' Holds an ordered list of cell effects. Undo applies the opposite of each effect type and Redo
''' applies each again, both in recorded order.
''' </summary>
Public Class Move
  Public EffectCount As Integer = 0
  Public Effects(20) As MoveEffect
  Public Sub AddEffect(ByVal cx As Integer, ByVal d As Integer, ByVal t As MoveType)
    Effects(EffectCount).CellIndex = cx
    Effects(EffectCount).Digit = d
    Effects(EffectCount).Type = t
    EffectCount += 1
    ' Grows as soon as the last slot fills, e.g. the 21st effect makes EffectCount 21, above the
    ' bound 20, and the bound becomes 31.
    If EffectCount > Effects.GetUpperBound(0) Then ReDim Preserve Effects(EffectCount + 10)
  End Sub
  Public Sub Redo(ByVal p As Puzzle)
    Dim i As Integer
    With p
      For i = 0 To EffectCount - 1
        Select Case Effects(i).Type
          Case MoveType.Eliminate
            .Cells(Effects(i).CellIndex).Candidates(Effects(i).Digit).RedoEliminate()
          Case MoveType.PlaceDigit
            .Cells(Effects(i).CellIndex).RedoDigit(Effects(i).Digit)
          ' An Available effect records a candidate being restored, so Redo restores it again and
          ' Undo eliminates it.
          Case MoveType.Available
            .Cells(Effects(i).CellIndex).Candidates(Effects(i).Digit).UndoEliminate()
          Case MoveType.ClearDigit
            .Cells(Effects(i).CellIndex).UndoDigit()
        End Select
      Next
    End With
  End Sub
  Public Sub Undo(ByVal p As Puzzle)
    Dim i As Integer
    With p
      For i = 0 To EffectCount - 1
        Select Case Effects(i).Type
          Case MoveType.Eliminate
            .Cells(Effects(i).CellIndex).Candidates(Effects(i).Digit).UndoEliminate()
          Case MoveType.PlaceDigit
            .Cells(Effects(i).CellIndex).UndoDigit()
          Case MoveType.Available
            .Cells(Effects(i).CellIndex).Candidates(Effects(i).Digit).RedoEliminate()
          Case MoveType.ClearDigit
            .Cells(Effects(i).CellIndex).RedoDigit(Effects(i).Digit)
        End Select
      Next
    End With
  End Sub
End Class
