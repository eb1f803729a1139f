''' <summary>
''' Tests for copying, pasting and options on killer.sum and an empty main form. Solution is the
''' solved grid of killer.sum, 81 digits in row order, used both to check the solver's copy and to
''' fill the grid by typing. Copies are read back from the clipboard and split on line feeds, and
''' pastes go through MenuPaste. The last test toggles the diagonal, box and border options and
''' checks the puzzle's divisions.
''' </summary>
Public Class EditTests

    Private Const Solution As String = "269857134871463592534912678723581469148796325695324781387245916412679853956138247"

    <Fact>
    Public Sub CopyMenusPutEachFormatOnClipboard()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Dim corners As New List(Of Char)
                For Each style As MenuItem In {f.MenuLinesSimple, f.MenuLinesNice, f.MenuLinesChique, f.MenuLinesPosh}
                    style.PerformClick()
                    f.MenuCopyText.PerformClick()
                    Dim text As String = Clipboard.GetText()
                    ' Each of the four line styles gives 19 pieces when split on line feeds, and
                    ' the second piece shows the cage sum 15.
                    Assert.Equal(19, text.Split(CChar(vbLf)).Length)
                    Assert.Contains("15", text.Split(CChar(vbLf))(1))
                    corners.Add(text(0))
                Next
                ' Every style starts with a different corner character; the last style uses a
                ' double-line corner.
                Assert.Equal(4, corners.Distinct().Count())
                Assert.Equal("╔"c, corners(3))
                f.MenuLinesNice.PerformClick()
                f.MenuCopyMarks1.PerformClick()
                Assert.Contains("(15)", Clipboard.GetText())
                ' The marks copy shows the sums in brackets and gives 28 pieces. MenuCopyMarks2
                ' leaves the sums out.
                Assert.Equal(28, Clipboard.GetText().Split(CChar(vbLf)).Length)
                f.MenuCopyMarks2.PerformClick()
                Assert.DoesNotContain("(15)", Clipboard.GetText())
                f.MenuCopySQ.PerformClick()
                Assert.Equal(p.GetSQString(), Clipboard.GetText())
                ' Copying the solution stays disabled until MenuDLX has solved the grid.
                Assert.False(f.MenuCopySolved.Enabled)
                f.MenuDLX.PerformClick()
                Assert.True(f.MenuCopySolved.Enabled)
                f.MenuCopySolved.PerformClick()
                Assert.Equal(Solution, Clipboard.GetText())
            End Sub)
    End Sub

    <Fact>
    Public Sub CopySumsAndMarksOfAFullGridLinesUp()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                For n As Integer = 0 To 80
                    Click(f, n)
                    Type(f, Solution(n))
                Next
                f.MenuCopyMarks1.PerformClick()
                Dim lines() As String = Clipboard.GetText().Split(CChar(vbLf))
                Assert.Contains("(15)", lines(1))
                ' Filled with the full solution, every line of the marks copy has the same length.
                Assert.Single(lines.Select(Function(l) l.Length).Distinct())
            End Sub)
    End Sub

    <Fact>
    Public Sub CopyDrawsTheOuterBorderAroundACageAlongTheLastRowOrColumn()
        Run(Sub()
                Dim f As Form1 = MainForm()
                ' The two cages are the bottom row, cells 72 to 80, and the last column, cells 8,
                ' 17, up to 80.
                For Each cage As Func(Of Integer, Integer) In {Function(i) 72 + i, Function(i) 8 + 9 * i}
                    Dim sq As String = "SumoCueV1"
                    For n As Integer = 0 To 80
                        Dim cell As Integer = n
                        Dim inCage As Boolean = Enumerable.Range(0, 9).Any(Function(i) cage(i) = cell)
                        ' The cage's first cell gets "=45" and its other cells point at it. Every
                        ' other cell is a single cell holding its solution digit as the sum.
                        If n = cage(0) Then
                            sq &= "=45"
                        ElseIf inCage Then
                            sq &= "+" & cage(0)
                        Else
                            sq &= "=" & Solution(n)
                        End If
                    Next
                    Clipboard.SetText(sq)
                    f.MenuPaste.PerformClick()
                    For Each style As MenuItem In {f.MenuLinesSimple, f.MenuLinesNice, f.MenuLinesChique, f.MenuLinesPosh}
                        style.PerformClick()
                        For Each copy As MenuItem In {f.MenuCopyText, f.MenuCopyMarks1}
                            copy.PerformClick()
                            Dim lines() As String = Clipboard.GetText().Split(CChar(vbLf))
                            ' For each style and both copies, the top and bottom lines must be
                            ' pure border, and no line may start or end with a space.
                            Assert.DoesNotContain(" ", lines(0) & lines(lines.Length - 1))
                            Assert.All(lines, Sub(l) Assert.False(l.StartsWith(" ") Or l.EndsWith(" "), l))
                        Next
                    Next
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub PasteOpensPuzzleStringsAndLoadsDigits()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Dim sq As String = p.GetSQString()
                f.MenuCopyPS.PerformClick()
                Dim ps As String = Clipboard.GetText()
                ' Copy to the puzzle-string format, start a new puzzle, then paste. The result
                ' must be in play mode, untitled, and give the same SQ string as before.
                f.MenuNew.PerformClick()
                Clipboard.SetText(ps)
                f.MenuPaste.PerformClick()
                Assert.True(p.PlayMode)
                Assert.Equal("SumoCue [untitled]", f.Text)
                Assert.Equal(sq, p.GetSQString())
                f.MenuNew.PerformClick()
                Clipboard.SetText(sq)
                f.MenuPaste.PerformClick()
                Assert.Equal(sq, p.GetSQString())
                ' ".6" plus 79 dots makes 81 cells: a dot leaves a cell empty and a digit places
                ' it.
                Clipboard.SetText(".6" & New String("."c, 79))
                f.MenuPaste.PerformClick()
                Assert.Equal(6, p.Cells(1).Digit)
                Assert.Equal(0, p.Cells(3).Digit)
                Clipboard.SetText(Solution)
                f.MenuPaste.PerformClick()
                ' A full 81-digit grid is taken as the solution, not as play, so cell 1 gets
                ' solution 6, the second digit of Solution.
                Assert.False(p.PlayMode)
                Assert.True(p.HasSolution)
                Assert.Equal(6, p.Cells(1).Solution)
            End Sub)
    End Sub

    <Fact>
    Public Sub OptionsChangeTheRulesTheSolversUse()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                ' killer.sum starts with three divisions; turning diagonals on adds them as the
                ' fourth.
                Assert.Equal(3, p.Divisions.Length)
                f.MenuDiagonals.PerformClick()
                Assert.True(f.MenuDiagonals.Checked)
                Assert.Same(p.Diagonals, p.Divisions(3))
                f.MenuBoxes.PerformClick()
                Assert.False(p.UseNonets)
                ' With diagonals on, turning boxes off brings the count back to 3.
                Assert.Equal(3, p.Divisions.Length)
                f.MenuThickBorders.PerformClick()
                Assert.True(p.ThickNonetBorders)
                f.MenuThickBorders.PerformClick()
                f.MenuBoxes.PerformClick()
                f.MenuDiagonals.PerformClick()
                ' Undoing each option in turn brings back three divisions.
                Assert.Equal(3, p.Divisions.Length)
            End Sub)
    End Sub

End Class
