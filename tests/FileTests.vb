Imports System.Drawing.Printing

Public Class FileTests

    ''' <summary>
    ''' Cancel on the pattern dialog must leave nonet boxes enforced. Select with SelectedIndex 1
    ''' must switch to jigsaw regions, tick MenuJigsaw and put cells 3 and 5 in regions 0 and 1.
    ''' </summary>
    <Fact>
    Public Sub NewJigsawTakesChosenPatternAndCancelKeepsNonets()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                Using New Dialogs("Cancel")
                    f.MenuNewJigsaw.PerformClick()
                End Using
                Assert.True(p.Boxes.Enforce)
                Using New Dialogs("Select", Sub(d) CType(d, FormPatterns).SelectedIndex = 1)
                    f.MenuNewJigsaw.PerformClick()
                End Using
                Assert.True(p.Jigsaws.Enforce)
                Assert.True(f.MenuJigsaw.Checked)
                Assert.Equal(0, p.Cells(3).JigIndex)
                Assert.Equal(1, p.Cells(5).JigIndex)
                ' Here the pattern is chosen by a left mouse-down at (130, 130) on the pattern
                ' picture rather than by index; the result shows up as cell 3 moving to region 1.
                Using New Dialogs("Select", Sub(d) [Protected](CType(d, FormPatterns).pbPatterns, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 130, 130, 0)))
                    f.MenuNewJigsaw.PerformClick()
                End Using
                Assert.Equal(1, p.Cells(3).JigIndex)
                Dim file As String = IO.Path.GetTempFileName()
                ' The pattern file is built by hand with a J line of 82 '1' characters, and its
                ' first JigsawPattern must report IsValid as False.
                IO.File.WriteAllText(file, "N=Long;Me" & vbLf & "J=" & New String("1"c, 82) & vbLf)
                Assert.False(CType(New JigsawPatterns(file).Items(0), JigsawPattern).IsValid)
                IO.File.Delete(file)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesFileThatOpensInPlayMode()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Dim sq As String = p.GetSQString()
                f.MenuSetup.PerformClick()
                ' A fresh GUID in the name keeps the file unique in the temp folder. Saving from
                ' setup mode must put the puzzle back in play mode and show the name without
                ' extension in the title.
                Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sumocue-save-" & Guid.NewGuid().ToString("N") & ".sum")
                f.saveDlg.FileName = file
                Using New Dialogs("Save")
                    f.MenuSave.PerformClick()
                End Using
                Assert.True(p.PlayMode)
                Assert.Equal("SumoCue [" & IO.Path.GetFileNameWithoutExtension(file) & "]", f.Text)
                ' Clearing first means the SQ string compared after OpenFromFile can only come
                ' from the saved file, not from cells left in memory.
                p.Clear(False)
                Assert.True(p.OpenFromFile(file))
                Assert.Equal(sq, p.GetSQString())
                IO.File.Delete(file)
            End Sub)
    End Sub

    <Fact>
    Public Sub OpenKeepsTheConfigurationsPanelInTheWindow()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                ' X with cell 3 selected shows the configurations panel after an open; the failure
                ' message prints both the panel's bounds and the client size.
                Click(f, 3)
                Type(f, "X")
                Assert.True(f.ConfigBox.Right <= f.ClientSize.Width, f.ConfigBox.Bounds.ToString() & " " & f.ClientSize.ToString())
            End Sub)
    End Sub

    <Fact>
    Public Sub OpenUnknownFormatWarnsAndKeepsPuzzle()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim file As String = IO.Path.GetTempFileName()
                IO.File.WriteAllText(file, "hello" & vbLf)
                f.OpenDlg.FileName = file
                ' "Open|OK" answers both the file dialog and the warning box; the title and play
                ' mode of killer.sum must survive the failed open.
                Using d As New Dialogs("Open|OK")
                    f.MenuOpen.PerformClick()
                    Assert.Contains("File does not have a format recognized by SumoCue", d.All)
                End Using
                Assert.Equal("SumoCue [killer]", f.Text)
                Assert.True(PuzzleOf(f).PlayMode)
                IO.File.Delete(file)
            End Sub)
    End Sub

    <Fact>
    Public Sub CopyPsAndOpenPsFileGiveSameCages()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Dim sq As String = p.GetSQString()
                ' MenuCopyPS puts the puzzle's text on the clipboard. Written to a file and
                ' reopened, it must give back the same SQ string.
                f.MenuCopyPS.PerformClick()
                Dim file As String = IO.Path.GetTempFileName()
                IO.File.WriteAllText(file, Clipboard.GetText())
                p.Clear(False)
                Assert.True(p.OpenFromFile(file))
                Assert.Equal(sq, p.GetSQString())
                ' Cell 0 without a sum, and cage id 0 on the 15-cage of cells 1 and 2.
                Dim ps() As String = Clipboard.GetText().Split(":"c)
                ps(3) = "0" : ps(4) = "3840" : ps(5) = "3840"
                IO.File.WriteAllText(file, String.Join(":", ps))
                Assert.True(p.OpenFromFile(file))
                Assert.Equal(1, p.Cells(0).Cage.Cells.Count)
                Assert.Equal(2, p.Cells(1).Cage.Cells.Count)
                Assert.Equal(15, p.Cells(1).Cage.StartSum)
                IO.File.Delete(file)
            End Sub)
    End Sub

    <Fact>
    Public Sub PlayAndRestartStartPlayAfresh()
        ' MenuSetup then MenuPlay restarts play. Typing 6 in cell 1 raises DigitsPlaced by one,
        ' and MenuRestart must drop it back to the givens and empty cell 1.
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                f.MenuSetup.PerformClick()
                Assert.False(p.PlayMode)
                f.MenuPlay.PerformClick()
                Assert.True(p.PlayMode)
                Dim givens As Integer = p.DigitsPlaced
                Click(f, 1)
                Type(f, "6")
                Assert.Equal(givens + 1, p.DigitsPlaced)
                f.MenuRestart.PerformClick()
                Assert.Equal(givens, p.DigitsPlaced)
                Assert.Equal(0, p.Cells(1).Digit)
            End Sub)
    End Sub

    <Fact>
    Public Sub PrintDrawsGridAndCandidatesOnThePage()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                ' A plain print must leave more than 2000 dark samples. Turning markers on must
                ' add ink, and the second click turns them off again because MainForm hands every
                ' test the same window.
                Dim plain As Integer = PrintedInk(p)
                Assert.True(plain > 2000)
                f.MenuPrintMarkers.PerformClick()
                Assert.True(PrintedInk(p) > plain)
                f.MenuPrintMarkers.PerformClick()
            End Sub)
    End Sub

    ''' <summary>
    ''' Prints onto a white 600 by 600 bitmap whose page and margin bounds are both the whole
    ''' bitmap. It then samples every second pixel each way, 300 times 300 = 90,000 samples, and
    ''' counts those with brightness under 0.9 as ink.
    ''' </summary>
    Private Shared Function PrintedInk(ByVal p As Puzzle) As Integer
        Using page As New Bitmap(600, 600), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            p.Print(New PrintPageEventArgs(g, New Rectangle(0, 0, 600, 600), New Rectangle(0, 0, 600, 600), New PageSettings()), "killer")
            Dim n As Integer = 0
            For x As Integer = 0 To 599 Step 2
                For y As Integer = 0 To 599 Step 2
                    If page.GetPixel(x, y).GetBrightness() < 0.9 Then n += 1
                Next
            Next
            Return n
        End Using
    End Function

End Class
