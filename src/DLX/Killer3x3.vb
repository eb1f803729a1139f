Namespace DLX
''' <summary>
''' Builds an exact-cover matrix for a killer sudoku on a 9x9 grid. Columns 0 to 80 stand for cells.
''' Blocks of 81 follow for row-digit, column-digit and nonet-digit pairs, then 18 diagonal-digit
''' columns when diagonals are enforced. Each choice becomes a row: one per digit arrangement of a
''' summed cage, one per candidate word when cross-words are used, and otherwise one per allowed
''' digit of each cell whose cage has no sum. Rows are appended through RowCount and tied to their
''' columns as each Node is created.
''' </summary>
Public Class Killer3x3
  Inherits Problem

  ''' <summary>
  ''' Number of rows filled in Rows so far, which is also the index where the next row goes.
  ''' </summary>
  Public RowCount As Integer

  Public Sub New(ByVal puz As Puzzle)
    MyBase.New(81, 362879)

    If puz.Diagonals.Enforce Then
      ' 324 base columns plus 18 diagonal-digit columns (324 to 341). Without nonets, slots 243 to
      ' 323 stay Nothing.
      Me.Columns = New ColHeader(341) {}
    Else
      Me.Columns = New ColHeader(323) {}
    End If
    Me.Rows = New RowHeader(5000) {}
    Dim nd As Node

    For i As Integer = 0 To 80
      Me.Columns(i) = New ColHeader(Me, HeaderType.Cell, i + 1, 0)
    Next

    For rc As Integer = 0 To 8
      For d As Integer = 1 To 9
        ' Index is block start + house * 9 + digit - 1: for rc = 2 and digit 5, 81 + 18 + 4 = 103.
        Me.Columns(81 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Row, rc + 1, d)
        Me.Columns(162 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Col, rc + 1, d)
        If puz.UseNonets Then Me.Columns(243 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Nonet, rc + 1, d)
        ' Only two diagonals exist, so rc 0 fills 324 to 332 and rc 1 fills 333 to 341.
        If rc < 2 And puz.Diagonals.Enforce Then
          Me.Columns(324 + rc * 9 + d - 1) = New ColHeader(Me, HeaderType.Diag, rc + 1, d)
        End If
      Next
    Next

    For i As Integer = 0 To 80
      ' Only cages with a positive starting sum get rows here. Cells whose cage sum is zero get
      ' per-digit rows only in the non-cross-word branch below.
      If puz.Cages(i).StartSum > 0 Then
        Me.AddCage(puz.Cages(i))
      End If
    Next

    If puz.UseCrossWords Then
      For Each wc As WordCage In puz.WordCages.Items
        Me.AddWordCage(wc, puz)
      Next
    Else
      Dim r As Integer, c As Integer
      For i As Integer = 0 To 80
        If puz.Cells(i).Cage.StartSum = 0 Then
          r = i \ 9
          c = i Mod 9

          For d As Integer = 1 To 9
            ' A given digit limits the cell to one row, and an empty cell (Digit 0) gets nine.
            If puz.Cells(i).Digit = 0 Or puz.Cells(i).Digit = d Then

              Dim rw As New RowHeader(i, d)
              Me.Rows(Me.RowCount) = rw
              Me.RowCount += 1
              ' Grows by 100 spare slots once the last slot is used: storing at 5000 makes
              ' RowCount 5001, and Rows is resized to upper bound 5101.
              If Me.RowCount > Me.Rows.GetUpperBound(0) Then ReDim Preserve Me.Rows(Me.RowCount + 100)

              ' nd is never read afterwards; each call is made for its effect on the given column
              ' and row.
              nd = New Node(Me.Columns(i), rw)
              nd = New Node(Me.Columns(81 + r * 9 + d - 1), rw)
              nd = New Node(Me.Columns(162 + c * 9 + d - 1), rw)
              If puz.UseNonets Then nd = New Node(Me.Columns(243 + puz.Cells(i).Box.Index * 9 + d - 1), rw)
              ' The centre cell i = 40 has r = c = 4 and also r = 8 - c, so with digit 5 it covers
              ' both 328 and 337.
              If puz.Diagonals.Enforce Then
                If r = c Then nd = New Node(Me.Columns(324 + d - 1), rw)
                If r = 8 - c Then nd = New Node(Me.Columns(333 + d - 1), rw)
              End If

            End If

          Next
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Adds one row per candidate word of the cage. The word's digit at position ix goes into the
  ''' cage's ix-th cell. Each row covers those cells and their row, column, nonet and diagonal digit
  ''' columns, so choosing the row fills the whole word at once.
  ''' </summary>
  Private Sub AddWordCage(ByVal wc As WordCage, ByVal puz As Puzzle)
    Dim nd As Node, cd As Candidate

    For Each wdc As CandidateWord In wc.Words
      Dim rw As New RowHeader(wc, wdc.Word)
      Me.Rows(Me.RowCount) = rw
      Me.RowCount += 1
      If Me.RowCount > Me.Rows.GetUpperBound(0) Then ReDim Preserve Me.Rows(Me.RowCount + 100)

      Dim ix As Integer
      For ix = 0 To wdc.Word.Length - 1
        cd = wc.Cells(ix).Candidates(wdc.Word.Digits(ix))
        rw.Candidates(ix) = cd
        nd = New Node(Me.Columns(cd.Cell.Index), rw)
        nd = New Node(Me.Columns(81 + cd.Cell.Row.Index * 9 + cd.Digit - 1), rw)
        nd = New Node(Me.Columns(162 + cd.Cell.Column.Index * 9 + cd.Digit - 1), rw)
        If puz.UseNonets Then
          nd = New Node(Me.Columns(243 + cd.Cell.Box.Index * 9 + cd.Digit - 1), rw)
        End If
        If puz.Diagonals.Enforce Then
          If cd.Cell.Diagonal0 IsNot Nothing Then nd = New Node(Me.Columns(324 + cd.Digit - 1), rw)
          If cd.Cell.Diagonal1 IsNot Nothing Then nd = New Node(Me.Columns(333 + cd.Digit - 1), rw)
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Adds the rows for one cage, chosen by cage size. A single cell with no sum gets one row per
  ''' digit. A nine-cell cage gets its own digit columns. Any other size gets one row per ordered
  ''' digit arrangement taken from Combis.
  ''' </summary>
  Private Sub AddCage(ByVal cg As Cage)
    Dim nd As Node

    If cg.Cells.Count = 1 And cg.StartSum = 0 Then
      For d As Integer = 1 To 9
        Dim row As New RowHeader(1)
        Me.Rows(Me.RowCount) = row
        Me.RowCount += 1
        If Me.RowCount > Me.Rows.GetUpperBound(0) Then ReDim Preserve Me.Rows(Me.RowCount + 100)

        row.Candidates(0) = cg.Cells(0).Candidates(d)
        nd = New Node(Me.Columns(row.Candidates(0).Cell.Index), row)
        nd = New Node(Me.Columns(81 + row.Candidates(0).Cell.Row.Index * 9 + row.Candidates(0).Digit - 1), row)
        nd = New Node(Me.Columns(162 + row.Candidates(0).Cell.Column.Index * 9 + row.Candidates(0).Digit - 1), row)
        If cg.Puzzle.UseNonets Then
          nd = New Node(Me.Columns(243 + row.Candidates(0).Cell.Box.Index * 9 + row.Candidates(0).Digit - 1), row)
        End If
        If cg.Puzzle.Diagonals.Enforce Then
          If row.Candidates(0).Cell.Diagonal0 IsNot Nothing Then nd = New Node(Me.Columns(324 + row.Candidates(0).Digit - 1), row)
          If row.Candidates(0).Cell.Diagonal1 IsNot Nothing Then nd = New Node(Me.Columns(333 + row.Candidates(0).Digit - 1), row)
        End If
        row.SetCageName()
      Next
    ElseIf cg.Cells.Count = 9 Then
      ' cdx is the last existing index, so the new cage columns are cdx + 1 to cdx + 9, one per
      ' digit. With diagonals on, the first nine-cell cage gets 342 to 350.
      Dim cdx As Integer = Me.Columns.GetUpperBound(0)
      ReDim Preserve Me.Columns(cdx + 9)
      For i As Integer = 1 To 9
        Me.Columns(cdx + i) = New ColHeader(Me, HeaderType.Cage, cg.Index + 1, i)
      Next

      ' Each row here places one digit in one cell, 81 rows in all. Covering the cage's digit
      ' column at cdx + d lets each digit appear only once in the cage. So the nine cells take all
      ' of 1 to 9 and sum to 45 without consulting Combis.
      For i As Integer = 0 To 8
        For d As Integer = 1 To 9
          Dim row As New RowHeader(1)
          Me.Rows(Me.RowCount) = row
          Me.RowCount += 1
          If Me.RowCount > Me.Rows.GetUpperBound(0) Then ReDim Preserve Me.Rows(Me.RowCount + 100)

          row.Candidates(0) = cg.Cells(i).Candidates(d)
          nd = New Node(Me.Columns(row.Candidates(0).Cell.Index), row)
          nd = New Node(Me.Columns(81 + row.Candidates(0).Cell.Row.Index * 9 + d - 1), row)
          nd = New Node(Me.Columns(162 + row.Candidates(0).Cell.Column.Index * 9 + d - 1), row)
          If cg.Puzzle.UseNonets Then
            nd = New Node(Me.Columns(243 + row.Candidates(0).Cell.Box.Index * 9 + d - 1), row)
          End If
          If cg.Puzzle.Diagonals.Enforce Then
            If row.Candidates(0).Cell.Diagonal0 IsNot Nothing Then nd = New Node(Me.Columns(324 + row.Candidates(0).Digit - 1), row)
            If row.Candidates(0).Cell.Diagonal1 IsNot Nothing Then nd = New Node(Me.Columns(333 + row.Candidates(0).Digit - 1), row)
          End If
          nd = New Node(Me.Columns(cdx + d), row)
          row.SetCageName()
        Next
      Next
    Else
      ' Set throws for a size outside 1 to 9 or a sum outside 1 to 45. A set with zero
      ' Alternatives adds no rows for this cage.
      Dim cs As CombiSet = Combis.Set(cg.Cells.Count, cg.StartSum)
      For i As Integer = 1 To cs.Alternatives
        ' Items is 1-based. Each permutation p gives one digit per cage cell in Configurations(p,
        ' c) and becomes its own row, so the cage's row count is the sum of PermutationCount over
        ' its alternatives.
        For p As Integer = 0 To cs.Items(i).PermutationCount - 1
          Dim rw As New RowHeader(cg.Cells.Count)
          Me.Rows(Me.RowCount) = rw
          Me.RowCount += 1
          If Me.RowCount > Me.Rows.GetUpperBound(0) Then ReDim Preserve Me.Rows(Me.RowCount + 100)

          For c As Integer = 0 To cg.Cells.Count - 1
            rw.Candidates(c) = cg.Cells(c).Candidates(cs.Items(i).Configurations(p, c))
            nd = New Node(Me.Columns(rw.Candidates(c).Cell.Index), rw)
            nd = New Node(Me.Columns(81 + rw.Candidates(c).Cell.Row.Index * 9 + rw.Candidates(c).Digit - 1), rw)
            nd = New Node(Me.Columns(162 + rw.Candidates(c).Cell.Column.Index * 9 + rw.Candidates(c).Digit - 1), rw)
            If cg.Puzzle.UseNonets Then
              nd = New Node(Me.Columns(243 + rw.Candidates(c).Cell.Box.Index * 9 + rw.Candidates(c).Digit - 1), rw)
            End If
            If cg.Puzzle.Diagonals.Enforce Then
              If rw.Candidates(c).Cell.Diagonal0 IsNot Nothing Then nd = New Node(Me.Columns(324 + rw.Candidates(c).Digit - 1), rw)
              If rw.Candidates(c).Cell.Diagonal1 IsNot Nothing Then nd = New Node(Me.Columns(333 + rw.Candidates(c).Digit - 1), rw)
            End If
          Next
          rw.SetCageName()

        Next
      Next
    End If

  End Sub
End Class
End Namespace
