''' <summary>
''' Drives play on killer.sum the way a user does: Click and Type reach Form1's protected mouse and
''' key handlers, and menu items are clicked directly. Some of those items are found by name through
''' Item. Each test reopens the file, so it starts from the givens, and reads results back from the
''' Puzzle and the status-bar panels. Solution holds the 81 digits, in cell order, that repeated
''' solver steps must reach.
''' </summary>
Public Class PlayTests

    Private Const Solution As String = "269857134871463592534912678723581469148796325695324781387245916412679853956138247"

    ''' <summary>
    ''' Reads a non-public instance property of Form1 by name. An unknown name makes GetProperty
    ''' return Nothing, and the call then throws.
    ''' </summary>
    Private Shared Function Item(ByVal f As Form1, ByVal name As String) As MenuItem
        Return CType(GetType(Form1).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), MenuItem)
    End Function

    <Fact>
    Public Sub DigitKeysPlaceClearAndRefuseInvalidMoves()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                ' Placing 6 in cell 1 leaves cell 2 with a single candidate, and status panel 5
                ' shows 9. Typing 8 in cell 2 must be refused with an "Invalid move" box, and the
                ' cell stays empty.
                Click(f, 1)
                Type(f, "6")
                Assert.Equal(6, p.Cells(1).Digit)
                Assert.Equal(1, p.Cells(2).AvailableCount)
                Assert.Equal("9", f.SBPanel5.Text)
                Click(f, 2)
                Using d As New Dialogs("OK")
                    Type(f, "8")
                    Assert.Contains("Invalid move", d.All)
                End Using
                Assert.Equal(0, p.Cells(2).Digit)
                ' Insert fills cell 2 with 9, the one digit still available there, and Delete
                ' clears it again.
                Press(f, Keys.Insert)
                Assert.Equal(9, p.Cells(2).Digit)
                Press(f, Keys.Delete)
                Assert.Equal(0, p.Cells(2).Digit)
                ' MenuPlace9 and MenuPlace0 must act like the keys: MenuPlace0 clears the cell.
                Item(f, "MenuPlace9").PerformClick()
                Assert.Equal(9, p.Cells(2).Digit)
                Item(f, "MenuPlace0").PerformClick()
                Assert.Equal(0, p.Cells(2).Digit)
            End Sub)
    End Sub

    <Fact>
    Public Sub ContextMenuTogglesCandidateAndUndoRedoReplayIt()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Click(f, 10, MouseButtons.Left)
                Dim c As Cell = p.Cells(10)
                ' 7 is left out because the test later types 7 into this cell, so the toggled
                ' candidate must differ from it.
                Dim d As Integer = Enumerable.Range(1, 9).First(Function(x) x <> 7 AndAlso c.Candidates(x).CanDisable)
                Assert.Equal("Disable " & d, Item(f, "MenuToggle" & d).Text)
                Item(f, "MenuToggle" & d).PerformClick()
                Assert.False(c.Candidates(d).Available)
                Assert.Equal("Enable " & d, Item(f, "MenuToggle" & d).Text)
                f.MenuUndo.PerformClick()
                Assert.True(c.Candidates(d).Available)
                f.MenuRedo.PerformClick()
                Assert.False(c.Candidates(d).Available)
                ' Undo after placing 7 must take back only the placement and leave the earlier
                ' disabled candidate disabled.
                Type(f, "7")
                f.MenuUndo.PerformClick()
                Assert.Equal(0, c.Digit)
                Assert.False(c.Candidates(d).Available)
            End Sub)
    End Sub

    <Fact>
    Public Sub ToolKeysSwitchPanelsAndConfigurationsRestrictACell()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Click(f, 1)
                ' F filters on digit 1, and PageUp moves the filter to 2. M and P show the markers
                ' and pairs panels, and X shows the configurations panel.
                Type(f, "F")
                Assert.Equal(1, p.FilterDigit)
                Press(f, Keys.PageUp)
                Assert.Equal(2, p.FilterDigit)
                Type(f, "M")
                Assert.True(p.ShowMarkers And f.MarkerBox.Visible)
                Type(f, "P")
                Assert.True(f.PairsBox.Visible)
                Type(f, "X")
                Dim cfg As Config = p.Cells(1).Cage.Configs(1)
                Assert.Equal(7, cfg.Combi.Digits(0))
                ' A left mouse-down at (5, 20) in the configurations panel must disable
                ' Configs(1), whose combination starts with 7. MenuRestrict then leaves only 6 and
                ' 9 as markers in cell 1.
                [Protected](f.ConfigBox, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 20, 0))
                Assert.False(cfg.Enabled)
                Item(f, "MenuRestrict").PerformClick()
                Assert.Equal("69", p.Cells(1).MarkerString)
                ' Typing the same four keys again toggles each tool off: the filter returns to 0
                ' and the panels hide.
                Type(f, "FMPX")
                Assert.Equal(0, p.FilterDigit)
                Assert.False(p.ShowMarkers Or f.PairsBox.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub SumKeysAddCagesAndCells()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Click(f, 1)
                ' + adds the selected cell's cage sum of 15 to the status panel, and - takes it
                ' away to 0. A on cell 4 gives 5.
                Type(f, "+")
                Assert.Equal("15", f.SBPanel3.Text.Split(" "c)(0))
                Type(f, "-")
                Assert.Equal(0, p.SelectSum)
                Click(f, 4)
                Type(f, "A")
                Assert.Equal(5, p.SelectSum)
                ' After Z empties the selection, R with cell 4 selected must take every cage with
                ' a cell in row 0. The panel shows the total and its excess over 45; a total of 52
                ' would read "52 (+7)".
                Type(f, "Z")
                Type(f, "R")
                Dim rowCages As Integer = p.Cages.Where(Function(cg) cg.Cells.Cast(Of Cell).Any(Function(c) c.RowIndex = 0)).Sum(Function(cg) cg.StartSum)
                Assert.Equal(rowCages, p.SelectSum)
                Assert.Equal(rowCages & " (+" & rowCages - 45 & ")", f.SBPanel3.Text)
                Type(f, "Z")
                Assert.Equal(String.Empty, f.SBPanel3.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SolverHintsStepsAndSolves()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                ' The hint must write status text, and one step must lower the total candidate
                ' count. Stepping stops at 81 placed digits or after 400 steps, whichever comes
                ' first.
                f.MenuHint.PerformClick()
                Assert.NotEqual(String.Empty, f.SBPanel6.Text)
                Dim before As Integer = p.Cells.Sum(Function(c) c.AvailableCount)
                f.MenuStep.PerformClick()
                Assert.True(p.Cells.Sum(Function(c) c.AvailableCount) < before)
                For i As Integer = 1 To 400
                    If p.DigitsPlaced = 81 Then Exit For
                    f.MenuStep.PerformClick()
                Next
                Assert.Equal(Solution, String.Concat(p.Cells.Select(Function(c) c.Digit.ToString)))
                ' After the step solver, MenuDLX from setup must report the puzzle solved.
                f.MenuSetup.PerformClick()
                f.MenuDLX.PerformClick()
                Assert.Equal("Puzzle solved", f.SBPanel6.Text)
                ' Solving, clearing and solving again must still count exactly one solution, so
                ' Clear must reset the count.
                Dim s As New SumoCue.DLX.Killer3x3(p)
                s.Solve()
                s.Clear()
                s.Solve()
                Assert.Equal(1, s.SolutionCount)
                Assert.Empty(Hashes.Item(Hashes.Maximum).Complement())
            End Sub)
    End Sub

    <Fact>
    Public Sub SolveWithoutNonetsMeetsRowsColumnsAndCages()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                ' Turning nonets off changes the shared window. The Finally block turns them back
                ' on even when an assertion fails.
                f.MenuBoxes.PerformClick()
                Try
                    f.MenuDLX.PerformClick()
                    Assert.Equal(81, p.DigitsPlaced)
                    For i As Integer = 0 To 8
                        Assert.Equal(9, p.Rows(i).Cells.Cast(Of Cell).Select(Function(c) c.Digit).Distinct().Count())
                        Assert.Equal(9, p.Columns(i).Cells.Cast(Of Cell).Select(Function(c) c.Digit).Distinct().Count())
                    Next
                    ' Cages with StartSum 0 carry no sum, so they are skipped.
                    For Each cg As Cage In p.Cages.Where(Function(x) x.StartSum > 0)
                        Assert.Equal(cg.StartSum, cg.Cells.Cast(Of Cell).Sum(Function(c) c.Digit))
                    Next
                Finally
                    f.MenuBoxes.PerformClick()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub HintAndStepOnASolvedGridSayPuzzleSolved()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                f.MenuDLX.PerformClick()
                ' The panel is emptied before each command, so the assertion sees text written by
                ' Hint or Step and not left over from the solve.
                f.SBPanel6.Text = String.Empty
                f.MenuHint.PerformClick()
                Assert.Equal("Puzzle solved", f.SBPanel6.Text)
                f.SBPanel6.Text = String.Empty
                f.MenuStep.PerformClick()
                Assert.Equal("Puzzle solved", f.SBPanel6.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub RestrictAsFirstMoveAfterRestartCanBeUndone()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Click(f, 1)
                Type(f, "6")
                f.MenuRestart.PerformClick()
                ' MenuRestart must empty the undo history, so Restrict as the first later move
                ' must be what enables Undo and what Undo takes back.
                Assert.False(f.MenuUndo.Enabled)
                Click(f, 3)
                Dim before As String = p.Cells(3).MarkerString
                Item(f, "MenuRestrict").PerformClick()
                Assert.NotEqual(before, p.Cells(3).MarkerString)
                Assert.True(f.MenuUndo.Enabled)
                f.MenuUndo.PerformClick()
                Assert.Equal(before, p.Cells(3).MarkerString)
            End Sub)
    End Sub

End Class
