' Exact-cover search over a circular linked grid: detail nodes ring vertically under a column
' header and horizontally within a row, and headers ring through the root. Cover and Uncover
' splice a column and every row crossing it out and back in, and must be undone in reverse order.
' Problem recurses over the grid, keeps SizeCount as a histogram of uncovered column sizes, and
' pushes chosen rows on a stack until SolutionFound turns them into digits.
Namespace DLX
Public Class Node

  Public Up, Down, Left, Right As Node
  Public Header As ColHeader
  Public Row As RowHeader
  Public IsDetail As Boolean
  Public IsHeader As Boolean
  Public IsRoot As Boolean = False
  Public Hidden As Boolean = False

  ''' <summary>
  ''' A Nothing column header makes a header node; otherwise the node joins its column just below
  ''' the header and also joins its row, raising the column's size by one.
  ''' </summary>
  Public Sub New(ByVal colHead As ColHeader, ByVal rowHead As RowHeader)
    Me.Left = Me
    Me.Right = Me
    Me.Up = Me
    Me.Down = Me
    If colHead Is Nothing Then
      Me.Header = Me
      Me.Row = Nothing
      Me.IsHeader = True
      Me.IsDetail = False
    Else
      Me.Header = colHead
      Me.Row = rowHead
      Me.IsHeader = False
      Me.IsDetail = True
      Me.Header.Add(Me)
      Me.Row.Add(Me)
    End If
  End Sub

  Public Overridable ReadOnly Property Name() As String
    Get
      Return Me.Row.Candidates(0).Cell.Cage.ShortName & " in " & Me.Header.Type & " " & Me.Header.Number
    End Get
  End Property

  ''' <summary>
  ''' Unlinks the node from its column only and keeps its own Up and Down so Unhide can relink it,
  ''' which works only if unhides run in reverse order of hides; Hidden stops a second call from
  ''' decrementing the size twice.
  ''' </summary>
  Public Sub Hide()
    If Not Me.Hidden Then
      Me.Up.Down = Me.Down
      Me.Down.Up = Me.Up
      Me.Header.Decrement()
      Me.Hidden = True
    End If
  End Sub

  Public Sub Unhide()
    If Me.Hidden Then
      Me.Up.Down = Me
      Me.Down.Up = Me
      Me.Header.Increment()
      Me.Hidden = False
    End If
  End Sub

End Class

Public NotInheritable Class ColHeader : Inherits Node

  Public Parent As Problem
  Public Type As HeaderType
  Public Size As Integer
  Public Number As Integer
  Public Digit As Integer
  Public Covered As Boolean

  ''' <summary>
  ''' The first header built for a Problem finds Root still Nothing and becomes the uncounted root,
  ''' which is why Problem can build Root before allocating SizeCount. Later headers go just left of
  ''' the root, at the end of the ring, as size-0 columns.
  ''' </summary>
  Public Sub New(ByVal parent As Problem, ByVal type As HeaderType, ByVal nr As Integer, ByVal dg As Integer)
    MyBase.New(Nothing, Nothing)
    If parent.Root Is Nothing Then
      Me.IsRoot = True
    Else
      Right = parent.Root
      Left = parent.Root.Left
      parent.Root.Left.Right = Me
      parent.Root.Left = Me
      parent.SizeCount(0) += 1
    End If
    Me.Parent = parent
    Me.Size = 0
    Me.Type = type
    Me.Number = nr
    Me.Digit = dg
    Me.Covered = False
  End Sub

  Public Sub Add(ByVal node As Node)
    node.Down = Me.Down
    node.Down.Up = node
    node.Up = Me
    Me.Down = node
    Me.Increment()
  End Sub

  ''' <summary>
  ''' Moves the column between SizeCount buckets, e.g. size 3 to 4: bucket 3 loses one and bucket 4
  ''' gains one; Size may not exceed the maxSize given to Problem.
  ''' </summary>
  Public Sub Increment()
    Me.Parent.SizeCount(Me.Size) -= 1
    Me.Size += 1
    Me.Parent.SizeCount(Me.Size) += 1
  End Sub

  Public Sub Decrement()
    Me.Parent.SizeCount(Me.Size) -= 1
    Me.Size -= 1
    Me.Parent.SizeCount(Me.Size) += 1
  End Sub

  ''' <summary>
  ''' Leaves the header ring and its SizeCount bucket, then hides every other node of each row in
  ''' the column, top to bottom.
  ''' </summary>
  Public Sub Cover()
    Me.Right.Left = Me.Left
    Me.Left.Right = Me.Right
    Me.Covered = True
    Me.Parent.SizeCount(Me.Size) -= 1
    Dim nd, rn As Node
    nd = Me.Down
    Do While nd.IsDetail
      rn = nd.Right
      Do
        rn.Hide()
        rn = rn.Right
      Loop While rn IsNot nd
      nd = nd.Down
    Loop
  End Sub

  ''' <summary>
  ''' Mirrors Cover bottom to top and right to left so each node is relinked in reverse order; this
  ''' column's Size was not changed, so the same bucket is restored.
  ''' </summary>
  Public Sub Uncover()
    Dim nd, rn As Node
    nd = Me.Up
    Do While nd.IsDetail
      rn = nd.Left
      Do
        rn.Unhide()
        rn = rn.Left
      Loop While rn IsNot nd
      nd = nd.Up
    Loop
    Me.Parent.SizeCount(Me.Size) += 1
    Me.Covered = False
    Me.Left.Right = Me
    Me.Right.Left = Me
  End Sub

  Public Overrides ReadOnly Property Name() As String
    Get
      If IsRoot Then
        Return "root"
      Else
        If Me.Digit > 0 Then
          Return Me.Type & " " & Me.Number & " digit " & Me.Digit
        Else
          Return Me.Type & " " & Me.Number
        End If
      End If
    End Get
  End Property

