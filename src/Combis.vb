Imports Microsoft.VisualBasic
''' <summary>
''' Builds a shared table of digit-combination sets indexed by size (how many digits) and sum. The
''' constructor creates a Combi for each strictly increasing run of distinct digits 1 to 9 and
''' passes itself to each one. It then fills CanContainLoose for sizes 2 to 4 by trying every digit
''' tuple, repeats allowed. Finally it gives every (size, sum) slot still empty its own CombiSet.
''' AddCombi files a combination into its slot and tracks the largest alternative count per size,
''' and Set reads the table.
''' </summary>
Public Class Combis
  Private Shared Sets(9, 45) As CombiSet
  Private Shared MaxSize(9) As Integer
  ''' <summary>
  ''' Smallest sum of n distinct digits is the first n digits added: size 3 gives 1+2+3 = 6.
  ''' </summary>
  Public Shared MinForSize As Integer() = New Integer() {0, 1, 3, 6, 10, 15, 21, 28, 36, 45}
  ''' <summary>
  ''' Largest sum of n distinct digits is the top n digits added: size 3 gives 7+8+9 = 24.
  ''' </summary>
  Public Shared MaxForSize As Integer() = New Integer() {0, 9, 17, 24, 30, 35, 39, 42, 44, 45}

  Public Sub New()
    Dim c As Combi
    ' Each inner loop starts one above the digit before it, so every non-empty subset of 1 to 9 is
    ' built once, in ascending order, 511 in all.
    For i1 As Integer = 1 To 9
      c = New Combi(Me, i1)
      For i2 As Integer = i1 + 1 To 9
        c = New Combi(Me, i1, i2)
        For i3 As Integer = i2 + 1 To 9
          c = New Combi(Me, i1, i2, i3)
          For i4 As Integer = i3 + 1 To 9
            c = New Combi(Me, i1, i2, i3, i4)
            For i5 As Integer = i4 + 1 To 9
              c = New Combi(Me, i1, i2, i3, i4, i5)
              For i6 As Integer = i5 + 1 To 9
                c = New Combi(Me, i1, i2, i3, i4, i5, i6)
                For i7 As Integer = i6 + 1 To 9
                  c = New Combi(Me, i1, i2, i3, i4, i5, i6, i7)
                  For i8 As Integer = i7 + 1 To 9
                    c = New Combi(Me, i1, i2, i3, i4, i5, i6, i7, i8)
                    For i9 As Integer = i8 + 1 To 9
                      c = New Combi(Me, i1, i2, i3, i4, i5, i6, i7, i8, i9)
                    Next
                  Next
                Next
              Next
            Next
          Next
        Next
      Next
    Next

    ' Repeats are allowed here, so at size 2 the sum 2 marks digit 1 through 1+1, and the sum 3
    ' marks 1 and 2 through both 1+2 and 2+1.
    For i1 As Integer = 1 To 9
      For i2 As Integer = 1 To 9
        If Sets(2, i1 + i2) Is Nothing Then Sets(2, i1 + i2) = New CombiSet(2, i1 + i2)
        Sets(2, i1 + i2).CanContainLoose(i1) = True
        Sets(2, i1 + i2).CanContainLoose(i2) = True
        For i3 As Integer = 1 To 9
          If Sets(3, i1 + i2 + i3) Is Nothing Then Sets(3, i1 + i2 + i3) = New CombiSet(3, i1 + i2 + i3)
          Sets(3, i1 + i2 + i3).CanContainLoose(i1) = True
          Sets(3, i1 + i2 + i3).CanContainLoose(i2) = True
          Sets(3, i1 + i2 + i3).CanContainLoose(i3) = True
          For i4 As Integer = 1 To 9
            If Sets(4, i1 + i2 + i3 + i4) Is Nothing Then Sets(4, i1 + i2 + i3 + i4) = New CombiSet(4, i1 + i2 + i3 + i4)
            Sets(4, i1 + i2 + i3 + i4).CanContainLoose(i1) = True
            Sets(4, i1 + i2 + i3 + i4).CanContainLoose(i2) = True
            Sets(4, i1 + i2 + i3 + i4).CanContainLoose(i3) = True
            Sets(4, i1 + i2 + i3 + i4).CanContainLoose(i4) = True
          Next
        Next
      Next
    Next

    ' Any slot still Nothing gets an empty set, so Set finds an object for every size 1 to 9 and
    ' sum 1 to 45, possibly with zero alternatives.
    For s As Integer = 0 To 9
      For i As Integer = 0 To 45
        If Sets(s, i) Is Nothing Then Sets(s, i) = New CombiSet(s, i)
      Next
    Next

  End Sub

  Public Shared Function [Set](ByVal size As Integer, ByVal sum As Integer) As CombiSet
    ' And evaluates all four range tests, and AndAlso only indexes the array once they pass, so a
    ' size outside 1 to 9 or a sum outside 1 to 45 throws.
    If size > 0 And size < 10 And sum > 0 And sum <= 45 AndAlso Sets(size, sum) IsNot Nothing Then
      Return Sets(size, sum)
    Else
      Throw New Exception("No combi for size " & size.ToString & " and sum " & sum.ToString)
    End If
  End Function
  Public Sub AddCombi(ByVal c As Combi, ByVal max As Integer)
    If Sets(c.Size, c.Sum) Is Nothing Then
      Sets(c.Size, c.Sum) = New CombiSet(c, max)
    Else
      Sets(c.Size, c.Sum).Add(c)
    End If
    ' Reads c.Parent, which Add sets to the slot's set just above.
    If c.Parent.Alternatives > MaxSize(c.Size) Then
      MaxSize(c.Size) = c.Parent.Alternatives
    End If
  End Sub


End Class
