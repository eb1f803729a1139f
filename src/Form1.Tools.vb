' Partial class of the main form that handles switching between setup and play mode, the digit
' filter strip, the marker, pairs and config panels, cage-sum selection with its comparison
' readout, solver steps and hints, and copying or pasting puzzles through the clipboard. Most
' handlers first change state on the shared Puzzle object, then repaint only what changed through
' PaintChanged or Refresh, then resync menus through CheckCellContent, CheckUndoRedo or
' CheckCellSumOptions. InitSetupMode and InitPlayMode set the whole menu and panel state for each
' mode. Saving, opening, restarting and pasting a puzzle all end in InitPlayMode. The clipboard
' text writers build box-drawing grids from the per-cell separator helpers and a LineCharSet
' chosen from the line-style menu items.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Variables "

#End Region

#Region " Puzzle change "

    Private Sub ProcessDelete()
        ' Selected.ProcessDelete reports whether anything was removed; the repaint and undo
        ' refresh run only then, so a delete on an empty cell costs nothing.
        If Puzzle.Selected.ProcessDelete() Then
            CheckCellContent()
            PaintChanged()
            ' The marker strip shows the selected cell's candidates, so it is refreshed only while
            ' it is in use for markers or letters.
            If Puzzle.ShowMarkers Or Puzzle.ShowLetters Then MarkerBox.Refresh()
            CheckUndoRedo()
        End If
    End Sub

#End Region

