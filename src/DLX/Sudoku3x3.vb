Namespace DLX
''' <summary>
''' Builds the exact-cover matrix for a plain 9x9 sudoku with no cages. It uses the same column
''' layout as the killer builder and exactly 729 rows, one for each cell and digit.
''' </summary>
Public Class Sudoku3x3
  Inherits Problem

  Public Sub New(ByVal puz As Puzzle)
    MyBase.New(81, 9)

    If puz.Diagonals.Enforce Then
      Me.Columns = New ColHeader(341) {}
    Else
      Me.Columns = New ColHeader(323) {}
    End If
    Me.Rows = New RowHeader(728) {}
    Dim nd As Node

    For i As Integer = 0 To 80
      Me.Columns(i) = New ColHeader(Me, HeaderType.Cell, i + 1, 0)
    Next

    For rc As Integer = 0 To 8
      For d As Integer = 1 To 9
        Me.Columns(81 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Row, rc + 1, d)
        Me.Columns(162 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Col, rc + 1, d)
        If puz.UseNonets Then Me.Columns(243 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Nonet, rc + 1, d)
        If rc < 2 And puz.Diagonals.Enforce Then
          Me.Columns(324 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Diag, rc + 1, d)
        End If
      Next
    Next

    Dim r As Integer, c As Integer
    For i As Integer = 0 To 80
      r = i \ 9
      c = i Mod 9

      For d As Integer = 1 To 9
        Dim rw As New RowHeader(i, d)
        ' Rows are stored at fixed slots rather than appended. Cell 10 (second row, second column)
        ' with digit 3 goes to slot 92 and covers columns 10, 92 and 173, plus diagonal column 326
        ' because r = c.
        Me.Rows(i * 9 + d - 1) = rw
        nd = New Node(Me.Columns(i), rw)
        nd = New Node(Me.Columns(81 + r * 9 + d - 1), rw)
        nd = New Node(Me.Columns(162 + c * 9 + d - 1), rw)
        If puz.UseNonets Then nd = New Node(Me.Columns(243 + puz.Cells(i).Box.Index * 9 + d - 1), rw)
        If puz.Diagonals.Enforce Then
          If r = c Then nd = New Node(Me.Columns(324 + d - 1), rw)
          If r = 8 - c Then nd = New Node(Me.Columns(333 + d - 1), rw)
        End If
      Next
    Next

  End Sub

End Class
End Namespace
