Option Strict On
Option Explicit On
''' <summary>
''' The control hosted on a shown form. The cursor is read off the labels: the highlighted
''' one, named "CLabel" plus outer row, outer column, inner row and inner column.
''' </summary>
Public Class SudokuTabletTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own shown form and
    ''' tablet, and Dispose closes the form.
    ''' </summary>
    Private myForm As New Form
    Private myTablet As New TestTablet

    Public Sub New()
        myForm.Controls.Add(myTablet)
        myForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        myForm.Dispose()
    End Sub

    Private Function Labels() As List(Of Label)
        Dim found As New List(Of Label)
        ' Labels sit in the inner tables that are children of COuterTable, nine tables of nine
        ' labels, 81 in all.
        For Each innerTable As Control In myTablet.Controls("COuterTable").Controls
            found.AddRange(innerTable.Controls.OfType(Of Label)())
        Next
        Return found
    End Function

    Private Function Cell(ByVal name As String) As Label
        Return Labels().Single(Function(lbl) lbl.Name = name)
    End Function

    Private Function CursorAt() As String
        ' The result is empty when no label is highlighted, and names are joined by commas if
        ' several are.
        Return String.Join(",", From lbl In Labels() Where lbl.BackColor = SystemColors.Highlight Select lbl.Name)
    End Function

    Private Function FirstRow() As String
        Return myTablet.Field.ToString().Substring(0, 9)
    End Function

    Private Sub ClickOn(ByVal name As String)
        ' OnMouseDown is protected, so it is invoked through reflection on the label, as a left
        ' click at (5, 5).
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(Cell(name), New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    <Fact>
    Public Sub LoadBuildsTheGridWithTheCursorTopLeft()
        Assert.Equal(81, Labels().Count)
        Assert.Equal(9, myTablet.Controls("COuterTable").Controls.Count)
        Assert.Equal("CLabel0000", CursorAt())
        ' Cells away from the cursor have the Control colour and no text until a digit is entered.
        Assert.Equal(SystemColors.Control, Cell("CLabel2222").BackColor)
        Assert.Equal("", Cell("CLabel2222").Text)
    End Sub

    <Fact>
    Public Sub DigitsAreEnteredRefusedAndCleared()
        ' Each accepted digit is stored at the cursor, which then moves one cell right.
        myTablet.Press("12")
        Assert.Equal("12-------", FirstRow())
        Assert.Equal("2", Cell("CLabel0001").Text)
        Assert.Equal("CLabel0002", CursorAt())
        ' 1 is already in the row; x is no digit.
        myTablet.Press("1x")
        Assert.Equal("12-------", FirstRow())
        Assert.Equal("CLabel0002", CursorAt())
        ' Backspace moves back without clearing, and space clears and moves on. From 0002 two
        ' backspaces reach 0000, then the space removes the 1 and moves to 0001.
        myTablet.Press(ChrW(8) & ChrW(8) & " ")
        Assert.Equal("-2-------", FirstRow())
        Assert.Equal("", Cell("CLabel0000").Text)
        Assert.Equal("CLabel0001", CursorAt())
        ' 0 clears the 2 at 0001 and moves to 0002.
        myTablet.Press("0")
        Assert.Equal("---------", FirstRow())
        Assert.Equal("CLabel0002", CursorAt())
    End Sub

    <Fact>
    Public Sub ArrowsStepAndJump()
        ' At the top-left cell, left and up do nothing.
        myTablet.Down(Keys.Left)
        myTablet.Down(Keys.Up)
        Assert.Equal("CLabel0000", CursorAt())
        myTablet.Down(Keys.Right)
        myTablet.Down(Keys.Down)
        Assert.Equal("CLabel0011", CursorAt())
        myTablet.Down(Keys.Shift Or Keys.Right)
        ' With Shift held, Right does not move the cursor.
        Assert.Equal("CLabel0011", CursorAt())
        ' IsInputKey accepts Control+Right, so the tablet handles the key itself. That key moves
        ' from row 1, column 1 to row 1, column 8 (0212).
        Assert.True(myTablet.TakesKey(Keys.Control Or Keys.Right))
        myTablet.Down(Keys.Control Or Keys.Right)
        Assert.Equal("CLabel0212", CursorAt())
        ' Control+Down reaches row 8 and the next step takes the cursor to column 8. At that
        ' corner, Right and Down do nothing more.
        myTablet.Down(Keys.Control Or Keys.Down)
        myTablet.Down(Keys.Right)
        myTablet.Down(Keys.Down)
        Assert.Equal("CLabel2222", CursorAt())
        ' Control+Left keeps row 8 and goes to column 0 (2020), and Control+Up goes to row 0.
        myTablet.Down(Keys.Control Or Keys.Left)
        Assert.Equal("CLabel2020", CursorAt())
        myTablet.Down(Keys.Control Or Keys.Up)
        Assert.Equal("CLabel0000", CursorAt())
    End Sub

    <Fact>
    Public Sub HomeAndEndGoToTheRowOrGridEnds()
        myTablet.Down(Keys.Down)
        ' End goes to column 8 of the current row 1 and Home to its column 0, while Control+End
        ' and Control+Home go to the grid's corners.
        myTablet.Down(Keys.End)
        Assert.Equal("CLabel0212", CursorAt())
        myTablet.Down(Keys.Home)
        Assert.Equal("CLabel0010", CursorAt())
        myTablet.Down(Keys.Control Or Keys.End)
        Assert.Equal("CLabel2222", CursorAt())
        myTablet.Down(Keys.Control Or Keys.Home)
        Assert.Equal("CLabel0000", CursorAt())
    End Sub

    <Fact>
    Public Sub ClickMovesTheCursorUnlessDisabled()
        ' CLabel1121 is row 5, column 4, which is At(5, 4).
        ClickOn("CLabel1121")
        Assert.Equal("CLabel1121", CursorAt())
        myTablet.Press("4")
        Assert.Equal(CByte(4), myTablet.Field(At(5, 4)))
        ' After the 4 the cursor sits on 1122, and a disabled tablet ignores the click.
        myTablet.Enabled = False
        ClickOn("CLabel0000")
        Assert.Equal("CLabel1122", CursorAt())
    End Sub

    <Fact>
    Public Sub FocusShowsTheCursorAndEnablingResetsIt()
        myTablet.Down(Keys.End)
        ' Losing focus hides the cursor, and regaining it shows the same cell, row 0, column 8.
        myTablet.SetFocus(False)
        Assert.Equal("", CursorAt())
        myTablet.SetFocus(True)
        Assert.Equal("CLabel0202", CursorAt())
        ' Disabling and enabling puts the cursor back at the top-left, so the 9 lands in column 0.
        myTablet.Enabled = False
        myTablet.Enabled = True
        myTablet.Press("9")
        Assert.Equal("9--------", FirstRow())
    End Sub

    <Fact>
    Public Sub GivenFieldIsShownWithFixedCellsDarker()
        Dim field As New SudokuField
        field(At(0, 1)) = 7
        field.SetFixed()
        ' 3 is written after SetFixed, so only the 7 is drawn in ControlDark.
        field(At(8, 8)) = 3
        myTablet.Field = field
        ' The tablet keeps the given instance, so later typing goes into that same field.
        Assert.Same(field, myTablet.Field)
        Assert.Equal("7", Cell("CLabel0001").Text)
        Assert.Equal(SystemColors.ControlDark, Cell("CLabel0001").BackColor)
        Assert.Equal("3", Cell("CLabel2222").Text)
        Assert.Equal(SystemColors.Control, Cell("CLabel2222").BackColor)
        ' A focused control keeps its cursor shown.
        myTablet.Focus()
        myTablet.Down(Keys.Right)
        myTablet.Field = New SudokuField
        Assert.Equal("CLabel0001", CursorAt())
    End Sub
End Class
