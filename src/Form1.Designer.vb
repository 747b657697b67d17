<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.GameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen03 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen04 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen05 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen06 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen07 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen08 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGen09 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcGenSame = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mcExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.SolverToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcHint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcSolution = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ofd = New System.Windows.Forms.OpenFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.spScore = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.spSng = New System.Windows.Forms.ToolStripStatusLabel()
        Me.spMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.mcCopyDigits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcCopyProgress = New System.Windows.Forms.ToolStripMenuItem()
        Me.sfd = New System.Windows.Forms.SaveFileDialog()
        Me.mcSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcSaveProgress = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcRestart = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GameToolStripMenuItem, Me.EditToolStripMenuItem, Me.SolverToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(715, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'GameToolStripMenuItem
        '
        Me.GameToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GenerateToolStripMenuItem, Me.mcGenSame, Me.mcOpen, Me.mcSave, Me.mcSaveProgress, Me.mcRestart, Me.ToolStripMenuItem1, Me.mcExit})
        Me.GameToolStripMenuItem.Name = "GameToolStripMenuItem"
        Me.GameToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.GameToolStripMenuItem.Text = "Game"
        '
        'GenerateToolStripMenuItem
        '
        Me.GenerateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mcGen03, Me.mcGen04, Me.mcGen05, Me.mcGen06, Me.mcGen07, Me.mcGen08, Me.mcGen09})
        Me.GenerateToolStripMenuItem.Name = "GenerateToolStripMenuItem"
        Me.GenerateToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.GenerateToolStripMenuItem.Text = "Generate"
        '
        'mcGen03
        '
        Me.mcGen03.Name = "mcGen03"
        Me.mcGen03.Size = New System.Drawing.Size(90, 22)
        Me.mcGen03.Text = "0-3"
        '
        'mcGen04
        '
        Me.mcGen04.Name = "mcGen04"
        Me.mcGen04.Size = New System.Drawing.Size(90, 22)
        Me.mcGen04.Text = "0-4"
        '
        'mcGen05
        '
        Me.mcGen05.Name = "mcGen05"
        Me.mcGen05.Size = New System.Drawing.Size(90, 22)
        Me.mcGen05.Text = "0-5"
        '
        'mcGen06
        '
        Me.mcGen06.Name = "mcGen06"
        Me.mcGen06.Size = New System.Drawing.Size(90, 22)
        Me.mcGen06.Text = "0-6"
        '
        'mcGen07
        '
        Me.mcGen07.Name = "mcGen07"
        Me.mcGen07.Size = New System.Drawing.Size(90, 22)
        Me.mcGen07.Text = "0-7"
        '
        'mcGen08
        '
        Me.mcGen08.Name = "mcGen08"
        Me.mcGen08.Size = New System.Drawing.Size(90, 22)
        Me.mcGen08.Text = "0-8"
        '
        'mcGen09
        '
        Me.mcGen09.Name = "mcGen09"
        Me.mcGen09.Size = New System.Drawing.Size(90, 22)
        Me.mcGen09.Text = "0-9"
        '
        'mcGenSame
        '
        Me.mcGenSame.Name = "mcGenSame"
        Me.mcGenSame.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.mcGenSame.Size = New System.Drawing.Size(157, 22)
        Me.mcGenSame.Text = "Generate 0-9"
        '
        'mcOpen
        '
        Me.mcOpen.Name = "mcOpen"
        Me.mcOpen.Size = New System.Drawing.Size(157, 22)
        Me.mcOpen.Text = "Open..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(154, 6)
        '
        'mcExit
        '
        Me.mcExit.Name = "mcExit"
        Me.mcExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.mcExit.Size = New System.Drawing.Size(157, 22)
        Me.mcExit.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mcCopy, Me.mcCopyDigits, Me.mcCopyProgress, Me.mcPaste})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'mcCopy
        '
        Me.mcCopy.Name = "mcCopy"
        Me.mcCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mcCopy.Size = New System.Drawing.Size(182, 22)
        Me.mcCopy.Text = "Copy Grid"
        '
        'mcPaste
        '
        Me.mcPaste.Name = "mcPaste"
        Me.mcPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mcPaste.Size = New System.Drawing.Size(182, 22)
        Me.mcPaste.Text = "Paste"
        '
        'SolverToolStripMenuItem
        '
        Me.SolverToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mcHint, Me.mcSolution})
        Me.SolverToolStripMenuItem.Name = "SolverToolStripMenuItem"
        Me.SolverToolStripMenuItem.Size = New System.Drawing.Size(49, 20)
        Me.SolverToolStripMenuItem.Text = "Solver"
        '
        'mcHint
        '
        Me.mcHint.Name = "mcHint"
        Me.mcHint.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.mcHint.Size = New System.Drawing.Size(160, 22)
        Me.mcHint.Text = "Hint"
        '
        'mcSolution
        '
        Me.mcSolution.Name = "mcSolution"
        Me.mcSolution.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.mcSolution.Size = New System.Drawing.Size(160, 22)
        Me.mcSolution.Text = "Show Solution"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(378, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(326, 228)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Filter"
        '
        'ofd
        '
        Me.ofd.DefaultExt = "dmq"
        Me.ofd.Filter = "DominoCue Games|*.dmq"
        Me.ofd.Title = "Open DominoCue Game"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.spScore, Me.ToolStripStatusLabel2, Me.spSng, Me.spMessage})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 342)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(715, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(42, 17)
        Me.ToolStripStatusLabel1.Text = "Rating:"
        '
        'spScore
        '
        Me.spScore.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.spScore.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.spScore.Name = "spScore"
        Me.spScore.Size = New System.Drawing.Size(17, 17)
        Me.spScore.Text = "0"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(72, 17)
        Me.ToolStripStatusLabel2.Text = "Initial singles:"
        '
        'spSng
        '
        Me.spSng.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.spSng.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.spSng.Name = "spSng"
        Me.spSng.Size = New System.Drawing.Size(17, 17)
        Me.spSng.Text = "0"
        '
        'spMessage
        '
        Me.spMessage.Name = "spMessage"
        Me.spMessage.Size = New System.Drawing.Size(0, 17)
        '
        'mcCopyDigits
        '
        Me.mcCopyDigits.Name = "mcCopyDigits"
        Me.mcCopyDigits.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.mcCopyDigits.Size = New System.Drawing.Size(182, 22)
        Me.mcCopyDigits.Text = "Copy Digits"
        '
        'mcCopyProgress
        '
        Me.mcCopyProgress.Name = "mcCopyProgress"
        Me.mcCopyProgress.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mcCopyProgress.Size = New System.Drawing.Size(182, 22)
        Me.mcCopyProgress.Text = "Copy Progress"
        '
        'sfd
        '
        Me.sfd.DefaultExt = "dmq"
        Me.sfd.Filter = "DominoCue Games|*.dmq"
        Me.sfd.Title = "Save DominoCue Game"
        '
        'mcSave
        '
        Me.mcSave.Name = "mcSave"
        Me.mcSave.Size = New System.Drawing.Size(157, 22)
        Me.mcSave.Text = "Save..."
        '
        'mcSaveProgress
        '
        Me.mcSaveProgress.Name = "mcSaveProgress"
        Me.mcSaveProgress.Size = New System.Drawing.Size(157, 22)
        Me.mcSaveProgress.Text = "Save Progress..."
        '
        'mcRestart
        '
        Me.mcRestart.Name = "mcRestart"
        Me.mcRestart.Size = New System.Drawing.Size(157, 22)
        Me.mcRestart.Text = "Restart"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(715, 364)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DominoCue"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents GameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mcExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents mcOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GenerateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen06 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen07 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen08 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen09 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen03 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen04 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcGen05 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SolverToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcSolution As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents spScore As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mcGenSame As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents spSng As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mcHint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mcCopyDigits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcCopyProgress As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sfd As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mcSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcSaveProgress As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcRestart As System.Windows.Forms.ToolStripMenuItem

End Class
