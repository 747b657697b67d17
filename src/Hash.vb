''' <summary>
''' Decodes a 10-bit mask into the digits 0 to 9 it holds, in ascending order: n = 5 gives Values
''' {0, 2} and Count 2. Hashes builds one Hash for each mask from 0 to 1023, indexed by the mask.
''' </summary>
Public Class Hash
    Public Hashes As Hashes
    Public BitValue As Integer
    Public Count As Integer
    Public Contains(9) As Boolean
    Public Values As New List(Of Integer)

    Public Sub New(ByVal hs As Hashes, ByVal n As Integer)
        Hashes = hs
        BitValue = n
        For i = 0 To 9
            If (n And 1) > 0 Then
                Contains(i) = True
                Values.Add(i)
                Count += 1
            End If
            n >>= 1
        Next
    End Sub
End Class

Public Class Hashes
    Public Item(1023) As Hash
    Public Sub New()
        For i As Integer = 0 To 1023
            Item(i) = New Hash(Me, i)
        Next
    End Sub
End Class
