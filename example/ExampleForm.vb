Option Strict On
Option Explicit On
''' <summary>
''' The caller's part: a Solver runs on the grid typed into the tablet, and its events show
''' the progress and the result.
''' </summary>
Public Class ExampleForm
    Private WithEvents mySolver As Solver

    Private Sub CSolveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CSolveButton.Click
        ' The solver writes into the tablet's own field, so the typed grid is its start.
        mySolver = New Solver(CTablet.Field)
        CTablet.Enabled = False
        CSolveButton.Enabled = False
        CStatusLabel.Text = "Solving..."
        mySolver.Solve()
    End Sub

    Private Sub CCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCancelButton.Click
        If mySolver IsNot Nothing Then
            mySolver.Cancel()
        End If
    End Sub

    Private Sub mySolver_SolutionFound(ByVal sender As Object, ByVal e As Solver.SolutionFoundEventArgs) Handles mySolver.SolutionFound
        CTablet.Field = e.Solution
        CStatusLabel.Text = String.Format("Solution {0}...", e.SolutionNumber)
    End Sub

    Private Sub mySolver_SolutionsFound(ByVal sender As Object, ByVal e As Solver.SolutionsFoundEventArgs) Handles mySolver.SolutionsFound
        If e.Solutions.Count > 0 Then
            CTablet.Field = e.Solutions(0)
            CStatusLabel.Text = String.Format("Solutions found: {0}", e.Solutions.Count)
        Else
            CStatusLabel.Text = "There is no solution."
        End If
        CTablet.Enabled = True
        CSolveButton.Enabled = True
    End Sub
End Class
