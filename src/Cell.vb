' Models one cell of a 9x9 sum-cage sudoku grid and ties it to its rows, columns, boxes, jigsaw
' regions, diagonals, cages and crossword word cages. The constructor registers the cell in its
' houses and sets up its screen geometry and candidate objects. Reset and SetPeerMask must run
' once the cage is assigned, because the peer mask they build is what ProcessDigit walks to remove
' a placed digit from every cell that sees this one. Placing, deleting, undoing and redoing a
' digit keep Puzzle.DigitsPlaced, the cage, any member node and any word cages in step. Paint and
' Print pick border images from the cell's own state and its four neighbours' cages, then draw
' sums, digits or pencil marks.
#Region " U S I N G S "

Imports System
Imports System.Windows.Forms
Imports System.Drawing

#End Region

''' <summary>
''' One grid cell. Cage, the four neighbour links, HorCage, VerCage and MemberNode are assigned from
''' outside after construction, and the paint, separator and digit methods expect Cage and the
''' neighbour links to be set before they are called.
''' </summary>
Public Class Cell
    Implements IComparable

#Region " V A R I A B L E S "

    ' -------------------------------------------------------------------------
    ' common
    ' -------------------------------------------------------------------------

    Public Puzzle As Puzzle
    ''' <summary>
    ''' Row-major position 0 to 80. It is also the bit position in every house mask and in PeerMask,
    ''' and the key into Puzzle.Cells and Puzzle.Cages.
    ''' </summary>
    Public Index As Integer
    Public RowIndex As Integer                              ' 0 to 8
    Public ColIndex As Integer                              ' 0 to 8
    ''' <summary>
    ''' Boxes are numbered left to right, then top to bottom. BoxPos numbers the cells inside a box
    ''' the same way; the constructor shows a worked example.
    ''' </summary>
    Public BoxIndex As Integer                              ' 0 to 8
    Public BoxPos As Integer                                ' 0 to 8 pos in box
    ''' <summary>
    ''' JigIndex and JigPos hold -1 until something outside assigns a jigsaw region. Box reads
    ''' Puzzle.Jigsaws(JigIndex) whenever jigsaws are enforced, so they must be assigned by then.
    ''' </summary>
    Public JigIndex As Integer                              ' 0 to 8
    Public JigPos As Integer                                ' 0 to 8 pos in box
    ''' <summary>
    ''' InDiagonal0 marks cells whose row equals their column, and InDiagonal1 marks cells whose row
    ''' and column add up to 8. The centre cell, Index 40, has both set.
    ''' </summary>
    Public InDiagonal0 As Boolean
    Public InDiagonal1 As Boolean


    ' -------------------------------------------------------------------------
    ' screen version
    ' -------------------------------------------------------------------------

    Public RectF As RectangleF                              ' location to paint square
    ''' <summary>
    ''' The constructor gives X the same value as XL and Y the same value as YT, and the paint code
    ''' uses both pairs interchangeably.
    ''' </summary>
    Public X As Integer                                     ' screen coords of top left inner
    Public Y As Integer                                     ' screen coords of top left inner
    Public XL As Integer                                    ' screen coords of left
    ''' <summary>
    ''' XR and YB lie Width3 and Height3 past the top-left corner. The right and bottom edge images
    ''' and the corner strokes are placed relative to them.
    ''' </summary>
    Public XR As Integer                                    ' screen coords of right
    Public YT As Integer                                    ' screen coords of top
    Public YB As Integer                                    ' screen coords of bottom

    ''' <summary>
    ''' Row and Column are always set by the constructor. Diagonal0 and Diagonal1 stay Nothing for
    ''' cells off those diagonals, so every use checks the matching InDiagonal flag first.
    ''' </summary>
    Public Row As House
    Public Column As House
    Public Diagonal0 As House
    Public Diagonal1 As House
    ''' <summary>
    ''' Carries digit 0 and is never offered as a real candidate. Reset points its Left and Right
    ''' back at itself, which is the shape of an empty circular doubly linked list.
    ''' </summary>
    Public RootCandidate As Candidate
    ''' <summary>
    ''' Slot 0 is never filled, so lookups must use a digit from 1 to 9.
    ''' </summary>
    Public Candidates(9) As Candidate                       ' index 1 to 9
    ''' <summary>
    ''' One bit per cell index, set for every cell that shares a constraint with this one.
    ''' SetPeerMask rebuilds it, and ProcessDigit iterates it.
    ''' </summary>
    Public PeerMask As BitMask

    ' -------------------------------------------------------------------------
    ' puzzle stuff
    ' -------------------------------------------------------------------------

    Public Cage As Cage
    ''' <summary>
    ''' HorCage and VerCage are the word cages running across and down through this cell. Reset
    ''' clears them, and digit and candidate changes reach them only while Puzzle.UseCrossWords is
    ''' on.
    ''' </summary>
    Public HorCage As WordCage
    Public VerCage As WordCage
    ''' <summary>
    ''' When set, it is told about every digit placed or cleared here.
    ''' </summary>
    Public MemberNode As Cage.MemberNode
    ''' <summary>
    ''' The four neighbour links are read on every paint, print and separator call. As
    ''' SeparatorRightDown notes, they wrap around the grid edges.
    ''' </summary>
    Public CellUp As Cell
    Public CellDown As Cell
    Public CellLeft As Cell
    Public CellRight As Cell

    ' internal stuff
    Public Changed As Boolean
    ''' <summary>
    ''' AddToSum marks a cell outside the selected cage whose digit has been added to
    ''' Puzzle.SelectSum. SubtractFromSum marks a cell inside the selected cage whose digit has been
    ''' taken out of it. The two Toggle methods keep these flags and the sum consistent.
    ''' </summary>
    Public AddToSum As Boolean
    Public SubtractFromSum As Boolean
    ''' <summary>
    ''' Digit is 0 while the cell is empty and holds the placed digit otherwise. Solution is what
    ''' edit mode displays, and IntoMyCage uses it to seed a new cage sum.
    ''' </summary>
    Public Digit As Integer
    Public Solution As Integer
    ''' <summary>
    ''' Set back to 9 by Reset and moved by one in each call to DisableCandidate or EnableCandidate.
    ''' </summary>
    Public AvailableCount As Integer

#End Region

#Region " C O N S T R U C T O R "

    ''' <summary>
    ''' Works out every position index from n. For example, n = 41 gives row 4 and column 5, so the
    ''' box is (4\3)*3 + 5\3 = 4 and the position in that box is (4 Mod 3)*3 + (5 Mod 3) = 5.
    ''' </summary>
    Public Sub New(ByVal p As Puzzle, ByVal n As Integer)
        Puzzle = p
        Index = n
        RowIndex = n \ 9
        ColIndex = n Mod 9
        BoxIndex = (RowIndex \ 3) * 3 + ColIndex \ 3   ' 0 to 8
        BoxPos = (RowIndex Mod 3) * 3 + (ColIndex Mod 3)         ' 0 to 8
        JigIndex = -1
        JigPos = -1

        ' Each house takes the cell at its own slot: ColIndex inside the row, RowIndex inside the
        ' column and BoxPos inside the box. MaskOn and MaskOff are kept as complements for bit n.
        Row = p.Rows(RowIndex)
        Row.Cells(ColIndex) = Me
        Row.MaskOn(n) = True
        Row.MaskOff(n) = False

        Column = p.Columns(ColIndex)
        Column.Cells(RowIndex) = Me
        Column.MaskOn(n) = True
        Column.MaskOff(n) = False

        p.Boxes(BoxIndex).Cells(BoxPos) = Me
        p.Boxes(BoxIndex).MaskOn(n) = True
        p.Boxes(BoxIndex).MaskOff(n) = False

        ' On the main diagonal the column doubles as the slot number. For example, Index 20 (row
        ' 2, column 2) goes into slot 2 of Diagonal0.
        If (RowIndex = ColIndex) Then
            InDiagonal0 = True
            Diagonal0 = p.Diagonals(0)
            Diagonal0.Cells(ColIndex) = Me
            Diagonal0.MaskOn(n) = True
            Diagonal0.MaskOff(n) = False
        End If

        ' For example, Index 16 is row 1, column 7; since 8 - 1 = 7, it joins Diagonal1 at slot 7.
        If (8 - RowIndex = ColIndex) Then
            InDiagonal1 = True
            Diagonal1 = p.Diagonals(1)
            Diagonal1.Cells(ColIndex) = Me
            Diagonal1.MaskOn(n) = True
            Diagonal1.MaskOff(n) = False
        End If

        ' screen version
        X = CellPainter.OffsetX + ColIndex * CellPainter.Width
        Y = CellPainter.OffsetY + RowIndex * CellPainter.Height
        XL = CellPainter.OffsetX + ColIndex * CellPainter.Width
        YT = CellPainter.OffsetY + RowIndex * CellPainter.Height
        XR = XL + CellPainter.Width3
        YB = YT + CellPainter.Height3
        RectF = New RectangleF(XL, Y, CellPainter.Width2, CellPainter.Height2)

        ' All ten candidate objects are created once here and live as long as the cell. Reset only
        ' resets them and never replaces them.
        RootCandidate = New Candidate(Me, 0)
        For i As Integer = 1 To 9
            Candidates(i) = New Candidate(Me, i)
        Next
    End Sub

