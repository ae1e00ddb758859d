Option Strict On
Option Explicit On
Public Class SudokuFieldTests
    <Fact>
    Public Sub IsSetCoversRowColumnAndBox()
        Dim field As New SudokuField
        ' (4, 4) lies in the centre box, whose outer row and outer column are both 1.
        field(At(4, 4)) = 5
        Assert.Equal(CByte(5), field(At(4, 4)))
        ' IsSet asks whether the digit already appears in the cell's row, column or box. (4, 0)
        ' shares the row, (8, 4) the column and (3, 5) the box, while (3, 0) shares none of them.
        Assert.True(field.IsSet(At(4, 0), 5))
        Assert.True(field.IsSet(At(8, 4), 5))
        Assert.True(field.IsSet(At(3, 5), 5))
        Assert.False(field.IsSet(At(3, 0), 5))
        Assert.False(field.IsSet(At(4, 0), 6))
    End Sub

    <Fact>
    Public Sub ReplacingOrClearingAValueClearsItsFlags()
        Dim field As New SudokuField
        field(At(0, 0)) = 3
        ' Overwriting 3 with 4 drops 3 from the row and adds 4 to the column.
        field(At(0, 0)) = 4
        Assert.False(field.IsSet(At(0, 8), 3))
        Assert.True(field.IsSet(At(8, 0), 4))
        ' Zero empties the cell, and 4 leaves the top-left box as well.
        field(At(0, 0)) = 0
        Assert.Equal(CByte(0), field(At(0, 0)))
        Assert.False(field.IsSet(At(1, 1), 4))
    End Sub

    <Fact>
    Public Sub ValueAboveNineIsRefused()
        Dim field As New SudokuField
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() field(At(0, 0)) = 10)
        ' The refused write leaves the cell at 0.
        Assert.Equal(CByte(0), field(At(0, 0)))
    End Sub

    <Fact>
    Public Sub FixedCellsSurviveClearingNonFixedOnes()
        Dim field As New SudokuField
        Assert.False(field.HasFixedFields)
        field(At(0, 1)) = 7
        field(At(8, 8)) = 2
        ' SetFixed marks the cells that are nonzero at this moment, so 9 written afterwards is not
        ' fixed and is removed by ClearNonFixedFields.
        field.SetFixed()
        Assert.True(field.IsFixed(At(8, 8)))
        Assert.False(field.IsFixed(At(0, 0)))
        Assert.True(field.HasFixedFields)
        field(At(4, 4)) = 9
        field.ClearNonFixedFields()
        ' ToString writes a '-' for an empty cell.
        Assert.Equal("-7-------", field.ToString().Substring(0, 9))
        Assert.Equal(CByte(0), field(At(4, 4)))
        Assert.Equal(CByte(2), field(At(8, 8)))
        ' SetFixed replaces the earlier flags.
        field(At(0, 1)) = 0
        field(At(8, 8)) = 0
        field.SetFixed()
        Assert.False(field.HasFixedFields)
    End Sub

    <Fact>
    Public Sub CloneSharesNothing()
        Dim field As New SudokuField
        field(At(2, 3)) = 6
        field.SetFixed()
        ' Values, fixed flags and IsSet flags are all checked in both directions after the copy.
        Dim copy As SudokuField = field.Clone()
        field(At(2, 3)) = 0
        copy(At(5, 5)) = 1
        Assert.Equal(CByte(6), copy(At(2, 3)))
        Assert.True(copy.IsFixed(At(2, 3)))
        Assert.True(copy.IsSet(At(2, 0), 6))
        Assert.False(field.IsSet(At(2, 0), 6))
        Assert.Equal(CByte(0), field(At(5, 5)))
    End Sub

    <Fact>
    Public Sub ToStringGivesNineLinesOfNine()
        Dim field As SudokuField = Parse(Solved)
        field(At(8, 8)) = 0
        ' Rows are joined by vbCrLf with no trailing separator, so the split yields exactly nine
        ' lines.
        Dim lines() As String = field.ToString().Split(New String() {vbCrLf}, StringSplitOptions.None)
        Assert.Equal(9, lines.Length)
        Assert.Equal("123456789", lines(0))
        Assert.Equal("91234567-", lines(8))
    End Sub
End Class

Public Class CoordinateTests
    <Fact>
    Public Sub MovesInRowMajorOrder()
        ' ToString writes (outer row.inner row/outer column.inner column); At(4, 7) gives
        ' (1.1/2.1).
        Dim coord As New SudokuField.Coordinate
        ' Stepping back from the start stays at the start.
        coord.MoveBackward()
        Assert.True(coord.IsAtStart)
        For i As Integer = 1 To 8
            coord.MoveForward()
        Next
        Assert.Equal("(0.0/2.2)", coord.ToString())
        ' Forward from column 8 wraps to column 0 of the next row, and backward wraps back.
        coord.MoveForward()
        Assert.Equal("(0.1/0.0)", coord.ToString())
        coord.MoveBackward()
        Assert.True(coord.IsAtRightEnd)
        Assert.True(coord.IsAtTopEnd)
        coord = At(8, 8)
        Assert.True(coord.IsAtEnd)
        ' Forward from the last cell stays there.
        coord.MoveForward()
        Assert.Equal("(2.2/2.2)", coord.ToString())
    End Sub

    <Fact>
    Public Sub StepsStopAtEdgesAndJumpsKeepTheOtherAxis()
        Dim coord As SudokuField.Coordinate = At(4, 7)
        Assert.Equal("(1.1/2.1)", coord.ToString())
        ' From column 7, the second step right stops at column 8.
        coord.MoveRight()
        coord.MoveRight()
        Assert.Equal(At(4, 8), coord)
        coord.MoveToBottomEnd()
        coord.MoveDown()
        Assert.Equal(At(8, 8), coord)
        coord.MoveToLeftEnd()
        ' Left at column 0 and down at row 8 do nothing, and up moves from row 8 to row 7.
        coord.MoveLeft()
        coord.MoveUp()
        Assert.Equal(At(7, 0), coord)
        coord.MoveToTopEnd()
        Assert.True(coord.IsAtStart)
    End Sub

    <Fact>
    Public Sub ComponentAboveTwoIsRefused()
        ' The arguments follow At: outer row, outer column, inner row, inner column, each from 0
        ' to 2.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New SudokuField.Coordinate(0, 3, 0, 0))
        Dim coord As New SudokuField.Coordinate
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() coord.InnerColumn = 3)
        ' The refused setter leaves the coordinate unchanged.
        Assert.True(coord.IsAtStart)
    End Sub
End Class
