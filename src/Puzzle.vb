' Holds the whole state of a 9×9 killer-sudoku grid: 81 cells, one cage slot per cell, the row,
' column, box, jigsaw and diagonal divisions, and an optional crossword word dictionary. OpenSC
' and OpenPS parse puzzle text in two formats into cages, and SaveToFile and GetSQString write the
' "=", "+", "J" and "D" cell encoding that OpenSC reads back. The toggle and jigsaw methods change
' the enforcement flags on the divisions and then call ConstraintsChanged, which rebuilds
' Divisions, the sum groups and, in play mode, the peer masks and patterns. A puzzle is built with
' PlayMode off, and Reset must be called afterwards to rebuild per-cell and per-cage state, place
' single-cell givens and switch to play mode. Paint, PaintChanged and Print draw the grid from the
' box-line coordinates that the constructor computes once.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Collections
Imports System.Drawing
Imports System.Text
Imports SumoCue.DLX

Public Class Puzzle
  '=================================================================================================================
  'divisions and all instance decide which constraints are applied

  Public ReadOnly Property UseNonets As Boolean
    Get
      ' True when either standard boxes or jigsaw pieces are enforced; ToggleBoxes and
      ' ToggleJigsaws switch one off whenever they switch the other on.
      Return Boxes.Enforce Or Jigsaws.Enforce
    End Get
  End Property

  Public Combis As Combis
  Public Moves As Moves

  ''' <summary>
  ''' The constraint families currently in force, rebuilt by ConstraintsChanged with the nonet
  ''' division (if any) first, then rows, columns and diagonals (if enforced).
  ''' </summary>
  Public Divisions() As Division
  Public Rows As Division
  Public Columns As Division
  Public Boxes As Division
  Public Diagonals As Division
  Public Jigsaws As Division
  Public SumGroups As SumGroups

  Public HasDictionary As Boolean
  ''' <summary>
  ''' Word lists indexed by word length, allocated only for lengths 2 to 9; AddWord keeps each list
  ''' sorted and free of duplicates so BinarySearch works on it.
  ''' </summary>
  Public Dictionary(9) As ArrayList

  ''' <summary>
  ''' Cage n is the cage whose root is cell n: OpenSC puts a "+n" cell into Cages(n), and the save
  ''' routines write "+" followed by the root cell's index.
  ''' </summary>
  Public Cages(80) As Cage
  Public WordCages As WordCages

  Public Patterns As Patterns
  Public ActiveCages As New CageCollection
  Public Cells(80) As Cell
  Public Solver As Solver

  ''' <summary>
  ''' Pixel positions of the four vertical (X) and four horizontal (Y) box lines: the left edges of
  ''' columns 0, 3 and 6 and the right edge of column 8, and likewise for rows.
  ''' </summary>
  Public X(3) As Integer
  Public Y(3) As Integer
  ''' <summary>
  ''' Offset added to every coordinate when printing, so the board sits below the title line that
  ''' Print draws at y = 20.
  ''' </summary>
  Public PoX As Integer = 60
  Public PoY As Integer = 60

  Public Selected As Cell
  Public HasJigsaws As Boolean = False
  Public HasSolution As Boolean = False
  Public HasZeroCages As Boolean = False
  Public HasCages As Boolean = True
  Public HasMultiCellCages As Boolean = True
  Public ThickNonetBorders As Boolean = False

  'settings for play, these are not set in SetupMode
  Public PlayMode As Boolean
  Public ShowSelector As Boolean = True
  Public FilterDigit As Integer 'if not zero then only cells with candidate FilterDigit are highlighted
  Public ShowMarkers As Boolean 'if true then cell displays markers if digit not set
  Public PrintMarkers As Boolean
  Public SelectSum As Integer
  Public DigitsPlaced As Integer

  'settings for use with crosswords
  Public UseCrossWords As Boolean = False
  ''' <summary>
  ''' Letters and LetterKeys run in parallel: entry i of each stands for digit i + 1 when crossword
  ''' letters are shown or typed.
  ''' </summary>
  Public Letters As String = "ABCDEFGHI"
  Public LetterKeys() As Keys = {Keys.A, Keys.B, Keys.C, Keys.D, Keys.E, Keys.F, Keys.G, Keys.H, Keys.I}
  Public ShowLetters As Boolean = False

  Public Sub New()
    Combis = New Combis
    Moves = New Moves(Me)
    SumGroups = New SumGroups(Me)
    WordCages = New WordCages(Me)
    CellPainter.InitImages()
    Rows = New Division(Me, HouseType.Row, 9, True)
    Columns = New Division(Me, HouseType.Column, 9, True)
    Boxes = New Division(Me, HouseType.Nonet, 9, True)
    Jigsaws = New Division(Me, HouseType.Nonet, 9, False)
    Diagonals = New Division(Me, HouseType.Diagonal, 2, False)
    For i As Integer = 0 To 80
      Cages(i) = New Cage(Me, i)
      Cells(i) = New Cell(Me, i)
    Next
    ' Neighbour links are set in a second pass because a cell's up, down, left or right neighbour
    ' may not exist yet while the first loop is still creating cells.
    For i As Integer = 0 To 80
      Cells(i).CellUp = Cells(Cells(i).NavigateUp)
      Cells(i).CellDown = Cells(Cells(i).NavigateDown)
      Cells(i).CellLeft = Cells(Cells(i).NavigateLeft)
      Cells(i).CellRight = Cells(Cells(i).NavigateRight)
    Next
    HasDictionary = False
    For i As Integer = 2 To 9
      Dictionary(i) = New ArrayList
    Next
    ' Box lines sit one pixel left of columns 0, 3 and 6 and just past the painted width of column
    ' 8; the Y values use cells 0, 27 and 54, which start rows 0, 3 and 6, and cell 80 for the
    ' bottom edge.
    X(0) = Cells(0).X - 1
    X(1) = Cells(3).X - 1
    X(2) = Cells(6).X - 1
    X(3) = Cells(8).X + CellPainter.Width2
    Y(0) = Cells(0).Y - 1
    Y(1) = Cells(27).Y - 1
    Y(2) = Cells(54).Y - 1
    Y(3) = Cells(80).Y + CellPainter.Height2
    Solver = New Solver(Me)
    ' Diagonals are switched on here only so that Clear(False) finds a change and calls
    ' ConstraintsChanged, which fills Divisions for the first time.
    Diagonals.Enforce = True
    Clear(False)
  End Sub

  Private Sub ClearDictionary()
    HasDictionary = False
    For i As Integer = 2 To 9
      Dictionary(i).Clear()
    Next
  End Sub

  Public Sub SetCrossWords( _
   ByVal tt As String, _
   ByVal use As Boolean)

    'where tt is the current letters in use
    Letters = tt.ToUpper
    ' Each letter's position in the alphabet plus 65 gives its Keys value; for example, if the
    ' fourth letter of tt is "D", the alphabet index is 3 and the key is 68, Keys.D. tt needs at
    ' least nine characters.
    For i As Integer = 0 To 8
      LetterKeys(i) = CType(65 + "ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(Letters.Substring(i, 1)), Keys)
    Next
    UseCrossWords = use
    ' The old word lists were built for the previous letter set, so they are dropped.
    ClearDictionary()

  End Sub

  Public Function GetWordsURL(tt As String) As String
    'where tt is a string of 9 letters for the current letter set
    Return System.Configuration.ConfigurationManager.AppSettings("AnagramServer") + "?anagram=" + tt.ToLower + "&include=&exclude=&d=&n=&m=&source=adv&a=n&l=y&q=n&language=english&where="
  End Function

  Private Sub LoadWordsFromData(data As String)
    'data comes from .SCX file
    ClearDictionary()
    ' With a two-character newline, removing its second character leaves single separators, so the
    ' split below needs only the first newline character.
    If Environment.NewLine.Length = 2 Then
      data = data.Replace(Environment.NewLine.Substring(1), "")
    End If

    ' Words may be separated by newlines, spaces or commas; the empty pieces that adjacent
    ' separators produce are skipped.
    Dim split = data.Split(Environment.NewLine(0), " "c, ","c)
    For Each wd As String In split
      If wd.Length > 0 Then AddWord(wd)
    Next

  End Sub

  Private Sub LoadWordsFromIAS()
    'load from internet anagram server
    Dim resp As System.Net.WebResponse = Nothing

    Dim wordsURL As String = GetWordsURL(Letters.ToLower)
    ClearDictionary()
    Try
      Dim iaServer As System.Net.WebRequest = _
       System.Net.WebRequest.Create(wordsURL)
      resp = iaServer.GetResponse

      Dim strm = resp.GetResponseStream
      Dim enc = System.Text.Encoding.GetEncoding("utf-8")
      Dim wordReader As System.IO.StreamReader = New System.IO.StreamReader(strm, enc)

      Dim copyWords As Boolean = False
      ' The server reply is read as UTF-8 text, and only the lines between a "<PRE>" line and a
      ' "</PRE>" line are taken as words.
      Dim wd As String = wordReader.ReadLine.Trim
      While wd IsNot Nothing
        If wd = "<PRE>" Then
          copyWords = True
        ElseIf wd = "</PRE>" Then
          copyWords = False
        ElseIf copyWords Then
          ' Single-letter lines are skipped, and the Dictionary has no list for length 1.
          If wd.Length > 1 Then AddWord(wd)
        End If
        wd = wordReader.ReadLine
      End While
      wordReader.Close()
    Catch ex As System.Exception
      ' A network or parse failure is reported to the user, leaving the dictionary with whatever
      ' words were added before the error.
      MessageBox.Show(ex.Message, "Retrieve Crosswords", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      ' The response is closed on both the success and the error path.
      If resp IsNot Nothing Then resp.Close()
    End Try

  End Sub

  Public Sub AddWord(wd As String)
    Dim wObj = New Word(wd, Letters)
    ' BinarySearch depends on Word's own comparison and returns the index if the word is found, or
    ' the complement of the insertion point if not.
    Dim index = Dictionary(wd.Length).BinarySearch(wObj)
    If index < 0 Then
      ' -index - 1 recovers the insertion point: a result of -3 means the word belongs at position
      ' 2, which keeps the list sorted; a word already present is not added again.
      Dictionary(wd.Length).Insert(-index - 1, wObj)
    End If
    HasDictionary = True
  End Sub


  Public Sub ToggleDiagonals()
    Diagonals.Enforce = Not Diagonals.Enforce
    ConstraintsChanged()
  End Sub


  Public Sub ToggleBoxes()
    ' Turning boxes on while jigsaws are enforced replaces the jigsaws, so at most one nonet
    ' division is enforced after either toggle.
    If Jigsaws.Enforce Then
      Jigsaws.Enforce = False
      Boxes.Enforce = True
    Else
      Boxes.Enforce = Not Boxes.Enforce
    End If
    ConstraintsChanged()
  End Sub

  Public Sub ToggleJigsaws()
    If Boxes.Enforce Then
      Jigsaws.Enforce = True
      Boxes.Enforce = False
    Else
      Jigsaws.Enforce = Not Jigsaws.Enforce
    End If
    ConstraintsChanged()
  End Sub

  Public ReadOnly Property MostCandidates As Integer
    Get
      ' Starts at 1, so the result is at least 1 even if no cell has any candidate.
      MostCandidates = 1
      For c As Integer = 0 To 80
        If Cells(c).AvailableCount > MostCandidates Then
          MostCandidates = Cells(c).AvailableCount
        End If
      Next
    End Get
  End Property

  Public Function Nonets(index As Integer) As House
    ' Jigsaws win when both are enforced; with no nonets the result is Nothing, and callers have
    ' to test for that.
    If Jigsaws.Enforce Then
      Return Jigsaws(index)
    ElseIf Boxes.Enforce Then
      Return Boxes(index)
    Else
      Return Nothing
    End If
  End Function


  ''===========================================================================================================
  'clear all cage data, and then set to active cages
  ''===========================================================================================================

  Public Sub Clear(ByVal useDiagonals As Boolean)
    DigitsPlaced = 0

    Dim changed As Boolean = False
    ' Clear returns the layout to standard boxes, no jigsaws and the requested diagonal setting.
    If Not Boxes.Enforce Then
      Boxes.Enforce = True
      changed = True
    End If
    If Jigsaws.Enforce Then
      Jigsaws.Enforce = False
      changed = True
    End If
    If Diagonals.Enforce <> useDiagonals Then
      Diagonals.Enforce = useDiagonals
      changed = True
    End If
    HasJigsaws = False
    HasSolution = False
    ' ConstraintsChanged runs only when one of the three flags actually moved, because it rebuilds
    ' sum groups and divisions.
    If changed Then ConstraintsChanged()

    UseCrossWords = False
    ShowLetters = False

    For i As Integer = 0 To 80
      Cages(i).Clear()
      Cells(i).Clear(True)
    Next
    Selected = Cells(0)
    PlayMode = False
    FilterDigit = 0
    ShowMarkers = False
    SelectSum = 0
    HasCages = True
    HasMultiCellCages = True

    Moves.Reset()
  End Sub

  'when importing a CO file create the nonets from the cages
  Public Sub ActivateJigsawMode()
    Boxes.Enforce = False
    Jigsaws.Enforce = True
    HasJigsaws = True
    Dim j As Integer = -1
    For c As Integer = 0 To 80
      ' Every nine-cell cage becomes one jigsaw piece, in cage index order; j starts at -1 so the
      ' first such cage fills Jigsaws(0). The masks are reset before the piece's cells are set.
      If Cages(c).Cells.Count = 9 Then
        j += 1
        Jigsaws(j).MaskOn.SetAll(False)
        Jigsaws(j).MaskOff.SetAll(True)
        For i As Integer = 0 To 8
          Dim cl As Cell = Cages(c).Cells(i)
          Jigsaws(j).Cells(i) = cl
          cl.JigIndex = j
          cl.JigPos = i
          Jigsaws(j).MaskOn(cl.Index) = True
          Jigsaws(j).MaskOff(cl.Index) = False
        Next
      End If
    Next

    ' The imported cages only described the jigsaw shapes, so all cages and cells are cleared once
    ' the pieces are built.
    For i As Integer = 0 To 80
      Cages(i).Clear()
      Cells(i).Clear(False)
    Next
    Selected = Cells(0)

    ConstraintsChanged()

  End Sub

  Public Sub SelectJigsawPattern(jp As JigsawPattern)
    Boxes.Enforce = False
    Jigsaws.Enforce = True
    HasJigsaws = True
    Dim k As Integer
    For j As Integer = 0 To 8
      k = 0
      Jigsaws(j).MaskOn.SetAll(False)
      Jigsaws(j).MaskOff.SetAll(True)
      For i As Integer = 0 To 80
        ' Pieces(i) is the piece number of cell i; k counts that piece's cells in row-major order,
        ' so JigPos runs 0 to 8 from top-left to bottom-right within each piece. Cages are kept.
        If jp.Pieces(i) = j Then
          Jigsaws(j).Cells(k) = Cells(i)
          Cells(i).JigIndex = j
          Cells(i).JigPos = k
          Jigsaws(j).MaskOn(i) = True
          Jigsaws(j).MaskOff(i) = False
          k += 1
        End If
      Next
    Next

    Selected = Cells(0)
    ConstraintsChanged()
  End Sub


  Public Sub SetupMode()
    DigitsPlaced = 0
    ' Removes every placed digit but keeps the cages and the division layout, so the puzzle can be
    ' edited again.
    For i As Integer = 0 To 80
      Cells(i).Digit = 0
    Next
    Selected = Cells(0)
    PlayMode = False
    FilterDigit = 0
    ShowMarkers = False
    SelectSum = 0

    Moves.Reset()
  End Sub

  ''===========================================================================================================
  'call after setting up the problem via either
  '  clear followed by user entries or 
  '  include file
  ''===========================================================================================================

  Public Sub Reset()
    DigitsPlaced = 0
    HasZeroCages = False
    HasCages = False
    HasMultiCellCages = False

    ' The order here matters: houses and member nodes are cleared first, then every cage, then
    ' every cell, so each Reset sees already-reset parts.
    ActiveCages.Clear()
    For i As Integer = 0 To 8
      Rows(i).Reset()
      Columns(i).Reset()
      Boxes(i).Reset()
      Jigsaws(i).Reset()
    Next
    Diagonals(0).Reset()
    Diagonals(1).Reset()

    For c As Integer = 0 To 80
      Cells(c).MemberNode = Nothing
    Next

    For i As Integer = 0 To 80
      Cages(i).Reset()
    Next

    ' While the cells are reset, the flags record whether any cage has no sum, any cage has a sum
    ' and any cage has more than one cell.
    For c As Integer = 0 To 80
      Cells(c).Reset()
      If Cells(c).Cage.StartSum = 0 Then
        HasZeroCages = True
      Else
        HasCages = True
      End If
      If Cells(c).Cage.Cells.Count > 1 Then HasMultiCellCages = True
    Next

    ' Givens are placed only after every cell has been reset, so the eliminations made by
    ' ProcessDigit are not wiped out. A single-cell cage with sum 7 puts 7 in that cell.
    For c As Integer = 0 To 80
      If Cells(c).Cage.Cells.Count = 1 _
      And Cells(c).Cage.StartSum > 0 Then
        Cells(c).ProcessDigit(Cells(c).Cage.StartSum)
      End If
    Next

    SumGroups.Reset()

    ' Patterns are built from the state just reset; ConstraintsChanged also rebuilds them later,
    ' but only while PlayMode is true.
    Patterns = New Patterns(Me)
    PlayMode = True
    FilterDigit = 0
    ShowMarkers = False
    ShowLetters = False
    SelectSum = 0

    Moves.Reset()
    WordCages.Reset()
  End Sub

  Private Sub ConstraintsChanged()

    ' Sum groups depend on which houses exist, so they are rebuilt before the division list.
    SumGroups.Rebuild()

    ' Rows and columns are always present; one slot is added for the nonets and one for the
    ' diagonals. For example, boxes plus diagonals give four entries.
    Dim nDivisions = 2
    If UseNonets Then nDivisions += 1
    If Diagonals.Enforce Then nDivisions += 1
    ReDim Divisions(nDivisions - 1)
    Dim iDivision As Integer = 0

    ' The nonet division takes slot 0 when present, so rows begin at 0 or 1 depending on
    ' UseNonets.
    If Boxes.Enforce Then
      Divisions(iDivision) = Boxes
      iDivision += 1
    ElseIf Jigsaws.Enforce Then
      Divisions(iDivision) = Jigsaws
      iDivision += 1
    End If

    Divisions(iDivision) = Rows
    iDivision += 1

    Divisions(iDivision) = Columns
    iDivision += 1

    If Diagonals.Enforce Then Divisions(iDivision) = Diagonals
    ' During play the solving state must follow the new constraints, so the sum groups, each
    ' cell's peer mask and the patterns are rebuilt; in setup this waits for Reset.
    If PlayMode Then
      SumGroups.Reset()
      For c As Integer = 0 To 80
        Cells(c).SetPeerMask()
      Next
      Patterns = New Patterns(Me)
    End If
  End Sub

  ''===========================================================================================================
  'FilterDigit is either a filter or it is 0
  ''===========================================================================================================

  Public Sub FilterDigitDown()
    ' Cycles the filter through 1 to 9 with wraparound: 1 steps down to 9.
    If FilterDigit = 1 Then
      SetFilterDigit(9)
    Else
      SetFilterDigit(FilterDigit - 1)
    End If
  End Sub

  Public Sub FilterDigitUp()
    ' 9 steps up to 1, and 0 (no filter) steps up to 1.
    If FilterDigit = 9 Then
      SetFilterDigit(1)
    Else
      SetFilterDigit(FilterDigit + 1)
    End If
  End Sub

  Public Sub SetFilterDigit(ByVal d As Integer)
    If d = FilterDigit Then Exit Sub

    ' Only cells whose highlight changes are repainted: those holding the old filter digit as a
    ' candidate and those holding the new one. A value of 0 means no filter and marks nothing.
    For i As Integer = 0 To 80
      If FilterDigit > 0 Then
        If Cells(i).Candidates(FilterDigit).Available Then
          Cells(i).Changed = True
        End If
      End If
      If d > 0 Then
        If Cells(i).Candidates(d).Available Then
          Cells(i).Changed = True
        End If
      End If
    Next
    FilterDigit = d
  End Sub

  ''===========================================================================================================
  'select cages in row or column of selected cell
  ''===========================================================================================================

  Public Sub SelectRowCages()
    For i As Integer = 0 To 80
      ' The Selected test makes sure a cage with several cells in this row is selected once, not
      ' once per cell.
      If Cells(i).RowIndex = Selected.RowIndex _
      AndAlso Not Cells(i).Cage.Selected Then
        Cells(i).Cage.Select()
      End If
    Next
  End Sub

  Public Sub SelectColCages()
    For i As Integer = 0 To 80
      If Cells(i).ColIndex = Selected.ColIndex _
      AndAlso Not Cells(i).Cage.Selected Then
        Cells(i).Cage.Select()
      End If
    Next
  End Sub

  Public Sub SelectBoxCages()
    ' Does nothing when neither boxes nor jigsaws are enforced.
    If Not UseNonets Then Exit Sub
    For i As Integer = 0 To 80
      If Cells(i).Box.Index = Selected.Box.Index _
      AndAlso Not Cells(i).Cage.Selected Then
        Cells(i).Cage.Select()
      End If
    Next
  End Sub

  ''===========================================================================================================
  'deselect all cages, clear all the Add and Substract flags in the cells, reset the SelectSum
  ''===========================================================================================================

  Public Sub DeselectCages()
    ' Every cell is marked for repaint because any of them may have shown a selection or
    ' add/subtract mark.
    For i As Integer = 0 To 80
      Cages(i).Selected = False
      Cells(i).AddToSum = False
      Cells(i).SubtractFromSum = False
      Cells(i).Changed = True
    Next
    SelectSum = 0
  End Sub

  Public Sub ToggleMarkers()
    ShowMarkers = Not ShowMarkers
    For i As Integer = 0 To 80
      ' Cells with a digit show no markers, so they need repainting only when letters were shown,
      ' since letters are switched off just below.
      If Cells(i).Digit = 0 Or ShowLetters Then
        Cells(i).Changed = True
      End If
    Next
    ShowLetters = False
  End Sub

  Public Sub ToggleLetters()
    ShowLetters = Not ShowLetters
    ShowMarkers = False
    For i As Integer = 0 To 80
      Cells(i).Changed = True
    Next
  End Sub

  Public Sub SetSelected(ByVal n As Integer)
    ' Both the old and the new selected cell are marked Changed, so PaintChanged redraws the
    ' selector in its new place.
    If Selected.Index = n Then Exit Sub
    Selected.Changed = True
    Selected = Cells(n)
    Selected.Changed = True
  End Sub

  Public Sub PaintChanged(ByVal g As Graphics)
    For c As Integer = 0 To 80
      ' Repaints only the cells flagged Changed; the flags are those set by the selection, filter,
      ' marker and cage methods.
      If Cells(c).Changed Then
        Cells(c).Paint(g)
      End If
    Next
  End Sub

  Public Sub Print(ByVal e As PrintPageEventArgs, _
                   ByVal fn As String)
    ' The whole board fits on one page.
    e.HasMorePages = False
    Dim p As Pen = Pens.Black
    Dim g As Pen = Pens.Gray
    e.Graphics.DrawString(fn, _
                          New Font("Arial", 14), _
                          Brushes.Black, 60, 20)
    ' Thin gray lines are drawn at the left edge of columns 1 to 8 and the top edge of rows 1 to 8
    ' (cells i and i * 9); the box and outer lines are drawn over them afterwards.
    For i As Integer = 1 To 8
      e.Graphics.DrawLine(g, _
                          PoX + Cells(i).X - 1, _
                          PoY + Y(0), _
                          PoX + Cells(i).X - 1, _
                          PoY + Y(3))
      e.Graphics.DrawLine(g, _
                          PoX + X(0), _
                          PoY + Cells(i * 9).Y - 1, _
                          PoX + X(3), _
                          PoY + Cells(i * 9).Y - 1)
    Next

    Dim c As Cell
    ' A thick line is drawn wherever a cell and its right or lower neighbour are in different
    ' jigsaw pieces; the last column and last row are skipped because the outer frame covers those
    ' edges.
    If Jigsaws.Enforce Then
      For i As Integer = 0 To 8
        For j As Integer = 0 To 8
          c = Cells(i * 9 + j)
          If j < 8 Then
            If c.JigIndex <> c.CellRight.JigIndex Then
              e.Graphics.DrawLine(p, _
                                  PoX + c.X + CellPainter.Width2, _
                                  PoY + c.Y - 1, _
                                  PoX + c.X + CellPainter.Width2, _
                                  PoY + c.Y + CellPainter.Height2)
            End If
          End If
          If i < 8 Then
            If c.JigIndex <> c.CellDown.JigIndex Then
              e.Graphics.DrawLine(p, _
                                  PoX + c.X - 1, _
                                  PoY + c.Y + CellPainter.Height2, _
                                  PoX + c.X + CellPainter.Width2, _
                                  PoY + c.Y + CellPainter.Height2)
            End If
          End If
        Next
      Next
    End If

    If Boxes.Enforce Then
      For b As Integer = 1 To 2
        e.Graphics.DrawLine(p, _
                            PoX + X(b), _
                            PoY + Y(0), _
                            PoX + X(b), _
                            PoY + Y(3))
        e.Graphics.DrawLine(p, _
                            PoX + X(0), _
                            PoY + Y(b), _
                            PoX + X(3), _
                            PoY + Y(b))
      Next
    End If

    ' Each outer edge is drawn twice, on the box coordinate and one pixel outside it, to give a
    ' two-pixel frame.
    e.Graphics.DrawLine(p, _
                        PoX + X(0) - 1, _
                        PoY + Y(0) - 1, _
                        PoX + X(0) - 1, _
                        PoY + Y(3) + 1) 'left

    e.Graphics.DrawLine(p, _
                        PoX + X(0), _
                        PoY + Y(0), _
                        PoX + X(0), _
                        PoY + Y(3)) 'left

    e.Graphics.DrawLine(p, _
                        PoX + X(0) - 1, _
                        PoY + Y(0) - 1, _
                        PoX + X(3) + 1, _
                        PoY + Y(0) - 1) 'top

    e.Graphics.DrawLine(p, _
                        PoX + X(0), _
                        PoY + Y(0), _
                        PoX + X(3), _
                        PoY + Y(0)) 'top

    e.Graphics.DrawLine(p, _
                        PoX + X(0) - 1, _
                        PoY + Y(0) - 1, _
                        PoX + X(3) + 1, _
                        PoY + Y(0) - 1) 'top

    e.Graphics.DrawLine(p, _
                        PoX + X(3), _
                         PoY + Y(0), _
                        PoX + X(3), _
                        PoY + Y(3)) 'right

    e.Graphics.DrawLine(p, _
                        PoX + X(3) + 1, _
                        PoY + Y(0) - 1, _
                        PoX + X(3) + 1, _
                        PoY + Y(3) + 1) 'right

    e.Graphics.DrawLine(p, _
                        PoX + X(0), _
                        PoY + Y(3), _
                        PoX + X(3), _
                        PoY + Y(3)) 'bottom

    e.Graphics.DrawLine(p, _
                        PoX + X(0) - 1, _
                        PoY + Y(3) + 1, _
                        PoX + X(3) + 1, _
                        PoY + Y(3) + 1) 'bottom

    ' Cells print their own contents at the same offset as the grid lines.
    For i As Integer = 0 To 80
      Cells(i).Print(e.Graphics, PoX, PoY)
    Next

  End Sub

  Public Sub Paint(ByVal g As Graphics)
    'paint thin cell borders on board
    For i As Integer = 46 To 361 Step 45
      g.DrawLine(CellPainter.CellBorder, 2, i, 405, i)
      g.DrawLine(CellPainter.CellBorder, i, 2, i, 405)
    Next

    Dim c As Cell
    If Jigsaws.Enforce Then
      'paint thick borders round cells of each jigsaw
      For i As Integer = 0 To 8
        For j As Integer = 0 To 8
          c = Cells(i * 9 + j)
          ' Same piece-boundary rule as in Print: only right and lower neighbours are compared,
          ' and the outer frame draws the edges of the last column and row.
          If j < 8 Then
            If c.JigIndex <> c.CellRight.JigIndex Then
              g.DrawLine(CellPainter.BoxBorder, _
                         c.X + CellPainter.Width2, _
                         c.Y - 1, _
                         c.X + CellPainter.Width2, _
                         c.Y + CellPainter.Height2)
            End If
          End If
          If i < 8 Then
            If c.JigIndex <> c.CellDown.JigIndex Then
              g.DrawLine(CellPainter.BoxBorder, _
                         c.X - 1, _
                         c.Y + CellPainter.Height2, _
                         c.X + CellPainter.Width2, _
                         c.Y + CellPainter.Height2)
            End If
          End If
        Next
      Next
    End If

    If Boxes.Enforce Then
      'paint thick borders round the cells of each box
      For b As Integer = 1 To 2
        'paint the vertical box borders
        g.DrawLine(CellPainter.BoxBorder, X(b), Y(0), X(b), Y(3))
        'paint the horizontal box borders
        g.DrawLine(CellPainter.BoxBorder, X(0), Y(b), X(3), Y(b))
      Next
    End If

    ''paint thick borders round edge
    g.DrawLine(CellPainter.BoxBorder, X(0) - 1, Y(0) - 1, X(0) - 1, Y(3) + 1) 'left
    g.DrawLine(CellPainter.BoxBorder, X(0), Y(0), X(0), Y(3)) 'left
    g.DrawLine(CellPainter.BoxBorder, X(0) - 1, Y(0) - 1, X(3) + 1, Y(0) - 1) 'top
    g.DrawLine(CellPainter.BoxBorder, X(0), Y(0), X(3), Y(0)) 'top
    g.DrawLine(CellPainter.BoxBorder, X(0) - 1, Y(0) - 1, X(3) + 1, Y(0) - 1) 'top
    g.DrawLine(CellPainter.BoxBorder, X(3), Y(0), X(3), Y(3)) 'right
    g.DrawLine(CellPainter.BoxBorder, X(3) + 1, Y(0) - 1, X(3) + 1, Y(3) + 1) 'right
    g.DrawLine(CellPainter.BoxBorder, X(0), Y(3), X(3), Y(3)) 'bottom
    g.DrawLine(CellPainter.BoxBorder, X(0) - 1, Y(3) + 1, X(3) + 1, Y(3) + 1) 'bottom

    For i As Integer = 0 To 80
      ' Only cells that overlap the clip region are redrawn, so a partial invalidation repaints
      ' few cells.
      If g.ClipBounds.IntersectsWith(Cells(i).RectF) Then Cells(i).Paint(g)
    Next

  End Sub

  'return the index of the cell with the indicated position, or -1 if not on any cell
  Public Function CellAt(ByVal x As Integer, _
                         ByVal y As Integer) As Integer
    ' Integer division by the cell size gives the column. For example, an x of Cells(0).X + 2 *
    ' Width + 5 gives column 2, and row 4 would then give cell 38. It truncates toward zero, so a
    ' point left of or above the grid is tested on its own.
    Dim i As Integer = (x - Cells(0).X) \ CellPainter.Width
    If x < Cells(0).X Or i > 8 Then Return -1
    ' Rows are found the same way as columns; cells run row by row, so the index is row * 9 +
    ' column.
    Dim j As Integer = (y - Cells(0).Y) \ CellPainter.Height
    If y < Cells(0).Y Or j > 8 Then Return -1
    Return j * 9 + i
  End Function

  ''======================================================================================
  'test if data is a puzzle or a solution
  ''======================================================================================

  Public Function HasDigits(ByVal data As String) As Boolean
    ' Counts digits 0–9 and dots and ignores every other character, so separators may appear
    ' anywhere; exactly 81 counted characters pass, and 80 or 82 fail.
    Dim nDigits As Integer = 0
    For Each ch As Char In data
      If "1234567890.".IndexOf(ch) >= 0 Then nDigits += 1
    Next
    Return nDigits = 81
  End Function

  Public Function IsSolution(ByVal data As String) As Boolean
    Dim nDigits As Integer = 0
    For Each ch As Char In data
      ' Only 1–9 count here, so a grid with a 0 or "." in any cell has fewer than 81 and is not a
      ' solution.
      If "123456789".IndexOf(ch) >= 0 Then nDigits += 1
    Next
    Return nDigits = 81
  End Function


  Public Sub GetRandomSolution()
    Dim s As New Sudoku3x3(Me)
    ' The search repeats until the random grid has no repeated digit inside any multi-cell cage.
    Dim again As Boolean = True

    While again
      ' Keeps the window responsive between attempts.
      Application.DoEvents()
      s.Clear()
      s.FindRandomSolution()
      again = False

      ' Every cage sum and digit-used flag is cleared before each attempt, because a rejected
      ' attempt leaves partial totals behind.
      If s.SolutionCount > 0 Then
        For c As Integer = 0 To 80
          Cages(c).StartSum = 0
          For i As Integer = 1 To 9
            Cages(c).DigitPlaced(i) = False
          Next
        Next

        For c As Integer = 0 To 80
          Cells(c).Solution = s.Solution(c)
          Cells(c).Changed = True
          ' Single-cell cages get no sum, so their cells are not given; a multi-cell cage's sum is
          ' built from its cells' solution digits. Cells 0 and 1 holding 3 and 5 in one cage give
          ' it 8.
          If Cells(c).Cage.Cells.Count > 1 Then
            Cells(c).Cage.StartSum += Cells(c).Solution
            ' A digit already used in the same cage rejects the grid: the loop stops and the outer
            ' loop draws a new one.
            If Cells(c).Cage.DigitPlaced(Cells(c).Solution) Then
              again = True
              Exit For
            End If
            Cells(c).Cage.DigitPlaced(Cells(c).Solution) = True
          End If
        Next
      End If
    End While

    HasSolution = True

  End Sub

  Public Sub LoadSolution( _
   ByVal data As String)
    ' All cage sums start at 0 so the additions below produce totals only from this solution.
    For c As Integer = 0 To 80
      Cages(c).StartSum = 0
    Next
    ' n counts solution digits, not characters, so the first digit goes to cell 0 whatever
    ' separators come before it.
    Dim n As Integer = -1
    For Each ch As Char In data
      Dim i As Integer = "123456789".IndexOf(ch)
      If i >= 0 Then
        n += 1
        Cells(n).Solution = i + 1
        Cells(n).Changed = True
        ' Only multi-cell cages get a sum; single-cell cages stay at 0.
        If Cells(n).Cage.Cells.Count > 1 Then
          Cells(n).Cage.StartSum += (i + 1)
        End If
      End If
    Next
    HasSolution = True

  End Sub

  Public Sub LoadDigits( _
   ByVal data As String)
    Dim n As Integer = -1
    For Each ch As Char In data
      ' Positions 0–8 of the search string are digits 1–9; "0" (9) and "." (10) fill a cell
      ' position but place nothing. For example, "..3" places 3 in cell 2.
      Dim i As Integer = "1234567890.".IndexOf(ch)
      If i >= 0 Then
        n += 1
        If i < 9 Then
          Cells(n).ProcessDigit(i + 1)
        End If
      End If
    Next
  End Sub

  ''=================================================================================
  'import puzzle from string
  ''=================================================================================

  Public Function OpenSC( _
   ByVal data As String) As Boolean

    ' The first nine characters are the format header, V1 or V2; only V2 may carry crossword
    ' letters.
    Dim version2 As Boolean = False
    If data.StartsWith("SumoCueV2") Then
      version2 = True
    ElseIf Not data.StartsWith("SumoCueV1") Then
      Return False
    End If

    ' Removes the header and one optional newline; OpenFromFile joins the lines without a newline,
    ' so there may be none.
    data = data.Substring(9)
    If data.StartsWith(Environment.NewLine) Then
      data = data.Substring(Environment.NewLine.Length)
    End If

    ' nextJigPos(p) is the next free position in jigsaw piece p while "J" entries are read.
    Dim nextJigPos(8) As Integer
    For i As Integer = 0 To 8
      Jigsaws(i).MaskOn.SetAll(False)
      Jigsaws(i).MaskOff.SetAll(True)
    Next
    Dim c As Integer = 0
    ' Clear resets cages, cells and flags, including the crossword settings, before the file data
    ' is applied.
    Clear(False)

    ' In V2 data an "@" is followed by exactly nine crossword letters.
    If version2 AndAlso data.StartsWith("@") Then
      'next 9 characters are the CrossWords letters
      SetCrossWords(data.Substring(1, 9), True)
      data = data.Substring(10)
    End If

    Dim prev As Char = vbNullChar
    Dim wordList As String = String.Empty

    ' Everything after the first "$" is an embedded word list, kept apart from the cell data.
    Dim dp As Integer
    'check if there is embedded data
    dp = data.IndexOf("$")
    If dp >= 0 Then
      wordList = data.Substring(dp + 1)
      data = data.Substring(0, dp)
    End If

    Dim number As Integer

    ' Each marker ("=", "+", "J", "D") ends the token that the previous marker began: the digits
    ' collected since then are applied according to prev. Tracing "=10+0J0": "+" applies "=10"
    ' (cage 0 sum 10, c = 1); "J" applies "+0" (cell 1 joins cage 0, c = 2); the final "J0" is
    ' applied after the loop to cell 1.
    For Each ch As Char In data

      If CStr(ch) = "=" Or CStr(ch) = "+" Or Char.ToUpper(ch) = "J" Or Char.ToUpper(ch) = "D" Then

        If CStr(prev) = "=" Then
          Cages(c).StartSum = number
          ' After the 81st cell entry, c is 80 and another "=" or "+" would start an 82nd cell,
          ' which is rejected.
          If c = 80 And (CStr(ch) = "=" Or CStr(ch) = "+") Then
            Throw New Exception("Too many cell entries in the puzzle specification")
          End If
          c += 1
        ElseIf CStr(prev) = "+" Then
          Cells(c).Cage.DeleteCell(Cells(c), True)
          Cages(number).AddCell(Cells(c))
          c += 1
        ElseIf CStr(prev) = "J" Then
          If Not HasJigsaws Then
            HasJigsaws = True
            Jigsaws.Enforce = True
            Boxes.Enforce = False
          End If
          ' c was already advanced past the cell that this "J" follows, so the piece number
          ' belongs to cell c - 1.
          Cells(c - 1).JigIndex = number
          Cells(c - 1).JigPos = nextJigPos(number)
          Jigsaws(number).Cells(nextJigPos(number)) = Cells(c - 1)
          Jigsaws(number).MaskOn(c - 1) = True
          Jigsaws(number).MaskOff(c - 1) = False
          nextJigPos(number) += 1
        ElseIf CStr(prev) = "D" Then
          Diagonals.Enforce = True
        End If

        ' Markers are case-insensitive for "J" and "D", which is why prev is stored upper-cased.
        number = 0
        prev = Char.ToUpper(ch)

      ElseIf "0123456789".IndexOf(ch) >= 0 Then
        number = number * 10 + Integer.Parse(CStr(ch))

      ElseIf Char.IsControl(ch) Or CStr(ch) = " " Then

      Else
        ' Any character that is not a marker, digit, control character or space rejects the whole
        ' file.
        MessageBox.Show("Error in file data", "Open File Error", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
      End If

    Next

    ' The last token has no following marker, so it is applied here in the same way as inside the
    ' loop.
    If CStr(prev) = "=" Then
      Cages(c).StartSum = number
    ElseIf CStr(prev) = "+" Then
      Cells(c).Cage.DeleteCell(Cells(c), True)
      Cages(number).AddCell(Cells(c))
    ElseIf CStr(prev) = "J" Then
      Cells(c - 1).JigIndex = number
      Cells(c - 1).JigPos = nextJigPos(number)
      Jigsaws(number).Cells(nextJigPos(number)) = Cells(c - 1)
      Jigsaws(number).MaskOn(c - 1) = True
      Jigsaws(number).MaskOff(c - 1) = False
      nextJigPos(number) += 1
    End If

    ' Clear already set up standard boxes, so the constraints need rebuilding only if jigsaws or
    ' diagonals were turned on while parsing.
    If Jigsaws.Enforce Or Diagonals.Enforce Then
      ConstraintsChanged()
    End If

    ' Crossword puzzles use the embedded word list if the file has one, and otherwise fetch words
    ' from the anagram server.
    If UseCrossWords Then
      If wordList.Length > 0 Then
        LoadWordsFromData(wordList)
      Else
        LoadWordsFromIAS()
      End If
    End If

    Return True

  End Function

  Public Function OpenPS(data As String) As Boolean
    'data at this stage starts with the indicator characters
    Diagonals.Enforce = False
    ' i0 points at the last colon of the prefix ("3x3::k:" is seven characters, "3x3:d:k:" is
    ' eight), so the first colon read moves cellIndex from -1 to 0.
    Dim i0 As Integer = 6
    If data.StartsWith("3x3:d:k:") Then
      Diagonals.Enforce = True
      i0 = 7
    ElseIf Not data.StartsWith("3x3::k:") Then
      Return False
    End If

    'allow for space and CR characters, as well as digits between the ':' characters
    Dim sumList(80) As Integer
    Dim sumValue(80) As Integer
    Dim cageArray(80) As Integer
    Dim cellIndex As Integer = -1

    ' Each colon starts a new cell; digits build that cell's number, and spaces and control
    ' characters (anything not above " ") are skipped.
    For Each ch In data.Substring(i0)
      If CStr(ch) = ":" Then
        cellIndex += 1
        ' The guard keeps the closing colon, which makes cellIndex 81, from writing past the end of
        ' the array.
        If cellIndex < 81 Then sumList(cellIndex) = 0
      ElseIf CStr(ch) > " " Then
        If Char.IsDigit(ch) Then
          If cellIndex = 81 Then
            MessageBox.Show("Too many cells in PS format", "Read Error", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
          End If
          ' Digits before the first colon are impossible because parsing starts on a colon, so
          ' cellIndex is at least 0 here.
          sumList(cellIndex) = (sumList(cellIndex) * 10 + Integer.Parse(ch))
        Else
          MessageBox.Show("Invalid character in PS format", "Read Error", _
                          MessageBoxButtons.OK, MessageBoxIcon.Warning)
          Return False
        End If
      End If
    Next

    ' Exactly 81 cells are needed: cellIndex ends at 81 only after the closing colon.
    If cellIndex <> 81 Then
      MessageBox.Show("Not enough cells in PS format", "Read Error", _
                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Return False
    End If

    ' cageMap(id) is the first cell seen with cage id id, or -1 if none has been seen yet; that
    ' cell becomes the root of the cage.
    Dim cageMap(255) As Integer
    For i As Integer = 0 To 255
      cageMap(i) = -1
    Next

    ' Each number packs sum * 256 + cage id. For example, 2563 gives sum 10 (2563 \ 256) and id 3
    ' (2563 Mod 256).
    For i As Integer = 0 To 80
      'for each cell
      sumValue(i) = sumList(i) \ 256
      If sumValue(i) > 45 Then
        MessageBox.Show("Sum not between 0 and 45 in PS format", "Read Error", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
      End If
      Dim cageId As Integer = sumList(i) Mod 256
      If cageId > 255 Then
        MessageBox.Show("Invalid cage ID in PS format", "Read Error", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
      End If

      ' A cell with a zero sum is the root of its own cage, whatever its cage id.
      If sumValue(i) = 0 Then
        cageArray(i) = i
        Continue For
      End If
      ' Later cells with the same id join the first one: if cells 4 and 5 both carry id 3, cell 4
      ' is the root of both.
      If cageMap(cageId) = -1 Then
        cageMap(cageId) = i
      End If
      cageArray(i) = cageMap(cageId)
    Next

    ' Clearing only now means a rejected file leaves the current puzzle unchanged; the diagonal
    ' setting read from the prefix is passed on.
    Me.Clear(Diagonals.Enforce)

    Dim iRoot As Integer
    For i As Integer = 0 To 80
      'for each cell
      iRoot = cageArray(i)
      ' Every cell writes its sum to its root's cage, so the cage takes the sum of its last cell;
      ' cells of one cage normally carry the same sum.
      Cages(iRoot).StartSum = sumValue(i)
      'if has cell has a root cell
      If iRoot <> i Then
        Cells(i).Cage.DeleteCell(Cells(i), True)
        Cages(iRoot).AddCell(Cells(i))
      End If
    Next

    Return True
  End Function
  ''=================================================================================
  'validate a puzzle before saving it - cannot have more than 45 cells with no
  '  cage sum specified
  ''=================================================================================

  Public Function Validate() As Boolean
    ' The nine rows each hold 1–9, so all 81 digits add up to 9 × 45 = 405; the checks below are
    ' based on that total.
    Dim sumTotal As Integer = 0
    Dim nUnsummed As Integer = 0
    Dim hasMulti As Boolean = False
    For n As Integer = 0 To 80
      ' Only cages that still own cells count; the cage slots of non-root cells are empty.
      If Cages(n).Cells.Count > 0 Then
        If Cages(n).StartSum = 0 Then
          nUnsummed += 1
        Else
          If Not Cages(n).IsValid Then Return False
          sumTotal += Cages(n).StartSum
          If Cages(n).Cells.Count > 1 Then hasMulti = True
        End If
      End If
    Next
    If nUnsummed > 0 Then
      ' Cages without sums are only a warning, raised when the puzzle has multi-cell cages and is
      ' not a crossword; Cancel stops the save.
      If hasMulti And Not UseCrossWords Then
        If MessageBox.Show( _
           "Cages without a cage sum found. Press OK to continue anyway", _
           "Validation Warning", _
           MessageBoxButtons.OKCancel, _
           MessageBoxIcon.Warning _
           ) = Windows.Forms.DialogResult.Cancel Then
          Return False
        End If

      End If

      ' Each unsummed cage holds at least one digit of at least 1, so the given sums plus one per
      ' unsummed cage cannot exceed 405.
      If sumTotal + nUnsummed > 405 Then
        MessageBox.Show( _
         "Total of cage sums cannot be greater than 405", _
         "Validation Error", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Warning)
        Return False
      End If
    Else
      ' With every cage summed, the sums must total exactly 405.
      If sumTotal <> 405 Then
        MessageBox.Show( _
         "Total of cage sums should be 405, not " & sumTotal, _
         "Validation Error", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Warning)
        Return False
      End If
    End If

    Return True
  End Function

  ''=================================================================================
  'import puzzle from file
  ''=================================================================================

  Public Function OpenFromFile(fileName As String) As Boolean
    ' Only the first line decides the format.
    Dim fileReader As StreamReader = New StreamReader(fileName)
    Dim Data As String = fileReader.ReadLine

    ' The first line alone is parsed as a PS-format puzzle.
    If Data IsNot Nothing AndAlso (Data.StartsWith("3x3::k:") Or Data.StartsWith("3x3:d:k:")) Then
      fileReader.Close()
      Return OpenPS(Data)
    End If
    ' Otherwise the first line must be exactly the V1 or V2 header, with nothing else on it.
    If Data <> "SumoCueV1" And Data <> "SumoCueV2" Then
      MessageBox.Show( _
       "File does not have a format recognized by SumoCue. Either " & _
       "the file does not contain a killer sudoku or the format is not " & _
       "supported by this version. Check www.killerpuzzles.example for update information.", _
       "Open File Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      fileReader.Close()
      Return False
    End If

    ' The second line holds the cell data and is appended without a newline, which OpenSC accepts.
    Data += fileReader.ReadLine
    ' A trailing "$" means SaveToFile wrote a word list, one word per line, so the rest of the
    ' file is appended for OpenSC to split off.
    If Data.EndsWith("$") Then Data += fileReader.ReadToEnd
    fileReader.Close()
    Return OpenSC(Data)
  End Function

  'this routine converts the puzzle to a string recognized by SolveQuest
  Public Function GetSQString() As String
    'cage.startsum set for all root cells
    Dim r As String = "SumoCueV1"
    ' Same cell encoding as SaveToFile, but always with the V1 header and no line break, crossword
    ' letters or word list.
    If Diagonals.Enforce Then r &= "D"

    ' Each cell is written in order as "=sum" if it is its cage's root or "+rootIndex" otherwise,
    ' followed by "J" and its piece number when jigsaws are enforced.
    For n As Integer = 0 To 80
      If Cells(n).IsCageRoot Then
        r &= "=" & Cells(n).Cage.StartSum.ToString
      Else
        r &= "+" & Cells(n).Cage.Root.Index.ToString
      End If
      If Jigsaws.Enforce Then
        r &= "J" & Cells(n).JigIndex.ToString
      End If
    Next
    Return r
  End Function

  Public Sub SaveToFile(fileName As String)

    ' Writes the header on the first line, the cell data on the second line and any words after
    ' it, which is the layout OpenFromFile reads back.
    Dim fileWriter As StreamWriter = New StreamWriter(fileName)

    If UseCrossWords Then
      fileWriter.WriteLine("SumoCueV2")
    Else
      fileWriter.WriteLine("SumoCueV1")
    End If

    Dim r = String.Empty

    ' V2 files put "@" and the nine letters before the cell data, where OpenSC looks for them.
    If UseCrossWords Then
      r = "@" & Letters
    End If
    ' "D" goes before the first "=" so OpenSC handles it at the first cell marker.
    If Diagonals.Enforce Then r &= "D"

    For n As Integer = 0 To 80
      If Cells(n).IsCageRoot Then
        r &= "=" & Cells(n).Cage.StartSum.ToString
      Else
        r &= "+" & Cells(n).Cage.Root.Index.ToString
      End If
      If Jigsaws.Enforce Then r &= "J" & Cells(n).JigIndex.ToString
    Next

    'output new style for word lists
    If HasDictionary Then r &= "$"
    ' When words follow, this line ends in "$", which tells OpenFromFile to read the rest of the
    ' file.
    fileWriter.WriteLine(r)

    If HasDictionary Then
      ' Words are written from the longest lists down to length 2, one per line, each length in
      ' its sorted order.
      For n As Integer = 9 To 2 Step -1
        For Each wd As Word In Dictionary(n)
          fileWriter.WriteLine(wd.Text)
        Next
      Next
    End If

    fileWriter.Close()
  End Sub

End Class
