''' <summary>
''' Draws a puzzle as a grid of cells and lets mouse clicks change the pairs between them. OnPaint
''' hands drawing to Redraw, which indexes the brush tables built in the constructor. OnMouseClick
''' hands the click to HandleMouseClick, which toggles the pair across the nearest grid line and
''' raises Changed. Filter is a two-digit value code that Redraw uses to highlight matching cells,
''' and a negative Filter turns highlighting off. The four Filter methods step Filter around the
''' codes whose tens digit is no larger than the units digit.
''' </summary>
Public Class Grid

    Public Sub New()
        InitializeComponent()
        DoubleBuffered = True
        Puzzle = New Puzzle
        ' One set for each ColorSetIndex, in its order.
        ColorSets = New ColorSet() {New ColorSet(Brushes.White, Brushes.Black),
                                    New ColorSet(Brushes.LightCoral, Brushes.DarkRed),
                                    New ColorSet(Brushes.PaleGreen, Brushes.Black),
                                    New ColorSet(Brushes.LightYellow, Brushes.DarkGoldenrod),
                                    New ColorSet(Brushes.Gold, Brushes.Black)}
        ' Indexed by HintTarget. GetHint marks cells as Source, Peer or Removed, and pairs only as
        ' Removed.
        HintBacks = New SolidBrush() {Nothing, Brushes.LightSkyBlue, Brushes.LightCyan, Brushes.Plum}
        ' Index 0 of both tables is never read, since Redraw looks them up only when HintSet is
        ' above 0.
        HintBorders = New SolidBrush() {Nothing, Nothing, Nothing, Brushes.OrangeRed}
    End Sub

    ''' <summary>
    ''' Steps left along row Filter1, wrapping from the diagonal to the last column: with Puzzle.Max
    ''' 6, 33 goes to 36 and 35 goes to 34. A negative Filter is switched on at 0.
    ''' </summary>
    Public Sub FilterLeft()
        If Filter < 0 Then
            Filter = 0
        Else
            If Filter2 = Filter1 Then
                Filter = Filter1 * 10 + Puzzle.Max
            Else
                Filter -= 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' With Puzzle.Max 6, 36 wraps back to the diagonal at 33, and any other code gains 1.
    ''' </summary>
    Public Sub FilterRight()
        If Filter < 0 Then
            Filter = 0
        Else
            If Filter2 = Puzzle.Max Then
                Filter = Filter1 * 10 + Filter1
            Else
                Filter += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Steps down column Filter2 until the tens digit reaches it, then wraps to the top: 25 goes to
    ''' 35, and 55 goes to 5, the code for {0,5}.
    ''' </summary>
    Public Sub FilterDown()
        If Filter <= 0 Then
            Filter = 0
        Else
            If Filter1 < Filter2 Then
                Filter = (Filter1 + 1) * 10 + Filter2
            Else
                Filter = Filter2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Steps up column Filter2, wrapping from the top row to the diagonal: 5 goes to 55, and 35
    ''' goes to 25.
    ''' </summary>
    Public Sub FilterUp()
        If Filter <= 0 Then
            Filter = 0
        Else
            If Filter1 = 0 Then
                Filter = Filter2 * 10 + Filter2
            Else
                Filter -= 10
            End If
        End If
    End Sub

    Private Structure ColorSet
        Public Back As SolidBrush
        Public Fore As SolidBrush
        Public Sub New(bb As SolidBrush, fb As SolidBrush)
            Back = bb
            Fore = fb
        End Sub
    End Structure
    Private Enum ColorSetIndex
        Unbound = 0
        [Error] = 1
        Selected = 2
        Joined = 3
        JoinedSelected = 4
    End Enum

    Public Const CellSize = 32
    Public Const BorderWidth = 5
    Public Const co = 3

    Private ColorSets() As ColorSet
    Private HintBacks() As SolidBrush
    Private HintBorders() As SolidBrush

    Public Event Changed()

    Public Puzzle As Puzzle
    Public Filter As Integer

    Public ReadOnly Property Filter1 As Integer
        Get
            Return Filter \ 10
        End Get
    End Property
    Public ReadOnly Property Filter2 As Integer
        Get
            Return Filter Mod 10
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Redraw(e.Graphics)
    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)
        HandleMouseClick(e.X, e.Y, e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Function Diff(n1 As Integer, n2 As Integer) As Integer
        If n1 > n2 Then
            Return n1 - n2
        End If
        Return n2 - n1
    End Function

    ''' <summary>
    ''' Interior grid lines sit at r * CellSize + 2, and a click counts as near one when it is
    ''' within 11 pixels (CellSize / 3, rounded). Lines on the outer frame are never tried. dbl is
    ''' true for the right button and becomes Toggle's join flag.
    ''' </summary>
    Private Sub HandleMouseClick(X As Integer, Y As Integer, dbl As Boolean)
        Dim pair_y As Integer = -1
        Dim y_diff As Integer = 99

        Dim pair_x As Integer = -1
        Dim x_diff As Integer = 99

        Dim bottom As Integer = 2
        Dim offset As Integer = CInt(CellSize / 3)
        For r = 1 To Puzzle.Height - 1
            y_diff = Diff(r * CellSize + bottom, Y)
            If y_diff <= offset Then
                pair_y = r
                Exit For
            End If
            y_diff = 99
        Next
        For c = 1 To Puzzle.Width - 1
            x_diff = Diff(c * CellSize + bottom, X)
            If x_diff < 0 Then
                x_diff = 0 - x_diff
            End If
            If x_diff <= offset Then
                pair_x = c
                Exit For
            End If
            x_diff = 99
        Next

        If pair_y < 0 And pair_x < 0 Then
            ' no candidate
            Exit Sub
        End If
        If pair_y > 0 And pair_x > 0 Then
            ' two candidates - pick nearest
            If Diff(y_diff, x_diff) < 5 Then
                ' ambiguous
                Exit Sub
            End If
            If x_diff < y_diff Then
                pair_y = -1
            End If
        End If

        If pair_y > 0 Then
            For c = 1 To Puzzle.Width
                If X < c * CellSize Then
                    Puzzle.VerticalPairs(pair_y - 1, c - 1).Toggle(dbl)
                    RaiseEvent Changed()
                    Exit Sub
                End If
            Next
        End If

        ' Likewise, a column line toggles the horizontal pair across it in the clicked row.
        If pair_x > 0 Then
            For r = 1 To Puzzle.Height
                If Y < r * CellSize Then
                    Puzzle.HorizontalPairs(r - 1, pair_x - 1).Toggle(dbl)
                    RaiseEvent Changed()
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Paints the cells first, then the frame, the corner squares and the pair bars, so the bars
    ''' land on top of the cell fills.
    ''' </summary>
    Private Sub Redraw(g As Graphics)
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

        For y = 0 To Puzzle.Height - 1
            For x = 0 To Puzzle.Width - 1
                ' Puzzle's default property is indexed (column, row), while the pair arrays are
                ' indexed (row, column).
                Dim cellItem As Cell = Puzzle(x, y)

                ' show value
                Dim cs As ColorSetIndex = ColorSetIndex.Unbound
                ' An error beats joining, and either one beats the plain state; the filter only
                ' chooses between the plain and selected variants.
                If cellItem.IsError Then
                    cs = ColorSetIndex.Error
                ElseIf cellItem.IsJoined Then
                    If Filter < 0 OrElse Not cellItem.FilterFor(Filter) Then
                        cs = ColorSetIndex.Joined
                    Else
                        cs = ColorSetIndex.JoinedSelected
                    End If
                Else
                    If Filter < 0 OrElse Not cellItem.FilterFor(Filter) Then
                        cs = ColorSetIndex.Unbound
                    Else
                        cs = ColorSetIndex.Selected
                    End If
                End If

                ' A hint replaces only the background; the text still takes the foreground of the
                ' color set chosen above.
                If cellItem.HintSet > 0 Then
                    g.FillRectangle(HintBacks(cellItem.HintSet), x * CellSize + co, y * CellSize + co, CellSize - 1, CellSize - 1)
                Else
                    g.FillRectangle(ColorSets(cs).Back, x * CellSize + co, y * CellSize + co, CellSize - 1, CellSize - 1)
                End If
                If cellItem.Value >= 0 Then
                    g.DrawString(cellItem.Value.ToString, Font, ColorSets(cs).Fore, x * CellSize + 10, y * CellSize + 7)
                End If

            Next
        Next
        ' draw frame
        g.FillRectangle(Brushes.DarkSlateGray, 0, 0, CellSize * Puzzle.Width + co, BorderWidth)
        g.FillRectangle(Brushes.DarkSlateGray, 0, Puzzle.Height * CellSize, CellSize * Puzzle.Width + co, BorderWidth)
        g.FillRectangle(Brushes.DarkSlateGray, 0, 0, BorderWidth, CellSize * Puzzle.Height + co)
        g.FillRectangle(Brushes.DarkSlateGray, Puzzle.Width * CellSize, 0, BorderWidth, CellSize * Puzzle.Height + co)
        ' draw corners
        For r = 0 To Puzzle.Height
            ' Intersections run from 0 to Height and from 0 to Width inclusive, so a grid 3 cells
            ' wide and 2 high gets 12 squares.
            For c = 0 To Puzzle.Width
                g.FillRectangle(Brushes.Black, c * CellSize, r * CellSize, BorderWidth, BorderWidth)
            Next
        Next

        ' A horizontal pair's bar stands upright on the left edge of Cells(1) and starts below the
        ' corner square. Separation is drawn in preference to a hint.
        For Each hp As Pair In Puzzle.HorizontalPairs
            If hp.Status = PairStatus.Separated Or hp.HintSet > 0 Then
                Dim x As Integer = hp.Cells(1).X * CellSize + 1
                Dim y As Integer = hp.Cells(1).Y * CellSize + BorderWidth
                If hp.Status = PairStatus.Separated Then
                    g.FillRectangle(Brushes.SlateGray, x, y, co, CellSize - BorderWidth)
                Else
                    g.FillRectangle(HintBorders(hp.HintSet), x, y, co, CellSize - BorderWidth)
                End If
            End If
        Next
        ' Vertical pairs get the same bar turned sideways, on the top edge of Cells(1).
        For Each vp As Pair In Puzzle.VerticalPairs
            If vp.Status = PairStatus.Separated Or vp.HintSet > 0 Then
                Dim x As Integer = vp.Cells(1).X * CellSize + BorderWidth
                Dim y As Integer = vp.Cells(1).Y * CellSize + 1
                If vp.Status = PairStatus.Separated Then
                    g.FillRectangle(Brushes.SlateGray, x, y, CellSize - BorderWidth, co)
                Else
                    g.FillRectangle(HintBorders(vp.HintSet), x, y, CellSize - BorderWidth, co)
                End If
            End If
        Next
    End Sub

End Class
