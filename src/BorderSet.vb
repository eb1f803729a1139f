''' <summary>
''' Gathers, for one sum group, the still-empty innies and outies of its border cages and the digits
''' already placed in them, so the group total can be compared with the cage totals.
''' </summary>
Public Class BorderSet
  Public GroupSum As Integer
  Public SelectedSum As Integer
  Public PlacedInside As Integer = 0
  Public PlacedOutside As Integer = 0
  Public Innies As New CellCollection()
  Public Outies As New CellCollection()

  Public Sub New(ByVal sg As SumGroup)
    Dim bc As BorderCage
    Dim ci As Cell
    Dim co As Cell

    ' Starts from the group's inner sum; each cage handled from the outside adds its full cage sum
    ' below.
    Me.SelectedSum = sg.InnerSum
    Me.GroupSum = sg.Sum
    For Each bc In sg.BorderCages
      If bc.SelectInside Then 'SelectedSum = InnerSum
        For Each ci In bc.Innies
          If ci.Digit > 0 Then
            Me.PlacedInside += ci.Digit
          Else
            Me.Innies.Add(ci)
          End If
        Next
      Else 'else SelectedSum = OuterSum
        ' The whole cage sum is counted here, so this cage's outies are what separates it from the
        ' group.
        Me.SelectedSum += bc.Sum
        For Each co In bc.Outies
          If co.Digit > 0 Then
            Me.PlacedOutside += co.Digit
          Else
            Me.Outies.Add(co)
          End If
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Only one side may have a single empty cell: one innie against two to four outies, or one outie
  ''' against one to four innies. The innie case is tried first; returns False when neither applies
  ''' or nothing eliminates.
  ''' </summary>
  Public Function HasInnieOutieDifference(ByVal Execute As Boolean) As Boolean
    'returns true if an innie or outie was eliminated
    'or when Execute = False and an eliminating combination can be found
    If Me.Innies.EmptyCount = 1 And _
       Me.Outies.EmptyCount > 1 And _
       Me.Outies.EmptyCount < 5 Then
      If HasOneInnieDifference(Execute) Then
        Return True
      End If
    End If
    If Me.Outies.EmptyCount = 1 And _
       Me.Innies.EmptyCount > 0 And _
       Me.Innies.EmptyCount < 5 Then
      If HasOneOutieDifference(Execute) Then
        Return True
      End If
    End If
  End Function

  Private Function HasOneInnieDifference(ByVal Execute As Boolean) As Boolean
    'returns true if an innie was eliminated
    'or when Execute = False and an eliminating combination can be found
    Dim icEmpty As Cell = Me.Innies.FirstEmpty
    Dim cage As New CageForTemp(Me.Outies.EmptyCount)
    cage.Clear(0)

    Dim co As Cell
    For Each co In Me.Outies
      If co.Digit = 0 Then
        cage.AddCell(co)
      End If
    Next

    Dim Eliminated As Boolean = False
    Dim d As Integer
    For d = 1 To 9
      'only check available candidates
      If icEmpty.Candidates(d).Available Then
        ' The empty outies must make up CalculatedSum + d - GroupSum. Example: SelectedSum 30,
        ' PlacedInside 5, PlacedOutside 4 gives CalculatedSum 31; with GroupSum 25 and d = 3 the
        ' outies need 9.
        If Not cage.HasCombis(Me.CalculatedSum + d - Me.GroupSum) Then
          ' With Execute False nothing is changed; the first eliminating digit is enough.
          If Not Execute Then 'Avoid unnecessary check
            Return True 'OK this eliminates
          End If
          icEmpty.Candidates(d).Eliminate()
          Eliminated = True
        End If
      End If
    Next

    'Also check for empty Outies that have unused candidates
    If cage.HasUnusedCandidates(Execute) Then
      Eliminated = True
    End If

    Return Eliminated
  End Function

  Private Function HasOneOutieDifference(ByVal Execute As Boolean) As Boolean
    'returns true if an outie was eliminated
    'or when Execute = False and an eliminating combination can be found
    Dim oEmpty As Cell = Me.Outies.FirstEmpty
    Dim cage As New CageForTemp(Me.Innies.EmptyCount)
    cage.Clear(0)

    Dim ci As Cell
    For Each ci In Me.Innies
      If ci.Digit = 0 Then
        cage.AddCell(ci)
      End If
    Next

    Dim Eliminated As Boolean = False
    Dim d As Integer
    For d = 1 To 9
      'only check available candidates
      If oEmpty.Candidates(d).Available Then
        ' Mirror of the innie case: the empty innies must make up GroupSum minus (CalculatedSum -
        ' d).
        If Not cage.HasCombis(Me.GroupSum - (Me.CalculatedSum - d)) Then
          If Not Execute Then 'Avoid unnecessary check
            Return True 'OK this eliminates
          End If
          oEmpty.Candidates(d).Eliminate()
          Eliminated = True
        End If
      End If
    Next

    'Also check for empty Innies that have unused candidates
    If cage.HasUnusedCandidates(Execute) Then
      Eliminated = True
    End If

    Return Eliminated
  End Function

  ReadOnly Property CalculatedSum() As Integer
    Get
      ' Placed outie digits are taken off the selected total and placed innie digits are added.
      Return Me.SelectedSum - Me.PlacedOutside + Me.PlacedInside
    End Get
  End Property
End Class
