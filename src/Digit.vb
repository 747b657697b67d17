''' <summary>
''' Holds a digit index and the cells currently set to it, kept up to date by the Cell Value setter.
''' </summary>
Public Class Digit
    Public Index As Integer
    Public Cells As New List(Of Cell)
    Public Sub New(ByVal ix As Integer)
        Index = ix
    End Sub
End Class