#Region " Mode changes "

    Private Sub MenuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSave.Click

        ' Validation comes first so an invalid puzzle is never written and the save dialog never
        ' opens for it.
        If Not Puzzle.Validate Then Exit Sub
        If saveDlg.ShowDialog(Me) = DialogResult.Cancel Then Exit Sub

        Puzzle.SaveToFile(saveDlg.FileName)

        ' Both dialogs share the last file name, so the next open or save starts from the file
        ' just written.
        OpenDlg.FileName = saveDlg.FileName
        Me.Text = "SumoCue [" + IO.Path.GetFileNameWithoutExtension(saveDlg.FileName) + "]"

        ' A successful save ends setup and starts play on the saved puzzle.
        InitPlayMode()
    End Sub

    Private Sub MenuPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPlay.Click

        If Not Puzzle.Validate Then Exit Sub
        InitPlayMode()
    End Sub

    Private Sub MenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpen.Click

        If OpenDlg.ShowDialog(Me) = DialogResult.Cancel Then Exit Sub
        ' When OpenFromFile returns False the title, dialogs and mode stay as they were.
        If Not Puzzle.OpenFromFile(OpenDlg.FileName) Then Exit Sub

        Me.Text = "SumoCue [" + IO.Path.GetFileNameWithoutExtension(OpenDlg.FileName) + "]"
        saveDlg.FileName = OpenDlg.FileName

        InitPlayMode()
        CheckCrossWordMode()
    End Sub

    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click

        Puzzle.SetupMode()
        InitSetupMode()
    End Sub

    ''' <summary>
    ''' RePaint is False when the caller paints the changed cells itself right after, as
    ''' GetRandomSolution and the solution paste path do, which avoids a full form repaint.
    ''' </summary>
    Private Sub InitSetupMode(Optional ByVal RePaint As Boolean = True)

        SetupMode = True

        'menus
        SBPanel1.Text = "Setup"
        SBPanel3.Text = String.Empty
        SBPanel5.Text = String.Empty
        SBPanel6.Text = String.Empty
        MenuSave.Enabled = True
        MenuPlay.Enabled = True

        'controls
        FilterBox.Visible = False
        MarkerBox.Visible = False
        ' The config box is refreshed only when it was open, so closing it is drawn; otherwise the
        ' category is simply reset.
        If ConfigActive Then
            ConfigActive = False
            ConfigBox.Refresh()
        End If
        ConfigCategory = 0
        PairsBox.Visible = False
        ' Play-only tools (sums, copy, hints, steps, restart) are disabled in setup, and the Setup
        ' item itself is disabled because setup is already active.
        MenuSum.Enabled = False
        MenuTools.Enabled = False
        MenuRestart.Enabled = False
        MenuCopyText.Enabled = False
        MenuCopyMarks1.Enabled = False
        MenuCopyMarks2.Enabled = False
        MenuCopyPS.Enabled = False
        MenuCopySQ.Enabled = False
        MenuCopySolved.Enabled = False
        MenuSetup.Enabled = False
        MenuHint.Enabled = False
        MenuStep.Enabled = False
        MenuJigsaw.Enabled = Puzzle.HasJigsaws
        MenuJigsaw.Checked = Puzzle.Jigsaws.Enforce
        MenuBoxes.Checked = Puzzle.Boxes.Enforce
        MenuDiagonals.Checked = Puzzle.Diagonals.Enforce

        CheckUndoRedo()

        ' ForceNew is set on every mode switch, as it is in InitPlayMode and before each solver
        ' step.
        Puzzle.Moves.ForceNew = True
        If RePaint Then Me.Refresh()
    End Sub

    Private Sub InitPlayMode()

        ' Reset runs before any menu or panel state is changed, so the checks below read the
        ' restarted puzzle.
        Puzzle.Reset()
        SetupMode = False

        'menus
        MenuSave.Enabled = False
        MenuPlay.Enabled = False
        SBPanel1.Text = "Play"
        SBPanel3.Text = String.Empty
        SBPanel6.Text = String.Empty

        'controls
        FilterBox.Visible = True
        MarkerBox.Visible = False
        If ConfigActive Then
            ConfigActive = False
            ConfigBox.Refresh()
        End If
        ConfigCategory = 0
        PairsBox.Visible = False
        MenuSum.Enabled = True
        MenuTools.Enabled = True
        ' Each entry into play mode returns the sum comparison to automatic, the nearest multiple
        ' of 45.
        MenuAutoCompare.Checked = True
        MenuCompare45.Checked = False
        MenuCompare90.Checked = False
        MenuCompare135.Checked = False
        MenuCompare180.Checked = False
        MenuRestart.Enabled = True
        MenuCopyText.Enabled = True
        MenuCopyMarks1.Enabled = True
        MenuCopyMarks2.Enabled = True
        ' The copy format written by MenuCopyPS uses a fixed 3x3 box header, so it is offered only
        ' while boxes are enforced.
        MenuCopyPS.Enabled = Puzzle.Boxes.Enforce
        MenuCopySQ.Enabled = True
        MenuCopySolved.Enabled = False
        MenuSetup.Enabled = True
        MenuHint.Enabled = True
        MenuStep.Enabled = True
        MenuJigsaw.Enabled = Puzzle.HasJigsaws
        MenuJigsaw.Checked = Puzzle.Jigsaws.Enforce
        MenuBoxes.Checked = Puzzle.Boxes.Enforce
        MenuDiagonals.Checked = Puzzle.Diagonals.Enforce

        CheckCellContent()
        CheckUndoRedo()

        Puzzle.Moves.ForceNew = True
        ' Clearing the remembered word cage and offset means the word state of the previous puzzle
        ' is not reused.
        LastWordCage = Nothing
        LastWordOffset = 0
        Me.Refresh()
    End Sub

#End Region

#Region " Filter/Markup "

    Private Sub MenuFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFilter.Click

        ToggleFilter()
    End Sub

    Private Sub ToggleMarkup()

        Puzzle.ToggleMarkers()
        ' Markers and letters share MarkerBox, so whichever was toggled last decides whether the
        ' strip is visible.
        MarkerBox.Visible = Puzzle.ShowMarkers
        PaintChanged()
    End Sub

    Private Sub ToggleLetters()

        Puzzle.ToggleLetters()
        MarkerBox.Visible = Puzzle.ShowLetters
        PaintChanged()
    End Sub

    Private Sub ToggleFilter()

        ' A click turns an active filter off; with no filter active it starts with digit 1, and
        ' the strip then picks other digits.
        If Puzzle.FilterDigit > 0 Then
            Puzzle.SetFilterDigit(0)
        Else
            Puzzle.SetFilterDigit(1)
        End If

        FilterBox.Refresh()
        PaintChanged()
    End Sub

#End Region