#End Region

#Region " P R O P E R T I E S "

    ''' <summary>
    ''' True when this cell is first in its cage's Cells list. Paint and Print draw the cage sum
    ''' only at that cell, and the cage must hold at least one cell.
    ''' </summary>
    Public ReadOnly Property IsCageRoot() As Boolean
        Get
            Return (Cage.Cells(0).Index = Index)
        End Get
    End Property

    ''' <summary>
    ''' The puzzle keeps one cage per cell index, and Clear puts the cell back into this one.
    ''' </summary>
    Public ReadOnly Property DefaultCage() As Cage
        Get
            Return Puzzle.Cages(Index)
        End Get
    End Property

    ''' <summary>
    ''' Jigsaw regions win over fixed boxes when both are enforced. With neither enforced the result
    ''' is Nothing for every cell, so the nonet border comparisons in Paint and Print find no
    ''' difference between neighbours.
    ''' </summary>
    Public ReadOnly Property Box() As House
        Get
            If (Index < 0) Then Return Nothing
            If Puzzle.Jigsaws.Enforce Then Return Puzzle.Jigsaws(JigIndex)
            If Puzzle.Boxes.Enforce Then Return Puzzle.Boxes(BoxIndex)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Joins the available digits with plus signs. For example, candidates 2, 5 and 9 give "2+5+9",
    ''' and a cell with no candidates gives an empty string.
    ''' </summary>
    Public ReadOnly Property Allowed() As String
        Get
            Dim s As String = String.Empty
            For i As Integer = 1 To 9
                If Candidates(i).Available Then
                    If s.Length > 0 Then s &= "+"
                    s &= i.ToString
                End If
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Puts the cell back in its default cage and clears both Digit and Solution, leaving
    ''' Puzzle.DigitsPlaced untouched. Passing jig also removes the jigsaw assignment.
    ''' </summary>
    Public Sub Clear(ByVal jig As Boolean)
        Me.Cage = Puzzle.Cages(Index)
        Changed = True
        Digit = 0
        Solution = 0
        If jig Then
            JigIndex = -1
            JigPos = -1
        End If
    End Sub

#End Region

#Region " M E T H O D S - s e t u p "

    ''' <summary>
    ''' Restores all nine candidates and clears the sum flags and word cages, then rebuilds
    ''' PeerMask. Cage, Row and Column must already be set, because SetPeerMask reads their masks.
    ''' </summary>
    Public Sub Reset()
        Digit = 0
        RootCandidate.Left = RootCandidate
        RootCandidate.Right = RootCandidate
        AvailableCount = 9
        For i As Integer = 1 To 9
            Candidates(i).Reset()
        Next
        Changed = True
        AddToSum = False
        SubtractFromSum = False
        SetPeerMask()
        HorCage = Nothing
        VerCage = Nothing
    End Sub

    ''' <summary>
    ''' The mask is the union of row, column and cage, plus the box or jigsaw region under
    ''' UseNonets, plus each diagonal the cell lies on when diagonals are enforced. For example,
    ''' cell 0 with boxes on and diagonals off gets the 20 row, column and box peers, plus any cage
    ''' cells outside them.
    ''' </summary>
    Public Sub SetPeerMask()
        PeerMask = Row.MaskOn.Or(Column.MaskOn).Or(Cage.MaskOn)
        If (Puzzle.UseNonets) Then
            PeerMask.OrWith(Box.MaskOn)
        End If
        If (Puzzle.Diagonals.Enforce) Then
            If (InDiagonal0) Then PeerMask.OrWith(Diagonal0.MaskOn)
            If (InDiagonal1) Then PeerMask.OrWith(Diagonal1.MaskOn)
        End If
        ' Removing the cell's own bit stops ProcessDigit from eliminating the digit it has just
        ' placed here.
        PeerMask(Index) = False                         ' just to be sure
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return "R" & Row.Number.ToString & "C" & Column.Number.ToString
        End Get
    End Property

#End Region

