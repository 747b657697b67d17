<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PuzzleTests

    <Fact>
    Public Sub ProgressStringReadsBackThroughThePeerSlots()
        Dim pz As New Puzzle
        pz.SetSize(4)
        ' r2c3 is separated on the left ('d' is 3 + 10), r3c3 above ('k' is 0 + 20).
        Const progress As String = "0123012d0123k1230123"
        For i = 0 To progress.Length - 1
            pz.Cells(i).ProgressChar = progress(i)
        Next
        Assert.Equal(progress, pz.ProgressString)
        Assert.Equal(PairStatus.Separated, pz.HorizontalPairs(1, 1).Status)
        Assert.Equal(PairStatus.Separated, pz.VerticalPairs(1, 2).Status)
        Assert.Equal(2, pz.Pairs.FindAll(Function(p) p.Status <> PairStatus.Unknown).Count)
    End Sub

End Class
