Public Class CrosswordTests

    ''' <summary>
    ''' Each letter of word uses up one copy in rest, so with "ETRSANILO" the word "LOOT" fails at
    ''' its second O. The comparison is case-sensitive.
    ''' </summary>
    Private Shared Function MadeOf(ByVal word As String, ByVal letters As String) As Boolean
        Dim rest As String = letters
        For Each c As Char In word
            If rest.IndexOf(c) < 0 Then Return False
            rest = rest.Remove(rest.IndexOf(c), 1)
        Next
        Return True
    End Function

    Private Shared Function Words(ByVal p As Puzzle) As List(Of String)
        ' Range(2, 8) yields lengths 2 to 9, the word lengths the dictionary holds.
        Return Enumerable.Range(2, 8).SelectMany(Function(n) p.Dictionary(n).Cast(Of Word)().Select(Function(w) w.Text)).ToList()
    End Function

    <Fact>
    Public Sub RetrieveWordsFillsListFromAnagramServer()
        Run(Sub()
                StartStub()
                Dim f As Form1 = MainForm()
                Dim p As Puzzle = PuzzleOf(f)
                ' The callback fills in the Words dialog, turns on crossword words and clicks the
                ' retrieve button before the dialog is answered with OK.
                Using New Dialogs("OK", Sub(d)
                                            Dim w As FormWords = CType(d, FormWords)
                                            w.Letters.Text = "ETRSANILO"
                                            w.UseCrossWords.Checked = True
                                            w.ButtonIAS.PerformClick()
                                        End Sub)
                    f.MenuWords.PerformClick()
                End Using
                Assert.True(p.UseCrossWords)
                Assert.True(f.MenuLetters.Visible)
                Assert.Contains("ENTAILS", Words(p))
                Assert.All(Words(p), Sub(w) Assert.True(MadeOf(w, "ETRSANILO"), w))
            End Sub)
    End Sub

    <Fact>
    Public Sub V2FileLoadsWordsFromServerAndSavesThem()
        Run(Sub()
                StartStub()
                Dim p As Puzzle = PuzzleOf(MainForm())
                Dim file As String = IO.Path.GetTempFileName()
                ' The second line of the file is "@" and the letters, followed directly by the
                ' puzzle line taken from killer.sum.
                IO.File.WriteAllText(file, "SumoCueV2" & vbLf & "@ETRSANILO" & IO.File.ReadAllLines(Data("killer.sum"))(1) & vbLf)
                Assert.True(p.OpenFromFile(file))
                Dim loaded As List(Of String) = Words(p)
                Assert.True(loaded.Count > 100)
                Assert.All(loaded, Sub(w) Assert.True(MadeOf(w, "ETRSANILO"), w))
                p.SaveToFile(file)
                ' With the server stopped, reopening can only get its words from the saved file,
                ' so equal lists show that the words were saved.
                StopStub()
                p.Clear(False)
                Assert.True(p.OpenFromFile(file))
                Assert.Equal(loaded, Words(p))
                IO.File.Delete(file)
                ' The server is started again for the tests that follow.
                StartStub()
            End Sub)
    End Sub

    <Fact>
    Public Sub LetterKeysPlaceDigitsAndWordPanelFollows()
        Run(Sub()
                Dim f As Form1 = OpenedForm(Data("crossword.sum"))
                Dim p As Puzzle = PuzzleOf(f)
                Dim wc As WordCage = p.Cells(0).HorCage
                Assert.Equal(3, wc.VisibleWords.Count)
                Click(f, 0)
                Type(f, "H")
                Assert.Same(wc, GetType(Form1).GetField("LastWordCage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                Type(f, "l")
                ' L is the second letter, so cell 0 gets digit 2, and only words with L as first
                ' letter stay visible.
                Assert.Equal(2, p.Cells(0).Digit)
                Assert.Equal({"LEAN", "LOAN"}, wc.VisibleWords.Cast(Of CandidateWord).Select(Function(w) w.Word.Text).ToArray())
                ' A left click near the top left of the configuration box disables the first
                ' visible word, EARL, which is then hidden.
                [Protected](f.ConfigBox, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 6, 0))
                Assert.False(CType(wc.VisibleWords(0), CandidateWord).Enabled)
                Assert.Equal("EARL", wc.Words(0).Word.Text)
                Assert.False(wc.Words(0).Visible)
                f.MenuUndo.PerformClick()
                Assert.Equal(3, wc.VisibleWords.Count)
                f.MenuLetters.PerformClick()
                Assert.True(p.ShowLetters)
                Using d As New Dialogs("OK")
                    For i As Integer = 1 To 200
                        f.MenuStep.PerformClick()
                    Next
                    ' Stepping 200 times must raise no dialog at all.
                    Assert.Equal(String.Empty, d.All)
                End Using
                Assert.Equal("Puzzle solved", f.SBPanel6.Text)
                ' Mapping each of the first four digits back through Letters spells the solved
                ' word.
                Assert.Equal("LOAN", String.Concat(Enumerable.Range(0, 4).Select(Function(i) p.Letters(p.Cells(i).Digit - 1))))
            End Sub)
    End Sub

End Class
