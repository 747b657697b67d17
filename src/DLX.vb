''' <summary>
''' Solves the puzzle as an exact cover problem using Dancing Links on circular doubly linked lists.
''' There is one column per cell and one per digit combination a &lt;= b up to the puzzle maximum.
''' Each pair is a row with three nodes: its combination and its two cells. A complete cover
''' therefore uses each cell in exactly one pair and each combination exactly once. Solve stops
''' after a second solution. Pairs in the first solution are marked IsCorrect, and those marks are
''' cleared again when the solution is not unique. Cover and Uncover must run in exactly reverse
''' order for the links to be restored.
''' </summary>
Public MustInherit Class DLXNode
    ''' <summary>
    ''' A new node links to itself in both directions, forming a one-element circle until it is
    ''' spliced in.
    ''' </summary>
    Public PrevInCol As DLXNode = Me
    Public NextInCol As DLXNode = Me
    Public PrevInRow As DLXNode = Me
    Public NextInRow As DLXNode = Me
    Public RowHeader As DLXRowHeader
    Public ColHeader As DLXColHeader
    Public IsHeader As Boolean
    Public IsRoot As Boolean
    ''' <summary>
    ''' Removes the node from its column only; its row links stay intact, so Relink can put it back
    ''' while the column is being restored.
    ''' </summary>
    Public Sub Unlink()
        PrevInCol.NextInCol = NextInCol
        NextInCol.PrevInCol = PrevInCol
        ColHeader.Size -= 1
    End Sub
    Public Sub Relink()
        PrevInCol.NextInCol = Me
        NextInCol.PrevInCol = Me
        ColHeader.Size += 1
    End Sub
End Class
Public Class DLXColHeader : Inherits DLXNode
    Public Cell As Cell
    Public Combi As Integer
    Public Size As Integer = 0
    Public Sub New()
        IsHeader = True
        IsRoot = True
    End Sub
    ''' <summary>
    ''' Inserts the header just before the root, which appends it to the end of the header ring.
    ''' </summary>
    Public Sub New(ByVal rt As DLXColHeader)
        Me.New()
        IsRoot = False
        PrevInRow = rt.PrevInRow
        NextInRow = rt
        PrevInRow.NextInRow = Me
        NextInRow.PrevInRow = Me
    End Sub
    Public Sub New(ByVal rt As DLXColHeader, ByVal ce As Cell)
        Me.New(rt)
        Cell = ce
    End Sub
    Public Sub New(ByVal rt As DLXColHeader, ByVal cn As Integer)
        Me.New(rt)
        Combi = cn
    End Sub
    ''' <summary>
    ''' Removes this column from the header ring, then removes every other node of each row in the
    ''' column from its own column, so rows that clash with this one disappear.
    ''' </summary>
    Public Sub Cover()
        NextInRow.PrevInRow = PrevInRow
        PrevInRow.NextInRow = NextInRow
        Dim nx As DLXNode = NextInCol
        Do Until nx.IsHeader
            Dim nd As DLXNode = nx.NextInRow
            Do Until nd Is nx
                nd.Unlink()
                nd = nd.NextInRow
            Loop
            nx = nx.NextInCol
        Loop
    End Sub
    ''' <summary>
    ''' Walks upward and leftward, the exact reverse of Cover, so each node relinks into the
    ''' neighbours it was removed from.
    ''' </summary>
    Public Sub Uncover()
        Dim nx As DLXNode = PrevInCol
        Do Until nx.IsHeader
            Dim nd As DLXNode = nx.PrevInRow
            Do Until nd Is nx
                nd.Relink()
                nd = nd.PrevInRow
            Loop
            nx = nx.PrevInCol
        Loop
        NextInRow.PrevInRow = Me
        PrevInRow.NextInRow = Me
    End Sub
End Class
Public Class DLXRowHeader
    Public Pair As Pair
    Public FirstNode As DLXRowNode
    Public Sub New(ByVal pr As Pair)
        Pair = pr
    End Sub
End Class
'
Public Class DLXRowNode
    Inherits DLXNode
    '
    Public Sub New(ByVal rh As DLXRowHeader, ByVal ch As DLXColHeader)
        ' The node is appended at the bottom of column ch, just above the header in its circle,
        ' and counted in Size.
        RowHeader = rh
        ColHeader = ch
        ColHeader.Size += 1
        NextInCol = ch
        PrevInCol = ch.PrevInCol
        PrevInCol.NextInCol = Me
        NextInCol.PrevInCol = Me
        If rh.FirstNode Is Nothing Then
            rh.FirstNode = Me
        Else
            ' Later nodes are inserted before FirstNode, which appends them to the end of the row
            ' ring.
            PrevInRow = rh.FirstNode.PrevInRow
            NextInRow = rh.FirstNode
            PrevInRow.NextInRow = Me
            NextInRow.PrevInRow = Me
        End If
    End Sub