#Region " M E T H O D S - p a i n t "

    ''' <summary>
    ''' True only in play mode, with a filter digit chosen, when this cell still offers that digit.
    ''' The image pickers and the fill pen switch to their filtered variants on it.
    ''' </summary>
    Private ReadOnly Property IsFiltered() As Boolean
        Get
            If (Puzzle.PlayMode = False) Then Return False          ' not in play mode
            If (Puzzle.FilterDigit = 0) Then Return False           ' no filter has been set
            Return Candidates(Puzzle.FilterDigit).Available         ' else filter candidate
        End Get
    End Property

    ''' <summary>
    ''' Covers the same cells whose digits make up Puzzle.SelectSum: those in the selected cage that
    ''' are not subtracted, plus cells from other cages that were added.
    ''' </summary>
    Private ReadOnly Property IsHighlighted() As Boolean
        Get
            If (Puzzle.PlayMode = False) Then Return False          ' not in play mode
            Return (((Cage.Selected) And (SubtractFromSum = False)) Or (AddToSum))
        End Get
    End Property

    ''' <summary>
    ''' Bit i stands for digit i + 1. For example, candidates 1 and 4 give
    ''' Hashes.Item(0).Add(0).Add(3). Add's result is assigned back to h on each step.
    ''' </summary>
    Public ReadOnly Property CandidateHash() As Hash
        Get
            Dim h As Hash = Hashes.Item(0)
            For i As Integer = 0 To 8
                If (Candidates(i + 1).Available) Then h = h.Add(i)
            Next
            Return h
        End Get
    End Property

    ''' <summary>
    ''' A solved grid outranks the filter, and the filter outranks highlighting. Inside an active
    ''' cage, filtered plus highlighted gets its own id (5).
    ''' </summary>
    Private Function CenterImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then          ' case 1: play - cage root
            If (Puzzle.DigitsPlaced = 81) Then Return 6
            If (IsFiltered) Then Return 4
            Return 2
        End If
        If (Cage.IsActive = True) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 6                 ' case 2: single cage solved
            If (IsFiltered) Then
                If (IsHighlighted) Then Return 5
                Return 4
            End If
            If (IsHighlighted) Then Return 3
            Return 2
        End If
        If (Puzzle.DigitsPlaced = 81) Then                                       ' case 3: all cages solved
            If (Puzzle.HasCages = False) Then Return 6
            Return 1
        End If
        If (IsFiltered) Then Return 4
        If (Puzzle.HasCages = False) Then Return 2
        Return 0
    End Function

    ''' <summary>
    ''' The edge pickers use two bands. When the neighbour across this edge is in the same active
    ''' cage, the ids are 7 plain, 8 highlighted, 9 filtered, 10 both and 11 solved. Otherwise they
    ''' are 2 to 6 in the same order. Outside an active cage only 0, 1, 7 and 11 occur.
    ''' </summary>
    Private Function TopImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then                        ' case 1: play - cage root
            If (Puzzle.DigitsPlaced = 81) Then Return 11
            Return 7
        End If
        If (Cage.IsActive = True) Then
            If (CellUp.Cage.Index = Cage.Index) Then                          ' case 2: part - part
                If (Puzzle.DigitsPlaced = 81) Then Return 11                 ' single cage solved
                If (IsFiltered) Then
                    If (IsHighlighted) Then Return 10
                    Return 9
                End If
                If (IsHighlighted) Then Return 8
                Return 7
            End If
            If (Puzzle.DigitsPlaced = 81) Then Return 6                 ' case 3: else single solved
            If (IsFiltered) Then
                If (IsHighlighted) Then Return 5
                Return 4
            End If
            If (IsHighlighted) Then Return 3
            Return 2
        End If
        If (Puzzle.DigitsPlaced = 81) Then                                       ' case 4: all cages solved
            If (Puzzle.HasCages = False) Then Return 11
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 7
        Return 0
    End Function

    ''' <summary>
    ''' The corner pickers first choose a base n. It is 2 when the vertical neighbour, the
    ''' horizontal neighbour and the diagonal cell all share the cage, 22 when both neighbours do
    ''' but the diagonal does not, 12 for the vertical neighbour only, 7 for the horizontal only,
    ''' and 17 for neither. They then add 1 for filtered, 2 for highlighted, 3 for both or 4 for
    ''' solved. For example, vertical neighbour in the cage, filtered and highlighted gives 15.
    ''' </summary>
    Private Function TopLeftImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 6     ' single cage
            Return 2
        End If
        If (Cage.IsActive = True) Then
            Dim n As Integer
            If (CellUp.Cage.Index = Cage.Index) Then
                If (CellLeft.Cage.Index = Cage.Index) Then
                    If (CellLeft.CellUp.Cage.Index = Cage.Index) Then
                        n = 2
                    Else
                        n = 22
                    End If
                Else
                    n = 12
                End If
            ElseIf (CellLeft.Cage.Index = Cage.Index) Then
                n = 7
            Else
                n = 17
            End If
            If Puzzle.DigitsPlaced = 81 Then Return n + 4
            If IsFiltered Then
                If (IsHighlighted) Then Return n + 3
                Return n + 1
            End If
            If (IsHighlighted) Then Return n + 2
            Return n
        End If
        If (Puzzle.DigitsPlaced = 81) Then                      ' case 4: all cages solved
            If (Puzzle.HasCages = False) Then Return 6
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 2
        Return 0
    End Function

    ''' <summary>
    ''' Mirrors TopLeftImageID, with CellDown and the cell below-left in place of CellUp and the
    ''' cell above-left.
    ''' </summary>
    Private Function BottomLeftImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 6
            Return 2
        End If
        If (Cage.IsActive = True) Then
            Dim n As Integer
            If (CellDown.Cage.Index = Cage.Index) Then
                If (CellLeft.Cage.Index = Cage.Index) Then
                    If (CellLeft.CellDown.Cage.Index = Cage.Index) Then
                        n = 2
                    Else
                        n = 22
                    End If
                Else
                    n = 12
                End If
            ElseIf (CellLeft.Cage.Index = Cage.Index) Then
                n = 7
            Else
                n = 17
            End If
            If Puzzle.DigitsPlaced = 81 Then Return n + 4
            If IsFiltered Then
                If (IsHighlighted) Then Return n + 3
                Return n + 1
            End If
            If (IsHighlighted) Then Return n + 2
            Return n
        End If
        If (Puzzle.DigitsPlaced = 81) Then
            If (Puzzle.HasCages = False) Then Return 6
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 2
        Return 0
    End Function

    ''' <summary>
    ''' Uses CellDown, CellRight and CellRight.CellDown for the base, with the same offsets as the
    ''' other corners.
    ''' </summary>
    Private Function BottomRightImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 6
            Return 2
        End If
        If (Cage.IsActive = True) Then
            Dim n As Integer
            If (CellDown.Cage.Index = Cage.Index) Then
                If (CellRight.Cage.Index = Cage.Index) Then
                    If (CellRight.CellDown.Cage.Index = Cage.Index) Then
                        n = 2
                    Else
                        n = 22
                    End If
                Else
                    n = 12
                End If
            ElseIf (CellRight.Cage.Index = Cage.Index) Then
                n = 7
            Else
                n = 17
            End If
            If Puzzle.DigitsPlaced = 81 Then Return n + 4
            If IsFiltered Then
                If (IsHighlighted) Then Return n + 3
                Return n + 1
            End If
            If (IsHighlighted) Then Return n + 2
            Return n
        End If
        If (Puzzle.DigitsPlaced = 81) Then
            If (Puzzle.HasCages = False) Then Return 6
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 2
        Return 0
    End Function

    ''' <summary>
    ''' Uses CellUp, CellRight and CellRight.CellUp for the base, with the same offsets as the other
    ''' corners.
    ''' </summary>
    Private Function TopRightImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 6     ' single cage solved
            Return 2
        End If
        If (Cage.IsActive = True) Then
            Dim n As Integer
            If (CellUp.Cage.Index = Cage.Index) Then
                If (CellRight.Cage.Index = Cage.Index) Then
                    If (CellRight.CellUp.Cage.Index = Cage.Index) Then
                        n = 2
                    Else
                        n = 22
                    End If
                Else
                    n = 12
                End If
            ElseIf (CellRight.Cage.Index = Cage.Index) Then
                n = 7
            Else
                n = 17
            End If
            If Puzzle.DigitsPlaced = 81 Then Return n + 4
            If IsFiltered Then
                If (IsHighlighted) Then Return n + 3
                Return n + 1
            End If
            If (IsHighlighted) Then Return n + 2
            Return n
        End If
        If (Puzzle.DigitsPlaced = 81) Then
            If (Puzzle.HasCages = False) Then Return 6
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 2
        Return 0
    End Function

    ''' <summary>
    ''' Mirrors TopImageID, comparing against CellDown instead of CellUp.
    ''' </summary>
    Private Function BottomImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then                        ' case 1: play - cage root
            If (Puzzle.DigitsPlaced = 81) Then Return 11
            Return 7
        End If
        If (Cage.IsActive = True) Then
            If (CellDown.Cage.Index = Cage.Index) Then                          ' case 2: part - part
                If (Puzzle.DigitsPlaced = 81) Then Return 11                 ' single cage solved
                If (IsFiltered) Then
                    If (IsHighlighted) Then Return 10
                    Return 9
                End If
                If (IsHighlighted) Then Return 8
                Return 7
            End If
            If (Puzzle.DigitsPlaced = 81) Then Return 6                 ' case 3: else single solved
            If (IsFiltered) Then
                If (IsHighlighted) Then Return 5
                Return 4
            End If
            If (IsHighlighted) Then Return 3
            Return 2
        End If
        If (Puzzle.DigitsPlaced = 81) Then                         ' case 4: all cages solved
            If (Puzzle.HasCages = False) Then Return 11
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 7
        Return 0
    End Function

    ''' <summary>
    ''' Compares against CellLeft, using the same two bands as the top and bottom edges.
    ''' </summary>
    Private Function LeftImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 11                 ' single cage solved
            Return 7
        End If
        If (Cage.IsActive = True) Then
            If (CellLeft.Cage.Index = Cage.Index) Then
                If Puzzle.DigitsPlaced = 81 Then Return 11                 ' single cage solved
                If IsFiltered Then
                    If (IsHighlighted) Then Return 10
                    Return 9
                End If
                If (IsHighlighted) Then Return 8
                Return 7
            End If
            If Puzzle.DigitsPlaced = 81 Then Return 6                 ' single cage solved
            If IsFiltered Then
                If (IsHighlighted) Then Return 5
                Return 4
            End If
            If (IsHighlighted) Then Return 3
            Return 2
        End If
        If (Puzzle.DigitsPlaced = 81) Then
            If (Puzzle.HasCages = False) Then Return 11
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 7
        Return 0
    End Function

    ''' <summary>
    ''' Compares against CellRight, using the same two bands as the other edges.
    ''' </summary>
    Private Function RightImageID() As Integer
        If (Puzzle.PlayMode = True) And (Puzzle.HasMultiCellCages = False) Then
            If (Puzzle.DigitsPlaced = 81) Then Return 11    ' single cage solved
            Return 7
        End If
        If (Cage.IsActive = True) Then
            If (CellRight.Cage.Index = Cage.Index) Then
                If (Puzzle.DigitsPlaced = 81) Then Return 11            ' all cages solved
                If (IsFiltered) Then
                    If (IsHighlighted) Then Return 10
                    Return 9
                End If
                If (IsHighlighted) Then Return 8
                Return 7
            End If
            If (Puzzle.DigitsPlaced = 81) Then Return 6     ' single cage solved
            If (IsFiltered) Then
                If (IsHighlighted) Then Return 5
                Return 4
            End If
            If (IsHighlighted) Then Return 3
            Return 2
        End If
        If (Puzzle.DigitsPlaced = 81) Then                   ' all cages solved
            If (Puzzle.HasCages = False) Then Return 11
            Return 1
        End If
        If (Puzzle.HasCages = False) Then Return 7
        Return 0
    End Function

    ''' <summary>
    ''' Draws in layers: first the nine border images, then the selector and diagonals, then this
    ''' cage's sum and corner strokes, then neighbour-cage strokes, nonet borders and finally text.
    ''' Any exception stops the rest of this cell's drawing without being reported.
    ''' </summary>
    Public Sub Paint(ByVal g As Graphics)
        Try
            Dim pen As Pen                  ' cage "fillin" pen
            ' The fill pen only blanks the inner cage corners below. A solved grid uses Ivory. In
            ' play mode, highlighting raises the pen to CageBackHi, and a matching filter digit
            ' overrides that with FilterLoPen or FilterHiPen.
            If Puzzle.DigitsPlaced = 81 Then
                pen = Pens.Ivory
            Else
                pen = CellPainter.CageBack
                If (Puzzle.PlayMode) Then                                                   ' ******** velocity change **********
                    ' VB's And binds tighter than Or, so this reads (Selected And Not subtracted)
                    ' Or AddToSum, which is the same rule as IsHighlighted.
                    If (Cage.Selected) And (SubtractFromSum = False) Or (AddToSum) Then
                        pen = CellPainter.CageBackHi
                    End If
                    If (Puzzle.FilterDigit > 0) Then
                        If Candidates(Puzzle.FilterDigit).Available Then
                            pen = CellPainter.FilterLoPen
                            If (Cage.Selected) And (SubtractFromSum = False) Or (AddToSum) Then
                                pen = CellPainter.FilterHiPen
                            End If
                        End If
                    End If
                End If
            End If

            ' The centre image is inset 4 px, and the edge strips start 2 px in. The right and
            ' bottom pieces sit 3 px before XR and YB. The corners are drawn last, over the ends
            ' of the edges.
            g.DrawImage(CellPainter.CenterImages(CenterImageID), X + 4, Y + 4)
            g.DrawImage(CellPainter.TopImages(TopImageID), X + 2, Y)
            g.DrawImage(CellPainter.LeftImages(LeftImageID), X, Y + 2)
            g.DrawImage(CellPainter.RightImages(RightImageID), XR - 3, Y + 2)
            g.DrawImage(CellPainter.BottomImages(BottomImageID), X + 2, YB - 3)

            g.DrawImage(CellPainter.TopLeftImages(TopLeftImageID), X, Y)
            g.DrawImage(CellPainter.TopRightImages(TopRightImageID), XR - 3, Y)
            g.DrawImage(CellPainter.BottomLeftImages(BottomLeftImageID), X, YB - 3)
            g.DrawImage(CellPainter.BottomRightImages(BottomRightImageID), XR - 3, YB - 3)

            ' Only the puzzle's selected cell gets the selector, inset 4 px on every side.
            If (Puzzle.Selected Is Me) And (Puzzle.ShowSelector) Then
                g.DrawRectangle(CellPainter.Selector, XL + 4, Y + 4, CellPainter.Width3 - 8, CellPainter.Height3 - 8)
            End If

            If (Puzzle.Diagonals.Enforce) Then                                                                      ' do a solution always, but ONLY if dig enf
                If (InDiagonal0) Then g.DrawLine(CellPainter.PenDiagonal, X, Y, X + CellPainter.Width3, Y + CellPainter.Height3)
                If (InDiagonal1) Then g.DrawLine(CellPainter.PenDiagonal, X, Y + CellPainter.Height3, X + CellPainter.Width3, Y)
            End If

            ' Cleared once the cell has been drawn from its current state; every state-changing
            ' method sets it again.
            Changed = False
            Dim partiallyInCages As Boolean = False
            Dim partiallyInCagesRight As Boolean = False
            ' The cage's own sum and corner strokes appear only for active cages.
            If Me.Cage.IsActive Then
                ' EdgeUp, EdgeDown, EdgeLeft and EdgeRight are 2 when the neighbour on that side lies
                ' outside this cage and 0 when it shares it.
                Dim EdgeUp As Integer = 2                                                   ' second usually
                If (CellUp.Cage.Index = Cage.Index) Then EdgeUp = 0                         ' zero if cell above in cage
                Dim EdgeDown As Integer = 2
                If (CellDown.Cage.Index = Cage.Index) Then EdgeDown = 0
                Dim EdgeLeft As Integer = 2
                If (CellLeft.Cage.Index = Cage.Index) Then EdgeLeft = 0
                Dim EdgeRight As Integer = 2
                If (CellRight.Cage.Index = Cage.Index) Then EdgeRight = 0

                ' Taken once, so all strokes for this cage in this pass share one pen.
                Dim cp As Pen = CagePen

                ' The sum goes on the cage root: for multi-cell cages in play mode, or for any
                ' cage in edit mode. An Eraser line first wipes the border under the label, 14 px
                ' long for two-digit sums such as 23 and 9 px otherwise.
                If (IsCageRoot) And ((Cage.Cells.Count > 1) Or (Puzzle.PlayMode = False)) Then
                    If Cage.StartSum > 9 Then
                        g.DrawLine(CellPainter.Eraser, X + 4, Y + 2, X + 18, Y + 2)
                    Else
                        g.DrawLine(CellPainter.Eraser, X + 4, Y + 2, X + 13, Y + 2)
                    End If
                    If Puzzle.DigitsPlaced = 81 Then
                        g.DrawString(Cage.StartSum.ToString, CellPainter.SFont, CellPainter.ForeSum3, X + 3, Y - 2)
                    Else
                        If (Puzzle.PlayMode) And (Cage.Selected) Then
                            g.DrawString(Cage.StartSum.ToString, CellPainter.SFont, CellPainter.ForeSum2, X + 3, Y - 2)
                        Else
                            g.DrawString(Cage.StartSum.ToString, CellPainter.SFont, CellPainter.ForeSum1, X + 3, Y - 2)
                        End If
                    End If
                End If

                ' Both neighbours at this corner lie outside the cage while the diagonal cell is
                ' inside, so the outline turns in here. Five fill-pen strokes blank a small patch,
                ' and two cage-pen strokes draw the turn. partiallyInCages then keeps the
                ' neighbour-cage stroke below off this corner.
                If (EdgeUp = 2) And (EdgeLeft = 2) And (CellUp.CellLeft.Cage.Index = Cage.Index) Then     ' jag in top left corner
                    partiallyInCages = True             ' prevents drawing redundant stuff
                    g.DrawLine(pen, Me.XL + 0, Me.YT + 0, Me.XL + 2, Me.YT + 2)
                    g.DrawLine(pen, Me.XL + 1, Me.YT + 0, Me.XL + 3, Me.YT + 2)
                    g.DrawLine(pen, Me.XL + 0, Me.YT + 1, Me.XL + 2, Me.YT + 3)
                    g.DrawLine(pen, Me.XL + 0, Me.YT + 2, Me.XL + 2, Me.YT + 4)
                    g.DrawLine(pen, Me.XL + 2, Me.YT + 0, Me.XL + 4, Me.YT + 2)
                    g.DrawLine(cp, Me.XL + 0, Me.YT + 3, Me.XL + 2, Me.YT + 5)
                    g.DrawLine(cp, Me.XL + 3, Me.YT + 0, Me.XL + 5, Me.YT + 2)
                End If

                ' The same inner-corner treatment at the top-right corner, with no flag set.
                If (EdgeUp = 2) And (EdgeRight = 2) And (CellUp.CellRight.Cage.Index = Cage.Index) Then    ' jag in top right corner
                    g.DrawLine(pen, Me.XR - 0, Me.YT + 0, Me.XR - 2, Me.YT + 2)
                    g.DrawLine(pen, Me.XR - 1, Me.YT + 0, Me.XR - 3, Me.YT + 2)
                    g.DrawLine(pen, Me.XR - 0, Me.YT + 1, Me.XR - 2, Me.YT + 3)
                    g.DrawLine(pen, Me.XR - 0, Me.YT + 2, Me.XR - 2, Me.YT + 4)
                    g.DrawLine(pen, Me.XR - 2, Me.YT + 0, Me.XR - 4, Me.YT + 2)
                    g.DrawLine(cp, Me.XR - 0, Me.YT + 3, Me.XR - 2, Me.YT + 5)
                    g.DrawLine(cp, Me.XR - 3, Me.YT + 0, Me.XR - 5, Me.YT + 2)
                End If

                ' The same inner-corner treatment at the bottom-left corner, with no flag set.
                If (EdgeDown = 2) And (EdgeLeft = 2) And (CellDown.CellLeft.Cage.Index = Cage.Index) Then
                    g.DrawLine(pen, Me.XL + 0, Me.YB - 0, Me.XL + 2, Me.YB - 2)
                    g.DrawLine(pen, Me.XL + 1, Me.YB - 0, Me.XL + 3, Me.YB - 2)
                    g.DrawLine(pen, Me.XL + 0, Me.YB - 1, Me.XL + 2, Me.YB - 3)
                    g.DrawLine(pen, Me.XL + 0, Me.YB - 2, Me.XL + 2, Me.YB - 4)
                    g.DrawLine(pen, Me.XL + 2, Me.YB - 0, Me.XL + 4, Me.YB - 2)
                    g.DrawLine(cp, Me.XL + 0, Me.YB - 3, Me.XL + 2, Me.YB - 5)
                    g.DrawLine(cp, Me.XL + 3, Me.YB - 0, Me.XL + 5, Me.YB - 2)
                End If

                ' The same inner-corner treatment at the bottom-right corner;
                ' partiallyInCagesRight then guards the lower neighbour's stroke there.
                If (EdgeDown = 2) And (EdgeRight = 2) And (CellDown.CellRight.Cage.Index = Cage.Index) Then
                    partiallyInCagesRight = True
                    g.DrawLine(pen, Me.XR - 0, Me.YB - 0, Me.XR - 2, Me.YB - 2)
                    g.DrawLine(pen, Me.XR - 1, Me.YB - 0, Me.XR - 3, Me.YB - 2)
                    g.DrawLine(pen, Me.XR - 0, Me.YB - 1, Me.XR - 2, Me.YB - 3)
                    g.DrawLine(pen, Me.XR - 0, Me.YB - 2, Me.XR - 2, Me.YB - 4)
                    g.DrawLine(pen, Me.XR - 2, Me.YB - 0, Me.XR - 4, Me.YB - 2)
                    g.DrawLine(cp, Me.XR - 0, Me.YB - 3, Me.XR - 2, Me.YB - 5)
                    g.DrawLine(cp, Me.XR - 3, Me.YB - 0, Me.XR - 5, Me.YB - 2)
                End If

            End If

            ' When the cell above belongs to another active cage that also holds the cell to the
            ' left but not the cell above-left, that cage turns at this cell's corner. The short
            ' stroke is drawn in that cage's own pen, so its colour matches the rest of its
            ' outline.
            If (CellUp.Cage.IsActive) And (Me.Cage.Index <> CellUp.Cage.Index) Then
                If (Not partiallyInCages) AndAlso ((CellLeft.Cage.Index = CellUp.Cage.Index) And (CellUp.CellLeft.Cage.Index <> CellUp.Cage.Index)) Then
                    g.DrawLine(CellUp.CagePen, XL + 0, YT + 1, XL + 2, YT - 1)
                End If
                If (CellRight.Cage.Index = CellUp.Cage.Index) And (CellUp.CellRight.Cage.Index <> CellUp.Cage.Index) Then
                    g.DrawLine(CellUp.CagePen, XR - 0, YT + 1, XR - 2, YT - 1)
                End If
            End If

            ' The same check for the cage below, at this cell's bottom-left and bottom-right
            ' corners.
            If (CellDown.Cage.IsActive) And (Me.Cage.Index <> CellDown.Cage.Index) Then
                If (CellLeft.Cage.Index = CellDown.Cage.Index) And (CellDown.CellLeft.Cage.Index <> CellDown.Cage.Index) Then
                    g.DrawLine(CellDown.CagePen, XL + 0, YB - 1, XL + 2, YB + 1)
                End If
                If (Not partiallyInCagesRight) AndAlso ((CellRight.Cage.Index = CellDown.Cage.Index) And (CellDown.CellRight.Cage.Index <> CellDown.Cage.Index)) Then
                    g.DrawLine(CellDown.CagePen, XR - 0, YB - 1, XR - 2, YB + 1)
                End If
            End If

            ' Where a neighbour lies in another box or jigsaw region, a BoxBorder line runs along
            ' that side. If the same cage spans the border, BoxBorderD is laid over it, stopping 2
            ' px short at each end.
            If (Puzzle.UseNonets) And (Puzzle.ThickNonetBorders) Then
                If CellUp.Box IsNot Me.Box Then
                    g.DrawLine(CellPainter.BoxBorder, X, Y, X + CellPainter.Width, Y)
                    If CellUp.Cage Is Me.Cage Then g.DrawLine(CellPainter.BoxBorderD, X + 2, Y, X + CellPainter.Width3 - 2, Y)
                End If
                If CellLeft.Box IsNot Me.Box Then
                    g.DrawLine(CellPainter.BoxBorder, X, Y, X, Y + CellPainter.Height)
                    If CellLeft.Cage Is Me.Cage Then g.DrawLine(CellPainter.BoxBorderD, X, Y + 2, X, Y + CellPainter.Height3 - 2)
                End If
                If CellDown.Box IsNot Me.Box Then
                    g.DrawLine(CellPainter.BoxBorder, X, Y + CellPainter.Height3, X + CellPainter.Width, Y + CellPainter.Height3)
                    If CellDown.Cage Is Me.Cage Then g.DrawLine(CellPainter.BoxBorderD, X + 2, Y + CellPainter.Height3, X + CellPainter.Width3 - 2, Y + CellPainter.Height3)
                End If
                If CellRight.Box IsNot Me.Box Then
                    g.DrawLine(CellPainter.BoxBorder, X + CellPainter.Width3, Y, X + CellPainter.Width3, Y + CellPainter.Height)
                    If CellRight.Cage Is Me.Cage Then g.DrawLine(CellPainter.BoxBorderD, X + CellPainter.Width3, Y + 2, X + CellPainter.Width3, Y + CellPainter.Height3 - 2)
                End If
            End If

            ' Edit mode shows Solution, in red when the cage's DuplicateSolutions reports it as a
            ' repeat. Play mode shows either the placed digit or pencil marks.
            If (Puzzle.PlayMode) Or (Puzzle.HasSolution) Then
                If (Puzzle.PlayMode = False) Then
                    If (Cage.DuplicateSolutions(Solution)) Then
                        g.DrawString(Solution.ToString, CellPainter.BFont, Brushes.Red, X + 11, Y + 9)
                    Else
                        g.DrawString(Solution.ToString, CellPainter.BFont, CellPainter.ForeMarkup, X + 11, Y + 9)
                    End If
                ElseIf (Digit > 0) Then
                    Dim s As String = Digit.ToString
                    ' Outside active cages the digit becomes a letter when ShowLetters is on, or
                    ' when a crossword puzzle is fully solved. For example, digit 3 shows
                    ' Letters(2).
                    If (Me.Cage.IsActive = False) AndAlso ((Puzzle.ShowLetters) Or ((Puzzle.DigitsPlaced = 81) And (Puzzle.UseCrossWords))) Then s = Puzzle.Letters(Digit - 1).ToString
                    If (Puzzle.DigitsPlaced = 81) Then
                        g.DrawString(s, CellPainter.BFont, Brushes.Tan, X + 11, Y + 9)
                    Else
                        ' A solved grid draws every digit in tan. Otherwise SubtractFromSum takes
                        ' precedence over AddToSum or a selected cage.
                        If (SubtractFromSum) Then
                            g.DrawString(s, CellPainter.BFont, CellPainter.ForeDigitS, X + 11, Y + 9)
                        ElseIf (AddToSum) Or (Me.Cage.Selected) Then
                            g.DrawString(s, CellPainter.BFont, CellPainter.ForeDigitA, X + 11, Y + 9)
                        Else
                            g.DrawString(s, CellPainter.BFont, CellPainter.ForeDigit, X + 11, Y + 9)
                        End If
                    End If
                ElseIf (Puzzle.ShowMarkers) Or (Puzzle.ShowLetters) Then
                    For i As Integer = 1 To 9
                        If (Candidates(i).Available) Then
                            ' Pencil marks form a 3x3 grid with 11 px columns and 10 px rows,
                            ' offset 6 px. For example, digit 5 lands at X+17, Y+16, and digit 9
                            ' at X+28, Y+26.
                            Dim p As Integer = X + ((i - 1) Mod 3) * 11 + 6
                            Dim q As Integer = Y + ((i - 1) \ 3) * 10 + 6
                            Dim s As String = i.ToString
                            If (Puzzle.ShowLetters) And (Me.Cage.IsActive = False) Then
                                s = Puzzle.Letters(i - 1).ToString()
                            End If
                            If Me.Cage.Selected Then
                                g.DrawString(s, CellPainter.SFont, CellPainter.ForeMarkupS, p, q)
                            Else
                                g.DrawString(s, CellPainter.SFont, CellPainter.ForeMarkup, p, q)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows Paint's geometry shifted by PoX and PoY, but skips the centre image and the
    ''' selector, uses only white, black and gray, and prints text only in play mode. The same image
    ''' pickers are used, so the current filter and highlight state still affects the borders.
    ''' </summary>
    Public Sub Print(ByVal g As Graphics, ByVal PoX As Integer, ByVal PoY As Integer)
        Try
            Dim pen1 As Pen = Pens.White            ' cage back
            Dim pen2 As Pen = Pens.Black            ' cage back
            Dim bru As SolidBrush = Brushes.Black ' text brush
            g.DrawImage(CellPainter.TopImages(TopImageID), PoX + X + 2, PoY + Y)
            g.DrawImage(CellPainter.LeftImages(LeftImageID), PoX + X, PoY + Y + 2)
            g.DrawImage(CellPainter.RightImages(RightImageID), PoX + XR - 3, PoY + Y + 2)
            g.DrawImage(CellPainter.BottomImages(BottomImageID), PoX + X + 2, PoY + YB - 3)

            g.DrawImage(CellPainter.TopLeftImages(TopLeftImageID), PoX + X, PoY + Y)
            g.DrawImage(CellPainter.TopRightImages(TopRightImageID), PoX + XR - 3, PoY + Y)
            g.DrawImage(CellPainter.BottomLeftImages(BottomLeftImageID), PoX + X, PoY + YB - 3)
            g.DrawImage(CellPainter.BottomRightImages(BottomRightImageID), PoX + XR - 3, PoY + YB - 3)
            If (Puzzle.Diagonals.Enforce) Then
                If (InDiagonal0) Then g.DrawLine(CellPainter.PenDiagonal, PoX + X, PoY + Y, PoX + X + CellPainter.Width3, PoY + Y + CellPainter.Height3)
                If (InDiagonal1) Then g.DrawLine(CellPainter.PenDiagonal, PoX + X, PoY + Y + CellPainter.Height3, PoX + X + CellPainter.Width3, PoY + Y)
            End If

            ' Cleared here too, so printing also counts as drawing the current state.
            Changed = False
            Dim partiallyInCages As Boolean = False
            Dim partiallyInCagesRight As Boolean = False
            If Me.Cage.IsActive Then
                ' EdgeUp, EdgeDown, EdgeLeft and EdgeRight are 2 when that neighbour is outside this cage
                ' and 0 when it shares it.
                Dim EdgeUp As Integer = 2                                                   ' second usually
                If (CellUp.Cage.Index = Cage.Index) Then EdgeUp = 0                              ' zero if cell above in cage
                Dim EdgeDown As Integer = 2
                If (CellDown.Cage.Index = Cage.Index) Then EdgeDown = 0
                Dim EdgeLeft As Integer = 2
                If (CellLeft.Cage.Index = Cage.Index) Then EdgeLeft = 0
                Dim EdgeRight As Integer = 2
                If (CellRight.Cage.Index = Cage.Index) Then EdgeRight = 0

                ' The sum label is always black, with a white line wiping the border behind it,
                ' whatever the selection or solved state.
                If (IsCageRoot) And ((Cage.Cells.Count > 1) Or (Puzzle.PlayMode = False)) Then
                    If Cage.StartSum > 9 Then
                        g.DrawLine(pen1, PoX + X + 4, PoY + Y + 2, PoX + X + 18, PoY + Y + 2)
                    Else
                        g.DrawLine(pen1, PoX + X + 4, PoY + Y + 2, PoX + X + 13, PoY + Y + 2)
                    End If
                    g.DrawString(Cage.StartSum.ToString, CellPainter.SFont, bru, PoX + X + 3, PoY + Y - 2)
                End If

                ' Inner corners are blanked in white and outlined in black, matching Paint's fill
                ' and cage pens.
                If (EdgeUp = 2) And (EdgeLeft = 2) And (CellUp.CellLeft.Cage.Index = Cage.Index) Then     ' jag in top left corner
                    partiallyInCages = True             ' prevents drawing redundant stuff
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YT + 0, PoX + Me.XL + 2, PoY + YT + 2)
                    g.DrawLine(pen1, PoX + Me.XL + 1, PoY + YT + 0, PoX + Me.XL + 3, PoY + YT + 2)
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YT + 1, PoX + Me.XL + 2, PoY + YT + 3)
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YT + 2, PoX + Me.XL + 2, PoY + YT + 4)
                    g.DrawLine(pen1, PoX + Me.XL + 2, PoY + YT + 0, PoX + Me.XL + 4, PoY + YT + 2)
                    g.DrawLine(pen2, PoX + Me.XL + 0, PoY + YT + 3, PoX + Me.XL + 2, PoY + YT + 5)
                    g.DrawLine(pen2, PoX + Me.XL + 3, PoY + YT + 0, PoX + Me.XL + 5, PoY + YT + 2)
                End If

                If (EdgeUp = 2) And (EdgeRight = 2) And (CellUp.CellRight.Cage.Index = Cage.Index) Then    ' jag in top right corner
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YT + 0, PoX + Me.XR - 2, PoY + YT + 2)
                    g.DrawLine(pen1, PoX + Me.XR - 1, PoY + YT + 0, PoX + Me.XR - 3, PoY + YT + 2)
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YT + 1, PoX + Me.XR - 2, PoY + YT + 3)
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YT + 2, PoX + Me.XR - 2, PoY + YT + 4)
                    g.DrawLine(pen1, PoX + Me.XR - 2, PoY + YT + 0, PoX + Me.XR - 4, PoY + YT + 2)
                    g.DrawLine(pen2, PoX + Me.XR - 0, PoY + YT + 3, PoX + Me.XR - 2, PoY + YT + 5)
                    g.DrawLine(pen2, PoX + Me.XR - 3, PoY + YT + 0, PoX + Me.XR - 5, PoY + YT + 2)
                End If

                If (EdgeDown = 2) And (EdgeLeft = 2) And (CellDown.CellLeft.Cage.Index = Cage.Index) Then
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YB - 0, PoX + Me.XL + 2, PoY + YB - 2)
                    g.DrawLine(pen1, PoX + Me.XL + 1, PoY + YB - 0, PoX + Me.XL + 3, PoY + YB - 2)
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YB - 1, PoX + Me.XL + 2, PoY + YB - 3)
                    g.DrawLine(pen1, PoX + Me.XL + 0, PoY + YB - 2, PoX + Me.XL + 2, PoY + YB - 4)
                    g.DrawLine(pen1, PoX + Me.XL + 2, PoY + YB - 0, PoX + Me.XL + 4, PoY + YB - 2)
                    g.DrawLine(pen2, PoX + Me.XL + 0, PoY + YB - 3, PoX + Me.XL + 2, PoY + YB - 5)
                    g.DrawLine(pen2, PoX + Me.XL + 3, PoY + YB - 0, PoX + Me.XL + 5, PoY + YB - 2)
                End If

                If (EdgeDown = 2) And (EdgeRight = 2) And (CellDown.CellRight.Cage.Index = Cage.Index) Then
                    partiallyInCagesRight = True
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YB - 0, PoX + Me.XR - 2, PoY + YB - 2)
                    g.DrawLine(pen1, PoX + Me.XR - 1, PoY + YB - 0, PoX + Me.XR - 3, PoY + YB - 2)
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YB - 1, PoX + Me.XR - 2, PoY + YB - 3)
                    g.DrawLine(pen1, PoX + Me.XR - 0, PoY + YB - 2, PoX + Me.XR - 2, PoY + YB - 4)
                    g.DrawLine(pen1, PoX + Me.XR - 2, PoY + YB - 0, PoX + Me.XR - 4, PoY + YB - 2)
                    g.DrawLine(pen2, PoX + Me.XR - 0, PoY + YB - 3, PoX + Me.XR - 2, PoY + YB - 5)
                    g.DrawLine(pen2, PoX + Me.XR - 3, PoY + YB - 0, PoX + Me.XR - 5, PoY + YB - 2)
                End If

            End If

            ' Neighbour-cage corner strokes are always black on paper.
            If (CellUp.Cage.IsActive) And (Me.Cage.Index <> CellUp.Cage.Index) Then
                If (Not partiallyInCages) AndAlso ((CellLeft.Cage.Index = CellUp.Cage.Index) And (CellUp.CellLeft.Cage.Index <> CellUp.Cage.Index)) Then
                    g.DrawLine(pen2, PoX + XL + 0, PoY + YT + 1, PoX + XL + 2, PoY + YT - 1)
                End If
                If (CellRight.Cage.Index = CellUp.Cage.Index) And (CellUp.CellRight.Cage.Index <> CellUp.Cage.Index) Then
                    g.DrawLine(pen2, PoX + XR - 0, PoY + YT + 1, PoX + XR - 2, PoY + YT - 1)
                End If
            End If

            If (CellDown.Cage.IsActive) And (Me.Cage.Index <> CellDown.Cage.Index) Then
                If (CellLeft.Cage.Index = CellDown.Cage.Index) And (CellDown.CellLeft.Cage.Index <> CellDown.Cage.Index) Then
                    g.DrawLine(pen2, PoX + XL + 0, PoY + YB - 1, PoX + XL + 2, PoY + YB + 1)
                End If
                If (Not partiallyInCagesRight) AndAlso ((CellRight.Cage.Index = CellDown.Cage.Index) And (CellDown.CellRight.Cage.Index <> CellDown.Cage.Index)) Then
                    g.DrawLine(pen2, PoX + XR - 0, PoY + YB - 1, PoX + XR - 2, PoY + YB + 1)
                End If
            End If

            ' Nonet borders are full-length black lines, without the cage overlay Paint adds.
            If (Puzzle.UseNonets) And (Puzzle.ThickNonetBorders) Then
                If CellUp.Box IsNot Me.Box Then g.DrawLine(pen2, PoX + X, PoY + Y, PoX + X + CellPainter.Width, PoY + Y)
                If CellLeft.Box IsNot Me.Box Then g.DrawLine(pen2, PoX + X, PoY + Y, PoX + X, PoY + Y + CellPainter.Height)
                If CellDown.Box IsNot Me.Box Then g.DrawLine(pen2, PoX + X, PoY + Y + CellPainter.Height3, PoX + X + CellPainter.Width, PoY + Y + CellPainter.Height3)
                If CellRight.Box IsNot Me.Box Then g.DrawLine(pen2, PoX + X + CellPainter.Width3, PoY + Y, PoX + X + CellPainter.Width3, PoY + Y + CellPainter.Height)
            End If

            ' Only placed digits print, plus gray pencil marks when PrintMarkers is on; Solution
            ' is never printed.
            If (Puzzle.PlayMode) Then
                If (Digit > 0) Then
                    g.DrawString(Digit.ToString, CellPainter.BFont, bru, PoX + X + 11, PoY + Y + 9)
                ElseIf (Puzzle.PrintMarkers) Then
                    For i As Integer = 1 To 9
                        If (Candidates(i).Available) Then
                            Dim p As Integer = PoX + X + ((i - 1) Mod 3) * 11 + 6
                            Dim q As Integer = PoY + Y + ((i - 1) \ 3) * 10 + 6
                            g.DrawString(i.ToString, CellPainter.SFont, Brushes.Gray, p, q)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A solved grid comes first, then a selected cage in play mode, then the normal pen.
    ''' Neighbouring cells call this on the cage's own cell so that strokes keep that cage's colour.
    ''' </summary>
    Public ReadOnly Property CagePen() As Pen
        Get
            If (Puzzle.DigitsPlaced = 81) Then
                Return CellPainter.ForeCage3
            ElseIf (Puzzle.PlayMode) And (Cage.Selected) Then
                Return CellPainter.ForeCage2
            End If
            Return CellPainter.ForeCage1
        End Get
    End Property

#End Region

#Region " M E T H O D S - n a v i g a t i o n "

    ''' <summary>
    ''' Wraps within the row: from column 0 it goes to column 8 (Index 9 gives 17), and from column
    ''' 8 right goes to column 0 (17 gives 9).
    ''' </summary>
    Public Function NavigateLeft() As Integer
        If ColIndex = 0 Then Return Index + 8
        Return Index - 1
    End Function

    Public Function NavigateRight() As Integer
        If ColIndex = 8 Then Return Index - 8
        Return Index + 1
    End Function

    ''' <summary>
    ''' Wraps within the column: down from row 8 goes to row 0 (Index 80 gives 8), and up from row 0
    ''' goes to row 8 (Index 3 gives 75).
    ''' </summary>
    Public Function NavigateDown() As Integer
        If RowIndex = 8 Then Return Index - 72
        Return Index + 9
    End Function

    Public Function NavigateUp() As Integer
        If RowIndex = 0 Then Return Index + 72
        Return Index - 9
    End Function

    ''' <summary>
    ''' Pulls the neighbour in that direction into this cell's cage and returns its index. The
    ''' lookup wraps like the Navigate methods, so connecting left from column 0 takes column 8 of
    ''' the same row.
    ''' </summary>
    Public Function ConnectLeft() As Integer
        IntoMyCage(Puzzle.Cells(NavigateLeft))
        Return NavigateLeft()
    End Function

    Public Function ConnectRight() As Integer
        IntoMyCage(Puzzle.Cells(NavigateRight))
        Return NavigateRight()
    End Function

    Public Function ConnectDown() As Integer
        IntoMyCage(Puzzle.Cells(NavigateDown))
        Return NavigateDown()
    End Function

    Public Function ConnectUp() As Integer
        IntoMyCage(Puzzle.Cells(NavigateUp))
        Return NavigateUp()
    End Function

