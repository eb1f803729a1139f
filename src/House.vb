''' <summary>
''' Represents one nine-cell unit of a puzzle, taking its puzzle and type from its Division, and
''' searches it for solving patterns. The subset searches gather the positions of cells with no
''' placed digit into a Hash and hand it to the recursive HasSubset2. HasSubset2 walks cell
''' combinations and eliminates candidates through the cells. With Execute False it only reports
''' whether an elimination exists.
''' </summary>
Public Class House
  Public Division As Division
  Public Index As Integer
  Public Cells(8) As Cell
  Public MaskOn As New BitMask(False)
  Public MaskOff As New BitMask(True)
  Public AvailableCount(9) As Integer

  Public Sub New(ByVal dv As Division, ByVal ix As Integer)
    Division = dv
    Index = ix
  End Sub
  Public ReadOnly Property Puzzle() As Puzzle
    <DebuggerStepThrough()> Get
      Return Division.Puzzle
    End Get
  End Property
  Public ReadOnly Property Type() As HouseType
    <DebuggerStepThrough()> Get
      Return Division.Type
    End Get
  End Property
  Public ReadOnly Property TypeName() As String
    <DebuggerStepThrough()> Get
      Return Division.Type.ToString
    End Get
  End Property
  Public ReadOnly Property TypePluralName() As String
    <DebuggerStepThrough()> Get
      Select Case Division.Type
        Case HouseType.Row
          Return "Rows"
        Case HouseType.Column
          Return "Columns"
        Case HouseType.Nonet
          Return "Nonets"
        Case HouseType.Diagonal
          Return "Diagonals"
      End Select
    End Get
  End Property
  Public ReadOnly Property Number() As Integer
    <DebuggerStepThrough()> Get
      Return Index + 1
    End Get
  End Property
  Public ReadOnly Property Name() As String
    <DebuggerStepThrough()> Get
      Return TypeName & " " & Number.ToString
    End Get
  End Property
  Public ReadOnly Property NameLC() As String
    <DebuggerStepThrough()> Get
      Return TypeName.ToLower & " " & Number.ToString
    End Get
  End Property
  ''' <summary>
  ''' Slot 0 is never set; digits 1 to 9 each start at nine.
  ''' </summary>
  Public Sub Reset()
    Dim t As Integer
    For t = 1 To 9
      AvailableCount(t) = 9
    Next
  End Sub
  Public ReadOnly Property Allowed() As String
    Get
      Dim t As Integer
      Dim s As String
      s = Cells(0).Allowed
      For t = 1 To 8
        s += "," & Cells(t).Allowed
      Next
      Return s
    End Get
  End Property
  ''' <summary>
  ''' Falls through to the default False when no cell holds d.
  ''' </summary>
  Public Function HasPlacementOf(ByVal d As Integer) As Boolean
    Dim t As Integer
    For t = 0 To 8
      If Cells(t).Digit = d Then Return True
    Next
  End Function
  Public Function LockedInCageWithEliminations(ByVal d As Integer, ByVal Execute As Boolean) As Integer
    Dim t As Integer
    Dim c As Cage = Nothing

    'Find lockIn cage
    For t = 0 To 8
      ' A placement of d anywhere in the house ends the search, even after candidate cells were
      ' found.
      If Cells(t).Digit = d Then Return -1
      If Cells(t).Candidates(d).Available Then
        If c Is Nothing Then
          c = Cells(t).Cage
        ElseIf Cells(t).Cage.Index <> c.Index Then
          Return -1
        End If
      End If
    Next
    'No cage holds the digit?
    If c Is Nothing Then Return -1
    ' The cage decides whether d is forced into it from this house and, when Execute is set,
    ' applies the eliminations.
    If Not c.RequirementWithEliminations(d, Type, Index, Execute) Then Return -1

    Return c.Index
  End Function
  Public Function HasHiddenSubset(ByVal Size As Integer, ByVal Execute As Boolean) As Boolean
    Dim AvailHash As Hash = Hashes.Item(0)
    Dim t As Integer

    'Get hash and count of unset cells
    For t = 0 To 8
      If Cells(t).Digit = 0 Then
        AvailHash = AvailHash.Add(t)
      End If
    Next

    'Are there sufficient cells?
    If AvailHash.Count \ 2 - 1 < Size Then Return False

    Return HasSubset2(AvailHash.Count - Size, AvailHash, Execute, Hashes.Item(0), Hashes.Item(0), AvailHash)
  End Function
  Public Function HasNakedSubset(ByVal Size As Integer, ByVal Execute As Boolean) As Boolean
    Dim AvailHash As Hash = Hashes.Item(0)
    Dim t As Integer

    'Get hash and count of unset cells
    For t = 0 To 8
      If Cells(t).Digit = 0 Then
        AvailHash = AvailHash.Add(t)
      End If
    Next

    'Are there sufficient cells?
    If AvailHash.Count \ 2 + AvailHash.Count Mod 2 < Size Then Return False

    Return HasSubset2(Size, AvailHash, Execute, Hashes.Item(0), Hashes.Item(0), AvailHash)
  End Function
  Private Function HasSubset2(ByVal Size As Integer, _
  ByVal AvailHash As Hash, _
  ByVal Execute As Boolean, _
  ByVal OldCellHash As Hash, _
  ByVal OldDigitHash As Hash, _
  ByVal OldRemHash As Hash) _
  As Boolean

    Dim SubHash As Hash
    Dim SubCount As Integer
    Dim PeerHash As Hash
    Dim NewCellHash As Hash
    Dim NewDgtHash As Hash
    Dim PeerCount As Integer
    Dim RemCount As Integer
    Dim RemHash As Hash
    Dim PeerIndex As Integer
    Dim DgtIndex As Integer
    Dim Eliminated As Boolean
    Dim AvailableIndex As Integer

    'Set tracking values
    SubHash = OldCellHash
    ' The subset size once one more cell joins; the first call passes empty cell and digit hashes.
    SubCount = SubHash.Count + 1
    RemHash = OldRemHash
    ' Leaves Size - SubCount later members for deeper levels, e.g. seven unset cells and Size 3 at
    ' the first level give 7 - 1 - 2 = 4, so only the first five members can start a subset.
    RemCount = RemHash.Count - 1 - (Size - SubCount)
    'Iterate next remainder cell
    For AvailableIndex = 0 To RemCount
      'Bring in next member of remainder hash - is one of available
      PeerIndex = OldRemHash.Members(AvailableIndex)
      'Remove next remainder member from remainder hash
      RemHash = RemHash.Subtract(PeerIndex)
      'Get cell for this remainder member
      PeerCount = Cells(PeerIndex).AvailableCount
      'Cell is candidate?
      If PeerCount <= Size Then
        'Yes, add to subset
        NewCellHash = SubHash.Add(PeerIndex)
        'Add members of this cell to digit hash
        NewDgtHash = OldDigitHash.Or(Cells(PeerIndex).CandidateHash)
        ' A full subset whose candidates span exactly Size digits locks those digits into its
        ' cells.
        If SubCount = Size And NewDgtHash.Count = Size Then
          'Yes - eliminate these digits from remainder cells
          Eliminated = False
          'Remainder cells for naked
          PeerHash = NewCellHash.Complement.And(AvailHash)
          For Each PeerIndex In PeerHash.Members
            'Digits for naked
            For Each DgtIndex In NewDgtHash.Members
              'Still available?
              If Cells(PeerIndex).Candidates(DgtIndex + 1).Available Then
                If Not Execute Then Return True
                'Yes - eliminate it
                Cells(PeerIndex).Candidates(DgtIndex + 1).Eliminate()
                Eliminated = True
              End If
            Next
          Next
          ' A full subset with nothing to eliminate does not end the search.
          If Eliminated Then Return True
        ElseIf SubCount < Size Then
          ' The digit union only grows, so a union above Size can never shrink back.
          If NewDgtHash.Count <= Size Then
            ' RemHash has already lost the current and earlier members, so each combination is
            ' tried once.
            If HasSubset2(Size, AvailHash, Execute, NewCellHash, NewDgtHash, RemHash) Then
              Return True
            End If
          End If
        End If
      End If
    Next
  End Function
End Class