End Class

Public MustInherit Class Problem

  Public Root As ColHeader
  Public Columns() As ColHeader
  Public Rows() As RowHeader
  Public SizeCount() As Integer
  Private Stack() As RowHeader
  Private StackCount As Integer = 0
  Public SolutionCount As Integer = 0
  Public SolutionLimit As Integer = 2
  Public SaveAllSolutions As Boolean = False
  Public AllSolutions As String = String.Empty
  Public Solution() As Integer
  Private [Continue] As Boolean = True
  Public Ready As Boolean

  Protected Sub New(ByVal size As Integer, ByVal maxSize As Integer)
    Me.Root = New ColHeader(Me, HeaderType.Root, 0, 0)
    ReDim Stack(size - 1)
    ReDim Solution(size - 1)
    ReDim SizeCount(maxSize)
  End Sub

  ''' <summary>
  ''' Re-enables every row and gives each a fresh random number, so each run of FindRandomSolution
  ''' can choose differently. The spare slots past the last row are skipped.
  ''' </summary>
  Public Overridable Sub Clear()

    Dim rand As New Random
    For x As Integer = Me.Rows.GetUpperBound(0) To 0 Step -1
      If Me.Rows(x) Is Nothing Then Continue For
      If Not Me.Rows(x).Enabled Then
        Me.Rows(x).Enable()
      End If
      Me.Rows(x).RandomID = rand.Next()
    Next

    Me.StackCount = 0
    Me.SolutionCount = 0
    Me.Continue = True
    Me.AllSolutions = String.Empty

  End Sub

  Public Sub FindRandomSolution()
    If Me.Root.Right.IsRoot Then
      'solution found
      SolutionFound()
      Exit Sub
    Else
      'find lowest possible column headers
      Dim n As Integer = 0
      ' Finds the smallest size of any uncovered column; the loop stops because the ring is not
      ' empty here.
      Do While SizeCount(n) = 0
        n += 1
      Loop
      Dim r As Integer
      Dim c As ColHeader = Me.Root.Right
      Dim column As ColHeader
      r = 0
      ' Among columns of that size, keeps the one whose top row has the largest RandomID, so ties
      ' break differently after each Clear; an empty column sets r to the maximum and makes this
      ' branch a dead end.
      Do Until c.IsRoot
        If c.Size = n Then
          If c.Down.IsHeader Then
            column = c
            r = Int32.MaxValue
          Else
            If c.Down.Row.RandomID > r Then
              column = c
              r = c.Down.Row.RandomID
            End If
          End If
        End If
        c = c.Right
      Loop
      'cover this column
      column.Cover()
      'walk down, move along and recurse
      Dim rh, nd As Node
      rh = column.Down
      ' Each row is tried by covering its other columns, pushing it, recursing, then popping and
      ' uncovering right to left.
      Do Until rh Is column
        nd = rh.Right
        Do
          nd.Header.Cover()
          nd = nd.Right
        Loop Until nd Is rh
        Me.Stack(Me.StackCount) = rh.Row
        Me.StackCount += 1
        FindRandomSolution()
        Me.StackCount -= 1
        Me.Stack(Me.StackCount) = Nothing
        nd = rh.Left
        Do
          nd.Header.Uncover()
          nd = nd.Left
        Loop Until nd Is rh
        'stop when a solution has been found
        If Me.SolutionCount > 0 Then Exit Do
        'otherwise continue with next row header
        rh = rh.Down
      Loop
      'uncover this column
      column.Uncover()
    End If
  End Sub

  Public Sub Solve()
    Me.Ready = False
    SolveOnce()
    Me.Ready = True
  End Sub

  Private Sub SolveOnce()
    If Me.Root.Right.IsRoot Then
      'solution found
      SolutionFound()
      Exit Sub
    Else
      'find lowest possible column headers
      Dim n As Integer = 0
      Do While SizeCount(n) = 0
        n += 1
      Loop
      Dim r As Integer = Int32.MaxValue
      Dim c As ColHeader = Me.Root.Right
      Dim column As ColHeader
      Do Until c.IsRoot
        ' Keeps the first smallest column and stops early once its size equals n, since no column
        ' can be smaller.
        If c.Size < r Then
          column = c
          r = c.Size
          If r = n Then Exit Do
        End If
        c = c.Right
      Loop
      'cover this column
      column.Cover()
      'walk down, move along and recurse
      Dim rh, nd As Node
      rh = column.Down
      Do Until rh Is column
        nd = rh.Right
        Do
          nd.Header.Cover()
          nd = nd.Right
        Loop Until nd Is rh
        Me.Stack(Me.StackCount) = rh.Row
        Me.StackCount += 1
        SolveOnce()
        Me.StackCount -= 1
        Me.Stack(Me.StackCount) = Nothing
        nd = rh.Left
        Do
          nd.Header.Uncover()
          nd = nd.Left
        Loop Until nd Is rh
        ' Set False by SolutionFound at SolutionLimit; each level restores the grid before
        ' leaving.
        If Not Me.Continue Then Exit Do
        'otherwise continue with next row header
        rh = rh.Down
      Loop
      'uncover this column
      column.Uncover()
    End If
  End Sub

  ''' <summary>
  ''' Records only the first solution unless SaveAllSolutions is set, when each one overwrites
  ''' Solution, leaving the last. Cage rows write a digit per candidate and add them to a
  ''' newline-separated text line; other rows write one digit.
  ''' </summary>
  Private Sub SolutionFound()
    Me.SolutionCount += 1
    If Me.SolutionCount = 1 Or Me.SaveAllSolutions Then
      Dim sep As String = String.Empty
      If Me.AllSolutions.Length > 0 Then
        sep = Environment.NewLine
      End If
      For x As Integer = 0 To Me.StackCount - 1
        If Me.Stack(x).IsCage Then
          For Each cv As Candidate In Me.Stack(x).Candidates
            Me.Solution(cv.Cell.Index) = cv.Digit
            sep &= cv.Digit.ToString
          Next
        Else
          Me.Solution(Me.Stack(x).CellIndex) = Me.Stack(x).Digit
        End If
      Next
      If Me.SaveAllSolutions Then
        Me.AllSolutions &= sep
      End If
    End If
    ' With the default limit of 2, a second solution stops the search and marks the puzzle as not
    ' unique.
    If Me.SolutionCount >= Me.SolutionLimit Then Me.Continue = False
  End Sub

End Class

End Namespace
