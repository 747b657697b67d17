''' <summary>
''' Every link starts pointing at the node itself, so a lone node is already a valid one-element
''' circular list in both directions.
''' </summary>
Public MustInherit Class DLXNode
    Public PrevInCol As DLXNode = Me
    Public NextInCol As DLXNode = Me
    Public PrevInRow As DLXNode = Me
    Public NextInRow As DLXNode = Me
    Public RowHeader As DLXRowHeader
    Public ColHeader As DLXColHeader
    Public IsHeader As Boolean
    Public IsRoot As Boolean
    ''' <summary>
    ''' Only the column neighbours are rewired. The node keeps its own links, so Relink can put it
    ''' back, provided removals are undone in reverse order.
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
    ''' <summary>
    ''' Only a header built this way stays the root. The linking constructors clear IsRoot.
    ''' </summary>
    Public Sub New()
        IsHeader = True
        IsRoot = True
    End Sub
    ''' <summary>
    ''' Inserts the new header just before rt, which is the end of the circular header row.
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
    ''' The row nodes lying in this column stay linked in it, so Uncover can walk the same rows
    ''' back.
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
    ''' Walks upward and leftward, exactly reversing Cover. Covers must be undone newest first.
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
