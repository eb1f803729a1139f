Imports System.Diagnostics

Public Class StartTests

    Private Shared Function Xdotool(ByVal args As String) As String
        Dim x As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = x.StandardOutput.ReadToEnd()
        x.WaitForExit()
        Return output
    End Function

    ' A crossword file given at the start opens in play mode with the word menus: Tools then holds
    ' seven items (Letters, Horizontal and Vertical Words beside the four tools).
    <Fact>
    Public Sub StartWithFileOpensItInPlayModeAndExitCloses()
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumoCue.exe")
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & Data("crossword.sum") & """") With {.UseShellExecute = False})
        Try
            Dim title As String = String.Empty
            For i As Integer = 1 To 60
                title = Xdotool("search --name ""SumoCue"" getwindowname %@")
                If title.Contains("[crossword]") Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.Contains("SumoCue [crossword]", title)
            ' Tools, clicked where the menu draws it; its popup's height counts the items.
            Dim tools As String = Xdotool("search --name ""SumoCue \[crossword\]"" mousemove --window %1 76 10 click 1 sleep 1 search --onlyvisible --name ""Menu PopUp"" getwindowgeometry %1")
            Dim height As Integer = CInt(tools.Substring(tools.IndexOf("Geometry:")).Split("x"c)(1).Trim())
            Assert.True(height >= 7 * SystemFonts.MenuFont.Height, tools)
            ' Tools again closes it; then File > Exit, clicked where the menu draws them.
            Xdotool("search --name ""SumoCue \[crossword\]"" click 1 sleep 1 mousemove --window %1 14 10 click 1 sleep 1 mousemove --window %1 28 169 click 1")
            Assert.True(p.WaitForExit(10000))
        Finally
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub NewGivesEmptyPuzzleInSetupMode()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("killer.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Assert.True(p.PlayMode)
                f.MenuNew.PerformClick()
                Assert.False(p.PlayMode)
                Assert.Equal("SumoCue", f.Text)
                Assert.Equal("Setup", f.SBPanel1.Text)
                Assert.All(p.Cells, Sub(c) Assert.Equal(0, c.Cage.StartSum))
                Assert.All(p.Cells, Sub(c) Assert.Equal(1, c.Cage.Cells.Count))
            End Sub)
    End Sub

End Class
