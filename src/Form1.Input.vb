Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " File menu "

    Private Sub MenuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNew.Click

        Puzzle.Clear(False)
        Me.Text = "SumoCue"
        CheckCrossWordMode()
        InitSetupMode()
    End Sub

    Private Sub MenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExit.Click

        Me.Close()
    End Sub

#End Region

#Region " Refresh "

    Private Sub PaintChanged()
        ' Draws straight onto the grid box outside any Paint event, so changes show at once
        ' without invalidating the control; the Graphics object is disposed right after.
        Dim g As Graphics = GridBox.CreateGraphics()

        Puzzle.PaintChanged(g)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Brings the context menu, the panels and the sum options in line with the selected cell.
    ''' </summary>
    Private Sub CheckCellContent()
        Dim Cell As Cell = Puzzle.Selected
        Dim Places() As MenuItem = {MenuPlace1, MenuPlace2, MenuPlace3, MenuPlace4, MenuPlace5, MenuPlace6, MenuPlace7, MenuPlace8, MenuPlace9}
        Dim Toggles() As MenuItem = {MenuToggle1, MenuToggle2, MenuToggle3, MenuToggle4, MenuToggle5, MenuToggle6, MenuToggle7, MenuToggle8, MenuToggle9}
        Dim d As Integer

        For d = 1 To 9
            ' A digit can be placed only in an empty cell and only while that candidate is still
            ' available; the And evaluates both sides.
            Places(d - 1).Enabled = Cell.Digit = 0 And Cell.Candidates(d).Available
            ' Each toggle item is worded for the direction it would switch, and is enabled by the
            ' matching CanDisable or CanEnable check.
            If Cell.Candidates(d).Available Then
                Toggles(d - 1).Text = "Disable " + d.ToString
                Toggles(d - 1).Enabled = Cell.Candidates(d).CanDisable
            Else
                Toggles(d - 1).Text = "Enable " + d.ToString
                Toggles(d - 1).Enabled = Cell.Candidates(d).CanEnable
            End If
        Next
        MenuPlace0.Enabled = Cell.Digit > 0
        MenuRestrict.Enabled = Cell.Digit = 0 And Cell.Cage.IsActive
        MenuCopySolved.Enabled = Puzzle.DigitsPlaced = 81

        ' Panels are redrawn only while they are shown.
        If MarkerBox.Visible Then MarkerBox.Refresh()
        If ConfigActive Then ConfigBox.Refresh()
        If PairsBox.Visible Then PairsBox.Refresh()
        CheckCellSumOptions()
    End Sub

    Private Sub CheckCellSumOptions()
        Dim Cell As Cell = Puzzle.Selected

        ' A placed digit may be added on its own only while its cage is outside the sum, and
        ' subtracted only while its cage is in it.
        MenuAddCage.Enabled = Not Cell.Cage.Selected
        MenuRemoveCage.Enabled = Cell.Cage.Selected
        MenuAddCell.Enabled = Cell.Digit > 0 And Not Cell.Cage.Selected
        MenuAddCell.Checked = Cell.AddToSum
        MenuSubtractCell.Enabled = Cell.Digit > 0 And Cell.Cage.Selected
        MenuSubtractCell.Checked = Cell.SubtractFromSum
        MenuAddBox.Enabled = Puzzle.UseNonets

        ' A StartSum of 0 means the cage has no sum, so the remaining-sum panel is left blank.
        If Cell.Cage.StartSum > 0 Then
            SBPanel5.Text = Cell.Cage.RemainingSum.ToString
        Else
            SBPanel5.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Solve fills the grid, so the filter, markup, configuration and pairs tools are switched off.
    ''' </summary>
    Private Sub AllToolsOff()

        Puzzle.SetFilterDigit(0)
        FilterBox.Refresh()
        ' ToggleMarkers and ToggleLetters flip the state, so each is called only when that display
        ' is on.
        If Puzzle.ShowMarkers Then Puzzle.ToggleMarkers()
        If Puzzle.ShowLetters Then Puzzle.ToggleLetters()
        MarkerBox.Visible = False
        If ConfigActive Then
            ConfigActive = False
            ConfigBox.Refresh()
        End If
        ConfigCategory = 0
        PairsBox.Visible = False
        MenuCopySolved.Enabled = Puzzle.DigitsPlaced = 81
    End Sub

