Imports System.Reflection

''' <summary>
''' The menu items, the board and the Filter box, through a Form1 made as My.Application makes it.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Finds a menu item by its Name anywhere in the form's main menu, including submenus, so tests
    ''' can click items without knowing where they sit.
    ''' </summary>
    Private Shared Function Item(ByVal form As Form1, ByVal name As String) As ToolStripItem
        Return Item(form.MainMenuStrip.Items, name)
    End Function

    ''' <summary>
    ''' Searches depth first: each menu item is checked before its own drop-down, and the first
    ''' match is returned. Separators and other non-menu items are skipped by OfType. Nothing comes
    ''' back when no item has the name.
    ''' </summary>
    Private Shared Function Item(ByVal items As ToolStripItemCollection, ByVal name As String) As ToolStripItem
        For Each it In items.OfType(Of ToolStripMenuItem)()
            Dim found = If(it.Name = name, it, Item(it.DropDownItems, name))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a status bar panel's text from the first StatusStrip among the form's direct controls.
    ''' First throws if the form has no StatusStrip, and a missing panel name ends in a
    ''' NullReferenceException on Text.
    ''' </summary>
    Private Shared Function Status(ByVal form As Form1, ByVal name As String) As String
        Return form.Controls.OfType(Of StatusStrip)().First().Items(name).Text
    End Function

    ''' <summary>
    ''' Runs the DLX solver on its own instance. The puzzle tests show that Solve also marks the
    ''' pairs IsCorrect when there is exactly one solution.
    ''' </summary>
    Private Shared Function SolutionCount(ByVal pz As Puzzle) As Integer
        Dim dlx As New DLX(pz)
        dlx.Solve()
        Return dlx.SolutionCount
    End Function

    ''' <summary>
    ''' A mouse click as the control gets it from the window.
    ''' </summary>
    Private Shared Sub Click(ByVal ctl As Control, ByVal x As Integer, ByVal y As Integer, ByVal button As MouseButtons)
        ' OnMouseClick is protected, so reflection calls it directly. The control's click handling
        ' then runs without a shown window or real input, with a click count of 1 and no wheel
        ' delta.
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(ctl, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' Renders the control into an off-screen bitmap the size of the control and reads one pixel,
    ''' which works even when the form was never shown. GetPixel throws if x or y lies outside the
    ''' control.
    ''' </summary>
    Private Shared Function Pixel(ByVal ctl As Control, ByVal x As Integer, ByVal y As Integer) As Drawing.Color
        Using bmp As New Drawing.Bitmap(ctl.Width, ctl.Height)
            ctl.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, ctl.Width, ctl.Height))
            Return bmp.GetPixel(x, y)
        End Using
    End Function

    ''' <summary>
    ''' ProcessCmdKey is protected, so reflection calls it with an empty Message. Only the key data
    ''' decides what the form does.
    ''' </summary>
    Private Shared Sub Key(ByVal form As Form1, ByVal k As Keys)
        GetType(Form1).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(form, {New Message, k})
    End Sub

    <Fact>
    Public Sub StartShowsAGenerated09Puzzle()
        ' The constructor alone must generate a 0-9 puzzle: 10 rows by 11 columns gives 110 cells,
        ' which is 2 × 55 for the 55 dominoes of 0-9.
        Using form As New Form1
            Dim pz = form.Grid.Puzzle
            Assert.Equal(9, pz.Max)
            Assert.Equal(10, pz.Height)
            Assert.Equal(11, pz.Width)
            Assert.Equal(110, pz.DigitString.Length)
            Assert.All(pz.Cells, Sub(c) Assert.InRange(c.Value, 0, 9))
            Assert.Equal(1, SolutionCount(pz))
            Assert.Equal(pz.InitialSingles.ToString, Status(form, "spSng"))
            ' The score is formatted with one decimal and any comma is turned into a point, so the
            ' expected text does not depend on the culture's decimal separator.
            Assert.Equal(pz.DLXScore.ToString("#.0").Replace(",", "."), Status(form, "spScore"))
            ' The filter triangle uses 31 × 20 pixel tiles, one per value: 10 values give 310 ×
            ' 200.
            Assert.Equal(310, form.Filter.Width)
            Assert.Equal(200, form.Filter.Height)
        End Using
    End Sub

    <Fact>
    Public Sub GenerateMakesAPuzzleOfTheChosenSize()
        Using form As New Form1
            Item(form, "mcGen03").PerformClick()
            Dim pz = form.Grid.Puzzle
            Assert.Equal(3, pz.Max)
            Assert.Equal(20, pz.DigitString.Length)
            Assert.Equal(1, SolutionCount(pz))
            ' For 0-3 the board is 4 rows by 5 columns of 32 pixels, and the filter is 4 tiles of
            ' 31 pixels wide.
            Assert.Equal(32 * 5 + 5, form.Grid.Width)
            Assert.Equal(31 * 4, form.Filter.Width)
            Assert.Equal(pz.InitialSingles.ToString, Status(form, "spSng"))
            Assert.Equal("Generate 0-3", Item(form, "mcGenSame").Text)
        End Using
    End Sub

    <Fact>
    Public Sub GenerateSameKeepsTheSizeAndStartsAfresh()
        Using form As New Form1
            Item(form, "mcGen05").PerformClick()
            ' Toggle(False) marks a border as separated, so Generate Same has something to clear.
            form.Grid.Puzzle.Pairs(0).Toggle(False)
            Item(form, "mcGenSame").PerformClick()
            Dim pz = form.Grid.Puzzle
            Assert.Equal(5, pz.Max)
            Assert.Equal(1, SolutionCount(pz))
            Assert.All(pz.Pairs, Sub(p) Assert.Equal(PairStatus.Unknown, p.Status))
        End Using
    End Sub

    ' Open and Save read and write the same strings as Paste and Copy Digits or Copy Progress.
    <Fact>
    Public Sub CopyDigitsThenPasteLoadsThePuzzle()
        Using form As New Form1
            Item(form, "mcGen04").PerformClick()
            Dim digits = form.Grid.Puzzle.DigitString
            Item(form, "mcCopyDigits").PerformClick()
            ' The tests share the system clipboard. The assembly attribute in the puzzle tests
            ' turns off parallel runs, which keeps them from overwriting each other's text.
            Assert.Equal(digits, Clipboard.GetText())
            ' Switching to 0-3 first shows that Paste takes the size from the text alone: 30
            ' digits mean 0-4.
            Item(form, "mcGen03").PerformClick()
            Item(form, "mcPaste").PerformClick()
            Assert.Equal(4, form.Grid.Puzzle.Max)
            Assert.Equal(digits, form.Grid.Puzzle.DigitString)
            ' The 0-4 set has 5 × 6 / 2 = 15 dominoes, so all 15 pairs marked correct shows Paste
            ' solved the loaded puzzle and found one solution.
            Assert.Equal(15, form.Grid.Puzzle.Pairs.Where(Function(p) p.IsCorrect).Count)
        End Using
    End Sub

    <Fact>
    Public Sub CopyProgressThenPasteKeepsTheMarkedBorders()
        Using form As New Form1
            Item(form, "mcGen04").PerformClick()
            Dim pz = form.Grid.Puzzle
            ' VerticalPairs(1, 2) is the border between rows 2 and 3 in column 3.
            ' HorizontalPairs(2, 3) is the border between columns 4 and 5 in row 3.
            pz.VerticalPairs(1, 2).Toggle(False)
            pz.HorizontalPairs(2, 3).Toggle(False)
            Dim progress = pz.ProgressString
            Item(form, "mcCopyProgress").PerformClick()
            Assert.Equal(progress, Clipboard.GetText())
            Item(form, "mcGenSame").PerformClick()
            Item(form, "mcPaste").PerformClick()
            ' pz was captured before Generate Same and Paste. These checks rely on the grid
            ' keeping the same Puzzle instance and loading into it.
            Assert.Equal(progress, pz.ProgressString)
            Assert.Equal(PairStatus.Separated, pz.VerticalPairs(1, 2).Status)
            Assert.Equal(PairStatus.Separated, pz.HorizontalPairs(2, 3).Status)
        End Using
    End Sub

    <Fact>
    Public Sub RestartDropsTheMarkedBorders()
        Using form As New Form1
            Dim pz = form.Grid.Puzzle
            Dim digits = pz.DigitString
            pz.Pairs(5).Toggle(True)
            pz.Pairs(40).Toggle(False)
            Item(form, "mcRestart").PerformClick()
            ' Restart keeps the digits and the same Puzzle instance, and only clears the border
            ' marks.
            Assert.Equal(digits, pz.DigitString)
            Assert.All(pz.Pairs, Sub(p) Assert.Equal(PairStatus.Unknown, p.Status))
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        ' No Using here because Exit itself must dispose the form. Show is needed because closing
        ' a form that was shown modelessly disposes it.
        Dim form As New Form1
        form.Show()
        Item(form, "mcExit").PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CopyGridPutsTheDiagramOnTheClipboard()
        Using form As New Form1
            form.Grid.Puzzle.Pairs(3).Toggle(False)
            Item(form, "mcCopy").PerformClick()
            Assert.Equal(form.Grid.Puzzle.Diagram, Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub HintShowsTheNextDeductionAndMarksIt()
        Using form As New Form1
            ' 0 0 1 over 1 1 0 has one solution, and {0,0} fits only r1c1-2.
            Clipboard.SetText("001110")
            ' Six digits load as the 0-1 set on 2 rows by 3 columns.
            Item(form, "mcPaste").PerformClick()
            Item(form, "mcHint").PerformClick()
            Assert.Equal("Hidden single: Combination {0,0} only possible in r1c1-2", Status(form, "spMessage"))
            Assert.Equal(New Integer() {HintTarget.Source, HintTarget.Source, HintTarget.None},
                         form.Grid.Puzzle.Cells.Take(3).Select(Function(c) c.HintSet).ToArray())
            ' At (5, 30), inside the bottom-left of r1c1 with 32-pixel cells, the board paints
            ' hinted cells in LightSkyBlue.
            Assert.Equal(Drawing.Color.LightSkyBlue.ToArgb, Pixel(form.Grid, 5, 30).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub ShowSolutionJoinsEveryCell()
        Using form As New Form1
            Dim pz = form.Grid.Puzzle
            ' The hint leaves a highlight, and joining a pair that is not correct adds a wrong
            ' join. Show Solution must undo both.
            Item(form, "mcHint").PerformClick()
            pz.Pairs.First(Function(p) Not p.IsCorrect).Toggle(True)
            Item(form, "mcSolution").PerformClick()
            ' A hint's colour would hide that its cells are joined.
            Assert.All(pz.Cells, Sub(c) Assert.True(c.IsJoined And Not c.IsError And c.HintSet = HintTarget.None))
            ' Each pair ends up joined exactly when it is correct, so the wrong join from above is
            ' gone.
            Assert.All(pz.Pairs, Sub(p) Assert.Equal(p.IsCorrect, p.Status = PairStatus.Joined))
        End Using
    End Sub

    <Fact>
    Public Sub ClicksNearABorderSeparateAndJoin()
        Using form As New Form1
            Dim pz = form.Grid.Puzzle
            ' The border between r1c2 and r1c3 lies near x = 66, the one between r2c1 and r3c1 near y = 66.
            Dim across = pz.HorizontalPairs(0, 1)
            ' x = 65 falls just past 64, the line between columns 2 and 3 in row 1. A left click
            ' toggles separated, and a second left click returns the border to unknown.
            Click(form.Grid, 65, 15, MouseButtons.Left)
            Assert.Equal(PairStatus.Separated, across.Status)
            Click(form.Grid, 65, 15, MouseButtons.Left)
            Assert.Equal(PairStatus.Unknown, across.Status)
            Dim down = pz.VerticalPairs(1, 0)
            ' A right click at y = 68, near the line at 64 between rows 2 and 3, joins the border.
            ' That colours r3c1 LightYellow and separates the joined pair's peers.
            Click(form.Grid, 15, 68, MouseButtons.Right)
            Assert.Equal(PairStatus.Joined, down.Status)
            Assert.Equal(Drawing.Color.LightYellow.ToArgb, Pixel(form.Grid, 5, 2 * 32 + 30).ToArgb)
            Assert.All(down.Peers, Sub(p) Assert.Equal(PairStatus.Separated, p.Status))
        End Using
    End Sub

    <Fact>
    Public Sub FilterTileColoursSayHowEachDominoStands()
        Using form As New Form1
            Clipboard.SetText("001110")
            Item(form, "mcPaste").PerformClick()
            ' tile(n1, n2) samples the tile in row n1 and column n2 of the filter, at offset (1,
            ' 16) inside its 31 × 20 box.
            Dim tile = Function(n1 As Integer, n2 As Integer) Pixel(form.Filter, n2 * 31 + 1, n1 * 20 + 16).ToArgb
            Assert.Equal(Drawing.Color.White.ToArgb, tile(0, 1))
            ' The solution places each domino once.
            form.Grid.Puzzle.VerticalPairs(0, 2).Toggle(True)
            Assert.Equal(Drawing.Color.LightYellow.ToArgb, tile(0, 1))
            ' r1-2c1 is {0,1} too: placed twice, and {0,0} and {1,1} have nowhere left.
            form.Grid.Puzzle.VerticalPairs(0, 0).Toggle(True)
            ' LightCoral marks a domino placed twice as well as each domino left with no place.
            Assert.Equal({Drawing.Color.LightCoral.ToArgb, Drawing.Color.LightCoral.ToArgb, Drawing.Color.LightCoral.ToArgb},
                         {tile(0, 0), tile(0, 1), tile(1, 1)})
        End Using
    End Sub

    <Fact>
    Public Sub FilterTilesAndKeysSelectADomino()
        Using form As New Form1
            ' The tile 2 5 stands in row 2, column 5 of the triangle.
            Click(form.Filter, 5 * 31 + 10, 2 * 20 + 8, MouseButtons.Left)
            Assert.Equal(25, form.Grid.Filter)
            Dim cell = form.Grid.Puzzle.Combis(25).Pairs(0).Cells(0)
            ' The domino chosen in the filter shows on the board as PaleGreen in its first cell,
            ' sampled at that cell's bottom-left.
            Assert.Equal(Drawing.Color.PaleGreen.ToArgb, Pixel(form.Grid, cell.X * 32 + 5, cell.Y * 32 + 30).ToArgb)
            Key(form, Keys.Right)
            Assert.Equal(26, form.Grid.Filter)
            Key(form, Keys.Down)
            Assert.Equal(36, form.Grid.Filter)
            ' Clicking tile 3 6, which is already selected (36), clears the filter to -1. From -1,
            ' any arrow key selects 0.
            Click(form.Filter, 6 * 31 + 10, 3 * 20 + 8, MouseButtons.Left)
            Assert.Equal(-1, form.Grid.Filter)
            Key(form, Keys.Up)
            Assert.Equal(0, form.Grid.Filter)
            Key(form, Keys.Escape)
            Assert.Equal(-1, form.Grid.Filter)
        End Using
    End Sub

End Class