#Region " Panels "

    ''' <summary>
    ''' Three outcomes: closed opens on cat; open on another category switches to cat; open on the
    ''' same category closes and resets the category to 0.
    ''' </summary>
    Private Sub ToggleConfig(ByVal cat As Integer)

        If ConfigActive Then
            If ConfigCategory <> cat Then
                ConfigCategory = cat
            Else
                ConfigActive = False
                ConfigCategory = 0
            End If
        Else
            ConfigActive = True
            ConfigCategory = cat
        End If
        ConfigBox.Refresh()
    End Sub

    Private Sub TogglePairs()

        ' Only visibility changes; the box draws its contents on its own Paint event.
        If PairsBox.Visible Then
            PairsBox.Visible = False
        Else
            PairsBox.Visible = True
        End If
    End Sub

#End Region

#Region " Event handlers "

    Private Sub MenuConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfig.Click

        ToggleConfig(0)
    End Sub

    Private Sub MenuHor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHor.Click

        ToggleConfig(1)
    End Sub

    Private Sub MenuVer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVer.Click

        ToggleConfig(2)
    End Sub

    Private Sub MenuPairs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPairs.Click

        TogglePairs()
    End Sub

    Private Sub FilterBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FilterBox.Paint

        Dim i As Integer

        ' The strip is nine 20-pixel buttons; the active filter digit is drawn sunken with its
        ' text moved one pixel down and right so it looks pressed.
        For i = 1 To 9
            If Puzzle.FilterDigit = i Then
                ControlPaint.DrawBorder3D(e.Graphics, (i - 1) * 20, 0, 20, 21, Border3DStyle.SunkenOuter, Border3DSide.All)
                e.Graphics.DrawString(i.ToString, Font, Brushes.Black, (i - 1) * 20 + 5, 5)
            Else
                ControlPaint.DrawBorder3D(e.Graphics, (i - 1) * 20, 0, 20, 21, Border3DStyle.RaisedInner, Border3DSide.All)
                e.Graphics.DrawString(i.ToString, Font, Brushes.Black, (i - 1) * 20 + 4, 4)
            End If
        Next
    End Sub

    Private Sub FilterBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FilterBox.MouseDown

        ' Maps the click to a 20-pixel button: x = 45 gives 45 \ 20 + 1 = 3; clicks past the ninth
        ' button give 10 or more and are ignored.
        Dim DigitIndex As Integer = e.X \ 20 + 1

        If DigitIndex > 9 Then Exit Sub

        ' Clicking the digit that is already filtered switches the filter off (digit 0).
        If Puzzle.FilterDigit = DigitIndex Then
            Puzzle.SetFilterDigit(0)
        Else
            Puzzle.SetFilterDigit(DigitIndex)
        End If

        PaintChanged()

        FilterBox.Refresh()
    End Sub

    Private Sub MenuMarkup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMarkup.Click

        ToggleMarkup()
    End Sub

    Private Sub MenuLetters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuLetters.Click

        ToggleLetters()
    End Sub

#End Region

