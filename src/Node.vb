''' <summary>
''' A node in a circular doubly linked list; both links start at the node itself, making a ring of
''' one.
''' </summary>
Public Class Node

    Public PrevNode As Node = Me
    Public NextNode As Node = Me
    Public IsRoot As Boolean
    Public RandomNumber As Integer

    Public Sub New(ByVal rootNode As Boolean)
        Me.IsRoot = rootNode
    End Sub

    Public Overridable ReadOnly Property AvailablePairs() As Integer
        Get
            Return 0
        End Get
    End Property

End Class
