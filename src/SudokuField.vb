' Holds a 9-by-9 sudoku grid as 81 byte cells, each addressed by a Coordinate of four indices from
' 0 to 2: block row, block column, row inside the block and column inside the block. Besides the
' values, it keeps a guard flag for each digit in each block, row and column. The FieldValue
' setter keeps those flags current, so IsSet can answer with three array lookups. SetFixed marks
' cells as fixed. SetFixed, Clone, ClearNonFixedFields and ToString all walk the cells in reading
' order with Coordinate.MoveForward and stop on IsAtEnd.
Option Strict On
Option Explicit On
Public Class SudokuField
    ''' <summary>
    ''' With Dimension 3, MaxCoordinate is 2 and MaxValue is 9, so a cell holds 0 to 9, where 0
    ''' means empty.
    ''' </summary>
    Public Const Dimension As Byte = 3
    Public Const MaxCoordinate As Byte = Dimension - 1
    Public Const MaxValue As Byte = Dimension * Dimension

    Private myFieldValue(MaxCoordinate, MaxCoordinate, MaxCoordinate, MaxCoordinate) As Byte
    ''' <summary>
    ''' Indexed by value. Slot 0 is never set to True, because the setter only flags values above 0,
    ''' so IsSet for 0 returns False.
    ''' </summary>
    Private myIsSetInQuadrant(MaxCoordinate, MaxCoordinate, MaxValue) As Boolean
    ''' <summary>
    ''' A grid row index is OuterRow * 3 + InnerRow, from 0 to 8. Columns are numbered the same way
    ''' from OuterColumn and InnerColumn.
    ''' </summary>
    Private myIsSetInRow(Dimension * Dimension, MaxValue) As Boolean
    Private myIsSetInColumn(Dimension * Dimension, MaxValue) As Boolean
    Private myIsFixed(MaxCoordinate, MaxCoordinate, MaxCoordinate, MaxCoordinate) As Boolean

    ''' <summary>
    ''' Marks or unmarks value for the cell's block, row and column. For example, OuterRow 1 with
    ''' InnerRow 2 gives row 5, and OuterColumn 2 with InnerColumn 0 gives column 6. The flags are
    ''' booleans, not counts, so they match the grid only while each digit appears at most once per
    ''' row, column and block.
    ''' </summary>
    Private Sub SetValue(ByVal coord As Coordinate, ByVal value As Byte, ByVal isSet As Boolean)
        myIsSetInQuadrant(coord.OuterRow, coord.OuterColumn, value) = isSet
        myIsSetInRow(coord.OuterRow * Dimension + coord.InnerRow, value) = isSet
        myIsSetInColumn(coord.OuterColumn * Dimension + coord.InnerColumn, value) = isSet

    End Sub

    Default Public Property FieldValue(ByVal coord As Coordinate) As Byte
        Get
            Return myFieldValue(coord.OuterRow, coord.OuterColumn, coord.InnerRow, coord.InnerColumn)
        End Get
        Set(ByVal value As Byte)
            ' Any value from 0 to 9 passes here, even one already used in the row, column or
            ' block, so callers check IsSet first.
            If value > MaxValue Then
                Throw New ArgumentOutOfRangeException("Value", _
                    String.Format("Value must be between 0 and {0}.", MaxValue))
            End If
            ' Field value is already set. Set the bitfiels to false
            Dim oldVal As Byte = FieldValue(coord)
            ' The old value is unflagged before the new one is stored. Overwriting 5 with 7 leaves
            ' only 7 flagged, and writing 0 just frees the old value.
            If oldVal > 0 Then
                SetValue(coord, oldVal, False)
            End If

            ' Set the new value
            myFieldValue(coord.OuterRow, coord.OuterColumn, coord.InnerRow, coord.InnerColumn) = value

            ' A value was set in the current coordinate. Set the
            ' guard array's values for it
            If value > 0 Then
                SetValue(coord, value, True)
            End If
        End Set
    End Property

    Public Function IsSet(ByVal coord As Coordinate, ByVal value As Byte) As Boolean
        ' Also True when value sits in coord's own cell, so asking about a cell's current value
        ' returns True.
        Return myIsSetInQuadrant(coord.OuterRow, coord.OuterColumn, value) _
    OrElse myIsSetInRow(coord.OuterRow * Dimension + coord.InnerRow, value) _
    OrElse myIsSetInColumn(coord.OuterColumn * Dimension + coord.InnerColumn, value)

    End Function

    ''' <summary>
    ''' Marks each cell that holds a value as fixed and each empty cell as not fixed, replacing
    ''' earlier marks. IsAtEnd is tested before moving because MoveForward stays put on the last
    ''' cell.
    ''' </summary>
    Public Sub SetFixed()
        Dim coord As Coordinate
        Do
            IsFixed(coord) = FieldValue(coord) > 0

            If coord.IsAtEnd Then
                Exit Do
            End If
            coord.MoveForward()
        Loop
    End Sub
    Public Property IsFixed(ByVal coord As Coordinate) As Boolean
        Get
            Return myIsFixed(coord.OuterRow, coord.OuterColumn, coord.InnerRow, coord.InnerColumn)
        End Get
        Private Set(ByVal value As Boolean)
            myIsFixed(coord.OuterRow, coord.OuterColumn, coord.InnerRow, coord.InnerColumn) = value
        End Set
    End Property
    ''' <summary>
    ''' Copies through the FieldValue setter, so the new field rebuilds its guard arrays from the
    ''' values instead of copying them.
    ''' </summary>
    Public Function Clone() As SudokuField
        Dim newField As New SudokuField
        Dim coord As New Coordinate
        Do
            newField.FieldValue(coord) = FieldValue(coord)
            newField.IsFixed(coord) = IsFixed(coord)
            If coord.IsAtEnd Then
                Exit Do
            Else
                coord.MoveForward()
            End If
        Loop

        Return newField
    End Function
    Public ReadOnly Property HasFixedFields() As Boolean
        Get
            Dim fixedFlags As IEnumerator
            ' The enumerator visits all 81 flags of the four-dimensional array in one pass, and
            ' the loop returns at the first True.
            fixedFlags = myIsFixed.GetEnumerator()
            While fixedFlags.MoveNext()
                If CBool(fixedFlags.Current) Then
                    Return True
                End If
            End While

            Return False

        End Get
    End Property
    ''' <summary>
    ''' Writing 0 through the setter also clears the guard flags of the removed values, leaving only
    ''' fixed values flagged.
    ''' </summary>
    Public Sub ClearNonFixedFields()
        Dim coord As New Coordinate
        Do
            If Not IsFixed(coord) Then
                FieldValue(coord) = 0
            End If
            If coord.IsAtEnd Then
                Return
            Else
                coord.MoveForward()
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Builds nine lines of nine characters in reading order, with '-' for an empty cell. A vbCrLf
    ''' goes before the first cell of each row except the top one, so there is no trailing break.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim coord As New Coordinate
        Dim gridText As New System.Text.StringBuilder

        While True
            If coord.IsAtLeftEnd And Not coord.IsAtStart Then
                gridText.Append(vbCrLf)
            End If
            If FieldValue(coord) = 0 Then
                gridText.Append("-"c)
            Else
                gridText.Append(FieldValue(coord).ToString())
            End If
            If coord.IsAtEnd Then
                Exit While
            Else
                coord.MoveForward()
            End If
        End While
        Return gridText.ToString()
    End Function
    ''' <summary>
    ''' A value type: a coordinate passed ByVal moves independently of the caller's copy, and the
    ''' default value is the top-left cell.
    ''' </summary>
    Public Structure Coordinate
        Private Const One As Byte = 1

        Private myOuterRow As Byte
        Private myOuterColumn As Byte
        Private myInnerRow As Byte
        Private myInnerColumn As Byte

        ''' <summary>
        ''' Values above MaxCoordinate throw and leave the part unchanged.
        ''' </summary>
        Private Sub SetCoordinate(ByRef coordinate As Byte, ByVal value As Byte)
            If value > MaxCoordinate Then
                Throw New ArgumentOutOfRangeException("coordinate", _
                    String.Format("coordinate must be smaller than {0}.", Dimension))
            End If
            coordinate = value
        End Sub

        Public Sub New(ByVal outerRow As Byte, ByVal outerColumn As Byte, ByVal innerRow As Byte, ByVal innerColumn As Byte)
            SetCoordinate(myOuterRow, outerRow)
            SetCoordinate(myOuterColumn, outerColumn)
            SetCoordinate(myInnerRow, innerRow)
            SetCoordinate(myInnerColumn, innerColumn)
        End Sub

        Public Property OuterRow() As Byte
            Get
                Return myOuterRow
            End Get
            Set(ByVal Value As Byte)
                SetCoordinate(myOuterRow, Value)
            End Set
        End Property
        Public Property OuterColumn() As Byte
            Get
                Return myOuterColumn
            End Get
            Set(ByVal Value As Byte)
                SetCoordinate(myOuterColumn, Value)
            End Set
        End Property
        Public Property InnerRow() As Byte
            Get
                Return myInnerRow
            End Get
            Set(ByVal Value As Byte)
                SetCoordinate(myInnerRow, Value)
            End Set
        End Property
        Public Property InnerColumn() As Byte
            Get
                Return myInnerColumn
            End Get
            Set(ByVal Value As Byte)
                SetCoordinate(myInnerColumn, Value)
            End Set
        End Property

        Public ReadOnly Property IsAtTopEnd() As Boolean
            Get
                Return myOuterRow = 0 And myInnerRow = 0
            End Get
        End Property
        Public ReadOnly Property IsAtBottomEnd() As Boolean
            Get
                Return myOuterRow = MaxCoordinate And myInnerRow = MaxCoordinate
            End Get
        End Property
        Public ReadOnly Property IsAtLeftEnd() As Boolean
            Get
                Return myOuterColumn = 0 And myInnerColumn = 0
            End Get
        End Property
        Public ReadOnly Property IsAtRightEnd() As Boolean
            Get
                Return myOuterColumn = MaxCoordinate And myInnerColumn = MaxCoordinate
            End Get
        End Property
        Public ReadOnly Property IsAtStart() As Boolean
            Get
                Return Me.IsAtTopEnd AndAlso Me.IsAtLeftEnd
            End Get
        End Property
        Public ReadOnly Property IsAtEnd() As Boolean
            Get
                Return Me.IsAtBottomEnd AndAlso Me.IsAtRightEnd
            End Get
        End Property

        ''' <summary>
        ''' Moves one grid column to the right, rolling into the next block: OuterColumn 0 with
        ''' InnerColumn 2 becomes OuterColumn 1 with InnerColumn 0. On the rightmost column it does
        ''' nothing. MoveLeft, MoveDown and MoveUp work the same way in their own directions.
        ''' </summary>
        Public Sub MoveRight()
            If (myInnerColumn < MaxCoordinate) Then
                myInnerColumn += One
            ElseIf myOuterColumn < MaxCoordinate Then
                myOuterColumn += One
                myInnerColumn = 0
            End If
        End Sub
        Public Sub MoveLeft()
            If myInnerColumn > 0 Then
                myInnerColumn -= One
            ElseIf myOuterColumn > 0 Then
                myOuterColumn -= One
                myInnerColumn = MaxCoordinate
            End If
        End Sub
        Public Sub MoveDown()
            If myInnerRow < MaxCoordinate Then
                myInnerRow += One
            ElseIf myOuterRow < MaxCoordinate Then
                myOuterRow += One
                myInnerRow = 0
            End If
        End Sub
        Public Sub MoveUp()
            If myInnerRow > 0 Then
                myInnerRow -= One
            ElseIf myOuterRow > 0 Then
                myOuterRow -= One
                myInnerRow = MaxCoordinate
            End If
        End Sub
        Public Sub MoveToRightEnd()
            myOuterColumn = MaxCoordinate
            myInnerColumn = MaxCoordinate
        End Sub
        Public Sub MoveToLeftEnd()
            myOuterColumn = 0
            myInnerColumn = 0
        End Sub
        Public Sub MoveToBottomEnd()
            myOuterRow = MaxCoordinate
            myInnerRow = MaxCoordinate
        End Sub
        Public Sub MoveToTopEnd()
            myOuterRow = 0
            myInnerRow = 0
        End Sub
        ''' <summary>
        ''' Moves in reading order, stepping from the last cell of a row to the first cell of the
        ''' next row. On the last cell it does nothing, so loops must test IsAtEnd to stop.
        ''' </summary>
        Public Sub MoveForward()
            If Not Me.IsAtRightEnd Then
                Me.MoveRight()
            ElseIf Not Me.IsAtBottomEnd Then
                Me.MoveDown()
                Me.MoveToLeftEnd()
            End If
        End Sub
        Public Sub MoveBackward()
            If Not Me.IsAtLeftEnd Then
                Me.MoveLeft()
            ElseIf Not Me.IsAtTopEnd Then
                Me.MoveUp()
                Me.MoveToRightEnd()
            End If
        End Sub
        ''' <summary>
        ''' Rows come first, then columns: row 5, column 6 prints as (1.2/2.0).
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("({0}.{1}/{2}.{3})", myOuterRow, myInnerRow, _
            myOuterColumn, myInnerColumn)
        End Function

    End Structure
End Class
