''' <summary>
''' Tests for cages, sums and solver steps on puzzles opened from SumoCueV1 strings, one entry per
''' cell. Play builds such a string from lists of cages, opens it on the main form's puzzle and
''' resets it; one test opens the killer.sum data file instead. Each test then places digits,
''' eliminates candidates or selects cages, and checks the counts, configurations, markers and
''' solver results that follow. Every test body runs inside Run.
''' </summary>
Public Class CageTests

    ''' <summary>
    ''' The shared puzzle in play with the given cages (first cell, then the others) and
    ''' single unsummed cells elsewhere.
    ''' </summary>
    Private Shared Function Play(ByVal ParamArray cages()() As Integer) As Puzzle
        Dim p As Puzzle = PuzzleOf(MainForm())
        ' 81 entries, indices 0 to 80, one per cell of the 9x9 grid in row order.
        Dim entries(80) As String
        For i As Integer = 0 To 80
            ' A cell that belongs to no listed cage becomes a single cell with no sum.
            entries(i) = "=0"
        Next
        For Each cg() As Integer In cages
            ' Each cage lists its sum first and its first cell second, so {15, 0, 1} gives "=15"
            ' at cell 0 and "+0" at cell 1.
            entries(cg(1)) = "=" & cg(0)
            For k As Integer = 2 To cg.Length - 1
                ' The other cells point at the index of the cage's first cell, not at the sum.
                entries(cg(k)) = "+" & cg(1)
            Next
        Next
        Assert.True(p.OpenSC("SumoCueV1" & String.Concat(entries)))
        ' Every test built with Play starts from the reset puzzle.
        p.Reset()
        Return p
    End Function

    <Fact>
    Public Sub ResetLoadsConfigurationsAndCountsCandidates()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Assert.Equal(2, p.Cells(1).Cage.Configs.Count)
                For Each cg As Cage In p.ActiveCages
                    For d As Integer = 1 To 9
                        ' For every active cage and digit, CandidateCount must equal the number of
                        ' its cells where that digit is still available, and any such digit must
                        ' be allowed by the configuration set.
                        Dim n As Integer = cg.Cells.Cast(Of Cell).Count(Function(c) c.Candidates(d).Available)
                        Assert.Equal(n, cg.CandidateCount(d))
                        If n > 0 Then Assert.True(cg.Configs.Set.CanContain(d))
                    Next
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub PlacingAndClearingDigitUpdatesCage()
        Run(Sub()
                ' Cells 0 and 1 lie in row 0 and cell 9 in row 1, both columns 0 and 1 are used,
                ' so the cage spans two rows and two columns.
                Dim p As Puzzle = Play({15, 0, 1, 9})
                Dim cg As Cage = p.Cells(0).Cage
                Assert.Equal(2, cg.RowRoot.Count)
                p.Moves.ForceNew = True
                Assert.True(p.Cells(9).ProcessDigit(9))
                Assert.True(cg.DigitPlaced(9))
                Assert.Equal(2, cg.RemainingSize)
                ' Placing 9 leaves 15 - 9 = 6 over two cells, so only 1+5 and 2+4 stay possible:
                ' markers 1245 and two enabled configurations.
                Assert.Equal(6, cg.RemainingSum)
                Assert.Equal(1, cg.RowRoot.Count)
                ' Only row 0 is left once cell 9 is filled, while cells 0 and 1 still cover two
                ' columns.
                Assert.Equal(0, cg.RowRoot.Left.Index)
                Assert.Equal(2, cg.ColRoot.Count)
                Assert.Equal("1245", p.Cells(0).MarkerString)
                Assert.Equal(2, cg.Configs.Cast(Of Config).Count(Function(c) c.Enabled))
                Assert.True(p.Cells(9).ProcessDelete())
                Assert.False(cg.DigitPlaced(9))
                Assert.Equal(3, cg.RemainingSize)
                Assert.Equal(2, cg.RowRoot.Count)
                Assert.True(cg.Configs.Cast(Of Config).All(Function(c) c.Enabled))
            End Sub)
    End Sub

    <Fact>
    Public Sub SelectAndDeselectKeepSelectSum()
        Run(Sub()
                Dim p As Puzzle = Play({15, 0, 1})
                p.Cells(0).ProcessDigit(7)
                Assert.True(p.Cells(0).ToggleAddSum())
                Assert.True(p.Cells(0).Cage.Select())
                Assert.False(p.Cells(0).Cage.Select())
                ' A second Select returns False. The cage total 15 is reported, not 15 + 7 for the
                ' cell added before.
                Assert.Equal(15, p.SelectSum)
                Assert.True(p.Cells(0).ToggleSubtractSum())
                ' After the cell with 7 is switched to subtract, the sum is 15 - 7 = 8.
                Assert.Equal(8, p.SelectSum)
                Assert.True(p.Cells(0).Cage.Deselect())
                Assert.Equal(0, p.SelectSum)
                Assert.False(p.Cells(0).Cage.Deselect())
            End Sub)
    End Sub

    <Fact>
    Public Sub ValidateRefusesImpossibleSumAndWrongTotal()
        Run(Sub()
                Dim p As Puzzle = PuzzleOf(MainForm())
                ' Cell 0 holds sum 2 and cell 1 joins it, but two different digits add up to at
                ' least 1 + 2 = 3. The remaining 79 cells are single cells of 5.
                Assert.True(p.OpenSC("SumoCueV1=2+0" & String.Concat(Enumerable.Repeat("=5", 79))))
                Using d As New Dialogs("OK")
                    Assert.False(p.Validate())
                    Assert.Contains("no 2 different digits add up to 2", d.All)
                End Using
                ' Now the pair is possible, but the grid totals 3 + 79 × 5 = 398 instead of 9 × 45
                ' = 405.
                Assert.True(p.OpenSC("SumoCueV1=3+0" & String.Concat(Enumerable.Repeat("=5", 79))))
                Using d As New Dialogs("OK")
                    Assert.False(p.Validate())
                    Assert.Contains("should be 405, not 398", d.All)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub PairsHoldOneDigitOfEveryCombination()
        Run(Sub()
                Dim p As Puzzle = Play({15, 0, 1}, {10, 3, 4}, {6, 6, 7, 8})
                Assert.True(p.Cells(0).Cage.HasPairs())
                Assert.Equal({51, 52, 62, 71}, p.Cells(0).Cage.Pairs.Take(p.Cells(0).Cage.PairCount).ToArray())
                ' 10 in two cells and 6 in three cells both have HasPairs False; 6 in three cells
                ' can only be 1+2+3.
                Assert.False(p.Cells(3).Cage.HasPairs())
                Assert.False(p.Cells(6).Cage.HasPairs())
                ' Cells 6 to 8 are row 0, columns 7 to 9, all inside one nonet.
                Assert.Equal("Rows 1, Cols 3, Nonets 1", p.Cells(6).Cage.SpanInfo)
            End Sub)
    End Sub

    <Fact>
    Public Sub SolverStepsFindSurplusLockedAndUnplaceableDigits()
        Run(Sub()
                Dim p As Puzzle = Play({15, 0, 1}, {6, 6, 7, 8}, {10, 27, 36})
                Dim pair As Cage = p.Cells(0).Cage
                p.Moves.ForceNew = True
                p.Cells(0).Candidates(7).Eliminate()
                p.Cells(1).Candidates(7).Eliminate()
                ' With 7 gone from both cells, 15 can only be 6+9, so 8 is reported as surplus.
                Assert.Equal(8, pair.FoundSurplusDigit())
                Dim row As Cage = p.Cells(6).Cage
                ' The cage 6 over cells 6 to 8 must be 1+2+3. With False the locked digit 1 is
                ' only reported and cell 15, in the same nonet, keeps it; True removes it.
                Assert.Equal(1, row.FoundLockedDigit(False))
                Assert.True(p.Cells(15).Candidates(1).Available)
                Assert.Equal(1, row.FoundLockedDigit(True))
                Assert.False(p.Cells(15).Candidates(1).Available)
                Dim col As Cage = p.Cells(27).Cage
                p.Cells(27).Candidates(9).Eliminate()
                ' Cells 27 and 36 sum to 10. Without 9 in cell 27, digit 1 in cell 36 has no
                ' partner. Only True removes it, after which nothing is found.
                Assert.True(col.FoundUnplaceableDigits(False))
                Assert.True(p.Cells(36).Candidates(1).Available)
                Assert.True(col.FoundUnplaceableDigits(True))
                Assert.False(p.Cells(36).Candidates(1).Available)
                Assert.False(col.FoundUnplaceableDigits(False))
                Assert.True(col.RequirementWithEliminations(8, HouseType.Column, 0, False))
            End Sub)
    End Sub

End Class
