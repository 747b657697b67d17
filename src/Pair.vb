''' <summary>
''' Models a domino position across two adjacent cells and applies the solving rules to it. Value
''' codes the sorted cell values as smaller * 10 + larger, or -1 when either cell is empty. SetValue
''' keeps the pair listed under that code in Puzzle.Combis. Toggle, SetStatus and CheckStatus move a
''' pair between Unknown, Separated and Joined, and pass each change on to peers, same-valued pairs
''' and both cells, which can chain further. GenCover and GenUncover hide and restore the cells and
''' peer barriers and must be undone last-first.
''' </summary>
Public Class Pair
    Implements IComparable(Of Pair)

    Public Puzzle As Puzzle
    Public Index As Integer

    Public X As Integer
    Public Y As Integer
    Public IsHorizontal As Boolean
    Public IsVertical As Boolean
    Public Cells(1) As Cell

    Public Peers As New List(Of Pair)

    Public Status As PairStatus
    Public RandomNumber As Integer
    Public BarrierCount As Integer
    Public IsCorrect As Boolean
    Public HintSet As Integer

    Private aValue As Integer

    Public Combi As Combi

    '##################################################################################
    '##################################################################################

    Public Sub New(ByVal c1 As Cell, ByVal c2 As Cell, ByVal ix As Integer)
        Index = ix
        Puzzle = c1.Puzzle
        X = c1.X
        Y = c1.Y
        IsHorizontal = c1.Y = c2.Y
        IsVertical = c1.X = c2.X
        Cells(0) = c1
        Cells(1) = c2
        ' Each cell gets a Peer naming the other cell, so a cell's Peers list gains one entry for
        ' each pair that touches it.
        c1.Peers.Add(New Peer(Me, c1, c2))
        c2.Peers.Add(New Peer(Me, c2, c1))
        aValue = -1
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function CompareTo(ByVal other As Pair) As Integer Implements System.IComparable(Of Pair).CompareTo
        Return RandomNumber.CompareTo(other.RandomNumber)
    End Function

    '##################################################################################

    Public Sub InitPeers()
        ' Needs every pair to be built first, because each new Pair extends the cells' Peers lists
        ' that this loop reads. The pair skips itself by Index, and a second call adds every peer
        ' again.
        For Each c As Cell In Cells
            For Each cellPeer As Peer In c.Peers
                If cellPeer.Pair.Index <> Index Then
                    Peers.Add(cellPeer.Pair)
                End If
            Next
        Next
    End Sub

    '##################################################################################

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub Clear()
        ' After this, members that read Cells, Puzzle or Combi cannot be used on this pair.
        Cells = Nothing
        Puzzle = Nothing
        Combi = Nothing
    End Sub

    ''' <summary>
    ''' Returns the solving state to its start but keeps the cells, peers and RandomNumber.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub Reset()
        Status = PairStatus.Unknown
        BarrierCount = 0
        IsCorrect = False
        aValue = -1
        Combi = Nothing
        HintSet = 0
    End Sub

    ''' <summary>
    ''' Example: a value of 25 reads {2,5}, a value of 5 reads {0,5}, and no value gives an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property ValueText() As String
        <System.Diagnostics.DebuggerStepThrough()> Get
            If aValue < 0 Then
                Return ""
            End If
            Return "{" & (aValue \ 10) & "," & (aValue Mod 10) & "}"
        End Get
    End Property
    ''' <summary>
    ''' Only a joined pair counts, and one filled cell is enough.
    ''' </summary>
    Public ReadOnly Property HasValue() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> Get
            If Status <> PairStatus.Joined Then
                Return False
            End If
            Return Cells(0).Value >= 0 Or Cells(1).Value >= 0
        End Get
    End Property
    ''' <summary>
    ''' Names are 1-based: at X 2, Y 0, a horizontal pair is r1c3-4 and a vertical one is r1-2c3.
    ''' </summary>
    Public ReadOnly Property Name() As String
        <System.Diagnostics.DebuggerStepThrough()> Get
            If IsHorizontal Then
                Return "r" & (Y + 1) & "c" & (X + 1) & "-" & (X + 2)
            End If
            Return "r" & (Y + 1) & "-" & (Y + 2) & "c" & (X + 1)
        End Get
    End Property
    Public ReadOnly Property HasPairAbove() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return Y > 0
        End Get
    End Property
    ''' <summary>
    ''' PairAbove and PairBelow give the horizontal pair one row up or down at the same X;
    ''' PlacedValues reads them only for horizontal pairs.
    ''' </summary>
    Public ReadOnly Property PairAbove() As Pair
        <System.Diagnostics.DebuggerStepThrough()> Get
            If Y = 0 Then
                Return Nothing
            End If
            Return Puzzle.HorizontalPairs(Y - 1, X)
        End Get
    End Property
    Public ReadOnly Property HasPairBelow() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return Y < Puzzle.Height - 1
        End Get
    End Property
    Public ReadOnly Property PairBelow() As Pair
        <System.Diagnostics.DebuggerStepThrough()> Get
            If Y = Puzzle.Height - 1 Then
                Return Nothing
            End If
            Return Puzzle.HorizontalPairs(Y + 1, X)
        End Get
    End Property
    Public ReadOnly Property HasPairLeft() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return X > 0
        End Get
    End Property
    ''' <summary>
    ''' PairLeft and PairRight give the vertical pair one column over in the same row; PlacedValues
    ''' reads them only for vertical pairs.
    ''' </summary>
    Public ReadOnly Property PairLeft() As Pair
        <System.Diagnostics.DebuggerStepThrough()> Get
            If X = 0 Then
                Return Nothing
            End If
            Return Puzzle.VerticalPairs(Y, X - 1)
        End Get
    End Property
    Public ReadOnly Property HasPairRight() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return X < Puzzle.Width - 1
        End Get
    End Property
    Public ReadOnly Property PairRight() As Pair
        <System.Diagnostics.DebuggerStepThrough()> Get
            If X = Puzzle.Width - 1 Then
                Return Nothing
            End If
            Return Puzzle.VerticalPairs(Y, X + 1)
        End Get
    End Property
    '##################################################################################

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Contains(ParamArray ce() As Cell) As Boolean
        For Each ce1 As Cell In ce
            If Cells(0).Index = ce1.Index Then
                Return True
            End If
            If Cells(1).Index = ce1.Index Then
                Return True
            End If
        Next
        Return False
    End Function

    '##################################################################################

    Public Function FilterFor(ByVal v As Integer) As Boolean
        ' v uses the same two-digit code as Value, so a pair without a value (-1) matches no
        ' filter of 0 or more.
        If Status = PairStatus.Separated Then
            Return False
        End If
        Return Value = v
    End Function

    '##################################################################################

    Public Sub RecalculateValue()
        ' Example: cells 5 and 2, in either order, give 25; two 3s give 33; an empty cell clears
        ' the value.
        If Cells(0).Value < 0 Or Cells(1).Value < 0 Then
            SetValue(-1)
        ElseIf Cells(1).Value > Cells(0).Value Then
            SetValue(Cells(0).Value * 10 + Cells(1).Value)
        Else
            SetValue(Cells(1).Value * 10 + Cells(0).Value)
        End If
    End Sub

    '##################################################################################

    Private Sub SetValue(ByVal newValue As Integer)
        ' The early exit keeps the pair from being added twice to the same Combis list.
        If newValue = aValue Then
            Exit Sub
        End If

        ' The pair leaves its old list before aValue changes, and it joins the list for the new
        ' code only when that code is 0 or more.
        If Combi IsNot Nothing Then
            Combi.Pairs.Remove(Me)
            Combi = Nothing
        End If

        aValue = newValue

        If aValue >= 0 Then
            Combi = Puzzle.Combis(aValue)
            Combi.Pairs.Add(Me)
        End If
    End Sub

    Public ReadOnly Property Value() As Integer
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return aValue
        End Get
    End Property

    '##################################################################################

    Private Sub SetStatus(ByVal value As PairStatus)
        If value = Status Then
            Exit Sub
        End If
        Status = value

        ' Joining spreads: every other Unknown pair with the same Value is separated through
        ' Toggle(False), which re-checks its cells and may set off further changes.
        If Status = PairStatus.Joined Then
            ' set the status of all other pairs with same value to unknown -> separated
            For Each other As Pair In Puzzle.Pairs
                If other.Value = Me.Value AndAlso other.Status = PairStatus.Unknown Then
                    other.Toggle(False)
                End If
            Next
        End If
    End Sub

    '##################################################################################

    Public Sub Toggle(ByVal join As Boolean)
        ' The join branch does not set Joined directly. It clears any separation, then separates
        ' every Unknown peer, and each of those peers re-checks its own cells.
        If join Then

            ' never modify joined pairs
            If Status = PairStatus.Joined Then
                Exit Sub
            End If

            ' separated pairs are first set to unknown,
            ' then joined below
            If Status = PairStatus.Separated Then
                Toggle(False)
            End If

            For Each other As Pair In Peers
                If other.Status = PairStatus.Unknown Then
                    other.Toggle(False)
                End If
            Next

        Else

            ' Separated flips back to Unknown, while Unknown and Joined both become Separated, so
            ' this also undoes a join.
            If Status = PairStatus.Separated Then
                SetStatus(PairStatus.Unknown)
            Else
                SetStatus(PairStatus.Separated)
            End If

            Cells(0).CheckStatus()
            Cells(1).CheckStatus()

        End If
    End Sub

    '##################################################################################

    Public Sub CheckStatus()
        ' Separated pairs are left as they are. Otherwise the pair is Joined only when
        ' AvailablePairs is 1 on both cells; counts of 1 and 2 make it Unknown, which also drops
        ' an earlier join.
        If Status = PairStatus.Separated Then
            Exit Sub
        End If

        If Cells(0).AvailablePairs = 1 Then
            If Cells(1).AvailablePairs = 1 Then
                SetStatus(PairStatus.Joined)
            Else
                SetStatus(PairStatus.Unknown)
            End If
        Else
            SetStatus(PairStatus.Unknown)
        End If
    End Sub

    '##################################################################################
    ' compute coverage by other dominoes of a domino
    '##################################################################################

    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Sub GenCover()

        ' mark current pair as joined
        Status = PairStatus.Joined

        ' for each of the two cells...
        For n = 0 To 1
            ' mark all neighboring pairs that have no barrier yet as separated
            For Each other As Pair In Peers
                ' Status is set directly, so the same-value separation in SetStatus does not run.
                ' Because the peer loop runs once per cell, each cover raises every peer's
                ' BarrierCount by 2, and a peer that was at 0 becomes Separated.
                If other.BarrierCount = 0 Then
                    other.Status = PairStatus.Separated
                End If
                other.BarrierCount += 1
            Next
            ' Unlinks Cells(n) by pointing its neighbours past it. The cell keeps its own links,
            ' which GenUncover uses to splice it back in.
            Cells(n).NextNode.PrevNode = Cells(n).PrevNode
            Cells(n).PrevNode.NextNode = Cells(n).NextNode
        Next

    End Sub

    '##################################################################################
    '##################################################################################

    Public Sub GenUncover()
        ' for each of the two cells...
        For n = 1 To 0 Step -1
            ' neighboring pairs whose last barrier is removed become unknown again
            For Each other As Pair In Peers
                ' Takes off the 2 per peer that GenCover added. A peer turns Unknown only when its
                ' count is back at 0, so after two covers a count of 4 drops to 2 and the peer's
                ' status is untouched.
                other.BarrierCount -= 1
                If other.BarrierCount = 0 Then
                    other.Status = PairStatus.Unknown
                End If
            Next
            ' Cells are relinked in the reverse order of GenCover. With covers undone last-first,
            ' each cell's saved neighbours are back in the ring when the cell is restored.
            Cells(n).NextNode.PrevNode = Cells(n)
            Cells(n).PrevNode.NextNode = Cells(n)
        Next
        ' mark current pair as unknown again
        Status = PairStatus.Unknown
    End Sub

    '##################################################################################
    '##################################################################################

    Public Function PlacedValues(ByVal n1 As Integer, ByVal n2 As Integer) As Boolean
        ' check that there is no pair peering with the current
        ' one that shares a value
        If IsHorizontal Then
            ' A horizontal pair is checked against the horizontal pairs above and below it, and a
            ' vertical pair against the vertical pairs to its left and right; only joined
            ' neighbours with a value count. Example: placing 3,5 under a joined 5,1 fails because
            ' n2 equals the upper pair's Cells(0), and a double beside a double also fails. A
            ' rejection returns before any cell is written.
            If HasPairAbove AndAlso PairAbove.HasValue Then
                If PairAbove.Cells(0).Value = n2 Then
                    Return False
                End If
                If PairAbove.Cells(1).Value = n1 Then
                    Return False
                End If
                If n1 = n2 AndAlso PairAbove.Cells(0).Value = PairAbove.Cells(1).Value Then
                    Return False
                End If
            End If
            If HasPairBelow AndAlso PairBelow.HasValue Then
                If PairBelow.Cells(0).Value = n2 Then
                    Return False
                End If
                If PairBelow.Cells(1).Value = n1 Then
                    Return False
                End If
                If n1 = n2 AndAlso PairBelow.Cells(0).Value = PairBelow.Cells(1).Value Then
                    Return False
                End If
            End If
        Else
            If HasPairLeft AndAlso PairLeft.HasValue Then
                If PairLeft.Cells(0).Value = n2 Then
                    Return False
                End If
                If PairLeft.Cells(1).Value = n1 Then
                    Return False
                End If
                If n1 = n2 AndAlso PairLeft.Cells(0).Value = PairLeft.Cells(1).Value Then
                    Return False
                End If
            End If
            If HasPairRight AndAlso PairRight.HasValue Then
                If PairRight.Cells(0).Value = n2 Then
                    Return False
                End If
                If PairRight.Cells(1).Value = n1 Then
                    Return False
                End If
                If n1 = n2 AndAlso PairRight.Cells(0).Value = PairRight.Cells(1).Value Then
                    Return False
                End If
            End If
        End If

        ' all peers are OK - set the value of the cells
        Cells(0).Value = n1
        Cells(1).Value = n2
        Return True
    End Function

End Class

Public Class Peer
    Implements IComparable(Of Peer)

    Public Pair As Pair
    Public Cell As Cell
    Public Dir As Direction

    ''' <summary>
    ''' ce sees other across pr. The peer takes its slot in ce, on the side where other lies.
    ''' </summary>
    Public Sub New(ByVal pr As Pair, ByVal ce As Cell, ByVal other As Cell)
        Pair = pr
        ' Cell holds the other cell, not ce, so the peer stored in one of ce's directions leads to
        ' the neighbour on that side.
        Cell = other
        ' The two cells are taken as adjacent: a shared row gives Left or Right, and anything else
        ' gives Up or Down.
        If ce.Y = other.Y Then
            Dir = If(other.X > ce.X, Direction.Right, Direction.Left)
        Else
            Dir = If(other.Y > ce.Y, Direction.Down, Direction.Up)
        End If
        ce(Dir) = Me
    End Sub

    ''' <summary>
    ''' Orders peers the same way as their pairs, by RandomNumber.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function CompareTo(ByVal other As Peer) As Integer Implements System.IComparable(Of Peer).CompareTo
        Return Pair.RandomNumber.CompareTo(other.Pair.RandomNumber)
    End Function

End Class
