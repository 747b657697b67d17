' Main window of a domino puzzle program. It hosts a Grid control and a FilterBox built on that
' grid, sizes the window around them, and routes menu commands to Grid.Puzzle: generate, load,
' save, copy, hint and show solution. Loading from a file or the clipboard goes through
' OpenFromString, which checks how often each value appears, resizes or resets the puzzle, fills
' cells in reading order and runs a DLX solve to warn about bad puzzles. After a change, handlers
' refresh both the grid and the filter so the two views stay in step.
Imports System.IO

Public Class Form1
    Public WithEvents Grid As Grid
    Public WithEvents Filter As FilterBox


    Sub New()

        InitializeComponent()

        Me.Icon = My.Resources.DominoCue

        Grid = New Grid
        Grid.Left = 8
        Grid.Top = MenuStrip1.Height + 8
        Me.Controls.Add(Grid)

        ' The filter box is constructed with the grid, so the grid must exist before this line.
        Filter = New FilterBox(Grid)
        GroupBox1.Controls.Add(Filter)

        SetSize(10)
        GenerateGrid(10)
    End Sub

    ''' <summary>
    ''' sz is one more than the largest domino value; mcGenSame passes Puzzle.Max + 1. The layout
    ''' follows from it: the filter is 31 x 20 pixels per unit (size 10 gives 310 x 200), the group
    ''' box sits right of the grid, and the form wraps both.
    ''' </summary>
    Private Sub SetSize(ByVal sz As Integer)

        Grid.Puzzle.SetSize(sz)
        Grid.Width = Grid.CellSize * Grid.Puzzle.Width + Grid.BorderWidth
        Grid.Height = Grid.CellSize * Grid.Puzzle.Height + Grid.BorderWidth
        mcGenSame.Text = "Generate 0-" & Grid.Puzzle.Max

        Filter.Width = 31 * sz
        Filter.Height = 20 * sz

        GroupBox1.Left = Grid.Right + 8
        GroupBox1.Width = Filter.Width + 10
        GroupBox1.Height = Filter.Height + 18

        Me.Width = GroupBox1.Right + 12
        Me.Height = Grid.Bottom + 40 + StatusStrip1.Height

        ' Clears the filter selection, the same value Escape sets.
        Grid.Filter = -1

    End Sub


    Private Sub mcPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcPaste.Click
        If Clipboard.ContainsText() Then
            OpenFromString(Clipboard.GetText())
        End If
    End Sub


    Private Sub mcExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcExit.Click
        Me.Close()
    End Sub

    Private Sub mcOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcOpen.Click

        If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            Using s As StreamReader = New StreamReader(ofd.FileName)
                OpenFromString(s.ReadToEnd)
            End Using

        End If

    End Sub

    Private Sub OpenFromString(ByVal s As String)
        OpenFromString(s, False)
    End Sub

    ''' <summary>
    ''' A first pass counts the characters per value using Cell.ValueFromProgressChar, where a
    ''' negative result means the character is ignored. In digitsOnly mode every non-digit is
    ''' ignored as well.
    ''' </summary>
    Private Sub OpenFromString(ByVal s As String, ByVal digitsOnly As Boolean)

        Dim i As Integer
        Dim j As Integer
        Dim index As Integer = 0

        Dim counts(9) As Integer

        For Each ch As Char In s

            i = Cell.ValueFromProgressChar(ch)
            If digitsOnly AndAlso Not Char.IsDigit(ch) Then i = -1
            If i >= 0 Then counts(i) += 1

        Next

        ' Scans down from 9 to find the highest value j that appears. If the scan reaches 1 and
        ' counts(1) is also zero, the input is rejected.
        j = 9
        While counts(j) = 0
            If j = 1 Then
                If Not digitsOnly Then OpenFromString(s, True) : Exit Sub
                MsgBox("Not a valid Domino puzzle", MsgBoxStyle.Exclamation, "Load Error")
                Exit Sub
            End If
            j -= 1
        End While

        ' Each value 0..j must appear exactly j + 2 times. For example, j = 3 needs five of each
        ' of 0..3, or 20 cells. On any failure a normal parse retries once in digits-only mode,
        ' and only a digits-only failure shows the error.
        For i = 0 To j
            If counts(i) <> j + 2 Then
                If Not digitsOnly Then OpenFromString(s, True) : Exit Sub
                MsgBox("Not a valid Domino puzzle", MsgBoxStyle.Exclamation, "Load Error")
                Exit Sub
            End If
        Next

        ' A different largest value resizes the whole layout. Otherwise Reset clears the current
        ' puzzle state before it is refilled.
        If j <> Grid.Puzzle.Max Then
            SetSize(j + 1)
        Else
            Grid.Puzzle.Reset()
        End If

        Dim value As Integer

        ' A second pass assigns accepted characters to cells in order, skipping anything outside
        ' 0..Max.
        For Each ch As Char In s
            value = Cell.ValueFromProgressChar(ch)
            If digitsOnly AndAlso Not Char.IsDigit(ch) Then value = -1

            If value >= 0 And value <= Grid.Puzzle.Max Then
                Grid.Puzzle.Cells(index).ProgressChar = ch
                index = index + 1
            End If
        Next

        Dim DLXCheck As DLX = New DLX(Grid.Puzzle)

        DLXCheck.Solve()
        ' Only the counts 0 and 2 produce a warning. The puzzle stays loaded in both cases.
        Select Case DLXCheck.SolutionCount
            Case 0
                MsgBox("This puzzle has no solution.", MsgBoxStyle.Exclamation, "Invalid puzzle")
            Case 2
                MsgBox("This puzzle has multiple solutions.", MsgBoxStyle.Exclamation, "Invalid puzzle")
        End Select

        spMessage.Text = ""
        Grid.Refresh()
        Filter.Refresh()

    End Sub

    ' Process directional keys to move the filter
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Arrow keys are intercepted here, before normal focus navigation, so they move the
        ' filter. Returning True marks the key as handled, and any other key goes to the base
        ' handler.
        Select Case keyData

            Case Keys.Left
                Grid.FilterLeft()
                Grid.Refresh()
                Filter.Refresh()
                Return True
            Case Keys.Right
                Grid.FilterRight()
                Grid.Refresh()
                Filter.Refresh()
                Return True
            Case Keys.Up
                Grid.FilterUp()
                Grid.Refresh()
                Filter.Refresh()
                Return True
            Case Keys.Down
                Grid.FilterDown()
                Grid.Refresh()
                Filter.Refresh()
                Return True
            Case Keys.Escape
                Grid.Filter = -1
                Grid.Refresh()
                Filter.Refresh()
                Return True
            Case Else
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    ''' <summary>
    ''' A change to the grid clears any hint and the status message, because they may no longer
    ''' apply.
    ''' </summary>
    Private Sub Grid_Changed() Handles Grid.Changed

        Grid.Puzzle.ClearHint()
        spMessage.Text = ""
        Grid.Refresh()
        Filter.Refresh()

    End Sub

    ''' <summary>
    ''' Each generate item passes one more than the number in its name; mcGen03 calls
    ''' GenerateGrid(4).
    ''' </summary>
    Private Sub mcGen03_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen03.Click
        GenerateGrid(4)
    End Sub

    Private Sub mcGen04_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen04.Click
        GenerateGrid(5)
    End Sub

    Private Sub mcGen05_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen05.Click
        GenerateGrid(6)
    End Sub

    Private Sub mcGen06_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen06.Click
        GenerateGrid(7)
    End Sub

    Private Sub mcGen07_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen07.Click
        GenerateGrid(8)
    End Sub

    Private Sub mcGen08_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen08.Click
        GenerateGrid(9)
    End Sub

    Private Sub mcGen09_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGen09.Click
        GenerateGrid(10)
    End Sub

    Private Sub GenerateGrid(ByVal size As Integer)

        Me.Cursor = Cursors.WaitCursor

        SetSize(size)
        ' The cap on initial singles is set on each call, before Generate runs.
        Grid.Puzzle.MaxInitialSingles = 55
        Grid.Puzzle.Generate()
        Grid.Refresh()
        Filter.Refresh()
        ' The comma is replaced so the score always shows a dot as its decimal separator, whatever
        ' the culture.
        spScore.Text = Grid.Puzzle.DLXScore.ToString("#.0").Replace(",", ".")
        spSng.Text = Grid.Puzzle.InitialSingles.ToString
        Me.Cursor = Cursors.Default
        spMessage.Text = ""

    End Sub

    Private Sub mcCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcCopy.Click

        My.Computer.Clipboard.SetText(Grid.Puzzle.Diagram)

    End Sub

    Private Sub mcCopyDigits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcCopyDigits.Click

        My.Computer.Clipboard.SetText(Grid.Puzzle.DigitString)

    End Sub

    Private Sub mcCopyProgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcCopyProgress.Click

        My.Computer.Clipboard.SetText(Grid.Puzzle.ProgressString)

    End Sub

    Private Sub mcSolution_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcSolution.Click

        ' Toggles pairs so that correct pairs end up not Separated and incorrect pairs end up
        ' Separated.
        For Each p As Pair In Grid.Puzzle.Pairs
            If p.IsCorrect Then
                If p.Status = PairStatus.Separated Then p.Toggle(False)
            Else
                If Not p.Status = PairStatus.Separated Then p.Toggle(False)
            End If
        Next

        Grid.Puzzle.ClearHint()
        spMessage.Text = ""
        Grid.Refresh()
        Filter.Refresh()

    End Sub

    Private Sub mcGenSame_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcGenSame.Click

        GenerateGrid(Grid.Puzzle.Max + 1)

    End Sub

    Private Sub mcHint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcHint.Click

        ' GetHint returns the hint text for the status bar. Only the grid needs a redraw.
        spMessage.Text = Grid.Puzzle.GetHint()
        Grid.Refresh()

    End Sub

    Private Sub mcSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcSave.Click

        sfd.Title = "Save DominoCue Game"
        Save(Grid.Puzzle.DigitString)

    End Sub

    Private Sub mcSaveProgress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcSaveProgress.Click

        sfd.Title = "Save DominoCue Progress"
        Save(Grid.Puzzle.ProgressString)

    End Sub

    Private Sub Save(ByVal s As String)

        Try

            If sfd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                ' Copies the saved path into the open dialog, so the next Open starts at the file
                ' just written.
                ofd.FileName = sfd.FileName

                Dim f As StreamWriter = New StreamWriter(sfd.FileName)
                f.WriteLine(s)
                f.Close()

            End If

        Catch ex As System.Exception
            ' Failures from the dialog or the write are reported in a message box instead of
            ' propagating.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Saving File")
        End Try

    End Sub

    Private Sub mcRestart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcRestart.Click

        ' Reloads the puzzle's own digits in digits-only mode. When the largest value is still
        ' Max, this takes the Reset branch, so progress is dropped and the given digits are
        ' refilled.
        OpenFromString(Me.Grid.Puzzle.DigitString, True)

    End Sub

End Class
