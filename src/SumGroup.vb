''' <summary>
''' Models a group of one to four houses, each worth 45, and sorts the puzzle's cages against it for
''' innie and outie sum reasoning. The constructors mark member cells in ContainsCell and build up
''' Sum. Reset must run before the sum-based members are used, because it fills InnerSum, SharedSum,
''' Innies, Outies and BorderCages from the current cages. GetInnies and GetOuties load a temporary
''' cage with the remaining deficit or surplus, and GetBorderSets lists every inside/outside choice
''' of the border cages. HasDifferenceEliminations walks innie/outie pairs that a nested enumerator
''' builds lazily, and removes candidates that break each pair's fixed difference.
''' </summary>
Public Class SumGroup
    Public Puzzle As Puzzle
    Public Sum As Integer = 0
    Public BorderCages As New BorderCageCollection
    ''' <summary>
    ''' Indexed by Cell.Index from 0 to 80, true for every cell of any house added to the group.
    ''' </summary>
    Public ContainsCell(80) As Boolean
    Public Innies As New CellCollection
    Public Outies As New CellCollection
    Public Name As String
    Public UseBoxes As Boolean
    ''' <summary>
    ''' Filled by Reset; OuterSum is InnerSum plus SharedSum, the total if every border cage lay
    ''' wholly inside.
    ''' </summary>
    Public InnerSum, SharedSum, OuterSum As Integer
    Public InnerDeficit, OuterSurplus As Integer
    ''' <summary>
    ''' Pairs are rebuilt from the current group state each time they are enumerated, so they follow
    ''' Reset and newly placed digits.
    ''' </summary>
    Private DifferencePairs As InnieOutiePairs

    ''''''''''''''''''''''''''''''''''''''''''''
    'constructors
    ''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal h1 As House, ByVal b As Boolean)
        AddHouse(h1)
        UseBoxes = b
        Puzzle = h1.Puzzle
        Name = h1.Name
        ' Created last, after the houses are added and Puzzle is set, because the enumerator reads
        ' them.
        DifferencePairs = New InnieOutiePairs(Me)
    End Sub
    Public Sub New(ByVal h1 As House, ByVal h2 As House, ByVal b As Boolean)
        AddHouse(h1)
        AddHouse(h2)
        UseBoxes = b
        Puzzle = h1.Puzzle
        ' House numbers are joined with no separator, so houses numbered 3 and 4 give a name
        ' ending in "34".
        Name = h1.TypePluralName & " " & h1.Number.ToString & h2.Number.ToString
        DifferencePairs = New InnieOutiePairs(Me)
    End Sub
    Public Sub New(ByVal h1 As House, ByVal h2 As House, _
      ByVal h3 As House, ByVal b As Boolean)
        AddHouse(h1)
        AddHouse(h2)
        AddHouse(h3)
        UseBoxes = b
        Puzzle = h1.Puzzle
        Name = h1.TypePluralName & " " & h1.Number.ToString & _
          h2.Number.ToString & h3.Number.ToString
        DifferencePairs = New InnieOutiePairs(Me)
    End Sub
    Public Sub New(ByVal h1 As House, ByVal h2 As House, _
      ByVal h3 As House, ByVal h4 As House, ByVal b As Boolean)
        AddHouse(h1)
        AddHouse(h2)
        AddHouse(h3)
        AddHouse(h4)
        UseBoxes = b
        Puzzle = h1.Puzzle
        Name = h1.TypePluralName & " " & h1.Number.ToString & _
          h2.Number.ToString & h3.Number.ToString & h4.Number.ToString
        DifferencePairs = New InnieOutiePairs(Me)
    End Sub
    Private Sub AddHouse(ByVal hs As House)
        For Each cl As Cell In hs.Cells
            ContainsCell(cl.Index) = True
        Next
        ' Each house holds the digits 1 to 9 once, so it adds 45 to the group total.
        Sum += 45
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''
    'properties
    ''''''''''''''''''''''''''''''''''''''''''''
    Public ReadOnly Property CanDoSumTest() As Boolean
        Get
            ' The sum test needs at least some border cage total, and a group built from boxes
            ' also needs the puzzle to use nonets.
            Return (SharedSum <> 0 AndAlso (Not UseBoxes OrElse _
              Puzzle.UseNonets))
        End Get
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''
    'methods
    ''''''''''''''''''''''''''''''''''''''''''''
    Public Sub Reset()
        InnerSum = 0
        SharedSum = 0
        Innies.Clear()
        Outies.Clear()
        BorderCages.Clear()

        ' Per-cage counters indexed by Cage.Index, sized for up to 81 cages.
        Dim ip(80), op(80) As Integer
        For n As Integer = 0 To 80
            ip(n) = 0 'innie population
            op(n) = 0 'outie population
        Next

        'count innie and outie populations per cage:
        For Each cl As Cell In Puzzle.Cells
            If ContainsCell(cl.Index) Then
                ip(cl.Cage.Index) += 1
            Else
                op(cl.Cage.Index) += 1
            End If
        Next

        'put cages with innie population in the correct one of 3 groups:
        For Each cg As Cage In Puzzle.Cages
            If ip(cg.Index) > 0 Then
                ' A cage that reaches into the group is a border cage if it also has cells outside
                ' or its StartSum is 0. Otherwise it lies wholly inside, and its sum counts toward
                ' InnerSum.
                If op(cg.Index) > 0 Or cg.StartSum = 0 Then
                    BorderCages.Add(Me, cg)
                    SharedSum += cg.StartSum
                Else
                    InnerSum += cg.StartSum
                End If
            End If
        Next

        ' For example, with Sum 45, inner cages totalling 30 and one border cage of 20:
        ' InnerDeficit is 15, OuterSum 50 and OuterSurplus 5.
        OuterSum = InnerSum + SharedSum
        InnerDeficit = Sum - InnerSum
        OuterSurplus = OuterSum - Sum

        'get innies and outies:
        For Each cl As Cell In Puzzle.Cells
            If ContainsCell(cl.Index) Then
                ' Innies are group cells in border cages. Outies are cells outside the group whose
                ' cage reaches into it.
                If op(cl.Cage.Index) > 0 Or cl.Cage.StartSum = 0 Then
                    Innies.Add(cl)
                End If
            ElseIf ip(cl.Cage.Index) > 0 Then
                Outies.Add(cl)
            End If
        Next

    End Sub
    'get differences between inner cages and outer group:
    '---------------------------------------------------
    Public Function InnieDifference() As Integer
        ' Digits already placed in the innies of border cages use up part of the deficit.
        Return InnerDeficit - BorderCages.PlacedInnieSum
    End Function
    Public Function OutieDifference() As Integer
        Return OuterSurplus - BorderCages.PlacedOutieSum
    End Function
    Public Sub GetInnies(ByRef cfp As CageForTemp)
        ' Placed innies lower the target and empty innies become the temporary cage's cells. With
        ' a deficit of 15 and innies holding 6 and empty, the cage gets one cell summing to 9.
        cfp.Clear(Sum - InnerSum) 'deficit between sum and innerSum
        For Each cl As Cell In Innies
            If cl.Digit = 0 Then
                cfp.AddCell(cl)
            Else
                cfp.Sum -= cl.Digit
            End If
        Next
    End Sub
    Public Sub GetOuties(ByVal cfp As CageForTemp)
        ' Same shape as GetInnies, but the target is OuterSurplus and outies fill the cage.
        cfp.Clear(InnerSum + SharedSum - Sum) 'surplus between sum and innerSum plus sharedSum
        For Each cl As Cell In Outies
            If cl.Digit = 0 Then
                cfp.AddCell(cl)
            Else
                cfp.Sum -= cl.Digit
            End If
        Next
    End Sub
    Public Function GetBorderSets() As BorderSetCollection
        Dim bss As New BorderSetCollection
        GetBorderSets2(bss, 0)
        Return bss
    End Function
    ''' <summary>
    ''' Tries each border cage inside, then outside, recursing on the next index. A BorderSet is
    ''' built at each leaf from the current SelectInside flags, so 3 border cages give 8 sets, and
    ''' every flag ends False.
    ''' </summary>
    Private Sub GetBorderSets2(ByRef bs As BorderSetCollection, ByVal sp As Integer)
        If sp = BorderCages.Count Then
            bs.Add(New BorderSet(Me))
        Else
            BorderCages(sp).SelectInside = True
            GetBorderSets2(bs, sp + 1)
            BorderCages(sp).SelectInside = False
            GetBorderSets2(bs, sp + 1)
        End If
    End Sub
    Public Function HasDifferenceEliminations(ByVal Execute As Boolean) As Boolean
        ' The enumerator yields Nothing for border cages that do not form a pair, so those entries
        ' are skipped.
        For Each iop As InnieOutiePair In DifferencePairs
          If iop IsNot Nothing AndAlso HasDifferenceEliminations2(iop, Execute) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Enforces Outie = Innie + Difference in both directions. An outie digit with no matching
    ''' innie digit in 1 to 9 is removed, and a missing outie digit removes its innie partner; the
    ''' same is then done the other way round. With Difference 2, outie 1 and 2 and innie 8 and 9
    ''' go. When Execute is False, it returns True at the first possible elimination and changes
    ''' nothing.
    ''' </summary>
    Private Function HasDifferenceEliminations2(ByVal iop As InnieOutiePair, _
      ByVal Execute As Boolean) As Boolean
        Dim dif As Integer, ret As Boolean
        For n As Integer = 1 To 9
            dif = n - iop.Difference
            If dif < 1 Or dif > 9 Then
                If iop.Outie.Candidates(n).Available Then
                    If Not Execute Then Return True
                    iop.Outie.Candidates(n).Eliminate()
                    ret = True
                End If
            ElseIf Not iop.Outie.Candidates(n).Available Then
                If iop.Innie.Candidates(dif).Available Then
                    If Not Execute Then Return True
                    iop.Innie.Candidates(dif).Eliminate()
                    ret = True
                End If
            End If
            dif = n + iop.Difference
            If dif < 1 Or dif > 9 Then
                If iop.Innie.Candidates(n).Available Then
                    If Not Execute Then Return True
                    iop.Innie.Candidates(n).Eliminate()
                    ret = True
                End If
            ElseIf Not iop.Innie.Candidates(n).Available Then
                If iop.Outie.Candidates(dif).Available Then
                    If Not Execute Then Return True
                    iop.Outie.Candidates(dif).Eliminate()
                    ret = True
                End If
            End If
        Next
        Return ret
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''
    'enumerator class for complements
    ''''''''''''''''''''''''''''''''''''''''''''
    Private Class InnieOutiePairs
        Implements System.Collections.IEnumerable
        Private Group As SumGroup
        Public Sub New(ByVal sg As SumGroup)
            Group = sg
        End Sub
        Public Function GetEnumerator() As System.Collections.IEnumerator _
          Implements System.Collections.IEnumerable.GetEnumerator
            Return New InnieOutiePairEnumerator(Group)
        End Function
    End Class
    Private Class InnieOutiePair
        Public Innie, Outie As Cell
        Public Difference As Integer
        Public Sub New(ByVal sg As SumGroup, ByVal i As Cell, _
          ByVal o As Cell, ByVal ps As Integer)
            Innie = i
            Outie = o
            ' Difference is how much the outie must exceed the innie: the inner sum, placed and
            ' fully inside remainders, and the outie cage's remaining sum, less the group sum.
            Difference = sg.InnerSum + ps + Outie.Cage.RemainingSum - sg.Sum
        End Sub
    End Class
    Private Class InnieOutiePairEnumerator
        Implements System.Collections.IEnumerator
        Private Group As SumGroup
        Private CageIndex As Integer = -1
        Public Sub New(ByVal sg As SumGroup)
            Group = sg
        End Sub
        Public ReadOnly Property Current() As Object Implements _
          System.Collections.IEnumerator.Current
            Get
                Try
                    ' Current is recomputed on every access and yields Nothing whenever the border
                    ' cage at CageIndex does not qualify.
                    If CageIndex < 0 Or CageIndex >= Group.BorderCages.Count Then
                        Return Nothing
                    End If
                    Dim cg As Cage = Group.BorderCages(CageIndex).Cage
                    Dim cl As Cell = Nothing
                    For Each cel As Cell In cg.Cells
                        ' The cage must have exactly one empty cell inside the group; a second one
                        ' rejects it.
                        If cel.Digit = 0 AndAlso Group.ContainsCell(cel.Index) Then
                            If cl IsNot Nothing Then Return Nothing
                            cl = cel
                        End If
                    Next
                    If cl Is Nothing Then Return Nothing
                    Dim ps As Integer
                    ' ps starts as the sum of all placed innie digits.
                    For Each cel As Cell In Group.Innies
                        ps += cel.Digit
                    Next
                    Dim co As Cell = Nothing
                    For n As Integer = 0 To Group.BorderCages.Count - 1
                        If n <> CageIndex Then
                            cg = Group.BorderCages(n).Cage
                            Dim p As Integer = 0, c As Integer = 0, q As Cell = Nothing
                            For Each cel As Cell In cg.Cells
                                If cel.Digit = 0 Then
                                    If Group.ContainsCell(cel.Index) Then
                                        p += 1
                                    Else
                                        c += 1
                                        q = cel
                                    End If
                                End If
                            Next
                            ' Among other border cages with empty cells inside, one with two or
                            ' more empty outside cells rejects the pair. One with none adds its
                            ' remaining sum. One with exactly one supplies the outie, and only one
                            ' such cage is allowed.
                            If p > 0 Then
                                If c > 1 Then Return Nothing
                                If c = 0 Then ps += cg.RemainingSum
                                If c = 1 Then
                                    If co Is Nothing Then
                                        co = q
                                    Else
                                        Return Nothing
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If co Is Nothing Then Return Nothing
                    Return New InnieOutiePair(Group, cl, co, ps)
                Catch ex As Exception
                    ' Any error is reported in a message box, and Current then yields Nothing.
                    MessageBox.Show(ex.Message, "SumGroup Enumerator Error", _
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                Return Nothing
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Steps one border cage at a time, so there is at most one pair per border cage.
            CageIndex += 1
            Return CageIndex < Group.BorderCages.Count
        End Function
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            CageIndex = -1
        End Sub
    End Class

End Class
