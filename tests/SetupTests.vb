''' <summary>
''' Setup-mode tests on the empty grid MainForm gives after File &gt; New. Plain arrows move the
''' cursor, Ctrl with an arrow pulls the next cell into the current cage, and typed digits become
''' the cage's sum. A cage takes at most nine cells. Nine full nine-cell cages bring an offer to
''' switch to jigsaw regions, which the tests accept. F12 keys make a random solution, copy it to
''' the clipboard and clear it.
''' </summary>
Public Class SetupTests

    <Fact>
    Public Sub StartOpensEmptySetupGridAfterBadFileMessage()
        Run(Sub()
                ' StartMessages holds the box shown when the first window could not open the test
                ' runner's arguments as a file; the grid must still start in setup mode with an
                ' icon.
                Dim f As Form1 = MainForm()
                Assert.NotEqual(String.Empty, StartMessages)
                Assert.Equal("Setup", f.SBPanel1.Text)
                Assert.NotNull(f.Icon)
                Assert.False(PuzzleOf(f).PlayMode)
            End Sub)
    End Sub

    <Fact>
    Public Sub CtrlArrowsDrawCageAndKeysTypeItsSum()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                ' From cell 0, Right moves to cell 1, Ctrl+Right adds cell 2 and Ctrl+Down adds
                ' cell 11. Typing "173" must leave the sum at 17, Back removes its last digit, and
                ' Delete splits the cage into single cells with no sum.
                Press(f, Keys.Right)
                Press(f, Keys.Control Or Keys.Right)
                Press(f, Keys.Control Or Keys.Down)
                Type(f, "173")
                Dim cg As Cage = p.Cells(1).Cage
                Assert.Same(cg, p.Cells(11).Cage)
                Assert.Same(cg, p.Cells(2).Cage)
                Assert.Equal(3, cg.Cells.Count)
                Assert.Equal(17, cg.StartSum)
                Press(f, Keys.Back)
                Assert.Equal(1, cg.StartSum)
                Press(f, Keys.Delete)
                Assert.Equal(1, p.Cells(11).Cage.Cells.Count)
                Assert.Equal(1, p.Cells(1).Cage.Cells.Count)
                Assert.Equal(0, p.Cells(11).Cage.StartSum)
            End Sub)
    End Sub

    <Fact>
    Public Sub CageStopsAtNineCells()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                ' Eight Ctrl+Right presses from cell 0 fill cells 0 to 8. The Ctrl+Down toward
                ' cell 17 must not join it, because the cage already has nine cells.
                For i As Integer = 1 To 8
                    Press(f, Keys.Control Or Keys.Right)
                Next
                Press(f, Keys.Control Or Keys.Down)
                Assert.Equal(9, p.Cells(0).Cage.Cells.Count)
                Assert.NotSame(p.Cells(0).Cage, p.Cells(17).Cage)
            End Sub)
    End Sub

    <Fact>
    Public Sub NineFullCagesSwitchToJigsaw()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                Using d As New Dialogs("Yes")
                    ' Each pass draws a nine-cell cage along one row. After the ninth, the
                    ' "jigsaw" prompt is answered Yes, and the cages become regions: cell 40 lands
                    ' in region 4 and its cage is back to one cell.
                    For r As Integer = 0 To 8
                        For i As Integer = 1 To 8
                            Press(f, Keys.Control Or Keys.Right)
                        Next
                        Press(f, Keys.Right)
                        Press(f, Keys.Down)
                    Next
                    Assert.Contains("jigsaw", d.All)
                End Using
                Assert.True(p.Jigsaws.Enforce)
                Assert.False(p.Boxes.Enforce)
                Assert.Equal(4, p.Cells(40).Box.Index)
                Assert.Equal(1, p.Cells(40).Cage.Cells.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub RandomSolutionFollowsDrawnCagesAndClears()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                Press(f, Keys.Control Or Keys.Right)
                ' F12 makes a random solution that follows the drawn cage, so the 0-1 cage's sum
                ' equals its two solution digits, undrawn cages keep sum 0 and column 4 adds to
                ' 45. Ctrl+F12 copies the solution starting with cell 0, and Shift+F12 clears it.
                Press(f, Keys.F12)
                Assert.True(p.HasSolution)
                Assert.Equal(p.Cells(0).Solution + p.Cells(1).Solution, p.Cells(0).Cage.StartSum)
                Assert.Equal(0, p.Cells(2).Cage.StartSum)
                Assert.Equal(45, Enumerable.Range(0, 9).Sum(Function(i) p.Cells(i * 9 + 4).Solution))
                Press(f, Keys.Control Or Keys.F12)
                Assert.Equal(p.Cells(0).Solution.ToString, Clipboard.GetText().Substring(0, 1))
                Press(f, Keys.Shift Or Keys.F12)
                Assert.False(p.HasSolution)
                Assert.Equal(0, p.Cells(5).Solution)
            End Sub)
    End Sub

End Class
