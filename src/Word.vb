''' <summary>
''' Splits every row and column into maximal runs of at least two cells whose Cage.IsActive is
''' False, and turns each run into a WordCage that links its cells back through HorCage or VerCage.
''' When the puzzle has a dictionary, each cage wraps every dictionary Word of its length in a
''' CandidateWord that carries its own Enabled and Visible flags. The cage's pruning methods then
''' narrow those flags against its cells' digits and candidates, and all of them need LoadCandidates
''' to have filled Words first. Word maps each letter to a digit by the letter's position in a
''' letter string.
''' </summary>
Public Class WordCages
    Public Sub New(ByVal puz As Puzzle)
        MyBase.New()
        Me.Puzzle = puz
    End Sub
    Public Puzzle As Puzzle

#Region "public fields"
    Public Items As New ArrayList
#End Region

#Region "public methods"
    Public Sub Reset()
        Dim Lin As House

        Items.Clear()

        For Each Lin In Puzzle.Rows
            AddCagesForLine(Lin)
        Next

        For Each Lin In Puzzle.Columns
            AddCagesForLine(Lin)
        Next

        If Puzzle.HasDictionary Then LoadCandidates()
    End Sub

    Public Sub LoadCandidates()
        Dim wcd As WordCage
        For Each wcd In Items
            wcd.LoadCandidates()
        Next

    End Sub

#End Region

#Region "private methods"

    Private Sub AddCagesForLine(ByVal lin As House)
        Dim i, len, st As Integer
        Dim inRun As Boolean

        st = 0
        ' Example: cells 2 to 4 inactive and cell 5 active give a cage starting at 2 with length
        ' 3, and scanning resumes at 5. The loop can stop before 8 because a run starting there
        ' has length 1.
        While st < 8
            If lin.Cells(st).Cage.IsActive Then
                st = st + 1
            Else
                i = st : len = 0 : inRun = True
                While inRun
                    If lin.Cells(i).Cage.IsActive Then
                        inRun = False
                    Else
                        len = len + 1 : i = i + 1
                        If i > 8 Then inRun = False
                    End If
                End While

                If len > 1 Then Items.Add(New WordCage(Puzzle, lin, st, len))

                st = i
            End If
        End While

    End Sub

#End Region

End Class

Public Class WordCage
    Public Sub New(ByVal puz As Puzzle, ByVal lin As House, ByVal st As Integer, ByVal len As Integer)
        MyBase.New()

        Me.Puzzle = puz
        Line = lin
        IsHor = lin.Type = HouseType.Row
        IsVer = lin.Type = HouseType.Column
        Start = st
        Length = len

        ReDim Cells(len - 1)
        ' The second index is the digit, 1 to 9, that CheckValidLetters marks as still possible at
        ' each position.
        ReDim ValidLetters(len - 1, 9)

        Dim i As Integer
        For i = 0 To len - 1
            Cells(i) = lin.Cells(i + Start)
            If lin.Type = HouseType.Row Then Cells(i).HorCage = Me
            If lin.Type = HouseType.Column Then Cells(i).VerCage = Me

        Next

    End Sub
    Public Puzzle As Puzzle
    Public ReadOnly Property Name() As String
        Get
            ' A cage starting at index 2 with length 3 is named with the house name followed by
            ' (3-5), a one-based inclusive range.
            Return Line.Name & " (" & (Start + 1).ToString & "-" & (Start + Length).ToString & ")"
        End Get
    End Property
    Public IsHor, IsVer As Boolean
    Public Line As House
    Public Start, Length As Integer
    Public Cells() As Cell
    Public ValidLetters(,) As Boolean
    Public Words() As CandidateWord
    Public VisibleWords As New ArrayList
    ''' <summary>
    ''' A placed digit removes every word with another letter at that position from both the enabled
    ''' and the visible sets.
    ''' </summary>
    Public Overloads Sub PlaceDigit(ByVal ix As Integer, ByVal dg As Integer)
        For Each wd As CandidateWord In Words
            If wd.Word.Digits(ix) <> dg Then
                wd.Enabled = False
                If wd.Visible Then
                    VisibleWords.Remove(wd)
                    wd.Visible = False
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike PlaceDigit, a removed candidate only disables matching words; they stay visible and
    ''' in VisibleWords.
    ''' </summary>
    Public Overloads Sub DisableCandidate(ByVal ix As Integer, ByVal dg As Integer)
        For Each wd As CandidateWord In Words
            If wd.Enabled AndAlso wd.Word.Digits(ix) = dg Then
                wd.Enabled = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Recomputes both flags from scratch: a word that conflicts with a placed digit is hidden and
    ''' disabled, while one that needs a digit no longer available in an empty cell is only
    ''' disabled.
    ''' </summary>
    Public Overloads Sub RestoreCandidates()
        Dim i As Integer

        VisibleWords.Clear()

        For Each wd As CandidateWord In Words
            wd.Enabled = True : wd.Visible = True
            For i = 0 To wd.Word.Length - 1
                If Cells(i).Digit > 0 Then
                    If wd.Word.Digits(i) <> Cells(i).Digit Then
                        wd.Visible = False
                        wd.Enabled = False
                    End If
                Else
                    If Not (Cells(i).Candidates(wd.Word.Digits(i)).Available) Then wd.Enabled = False
                End If
            Next
            If wd.Visible Then VisibleWords.Add(wd)
        Next

    End Sub

    Public Overloads Sub LoadCandidates()
        Dim w As Integer = 0
        ReDim Words(Puzzle.Dictionary(Length).Count - 1)
        For Each wrd As Word In Puzzle.Dictionary(Length)
            Words(w) = New CandidateWord(wrd)
            VisibleWords.Add(Words(w))
            w = w + 1
        Next
    End Sub

    ''' <summary>
    ''' Afterwards ValidLetters(c, d) is True only if some word still enabled has digit d at
    ''' position c; words found needing an unavailable candidate are disabled along the way.
    ''' </summary>
    Public Sub CheckValidLetters()
        Dim c, d As Integer

        For c = 0 To Length - 1 : For d = 1 To 9
                ValidLetters(c, d) = False
            Next : Next

        For Each wd As CandidateWord In Words
            If wd.Enabled Then
                For c = 0 To Length - 1
                    If Not (Cells(c).Candidates(wd.Word.Digits(c)).Available) Then
                        wd.Enabled = False : Exit For
                    End If
                Next
                If wd.Enabled Then
                    For c = 0 To Length - 1 : ValidLetters(c, wd.Word.Digits(c)) = True : Next
                End If
            End If
        Next

    End Sub