#Region " Select cages for sum calculation "

    Private Sub DeselectCages()

        Puzzle.DeselectCages()
        PaintChanged()
        ShowSum()
        CheckCellSumOptions()
    End Sub

    Private Sub SumAddCage()

        ' Cage.Select returns True only when the selection changed, so the readout and grid are
        ' refreshed just then.
        If Puzzle.Selected.Cage.Select Then
            ShowSum()
            PaintChanged()
            CheckCellSumOptions()
        End If
    End Sub

    Private Sub SumRemoveCage()

        If Puzzle.Selected.Cage.Deselect Then
            ShowSum()
            PaintChanged()
            CheckCellSumOptions()
        End If
    End Sub

    Private Sub SumAddCell()

        If Puzzle.Selected.ToggleAddSum Then
            ShowSum()
            PaintChanged()
            CheckCellSumOptions()
        End If
    End Sub

    Private Sub SumSubtractCell()

        If Puzzle.Selected.ToggleSubtractSum Then
            ShowSum()
            PaintChanged()
            CheckCellSumOptions()
        End If
    End Sub

    Private Sub SumAddNonet()

        ' Box, row and column selection always refresh, whether or not the selection changed.
        Puzzle.SelectBoxCages()

        ShowSum()
        PaintChanged()
        CheckCellSumOptions()
    End Sub

    Private Sub SumAddRow()

        Puzzle.SelectRowCages()

        ShowSum()
        PaintChanged()
        CheckCellSumOptions()
    End Sub

    Private Sub SumAddColumn()

        Puzzle.SelectColCages()

        ShowSum()
        PaintChanged()
        CheckCellSumOptions()
    End Sub

    ''' <summary>
    ''' Writes the selected sum and its difference from a target to status panel 3; a sum of 0
    ''' clears the panel.
    ''' </summary>
    Private Sub ShowSum()

        Dim Delta As Integer
        Dim BestDelta As Integer
        Dim Compare As Integer

        If Puzzle.SelectSum = 0 Then
            SBPanel3.Text = String.Empty
        Else
            SBPanel3.Text = Puzzle.SelectSum.ToString
            Delta = 0

            ' The fixed targets are exclusive menu checks; if none is checked and auto is off,
            ' Delta stays 0 and only the bare sum is shown.
            If MenuCompare45.Checked Then
                Delta = Puzzle.SelectSum - 45
            ElseIf MenuCompare90.Checked Then
                Delta = Puzzle.SelectSum - 90
            ElseIf MenuCompare135.Checked Then
                Delta = Puzzle.SelectSum - 135
            ElseIf MenuCompare180.Checked Then
                Delta = Puzzle.SelectSum - 180
            ElseIf MenuAutoCompare.Checked Then
                ' Auto mode picks the multiple of 45 nearest the sum. For a sum of 100: 45 gives
                ' 55, 90 gives 10, 135 gives -35 and 180 gives -80, so Delta is +10. The strict
                ' less-than keeps the lower target on a tie.
                BestDelta = Integer.MaxValue
                For Compare = 45 To 180 Step 45
                    If Math.Abs(Puzzle.SelectSum - Compare) < Math.Abs(BestDelta) Then
                        BestDelta = Puzzle.SelectSum - Compare
                    End If
                Next
                Delta = BestDelta
            End If

            ' A zero difference adds no suffix, so a sum that matches its target shows as the
            ' number alone.
            If Delta > 0 Then
                SBPanel3.Text += " (+" + Delta.ToString + ")"
            ElseIf Delta < 0 Then
                SBPanel3.Text += " (" + Delta.ToString + ")"
            End If
        End If

    End Sub

    Private Sub MenuSumClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSumClear.Click

        DeselectCages()
    End Sub

    Private Sub MenuAddCage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddCage.Click

        SumAddCage()
    End Sub

    Private Sub MenuRemoveCage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRemoveCage.Click

        SumRemoveCage()
    End Sub

    Private Sub MenuCompare45_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCompare45.Click

        ' The five comparison items act as radio buttons, except that clicking the checked one
        ' unchecks it and leaves none checked.
        If MenuCompare45.Checked Then
            MenuCompare45.Checked = False
        Else
            MenuCompare45.Checked = True
            MenuCompare90.Checked = False
            MenuCompare135.Checked = False
            MenuCompare180.Checked = False
            MenuAutoCompare.Checked = False
        End If

        ShowSum()
    End Sub

    Private Sub MenuCompare90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCompare90.Click

        If MenuCompare90.Checked Then
            MenuCompare90.Checked = False
        Else
            MenuCompare90.Checked = True
            MenuCompare45.Checked = False
            MenuCompare135.Checked = False
            MenuCompare180.Checked = False
            MenuAutoCompare.Checked = False
        End If

        ShowSum()
    End Sub

    Private Sub MenuCompare135_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCompare135.Click

        If MenuCompare135.Checked Then
            MenuCompare135.Checked = False
        Else
            ' The order of assignments differs from the other comparison handlers, but the end
            ' state is the same.
            MenuCompare180.Checked = False
            MenuCompare135.Checked = True
            MenuCompare90.Checked = False
            MenuCompare45.Checked = False
            MenuAutoCompare.Checked = False
        End If

        ShowSum()
    End Sub

    Private Sub MenuCompare180_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCompare180.Click

        If MenuCompare180.Checked Then
            MenuCompare180.Checked = False
        Else
            MenuCompare180.Checked = True
            MenuCompare135.Checked = False
            MenuCompare90.Checked = False
            MenuCompare45.Checked = False
            MenuAutoCompare.Checked = False
        End If

        ShowSum()
    End Sub

    Private Sub MenuAutoCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAutoCompare.Click

        If MenuAutoCompare.Checked Then
            MenuAutoCompare.Checked = False
        Else
            MenuCompare180.Checked = False
            MenuCompare135.Checked = False
            MenuCompare90.Checked = False
            MenuCompare45.Checked = False
            MenuAutoCompare.Checked = True
        End If

        ShowSum()
    End Sub

    Private Sub MenuAddBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddBox.Click

        SumAddNonet()
    End Sub

    Private Sub MenuAddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddRow.Click

        SumAddRow()
    End Sub

    Private Sub MenuAddCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddCol.Click

        SumAddColumn()
    End Sub

    Private Sub MenuAddCell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddCell.Click

        SumAddCell()
    End Sub


    Private Sub MenuSubtractCell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSubtractCell.Click

        SumSubtractCell()
    End Sub

