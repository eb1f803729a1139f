''' <summary>
''' Finds one logical deduction at a time in the 9x9 puzzle held in the Puzzle field. SolveStep
''' tries the techniques in a fixed order, easiest first, and stops at the first one that succeeds.
''' Each Found* method scans cells, houses, cages, sum groups or word-cages and writes a readable
''' description to LastHint. It changes candidates or places digits only when Execute is True, so
''' the same call can give a hint or make a move. Crossword techniques run only when
''' Puzzle.UseCrossWords is set, and the law of leftovers only when jigsaw regions are enforced.
''' </summary>
Public Class Solver

#Region " Constructors "
    '*************************************************************************************
    '* Construct a new Solver
    '*************************************************************************************
    Sub New(ByVal p As Puzzle)
        ' Only the reference is stored, so every elimination and placement made with Execute set
        ' changes the caller's puzzle directly.
        Puzzle = p
    End Sub
    ''' <summary>
    ''' Every technique reads and changes this object's cells, houses, cages and masks, so assigning
    ''' a different puzzle sends all later steps to it.
    ''' </summary>
    Public Puzzle As Puzzle
    ''' <summary>
    ''' Set only on the path that returns True; a False result leaves the previous text in place, so
    ''' callers should read it only after a successful step.
    ''' </summary>
    Public LastHint As String
#End Region

