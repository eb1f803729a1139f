''' <summary>
''' Tests the help window and the About box's version check. The first test reads the help scroll
''' bar's Maximum before and after scrolling to 10, and expects it to stay the same. The second test
''' rewrites the release file that the stub server hands out. A version equal to the About box's own
''' must give an up-to-date message, and 9.9.9 must give the newer-version message with its
''' multi-line notes joined by Environment.NewLine. With the stub stopped, the message box must
''' carry only its caption and no text containing "version". The stub is started again at the end,
''' so later tests find it running.
''' </summary>
Public Class HelpTests

    <Fact>
    Public Sub InfoShowsHelpForTheMode()
        Run(Sub()
                Dim f As Form1 = MainForm()
                Dim maxima As New List(Of Integer)
                Using d As New Dialogs("Close", Sub(h)
                                                    Dim help As FormHelp = CType(h, FormHelp)
                                                    help.PictureBox1.Refresh()
                                                    maxima.Add(help.VScrollBar1.Maximum)
                                                    help.VScrollBar1.Value = 10
                                                    help.PictureBox1.Refresh()
                                                    maxima.Add(help.VScrollBar1.Maximum)
                                                End Sub)
                    f.MenuHelpInfo.PerformClick()
                    Assert.Contains("SumoCue Help", d.All)
                End Using
                Assert.Equal(maxima(0), maxima(1))
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckLatestVersionAsksUpdateServer()
        Run(Sub()
                StartStub()
                Dim a As New FormAbout
                a.Show()
                IO.File.WriteAllText(StubRelease, "CurrentVersion=" & a.Version.Text & vbLf & "ReleaseDate=2026-12-15" & vbLf & "Notes=Same" & vbLf)
                Using d As New Dialogs("OK")
                    a.ButtonCheck.PerformClick()
                    Assert.Contains("up to date", d.All)
                End Using
                IO.File.WriteAllText(StubRelease, "CurrentVersion=9.9.9" & vbLf & "ReleaseDate=2027-01-01" & vbLf & "Notes=Faster solver" & vbLf & "and more" & vbLf)
                Using d As New Dialogs("OK")
                    a.ButtonCheck.PerformClick()
                    Assert.Contains("A more recent version 9.9.9 is available for download since 2027-01-01.", d.All)
                    Assert.Contains("Faster solver" & Environment.NewLine & "and more", d.All)
                End Using
                StopStub()
                Using d As New Dialogs("OK")
                    a.ButtonCheck.PerformClick()
                    Assert.Contains("Check Latest Version", d.All)
                    Assert.DoesNotContain("version", d.All)
                End Using
                a.Close()
                StartStub()
            End Sub)
    End Sub

End Class
