''' <summary>
''' Groups every Pair that carries the same digit combination, with Value = ValueLo * 10 + ValueHi,
''' so (2, 5) gives 25. Its counts read the live status of those pairs: how many are joined, how
''' many are still available, and whether exactly one undecided pair remains with none joined. Clear
''' and Reset both only empty the list.
''' </summary>
Public Class Combi
    Public Pairs As New List(Of Pair)
    Public Value As Integer
    Public ValueLo As Integer
    Public ValueHi As Integer
    Public Sub New(ByVal vl As Integer, ByVal vh As Integer)
        ValueLo = vl
        ValueHi = vh
        Value = vl * 10 + vh
    End Sub
    Public Sub Clear()
        Pairs.Clear()
    End Sub
    Public Sub Reset()
        Pairs.Clear()
    End Sub
    Public ReadOnly Property JoinCount() As Integer
        Get
            Dim res As Integer = 0
            For Each pr As Pair In Pairs
                If pr.Status = PairStatus.Joined Then res += 1
            Next
            Return res
        End Get
    End Property
    Public ReadOnly Property AvailableCount() As Integer
        Get
            Dim res As Integer = 0
            For Each pr As Pair In Pairs
                If pr.Status <> PairStatus.Separated Then res += 1
            Next
            Return res
        End Get
    End Property
    Public ReadOnly Property IsSingle() As Boolean
        Get
            Dim cnt As Integer = 0
            For Each pr As Pair In Pairs
                If pr.Status = PairStatus.Joined Then Return False
                If pr.Status = PairStatus.Unknown Then cnt += 1
            Next
            Return cnt = 1
        End Get
    End Property
    Public ReadOnly Property SinglePair() As Pair
        Get
            Dim [single] As Pair = Nothing
            For Each pr As Pair In Pairs
                If pr.Status = PairStatus.Joined Then Return Nothing
                If pr.Status = PairStatus.Unknown Then
                    If Not [single] Is Nothing Then Return Nothing
                    [single] = pr
                End If
            Next
            Return [single]
        End Get
    End Property
End Class
