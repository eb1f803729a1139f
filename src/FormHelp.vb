''' <summary>
''' Draws a scrollable help text that differs for play mode and setup mode, choosing by the puzzle's
''' PlayMode flag on each paint. The picture box's Paint handler calls DrawHelp, which passes a
''' running y offset by reference through the DrawString overloads so each paragraph lands below the
''' last. The offset starts at minus the scroll bar value, which scrolls the text. After an ordinary
''' paint, the final offset sets the scroll bar's range. A scroll sets the Scrolling flag around a
''' synchronous repaint so that the repaint leaves the range alone.
''' </summary>
Public Class FormHelp
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Only PlayMode is read, and it is read on every paint, so a mode change shows up at the next
    ''' repaint.
    ''' </summary>
    Private Puzzle As Puzzle

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The puzzle is stored after InitializeComponent, and painting needs it set before the form is
    ''' shown.
    ''' </summary>
    Public Sub New(ByVal p As Puzzle)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Puzzle = p
    End Sub

#End Region

    ''' <summary>
    ''' Closing is the only action of this button.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' No bitmap is cached, so every repaint lays out and draws the whole text again.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        DrawHelp(e.Graphics)
    End Sub

    ''' <summary>
    ''' Both branches draw headings with the bold font and zero spacing, so each heading sits
    ''' directly on its paragraph. Body text uses the form font and a 4 pixel gap.
    ''' </summary>
    Private Sub DrawHelp(ByVal g As Graphics)
        Dim p As Integer
        ' With the scroll value at 100, the first heading is drawn at y = -100, above the visible
        ' area.
        p = -VScrollBar1.Value
        ' The font is created on every paint and disposed after both branches.
        Dim ft As New Font("Arial", 11, FontStyle.Bold)
        If Me.Puzzle.PlayMode Then
            Me.DrawString(g, p, "SumoCue Play Mode", ft, 0)
            Me.DrawString(g, p, "The play mode of this program is still undergoing major changes. Check the website for the latest changes.")
            Me.DrawString(g, p, "Navigation", ft, 0)
            Me.DrawString(g, p, "Use the arrow keys to navigate through the grid. A cursor (dotted rectangle) marks the selected cell. Click any cell in the grid to select it.")
            Me.DrawString(g, p, "Helper Tools", ft, 0)
            Me.DrawString(g, p, "There are 4 tools to help you solve killer sudokus. The Filter tool (click a digit button) highlights all cells that contain or allow the digit. The Markup tool (press M) shows candidates in the cells. The Configuration tool (press X) shows possible digit configurations in the cage. The Sum tool calculates a sum of selected cages and individual cells. This sum can be compared to a multiplicity of 45 and is shown in the status bar.")
            Me.DrawString(g, p, "When a cell only has a single candidate left, you can double click it to place that digit in the cell. When that cell is selected, you can also press Insert to place the last remaining candidate.")
            Me.DrawString(g, p, "With the filter tool active (some cells in the grid look greenish), you can toggle the filtered candidate for the selected cell by pressing the space bar.")
            Me.DrawString(g, p, "Solver Tools", ft, 0)
            Me.DrawString(g, p, "When you are stuck, or just learning the game, you can ask the solver for advice. Press F8 for a hint. The hint will be shown on the status bar. You can then perform the action suggested by the hint. You can also press F11 instead to let the program perform the solving step. Hints and steps always look at the actual grid status. Invalid puzzle situations can be detected, but errors are not corrected.")
            Me.DrawString(g, p, "Additional Features", ft, 0)
            Me.DrawString(g, p, "You can undo every move you make, including candidate eliminations. Solver steps with F11 can also be undone. When you made a mistake, it is safer to undo the change rather than try and correct it manually.")
        Else
            Me.DrawString(g, p, "SumoCue Setup Mode", ft, 0)
            Me.DrawString(g, p, "The setup mode of this program is pretty much stabilized now. Check the website for the latest changes.")
            Me.DrawString(g, p, "Navigation and cage drawing", ft, 0)
            Me.DrawString(g, p, "Use the arrow keys to navigate through the grid. Use Control+arrow keys to draw cages. Click the mouse pointer to navigate to a particular cell. Control+click a cell to connect all cells between the currently selected cell and the clicked cell. To connect a single cell to the current cage, use Shift+click. This also allows you to make diagonal cage connections.")
            Me.DrawString(g, p, "Cage sums", ft, 0)
            Me.DrawString(g, p, "Use the number keys to enter cage sums. Backspace erases the last number. Press Delete to delete the cage that contains the selected cell. For single cell cages, just enter the cage sum.")
            Me.DrawString(g, p, "Finished?", ft, 0)
            Me.DrawString(g, p, "Use the Menu File/Save to save your work. The cages will be validated before they are written to file. When errors are found, you will be notified. As soon as you saved the puzzle, the program switches to Play mode.You can also switch to Play mode without saving the puzzle. You have to switch back to Setup mode if you decide to save the puzzle after playing it.")
            Me.DrawString(g, p, "Jigsaw Killers", ft, 0)
            Me.DrawString(g, p, "To design Jigsaw Killers, draw 9 cages with 9 cells in them, covering the complete grid. As soon as the program detects this, you will be asked to switch to jigsaw mode. When you confirm this change, the 3x3 boxes will be replaced by the jigsaw borders. Now draw the cages as with a regular Killer.")
            Me.DrawString(g, p, "Use the Options menu to enable or disable 3x3 nonet or jigsaw constraints. Jigsaw data cannot be saved in PS format. You must use SumoCue format for jigsaw killers.")
            Me.DrawString(g, p, "Additional Features", ft, 0)
            Me.DrawString(g, p, "You can also open existing puzzles from file, and paste strings with Killer Sudoku data in SumoCue or Perfect Sudoku format.")
            Me.DrawString(g, p, "When in Play mode, use the menu Edit/Setup to switch to setup mode. This allows you to make changes to the loaded puzzle.")
            Me.DrawString(g, p, "Design Tools", ft, 0)
            Me.DrawString(g, p, "When you want to use SumoCue to design your own puzzles, there are a few tools at your disposal that make your designer's life easier. Press F12 to have the program create a random solution grid. This also works in Jigsaw mode. With a solution in place, the cage sum is automatically calculated when you draw cages. Digits that violate the killer convention show up in red. Press F12 again with all cages drawn to have the program generate a new solution, while keeping the killer convention in mind and automatically recalculate the new cage sums.")
            Me.DrawString(g, p, "You can activate the solver in setup mode by pressing F10. The program will verify that a single solution exists. Depending on your cage design, this may take a very long time and sometimes you better kill the program and try something else.")
        End If
        ' The heading font is released here, and no drawing uses it after this point.
        ft.Dispose()
        ' A scroll-driven repaint starts p at minus the scroll value, so it must not redefine the
        ' range. p ends as the text height less the scroll value, which is added back.
        If Not Scrolling Then
            ' Example: with scroll value 0 and a text height of 900, p is 900 and becomes Maximum.
            ' In WinForms the highest reachable value is Maximum - LargeChange + 1.
            p += VScrollBar1.Value
            VScrollBar1.Maximum = p
            ' The page step is 12 pixels less than the visible height.
            VScrollBar1.LargeChange = PictureBox1.Height - 12
            ' The bar is enabled only when the text is taller than the picture box.
            VScrollBar1.Enabled = (p > PictureBox1.Height)
        End If
    End Sub

    ''' <summary>
    ''' Shorthand for body text: the form font and a 4 pixel gap.
    ''' </summary>
    Private Overloads Sub DrawString(ByVal g As Graphics, ByRef y As Integer, ByVal s As String)
        DrawString(g, y, s, Font, 4)
    End Sub
    ''' <summary>
    ''' Shorthand for a given font with the default 4 pixel gap.
    ''' </summary>
    Private Overloads Sub DrawString(ByVal g As Graphics, ByRef y As Integer, ByVal s As String, ByVal ft As Font)
        DrawString(g, y, s, ft, 4)
    End Sub
    ''' <summary>
    ''' Shorthand for the form font with a given gap, such as 0.
    ''' </summary>
    Private Overloads Sub DrawString(ByVal g As Graphics, ByRef y As Integer, ByVal s As String, ByVal ws As Integer)
        DrawString(g, y, s, Font, ws)
    End Sub
    ''' <summary>
    ''' Every overload ends up here. This overload draws one wrapped paragraph and moves y to where
    ''' the next one should start.
    ''' </summary>
    Private Overloads Sub DrawString(ByVal g As Graphics, ByRef y As Integer, ByVal s As String, ByVal ft As Font, ByVal ws As Integer)
        ' Measuring with the box width as the wrap limit gives the height of the wrapped
        ' paragraph.
        Dim sz As SizeF = g.MeasureString(s, ft, PictureBox1.Width, StringFormat.GenericDefault)
        g.DrawString(s, ft, SystemBrushes.WindowText, New RectangleF(0, y, PictureBox1.Width, sz.Height))
        ' Example: y = 10, height 33.6 and gap 4 give 47.6, which CInt rounds to 48.
        y = CInt(y + (sz.Height + ws))
    End Sub

    ''' <summary>
    ''' True only while a scroll-triggered repaint runs. DrawHelp checks it so that repaint keeps
    ''' the scroll range.
    ''' </summary>
    Private Scrolling As Boolean = False
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        Scrolling = True
        ' Refresh paints synchronously, so DrawHelp runs while the flag is still true. A deferred
        ' Invalidate would paint after the flag was reset.
        PictureBox1.Refresh()
        Scrolling = False
    End Sub
End Class
