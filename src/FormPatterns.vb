''' <summary>
''' Shows the patterns of a JigsawPatterns list as a scrolling four-by-three grid, lets the user
''' pick one, and reports the pick through SelectedIndex and DialogResult. The scroll bar value is
''' the index of the pattern in the top-left slot, so slot k shows item k plus that value. Painting,
''' hit-testing and the focus frame all rely on this mapping, and scrolling or changing the
''' selection repaints the whole grid.
''' </summary>
Public Class FormPatterns

    Public Sub New(ByVal jp As JigsawPatterns)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Patterns = jp
        ' Cancel is the default, so closing through the Cancel button or the window frame reports
        ' Cancel; only Accept and a double-click set OK.
        Me.DialogResult = DialogResult.Cancel

        ' Scrolling moves one pattern at a time rather than one row, and this maximum lets the
        ' last pattern reach the top-left slot.
        Me.VScrollBar1.Maximum = jp.Items.Count - 1

    End Sub

#Region "constructor params"
    Private Patterns As JigsawPatterns

#End Region

#Region "private fields"
    Private Const Cols As Integer = 4
    Private Const Rows As Integer = 3
    Private Const PatWidth As Integer = 114
    Private Const PatHeight As Integer = 126
#End Region

#Region "public fields"
    Public SelectedIndex As Integer = 0
#End Region

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub pbPatterns_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPatterns.MouseDown
        Dim i, j, n As Integer

        ' Slot from click position, row-major over 4 columns: X=250, Y=130 gives row 1, column 2,
        ' slot 6, which is item 6 plus the scroll value. A blank slot or the margin selects nothing.
        i = e.Y \ PatHeight
        j = e.X \ PatWidth
        n = i * Cols + j
        If i >= Rows Or j >= Cols Or n + VScrollBar1.Value >= Patterns.Items.Count Then Exit Sub
        If n + VScrollBar1.Value <> SelectedIndex Then
            SelectedIndex = n + VScrollBar1.Value
            pbPatterns.Refresh()
        End If
    End Sub

    Private Sub pbPatterns_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbPatterns.Paint
        Dim i As Integer

        For i = 0 To (Rows * Cols) - 1
            ' Slots past the end of the list are left blank.
            If VScrollBar1.Value + i < Patterns.Items.Count Then PaintPattern(CType(Patterns.Items(VScrollBar1.Value + i), JigsawPattern), i, i \ Cols, i Mod Cols, e.Graphics)
        Next

    End Sub

    Private Sub PaintPattern(ByVal pt As JigsawPattern, ByVal n As Integer, ByVal row As Integer, ByVal col As Integer, ByVal g As Graphics)
        Dim tx, ty As Integer
        Dim csx, csy As Integer
        Dim c, r, n1 As Integer
        Dim cw, ch As Integer

        tx = col * PatWidth
        ty = row * PatHeight
        g.FillRectangle(SystemBrushes.AppWorkspace, tx + 2, ty + 2, 110, 110)
        g.DrawString(pt.Name, Me.Font, Brushes.Black, tx + 4, ty + PatHeight - 14)

        ' Pieces index is n1 = row * 9 + column, and each entry is a 10-pixel square on a 12-pixel
        ' pitch, so n1 = 10 sits at (16, 16) inside the slot.
        For n1 = 0 To 80
            c = n1 Mod 9 : r = n1 \ 9
            csx = tx + c * 12 + 4
            csy = ty + r * 12 + 4
            ch = 10 : cw = 10
            ' Where a neighbour holds the same piece, this cell grows 1 pixel toward it and the
            ' neighbour grows 1 pixel back, closing the 2-pixel gap. Gaps survive only between
            ' different pieces, which draws the piece outlines in the background colour.
            If r > 0 AndAlso pt.Pieces(n1 - 9) = pt.Pieces(n1) Then csy = csy - 1 : ch = ch + 1
            If r < 8 AndAlso pt.Pieces(n1 + 9) = pt.Pieces(n1) Then ch = ch + 1
            If c > 0 AndAlso pt.Pieces(n1 - 1) = pt.Pieces(n1) Then csx = csx - 1 : cw = cw + 1
            If c < 8 AndAlso pt.Pieces(n1 + 1) = pt.Pieces(n1) Then cw = cw + 1
            g.FillRectangle(Brushes.WhiteSmoke, csx, csy, cw, ch)
        Next

        If n + VScrollBar1.Value = SelectedIndex Then
            ControlPaint.DrawFocusRectangle(g, New Rectangle(tx, ty, PatWidth, PatHeight), Color.Blue, SystemColors.Control)
        End If

    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAccept.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' MouseDown runs before DoubleClick, so the pattern under the pointer is selected first; a
    ''' double-click on an empty slot accepts the earlier selection.
    ''' </summary>
    Private Sub pbPatterns_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbPatterns.DoubleClick
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        pbPatterns.Refresh()
    End Sub

End Class
