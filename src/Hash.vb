''' <summary>
''' Precomputes one shared Hash for each of the 512 subsets of positions 0 to 8, keyed by the 9-bit
''' number whose bit i marks position i. Initialize must run before any lookup. It fills the masks
''' first, since every Hash constructor reads them, and then builds Item in ascending order, so each
''' set's one-smaller neighbours already exist. Each Hash links itself into those neighbours, so Add
''' and Subtract step between table entries, and And, Or and Complement map bitwise results back
''' onto the table.
''' </summary>
Public Class Hashes
  Public Sub New()
  End Sub
  Public Const UpperBound As Integer = 8
  Public Const Maximum As Integer = 511
  Public Shared IndexMaskOn(UpperBound) As Integer
  Public Shared IndexMaskOff(UpperBound) As Integer
  Public Shared Item(Maximum) As Hash
  Public Shared Sub Initialize()
    Dim i As Integer
    For i = 0 To UpperBound
      IndexMaskOn(i) = 1 << i
      ' All nine bits except i, e.g. i = 3 gives 511 - 8 = 503.
      IndexMaskOff(i) = Maximum - IndexMaskOn(i)
    Next

    For i = 0 To Maximum
      Item(i) = New Hash(i)
    Next
  End Sub
End Class

Public Class Hash
  Implements System.Collections.IEnumerable

  Public Index As Integer
  Public Members() As Integer
  Public Contains(Hashes.UpperBound) As Boolean
  Public Subtract(Hashes.UpperBound) As Hash
  Public Add(Hashes.UpperBound) As Hash
  Public IndexOf(Hashes.UpperBound) As Integer
  Public Count As Integer
  Public Groups As Integer
  Public Value As Integer
  Public Digit As Integer
  Public Number As Integer
  Public ValueString As String
  Public CandidateString As String

  Public Sub New(ByVal SumOfValues As Integer)
    Me.Index = SumOfValues
    Me.Count = 0
    For i As Integer = Hashes.UpperBound To 0 Step -1
      If SumOfValues >= Hashes.IndexMaskOn(i) Then
        Me.Contains(i) = True
        Me.Count += 1
        SumOfValues -= Hashes.IndexMaskOn(i)
      Else
        Me.Contains(i) = False
        Me.IndexOf(i) = -1
      End If
    Next

    ' Members is an empty array for the empty set.
    ReDim Me.Members(Me.Count - 1)

    Groups = 0
    ' Counts how many of the bit triples 0-2, 3-5 and 6-8 hold a member, e.g. index 13 (bits 0, 2,
    ' 3) gives 2.
    If (Index And 7) > 0 Then Groups += 1
    If (Index And 56) > 0 Then Groups += 1
    If (Index And 448) > 0 Then Groups += 1

    Me.Count = 0

    Me.ValueString = String.Empty
    Me.CandidateString = String.Empty
    For i As Integer = 0 To Hashes.UpperBound
      If Me.Contains(i) Then
        Me.IndexOf(i) = Me.Count
        Me.Members(Me.Count) = i
        Me.Count += 1
        If ValueString.Length > 0 Then
          ValueString += ","
        End If
        Me.ValueString += CStr(i + 1)
        Me.CandidateString += CStr(i + 1)
        ' The smaller set was built earlier, so this sets its Add(i) back to this set; Add for
        ' absent bits is filled in later, in the same way, by the larger set.
        Me.Subtract(i) = Hashes.Item(Me.Index - Hashes.IndexMaskOn(i))
        Me.Subtract(i).Add(i) = Me
        Me.Add(i) = Me
      Else
        Me.Subtract(i) = Me
      End If
    Next

    ' E.g. index 13 gives ValueString "{1,3,4}" and CandidateString "134", with members shown
    ' one-based.
    Me.ValueString = "{" & ValueString & "}"

    If Me.Count = 1 Then
      Me.Value = Members(0)
      Me.Digit = Me.Value + 1
      Me.Number = Me.Value + 1
    Else
      Me.Value = -1
      Me.Digit = 0
      Me.Number = 0
    End If
  End Sub

  Public Function Complement() As Hash
    Return Hashes.Item(Hashes.Maximum - Me.Index)
  End Function
  Public Function [And](ByVal hs As Hash) As Hash
    Return Hashes.Item(Me.Index And hs.Index)
  End Function
  Public Function [Or](ByVal hs As Hash) As Hash
    Return Hashes.Item(Me.Index Or hs.Index)
  End Function

  Public ReadOnly Property Description() As String
    Get
      Return Me.Index & " = " & Me.ValueString
    End Get
  End Property

  Public Overloads Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return Me.Members.GetEnumerator
  End Function
End Class
