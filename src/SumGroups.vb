''' <summary>
''' Builds an ordered collection of SumGroup objects from the puzzle's houses: single lines, and
''' runs of two, three and four adjacent lines counted in from each outer edge of the grid. When
''' Puzzle.UseNonets is set, it adds single nonets and fixed sets of two, three and four nonets.
''' Each group is built from the Puzzle's own house objects, so Rebuild must run again after those
''' houses or UseNonets change, while Reset only calls each existing group's Reset. The last
''' constructor argument is True on every nonet group and False on every row or column group.
''' </summary>
Public Class SumGroups
    Inherits CollectionBase

    Public Sub New(ByVal p As Puzzle)
        MyBase.New()

        Me.Puzzle = p

    End Sub
#Region "private fields"
#End Region

#Region "constructor params"
    Public Puzzle As Puzzle
#End Region

#Region "private methods"
#End Region

#Region "public fields"
#End Region

#Region "public methods"
    Public Sub Reset()
        Dim SG As SumGroup
        For Each SG In Me
            SG.Reset()
        Next
    End Sub

    Public Sub Rebuild()

        ' Clearing first keeps repeated calls from stacking duplicate groups; without nonets the
        ' list ends with 16 groups, with them 53.
        Me.Clear()

        List.Add(New SumGroup(Puzzle.Rows(0), False))
        List.Add(New SumGroup(Puzzle.Rows(8), False))
        List.Add(New SumGroup(Puzzle.Columns(0), False))
        List.Add(New SumGroup(Puzzle.Columns(8), False))
        If Puzzle.UseNonets Then
            List.Add(New SumGroup(Puzzle.Nonets(0), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), True))
            List.Add(New SumGroup(Puzzle.Nonets(2), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(6), True))
            List.Add(New SumGroup(Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(8), True))
        End If

        ' Pairs are the two outermost lines on each of the four edges.
        List.Add(New SumGroup(Puzzle.Rows(0), Puzzle.Rows(1), False))
        List.Add(New SumGroup(Puzzle.Rows(7), Puzzle.Rows(8), False))
        List.Add(New SumGroup(Puzzle.Columns(0), Puzzle.Columns(1), False))
        List.Add(New SumGroup(Puzzle.Columns(7), Puzzle.Columns(8), False))
        If Puzzle.UseNonets Then
            ' The twelve nonet pairs are exactly those whose indices differ by 1 inside the same
            ' group of three (0-2, 3-5, 6-8) or differ by 3.
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(1), True))
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(3), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), Puzzle.Nonets(2), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(2), Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(6), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(5), Puzzle.Nonets(8), True))
            List.Add(New SumGroup(Puzzle.Nonets(6), Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(7), Puzzle.Nonets(8), True))
        End If

        ' Triples and quadruples continue inward from the same four edges, so row 4 and column 4
        ' never appear in any group.
        List.Add(New SumGroup(Puzzle.Rows(0), Puzzle.Rows(1), Puzzle.Rows(2), False))
        List.Add(New SumGroup(Puzzle.Rows(6), Puzzle.Rows(7), Puzzle.Rows(8), False))
        List.Add(New SumGroup(Puzzle.Columns(0), Puzzle.Columns(1), Puzzle.Columns(2), False))
        List.Add(New SumGroup(Puzzle.Columns(6), Puzzle.Columns(7), Puzzle.Columns(8), False))
        List.Add(New SumGroup(Puzzle.Rows(0), Puzzle.Rows(1), Puzzle.Rows(2), Puzzle.Rows(3), False))
        List.Add(New SumGroup(Puzzle.Rows(5), Puzzle.Rows(6), Puzzle.Rows(7), Puzzle.Rows(8), False))
        List.Add(New SumGroup(Puzzle.Columns(0), Puzzle.Columns(1), Puzzle.Columns(2), Puzzle.Columns(3), False))
        List.Add(New SumGroup(Puzzle.Columns(5), Puzzle.Columns(6), Puzzle.Columns(7), Puzzle.Columns(8), False))
        If Puzzle.UseNonets Then
            ' Each set of three nonets is the union of two pairs above that share a nonet; for
            ' example, 0-1 and 0-3 give 0, 1 and 3.
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(1), Puzzle.Nonets(3), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), Puzzle.Nonets(2), Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(3), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(4), Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(1), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), Puzzle.Nonets(2), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(6), Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(6), Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(7), Puzzle.Nonets(8), True))
            List.Add(New SumGroup(Puzzle.Nonets(5), Puzzle.Nonets(7), Puzzle.Nonets(8), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(4), Puzzle.Nonets(6), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(5), Puzzle.Nonets(8), True))
            ' Each set of four is the union of two listed pairs with no nonet in common, for
            ' example 0-1 with 3-4.
            List.Add(New SumGroup(Puzzle.Nonets(0), Puzzle.Nonets(1), Puzzle.Nonets(3), Puzzle.Nonets(4), True))
            List.Add(New SumGroup(Puzzle.Nonets(1), Puzzle.Nonets(2), Puzzle.Nonets(4), Puzzle.Nonets(5), True))
            List.Add(New SumGroup(Puzzle.Nonets(3), Puzzle.Nonets(4), Puzzle.Nonets(6), Puzzle.Nonets(7), True))
            List.Add(New SumGroup(Puzzle.Nonets(4), Puzzle.Nonets(5), Puzzle.Nonets(7), Puzzle.Nonets(8), True))
        End If

    End Sub

#End Region

End Class
