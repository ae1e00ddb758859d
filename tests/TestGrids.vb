Option Strict On
Option Explicit On
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Grids and waiting shared by the tests. Rows are written as ToString writes them.
''' </summary>
Friend Module TestGrids
    Friend ReadOnly Solved() As String = {"123456789", "456789123", "789123456", "234567891", _
        "567891234", "891234567", "345678912", "678912345", "912345678"}

    Friend Function At(ByVal row As Integer, ByVal column As Integer) As SudokuField.Coordinate
        Return New SudokuField.Coordinate(CByte(row \ 3), CByte(column \ 3), CByte(row Mod 3), CByte(column Mod 3))
    End Function

    Friend Function Parse(ByVal ParamArray rows() As String) As SudokuField
        Dim field As New SudokuField
        For row As Integer = 0 To 8
            For column As Integer = 0 To 8
                If rows(row)(column) <> "-"c Then
                    field(At(row, column)) = CByte(Char.GetNumericValue(rows(row)(column)))
                End If
            Next
        Next
        Return field
    End Function

    ''' <summary>
    ''' Runs the form's message loop until done, so that events posted back to this thread
    ''' arrive. False when 60 seconds pass first.
    ''' </summary>
    Friend Function PumpUntil(ByVal done As Func(Of Boolean)) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not done() AndAlso watch.Elapsed.TotalSeconds < 60
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return done()
    End Function

    ''' <summary>
    ''' Hands keys and focus to the control's own event handlers.
    ''' </summary>
    Friend Class TestTablet
        Inherits SudokuTablet

        Public Sub Press(ByVal keys As String)
            For Each key As Char In keys
                OnKeyPress(New KeyPressEventArgs(key))
            Next
        End Sub

        Public Sub Down(ByVal keyData As Keys)
            OnKeyDown(New KeyEventArgs(keyData))
        End Sub

        Public Function TakesKey(ByVal keyData As Keys) As Boolean
            Return IsInputKey(keyData)
        End Function

        Public Sub SetFocus(ByVal hasFocus As Boolean)
            If hasFocus Then
                OnGotFocus(EventArgs.Empty)
            Else
                OnLostFocus(EventArgs.Empty)
            End If
        End Sub
    End Class
End Module