End Class

Public Class CandidateWord
    Public Sub New(ByVal wd As Word)
        MyBase.New()

        Me.Word = wd
        Enabled = True : Visible = True
    End Sub
    Public Word As Word
    Public Enabled As Boolean
    Public Visible As Boolean
    Public TempIsUsed As Boolean
End Class

Public Class Word
    Implements IComparable

#Region "constructor params"
    Public Sub New(ByVal wd As String, ByVal tt As String)
        MyBase.New()

        Dim i As Integer

        Text = wd.ToUpper
        Length = wd.Length

        ReDim Letters(Length - 1)
        ReDim Digits(Length - 1)

        For i = 0 To Length - 1
            Letters(i) = Text.Substring(i, 1)
            ' The digit is the one-based position of the letter in tt, so the first letter of tt
            ' gives 1 and a letter absent from tt gives 0; the search is case-sensitive against
            ' the upper-cased text.
            Digits(i) = tt.IndexOf(Letters(i)) + 1
        Next

    End Sub
#End Region


#Region "public fields"
    Public Text As String
    Public Length As Integer
    Public Letters() As String
    Public Digits() As Integer
#End Region

#Region "implements IComparable"
    ''' <summary>
    ''' Orders words by their upper-cased text; obj must be a Word or the cast throws.
    ''' </summary>
    Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Me.Text.CompareTo(CType(obj, Word).Text)
    End Function
#End Region

End Class