#End Region

#Region " M E T H O D S - f u n c t i o n a l i t y "

    ''' <summary>
    ''' Returns False and records nothing for an empty cell. The ClearDigit effect goes onto a new
    ''' move from Moves.Add(). The cage and member node hear of the old digit before Digit is
    ''' zeroed, since ClearDigit is passed that digit.
    ''' </summary>
    Public Function ProcessDelete() As Boolean
        If Digit = 0 Then Return False
        Puzzle.Moves.Add().AddEffect(Index, Digit, MoveType.ClearDigit)
        Puzzle.DigitsPlaced -= 1
        Cage.ClearDigit(Me, Digit)
        If MemberNode IsNot Nothing Then MemberNode.ClearDigit()
        Digit = 0
        Changed = True
        Return True
    End Function

    ''' <summary>
    ''' Fills the cell only when it is empty and exactly one candidate remains. For example, {6}
    ''' places 6, while {2, 6} returns False on reaching 6. ForceNew is set first because
    ''' ProcessDigit writes its effects to Moves.LatestMove.
    ''' </summary>
    Public Function AutoFill() As Boolean
        If Digit > 0 Then Return False  ' erase first to add
        Dim d As Integer = 0
        For n As Integer = 1 To 9
            If Candidates(n).Available Then
                If d > 0 Then Return False      ' more than one
                d = n
            End If
        Next
        ' Reached when no candidate is left at all.
        If d = 0 Then Return False  ' shouldn't get here
        Puzzle.Moves.ForceNew = True
        Return ProcessDigit(d)
    End Function

    ''' <summary>
    ''' Word cages are indexed by position along the word. For example, a HorCage starting in column
    ''' 2 gets position 3 for a cell in column 5.
    ''' </summary>
    Public Sub DisableCandidate(ByVal d As Integer)
        AvailableCount -= 1
        If (Puzzle.UseCrossWords) Then
            If HorCage IsNot Nothing Then HorCage.DisableCandidate(Column.Index - HorCage.Cells(0).Column.Index, d)
            If VerCage IsNot Nothing Then VerCage.DisableCandidate(Row.Index - VerCage.Cells(0).Row.Index, d)
        End If
    End Sub

    ''' <summary>
    ''' Word cages rebuild all their candidates with RestoreCandidates rather than restoring a
    ''' single position.
    ''' </summary>
    Public Sub EnableCandidate(ByVal d As Integer)
        AvailableCount += 1
        If (Puzzle.UseCrossWords) Then
            If HorCage IsNot Nothing Then HorCage.RestoreCandidates()
            If VerCage IsNot Nothing Then VerCage.RestoreCandidates()
        End If
    End Sub

    ''' <summary>
    ''' The replay counterpart of ProcessDelete: the same counter, cage and member node steps, but
    ''' no move is recorded.
    ''' </summary>
    Public Sub UndoDigit()
        If Digit = 0 Then Exit Sub
        Puzzle.DigitsPlaced -= 1
        Cage.ClearDigit(Me, Digit)
        If MemberNode IsNot Nothing Then MemberNode.ClearDigit()
        Digit = 0
        Changed = True
    End Sub

    ''' <summary>
    ''' Replays a placement by updating the counter, cage, word cages and member node. Unlike
    ''' ProcessDigit, it records no move, shows no dialog and eliminates no candidates.
    ''' </summary>
    Public Sub RedoDigit(ByVal d As Integer)
        If Digit = d Then Exit Sub
        Puzzle.DigitsPlaced += 1
        Digit = d
        Cage.PlaceDigit(Me, d)
        If (Puzzle.UseCrossWords) Then
            If HorCage IsNot Nothing Then HorCage.PlaceDigit(Column.Index - HorCage.Cells(0).Column.Index, d)
            If VerCage IsNot Nothing Then VerCage.PlaceDigit(Row.Index - VerCage.Cells(0).Row.Index, d)
        End If
        If MemberNode IsNot Nothing Then MemberNode.PlaceDigit()
        Changed = True
    End Sub

    ''' <summary>
    ''' d must be 1 to 9 for the candidate lookup. Returns True only when the digit was placed, with
    ''' its effects recorded and eliminations done.
    ''' </summary>
    Public Function ProcessDigit(ByVal d As Integer) As Boolean
        If Digit = d Then Return False          ' no change

        If d > 9 Then Return False              ' paranoia; a blank would be 0

        ' A digit already ruled out, for example by a peer's placement, is refused with a warning
        ' dialog.
        If (Candidates(d).Available = False) Then
            MessageBox.Show("Invalid move", "SumoCue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' When an existing digit is replaced, its ClearDigit effect goes into the same latest
        ' move, ahead of the PlaceDigit effect.
        If (Digit > 0) Then
            Puzzle.Moves.LatestMove.AddEffect(Index, Digit, MoveType.ClearDigit)
        End If
        Puzzle.Moves.LatestMove.AddEffect(Index, d, MoveType.PlaceDigit)

        Puzzle.DigitsPlaced += 1
        ' Reaching 81 flags every cell, because all image pickers and pens switch to solved
        ' variants on DigitsPlaced = 81 and the whole grid must redraw.
        If (Puzzle.DigitsPlaced = 81) Then
            For i As Integer = 0 To 80
                Puzzle.Cells(i).Changed = True
            Next
        End If
        ' Set before the cage is notified and before the elimination loops, which read Digit.
        Digit = d
        Cage.PlaceDigit(Me, d)

        If (Puzzle.UseCrossWords) Then
            If HorCage IsNot Nothing Then HorCage.PlaceDigit(Column.Index - HorCage.Cells(0).Column.Index, d)
            If VerCage IsNot Nothing Then VerCage.PlaceDigit(Row.Index - VerCage.Cells(0).Row.Index, d)
        End If

        If MemberNode IsNot Nothing Then MemberNode.PlaceDigit()
        Changed = True

        ' Leaves only the placed digit here, then removes it from every peer. The Available test
        ' skips peers that have already lost it. Cage.Recheck runs after all eliminations.
        For n As Integer = 1 To 9                           ' eliminate all other candidates
            If (n <> Digit) Then Candidates(n).Eliminate()
        Next

        For Each j As Integer In PeerMask
            If (Puzzle.Cells(j).Candidates(Digit).Available) Then Puzzle.Cells(j).Candidates(Digit).Eliminate()
        Next

        Cage.Recheck()

        Return True
    End Function

    ''' <summary>
    ''' Counts a placement only when filling an empty cell, so overwriting 4 with 7 leaves
    ''' DigitsPlaced unchanged. It records no move and does no cage or candidate work.
    ''' </summary>
    Public Sub SetSolutionDigit(ByVal d As Integer)
        If Digit = d Then Exit Sub
        If Digit = 0 Then Puzzle.DigitsPlaced += 1
        Digit = d
        Changed = True
    End Sub

    ''' <summary>
    ''' Returns the nth available digit, counting from zero, or 0 when there are too few. For
    ''' example, with {2, 5, 8}, n = 1 gives 5 and n = 3 gives 0. A negative n returns the first
    ''' available digit.
    ''' </summary>
    Public Function AvailableCandidate(ByVal n As Integer) As Integer
        For i As Integer = 1 To 9
            If (Candidates(i).Available) Then
                n -= 1
                If n < 0 Then Return i
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Leaves only d available. A d outside 1 to 9 eliminates every available candidate.
    ''' </summary>
    Public Sub ConstrictToDigit(ByVal d As Integer)
        For i As Integer = 1 To 9
            If (i <> d) AndAlso (Candidates(i).Available) Then Candidates(i).Eliminate()
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when ce is already in this cage or the cage holds 9 cells. With a solution
    ''' loaded, an empty cage sum is seeded from this cell's Solution and the root is flagged so its
    ''' label redraws. ce then leaves its old cage and joins this one.
    ''' </summary>
    Public Sub IntoMyCage(ByVal ce As Cell)
        If (ce.Cage.Index <> Cage.Index) And (Cage.Cells.Count < 9) Then
            If Puzzle.HasSolution Then
                If (Cage.StartSum = 0) Then
                    Cage.StartSum = Solution
                End If
                Cage.Root.Changed = True
            End If
            ce.Cage.DeleteCell(ce, True)
            Cage.AddCell(ce)
            ' Flags ce's eight neighbours so their corner strokes redraw. The column tests stop
            ' the offsets of 1, 8 and 10 from wrapping into the next row, and the row tests keep
            ' every index within 0 to 80. For example, ce at 40 flags 39, 30, 48, 41, 32, 50, 31
            ' and 49.
            If ce.ColIndex > 0 Then
                Puzzle.Cells(ce.Index - 1).Changed = True
                If ce.RowIndex > 0 Then Puzzle.Cells(ce.Index - 10).Changed = True
                If ce.RowIndex < 8 Then Puzzle.Cells(ce.Index + 8).Changed = True
            End If
            If ce.ColIndex < 8 Then
                Puzzle.Cells(ce.Index + 1).Changed = True
                If ce.RowIndex > 0 Then Puzzle.Cells(ce.Index - 8).Changed = True
                If ce.RowIndex < 8 Then Puzzle.Cells(ce.Index + 10).Changed = True
            End If
            If ce.RowIndex > 0 Then Puzzle.Cells(ce.Index - 9).Changed = True
            If ce.RowIndex < 8 Then Puzzle.Cells(ce.Index + 9).Changed = True
        End If
    End Sub

    ''' <summary>
    ''' Only for filled cells outside the selected cage. For example, SelectSum 12 with digit 7
    ''' becomes 19, and toggling again returns it to 12.
    ''' </summary>
    Public Function ToggleAddSum() As Boolean
        If Cage.Selected Or Digit = 0 Then Return False
        If AddToSum Then
            AddToSum = False
            Puzzle.SelectSum -= Digit
        Else
            AddToSum = True
            Puzzle.SelectSum += Digit
        End If
        Changed = True
        Return True
    End Function

    ''' <summary>
    ''' Only for filled cells inside the selected cage. Toggling on subtracts the digit and toggling
    ''' off adds it back.
    ''' </summary>
    Public Function ToggleSubtractSum() As Boolean
        If Cage.Selected = False Or Digit = 0 Then Return False
        If SubtractFromSum Then
            SubtractFromSum = False
            Puzzle.SelectSum += Digit
        Else
            SubtractFromSum = True
            Puzzle.SelectSum -= Digit
        End If
        Changed = True
        Return True
    End Function

#End Region

#Region " P R I N T "

    ''' <summary>
    ''' The cage root gives its sum in brackets, padded to w. For example, w = 6 and sum 15 give
    ''' "(15)" followed by two spaces. Other cells give w spaces, and w must be at least the label's
    ''' length.
    ''' </summary>
    Default Public Overloads ReadOnly Property CageSumString(ByVal w As Integer) As String
        Get
            If (Cage.Root Is Me) Then
                Dim s As String = "(" & Cage.StartSum.ToString & ")"
                Return s & New String(" "c, w - s.Length)
            End If
            Return New String(" "c, w)
        End Get
    End Property

    ''' <summary>
    ''' Concatenates the available digits. For example, {2, 5, 8} gives "258", and no candidates
    ''' gives an empty string.
    ''' </summary>
    Public ReadOnly Property MarkerString() As String
        Get
            Dim s As String = String.Empty
            For n As Integer = 1 To 9
                If Candidates(n).Available Then s &= n.ToString
            Next
            Return s
        End Get
    End Property

    Public Function SeparatorRight(ByVal cs As LineCharSet) As String
        ' The last column takes the set's vertical side character.
        If Column.Index = 8 Then Return cs.VerticalSide.ToString
        ' The first and fourth flags both test whether the right neighbour lies in another cage;
        ' the middle two are always False.
        Return cs.GetChar(CellRight.Cage IsNot Cage, False, False, CellRight.Cage IsNot Cage).ToString
    End Function

    ''' <summary>
    ''' Top-border piece at this cell's right edge. The last column takes the set's top-right corner
    ''' character; otherwise the middle flags are True and the last one tests the right neighbour's
    ''' cage.
    ''' </summary>
    Public Function SeparatorRightTop(ByVal cs As LineCharSet) As String
        If Column.Index = 8 Then Return cs.TopRight.ToString
        Return cs.GetChar(False, True, True, CellRight.Cage IsNot Cage).ToString
    End Function

    Public Function SeparatorDown(ByVal cs As LineCharSet, ByVal w As Integer) As String
        ' The last row takes the set's horizontal side character.
        If RowIndex = 8 Then Return New String(cs.HorizontalSide, w)
        ' Repeated w times. The middle two flags test whether the cell below lies in another cage.
        Return New String(cs.GetChar(False, CellDown.Cage IsNot Cage, CellDown.Cage IsNot Cage, False), w)
    End Function

    ''' <summary>
    ''' Left-border piece under this cell. The last row takes the set's bottom-left character;
    ''' otherwise the first and fourth flags are True and the third tests the cage below.
    ''' </summary>
    Public Function SeparatorLeftDown(ByVal cs As LineCharSet) As String
        If RowIndex = 8 Then Return cs.BottomLeft.ToString
        Return cs.GetChar(True, False, CellDown.Cage IsNot Cage, True).ToString
    End Function

    Public Function SeparatorRightDown(ByVal cs As LineCharSet) As String
        ' The neighbours wrap around the grid, so on the last row or column the grid's edge is a
        ' line and no line runs beyond it.
        Dim bottomArm As Boolean = ((CellDown.Cage IsNot CellDown.CellRight.Cage) Or (Column.Index = 8)) And (Row.Index < 8)
        ' The flags test four boundaries: this cell against its right neighbour, this cell against
        ' the cell below, the right neighbour against the cell below it, and the cell below
        ' against its right neighbour. For example, cell 80 gives True, True, False, False.
        Dim rightArm As Boolean = ((CellRight.Cage IsNot CellRight.CellDown.Cage) Or (Row.Index = 8)) And (Column.Index < 8)
        Return cs.GetChar(CellRight.Cage IsNot Cage Or Column.Index = 8, CellDown.Cage IsNot Cage Or Row.Index = 8, rightArm, bottomArm).ToString
    End Function

#End Region

    ''' <summary>
    ''' Orders cells by Index, so sorted collections come out in row-major order. Passing anything
    ''' other than a Cell makes CType throw.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Index.CompareTo(CType(obj, Cell).Index)
    End Function

End Class
