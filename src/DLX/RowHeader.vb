Namespace DLX
''' <summary>
''' Row of the exact-cover matrix: one choice that covers a set of columns, with its nodes linked in
''' a ring that starts at FirstNode. The three constructors make a cage row (Candidates filled
''' later), a word row, or a single cell-digit row, and set the display Name. Disable and Enable
''' take the row's nodes out of their columns and put them back.
''' </summary>
Public Class RowHeader

#Region " Declarations "

  Public Candidates As Candidate()
  Public FirstNode As Node
  Public CellIndex As Integer
  Public Digit As Integer
  ' Every row is linked into its columns when built, so it starts enabled.
  Public Enabled As Boolean = True
  Public RandomID As Integer
  Public IsCage As Boolean
  Public IsWord As Boolean
  Private Name As String = Nothing

#End Region

#Region " Constructors "

  Public Sub New(ByVal size As Integer)
    Candidates = New Candidate(size - 1) {}
    IsCage = True
  End Sub

  Public Sub New(ByVal wc As WordCage, ByVal wd As Word)
    Candidates = New Candidate(wd.Length - 1) {}
    IsWord = True
    Name = wc.Name & "='" & wd.Text & "' ("
    For i As Integer = 0 To wd.Length - 1
      Name &= wd.Digits(i)
    Next
    Name &= ")"
  End Sub

  Public Sub New(ByVal index As Integer, ByVal d As Integer)
    Me.CellIndex = index
    Me.Digit = d
    Me.FirstNode = Nothing
    Me.Enabled = True
    Me.IsCage = False
    ' Row and column are 1-based: index 40 with digit 5 gives R5C5D5.
    Me.Name = "R" & (index \ 9 + 1).ToString & "C" & (index Mod 9 + 1).ToString & "D" & Digit.ToString
  End Sub

#End Region

#Region " Methods "
  Public Sub SetCageName()
    ' Needs Candidates(0) filled first. The name lists the digits in cell order.
    Name = Candidates(0).Cell.Cage.ShortName & " = [" & Candidates(0).Digit.ToString
    For i As Integer = 1 To Candidates.Length - 1
      Name &= "," & Candidates(i).Digit.ToString
    Next
    Name &= "]"
  End Sub

  Public Sub Add(ByVal node As Node)
    If Me.FirstNode Is Nothing Then
      Me.FirstNode = node
    Else
      ' Each later node goes just right of FirstNode, so adding A, B, C gives the ring A, C, B.
      node.Right = Me.FirstNode.Right
      node.Left = Me.FirstNode
      node.Right.Left = node
      Me.FirstNode.Right = node
    End If
  End Sub

  Public Sub Disable()
    If Me.Enabled Then
      Me.Enabled = False
      Dim nd As Node = Me.FirstNode
      Do
        ' Unlinks the node vertically only. It keeps its Left/Right links, so the walk round the
        ' row still works, and its Up/Down now point to itself.
        nd.Down.Up = nd.Up
        nd.Up.Down = nd.Down
        nd.Down = nd
        nd.Up = nd
        nd.Hidden = True
        nd.Header.Decrement()
        nd = nd.Right
      Loop Until nd Is Me.FirstNode
    End If
  End Sub

  Public Sub Enable()
    If Not Me.Enabled Then
      Dim nd As Node = Me.FirstNode
      Do
        ' Walks leftwards, the reverse of Disable. Each node is reinserted directly under its
        ' header rather than at its old place, since Disable dropped its vertical neighbours.
        nd = nd.Left
        nd.Up = nd.Header
        nd.Down = nd.Header.Down
        nd.Header.Down.Up = nd
        nd.Header.Down = nd
        nd.Hidden = False
        nd.Header.Increment()
      Loop Until nd Is Me.FirstNode
      Me.Enabled = True
    End If
  End Sub
#End Region

End Class
End Namespace
