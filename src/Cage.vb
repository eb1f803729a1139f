''' <summary>
''' A killer cage. Puzzle.Cages(i) starts as the single-cell cage of cell i; drawing moves cells
''' between cages, so a cage may also be empty. Cells stays sorted, so Root, the first cell, is the
''' lowest one. In play mode a cage with a sum holds its configurations and, per digit, how many of
''' its cells still allow that digit.
''' </summary>
Public Class Cage
  Public Puzzle As Puzzle
  Public Index As Integer
  Public Cells As New CellCollection
  Public MaskOn As New BitMask(False)
  Public StartSum As Integer
  Public Selected As Boolean
  Public Configs As New ConfigCollection
  ''' <summary>
  ''' Both indexed by digit 1 to 9. DigitPlaced also serves the random solution in setup mode.
  ''' </summary>
  Public CandidateCount(9) As Integer
  Public DigitPlaced(9) As Boolean
  ''' <summary>
  ''' Pair p holds digits p \ 9 + 1 and p Mod 9 + 1, in ascending order of p.
  ''' </summary>
  Public Pairs(35) As Integer
  Public PairCount As Integer
  ''' <summary>
  ''' Lists of the rows, columns and nonets that the cage's empty cells span.
  ''' </summary>
  Public RowRoot, ColRoot, BoxRoot As MemberNode

  Public Sub New(ByVal p As Puzzle, ByVal n As Integer)
    Puzzle = p
    Index = n
  End Sub

#Region " Names "

  Public ReadOnly Property Root() As Cell
    Get
      Return Cells.First
    End Get
  End Property

  Public ReadOnly Property ShortName() As String
    Get
      Return Root.Name
    End Get
  End Property

  Public ReadOnly Property FullName() As String
    Get
      Return Root.Name & " (" & StartSum.ToString & "/" & Cells.Count.ToString & ")"
    End Get
  End Property

  ''' <summary>
  ''' A cage with a sum; in setup mode a drawn cage of several cells also counts, so it is painted
  ''' before its sum is typed.
  ''' </summary>
  Public ReadOnly Property IsActive() As Boolean
    Get
      Return StartSum > 0 OrElse (Not Puzzle.PlayMode AndAlso Cells.Count > 1)
    End Get
  End Property

  Public ReadOnly Property RemainingSize() As Integer
    Get
      Return Cells.EmptyCount
    End Get
  End Property

  Public ReadOnly Property RemainingSum() As Integer
    Get
      Return StartSum - Cells.PlacedSum
    End Get
  End Property

  Public ReadOnly Property SpanInfo() As String
    Get
      Return "Rows " & RowRoot.Count & ", Cols " & ColRoot.Count & ", Nonets " & BoxRoot.Count
    End Get
  End Property

#End Region

#Region " Setup "

  Public Sub Clear()
    Cells.Reset(Puzzle.Cells(Index))
    MaskOn.SetAll(False)
    MaskOn(Index) = True
    StartSum = 0
    Selected = False
  End Sub

  ''' <summary>
  ''' With a solution in place the sum follows the cells' solution digits.
  ''' </summary>
  Public Sub AddCell(ByVal ce As Cell)
    Cells.Add(ce)
    MaskOn(ce.Index) = True
    ce.Cage = Me
    If Puzzle.HasSolution Then StartSum += ce.Solution
    SetChanged()
  End Sub

  ''' <summary>
  ''' The caller puts the cell in another cage. An emptied cage loses its sum; with solutionSum and a
  ''' solution in place the sum drops the cell's solution digit, and a single cell keeps none.
  ''' </summary>
  Public Sub DeleteCell(ByVal ce As Cell, ByVal solutionSum As Boolean)
    Cells.Remove(ce)
    MaskOn(ce.Index) = False
    ce.Changed = True
    If Cells.Count = 0 Then
      StartSum = 0
    ElseIf solutionSum AndAlso Puzzle.HasSolution Then
      If Cells.Count = 1 Then StartSum = 0 Else StartSum -= ce.Solution
    End If
    SetChanged()
  End Sub

  Private Sub SetChanged()
    For Each ce As Cell In Cells
      ce.Changed = True
    Next
  End Sub

  Public Function IsValid() As Boolean
    If StartSum <= 45 AndAlso Combis.Set(Cells.Count, StartSum).Alternatives > 0 Then Return True
    MessageBox.Show("Cage " & FullName & ": no " & Cells.Count & " different digits add up to " & StartSum, _
                    "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    Return False
  End Function

  ''' <summary>
  ''' True when the solution digit d stands in more than one cell of the cage.
  ''' </summary>
  Public Function DuplicateSolutions(ByVal d As Integer) As Boolean
    Dim n As Integer = 0
    For Each ce As Cell In Cells
      If d > 0 AndAlso ce.Solution = d Then n += 1
    Next
    Return n > 1
  End Function

#End Region

#Region " Play "

  ''' <summary>
  ''' Runs before the cells are reset; the cells then count their candidates in through
  ''' ResetCandidate.
  ''' </summary>
  Public Sub Reset()
    Selected = False
    PairCount = 0
    For d As Integer = 1 To 9
      CandidateCount(d) = 0
      DigitPlaced(d) = False
    Next
    Configs.Clear()
    If Cells.Count > 0 AndAlso StartSum > 0 Then
      Configs.Reload(Combis.Set(Cells.Count, StartSum))
      Puzzle.ActiveCages.Add(Me)
    End If
    RowRoot = New MemberNode
    ColRoot = New MemberNode
    BoxRoot = New MemberNode
    For Each ce As Cell In Cells
      Dim houses As New ArrayList
      houses.Add(RowRoot.Find(ce.Row.Index))
      houses.Add(ColRoot.Find(ce.Column.Index))
      If Puzzle.UseNonets Then houses.Add(BoxRoot.Find(ce.Box.Index))
      ce.MemberNode = New MemberNode(houses)
    Next
  End Sub

  Public Function ResetCandidate(ByVal d As Integer) As Boolean
    If StartSum > 0 AndAlso Not Configs.Set.CanContain(d) Then Return False
    CandidateCount(d) += 1
    Return True
  End Function

  Public Sub AddCandidate(ByVal d As Integer)
    CandidateCount(d) += 1
  End Sub

  Public Sub RemoveCandidate(ByVal d As Integer)
    CandidateCount(d) -= 1
  End Sub

  ''' <summary>
  ''' Configurations without the placed digit are switched off; clearing a digit switches on again
  ''' those that hold every digit still placed.
  ''' </summary>
  Public Sub PlaceDigit(ByVal ce As Cell, ByVal d As Integer)
    DigitPlaced(d) = True
    For Each cf As Config In Configs
      If Not cf.Combi.Contains(d) Then cf.Enabled = False
    Next
  End Sub

  Public Sub ClearDigit(ByVal ce As Cell, ByVal d As Integer)
    DigitPlaced(d) = False
    For Each cf As Config In Configs
      cf.Enabled = HoldsPlaced(cf.Combi)
    Next
  End Sub

  ''' <summary>
  ''' After a placement the empty cells keep only digits of a combination that holds every placed
  ''' digit.
  ''' </summary>
  Public Sub Recheck()
    If StartSum = 0 Then Exit Sub
    Dim ok(9) As Boolean
    Dim any As Boolean = False
    For Each cf As Config In Configs
      If HoldsPlaced(cf.Combi) Then
        For d As Integer = 1 To 9
          If cf.Combi.Contains(d) And Not DigitPlaced(d) Then ok(d) = True : any = True
        Next
      End If
    Next
    If any Then EliminateExcept(ok, Nothing)
  End Sub

  ''' <summary>
  ''' Restrict: the cell keeps only digits of the switched-on configurations that still fit.
  ''' </summary>
  Public Sub ForceLockedDigits(ByVal ce As Cell)
    If ce.Digit > 0 Then Exit Sub
    Dim ok(9) As Boolean
    Dim any As Boolean = False
    For Each cf As Config In Configs
      If cf.Enabled AndAlso Fits(cf.Combi) Then
        For d As Integer = 1 To 9
          If cf.Combi.Contains(d) Then ok(d) = True : any = True
        Next
      End If
    Next
    If any Then EliminateExcept(ok, ce)
  End Sub

  ''' <summary>
  ''' Eliminates from the empty cells (or from only) the candidates that ok does not allow.
  ''' </summary>
  Private Sub EliminateExcept(ByVal ok() As Boolean, ByVal only As Cell)
    For Each ce As Cell In Cells
      If ce.Digit = 0 AndAlso (only Is Nothing OrElse only Is ce) Then
        For d As Integer = 1 To 9
          If ce.Candidates(d).Available And Not ok(d) Then ce.Candidates(d).Eliminate()
        Next
      End If
    Next
  End Sub

  Private Function HoldsPlaced(ByVal cb As Combi) As Boolean
    For d As Integer = 1 To 9
      If DigitPlaced(d) And Not cb.Contains(d) Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' A combination still fits when it holds every placed digit and each of its other digits is a
  ''' candidate somewhere in the cage.
  ''' </summary>
  Private Function Fits(ByVal cb As Combi) As Boolean
    If Not HoldsPlaced(cb) Then Return False
    For d As Integer = 1 To 9
      If cb.Contains(d) And Not DigitPlaced(d) And CandidateCount(d) = 0 Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' The fitting combinations (optionally only those holding digit need); inFits counts, per
  ''' digit, how many of them hold it.
  ''' </summary>
  Private Function FittingCombis(ByVal inFits() As Integer, ByVal need As Integer) As List(Of Combi)
    Dim found As New List(Of Combi)
    For Each cf As Config In Configs
      If Fits(cf.Combi) AndAlso (need = 0 OrElse cf.Combi.Contains(need)) Then
        found.Add(cf.Combi)
        For d As Integer = 1 To 9
          If cf.Combi.Contains(d) Then inFits(d) += 1
        Next
      End If
    Next
    Return found
  End Function

#End Region

#Region " Sum tool "

  ''' <summary>
  ''' Cells added one by one are dropped from the sum when their whole cage joins it.
  ''' </summary>
  Public Function [Select]() As Boolean
    If Selected Then Return False
    Selected = True
    Puzzle.SelectSum += StartSum
    For Each ce As Cell In Cells
      If ce.AddToSum Then
        ce.AddToSum = False
        Puzzle.SelectSum -= ce.Digit
      End If
      ce.Changed = True
    Next
    Return True
  End Function

  Public Function Deselect() As Boolean
    If Not Selected Then Return False
    Selected = False
    Puzzle.SelectSum -= StartSum
    For Each ce As Cell In Cells
      If ce.SubtractFromSum Then
        ce.SubtractFromSum = False
        Puzzle.SelectSum += ce.Digit
      End If
      ce.Changed = True
    Next
    Return True
  End Function

#End Region

#Region " Solver "

  ''' <summary>
  ''' A digit that every fitting combination holds, whose candidates in the cage all lie in one
  ''' house, leaves the rest of that house. Returns the digit, or 0.
  ''' </summary>
  Public Function FoundLockedDigit(ByVal Execute As Boolean) As Integer
    Dim inFits(9) As Integer
    Dim n As Integer = FittingCombis(inFits, 0).Count
    If n = 0 Then Return 0
    For d As Integer = 1 To 9
      If inFits(d) = n And Not DigitPlaced(d) Then
        For Each dv As Division In Puzzle.Divisions
          For Each hs As House In dv
            If HoldsAllCandidates(hs, d) Then
              Dim found As Boolean = False
              For Each ce As Cell In hs.Cells
                If ce.Cage IsNot Me AndAlso ce.Candidates(d).Available Then
                  If Not Execute Then Return d
                  ce.Candidates(d).Eliminate()
                  found = True
                End If
              Next
              If found Then Return d
            End If
          Next
        Next
      End If
    Next
    Return 0
  End Function

  Private Function HoldsAllCandidates(ByVal hs As House, ByVal d As Integer) As Boolean
    For Each ce As Cell In Cells
      If ce.Digit = 0 AndAlso ce.Candidates(d).Available AndAlso Not hs.MaskOn(ce.Index) Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' A candidate digit that no fitting combination holds, or 0.
  ''' </summary>
  Public Function FoundSurplusDigit() As Integer
    Dim inFits(9) As Integer
    If FittingCombis(inFits, 0).Count = 0 Then Return 0
    For d As Integer = 1 To 9
      If inFits(d) = 0 And Not DigitPlaced(d) And CandidateCount(d) > 0 Then Return d
    Next
    Return 0
  End Function

  ''' <summary>
  ''' Candidates of the empty cells that no arrangement of the remaining sum can use.
  ''' </summary>
  Public Function FoundUnplaceableDigits(ByVal Execute As Boolean) As Boolean
    If RemainingSize = 0 Then Return False
    Dim cft As New CageForTemp(RemainingSize)
    cft.Clear(RemainingSum)
    For Each ce As Cell In Cells
      If ce.Digit = 0 Then cft.AddCell(ce)
    Next
    Return cft.HasReductions(Execute)
  End Function

  ''' <summary>
  ''' Every candidate d of a house lies in this cage, so the cage holds d in that house: d leaves its
  ''' cells outside the house, and digits that no fitting combination with d holds leave the cage.
  ''' </summary>
  Public Function RequirementWithEliminations(ByVal d As Integer, ByVal houseType As HouseType, ByVal houseIndex As Integer, ByVal Execute As Boolean) As Boolean
    Dim hs As House
    Select Case houseType
      Case HouseType.Row
        hs = Puzzle.Rows(houseIndex)
      Case HouseType.Column
        hs = Puzzle.Columns(houseIndex)
      Case HouseType.Nonet
        hs = Puzzle.Nonets(houseIndex)
      Case Else
        hs = Puzzle.Diagonals(houseIndex)
    End Select
    Dim inFits(9) As Integer
    If FittingCombis(inFits, d).Count = 0 Then Return False
    Dim found As Boolean = False
    For Each ce As Cell In Cells
      If ce.Digit = 0 Then
        For e As Integer = 1 To 9
          If ce.Candidates(e).Available AndAlso (inFits(e) = 0 OrElse (e = d AndAlso Not hs.MaskOn(ce.Index))) Then
            If Not Execute Then Return True
            ce.Candidates(e).Eliminate()
            found = True
          End If
        Next
      End If
    Next
    Return found
  End Function

  ''' <summary>
  ''' Fills Pairs: two unplaced digits of which every fitting combination holds at least one, while
  ''' neither alone is in all of them.
  ''' </summary>
  Public Function HasPairs() As Boolean
    PairCount = 0
    Dim inFits(9) As Integer
    Dim fitting As List(Of Combi) = FittingCombis(inFits, 0)
    Dim n As Integer = fitting.Count
    If n = 0 OrElse RemainingSize = 0 Then Return False
    For a As Integer = 1 To 8
      For b As Integer = a + 1 To 9
        If Not DigitPlaced(a) And Not DigitPlaced(b) And inFits(a) < n And inFits(b) < n Then
          If fitting.TrueForAll(Function(cb) cb.Contains(a) Or cb.Contains(b)) Then
            Pairs(PairCount) = (a - 1) * 9 + b - 1
            PairCount += 1
          End If
        End If
      Next
    Next
    Return PairCount > 0
  End Function

#End Region

  ''' <summary>
  ''' A root heads a ring of house nodes, one for each house that holds an empty cell of the cage;
  ''' Count is the number of such houses. A house node counts the cage's empty cells in its house,
  ''' and a cell's node steps those counts when its digit is placed or cleared.
  ''' </summary>
  Public Class MemberNode
    Public Left, Right As MemberNode
    Public Index As Integer
    Public Count As Integer
    Private Root As MemberNode
    Private Houses As ArrayList

    Public Sub New()
      Left = Me
      Right = Me
    End Sub

    Public Sub New(ByVal houses As ArrayList)
      Me.Houses = houses
      For Each hn As MemberNode In houses
        hn.Count += 1
      Next
    End Sub

    ''' <summary>
    ''' The root's node for house index ix, linked in when it is new.
    ''' </summary>
    Public Function Find(ByVal ix As Integer) As MemberNode
      Dim nd As MemberNode = Right
      While nd IsNot Me
        If nd.Index = ix Then Return nd
        nd = nd.Right
      End While
      nd = New MemberNode
      nd.Index = ix
      nd.Root = Me
      nd.Link()
      Return nd
    End Function

    Private Sub Link()
      Right = Root.Right
      Left = Root
      Root.Right.Left = Me
      Root.Right = Me
      Root.Count += 1
    End Sub

    Public Sub PlaceDigit()
      For Each hn As MemberNode In Houses
        hn.Count -= 1
        If hn.Count = 0 Then
          hn.Left.Right = hn.Right
          hn.Right.Left = hn.Left
          hn.Root.Count -= 1
        End If
      Next
    End Sub

    Public Sub ClearDigit()
      For Each hn As MemberNode In Houses
        If hn.Count = 0 Then hn.Link()
        hn.Count += 1
      Next
    End Sub
  End Class

End Class