#End Region

#Region " Play input "

    ''' <summary>
    ''' Places digit d (0 clears) or, with toggle, switches candidate d of the selected cell, as a
    ''' new move.
    ''' </summary>
    Private Sub ProcessDigit(ByVal d As Integer, ByVal toggle As Boolean)
        Dim Cell As Cell = Puzzle.Selected

        ' Setup mode ignores digit input here. Digit 0 goes to ProcessDelete, which does not set
        ' ForceNew.
        If SetupMode Then Exit Sub
        If d = 0 Then
            ProcessDelete()
            Exit Sub
        End If

        Puzzle.Moves.ForceNew = True
        If toggle Then
            ' A cell that holds a digit has no candidates to toggle. Otherwise the toggle goes
            ' ahead if candidate d can change in either direction.
            If Cell.Digit > 0 Then Exit Sub
            If Not (Cell.Candidates(d).CanDisable Or Cell.Candidates(d).CanEnable) Then Exit Sub
            Cell.Candidates(d).Toggle()
        ElseIf Not Cell.ProcessDigit(d) Then
            Exit Sub
        End If

        PaintChanged()
        CheckCellContent()
        CheckUndoRedo()
    End Sub

    Private Sub AutoFill()

        If Puzzle.Selected.AutoFill() Then
            PaintChanged()
            CheckCellContent()
            CheckUndoRedo()
        End If
    End Sub

    Private Sub MouseDownPlay(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim n As Integer = Puzzle.CellAt(e.X, e.Y)

        ' CellAt gives a negative index for points outside the grid, so such clicks do nothing.
        If n < 0 Then Exit Sub
        MoveSelection(n)
        ' The cell is selected before the context menu opens, so CheckCellContent has already set
        ' the menu items for that cell.
        If e.Button = MouseButtons.Right Then ContextMenu1.Show(GridBox, New Point(e.X, e.Y))
    End Sub

    Private Sub MoveSelection(ByVal n As Integer)

        Puzzle.SetSelected(n)
        PaintChanged()
        ' Setup mode skips CheckCellContent, because the play menus it updates are disabled there.
        If Not SetupMode Then CheckCellContent()
    End Sub

#End Region

#Region " Setup input "

    ''' <summary>
    ''' Ctrl+click joins the cells on the way to the clicked cell, Shift+click joins that one cell.
    ''' </summary>
    Private Sub MouseDownSetup(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim n As Integer = Puzzle.CellAt(e.X, e.Y)
        Dim Target As Cell
        Dim Cell As Cell

        If n < 0 Then Exit Sub
        Target = Puzzle.Cells(n)
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            ' Each pass joins one neighbour and moves the selection onto it, columns first and
            ' then rows. From row 2 col 1 to row 4 col 3, that is right, right, down, down. The
            ' loop ends only when the selection reaches Target.
            Do While Puzzle.Selected IsNot Target
                Cell = Puzzle.Selected
                If Cell.ColIndex < Target.ColIndex Then
                    Puzzle.SetSelected(Cell.ConnectRight())
                ElseIf Cell.ColIndex > Target.ColIndex Then
                    Puzzle.SetSelected(Cell.ConnectLeft())
                ElseIf Cell.RowIndex < Target.RowIndex Then
                    Puzzle.SetSelected(Cell.ConnectDown())
                Else
                    Puzzle.SetSelected(Cell.ConnectUp())
                End If
            Loop
            CheckJigsaw()
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            ' The selection stays where it is; only Target joins the selected cell's cage.
            Puzzle.Selected.IntoMyCage(Target)
            CheckJigsaw()
        Else
            Puzzle.SetSelected(n)
        End If
        PaintChanged()
    End Sub

    ''' <summary>
    ''' Nine cages of nine cells cover the grid: they may become the jigsaw nonets.
    ''' </summary>
    Private Sub CheckJigsaw()
        Dim n As Integer = 0

        ' No question is asked once jigsaw nonets are already enforced.
        If Puzzle.Jigsaws.Enforce Then Exit Sub
        For Each cg As Cage In Puzzle.Cages
            ' Nine cages of exactly nine cells hold 81 cells, the whole grid.
            If cg.Cells.Count = 9 Then n += 1
        Next
        If n < 9 Then Exit Sub
        ' The grid is painted before the dialog, so the last join is visible while the user
        ' decides.
        PaintChanged()
        If MessageBox.Show("Nine cages of nine cells cover the grid. Switch to jigsaw mode?", "SumoCue", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Puzzle.ActivateJigsawMode()
            InitSetupMode()
        End If
    End Sub

    ''' <summary>
    ''' Each cell of the selected cage goes back to a cage of its own, without a sum.
    ''' </summary>
    Private Sub DeleteCage()
        Dim cg As Cage = Puzzle.Selected.Cage

        ' The loop runs over a copy, because DeleteCell removes cells from cg.Cells.
        For Each Cell As Cell In New ArrayList(cg.Cells)
            Dim Home As Cage = Cell.DefaultCage
            ' A cell goes back to its default cage unless other cells already fill it. In that
            ' case the first empty cage in Puzzle.Cages is taken.
            If Home IsNot cg AndAlso Home.Cells.Count > 0 Then
                For Each Home In Puzzle.Cages
                    If Home.Cells.Count = 0 Then Exit For
                Next
            End If
            cg.DeleteCell(Cell, False)
            Home.AddCell(Cell)
            ' Each cage that receives a cell loses any sum it had.
            Home.StartSum = 0
        Next
        PaintChanged()
    End Sub

    ''' <summary>
    ''' A digit key appends to the cage sum, up to 45; digit -1 erases the last one.
    ''' </summary>
    Private Sub TypeSum(ByVal d As Integer)
        Dim cg As Cage = Puzzle.Selected.Cage
        Dim Sum As Integer

        If d < 0 Then
            ' Erasing drops the last decimal digit, so 23 becomes 2. Appending gives 2 then 3 as
            ' 23, while a further 4 would make 234 and is rejected, as is 46.
            Sum = cg.StartSum \ 10
        Else
            Sum = cg.StartSum * 10 + d
        End If
        If Sum > 45 Then Exit Sub
        cg.StartSum = Sum
        ' The cage root is flagged so that PaintChanged redraws it with the new sum.
        cg.Root.Changed = True
        PaintChanged()
    End Sub

#End Region

#Region " Keyboard "

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim Cell As Cell = Puzzle.Selected

        Try
            ' Keys are marked handled up front; only keys outside the list below are passed on.
            e.Handled = True
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                    ' In setup mode, Ctrl+arrow joins the neighbour into the cage as it moves,
                    ' which can complete a jigsaw layout.
                    If SetupMode And e.Control Then
                        Select Case e.KeyCode
                            Case Keys.Left : MoveSelection(Cell.ConnectLeft())
                            Case Keys.Right : MoveSelection(Cell.ConnectRight())
                            Case Keys.Up : MoveSelection(Cell.ConnectUp())
                            Case Else : MoveSelection(Cell.ConnectDown())
                        End Select
                        CheckJigsaw()
                    Else
                        Select Case e.KeyCode
                            Case Keys.Left : MoveSelection(Cell.NavigateLeft())
                            Case Keys.Right : MoveSelection(Cell.NavigateRight())
                            Case Keys.Up : MoveSelection(Cell.NavigateUp())
                            Case Else : MoveSelection(Cell.NavigateDown())
                        End Select
                    End If
                Case Keys.F12
                    If e.Control Then
                        ' Ctrl+F12 works in both modes; plain and Shift+F12 only act in setup
                        ' mode.
                        CopyFormattedSolution()
                    ElseIf SetupMode And e.Shift Then
                        ClearRandomSolution()
                    ElseIf SetupMode Then
                        GetRandomSolution()
                    End If
                Case Keys.Delete
                    ' Delete dissolves the whole cage in setup mode but clears only the selected
                    ' cell in play mode.
                    If SetupMode Then DeleteCage() Else ProcessDelete()
                Case Keys.Back
                    If SetupMode Then TypeSum(-1)
                Case Keys.Insert
                    If Not SetupMode Then AutoFill()
                Case Keys.PageUp, Keys.PageDown
                    If Not SetupMode Then
                        ' With no filter active, PageDown also steps up, so both keys start
                        ' filtering from there.
                        If e.KeyCode = Keys.PageUp Or Puzzle.FilterDigit = 0 Then Puzzle.FilterDigitUp() Else Puzzle.FilterDigitDown()
                        FilterBox.Refresh()
                        PaintChanged()
                    End If
                Case Else
                    e.Handled = False
            End Select
        Catch ex As Exception
            ' Errors from any key action are shown in a message box rather than passed on.
            MessageBox.Show(ex.ToString, "SumoCue", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Digits type a cage sum in setup mode and place digits in play mode, where the letters of the
    ''' menu captions run the tools and, in crossword mode, the puzzle's letters place digits.
    ''' </summary>
    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Upper-casing lets letter keys match both the tool letters and Puzzle.LetterKeys; d is
        ' the digit value, or -1 for other keys.
        Dim Key As Char = Char.ToUpper(e.KeyChar)
        Dim d As Integer = "0123456789".IndexOf(Key)

        Try
            e.Handled = True
            If SetupMode Then
                ' 0 is accepted here so that sums such as 20 can be typed.
                If d >= 0 Then TypeSum(d)
                Exit Sub
            End If
            If Puzzle.UseCrossWords And Char.IsLetter(Key) Then
                ' Keys.A to Keys.Z have the same codes as the upper-case letters, so the cast
                ' finds the key. Position i stands for digit i + 1.
                Dim i As Integer = Array.IndexOf(Puzzle.LetterKeys, CType(AscW(Key), Keys))
                ' A matched letter places its digit first, so in crossword mode it wins over a
                ' tool letter such as F or M.
                If i >= 0 Then
                    ProcessDigit(i + 1, False)
                    Exit Sub
                End If
            End If
            ' A typed 0 places nothing here and falls through to the unhandled case.
            If d > 0 Then
                ProcessDigit(d, False)
                Exit Sub
            End If
            Select Case Key
                Case " "c
                    ' Space toggles the current filter digit as a candidate of the selected cell.
                    If Puzzle.FilterDigit > 0 Then ProcessDigit(Puzzle.FilterDigit, True)
                Case "F"c : ToggleFilter()
                Case "M"c : ToggleMarkup()
                Case "X"c : ToggleConfig(0)
                Case "P"c : TogglePairs()
                ' L, H and V act only in crossword mode.
                Case "L"c : If Puzzle.UseCrossWords Then ToggleLetters()
                Case "H"c : If Puzzle.UseCrossWords Then ToggleConfig(1)
                Case "V"c : If Puzzle.UseCrossWords Then ToggleConfig(2)
                Case "Z"c : DeselectCages()
                Case "+"c : SumAddCage()
                Case "-"c : SumRemoveCage()
                Case "A"c : SumAddCell()
                Case "S"c : SumSubtractCell()
                Case "N"c : SumAddNonet()
                Case "R"c : SumAddRow()
                Case "C"c : SumAddColumn()
                Case Else
                    e.Handled = False
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "SumoCue", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
