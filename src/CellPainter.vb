''' <summary>
''' Holds one shared set of cell sizes, fonts, pens, brushes and pre-drawn tile bitmaps. Every
''' member is Shared, so every grid drawn in the process uses the same objects, and changing one
''' changes them all.
''' </summary>
Public Class CellPainter

    ' cell metrics
    Public Shared OffsetX As Integer = 2
    Public Shared OffsetY As Integer = 2
    ''' <summary>
    ''' Every metric below and every tile bitmap size is derived from this cell height.
    ''' </summary>
    Public Shared Height As Integer = 45
    ''' <summary>
    ''' Shared field initializers run in source order, so this reads Height only because Height is
    ''' declared above it. If the two swap places, Width starts as 0.
    ''' </summary>
    Public Shared Width As Integer = Height
    ''' <summary>
    ''' These are fixed once, when the type is first used. With Height = 45 they are 44, 43 and 41.
    ''' Assigning Height later does not update them, but the bitmaps take whatever Height holds when
    ''' InitImages runs.
    ''' </summary>
    Public Shared Height2 As Integer = Height - 1
    Public Shared Width2 As Integer = Width - 1
    Public Shared Height3 As Integer = Height - 2
    Public Shared Width3 As Integer = Width - 2
    Public Shared Height4 As Integer = Height - 4
    Public Shared Width4 As Integer = Width - 4
    Public Shared Selector As New Pen(GridColors.SeleEdge)

    ' cell images
    ' center image
    Public Shared CenterImages(7) As Bitmap
    ''' <summary>
    ''' There are twelve edge strips per side. Slots 0 to 6 are per-state strips. Slot n + 5 for n =
    ''' 2..6 is the selection version of slot n: the same background colour, a single line on the
    ''' outermost row or column, and no dash.
    ''' </summary>
    Public Shared TopImages(11) As Bitmap
    Public Shared LeftImages(11) As Bitmap
    Public Shared BottomImages(11) As Bitmap
    Public Shared RightImages(11) As Bitmap
    ''' <summary>
    ''' There are 27 corner tiles per corner. Slots 0 and 1 are plain fills. Slots 2 to 26 are five
    ''' groups of five, one drawing shape per group. Within each group, the offset picks one of the
    ''' same five CageColors flag sets.
    ''' </summary>
    Public Shared TopLeftImages(26) As Bitmap
    Public Shared TopRightImages(26) As Bitmap
    Public Shared BottomLeftImages(26) As Bitmap
    Public Shared BottomRightImages(26) As Bitmap

    ' cell display font, cage display font, cell GDI pens
    Public Shared SFont As New Font("Courier New", 8)
    Public Shared BFont As New Font("Courier New", 18, FontStyle.Bold)

    ''' <summary> pen to erase cage with grid background colour </summary>
    Public Shared CageBack As New Pen(GridColors.CageBackLo)
    Public Shared CageBackHi As New Pen(GridColors.CageBackHi)
    Public Shared CageDarkHi As New Pen(GridColors.CageDarkHi)
    Public Shared OuterEdge As New Pen(GridColors.EdgeBack)
    Public Shared OuterEdge2 As New Pen(GridColors.EdgeDark)
    Public Shared CageLight As New Pen(GridColors.CageLite)
    Public Shared CageDark As New Pen(GridColors.CageDarkLo)

    Public Shared CellBorder As New Pen(GridColors.CellBorder)
    Public Shared BoxBorder As New Pen(GridColors.NonetBorderLo)
    Public Shared BoxBorderD As New Pen(GridColors.NonetBorderLo)
    Public Shared PenDiagonal As New Pen(GridColors.Diagonal)


    Public Shared FilterLoPen As New Pen(GridColors.FiltBackLo)
    Public Shared FilterPenLight As New Pen(GridColors.FiltLite)
    Public Shared FilterPenDark As New Pen(GridColors.FiltDark)
    Public Shared FilterHiPen As New Pen(GridColors.FiltBackHi)
    Public Shared Eraser As New Pen(GridColors.EdgeErase)
    Public Shared ForeSum1 As New SolidBrush(Color.Black)
    Public Shared ForeSum2 As New SolidBrush(Color.Blue)
    Public Shared ForeSum3 As New SolidBrush(Color.DarkKhaki)
    Public Shared ForeDigit As New SolidBrush(Color.FromArgb(0, 0, 128))
    Public Shared ForeDigitA As New SolidBrush(Color.FromArgb(0, 0, 255))
    Public Shared ForeDigitS As New SolidBrush(Color.FromArgb(128, 0, 32))
    Public Shared ForeMarkup As New SolidBrush(Color.SlateGray)
    Public Shared ForeMarkupS As New SolidBrush(Color.FromArgb(128, 128, 224))
    Public Shared ForeCageID As New SolidBrush(Color.SteelBlue)
    Public Shared ForeCage1 As New Pen(GridColors.DashLo)
    Public Shared ForeCage2 As New Pen(GridColors.DashHi)
    Public Shared ForeCage3 As New Pen(GridColors.DashDone)

    ''' <summary>
    ''' Must run before any code reads the image arrays, which hold Nothing until then. Each call
    ''' allocates a new set of bitmaps. Each Prepare routine fills only its own array, so their
    ''' order does not matter.
    ''' </summary>
    Public Shared Sub InitImages()
        PrepareCenterImages()
        PrepareTopImages()
        PrepareBottomImages()
        PrepareLeftImages()
        PrepareRightImages()
        PrepareTopLeftImages()
        PrepareTopRightImages()
        PrepareBottomLeftImages()
        PrepareBottomRightImages()
    End Sub

    ''' <summary>
    ''' Fills the eight centre bitmaps one pixel at a time. With Height = 45, each one is 37 x 37,
    ''' and 4 + 37 + 4 spans the 45-pixel cell together with two 4-pixel edge strips.
    ''' </summary>
    Private Shared Sub PrepareCenterImages()
        ' initialize center images
        For j As Integer = 0 To 7
            CenterImages(j) = New Bitmap(Width - 8, Height - 8)
        Next
        ' The bounds are the last pixel index of a (Width - 8) x (Height - 8) bitmap. If the
        ' constructor size and these bounds drift apart, SetPixel throws
        ' ArgumentOutOfRangeException. i runs along Width and j along Height, so a non-square cell
        ' still stays in range.
        For j As Integer = 0 To Height - 9
            For i As Integer = 0 To Width - 9
                CenterImages(0).SetPixel(i, j, GridColors.EmptyBack)
                CenterImages(1).SetPixel(i, j, GridColors.DoneEmpty)
                CenterImages(2).SetPixel(i, j, GridColors.CageBackLo)
                CenterImages(3).SetPixel(i, j, GridColors.CageBackHi)
                CenterImages(4).SetPixel(i, j, GridColors.FiltBackLo)
                CenterImages(5).SetPixel(i, j, GridColors.FiltBackHi)
                CenterImages(6).SetPixel(i, j, GridColors.DoneBack)
                ' Only the outermost ring of pixels gets the selection edge colour. Everything
                ' inside it is the selection background.
                If i = 0 Or j = 0 Or i = Width - 9 Or j = Height - 9 Then
                    CenterImages(7).SetPixel(i, j, GridColors.SeleEdge)
                Else
                    CenterImages(7).SetPixel(i, j, GridColors.SeleBack)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Top strips are (Width - 6) x 4, which is 39 x 4 at Height 45. Row 0 is the outer edge of the
    ''' cell and row 3 faces the centre.
    ''' </summary>
    Private Shared Sub PrepareTopImages()
        ' initialize top images
        For j As Integer = 0 To 11
            TopImages(j) = New Bitmap(Width - 6, 4)
        Next
        ' paint top images
        For j As Integer = 0 To 3
            For i As Integer = 0 To Width - 7
                TopImages(0).SetPixel(i, j, GridColors.EmptyBack) ' Empty
                TopImages(1).SetPixel(i, j, GridColors.DoneEmpty) ' Vacant
                ' In the cage, filter and done slots (2 to 6), rows 0 and 1 are grid background,
                ' row 2 is the dashed cage line, and row 3 is a light line next to the centre.
                Select Case j
                    Case 0, 1
                        TopImages(2).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        TopImages(3).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        TopImages(4).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        TopImages(5).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        TopImages(6).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                    Case 2
                        ' Every fifth pixel of the dash row takes the background colour, which
                        ' makes four dash pixels followed by one gap. Across 39 pixels, the gaps
                        ' fall at x = 2, 7, ..., 37, which is 8 gaps. The count restarts at 0 in
                        ' every strip, so the dash phase is the same in each cell.
                        If i Mod 5 = 2 Then
                            TopImages(2).SetPixel(i, j, GridColors.CageBackLo) ' Cage-Lo
                            TopImages(3).SetPixel(i, j, GridColors.CageBackHi) ' Cage-Hi
                            TopImages(4).SetPixel(i, j, GridColors.FiltBackLo) ' Filt-Lo
                            TopImages(5).SetPixel(i, j, GridColors.FiltBackHi) ' Filt-Hi
                            TopImages(6).SetPixel(i, j, GridColors.DoneBack) ' Vals-Hi
                        Else
                            TopImages(2).SetPixel(i, j, GridColors.DashLo) ' Cage-Lo
                            TopImages(3).SetPixel(i, j, GridColors.DashHi) ' Cage-Hi
                            TopImages(4).SetPixel(i, j, GridColors.DashLo) ' Filt-Lo
                            TopImages(5).SetPixel(i, j, GridColors.DashHi) ' Filt-Hi
                            TopImages(6).SetPixel(i, j, GridColors.DashDone) ' Vals-Hi
                        End If
                    Case 3
                        TopImages(2).SetPixel(i, j, GridColors.CageLite) ' Cage-Lo
                        TopImages(3).SetPixel(i, j, GridColors.CageLite) ' Cage-Hi
                        TopImages(4).SetPixel(i, j, GridColors.FiltLite) ' Filt-Lo
                        TopImages(5).SetPixel(i, j, GridColors.FiltLite) ' Filt-Hi
                        TopImages(6).SetPixel(i, j, GridColors.DoneLite) ' Vals-Hi
                End Select
                ' Selection strips keep only the light line, moved to the outermost row 0. The
                ' other three rows take the matching slot's background, with no dash.
                If j = 0 Then ' selection layer - selected
                    TopImages(7).SetPixel(i, j, GridColors.CageLite)
                    TopImages(8).SetPixel(i, j, GridColors.CageLite)
                    TopImages(9).SetPixel(i, j, GridColors.FiltLite)
                    TopImages(10).SetPixel(i, j, GridColors.FiltLite)
                    TopImages(11).SetPixel(i, j, GridColors.DoneLite)
                Else ' selection layer - deselected
                    TopImages(7).SetPixel(i, j, GridColors.CageBackLo)
                    TopImages(8).SetPixel(i, j, GridColors.CageBackHi)
                    TopImages(9).SetPixel(i, j, GridColors.FiltBackLo)
                    TopImages(10).SetPixel(i, j, GridColors.FiltBackHi)
                    TopImages(11).SetPixel(i, j, GridColors.DoneBack)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Left strips are 4 x (Height - 6), the top layout turned on its side. Column 0 is the outer
    ''' edge and column 3 faces the centre, with the dash in column 2.
    ''' </summary>
    Private Shared Sub PrepareLeftImages()
        ' initialize left images
        For j As Integer = 0 To 11
            ' This is 4 x 39 at Height 45. Here i is the column and j the row, the reverse of the
            ' top routine, so the loop bounds stay 0..3 for i and 0..Height - 7 for j.
            LeftImages(j) = New Bitmap(4, Height - 6)
        Next
        ' paint left images
        For i As Integer = 0 To 3
            For j As Integer = 0 To Height - 7
                LeftImages(0).SetPixel(i, j, GridColors.EmptyBack) ' Empty
                LeftImages(1).SetPixel(i, j, GridColors.DoneEmpty) ' Vacant
                ' The column layout matches the top strips' row layout: two columns of grid
                ' background, a dashed column (j Mod 5 = 2 is a gap), then a light column.
                Select Case i
                    Case 0, 1
                        LeftImages(2).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        LeftImages(3).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        LeftImages(4).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        LeftImages(5).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        LeftImages(6).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                    Case 2
                        If j Mod 5 = 2 Then
                            LeftImages(2).SetPixel(i, j, GridColors.CageBackLo) ' Cage-Lo
                            LeftImages(3).SetPixel(i, j, GridColors.CageBackHi) ' Cage-Hi
                            LeftImages(4).SetPixel(i, j, GridColors.FiltBackLo) ' Filt-Lo
                            LeftImages(5).SetPixel(i, j, GridColors.FiltBackHi) ' Filt-Hi
                            LeftImages(6).SetPixel(i, j, GridColors.DoneBack) ' Vals-Hi
                        Else
                            LeftImages(2).SetPixel(i, j, GridColors.DashLo) ' Cage-Lo
                            LeftImages(3).SetPixel(i, j, GridColors.DashHi) ' Cage-Hi
                            LeftImages(4).SetPixel(i, j, GridColors.DashLo) ' Filt-Lo
                            LeftImages(5).SetPixel(i, j, GridColors.DashHi) ' Filt-Hi
                            LeftImages(6).SetPixel(i, j, GridColors.DashDone) ' Vals-Hi
                        End If
                    Case 3
                        LeftImages(2).SetPixel(i, j, GridColors.CageLite) ' Cage-Lo
                        LeftImages(3).SetPixel(i, j, GridColors.CageLite) ' Cage-Hi
                        LeftImages(4).SetPixel(i, j, GridColors.FiltLite) ' Filt-Lo
                        LeftImages(5).SetPixel(i, j, GridColors.FiltLite) ' Filt-Hi
                        LeftImages(6).SetPixel(i, j, GridColors.DoneLite) ' Vals-Hi
                End Select
                If i = 0 Then ' selection layer - selected
                    LeftImages(7).SetPixel(i, j, GridColors.CageLite)
                    LeftImages(8).SetPixel(i, j, GridColors.CageLite)
                    LeftImages(9).SetPixel(i, j, GridColors.FiltLite)
                    LeftImages(10).SetPixel(i, j, GridColors.FiltLite)
                    LeftImages(11).SetPixel(i, j, GridColors.DoneLite)
                Else ' selection layer - deselected
                    LeftImages(7).SetPixel(i, j, GridColors.CageBackLo)
                    LeftImages(8).SetPixel(i, j, GridColors.CageBackHi)
                    LeftImages(9).SetPixel(i, j, GridColors.FiltBackLo)
                    LeftImages(10).SetPixel(i, j, GridColors.FiltBackHi)
                    LeftImages(11).SetPixel(i, j, GridColors.DoneBack)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Bottom strips are (Width - 6) x 4, the top layout mirrored. Row 0 faces the centre and row 3
    ''' is the outer edge.
    ''' </summary>
    Private Shared Sub PrepareBottomImages()
        ' initialize bottom images
        For i As Integer = 0 To 11
            BottomImages(i) = New Bitmap(Width - 6, 4)
        Next
        ' paint bottom images
        For j As Integer = 0 To 3
            For i As Integer = 0 To Width - 7
                BottomImages(0).SetPixel(i, j, GridColors.EmptyBack) ' Empty
                BottomImages(1).SetPixel(i, j, GridColors.DoneEmpty) ' Vacant
                ' From the centre outward: a dark shading row, the dashed cage line, an EdgeDark
                ' row, then grid background. The dash gaps use the same i Mod 5 = 2 rule as the
                ' top strips.
                Select Case j
                    Case 0
                        BottomImages(2).SetPixel(i, j, GridColors.CageDarkLo) ' Cage-Lo
                        BottomImages(3).SetPixel(i, j, GridColors.CageDarkHi) ' Cage-Hi
                        BottomImages(4).SetPixel(i, j, GridColors.FiltDark) ' Filt-Lo
                        BottomImages(5).SetPixel(i, j, GridColors.FiltDark) ' Filt-Hi
                        BottomImages(6).SetPixel(i, j, GridColors.DoneDark) ' Vals-Hi
                    Case 1
                        If i Mod 5 = 2 Then
                            BottomImages(2).SetPixel(i, j, GridColors.CageBackLo) ' Cage-Lo
                            BottomImages(3).SetPixel(i, j, GridColors.CageBackHi) ' Cage-Hi
                            BottomImages(4).SetPixel(i, j, GridColors.FiltBackLo) ' Filt-Lo
                            BottomImages(5).SetPixel(i, j, GridColors.FiltBackHi) ' Filt-Hi
                            BottomImages(6).SetPixel(i, j, GridColors.DoneBack) ' Vals-Hi
                        Else
                            BottomImages(2).SetPixel(i, j, GridColors.DashLo) ' Cage-Lo
                            BottomImages(3).SetPixel(i, j, GridColors.DashHi) ' Cage-Hi
                            BottomImages(4).SetPixel(i, j, GridColors.DashLo) ' Filt-Lo
                            BottomImages(5).SetPixel(i, j, GridColors.DashHi) ' Filt-Hi
                            BottomImages(6).SetPixel(i, j, GridColors.DashDone) ' Vals-Hi
                        End If
                    Case 2
                        BottomImages(2).SetPixel(i, j, GridColors.EdgeDark) ' Cage-Lo
                        BottomImages(3).SetPixel(i, j, GridColors.EdgeDark) ' Cage-Hi
                        BottomImages(4).SetPixel(i, j, GridColors.EdgeDark) ' Filt-Lo
                        BottomImages(5).SetPixel(i, j, GridColors.EdgeDark) ' Filt-Hi
                        BottomImages(6).SetPixel(i, j, GridColors.EdgeDark) ' Vals-Hi
                    Case 3
                        BottomImages(2).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        BottomImages(3).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Hi
                        BottomImages(4).SetPixel(i, j, GridColors.EdgeBack) ' Filt-Lo
                        BottomImages(5).SetPixel(i, j, GridColors.EdgeBack) ' Filt-Hi
                        BottomImages(6).SetPixel(i, j, GridColors.EdgeBack) ' Vals-Hi
                End Select
                ' The selection edge goes on the outermost row 3, dark where the top and left
                ' strips are light. The other rows take the matching slot's background.
                If j = 3 Then ' selection layer - selected
                    BottomImages(7).SetPixel(i, j, GridColors.CageDarkHi)
                    BottomImages(8).SetPixel(i, j, GridColors.CageDarkHi)
                    BottomImages(9).SetPixel(i, j, GridColors.FiltDark)
                    BottomImages(10).SetPixel(i, j, GridColors.FiltDark)
                    BottomImages(11).SetPixel(i, j, GridColors.DoneDark)
                Else ' selection layer - deselected
                    BottomImages(7).SetPixel(i, j, GridColors.CageBackLo)
                    BottomImages(8).SetPixel(i, j, GridColors.CageBackHi)
                    BottomImages(9).SetPixel(i, j, GridColors.FiltBackLo)
                    BottomImages(10).SetPixel(i, j, GridColors.FiltBackHi)
                    BottomImages(11).SetPixel(i, j, GridColors.DoneBack)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Right strips are 4 x (Height - 6), the bottom layout turned on its side. Column 0 faces the
    ''' centre and column 3 is the outer edge.
    ''' </summary>
    Private Shared Sub PrepareRightImages()
        ' initialize right images
        For i As Integer = 0 To 11
            RightImages(i) = New Bitmap(4, Height - 6)
        Next
        ' paint right images
        For i As Integer = 0 To 3
            For j As Integer = 0 To Height - 7
                RightImages(0).SetPixel(i, j, GridColors.EmptyBack) ' Empty
                RightImages(1).SetPixel(i, j, GridColors.DoneEmpty) ' Vacant
                ' From the centre outward: a dark shading column, the dashed column, an EdgeDark
                ' column, then grid background. The same column order is used by the right-hand
                ' corner tiles built by ConT and ConB.
                Select Case i
                    Case 0
                        RightImages(2).SetPixel(i, j, GridColors.CageDarkLo) ' Cage-Lo
                        RightImages(3).SetPixel(i, j, GridColors.CageDarkHi) ' Cage-Hi
                        RightImages(4).SetPixel(i, j, GridColors.FiltDark) ' Filt-Lo
                        RightImages(5).SetPixel(i, j, GridColors.FiltDark) ' Filt-Hi
                        RightImages(6).SetPixel(i, j, GridColors.DoneDark) ' Vals-Hi
                    Case 1
                        If j Mod 5 = 2 Then
                            RightImages(2).SetPixel(i, j, GridColors.CageBackLo) ' Cage-Lo
                            RightImages(3).SetPixel(i, j, GridColors.CageBackHi) ' Cage-Hi
                            RightImages(4).SetPixel(i, j, GridColors.FiltBackLo) ' Filt-Lo
                            RightImages(5).SetPixel(i, j, GridColors.FiltBackHi) ' Filt-Hi
                            RightImages(6).SetPixel(i, j, GridColors.DoneBack) ' Vals-Hi
                        Else
                            RightImages(2).SetPixel(i, j, GridColors.DashLo) ' Cage-Lo
                            RightImages(3).SetPixel(i, j, GridColors.DashHi) ' Cage-Hi
                            RightImages(4).SetPixel(i, j, GridColors.DashLo) ' Filt-Lo
                            RightImages(5).SetPixel(i, j, GridColors.DashHi) ' Filt-Hi
                            RightImages(6).SetPixel(i, j, GridColors.DashDone) ' Vals-Hi
                        End If
                    Case 2
                        RightImages(2).SetPixel(i, j, GridColors.EdgeDark) ' Cage-Lo
                        RightImages(3).SetPixel(i, j, GridColors.EdgeDark) ' Cage-Hi
                        RightImages(4).SetPixel(i, j, GridColors.EdgeDark) ' Filt-Lo
                        RightImages(5).SetPixel(i, j, GridColors.EdgeDark) ' Filt-Hi
                        RightImages(6).SetPixel(i, j, GridColors.EdgeDark) ' Vals-Hi
                    Case 3
                        RightImages(2).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Lo
                        RightImages(3).SetPixel(i, j, GridColors.EdgeBack) ' Cage-Hi
                        RightImages(4).SetPixel(i, j, GridColors.EdgeBack) ' Filt-Lo
                        RightImages(5).SetPixel(i, j, GridColors.EdgeBack) ' Filt-Hi
                        RightImages(6).SetPixel(i, j, GridColors.EdgeBack) ' Vals-Hi
                End Select
                ' The selection edge sits in the outermost column 3, matching row 3 of the bottom
                ' strips.
                If i = 3 Then ' selection layer - selected
                    RightImages(7).SetPixel(i, j, GridColors.CageDarkHi)
                    RightImages(8).SetPixel(i, j, GridColors.CageDarkHi)
                    RightImages(9).SetPixel(i, j, GridColors.FiltDark)
                    RightImages(10).SetPixel(i, j, GridColors.FiltDark)
                    RightImages(11).SetPixel(i, j, GridColors.DoneDark)
                Else ' selection layer - deselected
                    RightImages(7).SetPixel(i, j, GridColors.CageBackLo)
                    RightImages(8).SetPixel(i, j, GridColors.CageBackHi)
                    RightImages(9).SetPixel(i, j, GridColors.FiltBackLo)
                    RightImages(10).SetPixel(i, j, GridColors.FiltBackHi)
                    RightImages(11).SetPixel(i, j, GridColors.DoneBack)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Corner tiles are 4 x 4, the same thickness as the edge strips, so each tile row or column
    ''' lines up with a strip row or column. Only slots 0 and 1 pass True as the first CageColors
    ''' argument.
    ''' </summary>
    Private Shared Sub PrepareTopLeftImages()
        ' initialize images
        For i As Integer = 0 To 26
            ' These 4 x 4 tiles line up with the 4-pixel thickness of the edge strips.
            TopLeftImages(i) = New Bitmap(4, 4)
        Next
        ' paint topleft layers
        ' case 00 = EMPTY
        PrepareCornerImagesEmpty(TopLeftImages(0), New CageColors(True, False, False, False))
        ' case 01 = EMPTY-SELECTED
        PrepareCornerImagesEmpty(TopLeftImages(1), New CageColors(True, True, False, False))
        ' Sum1 versions 2-6
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = A1 2L,2H, X1,X2 1L,1H
        PrepareTopLeftImagesConLT(TopLeftImages(2), New CageColors(False, False, False, False))
        ' Slots 2 to 6: the light line runs along both the top row and the left column, over the
        ' cell background.
        PrepareTopLeftImagesConLT(TopLeftImages(3), New CageColors(False, False, False, True))
        PrepareTopLeftImagesConLT(TopLeftImages(4), New CageColors(False, False, True, False))
        PrepareTopLeftImagesConLT(TopLeftImages(5), New CageColors(False, False, True, True))
        PrepareTopLeftImagesConLT(TopLeftImages(6), New CageColors(False, True, False, False))
        ' Slots 7 to 11 repeat the top strip's rows, so the horizontal dash carries through the
        ' corner. False leaves the light row running to the right-hand pixel.
        PrepareTopLRImagesConLR(TopLeftImages(7), New CageColors(False, False, False, False), False)
        PrepareTopLRImagesConLR(TopLeftImages(8), New CageColors(False, False, False, True), False)
        PrepareTopLRImagesConLR(TopLeftImages(9), New CageColors(False, False, True, False), False)
        PrepareTopLRImagesConLR(TopLeftImages(10), New CageColors(False, False, True, True), False)
        PrepareTopLRImagesConLR(TopLeftImages(11), New CageColors(False, True, False, False), False)
        ' Slots 12 to 16 repeat the left strip's columns, so the vertical dash carries through the
        ' corner.
        PrepareTopLeftImagesConT(TopLeftImages(12), New CageColors(False, False, False, False))
        PrepareTopLeftImagesConT(TopLeftImages(13), New CageColors(False, False, False, True))
        PrepareTopLeftImagesConT(TopLeftImages(14), New CageColors(False, False, True, False))
        PrepareTopLeftImagesConT(TopLeftImages(15), New CageColors(False, False, True, True))
        PrepareTopLeftImagesConT(TopLeftImages(16), New CageColors(False, True, False, False))
        ' Slots 17 to 21 are grid background with only a short dash turn toward the inner corner.
        PrepareTopLeftImagesConNone(TopLeftImages(17), New CageColors(False, False, False, False))
        PrepareTopLeftImagesConNone(TopLeftImages(18), New CageColors(False, False, False, True))
        PrepareTopLeftImagesConNone(TopLeftImages(19), New CageColors(False, False, True, False))
        PrepareTopLeftImagesConNone(TopLeftImages(20), New CageColors(False, False, True, True))
        PrepareTopLeftImagesConNone(TopLeftImages(21), New CageColors(False, True, False, False))
        ' Slots 22 to 26 carry both the horizontal and the vertical dash across the whole tile.
        PrepareTopLeftImagesCorner(TopLeftImages(22), New CageColors(False, False, False, False))
        PrepareTopLeftImagesCorner(TopLeftImages(23), New CageColors(False, False, False, True))
        PrepareTopLeftImagesCorner(TopLeftImages(24), New CageColors(False, False, True, False))
        PrepareTopLeftImagesCorner(TopLeftImages(25), New CageColors(False, False, True, True))
        PrepareTopLeftImagesCorner(TopLeftImages(26), New CageColors(False, True, False, False))
    End Sub

    ''' <summary>
    ''' This uses the same slot grouping and the same five CageColors flag sets as the top-left
    ''' tiles, with the shapes mirrored top to bottom.
    ''' </summary>
    Private Shared Sub PrepareBottomLeftImages()
        ' initialize images
        For i As Integer = 0 To 26
            BottomLeftImages(i) = New Bitmap(4, 4)
        Next
        ' paint bottomleft layers
        ' case 00 = EMPTY
        PrepareCornerImagesEmpty(BottomLeftImages(0), New CageColors(True, False, False, False))
        ' case 01 = EMPTY-SELECTED
        PrepareCornerImagesEmpty(BottomLeftImages(1), New CageColors(True, True, False, False))
        ' Sum1 versions 2-6
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = A1 2L,2H, X1,X2 1L,1H
        PrepareBottomLeftImagesConLB(BottomLeftImages(2), New CageColors(False, False, False, False))
        PrepareBottomLeftImagesConLB(BottomLeftImages(3), New CageColors(False, False, False, True))
        PrepareBottomLeftImagesConLB(BottomLeftImages(4), New CageColors(False, False, True, False))
        PrepareBottomLeftImagesConLB(BottomLeftImages(5), New CageColors(False, False, True, True))
        PrepareBottomLeftImagesConLB(BottomLeftImages(6), New CageColors(False, True, False, False))
        ' Sum2 & Sum3 versions 7-11
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = L0C0, L0C1 
        '      4 5 = L1C0, L1C1  
        PrepareBottomLRImagesConLR(BottomLeftImages(7), New CageColors(False, False, False, False), False)
        ' False marks the left-hand tile, so the top-left pixel of the dark row becomes
        ' background.
        PrepareBottomLRImagesConLR(BottomLeftImages(8), New CageColors(False, False, False, True), False)
        PrepareBottomLRImagesConLR(BottomLeftImages(9), New CageColors(False, False, True, False), False)
        PrepareBottomLRImagesConLR(BottomLeftImages(10), New CageColors(False, False, True, True), False)
        PrepareBottomLRImagesConLR(BottomLeftImages(11), New CageColors(False, True, False, False), False)
        ' Sum3 version 12-16
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = L1C0L, L1C1L 
        '      4 5 = L1C0H, L1C1H  
        PrepareBottomLeftImagesConB(BottomLeftImages(12), New CageColors(False, False, False, False))
        PrepareBottomLeftImagesConB(BottomLeftImages(13), New CageColors(False, False, False, True))
        PrepareBottomLeftImagesConB(BottomLeftImages(14), New CageColors(False, False, True, False))
        PrepareBottomLeftImagesConB(BottomLeftImages(15), New CageColors(False, False, True, True))
        PrepareBottomLeftImagesConB(BottomLeftImages(16), New CageColors(False, True, False, False))
        PrepareBottomLeftImagesConNone(BottomLeftImages(17), New CageColors(False, False, False, False))
        PrepareBottomLeftImagesConNone(BottomLeftImages(18), New CageColors(False, False, False, True))
        PrepareBottomLeftImagesConNone(BottomLeftImages(19), New CageColors(False, False, True, False))
        PrepareBottomLeftImagesConNone(BottomLeftImages(20), New CageColors(False, False, True, True))
        PrepareBottomLeftImagesConNone(BottomLeftImages(21), New CageColors(False, True, False, False))
        PrepareBottomLeftImagesCorner(BottomLeftImages(22), New CageColors(False, False, False, False))
        PrepareBottomLeftImagesCorner(BottomLeftImages(23), New CageColors(False, False, False, True))
        PrepareBottomLeftImagesCorner(BottomLeftImages(24), New CageColors(False, False, True, False))
        PrepareBottomLeftImagesCorner(BottomLeftImages(25), New CageColors(False, False, True, True))
        PrepareBottomLeftImagesCorner(BottomLeftImages(26), New CageColors(False, True, False, False))
    End Sub

    ''' <summary>
    ''' This uses the same slot grouping and flag sets as the other corners, with the shapes
    ''' mirrored into the bottom-right corner.
    ''' </summary>
    Private Shared Sub PrepareBottomRightImages()
        ' initialize images
        For i As Integer = 0 To 26
            BottomRightImages(i) = New Bitmap(4, 4)
        Next
        ' paint bottomright layers
        ' case 00 = EMPTY
        PrepareCornerImagesEmpty(BottomRightImages(0), New CageColors(True, False, False, False))
        ' case 01 = EMPTY-SELECTED
        PrepareCornerImagesEmpty(BottomRightImages(1), New CageColors(True, True, False, False))
        ' Sum1 versions 2-6
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = A1 2L,2H, X1,X2 1L,1H
        PrepareBottomRightImagesConLB(BottomRightImages(2), New CageColors(False, False, False, False))
        PrepareBottomRightImagesConLB(BottomRightImages(3), New CageColors(False, False, False, True))
        PrepareBottomRightImagesConLB(BottomRightImages(4), New CageColors(False, False, True, False))
        PrepareBottomRightImagesConLB(BottomRightImages(5), New CageColors(False, False, True, True))
        PrepareBottomRightImagesConLB(BottomRightImages(6), New CageColors(False, True, False, False))
        ' Sum2 & Sum3 versions 7-11
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = L0C0, L0C1 
        '      4 5 = L1C0, L1C1  
        PrepareBottomLRImagesConLR(BottomRightImages(7), New CageColors(False, False, False, False), True)
        ' True marks the right-hand tile, so the dark row runs the full width of the tile.
        PrepareBottomLRImagesConLR(BottomRightImages(8), New CageColors(False, False, False, True), True)
        PrepareBottomLRImagesConLR(BottomRightImages(9), New CageColors(False, False, True, False), True)
        PrepareBottomLRImagesConLR(BottomRightImages(10), New CageColors(False, False, True, True), True)
        PrepareBottomLRImagesConLR(BottomRightImages(11), New CageColors(False, True, False, False), True)
        ' Sum2 & Sum3 versions 12-16
        ' No Filters
        '      0 1 = 00,01 EMPTY
        '      2 3 = L0C0, L0C1 
        '      4 5 = L1C0, L1C1  
        PrepareBottomRightImagesConB(BottomRightImages(12), New CageColors(False, False, False, False))
        PrepareBottomRightImagesConB(BottomRightImages(13), New CageColors(False, False, False, True))
        PrepareBottomRightImagesConB(BottomRightImages(14), New CageColors(False, False, True, False))
        PrepareBottomRightImagesConB(BottomRightImages(15), New CageColors(False, False, True, True))
        PrepareBottomRightImagesConB(BottomRightImages(16), New CageColors(False, True, False, False))
        PrepareBottomRightImagesConNone(BottomRightImages(17), New CageColors(False, False, False, False))
        PrepareBottomRightImagesConNone(BottomRightImages(18), New CageColors(False, False, False, True))
        PrepareBottomRightImagesConNone(BottomRightImages(19), New CageColors(False, False, True, False))
        PrepareBottomRightImagesConNone(BottomRightImages(20), New CageColors(False, False, True, True))
        PrepareBottomRightImagesConNone(BottomRightImages(21), New CageColors(False, True, False, False))
        PrepareBottomRightImagesCorner(BottomRightImages(22), New CageColors(False, False, False, False))
        PrepareBottomRightImagesCorner(BottomRightImages(23), New CageColors(False, False, False, True))
        PrepareBottomRightImagesCorner(BottomRightImages(24), New CageColors(False, False, True, False))
        PrepareBottomRightImagesCorner(BottomRightImages(25), New CageColors(False, False, True, True))
        PrepareBottomRightImagesCorner(BottomRightImages(26), New CageColors(False, True, False, False))
    End Sub

    ''' <summary>
    ''' This uses the same grouping as the other corners. Slots 7 to 11 share the top-left builder
    ''' with R = True.
    ''' </summary>
    Private Shared Sub PrepareTopRightImages()
        '     00 = EMPTY
        '   01 = EMPTY-SELECTED
        '   02 = A L A , L L L, 1 L H, LC L
        '   03 = A L A , L L L, 1 L L, LC L
        '   04 = A L A , H L L, 1 L H, LC L
        '   05 = A L A , H L L, 1 L L, LC L all -{DARK}=HIGH
        '   06 = A L A , L L, 1 L H, LC L
        '   07 = LR L, L L, 1 H C, LC H 
        '   08 = LR L, L L, 1 H C, LC L 
        '   09 = LR L, H L, 1 H C, LC H 
        '   10 = LR L, H L, 1 L C, LC H 
        '   11 = LR L, H L, 1 L C, LC L  
        '   12 = A L B , L L L, 1 H L, LC H
        '   13 = A L B , L L L, 1 H L, LC L
        '   14 = A L B , H L L, 1 H L, LC H
        '   15 = A L B , H L L, 1 H L, LC L
        '   16 = A L B , L L, 1 H L, LC H all
        '   17 = NONE , L L, L H L, L L
        '   18 = NONE , L L, L L L, L L
        '   19 = NONE , H L, L H L, L L
        '   20 = NONE , H L, L L L, L L
        '   21 = NONE , L, L H L, L L all
        '   22 = Al B , L L, L H L, L L
        '   23 = Al B , L L, L L L, L L
        '   24 = Al B , H L, L H L, L L
        '   25 = Al B , H L, L L L, L L 
        '   26 = Al B , L, L H L, L L all

        ' initialize images
        For i As Integer = 0 To 26
            ' All 27 tiles are 4 x 4, matching the edge strip thickness.
            TopRightImages(i) = New Bitmap(4, 4)
        Next
        ' paint top right layers
        '   00 = EMPTY
        PrepareCornerImagesEmpty(TopRightImages(0), New CageColors(True, False, False, False))
        '   01 = EMPTY-SELECTED
        PrepareCornerImagesEmpty(TopRightImages(1), New CageColors(True, True, False, False))
        '   02 = A L A , L L L, 1 L H, LC L
        PrepareTopRightImagesConLT(TopRightImages(2), New CageColors(False, False, False, False))
        '   03 = A L A , L L L, 1 L L, LC L
        PrepareTopRightImagesConLT(TopRightImages(3), New CageColors(False, False, False, True))
        '   04 = A L A , H L L, 1 L H, LC L
        PrepareTopRightImagesConLT(TopRightImages(4), New CageColors(False, False, True, False))
        '   05 = A L A , H L L, 1 L L, LC L all -{DARK}=HIGH
        PrepareTopRightImagesConLT(TopRightImages(5), New CageColors(False, False, True, True))
        '   06 = A L A , L L, 1 L H, LC L
        PrepareTopRightImagesConLT(TopRightImages(6), New CageColors(False, True, False, False))
        '   07 = LR L, L L, 1 H C, LC H 
        PrepareTopLRImagesConLR(TopRightImages(7), New CageColors(False, False, False, False), True)
        '   08 = LR L, L L, 1 H C, LC L 
        PrepareTopLRImagesConLR(TopRightImages(8), New CageColors(False, False, False, True), True)
        '   09 = LR L, H L, 1 H C, LC H 
        PrepareTopLRImagesConLR(TopRightImages(9), New CageColors(False, False, True, False), True)
        '   10 = LR L, H L, 1 L C, LC H 
        PrepareTopLRImagesConLR(TopRightImages(10), New CageColors(False, False, True, True), True)
        '   11 = LR L, H L, 1 L C, LC L  
        PrepareTopLRImagesConLR(TopRightImages(11), New CageColors(False, True, False, False), True)
        '   12 = A L B , L L L, 1 H L, LC H
        PrepareTopRightImagesConT(TopRightImages(12), New CageColors(False, False, False, False))
        '   13 = A L B , L L L, 1 H L, LC L
        PrepareTopRightImagesConT(TopRightImages(13), New CageColors(False, False, False, True))
        '   14 = A L B , H L L, 1 H L, LC H
        PrepareTopRightImagesConT(TopRightImages(14), New CageColors(False, False, True, False))
        '   15 = A L B , H L L, 1 H L, LC L
        PrepareTopRightImagesConT(TopRightImages(15), New CageColors(False, False, True, True))
        '   16 = A L B , L L, 1 H L, LC H all
        PrepareTopRightImagesConT(TopRightImages(16), New CageColors(False, True, False, False))
        '   17 = NONE , L L, L H L, L L
        PrepareTopRightImagesConNone(TopRightImages(17), New CageColors(False, False, False, False))
        '   18 = NONE , L L, L L L, L L
        PrepareTopRightImagesConNone(TopRightImages(18), New CageColors(False, False, False, True))
        '   19 = NONE , H L, L H L, L L
        PrepareTopRightImagesConNone(TopRightImages(19), New CageColors(False, False, True, False))
        '   20 = NONE , H L, L L L, L L
        PrepareTopRightImagesConNone(TopRightImages(20), New CageColors(False, False, True, True))
        '   21 = NONE , L, L H L, L L all
        PrepareTopRightImagesConNone(TopRightImages(21), New CageColors(False, True, False, False))
        '   22 = Al B , L L, L H L, L L
        PrepareTopRightImagesCorner(TopRightImages(22), New CageColors(False, False, False, False))
        '   23 = Al B , L L, L L L, L L
        PrepareTopRightImagesCorner(TopRightImages(23), New CageColors(False, False, False, True))
        '   24 = Al B , H L, L H L, L L
        PrepareTopRightImagesCorner(TopRightImages(24), New CageColors(False, False, True, False))
        '   25 = Al B , H L, L L L, L L 
        PrepareTopRightImagesCorner(TopRightImages(25), New CageColors(False, False, True, True))
        '   26 = Al B , L, L H L, L L all
        PrepareTopRightImagesCorner(TopRightImages(26), New CageColors(False, True, False, False))
    End Sub

    '  topleft layers are a 4x4 bitmaps 
    '
    '  L L L L
    '  L C C C
    '  L C C C
    '  L C C C
    '

    Private Shared Sub PrepareTopLeftImagesConLT(ByVal bm As Bitmap, ByVal cc As CageColors)
        ' Row 0 and column 0 are light and the other nine pixels are background. This repeats the
        ' diagram above.
        bm.SetPixel(0, 0, cc.Lite) ' x00a LITE
        bm.SetPixel(1, 0, cc.Lite) ' x00b LITE
        bm.SetPixel(2, 0, cc.Lite) ' x00c LITE
        bm.SetPixel(3, 0, cc.Lite) ' x00d LITE
        For i As Integer = 1 To 3
            bm.SetPixel(0, i, cc.Lite) ' LITE
            bm.SetPixel(1, i, cc.Back) ' BACK
            bm.SetPixel(2, i, cc.Back) ' BACK
            bm.SetPixel(3, i, cc.Back) ' BACK
        Next
    End Sub

    ''' <summary>
    ''' Rows 0 to 3 copy a top strip's rows (background, background, dash, light), so the tile
    ''' continues the horizontal edge. The top-left and top-right corners share this builder, told
    ''' apart by R.
    ''' </summary>
    Private Shared Sub PrepareTopLRImagesConLR(ByVal bm As Bitmap, ByVal cc As CageColors, ByVal R As Boolean)
        For i As Integer = 0 To 3
            bm.SetPixel(i, 0, GridColors.EdgeBack)
            bm.SetPixel(i, 1, GridColors.EdgeBack)
            bm.SetPixel(i, 2, cc.Dash)
            bm.SetPixel(i, 3, cc.Lite)
        Next
        ' clean up lower right hand bit according to whether we are on left (False) or right (True)
        If R Then
            ' On the right-hand tile, the last pixel of the light row becomes background, so the
            ' light line stops one pixel short of the corner.
            bm.SetPixel(3, 3, cc.Back)
        End If
    End Sub

    ''' <summary>
    ''' Columns 0 to 3 copy a left strip's columns (background, background, dash, light), so the
    ''' tile continues the vertical edge.
    ''' </summary>
    Private Shared Sub PrepareTopLeftImagesConT(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            bm.SetPixel(0, i, GridColors.EdgeBack)
            bm.SetPixel(1, i, GridColors.EdgeBack)
            bm.SetPixel(2, i, cc.Dash)
            bm.SetPixel(3, i, cc.Lite)
        Next
    End Sub

    ''' <summary>
    ''' The tile is filled with grid background first, then only the bottom-right 2 x 2 is
    ''' overdrawn. Those four pixels join the dash row 2 and the dash column 2 of the neighbouring
    ''' strips.
    ''' </summary>
    Private Shared Sub PrepareTopLeftImagesConNone(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                bm.SetPixel(i, j, GridColors.EdgeBack)
            Next
        Next
        bm.SetPixel(2, 2, cc.Dash)
        bm.SetPixel(2, 3, cc.Dash)
        bm.SetPixel(3, 2, cc.Dash)
        bm.SetPixel(3, 3, cc.Lite)
    End Sub

    ''' <summary>
    ''' Columns 0 and 1 copy the top strip's rows, column 2 is all dash, and column 3 is all light.
    ''' The tile therefore joins a horizontal and a vertical cage line.
    ''' </summary>
    Private Shared Sub PrepareTopLeftImagesCorner(ByVal bm As Bitmap, ByVal cc As CageColors)
        bm.SetPixel(0, 0, GridColors.EdgeBack)
        bm.SetPixel(0, 1, GridColors.EdgeBack)
        bm.SetPixel(0, 2, cc.Dash)
        bm.SetPixel(0, 3, cc.Lite)

        bm.SetPixel(1, 0, GridColors.EdgeBack)
        bm.SetPixel(1, 1, GridColors.EdgeBack)
        bm.SetPixel(1, 2, cc.Dash)
        bm.SetPixel(1, 3, cc.Lite)

        bm.SetPixel(2, 0, cc.Dash)
        bm.SetPixel(2, 1, cc.Dash)
        bm.SetPixel(2, 2, cc.Dash)
        bm.SetPixel(2, 3, cc.Lite)

        bm.SetPixel(3, 0, cc.Lite)
        bm.SetPixel(3, 1, cc.Lite)
        bm.SetPixel(3, 2, cc.Lite)
        bm.SetPixel(3, 3, cc.Lite)
    End Sub

    '   bottomleft layers are a 4x4 bitmaps 
    Private Shared Sub PrepareBottomLeftImagesConLB(ByVal bm As Bitmap, ByVal cc As CageColors)
        ' The light column on the left runs only over rows 0 to 2. Row 3 is background at x = 0
        ' and HalfDark for x = 1..3, which gives the tile a shaded bottom row.
        bm.SetPixel(0, 3, cc.Back) ' BACK
        bm.SetPixel(1, 3, cc.HalfDark) ' HALFDRK
        bm.SetPixel(2, 3, cc.HalfDark) ' HALFDRK
        bm.SetPixel(3, 3, cc.HalfDark) ' HALFDRK
        For i As Integer = 0 To 2
            bm.SetPixel(0, i, cc.Lite) ' LITE
            bm.SetPixel(1, i, cc.Back) ' BACK
            bm.SetPixel(2, i, cc.Back) ' BACK
            bm.SetPixel(3, i, cc.Back) ' BACK
        Next
    End Sub

    ''' <summary>
    ''' Rows 0 to 3 copy a bottom strip's rows (dark, dash, EdgeDark, background), so the tile
    ''' continues the horizontal edge. Bottom-left and bottom-right share this builder, told apart
    ''' by R.
    ''' </summary>
    Private Shared Sub PrepareBottomLRImagesConLR(ByVal bm As Bitmap, ByVal cc As CageColors, ByVal R As Boolean)
        For i As Integer = 0 To 3
            bm.SetPixel(i, 0, cc.Dark)
            bm.SetPixel(i, 1, cc.Dash)
            bm.SetPixel(i, 2, GridColors.EdgeDark)
            bm.SetPixel(i, 3, GridColors.EdgeBack)
        Next
        ' clean up upper left hand bit according to whether we are on left (False) or right (True)
        If Not R Then
            ' On the left-hand tile, the first pixel of the dark row becomes background, so the
            ' dark line starts one pixel in from the corner.
            bm.SetPixel(0, 0, cc.Back)
        End If
    End Sub

    ''' <summary>
    ''' This is the same column layout as a left strip, so the vertical dash continues straight
    ''' through the tile.
    ''' </summary>
    Private Shared Sub PrepareBottomLeftImagesConB(ByVal bm As Bitmap, ByVal cc As CageColors)
        For j As Integer = 0 To 3
            bm.SetPixel(0, j, GridColors.EdgeBack)
            bm.SetPixel(1, j, GridColors.EdgeBack)
            bm.SetPixel(2, j, cc.Dash)
            bm.SetPixel(3, j, cc.Lite)
        Next
    End Sub

    ''' <summary>
    ''' The tile is filled with grid background first. The dash and light pixels at the top right
    ''' then meet the left strip's dash column, and one EdgeDark pixel sits below them.
    ''' </summary>
    Private Shared Sub PrepareBottomLeftImagesConNone(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                bm.SetPixel(i, j, GridColors.EdgeBack)
            Next
        Next
        bm.SetPixel(2, 0, cc.Dash)
        bm.SetPixel(3, 0, cc.Lite)
        bm.SetPixel(2, 1, cc.Dash)
        bm.SetPixel(3, 1, cc.Dash)
        bm.SetPixel(3, 2, GridColors.EdgeDark)
    End Sub

    ''' <summary>
    ''' This is drawn column by column from the bottom row up. Columns 0 and 1 copy the bottom
    ''' strip's rows read upward, column 2 is dash with a dark top pixel, and column 3 is light with
    ''' a background top pixel.
    ''' </summary>
    Private Shared Sub PrepareBottomLeftImagesCorner(ByVal bm As Bitmap, ByVal cc As CageColors)
        bm.SetPixel(0, 3, GridColors.EdgeBack)
        bm.SetPixel(0, 2, GridColors.EdgeDark)
        bm.SetPixel(0, 1, cc.Dash)
        bm.SetPixel(0, 0, cc.Dark)

        bm.SetPixel(1, 3, GridColors.EdgeBack)
        bm.SetPixel(1, 2, GridColors.EdgeDark)
        bm.SetPixel(1, 1, cc.Dash)
        bm.SetPixel(1, 0, cc.Dark)

        bm.SetPixel(2, 3, cc.Dash)
        bm.SetPixel(2, 2, cc.Dash)
        bm.SetPixel(2, 1, cc.Dash)
        bm.SetPixel(2, 0, cc.Dark)

        bm.SetPixel(3, 3, cc.Lite)
        bm.SetPixel(3, 2, cc.Lite)
        bm.SetPixel(3, 1, cc.Lite)
        bm.SetPixel(3, 0, cc.Back)
    End Sub

    '   bottomright layers are a 4x4 bitmaps 
    Private Shared Sub PrepareBottomRightImagesConLB(ByVal bm As Bitmap, ByVal cc As CageColors)
        ' Row 3 and column 3 are HalfDark and the rest is background, the bottom-right counterpart
        ' of the top-left light L.
        bm.SetPixel(0, 3, cc.HalfDark) ' HALFDRK
        bm.SetPixel(1, 3, cc.HalfDark) ' HALFDRK
        bm.SetPixel(2, 3, cc.HalfDark) ' HALFDRK
        bm.SetPixel(3, 3, cc.HalfDark) ' HALFDRK
        For ij As Integer = 0 To 2
            bm.SetPixel(0, ij, cc.Back) ' BACK
            bm.SetPixel(1, ij, cc.Back) ' BACK
            bm.SetPixel(2, ij, cc.Back) ' BACK
            bm.SetPixel(3, ij, cc.HalfDark) ' HALFDRK
        Next
    End Sub

    ''' <summary>
    ''' Columns 0 to 3 copy a right strip's columns (dark, dash, EdgeDark, background), so the
    ''' vertical dash continues.
    ''' </summary>
    Private Shared Sub PrepareBottomRightImagesConB(ByVal bm As Bitmap, ByVal cc As CageColors)
        For j As Integer = 0 To 3
            bm.SetPixel(0, j, cc.Dark)
            bm.SetPixel(1, j, cc.Dash)
            bm.SetPixel(2, j, GridColors.EdgeDark)
            bm.SetPixel(3, j, GridColors.EdgeBack)
        Next
    End Sub

    ''' <summary>
    ''' Every pixel is written explicitly, so no prior fill is needed. Only the top-left 2 x 2
    ''' carries the cage colours.
    ''' </summary>
    Private Shared Sub PrepareBottomRightImagesConNone(ByVal bm As Bitmap, ByVal cc As CageColors)
        bm.SetPixel(0, 0, cc.Dark) ' DARK
        bm.SetPixel(1, 0, cc.Dash) ' DASH
        bm.SetPixel(2, 0, GridColors.EdgeDark)
        bm.SetPixel(3, 0, GridColors.EdgeBack)

        bm.SetPixel(0, 1, cc.Dash) ' DASH
        bm.SetPixel(1, 1, cc.Dash) ' DASH
        bm.SetPixel(2, 1, GridColors.EdgeDark)
        bm.SetPixel(3, 1, GridColors.EdgeBack)

        bm.SetPixel(0, 2, GridColors.EdgeDark)
        bm.SetPixel(1, 2, GridColors.EdgeDark)
        bm.SetPixel(2, 2, GridColors.EdgeDark)
        bm.SetPixel(3, 2, GridColors.EdgeBack)

        bm.SetPixel(0, 3, GridColors.EdgeBack)
        bm.SetPixel(1, 3, GridColors.EdgeBack)
        bm.SetPixel(2, 3, GridColors.EdgeBack)
        bm.SetPixel(3, 3, GridColors.EdgeBack)
    End Sub

    ''' <summary>
    ''' This is the mirror of the bottom-left corner tile. Columns 3 and 2 copy the bottom strip's
    ''' rows read upward, column 1 is dash, and column 0 is dark with a background top pixel.
    ''' </summary>
    Private Shared Sub PrepareBottomRightImagesCorner(ByVal bm As Bitmap, ByVal cc As CageColors)
        bm.SetPixel(3, 3, GridColors.EdgeBack)
        bm.SetPixel(3, 2, GridColors.EdgeDark)
        bm.SetPixel(3, 1, cc.Dash)
        bm.SetPixel(3, 0, cc.Dark)

        bm.SetPixel(2, 3, GridColors.EdgeBack)
        bm.SetPixel(2, 2, GridColors.EdgeDark)
        bm.SetPixel(2, 1, cc.Dash)
        bm.SetPixel(2, 0, cc.Dark)

        bm.SetPixel(1, 3, cc.Dash)
        bm.SetPixel(1, 2, cc.Dash)
        bm.SetPixel(1, 1, cc.Dash)
        bm.SetPixel(1, 0, cc.Dark)

        bm.SetPixel(0, 3, cc.Dark)
        bm.SetPixel(0, 2, cc.Dark)
        bm.SetPixel(0, 1, cc.Dark)
        bm.SetPixel(0, 0, cc.Back)
    End Sub

    '   topright layers are a 4x4 bitmaps 
    Private Shared Sub PrepareTopRightImagesConLT(ByVal bm As Bitmap, ByVal cc As CageColors)
        ' Row 0 is light for x = 0..2, and column 3 is HalfDark for rows 1 to 3. The meeting pixel
        ' (3, 0) is background.
        bm.SetPixel(0, 0, cc.Lite) ' x00a LITE
        bm.SetPixel(1, 0, cc.Lite) ' x00b LITE
        bm.SetPixel(2, 0, cc.Lite) ' x00c LITE
        bm.SetPixel(3, 0, cc.Back) ' x00d BACK
        For i As Integer = 1 To 3
            bm.SetPixel(0, i, cc.Back) ' BACK
            bm.SetPixel(1, i, cc.Back) ' BACK
            bm.SetPixel(2, i, cc.Back) ' BACK
            bm.SetPixel(3, i, cc.HalfDark) ' HALFDRK
        Next
    End Sub

    ''' <summary>
    ''' This is the same column layout as a right strip, the same as the bottom-right ConB tile.
    ''' </summary>
    Private Shared Sub PrepareTopRightImagesConT(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            bm.SetPixel(0, i, cc.Dark)
            bm.SetPixel(1, i, cc.Dash)
            bm.SetPixel(2, i, GridColors.EdgeDark)
            bm.SetPixel(3, i, GridColors.EdgeBack)
        Next
    End Sub

    ''' <summary>
    ''' The tile is filled with grid background first. Only rows 2 and 3 are then overdrawn with the
    ''' dash turn and one EdgeDark pixel.
    ''' </summary>
    Private Shared Sub PrepareTopRightImagesConNone(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                bm.SetPixel(i, j, GridColors.EdgeBack)
            Next
        Next

        bm.SetPixel(0, 2, cc.Dash) ' x20a DASH
        bm.SetPixel(1, 2, cc.Dash) ' x20b DASH

        bm.SetPixel(0, 3, cc.Back) ' x21a BACK
        bm.SetPixel(1, 3, cc.Dash) ' x21b DASH
        bm.SetPixel(2, 3, GridColors.EdgeDark) ' x21c EDGE DARK
    End Sub

    ''' <summary>
    ''' Columns 0 to 2 carry the right strip's dark, dash and EdgeDark for rows 0 and 1. Row 2 is
    ''' the horizontal dash and row 3 is the light line with a background first pixel.
    ''' </summary>
    Private Shared Sub PrepareTopRightImagesCorner(ByVal bm As Bitmap, ByVal cc As CageColors)
        bm.SetPixel(0, 0, cc.Dark) ' x00a DARK
        bm.SetPixel(1, 0, cc.Dash) ' x00b DASH
        bm.SetPixel(2, 0, GridColors.EdgeDark) ' x00c EDGE DARK
        bm.SetPixel(3, 0, GridColors.EdgeBack) ' x00d EDGE BACK

        bm.SetPixel(0, 1, cc.Dark) ' x01a DARK
        bm.SetPixel(1, 1, cc.Dash) ' x01b DASH
        bm.SetPixel(2, 1, GridColors.EdgeDark)
        bm.SetPixel(3, 1, GridColors.EdgeBack)

        bm.SetPixel(0, 2, cc.Dark) ' x02a DARK
        bm.SetPixel(1, 2, cc.Dash) ' x02b DASH
        bm.SetPixel(2, 2, cc.Dash) ' x02c DASH
        bm.SetPixel(3, 2, cc.Dash) ' x02d DASH

        bm.SetPixel(0, 3, cc.Back) ' x03a BACK
        bm.SetPixel(1, 3, cc.Lite) ' x03b LITE
        bm.SetPixel(2, 3, cc.Lite) ' x03c LITE
        bm.SetPixel(3, 3, cc.Lite) ' x03d LITE

    End Sub

    ''' <summary>
    ''' A single background fill for the empty corner slots, 0 and 1.
    ''' </summary>
    Private Shared Sub PrepareCornerImagesEmpty(ByVal bm As Bitmap, ByVal cc As CageColors)
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                bm.SetPixel(i, j, cc.Back)
            Next
        Next
    End Sub

End Class
