''' <summary>
''' An empty class with no members.
''' </summary>
Public Class Options
End Class
