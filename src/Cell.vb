''' <summary>
''' Represents one grid square that holds a digit and links to neighbouring squares through Peer
''' objects, each giving the partner cell and the Pair they share. Setting Value keeps the puzzle's
''' per-digit cell lists and BitValue in step, then has every shared pair recalculate, so pair
''' values follow the digits. Most queries walk Peers and read each Pair's status to decide whether
''' the cell is cornered, in error, left with one open choice, or locked to one value. ProgressChar
''' packs the value and the up/left separations into one character and back. GetFloodSize counts the
''' cells reachable through undecided pairs.
''' </summary>
Public Class Cell : Inherits Node
    ''' <summary>
    ''' The index into this string is digit + 10 * flags, where flag 1 means separated on the left
    ''' and flag 2 means separated above, so the string holds four bands of ten characters.
    ''' </summary>
    Public Const ProgressChars As String = "0123456789abcdefghijklmnopqrstuvwxyz@#$%" '10 * direction
    ''' <summary>
    ''' Returns only the digit part of a progress character, for example 'n' (index 23) gives 3, and
    ''' returns -1 for a character not in the table.
    ''' </summary>
    Public Shared Function ValueFromProgressChar(ByVal ch As Char) As Integer
        Dim v As Integer = ProgressChars.IndexOf(ch)
        If v < 0 Then
            Return -1
        Else
            Return v Mod 10
        End If
    End Function
    Public Puzzle As Puzzle
    Public Peers As New List(Of Peer)
    ''' <summary>
    ''' Has four slots, indexed by the Direction value, holding the neighbour peer in each
    ''' direction, or Nothing at a grid edge.
    ''' </summary>
    Private aPeerTo(3) As Peer
    Public Index, X, Y As Integer
    Private aValue As Integer
    ''' <summary>
    ''' Holds 1 shifted left by the current value, or 0 when no value is set, so sets of digits can
    ''' be combined with Or.
    ''' </summary>
    Public BitValue As Integer
    'Used during generation
    Public HintSet As Integer 'All possible digit can be placed in this cell
    Public FloodValue As Integer 'seed is 0, set to current cell to add to file
    Public Sub New(ByVal pz As Puzzle, ByVal ix As Integer, ByVal x As Integer, ByVal y As Integer)
        MyBase.New(False)
        Puzzle = pz
        Index = ix
        Me.X = x
        Me.Y = y
        Reset()
    End Sub
    ''' <summary>
    ''' Breaks the links between this cell, its peers, the puzzle and the list neighbours;
    ''' afterwards Peers is Nothing, so Value, and any query that loops over peers, must not be
    ''' used.
    ''' </summary>
    Public Sub Clear()
        Puzzle = Nothing
        NextNode = Nothing
        PrevNode = Nothing
        aPeerTo(0) = Nothing
        aPeerTo(1) = Nothing
        aPeerTo(2) = Nothing
        aPeerTo(3) = Nothing
        If Not Peers Is Nothing Then
            For Each pr As Peer In Peers
                pr.Cell = Nothing
                pr.Pair = Nothing
            Next
            Peers = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Writes aValue directly rather than going through the Value setter, so the digit lists,
    ''' BitValue and the pairs are not updated here.
    ''' </summary>
    Public Sub Reset()
        aValue = -1
        HintSet = 0
    End Sub
    ''' <summary>
    ''' Gives a one-based row/column label, for example X = 2, Y = 0 gives "r1c3".
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return "r" & (Y + 1) & "c" & (X + 1)
        End Get
    End Property
    Public Property Value() As Integer
        Get
            Return aValue
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value again does nothing, which avoids churn in the digit
            ' lists and pair recalculation.
            If value <> aValue Then
                ' The cell leaves the old digit's list before aValue changes, because the old
                ' value is needed to find that list.
                If aValue >= 0 Then Puzzle.Digits(aValue).Cells.Remove(Me)
                aValue = value
                If aValue >= 0 Then
                    Puzzle.Digits(aValue).Cells.Add(Me)
                    ' For example value 4 gives BitValue 16.
                    BitValue = 1 << aValue
                Else
                    BitValue = 0
                End If
                ' Each pair's value depends on both of its cells, so every pair touching this cell
                ' is refreshed after the change.
                For Each pr As Peer In Peers
                    pr.Pair.RecalculateValue()
                Next
            End If
        End Set
    End Property
    Public ReadOnly Property CellLeft() As Cell
        Get
            Return If(HasPeerTo(Direction.Left), Me(Direction.Left).Cell, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellRight() As Cell
        Get
            Return If(HasPeerTo(Direction.Right), Me(Direction.Right).Cell, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellDown() As Cell
        Get
            Return If(HasPeerTo(Direction.Down), Me(Direction.Down).Cell, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellUp() As Cell
        Get
            Return If(HasPeerTo(Direction.Up), Me(Direction.Up).Cell, Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Diagonal neighbours are reached through the horizontal peer, so this returns Nothing when
    ''' there is no left peer even if a cell exists below-left through another route.
    ''' </summary>
    Public ReadOnly Property CellLeftDown() As Cell
        Get
            Return If(HasPeerTo(Direction.Left), Me(Direction.Left).Cell.CellDown, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellLeftUp() As Cell
        Get
            Return If(HasPeerTo(Direction.Left), Me(Direction.Left).Cell.CellUp, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellRightDown() As Cell
        Get
            Return If(HasPeerTo(Direction.Right), Me(Direction.Right).Cell.CellDown, Nothing)
        End Get
    End Property
    Public ReadOnly Property CellRightUp() As Cell
        Get
            Return If(HasPeerTo(Direction.Right), Me(Direction.Right).Cell.CellUp, Nothing)
        End Get
    End Property
    Public ReadOnly Property IsCorneredTopLeft() As Boolean
        Get
            'See if there are at least two peers available to the bottom and right
            ' and that there is no peer available on the top, or left
            If Not HasPeerTo(Direction.Right) Then Return False
            If Not HasPeerTo(Direction.Down) Then Return False
            ' A corner needs its two open sides still undecided or separated; a Joined pair on
            ' either side rules it out.
            If Me(Direction.Right).Pair.Status = PairStatus.Joined Then Return False
            If Me(Direction.Down).Pair.Status = PairStatus.Joined Then Return False
            ' A missing neighbour counts the same as a Separated one, so edge cells can be
            ' cornered.
            If HasPeerTo(Direction.Up) AndAlso Me(Direction.Up).Pair.Status <> PairStatus.Separated Then Return False
            If HasPeerTo(Direction.Left) AndAlso Me(Direction.Left).Pair.Status <> PairStatus.Separated Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property IsCorneredTopRight() As Boolean
        Get
            'See if there are at least two peers available to the bottom and left
            ' and that there is no peer available on the top, or right
            If Not HasPeerTo(Direction.Left) Then Return False
            If Not HasPeerTo(Direction.Down) Then Return False
            If Me(Direction.Left).Pair.Status = PairStatus.Joined Then Return False
            If Me(Direction.Down).Pair.Status = PairStatus.Joined Then Return False
            If HasPeerTo(Direction.Up) AndAlso Me(Direction.Up).Pair.Status <> PairStatus.Separated Then Return False
            If HasPeerTo(Direction.Right) AndAlso Me(Direction.Right).Pair.Status <> PairStatus.Separated Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Mirrors IsCorneredTopLeft: needs right and up peers that are not joined, with down and left
    ''' either absent or separated.
    ''' </summary>
    Public ReadOnly Property IsCorneredBottomLeft() As Boolean
        Get
            If Not HasPeerTo(Direction.Right) Then Return False
            If Not HasPeerTo(Direction.Up) Then Return False
            If Me(Direction.Right).Pair.Status = PairStatus.Joined Then Return False
            If Me(Direction.Up).Pair.Status = PairStatus.Joined Then Return False
            If HasPeerTo(Direction.Down) AndAlso Me(Direction.Down).Pair.Status <> PairStatus.Separated Then Return False
            If HasPeerTo(Direction.Left) AndAlso Me(Direction.Left).Pair.Status <> PairStatus.Separated Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Needs left and up peers that are not joined, with down and right either absent or separated.
    ''' </summary>
    Public ReadOnly Property IsCorneredBottomRight() As Boolean
        Get
            If Not HasPeerTo(Direction.Left) Then Return False
            If Not HasPeerTo(Direction.Up) Then Return False
            If Me(Direction.Left).Pair.Status = PairStatus.Joined Then Return False
            If Me(Direction.Up).Pair.Status = PairStatus.Joined Then Return False
            If HasPeerTo(Direction.Down) AndAlso Me(Direction.Down).Pair.Status <> PairStatus.Separated Then Return False
            If HasPeerTo(Direction.Right) AndAlso Me(Direction.Right).Pair.Status <> PairStatus.Separated Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' True as soon as any pair touching this cell has status Joined.
    ''' </summary>
    Public ReadOnly Property IsJoined() As Boolean
        Get
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' With a value set, the first Joined pair found decides the result: it is an error when that
    ''' pair's Combi has more than one joined pair. With no joined pair, it is an error only when
    ''' every pair is Separated, which includes a cell with no peers at all.
    ''' </summary>
    Public ReadOnly Property IsError() As Boolean
        Get
            If aValue < 0 Then Return False 'No value, no error
            Dim allblue As Boolean = True
            For Each pr As Peer In Peers
                If pr.Pair.Status <> PairStatus.Separated Then allblue = False
                If pr.Pair.Status = PairStatus.Joined Then
                    Return pr.Pair.Combi.JoinCount > 1
                End If
            Next
            Return allblue
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so Me(Direction.Left) in this class reads
    ''' aPeerTo(Direction.Left).
    ''' </summary>
    Default Public Property PeerTo(ByVal dir As Direction) As Peer
        Get
            Return aPeerTo(dir)
        End Get
        Set(ByVal value As Peer)
            aPeerTo(dir) = value
        End Set
    End Property
    Public ReadOnly Property HasPeerTo(ByVal dir As Direction) As Boolean
        Get
            Return Not aPeerTo(dir) Is Nothing
        End Get
    End Property
    Public ReadOnly Property IsSeparatedFrom(ByVal dir As Direction) As Boolean
        Get
            Return Not aPeerTo(dir) Is Nothing AndAlso aPeerTo(dir).Pair.Status = PairStatus.Separated
        End Get
    End Property
    ''' <summary>
    ''' The getter expects Value to be 0 to 9. For example, Value 3 separated only from above gives
    ''' v = 2, so the index is 23.
    ''' </summary>
    Public Property ProgressChar() As Char
        Get
            Dim v As Integer = 0
            If IsSeparatedFrom(Direction.Up) Then v += 2
            If IsSeparatedFrom(Direction.Left) Then v += 1
            Return ProgressChars.Chars(Value + v * 10)
        End Get
        Set(ByVal value As Char)
            ' Characters outside the table are ignored and leave the cell unchanged.
            Dim v As Integer = ProgressChars.IndexOf(value)
            If v < 0 Then Return
            Me.Value = v Mod 10
            v \= 10
            ' Only the left and up flags are read, so each boundary is restored once, from the
            ' cell to its right or below.
            If v And 1 Then
                If HasPeerTo(Direction.Left) Then Me(Direction.Left).Pair.Toggle(False)
            End If
            If v And 2 Then
                If HasPeerTo(Direction.Up) Then Me(Direction.Up).Pair.Toggle(False)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Matches the other cell by Index and needs the pair between them to be Unknown; Joined and
    ''' Separated pairs give False.
    ''' </summary>
    Public Function CanBeLinkedTo(ByVal ce As Cell) As Boolean
        For Each pr As Peer In Peers
            If pr.Pair.Status = PairStatus.Unknown AndAlso pr.Cell.Index = ce.Index Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function FilterFor(ByVal v As Integer) As Boolean
        For Each pr As Peer In Peers
            If pr.Pair.FilterFor(v) Then Return True
        Next
        Return False 'All pairs asked have separation instead of union
    End Function
    Public Sub CheckStatus()
        For Each pr As Peer In Peers
            pr.Pair.CheckStatus()
        Next
    End Sub
    ''' <summary>
    ''' True when no pair is Joined and exactly one pair is not Separated, which means the cell has
    ''' one possible partner left.
    ''' </summary>
    Public ReadOnly Property IsUnsolvedSingle() As Boolean
        Get
            Dim cnt As Integer = 0
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return False
                If pr.Pair.Status <> PairStatus.Separated Then cnt += 1
            Next
            Return cnt = 1
        End Get
    End Property
    ''' <summary>
    ''' Returns the name of the first non-separated pair in Peers order, or "" when that pair is
    ''' Joined or when every pair is separated.
    ''' </summary>
    Public ReadOnly Property UnsolvedSingleName() As String
        Get
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return ""
                If pr.Pair.Status <> PairStatus.Separated Then Return pr.Pair.Name
            Next
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Ors the BitValue of every partner across a non-separated pair, for example partners holding
    ''' 2 and 5 give 4 Or 32 = 36. Any Joined pair makes the result 0.
    ''' </summary>
    Public ReadOnly Property PeerHash() As Integer
        Get
            Dim res As Integer = 0
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return 0
                If pr.Pair.Status <> PairStatus.Separated Then
                    res = res Or pr.Cell.BitValue
                End If
            Next
            Return res
        End Get
    End Property
    ''' <summary>
    ''' Returns the Pair.Value shared by all non-separated pairs. It gives -1 when a pair is Joined,
    ''' when two open pairs differ in value, or when every pair is separated.
    ''' </summary>
    Public ReadOnly Property LockedFor() As Integer
        Get
            Dim res As Integer = -1
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return -1
                If pr.Pair.Status <> PairStatus.Separated Then
                    If res < 0 Then
                        res = pr.Pair.Value
                    ElseIf pr.Pair.Value <> res Then
                        Return -1
                    End If
                End If
            Next
            Return res
        End Get
    End Property
    Public ReadOnly Property LockedForText() As String
        Get
            For Each pr As Peer In Peers
                If pr.Pair.Status = PairStatus.Joined Then Return ""
                If pr.Pair.Status <> PairStatus.Separated Then Return pr.Pair.ValueText
            Next
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Counts the pairs that are not Separated, which includes Joined ones.
    ''' </summary>
    Public Overrides ReadOnly Property AvailablePairs() As Integer
        Get
            Dim res As Integer = 0
            For Each pr As Peer In Peers
                If pr.Pair.Status <> PairStatus.Separated Then res += 1
            Next
            Return res
        End Get
    End Property
    ''' <summary>
    ''' Depth-first walk over Unknown pairs that marks cells with fv and returns how many cells it
    ''' newly marked. FloodValue must be reset to 0 beforehand, and fv should be nonzero, since 0
    ''' means unvisited.
    ''' </summary>
    Public Function GetFloodSize(ByVal fv As Integer) As Integer
        Dim res As Integer = 0
        If FloodValue = 0 Then 'If not already visited
            FloodValue = fv 'Mark that this cell is visited
            res = 1
        End If
        For Each pr As Peer In Peers
            ' Only undecided links extend the region; Joined and Separated pairs act as walls, and
            ' marked cells are skipped so each cell is counted once per flood.
            If pr.Pair.Status = PairStatus.Unknown And pr.Cell.FloodValue = 0 Then
                res += pr.Cell.GetFloodSize(fv)
            End If
        Next
        Return res
    End Function
End Class
