' Draws a SudokuField as a 3-by-3 grid of TableLayoutPanels, each holding 3-by-3 Labels, and lets
' the user move a cursor and type digits. The grid is built on Load. Each label and inner table is
' named from its coordinate digits, so GetLabel finds a label from a coordinate and
' LabelNameCoordinate parses the coordinate back from a clicked label. IsInputKey lets navigation
' keys reach KeyDown, which moves the cursor. KeyPress writes digits through FieldValue, which
' refuses one already used nearby. The cursor highlight is shown only while the control has focus.
Option Strict On
Option Explicit On
Partial Public Class SudokuTablet
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The cursor cell. It starts at the top-left cell and returns there whenever the control is
    ''' enabled again.
    ''' </summary>
    Private myCoordinate As SudokuField.Coordinate
    Private myField As New SudokuField()
    Private COuterTable As TableLayoutPanel

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Repaints every label: the selected one gets highlight colors, and the others get a dark
    ''' background when fixed and a plain one otherwise. Passing Nothing matches no label and so
    ''' hides the cursor, as LostFocus does. This needs COuterTable, which Load creates.
    ''' </summary>
    Private Sub SetActiveLabel(ByVal selectedLabel As Label)
        For Each InnerTable As TableLayoutPanel In COuterTable.Controls
            For Each Lbl As Label In InnerTable.Controls
                If Lbl Is selectedLabel Then
                    Lbl.BackColor = SystemColors.Highlight
                    Lbl.ForeColor = SystemColors.HighlightText
                Else
                    If myField.IsFixed(LabelNameCoordinate(Lbl)) Then
                        Lbl.BackColor = SystemColors.ControlDark
                    Else
                        Lbl.BackColor = SystemColors.Control
                    End If
                    Lbl.ForeColor = SystemColors.ControlText
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Produces names such as CLabel1220 for OuterRow 1, OuterColumn 2, InnerRow 2, InnerColumn 0.
    ''' Each part is a single digit because coordinates run from 0 to 2.
    ''' </summary>
    Private Function LabelName(ByVal coord As SudokuField.Coordinate) As String
        Return "CLabel" & coord.OuterRow.ToString() & coord.OuterColumn.ToString() & coord.InnerRow.ToString() & coord.InnerColumn.ToString()
    End Function
    ''' <summary>
    ''' Reads characters 6 to 9, the four digits after the six-letter prefix CLabel, in the order
    ''' LabelName wrote them.
    ''' </summary>
    Private Function LabelNameCoordinate(ByVal lbl As Label) As SudokuField.Coordinate
        Return New SudokuField.Coordinate(Byte.Parse(CStr(lbl.Name.Chars(6))), Byte.Parse(CStr(lbl.Name.Chars(7))), Byte.Parse(CStr(lbl.Name.Chars(8))), Byte.Parse(CStr(lbl.Name.Chars(9))))
    End Function
    Private Function InnerTableName(ByVal coord As SudokuField.Coordinate) As String
        Return "CInnerTable" & coord.OuterRow.ToString() & coord.OuterColumn.ToString()
    End Function
    Private Function GetLabel(ByVal coord As SudokuField.Coordinate) As Label
        ' Finds the inner table by name in the outer table, then the label by name inside it. Both
        ' lookups depend on the names given in Load.
        Return CType(COuterTable.Controls(InnerTableName(coord)).Controls(LabelName(coord)), Label)
    End Function
    Private Sub SetActiveLabel()
        SetActiveLabel(GetLabel(myCoordinate))
    End Sub
    Private Function LabelText(ByVal labelValue As Byte) As String
        If labelValue = 0 Then
            Return String.Empty
        Else
            Return labelValue.ToString()
        End If
    End Function
    ''' <summary>
    ''' Refreshes the text and background of all 81 labels from myField without drawing the cursor
    ''' highlight.
    ''' </summary>
    Private Sub UpdateLabels()
        Dim coord As New SudokuField.Coordinate
        Do
            With GetLabel(coord)
                .Text = LabelText(myField.FieldValue(coord))
                If myField.IsFixed(coord) Then
                    .BackColor = SystemColors.ControlDark
                Else
                    .BackColor = SystemColors.Control
                End If
            End With
            If coord.IsAtEnd Then
                Return
            Else
                coord.MoveForward()
            End If
        Loop
    End Sub
    ''' <summary>
    ''' At the grid edge the coordinate move would silently do nothing, so the step beeps instead.
    ''' Inside the grid it crosses block borders, for example from column 3 to column 2.
    ''' </summary>
    Private Sub StepLeft()
        If myCoordinate.IsAtLeftEnd Then
            Beep()
        Else
            myCoordinate.MoveLeft()
            SetActiveLabel()
        End If
    End Sub
    Private Sub StepRight()
        If myCoordinate.IsAtRightEnd Then
            Beep()
        Else
            myCoordinate.MoveRight()
            SetActiveLabel()
        End If
    End Sub
    Private Sub StepUp()
        If myCoordinate.IsAtTopEnd Then
            Beep()
        Else
            myCoordinate.MoveUp()
            SetActiveLabel()
        End If
    End Sub
    Private Sub StepDown()
        If myCoordinate.IsAtBottomEnd Then
            Beep()
        Else
            myCoordinate.MoveDown()
            SetActiveLabel()
        End If
    End Sub
    ''' <summary>
    ''' Jumps to an edge without a beep and keeps the position on the other axis.
    ''' </summary>
    Private Sub MoveTop()
        myCoordinate.MoveToTopEnd()
        SetActiveLabel()

    End Sub
    Private Sub MoveBottom()
        myCoordinate.MoveToBottomEnd()
        SetActiveLabel()
    End Sub
    Private Sub MoveLeft()
        myCoordinate.MoveToLeftEnd()
        SetActiveLabel()
    End Sub
    Private Sub MoveRight()
        myCoordinate.MoveToRightEnd()
        SetActiveLabel()
    End Sub
    Private Sub MoveNext()
        myCoordinate.MoveForward()
        SetActiveLabel()
    End Sub
    Private Sub MoveBack()
        myCoordinate.MoveBackward()
        SetActiveLabel()
    End Sub
    ''' <summary>
    ''' The setter throws when a nonzero value is already used in the cursor cell's row, column or
    ''' block, including by the cell itself. A value of 0 is always accepted and empties the cell.
    ''' Only the cursor label's text is updated.
    ''' </summary>
    Private Property FieldValue() As Byte
        Get
            Return myField.FieldValue(myCoordinate)
        End Get
        Set(ByVal value As Byte)
            If value > 0 AndAlso myField.IsSet(myCoordinate, value) Then
                Throw New ArgumentException("This value cannot be set at the current coordinate.", "FieldValue")
            Else
                myField.FieldValue(myCoordinate) = value
                GetLabel(myCoordinate).Text = LabelText(myField.FieldValue(myCoordinate))
            End If
        End Set
    End Property


    Private Sub SudokuTablet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        COuterTable = New TableLayoutPanel
        With COuterTable
            .Name = "COuterTable"
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.Outset
            .ColumnCount = SudokuField.Dimension
            .RowCount = SudokuField.Dimension
            For Index As Integer = 0 To SudokuField.MaxCoordinate
                ' Percent sizes are relative, so three equal weights split the space into thirds.
                .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.33333334F))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 0.33333334F))
            Next
            .TabIndex = 0
        End With
        Me.Controls.Add(COuterTable)
        Dim coord As New SudokuField.Coordinate
        ' One Coordinate is reused, with the nested loops filling in its four parts, so each name
        ' matches the cell's grid position.
        For OuterRow As Byte = 0 To SudokuField.MaxCoordinate
            coord.OuterRow = OuterRow
            For OuterColumn As Byte = 0 To SudokuField.MaxCoordinate
                coord.OuterColumn = OuterColumn
                Dim CInnerTable As New TableLayoutPanel
                With CInnerTable
                    .Name = InnerTableName(coord)
                    .RowCount = SudokuField.Dimension
                    .ColumnCount = SudokuField.Dimension
                    For Index As Integer = 0 To SudokuField.MaxCoordinate
                        .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.33333334F))
                        .RowStyles.Add(New RowStyle(SizeType.Percent, 0.33333334F))
                    Next
                    .CellBorderStyle = TableLayoutPanelCellBorderStyle.Inset
                    .Margin = New Padding(0)
                    .Dock = DockStyle.Fill
                    For InnerRow As Byte = 0 To SudokuField.MaxCoordinate
                        coord.InnerRow = InnerRow
                        For InnerColumn As Byte = 0 To SudokuField.MaxCoordinate
                            coord.InnerColumn = InnerColumn
                            Dim Lbl As New Label
                            With Lbl
                                .Name = LabelName(coord)
                                .Dock = DockStyle.Fill
                                .TextAlign = ContentAlignment.MiddleCenter
                                .Margin = New Padding(0)
                                AddHandler .MouseDown, AddressOf Label_MouseDown
                            End With
                            ' TableLayoutPanel's Controls.Add takes the column before the row.
                            .Controls.Add(Lbl, InnerColumn, InnerRow)
                        Next
                    Next
                End With
                COuterTable.Controls.Add(CInnerTable, OuterColumn, OuterRow)
            Next
        Next
        ' Fills the labels from myField, then highlights the cursor, which starts at the top-left
        ' cell.
        UpdateLabels()
        SetActiveLabel()
    End Sub

    Private Sub SudokuTablet_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        SetActiveLabel()
    End Sub

    Private Sub SudokuTablet_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        SetActiveLabel(Nothing)
    End Sub

    Private Sub Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.Enabled Then
            ' Focus comes first: it may raise GotFocus, which highlights the old cursor cell, and
            ' the next line then moves the highlight to the clicked label.
            Me.Focus()
            SetActiveLabel(CType(sender, Label))
            myCoordinate = LabelNameCoordinate(CType(sender, Label))
        End If
    End Sub

    Private Sub SudokuTablet_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        If Me.Enabled Then
            ' The cursor resets, but the highlight is only redrawn on the next SetActiveLabel
            ' call.
            myCoordinate = New SudokuField.Coordinate
        End If
    End Sub

    Private Sub SudokuTablet_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Keys pressed with Shift or Alt are ignored. Arrows step one cell and beep at the edge,
        ' while Ctrl with an arrow jumps to that edge. Home and End go to the row's ends, and with
        ' Ctrl also to the top or bottom row, so Ctrl+Home reaches the top-left cell.
        If Not e.Shift And Not e.Alt Then
            Select Case e.KeyCode
                Case Keys.Left
                    If e.Control Then
                        MoveLeft()
                    Else
                        StepLeft()
                    End If
                    e.Handled = True
                Case Keys.Right
                    If e.Control Then
                        MoveRight()
                    Else
                        StepRight()
                    End If
                    e.Handled = True
                Case Keys.Up
                    If e.Control Then
                        MoveTop()
                    Else
                        StepUp()
                    End If
                    e.Handled = True
                Case Keys.Down
                    If e.Control Then
                        MoveBottom()
                    Else
                        StepDown()
                    End If
                    e.Handled = True
                Case Keys.Home
                    If e.Control Then
                        MoveTop()
                    End If
                    MoveLeft()
                    e.Handled = True
                Case Keys.End
                    If e.Control Then
                        MoveBottom()
                    End If
                    MoveRight()
                    e.Handled = True
            End Select
        End If
    End Sub

    Private Sub SudokuTablet_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Space or 0 empties the cell and advances the cursor in reading order.
        If e.KeyChar = " "c Or e.KeyChar = "0"c Then
            FieldValue = 0
            MoveNext()
        Else
            Dim Val As Byte
            If Byte.TryParse(e.KeyChar.ToString(), Val) AndAlso Val <= SudokuField.MaxValue Then
                ' Checking IsSet before assigning keeps the FieldValue setter from throwing.
                ' Retyping the digit a cell already holds counts as a conflict and beeps.
                If Val > 0 And myField.IsSet(myCoordinate, Val) Then
                    Beep()
                Else
                    FieldValue = Val
                    MoveNext()
                End If
            ElseIf e.KeyChar = ControlChars.Back Then
                ' Backspace only moves the cursor back; the cell keeps its value.
                MoveBack()
            Else
                Beep()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returning True makes these keys reach KeyDown instead of being treated as dialog keys.
    ''' keyData includes modifier bits: the Control bit is masked off so that the Ctrl jumps
    ''' match too (Mono moves the focus on them otherwise), and Shift or Alt combinations go to
    ''' the base decision.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Ctrl+Left masks to Left and returns True, while Shift+Left stays Left plus Shift and
        ' goes to the base class.
        Select Case keyData And Not Keys.Control
            Case Keys.Left, Keys.Right, Keys.Down, Keys.Up, Keys.Home, Keys.End
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    Public Property Field() As SudokuField
        Set(ByVal value As SudokuField)
            If value Is Nothing Then
                Throw New ArgumentNullException("Field")
            End If

            ' UpdateLabels needs the grid that Load adds, so while the control has no child
            ' controls the assignment is skipped and Get keeps returning the previous field.
            If Me.Controls.Count > 0 Then
                myField = value
                UpdateLabels()
                ' UpdateLabels paints over the cursor, which a focused control shows.
                If Me.Focused Then
                    SetActiveLabel()
                End If
            End If
        End Set
        Get
            ' Returns the same instance the control edits, so typed values show up in it.
            Return myField
        End Get
    End Property
End Class
