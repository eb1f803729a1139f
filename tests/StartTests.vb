Imports System.Diagnostics

Public Class StartTests

    <Fact>
    Public Sub StartWithFileOpensItInPlayModeAndExitCloses()
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumoCue.exe")
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & Data("killer.sum") & """") With {.UseShellExecute = False})
        Try
            Dim title As String = String.Empty
            For i As Integer = 1 To 60
                Dim x As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name ""SumoCue"" getwindowname %@") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                title = x.StandardOutput.ReadToEnd()
                x.WaitForExit()
                If title.Contains("[killer]") Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.Contains("SumoCue [killer]", title)
            ' File > Exit, clicked where the menu draws them.
            Process.Start(New ProcessStartInfo("xdotool", "search --name ""SumoCue \[killer\]"" mousemove --window %1 14 10 click 1 sleep 1 mousemove --window %1 28 169 click 1") With {.UseShellExecute = False}).WaitForExit()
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
