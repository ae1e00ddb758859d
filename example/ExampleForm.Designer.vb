<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExampleForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CTablet = New SudokuTablet()
        Me.CSolveButton = New System.Windows.Forms.Button()
        Me.CCancelButton = New System.Windows.Forms.Button()
        Me.CStatusLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CTablet
        '
        Me.CTablet.Location = New System.Drawing.Point(12, 12)
        Me.CTablet.Name = "CTablet"
        Me.CTablet.Size = New System.Drawing.Size(288, 288)
        Me.CTablet.TabIndex = 0
        '
        'CSolveButton
        '
        Me.CSolveButton.Location = New System.Drawing.Point(12, 310)
        Me.CSolveButton.Name = "CSolveButton"
        Me.CSolveButton.Size = New System.Drawing.Size(90, 28)
        Me.CSolveButton.TabIndex = 1
        Me.CSolveButton.Text = "Solve"
        '
        'CCancelButton
        '
        Me.CCancelButton.Location = New System.Drawing.Point(108, 310)
        Me.CCancelButton.Name = "CCancelButton"
        Me.CCancelButton.Size = New System.Drawing.Size(90, 28)
        Me.CCancelButton.TabIndex = 2
        Me.CCancelButton.Text = "Cancel"
        '
        'CStatusLabel
        '
        Me.CStatusLabel.Location = New System.Drawing.Point(12, 346)
        Me.CStatusLabel.Name = "CStatusLabel"
        Me.CStatusLabel.Size = New System.Drawing.Size(288, 20)
        '
        'ExampleForm
        '
        Me.ClientSize = New System.Drawing.Size(312, 376)
        Me.Controls.Add(Me.CTablet)
        Me.Controls.Add(Me.CSolveButton)
        Me.Controls.Add(Me.CCancelButton)
        Me.Controls.Add(Me.CStatusLabel)
        Me.Name = "ExampleForm"
        Me.Text = "Sudoku"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CTablet As SudokuTablet
    Friend WithEvents CSolveButton As System.Windows.Forms.Button
    Friend WithEvents CCancelButton As System.Windows.Forms.Button
    Friend WithEvents CStatusLabel As System.Windows.Forms.Label
End Class