#Region " SolveStep "
    '*************************************************************************************
    '* Find a single elimination or digit placement
    '*************************************************************************************
    Function SolveStep(ByVal Execute As Boolean) As Boolean
        ' The first technique that reports a step ends the search, so this order decides which
        ' deduction is shown or applied. Subset and 45-test sizes move up through 2, 3 and 4 so
        ' that smaller patterns are found first.
        Try

            'Medium techniques
            If FoundNakedSingle(Execute) Then Return True
            If FoundHiddenSingle(Execute) Then Return True
            If Found45Placement(Execute) Then Return True
            ' AndAlso stops FoundSingleWord from being called at all unless crossword mode is on;
            ' the same applies on the other gated lines below.
            If Puzzle.UseCrossWords AndAlso FoundSingleWord(Execute) Then Return True
            If FoundLockedCage(Execute) Then Return True
            If FoundLineBoxReduction(Execute) Then Return True
            If FoundSurplusInCage(Execute) Then Return True
            If FoundHouseDigitLockedInCage(Execute) Then Return True
            ' The law-of-leftovers search works on Puzzle.Jigsaws regions, so it runs only when
            ' those regions are enforced.
            If Puzzle.Jigsaws.Enforce AndAlso FoundLawOfLeftovers(Execute) Then Return True
            If FoundNakedSubset(2, Execute) Then Return True
            If FoundHiddenSubset(2, Execute) Then Return True
            If FoundBlockedCombi(Execute) Then Return True
            If FoundUnplaceableDigitsInCage(Execute) Then Return True
            ' A 45 test on two innies or outies runs before naked triples; sizes 3 and 4 come
            ' later in the order.
            If Found45Reduction(2, Execute) Then Return True
            If FoundNakedSubset(3, Execute) Then Return True
            If Found45Reduction(3, Execute) Then Return True

            'Hard techniques
            If FoundHiddenSubset(3, Execute) Then Return True
            If FoundKillerPair(Execute) Then Return True
            If Puzzle.UseCrossWords AndAlso FoundLetterReductions(Execute) Then Return True
            If Found45Difference(Execute) Then Return True
            If Found45Reduction(4, Execute) Then Return True
            If FoundNakedSubset(4, Execute) Then Return True
            If FoundHiddenSubset(4, Execute) Then Return True
            If Puzzle.UseCrossWords AndAlso FoundCrossWordEliminations(Execute) Then Return True
            If FoundPatternElimination(Execute) Then Return True

        Catch ex As Exception
            ' Any exception from a technique is shown to the user and then swallowed. The method
            ' then returns False, so the caller sees the same result as when no step exists.
            MessageBox.Show(ex.ToString, "SumoCue Solver Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        'no step possible
        Return False
    End Function
#End Region

#Region " FoundNakedSingle "
    '****************************************************************************************
    '* Find a naked single: a cell with only one candidate
    '****************************************************************************************
    Private Function FoundNakedSingle(ByVal Execute As Boolean) As Boolean
        ' Empty cells are checked in index order from 0 to 80, and only the first naked single is
        ' reported.
        For i As Integer = 0 To 80
            If Puzzle.Cells(i).Digit = 0 Then
                ' dgt is 0 while no candidate has been seen, holds the digit after the first one,
                ' and becomes -1 when a second appears. For candidates {4} it ends as 4; for {4,7}
                ' it becomes -1 at digit 7 and the loop stops.
                Dim dgt As Integer = 0
                For d As Integer = 1 To 9
                    If Puzzle.Cells(i).Candidates(d).Available Then
                        If dgt > 0 Then
                            dgt = -1
                            Exit For
                        End If
                        dgt = d
                    End If
                Next
                ' An empty cell with no candidates ends with dgt = 0 and is not reported, just
                ' like a cell with several candidates.
                If dgt > 0 Then
                    If Execute Then Puzzle.Cells(i).ProcessDigit(dgt)
                    ' In crossword mode, a cell outside an active cage also shows the letter for
                    ' the digit, taken as the dgt-th character of Puzzle.Letters. For example,
                    ' digit 3 shows the third character.
                    If Puzzle.UseCrossWords And Not Puzzle.Cells(i).Cage.IsActive Then
                        LastHint = "Naked single " & dgt & "-" & Puzzle.Letters.Substring(dgt - 1, 1) & " in " & Puzzle.Cells(i).Name
                    Else
                        LastHint = "Naked single " & dgt & " in " & Puzzle.Cells(i).Name
                    End If
                    Return True
                End If
            End If
        Next

        'no naked singles found
        Return False
    End Function
#End Region

#Region " FoundHiddenSingle "
    '****************************************************************************************
    '* Find a hidden single: a digit in a house that can only be placed 
    '* in one cell (skipping cage eliminations)
    '****************************************************************************************
    Private Function FoundHiddenSingle(ByVal Execute As Boolean) As Boolean
        ' Every house in every division is tested for each digit 1 to 9, and the first hidden
        ' single found ends the search.
        For Each dv As Division In Puzzle.Divisions
            For Each hs As House In dv
                For d As Integer = 1 To 9
                    ' dgt holds the position 0 to 8 of the only cell in the house with candidate
                    ' d, or -1. If d is already placed in the house, or a second cell has the
                    ' candidate, dgt is reset to -1 and the scan of that house stops.
                    Dim dgt As Integer = -1
                    For c As Integer = 0 To 8
                        If hs.Cells(c).Digit = d Then
                            dgt = -1 : Exit For
                        End If
                        If hs.Cells(c).Candidates(d).Available Then
                            If dgt >= 0 Then
                                dgt = -1 : Exit For
                            End If
                            dgt = c
                        End If
                    Next
                    ' A value of 0 or more means the digit is unplaced in this house and exactly
                    ' one cell still allows it. The hint is set whether or not the digit is
                    ' placed.
                    If dgt >= 0 Then
                        If Execute Then hs.Cells(dgt).ProcessDigit(d)
                        If Puzzle.UseCrossWords And Not hs.Cells(dgt).Cage.IsActive Then
                            LastHint = "Hidden single " & d & "-" & Puzzle.Letters.Substring(d - 1, 1) & " in " & hs.NameLC
                        Else
                            LastHint = "Hidden single digit " & d & " in " & hs.NameLC
                        End If
                        Return True
                    End If
                Next
            Next
        Next

        'no hidden singles
        Return False
    End Function
#End Region

#Region " FoundLockedCage "
    '******************************************************************************************
    '* Find a locked cage: a digit in a cage that can only be placed in one letter
    '* of a word-cage
    '******************************************************************************************
    Private Function FoundLockedCage(ByVal Execute As Boolean) As Boolean
        ' Only active cages are asked. The cage's own FoundLockedDigit finds the locked digit and
        ' makes any changes when Execute is set.
        For Each cg As Cage In Puzzle.ActiveCages
            Dim i As Integer = cg.FoundLockedDigit(Execute)
            ' A positive return value is the digit reported in the hint; zero or a negative value
            ' means this cage gave nothing.
            If i > 0 Then
                LastHint = "Candidate " & i.ToString & " locked in cage " & cg.FullName
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region " FoundSingleWord "
    '****************************************************************************************
    '* Find a word-cage with exactly one word left
    '****************************************************************************************
    Private Function FoundSingleWord(ByVal Execute As Boolean) As Boolean
        ' For each word-cage that still has an empty cell, counts the enabled words that agree
        ' with the current candidates. When exactly one word fits, its digits are placed.
        For Each wc As WordCage In Puzzle.WordCages.Items
            ' numfound first works as a flag for "has an empty cell" and is then reused as the
            ' count of words that fit.
            Dim numfound As Integer = 0
            For Each c As Cell In wc.Cells
                If c.Digit = 0 Then
                    numfound = 1 : Exit For
                End If
            Next
            ' Word-cages with every cell filled are skipped.
            If numfound = 1 Then
                numfound = 0
                For Each w As CandidateWord In wc.Words
                    If w.Enabled Then
                        ' TempIsUsed marks the words that fit so the second loop can find the
                        ' single one. Disabled words are cleared explicitly so that marks left by
                        ' an earlier scan cannot be counted.
                        w.TempIsUsed = True
                        For i As Integer = 0 To wc.Length - 1
                            If wc.Cells(i).Digit = 0 Then
                                ' Word.Digits(i) is the digit the word puts at position i. Only
                                ' empty cells are compared, and the word is dropped as soon as one
                                ' of its digits is no longer a candidate there.
                                If Not wc.Cells(i).Candidates(w.Word.Digits(i)).Available Then
                                    w.TempIsUsed = False : Exit For
                                End If
                            End If
                        Next
                        If w.TempIsUsed Then numfound += 1
                    Else
                        w.TempIsUsed = False
                    End If
                Next
                ' With zero fitting words or more than one, nothing is placed and the next
                ' word-cage is tried.
                If numfound = 1 Then
                    For Each w As CandidateWord In wc.Words
                        If w.TempIsUsed Then
                            LastHint = "Single word '" & w.Word.Text & "' left in " & wc.Name
                            If Execute Then
                                For i As Integer = 0 To wc.Length - 1
                                    If wc.Cells(i).Digit = 0 Then
                                        ' Only empty cells receive a digit; cells that are already
                                        ' filled are left as they are.
                                        wc.Cells(i).ProcessDigit(w.Word.Digits(i))
                                    End If
                                Next
                            End If
                            Return True
                        End If
                    Next
                End If
            End If
        Next

        'no single word found
        Return False
    End Function
#End Region

#Region " FoundSurplusInCage "
    '******************************************************************************************
    '* Find surplus candidates in a cage
    '******************************************************************************************
    Private Function FoundSurplusInCage(ByVal Execute As Boolean) As Boolean
        ' The cage's FoundSurplusDigit picks the digit, and this method removes it from every cell
        ' of the cage that still allows it. The step is reported whether or not Execute is set.
        For Each cg As Cage In Puzzle.ActiveCages
            Dim i As Integer = cg.FoundSurplusDigit
            If i > 0 Then
                If Execute Then
                    For Each c As Cell In cg.Cells
                        If c.Candidates(i).Available Then
                            c.Candidates(i).Eliminate()
                        End If
                    Next
                End If
                LastHint = "Obsolete candidate " & i.ToString & " in cage " & cg.FullName
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region " FoundUnplaceableDigitsInCage "
    '*********************************************************************************************
    '* See if a cage has unplaceable digits
    '*********************************************************************************************
    Private Function FoundUnplaceableDigitsInCage(ByVal Execute As Boolean) As Boolean
        ' The cage makes its own eliminations inside FoundUnplaceableDigits, using the Execute
        ' flag passed to it.
        For Each cg As Cage In Puzzle.ActiveCages
            If cg.FoundUnplaceableDigits(Execute) Then
                LastHint = "Unplaceable candidates in cage " & cg.FullName
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region " FoundLetterReductions "
    '****************************************************************************************
    '* Find obsolete letter candidates in a word-cage
    '*****************************************************************************************
    Private Function FoundLetterReductions(ByVal Execute As Boolean) As Boolean
        ' Word-cages are tried in order, and the first one with any obsolete letter ends the
        ' search.
        For Each wc As WordCage In Puzzle.WordCages.Items
            If FoundLetterReductions2(wc, Execute) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Refreshes the cage's ValidLetters table, which is indexed by position in the word and by
    ''' digit. Every available candidate that the table rejects is then treated as obsolete.
    ''' </summary>
    Private Function FoundLetterReductions2(ByVal wc As WordCage, ByVal Execute As Boolean) As Boolean
        'update the ValidLetters array
        wc.CheckValidLetters()

        'check for obsolete candidates
        Dim Obsolete As Boolean = False
        ' Unlike most techniques here, this one does not stop at the first hit. It marks and, with
        ' Execute set, removes every obsolete candidate in the cage in one pass.
        For i As Integer = 0 To wc.Length - 1
            Dim c As Cell = wc.Cells(i)
            For d As Integer = 1 To 9
                If c.Candidates(d).Available AndAlso Not wc.ValidLetters(i, d) Then
                    Obsolete = True
                    If Execute Then
                        c.Candidates(d).Eliminate()
                    End If
                End If
            Next
        Next
        If Obsolete Then LastHint = "Word-cage in " & wc.Name & " has obsolete letters"
        Return Obsolete
    End Function
#End Region

#Region " FoundCrossWordEliminations "
    '***************************************************************************************************
    '* Check double crosswords for invalid digits
    '***************************************************************************************************
    Private Function FoundCrossWordEliminations(ByVal Execute As Boolean) As Boolean
        ' Works on cells where a horizontal and a vertical word-cage cross. It disables a
        ' horizontal word when no vertical word is compatible with it at the crossing.
        For Each c As Cell In Puzzle.Cells
            If c.HorCage IsNot Nothing And c.VerCage IsNot Nothing Then
                ' Position of the cell within each word. For example, column 5 in a horizontal
                ' cage that starts at column 3 gives position 2; rows work the same way for the
                ' vertical cage.
                Dim hpos As Integer = c.Column.Index - c.HorCage.Start
                Dim vpos As Integer = c.Row.Index - c.VerCage.Start

                'get all invalid words
                For Each vw As CandidateWord In c.VerCage.Words
                    ' All vertical marks are cleared first, so only pairings found in this pass
                    ' count.
                    vw.TempIsUsed = False
                Next
                For Each hw As CandidateWord In c.HorCage.Words
                    If hw.Enabled Then
                        'get all digits in the box
                        Dim Digits(9) As Boolean
                        ' Collects the digits the horizontal word would place in its other cells
                        ' that share the crossing cell's box.
                        For Each hc As Cell In c.HorCage.Cells
                            If Not hc.Index = c.Index And hc.Box Is c.Box Then
                                Digits(hw.Word.Digits(hc.Column.Index - hc.HorCage.Start)) = True
                            End If
                        Next
                        hw.TempIsUsed = False
                        'Check all other vertical words
                        For Each vw As CandidateWord In c.VerCage.Words
                            ' A vertical word qualifies only if it is enabled and has the same
                            ' digit at the crossing. It is then rejected if any of its other cells
                            ' in the same box would repeat a digit collected from the horizontal
                            ' word.
                            If vw.Enabled And vw.Word.Digits(vpos) = hw.Word.Digits(hpos) Then
                                Dim isinvalid As Boolean = False
                                For Each vc As Cell In c.VerCage.Cells
                                    If Not vc.Index = c.Index And vc.Box Is c.Box Then
                                        If Digits(vw.Word.Digits(vc.Row.Index - vc.VerCage.Start)) Then
                                            isinvalid = True
                                        End If
                                    End If
                                Next
                                ' One compatible partner is enough to keep both words, so both are
                                ' marked.
                                If Not isinvalid Then
                                    hw.TempIsUsed = True
                                    vw.TempIsUsed = True
                                End If
                            End If
                        Next
                    End If
                Next

                'remove invalid words
                For Each hw As CandidateWord In c.HorCage.Words
                    ' Only horizontal words are disabled here; the marks on vertical words are set
                    ' but not acted on. The first enabled horizontal word with no partner is
                    ' reported, and it is disabled only when Execute is set.
                    If hw.Enabled And Not hw.TempIsUsed Then
                        LastHint = "'" & hw.Word.Text & "' in " & c.HorCage.Name & " invalid for " & c.VerCage.Name
                        If Execute Then hw.Enabled = False
                        Return True
                    End If
                Next
            End If
        Next
        Return False
    End Function
#End Region

#Region " FoundHouseDigitLockedInCage "
    '****************************************************************************************************
    '* See if all possible places for a digit in a house are in one cage
    '****************************************************************************************************
    Private Function FoundHouseDigitLockedInCage(ByVal Execute As Boolean) As Boolean
        ' For every house and digit, the house reports the index of a cage that holds all of that
        ' digit's positions, or a negative value for none. Eliminations happen inside that call,
        ' depending on Execute.
        For Each dv As Division In Puzzle.Divisions
            For Each hs As House In dv
                For d As Integer = 1 To 9
                    Dim i As Integer = hs.LockedInCageWithEliminations(d, Execute)
                    If i >= 0 Then
                        ' The returned value is used directly as an index into Puzzle.Cages for
                        ' the hint text.
                        LastHint = "All candidates " & d.ToString & " in " & hs.NameLC & " locked in cage " & Puzzle.Cages(i).ShortName
                        Return True
                    End If
                Next
            Next
        Next
        Return False
    End Function
#End Region

#Region " FoundLineBoxReduction "
    '*****************************************************************************************************
    '* See if all candidates for a digit are within a box and line
    '*****************************************************************************************************
    Private Function FoundLineBoxReduction(ByVal Execute As Boolean) As Boolean
        'jigsaws don't have nonets
        If Not Puzzle.UseNonets Then Return False

        'cycle through all the digits
        Dim bitm As New BitMask(False)
        ' bitm is reused for each digit. Every cell index is overwritten, so no bits are left over
        ' from the previous digit.
        For d As Integer = 1 To 9

            'Get the bitmask for cells containing d
            For Each c As Cell In Puzzle.Cells
                ' Placed cells are always cleared, so the mask holds only empty cells that still
                ' allow d.
                If c.Digit = 0 Then bitm(c.Index) = c.Candidates(d).Available Else bitm(c.Index) = False
            Next

            'cycle through all the rows
            For Each row As House In Puzzle.Divisions(0)

                'find the positions in the row
                Dim bm1 As BitMask = bitm.And(row.MaskOn)

                ' A row with no positions for d cannot confine anything, so it is skipped.
                If Not bm1.IsEmpty Then

                    'intersect the candidates with all the other houses
                    For b As Integer = 1 To Puzzle.Divisions.Length - 1
                        ' Every house in every division after index 0 is intersected with the
                        ' row's positions; only houses that share positions with it are examined
                        ' further.
                        For Each box As House In Puzzle.Divisions(b)
                            Dim bm2 As BitMask = bitm.And(box.MaskOn)
                            If bm2.Overlaps(bm1) Then

                                'the position of the intersection
                                Dim b3 As BitMask = bm1.And(bm2)
                                ' If all of the row's positions for d lie inside the other house,
                                ' d must go in the shared cells. It is then removed from that
                                ' house's cells outside the row, but only if there are any. For
                                ' example, 3 row positions inside a house with 5 positions leaves
                                ' 2 to eliminate.
                                If b3.Count = bm1.Count Then
                                    If bm2.Count > b3.Count Then
                                        LastHint = "Candidate " & d.ToString & " locked in " & row.NameLC & " and " & box.NameLC
                                        If Execute Then
                                            ' bm2 AND the complement of the intersection gives the
                                            ' other house's positions that lie outside the row.
                                            For Each i As Integer In bm2.And(b3.GetComplement())
                                                Puzzle.Cells(i).Candidates(d).Eliminate()
                                            Next
                                        End If
                                        Return True
                                    End If
                                ElseIf b3.Count = bm2.Count Then
                                    If bm1.Count > b3.Count Then
                                        LastHint = "Candidate " & d.ToString & " locked in " & box.NameLC & " and " & row.NameLC
                                        If Execute Then
                                            For Each i As Integer In bm1.And(b3.GetComplement())
                                                Puzzle.Cells(i).Candidates(d).Eliminate()
                                            Next
                                        End If
                                        Return True
                                    End If
                                End If
                            End If
                        Next

                    Next
                End If
            Next
        Next

        'no line-box reduction found
        Return False
    End Function
#End Region

#Region " Found45Placement "
    '*****************************************************************************************
    '* Find the last cell in an innie or outie of a sumgroup
    '*****************************************************************************************
    Private Function Found45Placement(ByVal Execute As Boolean) As Boolean

        'only if the puzzle is proper
        If Puzzle.HasZeroCages Then Return False

        ' Every sum group that can take a sum test is checked. When exactly one outie or innie is
        ' still empty, the group's difference gives its digit.
        For Each sg As SumGroup In Puzzle.SumGroups

            'only if a SumTest can be done
            If sg.CanDoSumTest Then

                'if outies one cell short, place last digit
                If sg.Outies.EmptyCount = 1 Then
                    ' Outies are checked before innies. The digit comes from OutieDifference, as
                    ' worked out by the sum group.
                    If Execute Then sg.Outies.FirstEmpty.ProcessDigit(sg.OutieDifference)
                    LastHint = "45 test forces a placement in an outie of " & sg.Name
                    Return True
                End If

                'if innies one cell short, place last digit
                If sg.Innies.EmptyCount = 1 Then
                    ' Reached only when the outies did not already give a placement for this
                    ' group.
                    If Execute Then sg.Innies.FirstEmpty.ProcessDigit(sg.InnieDifference)
                    LastHint = "45 test forces a placement in an innie of " & sg.Name
                    Return True
                End If

            End If
        Next
        Return False
    End Function
#End Region

#Region " Found45Reduction "
    '*****************************************************************************************
    '* Find a 45 test for Size empty innies or outies
    '*****************************************************************************************
    Private Function Found45Reduction(ByVal Size As Integer, ByVal Execute As Boolean) As Boolean
        'only if the puzzle is proper
        If Puzzle.HasZeroCages Then Return False

        'work with a temporary cage
        Dim cg As New CageForTemp(Size)

        'check every sumgroup for reductions
        For Each sg As SumGroup In Puzzle.SumGroups

            'only if a SumTest can be done
            If sg.CanDoSumTest Then

                'if enough empty outies, check reductions
                If sg.Outies.EmptyCount = Size Then
                    ' cg is created once per call with room for Size cells. It is refilled from
                    ' each group's outies or innies before HasReductions runs on it.
                    sg.GetOuties(cg)
                    ' HasReductions finds the eliminations for the cells copied into cg and
                    ' applies them when Execute is set.
                    If cg.HasReductions(Execute) Then
                        LastHint = "45 test eliminates in " & Size & " outies of " & sg.Name
                        Return True
                    End If
                End If

                'if enough empty innies, check reductions
                If sg.Innies.EmptyCount = Size Then
                    ' Innies are tried for the same group even when outies of the right count gave
                    ' no reduction.
                    sg.GetInnies(cg)
                    If cg.HasReductions(Execute) Then
                        LastHint = "45 test eliminates in " & Size & " innies of " & sg.Name
                        Return True
                    End If
                End If
            End If

        Next
        Return False

    End Function
#End Region

#Region " Found45Difference "
    '*****************************************************************************************
    '* Check differences between innies and outies
    '*****************************************************************************************
    Private Function Found45Difference(ByVal Execute As Boolean) As Boolean
        'only if the puzzle is proper
        If Puzzle.HasZeroCages Then Return False

        ' Each sum group that can take a sum test is split into border sets, and each set is asked
        ' for eliminations based on the difference between its innies and outies.
        For Each sg As SumGroup In Puzzle.SumGroups

            'only if a SumTest can be done
            If sg.CanDoSumTest Then

                'find borders
                Dim borderSets As BorderSetCollection = sg.GetBorderSets()

                'find differences
                For Each b As BorderSet In borderSets
                    ' The border set applies its own eliminations according to Execute; the first
                    ' one that reports any ends the search.
                    If b.HasInnieOutieDifference(Execute) Then
                        LastHint = "Eliminations on innie-outie difference in " & sg.Name
                        Return True
                    End If
                Next
            End If
        Next
        Return False
    End Function
#End Region

#Region " FoundHiddenSubset "
    '*************************************************************************************************
    '* Find a hidden subset in a house
    '*************************************************************************************************
    Private Function FoundHiddenSubset(ByVal Size As Integer, ByVal Execute As Boolean) As Boolean
        ' The house's HasHiddenSubset does the search and the eliminations. Houses are visited in
        ' division order, and the first success is reported.
        For Each dv As Division In Puzzle.Divisions
            For Each hs As House In dv
                If hs.HasHiddenSubset(Size, Execute) Then
                    LastHint = "Hidden subset of size " & Size.ToString & " found in " & hs.NameLC
                    Return True
                End If
            Next
        Next
        Return False
    End Function
#End Region

#Region " FoundNakedSubset "
    '*************************************************************************************************
    '* Find a naked subset in a house
    '*************************************************************************************************
    Private Function FoundNakedSubset(ByVal Size As Integer, ByVal Execute As Boolean) As Boolean
        ' Same scan as for hidden subsets, but using the house's naked-subset search.
        For Each dv As Division In Puzzle.Divisions
            For Each hs As House In dv
                If hs.HasNakedSubset(Size, Execute) Then
                    LastHint = "Naked subset of size " & Size.ToString & " found in " & hs.NameLC
                    Return True
                End If
            Next
        Next
        Return False
    End Function
#End Region

#Region " FoundBlockedCombi "
    '****************************************************************************************************
    '* Find a blocked combination
    '****************************************************************************************************
    Private Function FoundBlockedCombi(ByVal Execute As Boolean) As Boolean
        'go through all cells with 2 available candidates
        For i As Integer = 0 To 80
            ' Only cells with exactly two candidates can block a pair. av1 and av2 are those
            ' candidates and nav is their sum.
            If Puzzle.Cells(i).AvailableCount = 2 Then
                Dim av1 As Integer = Puzzle.Cells(i).AvailableCandidate(0)
                Dim av2 As Integer = Puzzle.Cells(i).AvailableCandidate(1)
                Dim nav As Integer = av1 + av2

                'can the cell block a combo in any cage
                For Each cg As Cage In Puzzle.ActiveCages
                    ' Example: a cell with candidates {3,6} gives nav = 9. A cage with two empty
                    ' cells and 9 left to make would need both 3 and 6 if it used either one. If
                    ' the cell sees both cage cells, it takes one of them, so neither 3 nor 6 can
                    ' go in the cage.
                    If cg.RemainingSize = 2 And cg.RemainingSum = nav Then

                        'if every empty cell of the cage is a peer of the cell,
                        'the cage cannot hold both digits of the cell, so the combination is blocked
                        Dim IsBlocked As Boolean = True
                        ' hasElims makes sure the blocked cage still has av1 or av2 to remove;
                        ' otherwise there is nothing to report.
                        Dim hasElims As Boolean = False
                        For Each ce As Cell In cg.Cells
                            If ce.Digit = 0 Then
                                ' If the cell itself lies in the cage, the argument fails, so the
                                ' cage is not blocked.
                                If ce Is Puzzle.Cells(i) Then
                                    IsBlocked = False : Exit For
                                End If
                                ' PeerMask(i) tells whether cell i sees this cage cell. A single
                                ' empty cage cell that it does not see breaks the block.
                                If Not ce.PeerMask(i) Then
                                    IsBlocked = False : Exit For
                                End If
                                If ce.Candidates(av1).Available Or ce.Candidates(av2).Available Then
                                    hasElims = True
                                End If
                            End If
                        Next

                        If IsBlocked And hasElims Then
                            LastHint = Puzzle.Cells(i).Name & " blocks a combination in cage " & cg.FullName

                            'check if any eliminations can be done
                            If Not Execute Then Return True
                            ' Both digits are removed from every empty cell of the blocked cage.
                            For Each ce As Cell In cg.Cells
                                If ce.Digit = 0 Then
                                    If ce.Candidates(av1).Available Then ce.Candidates(av1).Eliminate()
                                    If ce.Candidates(av2).Available Then ce.Candidates(av2).Eliminate()
                                End If
                            Next
                            Return True

                        End If
                    End If
                Next
            End If
        Next

        'no blocked combination found
        Return False
    End Function
#End Region

#Region " FoundKillerPair "
    '*******************************************************************************************************
    '* Find a KillerPair elimination
    '*******************************************************************************************************
    Private Function FoundKillerPair(ByVal Execute As Boolean) As Boolean
        'setup the killerpair candidates and roots
        For Each cg As Cage In Puzzle.ActiveCages
            ' Must run for every active cage before any pairing. FoundKillerPair2 also reads
            ' PairCount, Pairs and the roots of the second cage.
            cg.HasPairs()
        Next

        'find all cages with a killerpair
        For Each cg1 As Cage In Puzzle.ActiveCages
            ' Only cages that have at least one killer pair can be the first cage of a pair.
            If cg1.PairCount > 0 Then

                'if the cage is confined to a row, check other cages in the row
                If cg1.RowRoot.Count = 1 Then
                    ' When RowRoot holds one entry, its Left.Index picks the row the cage lies in.
                    ' The other cage or cell is then searched in that row; columns and nonets
                    ' follow the same pattern.
                    If FoundKillerPair2(Execute, cg1, Puzzle.Rows(cg1.RowRoot.Left.Index)) Then Return True
                End If

                'if the cage is confined to a column, check other cages in the column
                If cg1.ColRoot.Count = 1 Then
                    If FoundKillerPair2(Execute, cg1, Puzzle.Columns(cg1.ColRoot.Left.Index)) Then Return True
                End If

                'if the cage is confined to a nonet, check other cages in the nonet
                If Puzzle.UseNonets And cg1.BoxRoot.Count = 1 Then
                    ' Nonet houses are used only when the puzzle has nonets. Note that And still
                    ' evaluates BoxRoot in the other case.
                    If FoundKillerPair2(Execute, cg1, Puzzle.Nonets(cg1.BoxRoot.Left.Index)) Then Return True
                End If
            End If
        Next

        'no killerpair found
        Return False
    End Function
    ''' <summary>
    ''' First pairs cg1 with each later cage that has pairs and lies in the same house, then with
    ''' single cells outside cg1 that have two candidates. Requiring cg2.Index &gt; cg1.Index tests
    ''' each pair of cages only once.
    ''' </summary>
    Private Function FoundKillerPair2(ByVal Execute As Boolean, ByVal cg1 As Cage, ByVal hs As House) As Boolean
        'find second cage
        For Each cg2 As Cage In Puzzle.ActiveCages
            If cg2.Index > cg1.Index AndAlso cg2.PairCount > 0 Then
                ' The house type decides which root of cg2 has to match the house index.
                If hs.Type = HouseType.Row Then
                    If cg2.RowRoot.Count = 1 AndAlso cg2.RowRoot.Left.Index = hs.Index Then
                        If FoundKillerPair3(Execute, cg1, cg2, hs) Then Return True
                    End If
                ElseIf hs.Type = HouseType.Column Then
                    If cg2.ColRoot.Count = 1 AndAlso cg2.ColRoot.Left.Index = hs.Index Then
                        If FoundKillerPair3(Execute, cg1, cg2, hs) Then Return True
                    End If
                Else
                    If cg2.BoxRoot.Count = 1 AndAlso cg2.BoxRoot.Left.Index = hs.Index Then
                        If FoundKillerPair3(Execute, cg1, cg2, hs) Then Return True
                    End If
                End If
            End If
        Next

        'test NakedPair
        For Each c As Cell In hs.Cells
            ' A two-candidate cell outside cg1 can act as the second half of a killer pair.
            If Not (c.Cage Is cg1) And c.AvailableCount = 2 Then
                If FoundKillerPair4(Execute, cg1, c, hs) Then Return True
            End If
        Next

        'no killerpair in this house
        Return False
    End Function
    Private Function FoundKillerPair4(ByVal Execute As Boolean, ByVal cg1 As Cage, ByVal hc2 As Cell, ByVal hs As House) As Boolean
        'look for NakedPair common to both cages
        For kp As Integer = 0 To cg1.PairCount - 1
            ' A pair is stored as (d1-1)*9 + (d2-1). For example, 14 decodes to d1 = 14\9+1 = 2
            ' and d2 = 14 Mod 9 + 1 = 6.
            Dim d1 As Integer = cg1.Pairs(kp) \ 9 + 1
            Dim d2 As Integer = cg1.Pairs(kp) Mod 9 + 1

            'Nakedpair found
            If hc2.Candidates(d1).Available And hc2.Candidates(d2).Available Then
                ' Tracks whether this pair removed anything. If it removed nothing, the next pair
                ' of cg1 is tried.
                Dim EliminationMade As Boolean = False
                For Each c As Cell In hs.Cells
                    ' The pair digits are removed from every cell of the house except cg1's cells
                    ' and the paired cell itself.
                    If Not (c.Cage Is cg1) And Not c Is hc2 Then
                        If c.Candidates(d1).Available Then
                            LastHint = "Killer pair {" & d1 & "," & d2 & "} found in " & hs.Name
                            ' With Execute off, the first removable candidate is enough to report
                            ' the step. With it on, the loop goes on and removes every one of
                            ' them.
                            If Not Execute Then Return True
                            c.Candidates(d1).Eliminate()
                            EliminationMade = True
                        End If
                        If c.Candidates(d2).Available Then
                            LastHint = "Killer pair {" & d1 & "," & d2 & "} found in " & hs.Name
                            If Not Execute Then Return True
                            c.Candidates(d2).Eliminate()
                            EliminationMade = True
                        End If
                    End If
                Next
                If EliminationMade Then Return True
            End If
        Next

        'No Nakedpair found
        Return False
    End Function
    ''' <summary>
    ''' Finds values shared by both cages' Pairs lists by walking them together and advancing the
    ''' smaller side. This finds every common value only when both lists are in ascending order.
    ''' </summary>
    Private Function FoundKillerPair3(ByVal Execute As Boolean, ByVal cg1 As Cage, ByVal cg2 As Cage, ByVal hs As House) As Boolean
        'find a common killerpair
        Dim i As Integer = 0
        Dim j As Integer = 0
        While i < cg1.PairCount And j < cg2.PairCount
            ' An equal code means both cages are confined to the same two digits in this house, so
            ' no other cell of the house can hold them.
            If cg1.Pairs(i) = cg2.Pairs(j) Then

                'found a common pair
                Dim Digit1 As Integer = (cg1.Pairs(i) \ 9) + 1
                Dim Digit2 As Integer = (cg1.Pairs(i) Mod 9) + 1

                'eliminate the pair over the remaining house cells
                Dim EliminationMade As Boolean = False
                For Each ce As Cell In hs.Cells
                    'if peers of both cages, skip
                    If Not (ce.Cage Is cg1) And Not (ce.Cage Is cg2) Then
                        'if the cell can contain Digit1, eliminate it
                        If ce.Candidates(Digit1).Available Then
                            LastHint = "Killer pair {" & Digit1 & "," & Digit2 & "} found in " & hs.Name
                            If Not Execute Then Return True
                            ce.Candidates(Digit1).Eliminate()
                            EliminationMade = True
                        End If

                        'if the cell can contain Digit2, eliminate it
                        If ce.Candidates(Digit2).Available Then
                            LastHint = "Killer pair {" & Digit1 & "," & Digit2 & "} found in " & hs.Name
                            If Not Execute Then Return True
                            ce.Candidates(Digit2).Eliminate()
                            EliminationMade = True
                        End If
                    End If
                Next

                ' A common pair that removed nothing moves only j forward before the search
                ' continues.
                If EliminationMade Then Return True
                j += 1
            ElseIf cg1.Pairs(i) < cg2.Pairs(j) Then
                i += 1
            Else
                j += 1
            End If
        End While

        'no common KillerPair found
        Return False
    End Function
#End Region

#Region " FoundLawOfLeftovers "
    '***************************************************************************************************************************
    '* The LOL technique
    '* Find if the candidates in n rows/columns are confined to n boxes and therefore confined
    '* to 2*n-n cells. If some of these cells are not covered by an incomplete cage, eliminate 
    '* the affected digits on all the blank cells in the cage outside the n boxes.
    '***************************************************************************************************************************
    Private Function FoundLawOfLeftovers(ByVal Execute As Boolean) As Boolean
        ' Builds unions of the outer 2, then 3, then 4 rows or columns from each edge of the grid.
        ' Each union is passed to FoundLOL2 with the line count as the number of regions to
        ' combine. bmNothing is the empty starting union.
        Dim bmNothing As New BitMask(False)
        ' Rows 0 and 1 are the top two rows; the label strings number rows and columns from 1.
        Dim bmTop As BitMask = Puzzle.Rows(0).MaskOn.Or(Puzzle.Rows(1).MaskOn)
        If FoundLOL2(bmTop, 2, 0, bmNothing, 0, Execute, "rows 1-2") Then Return True
        Dim bmBottom As BitMask = Puzzle.Rows(8).MaskOn.Or(Puzzle.Rows(7).MaskOn)
        If FoundLOL2(bmBottom, 2, 0, bmNothing, 0, Execute, "rows 8-9") Then Return True
        Dim bmLeft As BitMask = Puzzle.Columns(0).MaskOn.Or(Puzzle.Columns(1).MaskOn)
        If FoundLOL2(bmLeft, 2, 0, bmNothing, 0, Execute, "columns 1-2") Then Return True
        Dim bmRight As BitMask = Puzzle.Columns(8).MaskOn.Or(Puzzle.Columns(7).MaskOn)
        If FoundLOL2(bmRight, 2, 0, bmNothing, 0, Execute, "columns 8-9") Then Return True
        ' The existing two-row mask is extended with the next row inward, so each larger set
        ' builds on the previous one.
        bmTop = bmTop.Or(Puzzle.Rows(2).MaskOn)
        If FoundLOL2(bmTop, 3, 0, bmNothing, 0, Execute, "rows 1-3") Then Return True
        bmBottom = bmBottom.Or(Puzzle.Rows(6).MaskOn)
        If FoundLOL2(bmBottom, 3, 0, bmNothing, 0, Execute, "rows 7-9") Then Return True
        bmLeft = bmLeft.Or(Puzzle.Columns(2).MaskOn)
        If FoundLOL2(bmLeft, 3, 0, bmNothing, 0, Execute, "columns 1-3") Then Return True
        bmRight = bmRight.Or(Puzzle.Columns(6).MaskOn)
        If FoundLOL2(bmRight, 3, 0, bmNothing, 0, Execute, "columns 7-9") Then Return True
        bmTop = bmTop.Or(Puzzle.Rows(3).MaskOn)
        If FoundLOL2(bmTop, 4, 0, bmNothing, 0, Execute, "rows 1-4") Then Return True
        bmBottom = bmBottom.Or(Puzzle.Rows(5).MaskOn)
        If FoundLOL2(bmBottom, 4, 0, bmNothing, 0, Execute, "rows 6-9") Then Return True
        bmLeft = bmLeft.Or(Puzzle.Columns(3).MaskOn)
        If FoundLOL2(bmLeft, 4, 0, bmNothing, 0, Execute, "columns 1-4") Then Return True
        bmRight = bmRight.Or(Puzzle.Columns(5).MaskOn)
        If FoundLOL2(bmRight, 4, 0, bmNothing, 0, Execute, "columns 6-9") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Recursively picks sz1 jigsaw regions, in increasing index order from sp up to 8, that each
    ''' overlap bm1. bm2 carries the union picked so far and sz2 its count. When the count reaches
    ''' sz1, the two leftover sets are compared digit by digit.
    ''' </summary>
    Private Function FoundLOL2(ByVal bm1 As BitMask, ByVal sz1 As Integer, ByVal sp As Integer, ByVal bm2 As BitMask, ByVal sz2 As Integer, ByVal Execute As Boolean, ByVal name As String) As Boolean
        ' sz2 is passed ByVal, so this increment counts the region being added at this level only;
        ' the first call goes from 0 to 1.
        sz2 += 1
        ' The upper bound leaves room for the regions still to be chosen. For example, sz1 = 3 and
        ' sz2 = 1 allows b up to 6, so indexes 7 and 8 remain for the other two.
        For b As Integer = sp To 8 - (sz1 - sz2)
            If bm1.Overlaps(Puzzle.Jigsaws(b).MaskOn) Then

                'get candidates
                Dim bm As BitMask = bm2.Or(Puzzle.Jigsaws(b).MaskOn)

                'test cands for confinement to sz1
                If sz2 = sz1 Then

                    'found a confinement, look for eliminations
                    Dim xt As BitMask = bm.And(bm1.GetComplement())
                    ' xt is the set of cells in the chosen regions but outside the lines, and bms
                    ' the set of line cells outside the regions. By the law of leftovers these two
                    ' sets must hold the same digits.
                    Dim bms As BitMask = bm1.And(bm.GetComplement())
                    Dim EliminationMade As Boolean = False
                    ' For each digit i, nlrg counts placements of i in bms and nsml counts them in
                    ' xt. The two flags record whether either set still has i as a candidate.
                    For i As Integer = 1 To 9
                        Dim largeHasCandidate As Boolean = False
                        Dim smallHasCandidate As Boolean = False
                        Dim nsml As Integer = 0
                        Dim nlrg As Integer = 0
                        For Each m As Integer In bms
                            If Puzzle.Cells(m).Digit = i Then
                                nlrg += 1
                            ElseIf Puzzle.Cells(m).Candidates(i).Available Then
                                largeHasCandidate = True
                            End If
                        Next
                        For Each m As Integer In xt
                            If Puzzle.Cells(m).Digit = i Then
                                nsml += 1
                            ElseIf Puzzle.Cells(m).Candidates(i).Available Then
                                smallHasCandidate = True
                            End If
                        Next

                        'the number of known placements in the smaller set is larger than in the larger set
                        If nsml > nlrg Then
                            'so all other candidates in the larger set can be eliminated
                            Dim bmg As BitMask = bms.GetComplement()
                            ' xt already holds more i placements than bms, so bms must still get i
                            ' in one of its candidate cells. bmg is narrowed to the cells outside
                            ' bms that see every such candidate, and those cells cannot hold i.
                            For Each m As Integer In bms
                                If Puzzle.Cells(m).Candidates(i).Available Then
                                    bmg = bmg.And(Puzzle.Cells(m).PeerMask)
                                End If
                            Next
                            'exclude the duplicants of the smaller set
                            If Not bmg.IsEmpty Then
                                ' Only cells that still allow i are changed. With Execute off, the
                                ' first one found ends the search.
                                For Each m As Integer In bmg
                                    If Puzzle.Cells(m).Candidates(i).Available Then
                                        LastHint = "Law of Leftovers eliminations in " & name
                                        If Not Execute Then Return True
                                        EliminationMade = True
                                        Puzzle.Cells(m).Candidates(i).Eliminate()
                                    End If
                                Next
                            End If
                        ElseIf nlrg > nsml Then
                            'so all other candidates in the smaller set can be eliminated
                            Dim bml As BitMask = xt.GetComplement()
                            ' This is the mirror case: bms holds more i placements, so xt must
                            ' still get i. Cells outside xt that see all of its i candidates lose
                            ' i.
                            For Each m As Integer In xt
                                If Puzzle.Cells(m).Candidates(i).Available Then
                                    bml = bml.And(Puzzle.Cells(m).PeerMask)
                                End If
                            Next
                            'exclude the duplicants of the smaller set
                            If Not bml.IsEmpty Then
                                For Each m As Integer In bml
                                    If Puzzle.Cells(m).Candidates(i).Available Then
                                        LastHint = "Law of Leftovers eliminations in " & name
                                        If Not Execute Then Return True
                                        EliminationMade = True
                                        Puzzle.Cells(m).Candidates(i).Eliminate()
                                    End If
                                Next
                            End If


                        ElseIf largeHasCandidate And Not smallHasCandidate Then
                            ' With equal placements, a candidate for i on only one side has no
                            ' match on the other side. It is therefore removed from every cell of
                            ' that side.
                            LastHint = "Law of Leftovers eliminations in " & name
                            If Not Execute Then Return True
                            EliminationMade = True
                            For Each m As Integer In bms
                                If Puzzle.Cells(m).Candidates(i).Available Then
                                    Puzzle.Cells(m).Candidates(i).Eliminate()
                                End If
                            Next
                        ElseIf smallHasCandidate And Not largeHasCandidate Then
                            ' Same reasoning with the sides swapped: i is removed from xt because
                            ' bms has no open candidate for it.
                            LastHint = "Law of Leftovers eliminations in " & name
                            If Not Execute Then Return True
                            EliminationMade = True
                            For Each m As Integer In xt
                                If Puzzle.Cells(m).Candidates(i).Available Then
                                    Puzzle.Cells(m).Candidates(i).Eliminate()
                                End If
                            Next
                        End If
                    Next

                    'if an elimination is found, return True
                    If EliminationMade Then Return True
                ElseIf sz2 < sz1 Then

                    'try a larger combination
                    If FoundLOL2(bm1, sz1, b + 1, bm, sz2, Execute, name) Then Return True
                End If
            End If
        Next

        'FAILURE
        Return False
    End Function
#End Region

#Region " FoundPatternElimination "
    '*******************************************************************************************************************************
    '* Check candidate elimination against pattern in each digit
    '*******************************************************************************************************************************
    Private Function FoundPatternElimination(ByVal Execute As Boolean) As Boolean
        'check each digit
        For d As Integer = 1 To 9

            'Get the ON and OFF positions for that digit (0-based)
            Dim bmOn As New BitMask
            ' bmOn marks every cell whose candidate d is available, and bmOff is its complement.
            For Each c As Cell In Puzzle.Cells
                bmOn(c.Index) = c.Candidates(d).Available
            Next
            Dim bmOff As BitMask = bmOn.GetComplement
            ' bm collects the union of every stored pattern that Allows the current OFF mask.
            Dim bm As BitMask = New BitMask(False)

            'get all matching patterns
            For Each p As BitMask In Puzzle.Patterns
                ' Patterns that do not allow the OFF positions are ignored. If none allows them,
                ' bm stays empty and every candidate for d becomes a removal.
                If p.Allows(bmOff) Then bm.OrWith(p)
            Next

            'if the new mask allows less positions to be on, 
            'eliminate the difference, provided a new ON position is not in the OFF mask
            If bm.Count < bmOn.Count Then
                ' The count difference is the number of candidates reported as removed. For
                ' example, 12 ON positions with a union covering 10 reports 2.
                LastHint = "Pattern check for digit " & d & " eliminates " & bmOn.Count - bm.Count & " candidates"
                If Execute Then
                    ' Each ON position that no allowed pattern covers loses candidate d.
                    For Each p As Integer In bmOn
                        If Not bm(p) Then
                            Puzzle.Cells(p).Candidates(d).Eliminate()
                        End If
                    Next
                End If
                Return True
            End If
        Next
        ' Reached only after all nine digits are checked and none gives a removal.
        Return False
    End Function
#End Region

End Class
