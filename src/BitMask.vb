' Holds a set of the 81 cells of a 9×9 grid, numbered row by row as in the table below, as three
' 27-bit Integers with three rows of nine cells each. Initialize fills shared tables that map a
' cell index to its word and bit, so it must run before indexing or Count. Or, And, Xor, GetCopy
' and GetComplement return a new mask, while CopyFrom, CopyTo, the With methods and Complement
' change an existing one. The nested Enumerator yields the index of each set cell, one row at a
' time from the first row.
Option Explicit
Option Strict

'|0 |1 |2 |3 |4 |5 |6 |7 |8 |
'|9 |10|11|12|13|14|15|16|17|
'|18|19|20|21|22|23|24|25|26|
'|27|28|29|30|31|32|33|34|35|
'|36|37|38|39|40|41|42|43|44|
'|45|46|47|48|49|50|51|52|53|
'|54|55|56|57|58|59|60|61|62|
'|63|64|65|66|67|68|69|70|71|
'|72|73|74|75|76|77|78|79|80|
'     000000001111111112222222
'     012345678901234567890123

Public Class BitMask
  Implements IEnumerable

  ''' <summary>
  ''' Mask of the nine bits of one row inside a word; the enumerator uses it to cut out a single
  ''' row.
  ''' </summary>
  Private Const FullHouse As Integer = 511 '2 ^ 9 - 1
  Private Const Shift1 As Integer = 9
  Private Const Shift2 As Integer = 18
  ''' <summary>
  ''' All 27 bits of one word set, that is three full rows; filling and complementing use it so the
  ''' unused high bits stay zero.
  ''' </summary>
  Private Const MaxValue As Integer = 134217727 '2 ^ 27 - 1

  ''' <summary>
  ''' Lookup tables indexed by cell 0 to 80: word number, bit position in that word, the single-bit
  ''' mask, and its inverse limited to 27 bits.
  ''' </summary>
  Private Shared IndexOf(80) As Integer
  Private Shared ShiftOf(80) As Integer
  Private Shared BitOn(80) As Integer
  Private Shared BitOff(80) As Integer

  ''' <summary>
  ''' Word 0 holds cells 0 to 26, word 1 cells 27 to 53, word 2 cells 54 to 80.
  ''' </summary>
  Private Bits(2) As Integer

  Public Shared Sub Initialize() 'fill shared arrays
    Dim i As Integer
    ' Each pass fills the same bit position in all three words; for example cell 30 gets IndexOf
    ' 1, ShiftOf 3 and BitOn 8.
    For i = 0 To 26
      IndexOf(i) = 0
      IndexOf(i + 27) = 1
      IndexOf(i + 54) = 2
      ShiftOf(i) = i
      ShiftOf(i + 27) = i
      ShiftOf(i + 54) = i
      BitOn(i) = 1 << i
      BitOn(i + 27) = 1 << i
      BitOn(i + 54) = 1 << i
      ' Xor with MaxValue clears only bit i, so Anding with BitOff keeps the other 26 bits of the
      ' word.
      BitOff(i) = MaxValue Xor 1 << i
      BitOff(i + 27) = MaxValue Xor 1 << i
      BitOff(i + 54) = MaxValue Xor 1 << i
    Next
  End Sub

  Public Sub New()
    Bits(0) = 0
    Bits(1) = 0
    Bits(2) = 0
  End Sub

  Public Sub New(ByVal value As Boolean)
    SetAll(value)
  End Sub

  ''' <summary>
  ''' The index must lie in 0 to 80, since any other value is outside the lookup tables and raises
  ''' an error.
  ''' </summary>
  Default Public Property Bit(ByVal index As Integer) As Boolean
    Get
      ' No bit above 26 is used, so a set bit always makes the And result positive.
      Return ((Bits(IndexOf(index)) And BitOn(index)) > 0)
    End Get
    Set(ByVal value As Boolean)
      If value Then
        Bits(IndexOf(index)) = Bits(IndexOf(index)) Or BitOn(index)
      Else
        Bits(IndexOf(index)) = Bits(IndexOf(index)) And BitOff(index)
      End If
    End Set
  End Property

  Public Sub SetAll(ByVal value As Boolean)
    If value Then
      Bits(0) = MaxValue
      Bits(1) = MaxValue
      Bits(2) = MaxValue
    Else
      Bits(0) = 0
      Bits(1) = 0
      Bits(2) = 0
    End If
  End Sub

  ''' <summary>
  ''' Builds a new mask and leaves both this mask and bm unchanged.
  ''' </summary>
  Public Function [Or](ByVal bm As BitMask) As BitMask
    Dim NewBM As New BitMask
    NewBM.Bits(0) = Bits(0) Or bm.Bits(0)
    NewBM.Bits(1) = Bits(1) Or bm.Bits(1)
    NewBM.Bits(2) = Bits(2) Or bm.Bits(2)
    Return NewBM
  End Function

  Public Function [And](ByVal bm As BitMask) As BitMask
    Dim NewBM As New BitMask
    NewBM.Bits(0) = Bits(0) And bm.Bits(0)
    NewBM.Bits(1) = Bits(1) And bm.Bits(1)
    NewBM.Bits(2) = Bits(2) And bm.Bits(2)
    Return NewBM
  End Function

  Public Function [Xor](ByVal bm As BitMask) As BitMask
    Dim NewBM As New BitMask
    NewBM.Bits(0) = Bits(0) Xor bm.Bits(0)
    NewBM.Bits(1) = Bits(1) Xor bm.Bits(1)
    NewBM.Bits(2) = Bits(2) Xor bm.Bits(2)
    Return NewBM
  End Function

  Public Function GetCopy() As BitMask
    Dim NewBM As New BitMask
    NewBM.Bits(0) = Bits(0)
    NewBM.Bits(1) = Bits(1)
    NewBM.Bits(2) = Bits(2)
    Return NewBM
  End Function

  ''' <summary>
  ''' Flips every one of the 81 cells in a new mask.
  ''' </summary>
  Public Function GetComplement() As BitMask
    Dim NewBM As New BitMask
    NewBM.Bits(0) = Bits(0) Xor MaxValue
    NewBM.Bits(1) = Bits(1) Xor MaxValue
    NewBM.Bits(2) = Bits(2) Xor MaxValue
    Return NewBM
  End Function

  'Will speed up Solver
  Public Sub CopyFrom(ByVal Source As BitMask)
    Bits(0) = Source.Bits(0)
    Bits(1) = Source.Bits(1)
    Bits(2) = Source.Bits(2)
  End Sub

  'Will speed up Solver
  Public Sub CopyTo(ByVal Target As BitMask)
    Target.Bits(0) = Bits(0)
    Target.Bits(1) = Bits(1)
    Target.Bits(2) = Bits(2)
  End Sub

  'Will speed up Solver
  Public Sub OrWith(ByVal bm As BitMask)
    ' Unlike Or, this changes this mask itself and creates no new object.
    Bits(0) = Bits(0) Or bm.Bits(0)
    Bits(1) = Bits(1) Or bm.Bits(1)
    Bits(2) = Bits(2) Or bm.Bits(2)
  End Sub

  'Will speed up Solver
  Public Sub AndWith(ByVal bm As BitMask)
    Bits(0) = Bits(0) And bm.Bits(0)
    Bits(1) = Bits(1) And bm.Bits(1)
    Bits(2) = Bits(2) And bm.Bits(2)
  End Sub

  'Will speed up Solver
  Public Sub XorWith(ByVal bm As BitMask)
    Bits(0) = Bits(0) Xor bm.Bits(0)
    Bits(1) = Bits(1) Xor bm.Bits(1)
    Bits(2) = Bits(2) Xor bm.Bits(2)
  End Sub

  'Will speed up Solver
  Public Sub Complement()
    Bits(0) = Bits(0) Xor MaxValue
    Bits(1) = Bits(1) Xor MaxValue
    Bits(2) = Bits(2) Xor MaxValue
  End Sub

  ''' <summary>
  ''' True when no cell is set in both masks, the opposite of Overlaps; it stops at the first word
  ''' that shares a bit.
  ''' </summary>
  Public Function Allows(ByVal bm As BitMask) As Boolean
    If (Bits(0) And bm.Bits(0)) > 0 Then Return False
    If (Bits(1) And bm.Bits(1)) > 0 Then Return False
    Return (Bits(2) And bm.Bits(2)) = 0
  End Function

  Public Function Overlaps(ByVal bm As BitMask) As Boolean
    If (Bits(0) And bm.Bits(0)) > 0 Then Return True
    If (Bits(1) And bm.Bits(1)) > 0 Then Return True
    Return (Bits(2) And bm.Bits(2)) > 0
  End Function

  Public Function Equals(ByVal bm As BitMask) As Boolean
    If Me.Bits(0) <> bm.Bits(0) Then Return False
    If Me.Bits(1) <> bm.Bits(1) Then Return False
    Return Me.Bits(2) = bm.Bits(2)
  End Function

  Public ReadOnly Property IsEmpty() As Boolean
    Get
      Return (Bits(0) = 0 And Bits(1) = 0 And Bits(2) = 0)
    End Get
  End Property

  ''' <summary>
  ''' Tests all 27 bits of each non-zero word through BitOn, so it relies on Initialize.
  ''' </summary>
  Public ReadOnly Property Count() As Integer
    Get
      Dim c As Integer = 0
      Dim i As Integer

      For i = 0 To 2
        If Bits(i) > 0 Then
          Dim j As Integer
          For j = 0 To 26
            If (Bits(i) And BitOn(j)) > 0 Then
              c += 1
            End If
          Next
        End If
      Next
      Return c
    End Get
  End Property

  'iEnumerable enables foreach(int idx in bm)
  Public Function GetEnumerator() As IEnumerator _
    Implements IEnumerable.GetEnumerator
    ' The enumerator receives copies of the three words, so changes to this mask do not affect a
    ' loop already running.
    Return New Enumerator(Bits(0), Bits(1), Bits(2))
  End Function

  ''' <summary>
  ''' Section picks the word, Slice the row inside it, RowMask holds that row's nine bits, and
  ''' MemberIndex steps through the positions Hashes.Item lists for that row mask.
  ''' </summary>
  Public Class Enumerator
    Implements IEnumerator

    Private Bits(2) As Integer 'fixed array with three elements
    Private Section As Integer = -1
    ''' <summary>
    ''' Section -1 with Slice 2 makes the first row step roll over into word 0, row 0.
    ''' </summary>
    Private Slice As Integer = 2
    Private RowMask As Integer = 0
    Private MemberIndex As Integer = 8 'preset for first MoveNext
    Private RowOffset As Integer
    Private CellIndex As Integer

    Public Sub New(ByVal b0 As Integer, ByVal b1 As Integer, ByVal b2 As Integer)
      Bits(0) = b0
      Bits(1) = b1
      Bits(2) = b2
    End Sub

    ReadOnly Property Current() As Object Implements IEnumerator.Current
      Get
        Return CellIndex
      End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
      ' While the current row still has members, only MemberIndex advances and no row search
      ' happens.
      MemberIndex += 1
      If MemberIndex >= Hashes.Item(RowMask).Count Then 'no members left?
        Do
          Slice += 1 'next row
          If Slice > 2 Then 'end of section?
            Do
              ' Words that are zero are skipped whole; after word 2 the walk ends.
              If Section = 2 Then 'end of BitMask?
                Return False
              End If
              Section += 1 'next section
            Loop Until Bits(Section) > 0
            Slice = 0
          End If
          ' Shifting by Slice * 9 brings the wanted row to the low bits; a row with no set cell
          ' loops on to the next row.
          RowMask = (Bits(Section) >> (Slice * 9)) And FullHouse
        Loop Until RowMask > 0
        ' For example, word 1, row 2 gives (3 + 2) * 9 = 45, the first cell of grid row 5.
        RowOffset = (Section * 3 + Slice) * 9
        MemberIndex = 0
      End If
      ' The cell index is the row's first cell plus a position from that row's member list.
      CellIndex = RowOffset + Hashes.Item(RowMask).Members(MemberIndex)
      Return True
    End Function

    ''' <summary>
    ''' Restores the field starting values so that the next MoveNext begins again from the first
    ''' row.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
      Section = -1
      Slice = 2
      RowMask = 0
      MemberIndex = 8
    End Sub

  End Class

End Class
