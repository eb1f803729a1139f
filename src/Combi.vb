''' <summary>
''' Holds one group of one to nine digits together with their total, a lookup of which digit values
''' occur, and a table of every ordering of the digits by position. Each constructor takes a Combis
''' plus the digits and fills Size, Max, Sum, Digits and Contains. It then passes itself to
''' Combis.AddCombi with a fixed integer that depends on the size. Only after that call does it
''' build PermutationCount and Configurations, so during AddCombi the table is still Nothing and the
''' count is 0. For three or more digits the orderings come from nested loops, one per position,
''' which share a single used-position array.
''' </summary>
Public Class Combi
    ''' <summary>
    ''' Number of digits, from 1 to 9. It sets the width of each Configurations row, and Size
    ''' factorial is the number of rows.
    ''' </summary>
    Public Size As Integer
    ''' <summary>
    ''' Highest zero-based index into Digits, always Size - 1. VB array declarations take upper
    ''' bounds, so Max goes straight into ReDim and serves as the loop limit; Size 3 gives Max 2 and
    ''' indices 0 to 2.
    ''' </summary>
    Public Max As Integer
    ''' <summary>
    ''' Total of all digits, e.g. 2, 5 and 9 give 16. It is computed once from the parameters and
    ''' does not follow later changes to Digits.
    ''' </summary>
    Public Sum As Integer
    ''' <summary>
    ''' Digits in the order they were passed. The permutation loops choose positions in this array,
    ''' not values, so equal digits passed in would give identical rows while the row count stays
    ''' Size factorial.
    ''' </summary>
    Public Digits() As Integer
    ''' <summary>
    ''' Indexed by digit value with upper bound 9, so slots 0 through 9 exist. Each passed digit
    ''' sets its slot and every other slot stays False. A digit outside 0 to 9 throws
    ''' IndexOutOfRangeException in the constructor, before AddCombi is reached.
    ''' </summary>
    Public Contains(9) As Boolean
    Public Parent As CombiSet
    ''' <summary>
    ''' Number of filled rows in Configurations, which is Size factorial once a constructor returns:
    ''' 6 for three digits, 362880 for nine. It is also the next row to write while the loops run.
    ''' </summary>
    Public PermutationCount As Integer
    ''' <summary>
    ''' Row r, column c holds the digit at position c in the r-th ordering. The table has
    ''' PermutationCount rows and Size columns, and ReDim sets both bounds as upper bounds.
    ''' </summary>
    Public Configurations(,) As Integer

    ''' <summary>
    ''' One digit has exactly one ordering, the digit itself, so the single-cell table is written
    ''' directly without loops.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer)
        Me.Size = 1
        Me.Max = Me.Size - 1
        Me.Sum = D1
        Me.Digits = New Integer() {D1}
        Me.Contains(D1) = True

        c.AddCombi(Me, 1)

        Me.PermutationCount = 1
        ' Upper bounds (0, 0) give one row of one column.
        ReDim Me.Configurations(0, 0)
        Me.Configurations(0, 0) = D1
    End Sub

    ''' <summary>
    ''' With two digits the two orderings are written out by hand: the passed order in row 0 and the
    ''' swapped order in row 1. For example, 3 and 8 give rows (3, 8) and (8, 3).
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer)
        Me.Size = 2
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2
        Me.Digits = New Integer() {D1, D2}
        Me.Contains(D1) = True
        Me.Contains(D2) = True

        c.AddCombi(Me, 4)

        Me.PermutationCount = 2
        ' Upper bounds (1, 1) make a 2 by 2 table.
        ReDim Me.Configurations(1, 1)
        Me.Configurations(0, 0) = D1
        Me.Configurations(0, 1) = D2
        Me.Configurations(1, 0) = D2
        Me.Configurations(1, 1) = D1
    End Sub

    ''' <summary>
    ''' With three digits all 3! = 6 orderings are generated, one loop per position. Every larger
    ''' constructor repeats this pattern, one level deeper each time.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer)
        Me.Size = 3
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3
        Me.Digits = New Integer() {D1, D2, D3}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True

        c.AddCombi(Me, 8)

        ' The counter doubles as the write index, so it must start at zero before the loops fill
        ' rows from the top.
        Me.PermutationCount = 0
        ' Upper bound 5 gives the six rows. The row bound is fixed at Size factorial minus one and
        ' must match what the loops produce, or writing row PermutationCount would go past the
        ' end.
        ReDim Me.Configurations(5, Me.Max)
        ' UsedX(i) is True while position i of Digits is taken by an enclosing loop. It tracks
        ' positions, not digit values.
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            ' The outermost loop claims its position without a test, since nothing is taken yet.
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                ' Skips positions already chosen above; with X = 0, Y can only be 1 or 2.
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    ' The innermost loop does not mark its pick because no deeper loop needs to
                    ' see it. With two positions taken, exactly one index passes, so each (X, Y)
                    ' pair writes one row.
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            ' Rows come out in lexicographic order of positions. Digits 4, 7, 9
                            ' give rows 479, 497, 749, 794, 947, 974.
                            Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                            Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                            Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                            ' The increment comes after all three columns are written, so the
                            ' counter only moves past complete rows.
                            Me.PermutationCount += 1
                        End If
                    Next Z
                    ' Clearing the mark lets a later Y or X choose this position again. Without
                    ' the reset, later branches would find no free position and rows would be
                    ' missing.
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With four digits there are 4! = 24 orderings. Every level but the innermost now marks its
    ''' choice before descending.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer, ByVal D4 As Integer)
        Me.Size = 4
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4
        Me.Digits = New Integer() {D1, D2, D3, D4}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True

        c.AddCombi(Me, 12)

        Me.PermutationCount = 0
        ' Upper bound 23 gives the 24 rows.
        ReDim Me.Configurations(23, Me.Max)
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            ' Z must be marked here, unlike in the three-digit case, because loop
                            ' A runs below it and has to skip Z's position.
                            UsedX(Z) = True
                            ' When A runs, X, Y and Z hold three distinct marked positions, so
                            ' exactly one of the four indices passes the test.
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                    Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                    Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                    Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                    Me.PermutationCount += 1
                                End If
                            Next A
                            ' Marks are cleared in the reverse order they were set (Z, then Y,
                            ' then X). This returns UsedX to all False between iterations of X.
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With five digits there are 5! = 120 orderings, stored as 120 rows of five columns.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer _
                   , ByVal D4 As Integer, ByVal D5 As Integer)
        Me.Size = 5
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4 + D5
        Me.Digits = New Integer() {D1, D2, D3, D4, D5}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True
        Me.Contains(D5) = True

        c.AddCombi(Me, 12)

        Me.PermutationCount = 0
        ' Upper bound 119 gives the 120 rows.
        ReDim Me.Configurations(119, Me.Max)
        ' UsedX is local to each constructor call, so no marking state is shared between Combi
        ' objects.
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            UsedX(Z) = True
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    UsedX(A) = True
                                    For B As Integer = 0 To Me.Max
                                        If Not UsedX(B) Then
                                            Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                            Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                            Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                            Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                            Me.Configurations(Me.PermutationCount, 4) = Me.Digits(B)
                                            Me.PermutationCount += 1
                                        End If
                                    Next B
                                    UsedX(A) = False
                                End If
                            Next A
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With six digits there are 720 orderings. Each level takes its lowest free position first, so
    ''' row 0 is the digits in passed order and row 719 is that order fully reversed.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer _
                   , ByVal D4 As Integer, ByVal D5 As Integer, ByVal D6 As Integer)
        Me.Size = 6
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4 + D5 + D6
        Me.Digits = New Integer() {D1, D2, D3, D4, D5, D6}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True
        Me.Contains(D5) = True
        Me.Contains(D6) = True

        c.AddCombi(Me, 8)

        Me.PermutationCount = 0
        ' Upper bound 719 gives the 720 rows.
        ReDim Me.Configurations(719, Me.Max)
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            UsedX(Z) = True
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    UsedX(A) = True
                                    For B As Integer = 0 To Me.Max
                                        If Not UsedX(B) Then
                                            UsedX(B) = True
                                            ' W is the sixth and last position. X, Y, Z, A and B
                                            ' have marked five of the six indices, leaving one for
                                            ' W.
                                            For W As Integer = 0 To Me.Max
                                                If Not UsedX(W) Then
                                                    Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                                    Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                                    Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                                    Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                                    Me.Configurations(Me.PermutationCount, 4) = Me.Digits(B)
                                                    Me.Configurations(Me.PermutationCount, 5) = Me.Digits(W)
                                                    Me.PermutationCount += 1
                                                End If
                                            Next W
                                            UsedX(B) = False
                                        End If
                                    Next B
                                    UsedX(A) = False
                                End If
                            Next A
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With seven digits there are 5040 orderings, so the table holds 5040 × 7 = 35280 integers.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer _
                   , ByVal D4 As Integer, ByVal D5 As Integer, ByVal D6 As Integer _
                   , ByVal D7 As Integer)
        Me.Size = 7
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4 + D5 + D6 + D7
        Me.Digits = New Integer() {D1, D2, D3, D4, D5, D6, D7}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True
        Me.Contains(D5) = True
        Me.Contains(D6) = True
        Me.Contains(D7) = True

        c.AddCombi(Me, 4)

        Me.PermutationCount = 0
        ' Upper bound 5039 gives the 5040 rows.
        ReDim Me.Configurations(5039, Me.Max)
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            UsedX(Z) = True
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    UsedX(A) = True
                                    For B As Integer = 0 To Me.Max
                                        If Not UsedX(B) Then
                                            UsedX(B) = True
                                            For W As Integer = 0 To Me.Max
                                                If Not UsedX(W) Then
                                                    UsedX(W) = True
                                                    For D As Integer = 0 To Me.Max
                                                        If Not UsedX(D) Then
                                                            Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                                            Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                                            Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                                            Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                                            Me.Configurations(Me.PermutationCount, 4) = Me.Digits(B)
                                                            Me.Configurations(Me.PermutationCount, 5) = Me.Digits(W)
                                                            Me.Configurations(Me.PermutationCount, 6) = Me.Digits(D)
                                                            Me.PermutationCount += 1
                                                        End If
                                                    Next D
                                                    UsedX(W) = False
                                                End If
                                            Next W
                                            UsedX(B) = False
                                        End If
                                    Next B
                                    UsedX(A) = False
                                End If
                            Next A
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With eight digits there are 40320 orderings, filling 40320 × 8 = 322560 cells.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer _
                   , ByVal D4 As Integer, ByVal D5 As Integer, ByVal D6 As Integer _
                   , ByVal D7 As Integer, ByVal D8 As Integer)
        Me.Size = 8
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4 + D5 + D6 + D7 + D8
        Me.Digits = New Integer() {D1, D2, D3, D4, D5, D6, D7, D8}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True
        Me.Contains(D5) = True
        Me.Contains(D6) = True
        Me.Contains(D7) = True
        Me.Contains(D8) = True

        c.AddCombi(Me, 1)

        Me.PermutationCount = 0
        ' Upper bound 40319 gives the 40320 rows.
        ReDim Me.Configurations(40319, Me.Max)
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            UsedX(Z) = True
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    UsedX(A) = True
                                    For B As Integer = 0 To Me.Max
                                        If Not UsedX(B) Then
                                            UsedX(B) = True
                                            For W As Integer = 0 To Me.Max
                                                If Not UsedX(W) Then
                                                    UsedX(W) = True
                                                    For D As Integer = 0 To Me.Max
                                                        If Not UsedX(D) Then
                                                            UsedX(D) = True
                                                            For E As Integer = 0 To Me.Max
                                                                If Not UsedX(E) Then
                                                                    Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                                                    Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                                                    Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                                                    Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                                                    Me.Configurations(Me.PermutationCount, 4) = Me.Digits(B)
                                                                    Me.Configurations(Me.PermutationCount, 5) = Me.Digits(W)
                                                                    Me.Configurations(Me.PermutationCount, 6) = Me.Digits(D)
                                                                    Me.Configurations(Me.PermutationCount, 7) = Me.Digits(E)
                                                                    Me.PermutationCount += 1
                                                                End If
                                                            Next E
                                                            UsedX(D) = False
                                                        End If
                                                    Next D
                                                    UsedX(W) = False
                                                End If
                                            Next W
                                            UsedX(B) = False
                                        End If
                                    Next B
                                    UsedX(A) = False
                                End If
                            Next A
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

    ''' <summary>
    ''' With nine digits there are 362880 orderings in a 362880 by 9 table. That is about 3.27
    ''' million integers, roughly 13 MB at four bytes each, all built before the constructor
    ''' returns.
    ''' </summary>
    Public Sub New(ByVal c As Combis, ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer _
                   , ByVal D4 As Integer, ByVal D5 As Integer, ByVal D6 As Integer _
                   , ByVal D7 As Integer, ByVal D8 As Integer, ByVal D9 As Integer)
        Me.Size = 9
        Me.Max = Me.Size - 1
        Me.Sum = D1 + D2 + D3 + D4 + D5 + D6 + D7 + D8 + D9
        Me.Digits = New Integer() {D1, D2, D3, D4, D5, D6, D7, D8, D9}
        Me.Contains(D1) = True
        Me.Contains(D2) = True
        Me.Contains(D3) = True
        Me.Contains(D4) = True
        Me.Contains(D5) = True
        Me.Contains(D6) = True
        Me.Contains(D7) = True
        Me.Contains(D8) = True
        Me.Contains(D9) = True

        c.AddCombi(Me, 1)

        Me.PermutationCount = 0
        ' Upper bound 362879 is 9! - 1.
        ReDim Me.Configurations(362879, Me.Max)
        Dim UsedX(Me.Max) As Boolean
        For X As Integer = 0 To Me.Max
            UsedX(X) = True
            For Y As Integer = 0 To Me.Max
                If Not UsedX(Y) Then
                    UsedX(Y) = True
                    For Z As Integer = 0 To Me.Max
                        If Not UsedX(Z) Then
                            UsedX(Z) = True
                            For A As Integer = 0 To Me.Max
                                If Not UsedX(A) Then
                                    UsedX(A) = True
                                    For B As Integer = 0 To Me.Max
                                        If Not UsedX(B) Then
                                            UsedX(B) = True
                                            For W As Integer = 0 To Me.Max
                                                If Not UsedX(W) Then
                                                    UsedX(W) = True
                                                    For D As Integer = 0 To Me.Max
                                                        If Not UsedX(D) Then
                                                            UsedX(D) = True
                                                            For E As Integer = 0 To Me.Max
                                                                If Not UsedX(E) Then
                                                                    UsedX(E) = True
                                                                    ' Loop variables X, Y, Z, A, B, W, D, E, F fill
                                                                    ' columns 0 through 8 in that order. The column
                                                                    ' index, not the letter, gives the position in the
                                                                    ' ordering.
                                                                    For F As Integer = 0 To Me.Max
                                                                        If Not UsedX(F) Then
                                                                            Me.Configurations(Me.PermutationCount, 0) = Me.Digits(X)
                                                                            Me.Configurations(Me.PermutationCount, 1) = Me.Digits(Y)
                                                                            Me.Configurations(Me.PermutationCount, 2) = Me.Digits(Z)
                                                                            Me.Configurations(Me.PermutationCount, 3) = Me.Digits(A)
                                                                            Me.Configurations(Me.PermutationCount, 4) = Me.Digits(B)
                                                                            Me.Configurations(Me.PermutationCount, 5) = Me.Digits(W)
                                                                            Me.Configurations(Me.PermutationCount, 6) = Me.Digits(D)
                                                                            Me.Configurations(Me.PermutationCount, 7) = Me.Digits(E)
                                                                            Me.Configurations(Me.PermutationCount, 8) = Me.Digits(F)
                                                                            ' After the final increment PermutationCount is
                                                                            ' 362880, one past the last row, so valid rows are 0
                                                                            ' to PermutationCount - 1.
                                                                            Me.PermutationCount += 1
                                                                        End If
                                                                    Next F
                                                                    UsedX(E) = False
                                                                End If
                                                            Next E
                                                            UsedX(D) = False
                                                        End If
                                                    Next D
                                                    UsedX(W) = False
                                                End If
                                            Next W
                                            UsedX(B) = False
                                        End If
                                    Next B
                                    UsedX(A) = False
                                End If
                            Next A
                            UsedX(Z) = False
                        End If
                    Next Z
                    UsedX(Y) = False
                End If
            Next Y
            UsedX(X) = False
        Next X
    End Sub

End Class
