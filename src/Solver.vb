Option Strict On
Option Explicit On
Imports System.ComponentModel

''' <summary>
''' Backtracking search over the SudokuField passed to the constructor, run on a
''' BackgroundWorker. The search writes into that same field instance, and every complete grid
''' is stored as a clone.
''' </summary>
Public Class Solver
    Public Class SolutionFoundEventArgs
        Inherits EventArgs

        Private mySolution As SudokuField
        ''' <summary>
        ''' 1-based count of solutions collected when this one was reported. Numbers skip values
        ''' because reports are throttled.
        ''' </summary>
        Private mySolutionNumber As Integer

        Public Sub New(ByVal solution As SudokuField, ByVal solutionNumber As Integer)
            If solution Is Nothing Then
                Throw New ArgumentNullException("solution")
            End If
            If solutionNumber < 1 Then
                Throw New ArgumentOutOfRangeException("solutionNumber", _
                    "solutionNumber must not be smaller than 1.")
            End If

            mySolution = solution
            mySolutionNumber = solutionNumber
        End Sub

        Public ReadOnly Property Solution() As SudokuField
            Get
                Return mySolution
            End Get
        End Property

        Public ReadOnly Property SolutionNumber() As Integer
            Get
                Return mySolutionNumber
            End Get
        End Property
    End Class

    Public Class SolutionsFoundEventArgs
        Inherits EventArgs

        Private mySolutions As List(Of SudokuField)

        Public Sub New(ByVal solutions As List(Of SudokuField))
            If solutions Is Nothing Then
                Throw New ArgumentNullException("solutions")
            End If

            mySolutions = solutions
        End Sub

        Public ReadOnly Property Solutions() As List(Of SudokuField)
            Get
                Return mySolutions
            End Get
        End Property
    End Class

    Public Event SolutionFound As EventHandler(Of SolutionFoundEventArgs)

    Protected Sub OnSolutionFound( _
        ByVal e As SolutionFoundEventArgs)
        RaiseEvent SolutionFound(Me, e)
    End Sub

    Public Event SolutionsFound As EventHandler(Of SolutionsFoundEventArgs)

    Protected Sub OnSolutionsFound( _
        ByVal e As SolutionsFoundEventArgs)
        RaiseEvent SolutionsFound(Me, e)
    End Sub

    Private myField As SudokuField
    Private mySolutions As New List(Of SudokuField)
    Private myLastTime As Date

    Private WithEvents myWorker As New BackgroundWorker()

    Private Sub TryNextField(ByVal coord As SudokuField.Coordinate)
        ' If the coordinate is set to the last field in the sudoku,
        ' the last field was tried out. The next step is clone the field
        ' and add it to the solutions.
        If coord.IsAtEnd Then
            ' The clone is required. The search keeps rewriting myField and resets every
            ' non-fixed cell to 0 while unwinding, so storing myField itself would leave every
            ' entry showing the final state.
            Dim newSolution As SudokuField = myField.Clone()
            mySolutions.Add(newSolution)
            ' Return a new solution each second (approximately)
            If (Now - myLastTime).Ticks >= TimeSpan.TicksPerSecond Then
                ' The percentage is always 0. ProgressChanged turns the user state back into a
                ' SolutionFound event.
                myWorker.ReportProgress(0, New SolutionFoundEventArgs( _
                    newSolution, mySolutions.Count))
                myLastTime = Now
            End If
        Else
            ' The last field was not the last field in the sudoku, so try
            ' the field that is one step further down.
            Dim newCoord As SudokuField.Coordinate = coord
            ' Coordinate is a structure, so moving the copy leaves coord unchanged for the
            ' caller, which still needs it to clear its cell.
            newCoord.MoveForward()
            TryField(newCoord)
        End If
    End Sub

    Private Sub TryField(ByVal coord As SudokuField.Coordinate)
        ' Checked on every cell. After cancellation each pending loop still runs its remaining
        ' values, but every call returns at once and each tried cell is reset to 0.
        If myWorker.CancellationPending Then
            Return
        End If

        If myField.IsFixed(coord) Then
            ' If the field is fixed (cannot be altered) we just forward
            ' the coordinate to the step that tries the next field.
            TryNextField(coord)
        Else
            ' Set the coordinate to different values, starting by 1 and
            ' increasing by one for each step.
            ' Before the values are set, they are code by an optimized
            ' algorithm that uses its internal logic to make sure, the
            ' value is not set twice in any row, column or quadrant. By
            ' doing so, it prevents that the step to the next iteration
            ' is executed for no reason.
            For i As Byte = 1 To SudokuField.MaxValue
                ' IsSet covers the row, column and 3x3 box, so only values that keep the grid
                ' valid are placed.
                If Not myField.IsSet(coord, i) Then
                    myField(coord) = i
                    TryNextField(coord)
                    ' Resetting to 0 clears this value's guard flags before the next value is
                    ' tried. When the search finishes or is cancelled, only the fixed cells
                    ' keep values.
                    myField(coord) = 0
                End If
            Next i
        End If
    End Sub

    Private Sub DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles myWorker.DoWork
        ' Run the thread on the lowest priority so the main thread is used as much as possible
        System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Lowest
        ' Starts at the top-left cell and visits cells in row-major order, one recursion level
        ' per cell.
        TryField(New SudokuField.Coordinate())

        e.Result = mySolutions
    End Sub

    Private Sub myWorker_ProgressChanged(ByVal sender As Object, _
        ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
        Handles myWorker.ProgressChanged
        OnSolutionFound(DirectCast(e.UserState, SolutionFoundEventArgs))
    End Sub

    Private Sub myWorker_RunWorkerCompleted(ByVal sender As Object, _
        ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles myWorker.RunWorkerCompleted
        ' Raised after normal completion and after cancellation alike, passing the solver's
        ' own list with whatever was collected.
        OnSolutionsFound(New SolutionsFoundEventArgs(mySolutions))
    End Sub

    Public Sub New(ByVal field As SudokuField)
        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        End If

        ' Backup the current field of the sudoku
        myField = field
        ' ReportProgress and CancelAsync throw InvalidOperationException unless these are
        ' enabled.
        myWorker.WorkerReportsProgress = True
        myWorker.WorkerSupportsCancellation = True
    End Sub

    Public Sub Solve()
        ' Starts the throttle clock, so the first report comes about one second after
        ' starting. SetFixed then marks every non-empty cell fixed and every empty one not, so
        ' the search only fills empty cells.
        myLastTime = Now
        ' As a last step the actual field (that has been filled up with
        ' some starting values) is set to 'read-only'. These fields are
        ' skipped during the solutionning process as the  user has chosen
        ' them as the fields he is intrested in.
        myField.SetFixed()

        ' The actual solving logic is executed in a background thread
        ' so the main thread is used for displaying the processing status
        ' and alows the user to cancel at all time.
        myWorker.RunWorkerAsync()

    End Sub

    Public Sub Cancel()
        ' Does nothing when no search is running or a cancel is already pending.
        If myWorker.IsBusy And Not myWorker.CancellationPending Then
            myWorker.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' The same list the worker appends to while a search runs.
    ''' </summary>
    Public ReadOnly Property Solutions() As List(Of SudokuField)
        Get
            Return mySolutions
        End Get
    End Property
End Class
