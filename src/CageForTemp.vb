Public Class CageForTemp
    ' To deal with combos within cages
    Public Size As Integer
    Public Members() As Cell
    Public Peers(,) As Boolean
    Public CandidateUsed(,) As Boolean
    Public Digit() As Integer
    Public Sum, Count As Integer
    Public CombisFound As Boolean

    Public Sub New(ByVal sz As Integer)
        Size = sz
        ReDim Members(sz - 1)
        ReDim Digit(sz - 1)
        ReDim Peers(sz - 1, sz - 1)
        ' Columns 1 to 9 hold the digits; column 0 is never used.
        ReDim CandidateUsed(sz - 1, 9)
    End Sub

    ''' <summary>
    ''' Only Count and Members are reset here; Peers entries are rewritten by AddCell as each cell
    ''' is added again.
    ''' </summary>
    Public Sub Clear(ByVal sm As Integer)
        Sum = sm
        Count = 0
        For i As Integer = 0 To Size - 1
            Members(i) = Nothing
        Next
    End Sub

    Public Sub AddCell(ByVal c As Cell)
        For i As Integer = 0 To Count - 1
            ' Digits may repeat only between members that are not peers, so the peer flags are
            ' stored both ways round and the search checks only earlier members.
            Peers(i, Count) = Members(i).PeerMask(c.Index)
            Peers(Count, i) = Peers(i, Count)
        Next
        Members(Count) = c
        Count += 1
    End Sub

    Public Function HasReductions(ByVal execute As Boolean) As Boolean
        ' Mark all candidates as unused.  Then we will search for all combinations
        '  the unused candidates are those that cannot be used - so eliminate them

        For i As Integer = 0 To Size - 1
            For n As Integer = 1 To 9
                CandidateUsed(i, n) = False
            Next n
        Next i

        SearchCombis(0, 0)

        Return HasUnusedCandidates(execute)
    End Function

    Public Function HasUnusedCandidates(ByVal execute As Boolean) As Boolean
        ' Look for any candidate in the cage that is not marked as used
        '  Eliminate when they are found
        Dim result As Boolean = False
        For i As Integer = 0 To Count - 1
            For n As Integer = 1 To 9
                If CandidateUsed(i, n) = False And Members(i).Candidates(n).Available = True Then
                    ' A check run stops at the first unused candidate and eliminates nothing.
                    If execute = False Then Return True
                    Members(i).Candidates(n).Eliminate()
                    result = True
                End If
            Next n
        Next i

        Return result

    End Function

    Public Function HasCombis(ByVal ts As Integer) As Boolean
        ' Look for any combination that totals the target sum given
        Sum = ts
        CombisFound = False
        SearchCombis(0, 0)
        Return CombisFound
    End Function

    Private Sub SearchCombis(ByVal cx As Integer, ByVal ts As Integer)
        ' Search for combinations matching Sum
        '  The return value is actually set inside the Cage object
        Dim d, n As Integer
        Dim ok As Boolean

        ' The total is tested only once every member holds a digit. With two peers and Sum 3, only
        ' 1+2 and 2+1 match.
        If cx = Count Then
            ' Complete combination formed, so sum must be used
            If ts = Sum Then
                ' Found a matching combination so mark them as used 

                For d = 0 To Count - 1
                    CandidateUsed(d, Digit(d)) = True
                Next d
                CombisFound = True
            End If
        Else
            ' Search for other cell combinations
            For n = 1 To 9
                If Members(cx).Candidates(n).Available Then
                    ok = True
                    ' Check if digit in use already by another member
                    For d = 0 To cx - 1
                        If Peers(d, cx) And Digit(d) = n Then
                            ok = False
                            Exit For
                        End If
                    Next d
                    If ok Then
                        Digit(cx) = n
                        SearchCombis(cx + 1, ts + n)
                    End If
                End If
            Next n
        End If
    End Sub
End Class
