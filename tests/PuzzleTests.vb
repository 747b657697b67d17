<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The rules that the menu items and the board rest on. Most positions are 2 rows by 3 columns,
''' the set 0-1.
''' </summary>
Public Class PuzzleTests

    ' Read as Open reads a .dmq line, one cell a character.
    Private Shared Function Load(ByVal size As Integer, ByVal progress As String) As Puzzle
        Dim pz As New Puzzle
        pz.SetSize(size)
        For i = 0 To progress.Length - 1
            pz.Cells(i).ProgressChar = progress(i)
        Next
        Return pz
    End Function

    ' 0 0 1 over 1 1 0: the one solution is r1c1-2 {0,0}, r2c1-2 {1,1} and r1-2c3 {0,1}.
    Private Const OneSolution As String = "001110"

    <Fact>
    Public Sub ProgressStringReadsBackThroughThePeerSlots()
        ' r2c3 is separated on the left ('d' is 3 + 10), r3c3 above ('k' is 0 + 20).
        Const progress As String = "0123012d0123k1230123"
        Dim pz = Load(4, progress)
        Assert.Equal(progress, pz.ProgressString)
        Assert.Equal(PairStatus.Separated, pz.HorizontalPairs(1, 1).Status)
        Assert.Equal(PairStatus.Separated, pz.VerticalPairs(1, 2).Status)
        Assert.Equal(2, pz.Pairs.FindAll(Function(p) p.Status <> PairStatus.Unknown).Count)
    End Sub

    <Fact>
    Public Sub DLXCountsSolutionsAndMarksOnlyAUniqueOne()
        Dim counts As New List(Of Integer)
        For Each digits In {"010101", OneSolution, "001011"}
            Dim pz = Load(2, digits)
            Dim dlx As New DLX(pz)
            dlx.Solve()
            counts.Add(dlx.SolutionCount)
            Dim correct = pz.Pairs.Where(Function(p) p.IsCorrect).ToList()
            If dlx.SolutionCount = 1 Then
                Assert.Equal({pz.HorizontalPairs(0, 0), pz.HorizontalPairs(1, 0), pz.VerticalPairs(0, 2)}, correct)
            Else
                Assert.Empty(correct)
            End If
        Next
        Assert.Equal({0, 1, 2}, counts)
    End Sub

    <Fact>
    Public Sub JoiningSeparatesItsNeighboursAndItsValueElsewhereAndJoinsWhatThatForces()
        Dim pz = Load(2, OneSolution)
        pz.VerticalPairs(0, 2).Toggle(True)
        Dim joined = pz.Pairs.Where(Function(p) p.Status = PairStatus.Joined).ToList()
        Assert.Equal({pz.HorizontalPairs(0, 0), pz.HorizontalPairs(1, 0), pz.VerticalPairs(0, 2)}, joined)
        Assert.Equal(4, pz.Pairs.Where(Function(p) p.Status = PairStatus.Separated).Count)
        Assert.All(pz.Cells, Sub(c) Assert.False(c.IsError))
    End Sub

    <Fact>
    Public Sub ADominoJoinedTwiceAndACellCutOffAreErrors()
        Dim pz = Load(2, OneSolution)
        ' r1-2c1 and r1-2c3 are both {0,1}.
        pz.VerticalPairs(0, 0).Toggle(True)
        pz.VerticalPairs(0, 2).Toggle(True)
        Assert.Equal(PairStatus.Joined, pz.VerticalPairs(0, 2).Status)
        Assert.Equal(2, pz.Combis(1).JoinCount)
        ' r1c2 and r2c2 have every border separated; the other four cells lie in a {0,1} twice.
        Assert.All(pz.Cells, Sub(c) Assert.True(c.IsError))
        Assert.Equal("No hint available because the grid has errors", pz.GetHint())
    End Sub

    <Fact>
    Public Sub HintsFindANakedSingleAndEndOnASolvedBoard()
        Dim pz = Load(2, OneSolution)
        pz.HorizontalPairs(0, 0).Toggle(False)
        Assert.Equal("Naked single: r1c1 must be used in tile r1-2c1", pz.GetHint())
        Assert.Equal(HintTarget.Source, CType(pz(0, 0).HintSet, HintTarget))
        Assert.Equal(HintTarget.Peer, CType(pz(0, 1).HintSet, HintTarget))
        pz = Load(2, OneSolution)
        pz.VerticalPairs(0, 2).Toggle(True)
        Assert.Equal("No more hints", pz.GetHint())
    End Sub

    <Fact>
    Public Sub AnIsolatedSquareIsNoLongerAHint()
        ' 0 1 1 2 / 2 0 1 2 / 0 0 1 2, with every tile but the two in the top-left square joined:
        ' that square can still be tiled either way, and nothing around it is left to separate.
        Dim pz = Load(3, "011220120012")
        For Each p In {pz.VerticalPairs(0, 2), pz.VerticalPairs(0, 3), pz.HorizontalPairs(2, 2), pz.HorizontalPairs(2, 0)}
            p.Toggle(True)
        Next
        Assert.Equal(4, pz.Pairs.Where(Function(p) p.Status = PairStatus.Unknown).Count)
        Assert.Equal("No more hints", pz.GetHint())
    End Sub

    <Fact>
    Public Sub FilterStepsWrapWithinTheSet()
        Dim gd As New Grid
        gd.Puzzle.SetSize(7)
        Dim stepped = Function(start As Integer, st As Action) As Integer
                          gd.Filter = start
                          st()
                          Return gd.Filter
                      End Function
        Dim lft As Action = AddressOf gd.FilterLeft, rgt As Action = AddressOf gd.FilterRight
        Dim up As Action = AddressOf gd.FilterUp, down As Action = AddressOf gd.FilterDown
        Assert.Equal({0, 0, 0, 0}, {stepped(-1, lft), stepped(-1, rgt), stepped(-1, up), stepped(-1, down)})
        Assert.Equal({33, 36}, {stepped(34, lft), stepped(33, lft)})
        Assert.Equal({36, 33}, {stepped(35, rgt), stepped(36, rgt)})
        Assert.Equal({25, 55}, {stepped(35, up), stepped(5, up)})
        Assert.Equal({45, 3}, {stepped(35, down), stepped(33, down)})
    End Sub

    <Fact>
    Public Sub DiagramDrawsSeparatedBordersOnly()
        Dim pz = Load(2, OneSolution)
        pz.VerticalPairs(0, 2).Toggle(True)
        Assert.Equal(String.Join(vbCrLf, {
            ".-----------.",
            "| 0   0 | 1 |",
            "|---+---+   |",
            "| 1   1 | 0 |",
            "'-----------'"}), pz.Diagram)
    End Sub

End Class
