' Menu and mouse handlers for the main form: solving, undo and redo, printing, view toggles, digit
' entry, and a config box listing a cage's number combinations or crossword candidate words. The
' solve handler runs the solver on a worker thread and polls its Ready flag while pumping UI
' messages, then copies digits into the puzzle in play mode and reports the count in the status
' bar. The config box shares LastWordCage and LastWordOffset as paging state: painting sets or
' clears them, and mouse clicks read them to choose between scrolling, toggling a word, or
' toggling a number combination.
Imports System.Drawing.Drawing2D
Imports System.Threading

Partial Public Class Form1 : Inherits System.Windows.Forms.Form

#Region "Solve"

#Region "DLX"

  Private Sub MenuDLX_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuDLX.Click

    Dim S As New SumoCue.DLX.Killer3x3(Me.Puzzle)

    ' Play mode asks for up to 1000 solutions and keeps them all; otherwise a limit of 2 is enough
    ' to tell a unique solution from several.
    If Me.Puzzle.PlayMode Then
      ' Set before the puzzle is changed, the same order MenuRestrict_Click uses; the solution
      ' digits are written to cells further down.
      Me.Puzzle.Moves.ForceNew = True
      S.SolutionLimit = 1000
      S.SaveAllSolutions = True
    Else
      S.SolutionLimit = 2
      S.SaveAllSolutions = False
    End If

    Try
      Me.Cursor = Cursors.WaitCursor
      Dim t As New Thread(AddressOf S.Solve)

      t.Start()
      ' Polls every 100 ms and pumps messages so the form keeps responding while Solve runs; S is
      ' new, so Ready starts False and turns True only when Solve returns.
      Do
        Threading.Thread.Sleep(100)
        Application.DoEvents()
      Loop Until S.Ready

      Me.Cursor = Cursors.Default

    Catch ex As Exception
      MessageBox.Show(ex.ToString, "Error in Solver", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    If S.SolutionCount >= 1 Then
      If Me.Puzzle.PlayMode Then
        ' With SaveAllSolutions on, Solution holds the last solution found rather than the first;
        ' it covers the 81 cells at indexes 0 to 80.
        For x As Integer = 0 To 80
          Me.Puzzle.Cells(x).SetSolutionDigit(S.Solution(x))
        Next
        Me.AllToolsOff()
        Me.CheckUndoRedo()
        Me.Refresh()
      End If
      If S.SolutionCount = 1 Then
        Me.SBPanel6.Text = "Puzzle solved"
      ElseIf S.SolutionCount < S.SolutionLimit Then
        Me.SBPanel6.Text = S.SolutionCount & " solutions found"
      Else
        ' Reaching the limit means the search stopped early, e.g. limit 1000 and count 1000 gives
        ' More than 999 solutions found; with limit 2 the count is only known to exceed one.
        If S.SolutionLimit > 2 Then
          Me.SBPanel6.Text = "More than " & (S.SolutionLimit - 1).ToString & " solutions found"
        Else
          Me.SBPanel6.Text = "Multiple solutions found"
        End If
      End If
    Else
      Me.SBPanel6.Text = "No solution found"
    End If

  End Sub

#End Region

#Region "Undo Redo"

  Friend WithEvents MenuUndo, MenuRedo As MenuItem

  ''' <summary>
  ''' Keeps the menu items in step with the move history; called after any change that adds or
  ''' replays moves.
  ''' </summary>
  Private Sub CheckUndoRedo()
    Me.MenuUndo.Enabled = Me.Puzzle.Moves.CanUndo
    Me.MenuRedo.Enabled = Me.Puzzle.Moves.CanRedo
  End Sub

  Private Sub MenuUndo_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuUndo.Click

    Me.Puzzle.Moves.Undo()
    ' Cell content is rechecked only when the move touched the selected cell, and the marker box
    ' is repainted only when markers or letters are shown.
    If Me.Puzzle.Selected.Changed Then
      Me.CheckCellContent()
      If Me.Puzzle.ShowMarkers Or Me.Puzzle.ShowLetters Then Me.MarkerBox.Refresh()
    End If
    Me.PaintChanged()
    Me.CheckUndoRedo()
    Me.SBPanel6.Text = String.Empty
  End Sub

  Private Sub MenuRedo_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuRedo.Click

    ' Same refresh sequence as MenuUndo_Click, replaying the next move instead.
    Me.Puzzle.Moves.Redo()
    If Me.Puzzle.Selected.Changed Then
      Me.CheckCellContent()
      If Me.Puzzle.ShowMarkers Or Me.Puzzle.ShowLetters Then Me.MarkerBox.Refresh()
    End If
    Me.PaintChanged()
    Me.CheckUndoRedo()
    Me.SBPanel6.Text = String.Empty
  End Sub

#End Region

#End Region

#Region "Help Info About Quit"

  Private Sub MenuHelpInfo_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuHelpInfo.Click

    Dim dlg As New FormHelp(Me.Puzzle)
    dlg.ShowDialog(Me)

  End Sub

#Region "View"

  Private Sub MenuThickBorders_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuThickBorders.Click

    ' Flips the setting and mirrors it in the menu check mark before repainting.
    Me.Puzzle.ThickNonetBorders = Not Me.Puzzle.ThickNonetBorders
    Me.MenuThickBorders.Checked = Me.Puzzle.ThickNonetBorders
    Me.Refresh()

  End Sub

#End Region

#Region "Help"

  Private Sub MenuAbout_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuAbout.Click

    Dim dlg As New FormAbout
    dlg.ShowDialog(Me)

  End Sub

#End Region

#End Region

#Region "Draw"

#Region "Diagonals"

  Private Sub MenuDiagonals_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuDiagonals.Click

    Me.Puzzle.ToggleDiagonals()
    ' The check mark reads Diagonals.Enforce after the toggle instead of flipping the item, so the
    ' menu follows the puzzle's state.
    Me.MenuDiagonals.Checked = Me.Puzzle.Diagonals.Enforce
    Me.Refresh()

  End Sub

#End Region

#Region "Lines"

  ''' <summary>
  ''' These four items act as a radio group: each handler clears the other three and checks itself,
  ''' and only the check marks change here.
  ''' </summary>
  Public WithEvents MenuLinesSimple, MenuLinesNice, MenuLinesChique, MenuLinesPosh As MenuItem

  Private Sub MenuLinesSimple_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuLinesSimple.Click

    Me.MenuLinesNice.Checked = False
    Me.MenuLinesChique.Checked = False
    Me.MenuLinesPosh.Checked = False
    Me.MenuLinesSimple.Checked = True

  End Sub

  Private Sub MenuLinesNice_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuLinesNice.Click

    Me.MenuLinesSimple.Checked = False
    Me.MenuLinesChique.Checked = False
    Me.MenuLinesPosh.Checked = False
    Me.MenuLinesNice.Checked = True

  End Sub

  Private Sub MenuLinesChique_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuLinesChique.Click

    Me.MenuLinesSimple.Checked = False
    Me.MenuLinesNice.Checked = False
    Me.MenuLinesPosh.Checked = False
    Me.MenuLinesChique.Checked = True

  End Sub

  Private Sub MenuLinesPosh_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuLinesPosh.Click

    Me.MenuLinesSimple.Checked = False
    Me.MenuLinesNice.Checked = False
    Me.MenuLinesChique.Checked = False
    Me.MenuLinesPosh.Checked = True

  End Sub

#End Region

#End Region

#Region "Print"

  ' print puzzle
  Private Sub MenuPrint_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPrint.Click

    ' A fresh PrintDocument is assigned to the WithEvents field so PrintDoc_PrintPage receives its
    ' PrintPage event; it is disposed and detached whether the dialog was accepted or cancelled.
    Me.PrintDoc = New System.Drawing.Printing.PrintDocument
    Me.PrintDlg.Document = Me.PrintDoc
    If Me.PrintDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Me.PrintDlg.Document.Print()
    Me.PrintDoc.Dispose()
    Me.PrintDlg.Document = Nothing
    Me.PrintDoc = Nothing

  End Sub

  ' print one page
  Private Sub PrintDoc_PrintPage( _
      ByVal sender As Object, _
      ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
      Handles PrintDoc.PrintPage

    ' The form's title is passed along with the page arguments.
    Me.Puzzle.Print(e, Me.Text)

  End Sub

  Private Sub MenuPrintMarkers_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPrintMarkers.Click

    Me.Puzzle.PrintMarkers = Not Me.Puzzle.PrintMarkers
    Me.MenuPrintMarkers.Checked = Me.Puzzle.PrintMarkers

  End Sub

#End Region

#Region "Letters"

  ''' <summary>
  ''' Shown only in crossword mode; see CheckCrossWordMode.
  ''' </summary>
  Friend WithEvents MenuLetters, MenuHor, MenuVer As MenuItem

#End Region

#Region "Changed Marked"

  ''' <summary>
  ''' Place handlers pass False to ProcessDigit and toggle handlers pass True; only the place group
  ''' has an item for 0.
  ''' </summary>
  Private Sub MenuPlace1_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace1.Click

    Me.ProcessDigit(1, False)

  End Sub

  Private Sub MenuPlace2_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace2.Click

    Me.ProcessDigit(2, False)

  End Sub

  Private Sub MenuPlace3_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace3.Click

    Me.ProcessDigit(3, False)

  End Sub

  Private Sub MenuPlace4_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace4.Click

    Me.ProcessDigit(4, False)

  End Sub

  Private Sub MenuPlace5_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace5.Click

    Me.ProcessDigit(5, False)

  End Sub

  Private Sub MenuPlace6_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace6.Click

    Me.ProcessDigit(6, False)

  End Sub

  Private Sub MenuPlace7_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace7.Click

    Me.ProcessDigit(7, False)

  End Sub

  Private Sub MenuPlace8_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace8.Click

    Me.ProcessDigit(8, False)

  End Sub

  Private Sub MenuPlace9_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace9.Click

    Me.ProcessDigit(9, False)

  End Sub

  Private Sub MenuPlace0_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuPlace0.Click

    Me.ProcessDigit(0, False)

  End Sub

  Private Sub MenuToggle1_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle1.Click

    Me.ProcessDigit(1, True)

  End Sub

  Private Sub MenuToggle2_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle2.Click

    Me.ProcessDigit(2, True)

  End Sub

  Private Sub MenuToggle3_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle3.Click

    Me.ProcessDigit(3, True)

  End Sub

  Private Sub MenuToggle4_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle4.Click

    Me.ProcessDigit(4, True)

  End Sub

  Private Sub MenuToggle5_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle5.Click

    Me.ProcessDigit(5, True)

  End Sub

  Private Sub MenuToggle6_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle6.Click

    Me.ProcessDigit(6, True)

  End Sub

  Private Sub MenuToggle7_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle7.Click

    Me.ProcessDigit(7, True)

  End Sub

  Private Sub MenuToggle8_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle8.Click

    Me.ProcessDigit(8, True)

  End Sub

  Private Sub MenuToggle9_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuToggle9.Click

    Me.ProcessDigit(9, True)

  End Sub

#End Region

#Region "Changed Unmarked"

  Private Sub MenuRestrict_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuRestrict.Click

    ' ForceNew precedes the cage change, then the view, cell content and undo menus are refreshed
    ' in turn.
    Me.Puzzle.Moves.ForceNew = True
    Me.Puzzle.Selected.Cage.ForceLockedDigits(Me.Puzzle.Selected)
    Me.PaintChanged()
    Me.CheckCellContent()
    Me.CheckUndoRedo()

  End Sub

  Private Sub MenuWords_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuWords.Click

    Dim dlg As New FormWords(Me.Puzzle)
    ' Cancel leaves the layout as it was; otherwise crossword mode may have changed, so the layout
    ' is applied again.
    If dlg.ShowDialog() = DialogResult.Cancel Then Exit Sub
    Me.CheckCrossWordMode()

  End Sub


  Private Sub CheckCrossWordMode()

    ' Crossword mode adds 20 pixels of height (471 to 491), makes the marker box taller (30 to 50)
    ' and shows the letter menus.
    If Me.Puzzle.UseCrossWords Then
      Me.ClientSize = New Size(Me.ClientSize.Width, 491)
      Me.MarkerBox.Size = New Size(180, 50)
      Me.MenuLetters.Visible = True
      Me.MenuHor.Visible = True
      Me.MenuVer.Visible = True
    Else
      Me.ClientSize = New Size(Me.ClientSize.Width, 471)
      Me.MarkerBox.Size = New Size(180, 30)
      Me.MenuLetters.Visible = False
      Me.MenuHor.Visible = False
      Me.MenuVer.Visible = False
    End If

  End Sub

#End Region

#Region "Words"

  ''' <summary>
  ''' Paints one page of at most 23 words, rows 14 pixels tall starting at y = 1, each with a check
  ''' box and one 9-pixel box per letter.
  ''' </summary>
  Private Sub ConfigBox_PaintWords( _
      ByVal g As Graphics, ByVal wc As WordCage)

    Dim i, f, t As Integer
    Dim y As Integer = 1
    Dim w As CandidateWord
    Dim x As Integer
    Dim ltr As String

    ' A different cage restarts at the top; the same cage keeps its scroll offset between
    ' repaints.
    If wc IsNot Me.LastWordCage Then
      Me.LastWordCage = wc
      Me.LastWordOffset = 0
    End If
    f = Me.LastWordOffset
    t = f + 22
    ' Clamps the page to the end of the list and stores the adjusted offset, e.g. 30 words at
    ' offset 22: t becomes 29 and f becomes 7, so words 7 to 29 show. An empty list gives t = -1
    ' and f = 0, and nothing is drawn.
    If t >= wc.VisibleWords.Count Then
      t = wc.VisibleWords.Count - 1
      f = t - 22
      If f < 0 Then f = 0
      Me.LastWordOffset = f
    End If

    For i = f To t
      w = CType(wc.VisibleWords(i), CandidateWord)
      If w.Enabled Then
        ControlPaint.DrawCheckBox(g, 0, y - 1, 15, 15, ButtonState.Checked Or ButtonState.Flat)
      Else
        ControlPaint.DrawCheckBox(g, 0, y - 1, 15, 15, ButtonState.Flat)
      End If

      x = 17
      ' Frame width is 9 pixels per letter plus 1 for the border.
      g.DrawRectangle(SystemPens.ControlDark, x - 1, y - 1, w.Word.Length * 9 + 1, 14)
      For Each ltr In w.Word.Letters
        If w.Enabled Then
          g.FillRectangle(SystemBrushes.Window, x, y, 9, 13)
          g.DrawString(ltr, CellPainter.SFont, CellPainter.ForeMarkup, x - 1, y - 1)
        Else
          g.FillRectangle(SystemBrushes.Control, x, y, 9, 13)
          ControlPaint.DrawStringDisabled(g, ltr, CellPainter.SFont, SystemColors.Control, New RectangleF(x - 1, y - 1, 9, 12), StringFormat.GenericDefault)
        End If
        x += 9
      Next

      y += 14
    Next

    ' Scroll arrows appear only when the list is longer than one page, and each is drawn inactive
    ' at its own end of the list.
    If wc.VisibleWords.Count > 23 Then
      Dim bs As ButtonState = ButtonState.Flat
      If f = 0 Then bs = ButtonState.Flat Or ButtonState.Inactive
      ControlPaint.DrawScrollButton(g, Me.ConfigBox.Width - 13, 1, 13, 13, ScrollButton.Up, bs)
      bs = ButtonState.Flat
      If t = wc.VisibleWords.Count - 1 Then bs = ButtonState.Flat Or ButtonState.Inactive
      ControlPaint.DrawScrollButton(g, Me.ConfigBox.Width - 13, Me.ConfigBox.Height - 15, 13, 13, ScrollButton.Down, bs)
    End If

  End Sub

  Private Sub ConfigBox_PaintNumbers( _
      ByVal g As Graphics, ByVal cg As Cage)

    Dim x, y As Integer
    y = 1
    ' Clearing LastWordCage tells ConfigBox_MouseDown that the box now shows number combinations,
    ' not words.
    Me.LastWordCage = Nothing

    ' Unlike words, combinations are not paged; every config is drawn, one 14-pixel row each.
    For Each config As SumoCue.Config In cg.Configs
      If config.Enabled Then
        ControlPaint.DrawCheckBox(g, 0, y - 1, 15, 15, ButtonState.Checked Or ButtonState.Flat)
      Else
        ControlPaint.DrawCheckBox(g, 0, y - 1, 15, 15, ButtonState.Flat)
      End If
      x = 17
      g.DrawRectangle(SystemPens.ControlDark, x - 1, y - 1, config.Combi.Size * 9 + 1, 14)
      For Each d As Integer In config.Combi.Digits
        If config.Enabled Then
          g.FillRectangle(SystemBrushes.Window, x, y, 9, 13)
          g.DrawString(d.ToString, CellPainter.SFont, CellPainter.ForeMarkup, x - 1, y - 1)
        Else
          g.FillRectangle(SystemBrushes.Control, x, y, 9, 13)
          ControlPaint.DrawStringDisabled(g, d.ToString, CellPainter.SFont, SystemColors.Control, New RectangleF(x - 1, y - 1, 9, 12), StringFormat.GenericDefault)
        End If
        x += 9
      Next
      y += 14
    Next

  End Sub

  Private Sub ConfigBox_Paint( _
      ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.PaintEventArgs) _
      Handles ConfigBox.Paint

    Try

      If Not Me.ConfigActive Then Exit Sub

      Dim cg As Cage

      cg = Me.Puzzle.Selected.Cage
      ' An active cage shows its number combinations; otherwise, in crossword mode, the vertical
      ' word cage is shown only when ConfigCategory is 2, and the horizontal one in every other
      ' case where it exists.
      If cg.IsActive Then
        Me.ConfigBox_PaintNumbers(e.Graphics, cg)
      Else
        If Me.Puzzle.UseCrossWords Then
          If Me.Puzzle.Selected.VerCage Is Nothing Then
            If Not Me.Puzzle.Selected.HorCage Is Nothing Then
              Me.ConfigBox_PaintWords(e.Graphics, Me.Puzzle.Selected.HorCage)
            End If
          Else
            If Me.ConfigCategory = 2 Then
              Me.ConfigBox_PaintWords(e.Graphics, Me.Puzzle.Selected.VerCage)
            ElseIf Not Me.Puzzle.Selected.HorCage Is Nothing Then
              Me.ConfigBox_PaintWords(e.Graphics, Me.Puzzle.Selected.HorCage)
            End If
          End If
        End If
      End If

    Catch ex As Exception
      MessageBox.Show(ex.ToString, "SumoCue Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Private Sub WordsScrollDown()

    If Me.LastWordCage Is Nothing Then Exit Sub
    ' Steps by 22 so the last row of one page starts the next; painting may pull the offset back,
    ' e.g. with 30 words 0 goes to 22, then is clamped to 7.
    If Me.LastWordOffset + 22 >= Me.LastWordCage.VisibleWords.Count Then Exit Sub
    Me.LastWordOffset += 22
    Me.ConfigBox.Refresh()

  End Sub

  Private Sub WordsScrollUp()

    If Me.LastWordCage Is Nothing Then Exit Sub
    If Me.LastWordOffset = 0 Then Exit Sub
    ' Clamped at 0, e.g. offset 7 scrolls up to 0.
    Me.LastWordOffset -= 22
    If Me.LastWordOffset < 0 Then Me.LastWordOffset = 0
    Me.ConfigBox.Refresh()

  End Sub


  Private Sub ConfigBox_MouseDown( _
      ByVal sender As Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs) _
      Handles ConfigBox.MouseDown

    Try

      If Not Me.ConfigActive Then Exit Sub

      ' LastWordCage set means words are showing: the right-hand 13 pixels hold the scroll arrows
      ' in the top and bottom 15 pixels, and a click anywhere else on a row toggles that word.
      If Me.LastWordCage IsNot Nothing Then
        If e.X >= Me.ConfigBox.Width - 13 Then
          If e.Y <= 15 Then
            Me.WordsScrollUp()
            Exit Sub
          ElseIf e.Y >= Me.ConfigBox.Height - 15 Then
            Me.WordsScrollDown()
            Exit Sub
          End If
        End If
        ' Maps Y to a row, e.g. Y = 30 gives 29 divided by 14 rounded down, 2, the third word on
        ' the page; rows beyond 22 or past the end of the list are ignored.
        Dim ln As Integer = (e.Y - 1) \ 14
        If ln < 0 Or ln > 22 Then Exit Sub
        Dim nr As Integer = Me.LastWordOffset + ln
        If nr >= Me.LastWordCage.VisibleWords.Count Then Exit Sub
        Dim cw As CandidateWord = CType(Me.LastWordCage.VisibleWords(nr), CandidateWord)
        cw.Enabled = Not cw.Enabled
        Me.ConfigBox.Refresh()
        Exit Sub
      End If

      Dim cg As Cage
      cg = Me.Puzzle.Selected.Cage
      If Not cg.IsActive Then Exit Sub
      ' For combinations only a click on the check-box strip, x from 2 to 16, counts.
      If e.X < 2 Or e.X > 16 Then Exit Sub

      Dim y As Integer = 1
      ' Walks the rows in paint order to find the one under the click.
      For Each config As SumoCue.Config In cg.Configs
        If e.Y >= y And e.Y < y + 14 Then
          config.Enabled = Not config.Enabled
          Me.ConfigBox.Refresh()
          Exit Sub
        End If
        y += 14
      Next

    Catch ex As Exception
      MessageBox.Show(ex.ToString, "SumoCue Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

#End Region

#Region "Jigsaw"

  Private Sub MenuNewJigsaw_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles MenuNewJigsaw.Click

    Dim dlg As New FormPatterns(Me.JigsawPatterns)

    ' Cancel leaves the puzzle untouched; otherwise setup mode is entered before the chosen
    ' pattern is applied, and InitSetupMode then updates the form.
    If dlg.ShowDialog(Me) = DialogResult.Cancel Then Exit Sub
    Me.Puzzle.SetupMode()
    Me.Puzzle.SelectJigsawPattern(CType(Me.JigsawPatterns.Items(dlg.SelectedIndex), JigsawPattern))
    InitSetupMode(True)

  End Sub

#End Region

End Class
