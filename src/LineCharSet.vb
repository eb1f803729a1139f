''' <summary>
''' Maps each combination of line arms meeting at a character position to the text character that
''' draws it. SetChar and GetChar turn the top, left, right and bottom flags into a slot of the
''' 16-entry Data table with weights 1, 2, 4 and 8, so both must keep the same weights. The
''' constructor fills the table in one of four styles: posh wins over chique, and chique over nice.
''' The corner and side properties read fixed slots.
''' </summary>
Public Class LineCharSet
  Private Data(15) As Char
  Public Sub New(ByVal nice As Boolean, ByVal chique As Boolean, ByVal posh As Boolean)
    ' No arm or a single arm maps to a space in every style.
    SetChar(False, False, False, False, " "c)
    SetChar(True, False, False, False, " "c)
    SetChar(False, True, False, False, " "c)
    SetChar(False, False, True, False, " "c)
    SetChar(False, False, False, True, " "c)
    If posh Then
      SetChar(True, False, False, True, "║"c)
      SetChar(True, True, False, False, "╝"c)
      SetChar(True, False, True, False, "╚"c)
      SetChar(False, True, True, False, "═"c)
      SetChar(False, True, False, True, "╗"c)
      SetChar(False, False, True, True, "╔"c)
      SetChar(True, True, False, True, "╣"c)
      SetChar(True, False, True, True, "╠"c)
      SetChar(True, True, True, False, "╩"c)
      SetChar(False, True, True, True, "╦"c)
      SetChar(True, True, True, True, "╬"c)
    ElseIf chique Then
      SetChar(True, False, False, True, "│"c)
      SetChar(True, True, False, False, "┘"c)
      SetChar(True, False, True, False, "└"c)
      SetChar(False, True, True, False, "─"c)
      SetChar(False, True, False, True, "┐"c)
      SetChar(False, False, True, True, "┌"c)
      SetChar(True, True, False, True, "┤"c)
      SetChar(True, False, True, True, "├"c)
      SetChar(True, True, True, False, "┴"c)
      SetChar(False, True, True, True, "┬"c)
      SetChar(True, True, True, True, "┼"c)
    ElseIf nice Then
      ' A junction with a top arm but no bottom arm is an apostrophe, bottom but no top is a
      ' period, and both together are a colon, or a plus with both side arms.
      SetChar(True, False, False, True, "|"c)
      SetChar(True, True, False, False, "'"c)
      SetChar(True, False, True, False, "'"c)
      SetChar(False, True, True, False, "-"c)
      SetChar(False, True, False, True, "."c)
      SetChar(False, False, True, True, "."c)
      SetChar(True, True, False, True, ":"c)
      SetChar(True, False, True, True, ":"c)
      SetChar(True, True, True, False, "'"c)
      SetChar(False, True, True, True, "."c)
      SetChar(True, True, True, True, "+"c)
    Else
      ' Every junction and corner is a plus in this style.
      SetChar(True, False, False, True, "|"c)
      SetChar(True, True, False, False, "+"c)
      SetChar(True, False, True, False, "+"c)
      SetChar(False, True, True, False, "-"c)
      SetChar(False, True, False, True, "+"c)
      SetChar(False, False, True, True, "+"c)
      SetChar(True, True, False, True, "+"c)
      SetChar(True, False, True, True, "+"c)
      SetChar(True, True, True, False, "+"c)
      SetChar(False, True, True, True, "+"c)
      SetChar(True, True, True, True, "+"c)
    End If
  End Sub
  Private Sub SetChar(ByVal T As Boolean, ByVal L As Boolean, ByVal R As Boolean, ByVal B As Boolean, ByVal C As Char)
    Dim ix As Integer = 0
    If T Then ix += 1
    If L Then ix += 2
    If R Then ix += 4
    If B Then ix += 8
    Data(ix) = C
  End Sub
  Public Function GetChar(ByVal T As Boolean, ByVal L As Boolean, ByVal R As Boolean, ByVal B As Boolean) As Char
    Dim ix As Integer = 0
    If T Then ix += 1
    If L Then ix += 2
    If R Then ix += 4
    If B Then ix += 8
    Return Data(ix)
  End Function

  Public ReadOnly Property HorizontalSide() As Char
    Get
      ' Slot 6 is left plus right; VerticalSide's 9 is top plus bottom.
      Return Data(6)
    End Get
  End Property
  Public ReadOnly Property VerticalSide() As Char
    Get
      Return Data(9)
    End Get
  End Property
  Public ReadOnly Property BottomLeft() As Char
    Get
      ' Slot 5 is top plus right, the arms of a bottom-left corner; BottomRight's 3 is top plus
      ' left, TopLeft's 12 is right plus bottom, and TopRight's 10 is left plus bottom.
      Return Data(5)
    End Get
  End Property
  Public ReadOnly Property BottomRight() As Char
    Get
      Return Data(3)
    End Get
  End Property
  Public ReadOnly Property TopLeft() As Char
    Get
      Return Data(12)
    End Get
  End Property
  Public ReadOnly Property TopRight() As Char
    Get
      Return Data(10)
    End Get
  End Property
End Class
