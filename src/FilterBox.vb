''' <summary>
''' A control that draws one cell for each pair of values n1 ≤ n2 from 0 to Grid.Puzzle.Max, laid
''' out as a triangle, and lets a click select or clear that pair as the Grid's filter. Each cell's
''' colours come from the pair's JoinCount and AvailableCount in Grid.Puzzle.Combis. Painting reads
''' the Grid passed to the constructor, and clicking writes Grid.Filter and repaints both controls.
''' </summary>
Public Class FilterBox
    Private Grid As Grid
    '
    Public Sub New(ByVal gd As Grid)
        InitializeComponent()
        DoubleBuffered = True
        Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Location = New Point(6, 14)
        Grid = gd
    End Sub
    '
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        PaintFilter(e.Graphics)
    End Sub
    '
    Private Sub PaintFilter(ByVal g As Graphics)
        Dim kp As New Pen(Color.FromArgb(127, 157, 185))
        Dim br As Brush
        Dim fo As Brush
        Dim jc As Integer
        Dim ac As Integer
        Dim jn As Integer
        Dim tx As String
        For n1 As Integer = 0 To Grid.Puzzle.Max
            For n2 As Integer = n1 To Grid.Puzzle.Max
                ' The pair key is n1*10+n2, so values 3 and 5 give 35, which indexes Combis and is
                ' compared with Grid.Filter.
                jn = n1 * 10 + n2
                tx = n1.ToString + "  " + n2.ToString
                br = Nothing
                fo = Brushes.Black
                jc = Grid.Puzzle.Combis(jn).JoinCount
                ac = Grid.Puzzle.Combis(jn).AvailableCount
                If Grid.Filter = jn Then
                    ' A pair joined more than once or with nothing available gets red, one joined
                    ' once gets yellow, and any other pair gets green, or white if not selected.
                    If (jc > 1) Or (ac = 0) Then
                        br = Brushes.Tomato
                        fo = Brushes.DarkRed
                    ElseIf jc = 1 Then
                        br = Brushes.Gold
                    Else
                        br = Brushes.PaleGreen
                    End If
                Else
                    If (jc > 1) Or (ac = 0) Then
                        br = Brushes.LightCoral
                        fo = Brushes.DarkRed
                    ElseIf jc = 1 Then
                        br = Brushes.LightYellow
                        fo = Brushes.DarkGoldenrod
                    Else
                        br = Brushes.White
                    End If
                End If
                ' Cell (1,3) sits at x=93, y=20 in a 28 by 17 box, and row n1 starts at column n1.
                g.FillRectangle(br, n2 * 31, n1 * 20, 28, 17)
                g.DrawRectangle(kp, n2 * 31, n1 * 20, 28, 17)
                g.DrawString(tx, Font, fo, n2 * 31 + 2, n1 * 20 + 1)
            Next
        Next
        kp.Dispose()
    End Sub
    '
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        For n1 As Integer = 0 To Grid.Puzzle.Max
            ' The hit test uses the same geometry with inclusive edges, so clicks in the gaps
            ' between cells select nothing.
            If (e.Y >= n1 * 20) And (e.Y <= n1 * 20 + 17) Then
                For n2 As Integer = n1 To Grid.Puzzle.Max
                    If (e.X >= n2 * 31) And (e.X <= n2 * 31 + 28) Then
                        Dim jn As Integer = n1 * 10 + n2
                        ' Clicking the selected cell clears the filter to -1.
                        If Grid.Filter = jn Then
                            Grid.Filter = -1
                        Else
                            Grid.Filter = jn
                        End If
                        Refresh()
                        Grid.Refresh()
                    End If
                Next
            End If
        Next
    End Sub
End Class
