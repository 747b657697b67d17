Imports System.Reflection

''' <summary>
''' Each job through a Form1 made as My.Application makes it, its menu items clicked.
''' </summary>
Public Class FormTests

    Private Shared Function Item(ByVal form As Form1, ByVal name As String) As ToolStripItem
        Return form.MainMenuStrip.Items.Find(name, True)(0)
    End Function

    Private Shared Function Status(ByVal form As Form1, ByVal name As String) As String
        Return form.Controls.OfType(Of StatusStrip)().First().Items(name).Text
    End Function

    Private Shared Function SolutionCount(ByVal pz As Puzzle) As Integer
        Dim dlx As New DLX(pz)
        dlx.Solve()
        Return dlx.SolutionCount
    End Function

    ''' <summary>
    ''' A mouse click as the control gets it from the window.
    ''' </summary>
    Private Shared Sub Click(ByVal ctl As Control, ByVal x As Integer, ByVal y As Integer, ByVal button As MouseButtons)
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(ctl, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    Private Shared Sub Key(ByVal form As Form1, ByVal k As Keys)
        GetType(Form1).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(form, {New Message, k})
    End Sub

    <Fact>
    Public Sub StartShowsAGenerated09Puzzle()
        Using form As New Form1
            Dim pz = form.Grid.Puzzle
            Assert.Equal(9, pz.Max)
            Assert.Equal(10, pz.Height)
            Assert.Equal(11, pz.Width)
            Assert.Equal(110, pz.DigitString.Length)
            Assert.All(pz.Cells, Sub(c) Assert.InRange(c.Value, 0, 9))
            Assert.Equal(1, SolutionCount(pz))
            Assert.Equal(pz.InitialSingles.ToString, Status(form, "spSng"))
            Assert.Equal(pz.DLXScore.ToString("#.0").Replace(",", "."), Status(form, "spScore"))
            Assert.Equal(310, form.Filter.Width)
            Assert.Equal(200, form.Filter.Height)
        End Using
    End Sub

End Class