End Class
'
Public Class DLX
    '
    Public Root As DLXColHeader
    Public CellCols As New Dictionary(Of Integer, DLXColHeader)
    Public CombiCols As New Dictionary(Of Integer, DLXColHeader)
    Public Rows As New List(Of DLXRowHeader)
    Public Stack As New Stack(Of Pair)
    Public SPW As Integer
    Public InitialSingles As Integer
    Public CountSingles As Boolean
    Public SolutionCount As Integer
    Public Finished As Boolean
    '
    Public Sub New(ByVal pz As Puzzle)
        Root = New DLXColHeader
        For Each cl As Cell In pz.Cells
            CellCols.Add(cl.Index, New DLXColHeader(Root, cl))
        Next
        '
        Dim jn As Integer
        For a As Integer = 0 To pz.Max
            For b As Integer = a To pz.Max
                ' Keys have the form a * 10 + b, for example 1 and 3 give 13, and pr.Value is
                ' looked up in this same form.
                jn = a * 10 + b
                CombiCols.Add(jn, New DLXColHeader(Root, jn))
            Next
        Next
        '
        Dim rh As DLXRowHeader
        Dim rn As DLXRowNode
        For Each pr As Pair In pz.Pairs
            rh = New DLXRowHeader(pr)
            rn = New DLXRowNode(rh, CombiCols.Item(pr.Value))
            rn = New DLXRowNode(rh, CellCols.Item(pr.Cells(0).Index))
            rn = New DLXRowNode(rh, CellCols.Item(pr.Cells(1).Index))
            Rows.Add(rh)
        Next
    End Sub
    '
    Public Sub Solve()
        For Each rh As DLXRowHeader In Rows
            rh.Pair.IsCorrect = False
        Next
        Stack.Clear()
        SolutionCount = 0
        SPW = 0
        InitialSingles = 0
        CountSingles = True
        Finished = False
        Recurse()
        ' More than one solution means the puzzle is not unique, so no pair stays marked correct.
        If SolutionCount > 1 Then
            For Each rh As DLXRowHeader In Rows
                rh.Pair.IsCorrect = False
            Next
        End If
    End Sub
    '
    Private Sub Recurse()
        ' An empty header ring means every cell and combination is covered, so the pairs on Stack
        ' form a solution.
        If Root.NextInRow.IsRoot Then
            SolutionCount += 1
            If SolutionCount = 1 Then
                For Each pr As Pair In Stack
                    pr.IsCorrect = True
                Next
            Else
                Finished = True
            End If
        Else
            Dim ch As DLXColHeader = Root.NextInRow
            Dim lh As DLXColHeader = ch.NextInRow
            Do Until lh.IsRoot
                ' Picks the column with the fewest rows to reduce branching, and stops early at
                ' size 1 or 0, which cannot be beaten.
                If lh.Size < ch.Size Then
                    ch = lh
                    If ch.Size <= 1 Then Exit Do
                End If
                lh = lh.NextInRow
            Loop
            ' SPW adds up the sizes of the chosen columns. InitialSingles counts the chosen
            ' columns of size 0 or 1 until the first one with more than one row.
            SPW += ch.Size
            If CountSingles Then
                If ch.Size > 1 Then CountSingles = False Else InitialSingles += 1
            End If
            ch.Cover()
            Dim nr As DLXNode
            Dim nc As DLXNode
            nc = ch.NextInCol
            Do Until nc.IsHeader
                nr = nc.NextInRow
                Do Until nr Is nc
                    nr.ColHeader.Cover()
                    nr = nr.NextInRow
                Loop
                ' After the inner loop nr has come back round to nc, so this pushes the pair of
                ' the row being tried.
                Stack.Push(nr.RowHeader.Pair)
                Recurse()
                Stack.Pop()
                nr = nc.PrevInRow
                Do Until nr Is nc
                    nr.ColHeader.Uncover()
                    nr = nr.PrevInRow
                Loop
                ' Finished is checked only after uncovering, so the links are restored before the
                ' search unwinds.
                If Finished Then Exit Do
                nc = nc.NextInCol
            Loop
            ch.Uncover()
        End If
    End Sub
    '
End Class
