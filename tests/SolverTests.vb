Option Strict On
Option Explicit On
''' <summary>
''' The solver's events come back through the message loop of the thread that started it,
''' as on a form.
''' </summary>
Public Class SolverTests
    ''' <summary>
    ''' Returns the list delivered by the SolutionsFound event, or fails the test if that event has
    ''' not run within PumpUntil's 60 seconds.
    ''' </summary>
    Private Function Solve(ByVal field As SudokuField) As List(Of SudokuField)
        Dim found As List(Of SudokuField) = Nothing
        Dim solver As New Solver(field)
        ' found stays Nothing until this handler runs, and that change is the condition PumpUntil
        ' polls.
        AddHandler solver.SolutionsFound, Sub(sender, e) found = e.Solutions
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        solver.Solve()
        Assert.True(PumpUntil(Function() found IsNot Nothing))
        Return found
    End Function

    <Fact>
    Public Sub SolvesTheGridTypedIntoTheTablet()
        Using form As New Form, tablet As New TestTablet
            form.Controls.Add(tablet)
            form.Show()
            ' Space(9) leaves the first row blank, and the other eight rows of Solved follow in
            ' row-major order, so each typed character fills one cell and steps the cursor on.
            tablet.Press(Space(9) & String.Concat(Solved.Skip(1)))
            Dim solutions As List(Of SudokuField) = Solve(tablet.Field)
            Assert.Equal(1, solutions.Count)
            Assert.Equal(String.Join(vbCrLf, Solved), solutions(0).ToString())
            ' Cells typed into the tablet come back marked fixed in the solution, while cells the
            ' solver filled, such as (0, 0), do not.
            Assert.False(solutions(0).IsFixed(At(0, 0)))
            Assert.True(solutions(0).IsFixed(At(1, 0)))
        End Using
    End Sub

    <Fact>
    Public Sub EveryCompletionIsFound()
        Dim rows() As String = CType(Solved.Clone(), String())
        ' Rows 0 and 1 are both blank at columns 0, 3 and 6, and each needs 1, 4 and 7. The
        ' columns and boxes allow row 0 to read 1,4,7 with row 1 reading 4,7,1 (Solved), or the
        ' swap, which gives 423756189 over 156489723.
        rows(0) = "-23-56-89"
        rows(1) = "-56-89-23"
        Dim solutions As List(Of SudokuField) = Solve(Parse(rows))
        Assert.Equal(2, solutions.Count)
        ' The order of the two solutions is not fixed, so both are joined and searched.
        Dim found As String = solutions(0).ToString() & solutions(1).ToString()
        Assert.Contains(String.Join(vbCrLf, Solved), found)
        Assert.Contains("423756189" & vbCrLf & "156489723", found)
    End Sub

    <Fact>
    Public Sub ContradictoryGridHasNoSolution()
        ' The top-left cell sees 1 to 8 in its row and 9 in its column.
        Dim rows() As String = Enumerable.Repeat("---------", 9).ToArray()
        rows(0) = "-12345678"
        rows(4) = "9--------"
        ' SolutionsFound is still raised, with an empty list; otherwise PumpUntil would fail.
        Assert.Empty(Solve(Parse(rows)))
    End Sub

    <Fact>
    Public Sub LongSearchReportsProgressAndCancels()
        ' An empty field has a great many completions, so the search is still running when Cancel
        ' is called.
        Dim solver As New Solver(New SudokuField)
        Dim progress As Solver.SolutionFoundEventArgs = Nothing
        Dim progressThread As Integer
        Dim found As List(Of SudokuField) = Nothing
        AddHandler solver.SolutionFound, Sub(sender, e)
                                             progress = e
                                             progressThread = Thread.CurrentThread.ManagedThreadId
                                         End Sub
        AddHandler solver.SolutionsFound, Sub(sender, e) found = e.Solutions
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        solver.Solve()
        Assert.True(PumpUntil(Function() progress IsNot Nothing))
        ' Cancel still ends in SolutionsFound, which carries the solutions found so far.
        solver.Cancel()
        Assert.True(PumpUntil(Function() found IsNot Nothing))
        ' The progress handler ran on the test thread.
        Assert.Equal(Thread.CurrentThread.ManagedThreadId, progressThread)
        ' SolutionNumber counts from 1, so progress number 3 is found(2), the same grid.
        Assert.True(found.Count >= progress.SolutionNumber)
        Assert.Equal(found(progress.SolutionNumber - 1).ToString(), progress.Solution.ToString())
    End Sub
End Class