#End Region

#Region " Copy / Paste "
    Private Sub MenuRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRestart.Click

        InitPlayMode()
    End Sub

    Private Sub MenuCopySQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopySQ.Click

        Clipboard.SetDataObject(Puzzle.GetSQString(), True)
    End Sub

    Private Sub MenuCopyPS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyPS.Click
        Dim Content As String
        Dim i As Integer

        ' The header marks diagonals with "d" and is one of the two prefixes PasteString accepts,
        ' so this text can be pasted back through OpenPS.
        If Puzzle.Diagonals.Enforce Then
            Content = "3x3:d:k:"
        Else
            Content = "3x3::k:"
        End If

        For i = 0 To 80
            ' Each of the 81 cells is written as cage index plus 256 times the cage's starting
            ' sum, each followed by a colon. Cage 5 with sum 17 gives 5 + 4352 = 4357.
            Content += (Puzzle.Cells(i).Cage.Index + (Puzzle.Cells(i).Cage.StartSum * 256)).ToString + ":"
        Next

        Clipboard.SetDataObject(Content, True)

    End Sub

    Private Sub MenuCopySolved_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopySolved.Click
        Dim ToBeStored As String
        Dim i As Integer

        ToBeStored = String.Empty

        ' The 81 digits are joined with no separators, one character per digit.
        For i = 0 To 80
            ToBeStored += Puzzle.Cells(i).Digit.ToString
        Next

        Clipboard.SetDataObject(ToBeStored, True)
    End Sub

    Private Sub CopyFormattedSolution()
        Dim ToBeStored As String
        Dim i As Integer

        ' Copying needs either a full grid or a stored solution; otherwise the user gets a warning
        ' and nothing is copied.
        If Puzzle.DigitsPlaced < 81 And Not Puzzle.HasSolution Then
            MessageBox.Show("Cannot copy a solution when there is none", "Copy Formatted Solution", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ToBeStored = String.Empty

        For i = 0 To 80
            ' Cells in a row are tab-separated and a line break starts each new row; i = 0 gets
            ' neither, and i = 9 gets a line break before it.
            If Not i Mod 9 = 0 Then
                ToBeStored += vbTab
            ElseIf i > 0 Then
                ToBeStored += Environment.NewLine
            End If

            ' A full grid copies the placed digits; otherwise the stored solution values are used.
            If Puzzle.DigitsPlaced = 81 Then
                ToBeStored += Puzzle.Cells(i).Digit.ToString
            Else
                ToBeStored += Puzzle.Cells(i).Solution.ToString
            End If
        Next

        Clipboard.SetDataObject(ToBeStored)
    End Sub

    Private Sub ClearRandomSolution()
        Dim Index As Integer

        For Index = 0 To 80
            Puzzle.Cells(Index).Solution = 0
            ' Every cell is flagged as changed so PaintChanged redraws the whole grid without the
            ' cleared solution.
            Puzzle.Cells(Index).Changed = True
        Next

        Puzzle.HasSolution = False

        PaintChanged()
    End Sub

    Private Sub GetRandomSolution()

        Try
            Cursor = Cursors.WaitCursor
            ' The switch to setup skips its own repaint because PaintChanged draws the new
            ' solution afterwards.
            InitSetupMode(False)

            Puzzle.GetRandomSolution()

            PaintChanged()
        Catch ex As Exception
            ' Any failure in generation is shown in full in a message box; the Finally block
            ' restores the cursor on both paths.
            MessageBox.Show(ex.ToString, "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub PasteString()
        Dim ToBeRead As String

        Try
            ' Only text on the clipboard is read; other clipboard data is silently ignored.
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.StringFormat, True) Then
                ToBeRead = CStr(Clipboard.GetDataObject.GetData(DataFormats.StringFormat, True))

                ' The checks run from most to least specific: the two prefix formats, then
                ' "SumoCueV1" text, then a full solution, then a digit string. Anything matching
                ' none is ignored.
                If ToBeRead.StartsWith("3x3::k:") Or ToBeRead.StartsWith("3x3:d:k:") Then
                    If Puzzle.OpenPS(ToBeRead) Then
                        InitPlayMode()
                        Me.Text = "SumoCue [untitled]"
                    End If
                ElseIf ToBeRead.StartsWith("SumoCueV1") Then
                    If Puzzle.OpenSC(ToBeRead) Then
                        InitPlayMode()
                        Me.Text = "SumoCue [untitled]"
                    End If
                ElseIf Puzzle.IsSolution(ToBeRead) Then
                    ' A pasted solution moves the puzzle to setup mode and then loads the solution
                    ' into it.
                    Puzzle.SetupMode()
                    InitSetupMode(False)
                    Puzzle.LoadSolution(ToBeRead)
                    PaintChanged()
                ElseIf Puzzle.HasDigits(ToBeRead) Then
                    ' InitPlayMode runs before LoadDigits, so the pasted digits are applied after
                    ' the Puzzle.Reset call it makes.
                    InitPlayMode()
                    Puzzle.LoadDigits(ToBeRead)
                    PaintChanged()
                End If
            End If
        Catch ex As Exception
            ' Exceptions from reading or parsing the clipboard are caught here and shown, so a bad
            ' paste leaves the form running.
            MessageBox.Show(ex.ToString, "Paste Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub MenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPaste.Click

        PasteString()
    End Sub

#End Region

#Region " Class menu "

    Private Sub MenuBoxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBoxes.Click

        ' Toggling boxes may also change jigsaw enforcement, so both menu checks are re-read from
        ' the puzzle and the whole form is repainted.
        Puzzle.ToggleBoxes()
        MenuBoxes.Checked = Puzzle.Boxes.Enforce
        MenuJigsaw.Checked = Puzzle.Jigsaws.Enforce
        Me.Refresh()
    End Sub

    Private Sub MenuJigsaw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuJigsaw.Click

        Puzzle.ToggleJigsaws()
        MenuBoxes.Checked = Puzzle.Boxes.Enforce
        MenuJigsaw.Checked = Puzzle.Jigsaws.Enforce
        Me.Refresh()
    End Sub

#End Region

#Region " Pair indication "

    Private Sub PairsBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PairsBox.Paint
        Dim Cage As Cage
        Dim Row As Integer
        Dim PairText As String

        ' Nothing is drawn when the selected cage has no remaining cells.
        If Puzzle.Selected.Cage.RemainingSize = 0 Then Exit Sub

        ' The span text is drawn at a fixed y of 190, below the pair list.
        e.Graphics.DrawString(Puzzle.Selected.Cage.SpanInfo, Font, Brushes.Black, 0, 190)

        If Not Puzzle.Selected.Cage.HasPairs Then
            e.Graphics.DrawString("(No pairs)", Font, Brushes.Black, 0, 0)
            Exit Sub
        End If

        Cage = Puzzle.Selected.Cage

        For Row = 0 To Cage.PairCount - 1
            ' Each pair value encodes two digits as first = value \ 9 + 1 and second = value Mod 9
            ' + 1. For example, 12 gives "2 - 4".
            PairText = (Cage.Pairs(Row) \ 9 + 1).ToString + " - " + (Cage.Pairs(Row) Mod 9 + 1).ToString
            ' Each pair uses a 14-pixel row, with a 25-pixel ivory background drawn behind the
            ' text.
            e.Graphics.FillRectangle(Brushes.Ivory, 0, Row * 14, 25, 13)
            e.Graphics.DrawString(PairText, Font, Brushes.Black, 0, Row * 14)
        Next

    End Sub

#End Region

#Region " Puzzlebox "

    Private Sub MarkerBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MarkerBox.Paint
        Dim State As Windows.Forms.ButtonState
        Dim DigitIndex As Integer

        ' Each digit takes a 16-pixel column: its label at y 0, a checkbox at y 16 and, when
        ' crosswords are used, its letter at y 34.
        For DigitIndex = 1 To 9
            e.Graphics.DrawString(DigitIndex.ToString, Font, Brushes.Black, ((DigitIndex - 1) * 16) + 1, 0)

            ' Note: These integers of letter start at 0, not 1
            If Puzzle.UseCrossWords Then
                e.Graphics.DrawString(Puzzle.Letters(DigitIndex - 1).ToString, Font, Brushes.Black, ((DigitIndex - 1) * 16) + 1, 34)
            End If

            State = ButtonState.Normal

            ' A cell that already holds a digit draws every checkbox inactive; Checked is added on
            ' top for each available candidate, so both flags can be combined.
            If Puzzle.Selected.Digit > 0 Then State = ButtonState.Inactive

            If Puzzle.Selected.Candidates(DigitIndex).Available Then State += ButtonState.Checked
            ControlPaint.DrawCheckBox(e.Graphics, (DigitIndex - 1) * 16, 16, 14, 14, State)
        Next

    End Sub

    Private Sub MarkerBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MarkerBox.MouseDown

        ' The click column maps to a digit the same way as the paint loop: x = 40 gives 40 \ 16 +
        ' 1 = 3.
        ProcessDigit(e.X \ 16 + 1, True)
    End Sub

#End Region

#Region " Single step "

    Private Sub MenuStep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStep.Click

        ' Each step starts a new move with ForceNew before the solver changes the grid.
        Puzzle.Moves.ForceNew = True

        If Puzzle.DigitsPlaced = 81 Then
            SBPanel6.Text = "Puzzle solved"
        ElseIf Puzzle.Solver.SolveStep(True) Then
            SBPanel6.Text = Puzzle.Solver.LastHint
            PaintChanged()
            If MarkerBox.Visible Then
                MarkerBox.Refresh()
            End If
            If ConfigActive Then
                ConfigBox.Refresh()
            End If
            If PairsBox.Visible Then
                PairsBox.Refresh()
            End If
            CheckCellContent()
            CheckUndoRedo()
        Else
            SBPanel6.Text = "No more steps"
        End If
    End Sub

    Private Sub MenuHint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHint.Click

        If Puzzle.DigitsPlaced = 81 Then
            SBPanel6.Text = "Puzzle solved"
        ElseIf Puzzle.Solver.SolveStep(False) Then
            SBPanel6.Text = Puzzle.Solver.LastHint
            PaintChanged()
        Else
            SBPanel6.Text = "No more hints"
        End If
    End Sub

#End Region

#Region " Clipboard "

    Private Sub MenuCopyText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyText.Click
        Dim c As Integer
        Dim r As Integer
        Dim Cell As Cell
        Dim Content As String
        Dim lcs As LineCharSet

        ' The three line-style menu checks choose the box-drawing characters used for borders and
        ' separators.
        lcs = New LineCharSet(MenuLinesNice.Checked, MenuLinesChique.Checked, MenuLinesPosh.Checked)

        Content = lcs.TopLeft

        ' The top border has two horizontal characters per cell, then the cell's top-right
        ' separator.
        For c = 0 To 8
            Content += lcs.HorizontalSide
            Content += lcs.HorizontalSide
            Content += Puzzle.Rows(0).Cells(c).SeparatorRightTop(lcs)
        Next

        For r = 0 To 8
            Content += Environment.NewLine
            Content += lcs.VerticalSide

            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)

                ' Only the cage root shows the cage sum, padded to two characters. A sum of 7
                ' becomes "7 " and 17 fills both characters; all other cells get two spaces.
                If Cell.IsCageRoot Then
                    If Cell.Cage.StartSum > 9 Then
                        Content += Cell.Cage.StartSum.ToString
                    Else
                        Content += Cell.Cage.StartSum.ToString + " "
                    End If
                Else
                    Content += "  "
                End If

                Content += Cell.SeparatorRight(lcs)
            Next

            ' Each row ends with its own separator line, built from the left-edge piece and then
            ' each cell's bottom and bottom-right pieces, two characters wide.
            Content += Environment.NewLine
            Content += Puzzle.Rows(r).Cells(0).SeparatorLeftDown(lcs)
            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                Content += Cell.SeparatorDown(lcs, 2) + Cell.SeparatorRightDown(lcs)
            Next
        Next

        Clipboard.SetDataObject(Content)
    End Sub

    Private Sub MenuCopyMarks1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyMarks1.Click
        Dim c As Integer
        Dim r As Integer
        Dim Cell As Cell
        Dim Content As String
        Dim ColWidth As Integer
        Dim lcs As LineCharSet

        lcs = New LineCharSet(MenuLinesNice.Checked, MenuLinesChique.Checked, MenuLinesPosh.Checked)

        ' Two columns are added to the widest candidate list: one for the leading space and one
        ' spare, so every cell lines up. The column is never narrower than a cage sum "(45)".
        ColWidth = Math.Max(Puzzle.MostCandidates + 2, 4)

        Content = lcs.TopLeft

        For c = 0 To 8
            Content += New String(lcs.HorizontalSide, ColWidth)
            Content += Puzzle.Rows(0).Cells(c).SeparatorRightTop(lcs)
        Next

        For r = 0 To 8
            Content += Environment.NewLine
            Content += lcs.VerticalSide

            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                ' The first line of each row holds cage sums at the shared column width.
                Content += Cell(ColWidth)
                Content += Cell.SeparatorRight(lcs)
            Next

            Content += Environment.NewLine
            Content += lcs.VerticalSide

            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                ' The marker line pads by AvailableCount. With MostCandidates = 5, ColWidth is 7,
                ' so a cell with 3 candidates gets " " + 3 marks + 3 spaces = 7 characters, as
                ' long as its marker string has one character per available candidate.
                Content += " " + Cell.MarkerString + New String(" "c, ColWidth - Cell.AvailableCount - 1)
                Content += Cell.SeparatorRight(lcs)
            Next

            Content += Environment.NewLine
            Content += Puzzle.Rows(r).Cells(0).SeparatorLeftDown(lcs)
            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                ' The separator line uses the same ColWidth as the cell lines, so the borders stay
                ' aligned with the contents.
                Content += Cell.SeparatorDown(lcs, ColWidth) + Cell.SeparatorRightDown(lcs)
            Next
        Next

        Clipboard.SetDataObject(Content)
    End Sub

    Private Sub MenuCopyMarks2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopyMarks2.Click
        Dim c As Integer
        Dim r As Integer
        Dim Cell As Cell
        Dim Content As String
        Dim ColWidth As Integer
        Dim lcs As LineCharSet

        lcs = New LineCharSet(MenuLinesNice.Checked, MenuLinesChique.Checked, MenuLinesPosh.Checked)

        ' This variant has no sum line, so it skips the minimum width of 4 that the sum version
        ' uses.
        ColWidth = Puzzle.MostCandidates + 2

        Content = lcs.TopLeft

        For c = 0 To 8
            Content += New String(lcs.HorizontalSide, ColWidth)
            Content += Puzzle.Rows(0).Cells(c).SeparatorRightTop(lcs)
        Next

        For r = 0 To 8
            Content += Environment.NewLine
            Content += lcs.VerticalSide

            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                Content += " " + Cell.MarkerString + New String(" "c, ColWidth - Cell.AvailableCount - 1)
                Content += Cell.SeparatorRight(lcs)
            Next

            Content += Environment.NewLine
            Content += Puzzle.Rows(r).Cells(0).SeparatorLeftDown(lcs)
            For c = 0 To 8
                Cell = Puzzle.Rows(r).Cells(c)
                Content += Cell.SeparatorDown(lcs, ColWidth) + Cell.SeparatorRightDown(lcs)
            Next
        Next

        Clipboard.SetDataObject(Content)
    End Sub

#End Region

End Class
