''' <summary>
''' Each Candidate stands for one digit that may still go in one cell, and is a node in a circular
''' doubly linked list headed by a digit-0 root candidate of that cell. While Available is set, the
''' node is linked into that ring and counted in the per-digit totals of the cell's row, column, box
''' (when nonets are used) and cage. Toggle and Eliminate record their effect on
''' Puzzle.Moves.LatestMove before changing state. UndoEliminate and RedoEliminate replay the same
''' changes without recording anything. Reset rebuilds the state from what the cage allows.
''' </summary>
Public Class Candidate
    Public Puzzle As Puzzle
    Public Cell As Cell
    Public Digit As Integer
    Public IsRoot As Boolean      ' This is the root of a linked list headed by a cell
    Public Root As Candidate        ' Root of circular linked list this candidate used to be a member of
    Public Left As Candidate
    Public Right As Candidate
    Public Available As Boolean
    Public UsedInCage As Boolean

    ''' <summary>
    ''' A new candidate starts unavailable and unlinked. Link must run before it appears in the
    ''' cell's ring.
    ''' </summary>
    Public Sub New(ByVal c As Cell, ByVal d As Integer)
        Puzzle = c.Puzzle
        Cell = c
        Digit = d

        ' Digit 0 marks the head of the cell's ring, which is its own root. Other digits take the
        ' cell's existing RootCandidate, so that root must be created first.
        IsRoot = (d = 0)
        If IsRoot Then
            Root = Me
        Else
            Root = c.RootCandidate
        End If

        ' A lone node points to itself, so Unlink and Link work without null checks.
        Right = Me
        Left = Me
    End Sub

    ''' <summary>
    ''' Enabling mirrors UndoEliminate, except that it records an Available effect first and bumps
    ''' the cage's CandidateCount directly instead of calling AddCandidate.
    ''' </summary>
    Public Sub Toggle()
        If Available Then
            Eliminate()
        Else
            Puzzle.Moves.LatestMove.AddEffect(Cell.Index, Digit, MoveType.Available)
            Available = True
            Link()
            Cell.EnableCandidate(Digit)
            Cell.Cage.CandidateCount(Digit) += 1
            Cell.Row.AvailableCount(Digit) += 1
            Cell.Column.AvailableCount(Digit) += 1
            If Puzzle.UseNonets Then
                Cell.Box.AvailableCount(Digit) += 1
            End If

            Cell.Changed = True
        End If
    End Sub

    ''' <summary>
    ''' False when removing this digit would leave the cell, or any row, column, box or diagonal it
    ''' belongs to, with no place for the digit. For example, a row count of 1 means this cell is
    ''' the digit's only spot in that row.
    ''' </summary>
    Public ReadOnly Property CanDisable() As Boolean
        Get
            If Not Available Then Return False
            If Cell.Digit > 0 Then Return False

            If Cell.AvailableCount = 1 Then
                ' Last candidate remaining ?
                Return False
            End If

            If Cell.Row.AvailableCount(Digit) = 1 Then
                ' Only candidate left in this row?
                Return False
            End If
            If Cell.Column.AvailableCount(Digit) = 1 Then
                ' Only candidate left in this column?
                Return False
            End If
            If Puzzle.UseNonets AndAlso Cell.Box.AvailableCount(Digit) = 1 Then
                ' Only candidate left in this nonet?
                Return False
            End If
            If Not Cell.Diagonal0 Is Nothing AndAlso Cell.Diagonal0.AvailableCount(Digit) = 1 Then
                ' Only candidate left in this diagonal?
                Return False
            End If
            If Not Cell.Diagonal1 Is Nothing AndAlso Cell.Diagonal1.AvailableCount(Digit) = 1 Then
                ' Only candidate left in this diagonal?
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' False if the digit is already placed in any house containing this cell, or if an active
    ''' cage's configurations cannot contain it.
    ''' </summary>
    Public ReadOnly Property CanEnable() As Boolean
        Get
            If Available Then Return False
            If Cell.Digit > 0 Then Return False

            If Cell.Cage.IsActive Then
                ' Does the candidate disrupt the cage?
                If Not Cell.Cage.Configs.Set.CanContain(Digit) Then Return False
            End If

            Return Not (Cell.Row.HasPlacementOf(Digit) OrElse _
                        Cell.Column.HasPlacementOf(Digit) OrElse _
                        (Puzzle.UseNonets AndAlso Cell.Box.HasPlacementOf(Digit)) OrElse _
                        (Not Cell.Diagonal0 Is Nothing AndAlso Cell.Diagonal0.HasPlacementOf(Digit)) OrElse _
                        (Not Cell.Diagonal1 Is Nothing AndAlso Cell.Diagonal1.HasPlacementOf(Digit)))
        End Get
    End Property

    ''' <summary>
    ''' The Available guard makes repeated undo calls harmless. No move effect is recorded, because
    ''' this replays history.
    ''' </summary>
    Public Sub UndoEliminate()
        If Not Available Then
            Available = True
            Link()

            Cell.EnableCandidate(Digit)
            Cell.Cage.AddCandidate(Digit)
            Cell.Row.AvailableCount(Digit) += 1
            Cell.Column.AvailableCount(Digit) += 1
            If Puzzle.UseNonets Then
                Cell.Box.AvailableCount(Digit) += 1
            End If

            Cell.Changed = True
        End If
    End Sub

    Public Sub RedoEliminate()
        If Available Then
            Available = False
            Unlink()

            Cell.DisableCandidate(Digit)
            Cell.Cage.RemoveCandidate(Digit)
            Cell.Row.AvailableCount(Digit) -= 1
            Cell.Column.AvailableCount(Digit) -= 1
            If Puzzle.UseNonets Then
                Cell.Box.AvailableCount(Digit) -= 1
            End If

            Cell.Changed = True
        End If
    End Sub

    ''' <summary>
    ''' Refuses, with a message box, to remove a placed digit or the last place for the digit in the
    ''' cell, row, column or box. Diagonals are not checked here.
    ''' </summary>
    Public Sub Eliminate()
        If Cell.Digit = Digit Then
            MessageBox.Show("Cell " & Cell.Name & " digit " & Digit & " cannot be eliminated because it is placed in the cell", "Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If Available Then
            If Cell.AvailableCount = 1 Then
                MessageBox.Show("Cell " & Cell.Name & " digit " & Digit & " cannot be eliminated because it is the last candidate left", "Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If Cell.Row.AvailableCount(Digit) = 1 Then
                MessageBox.Show("Cell " & Cell.Name & " digit " & Digit & " cannot be eliminated because it is the last candidate in the row", "Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If Cell.Column.AvailableCount(Digit) = 1 Then
                MessageBox.Show("Cell " & Cell.Name & " digit " & Digit & " cannot be eliminated because it is the last candidate in the column", "Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If Puzzle.UseNonets Then
                If Cell.Box.AvailableCount(Digit) = 1 Then
                    MessageBox.Show("Cell " & Cell.Name & " digit " & Digit & " cannot be eliminated because it is the last candidate in the nonet", "Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If

            ' The effect is recorded before any state changes, so the move log holds it even
            ' though the counts are updated afterwards.
            Puzzle.Moves.LatestMove.AddEffect(Cell.Index, Digit, MoveType.Eliminate)
            Available = False
            Unlink()

            Cell.DisableCandidate(Digit)
            Cell.Row.AvailableCount(Digit) -= 1
            Cell.Column.AvailableCount(Digit) -= 1
            If Puzzle.UseNonets Then
                Cell.Box.AvailableCount(Digit) -= 1
            End If
            Cell.Cage.RemoveCandidate(Digit)
            Cell.Changed = True
        End If
    End Sub

    ''' <summary>
    ''' Assumes the counts already include this candidate, since they are only decremented when the
    ''' cage rules it out. For example, a count of 9 drops to 8 when ResetCandidate returns False.
    ''' </summary>
    Public Sub Reset()
        Available = Cell.Cage.ResetCandidate(Digit)
        If Not Available Then
            Cell.AvailableCount -= 1
            Cell.Row.AvailableCount(Digit) -= 1
            Cell.Column.AvailableCount(Digit) -= 1
            If Puzzle.UseNonets Then
                Cell.Box.AvailableCount(Digit) -= 1
            End If
        Else
            Link()
        End If
    End Sub

    ''' <summary>
    ''' Neighbours skip this node, but it keeps its own Left and Right pointers.
    ''' </summary>
    Private Sub Unlink()
        Right.Left = Left
        Left.Right = Right
    End Sub

    ''' <summary>
    ''' Inserts this node directly after the root. For example, the ring R→A becomes R→Me→A, with
    ''' A.Left and Root.Right both pointing to Me.
    ''' </summary>
    Private Sub Link()
        Root.Right.Left = Me
        Right = Root.Right
        Root.Right = Me
        Left = Root
    End Sub
End Class
