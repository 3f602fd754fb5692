''' <summary>
''' Typing in the grid's cell editors, and the keys and clicks on the grid, driven through the input
''' handlers Windows Forms calls (OnMouseDown, OnKeyDown, OnKeyPress of the grid and its editors).
''' </summary>
Public Class EditingTests

    ''' <summary>
    ''' The method is looked up on Control, where OnKeyPress, OnKeyDown and OnMouseDown are declared
    ''' protected. Invoke dispatches virtually, so the grid's or editor's override runs, just as
    ''' when Windows Forms delivers input.
    ''' </summary>
    Private Shared Sub Raise(ByVal c As Windows.Forms.Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Windows.Forms.Control).GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, New Object() {e})
    End Sub

    ''' <summary>Keys typed into a text box: KeyPress, then the character goes in where the text box lets it through.</summary>
    Friend Shared Sub Type(ByVal box As Windows.Forms.TextBox, ByVal text As String)
        ' Each character first goes through OnKeyPress. Only if no handler set Handled is it put
        ' in through SelectedText, at the caret. For "4x" under a digits-only mask, "4" goes in
        ' and "x" is refused, leaving "4".
        For Each ch As Char In text
            Dim e As New Windows.Forms.KeyPressEventArgs(ch)
            Raise(box, "OnKeyPress", e)
            If Not e.Handled Then box.SelectedText = e.KeyChar
        Next
    End Sub

    <Fact>
    Public Sub LeaveCellIsRaisedAfterTheTypedTextIsStored()
        ' CellChange records the cell text, and LeaveCell copies that record. seen is "typed" only
        ' if the text is stored, and CellChange raised, before LeaveCell. Enter then moves on to
        ' column 2.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 3, 3)
            Dim stored As String = "", seen As String = Nothing
            AddHandler g.CellChange, Sub(sender, e) stored = g.Cell(e.Row, e.Col).Text
            AddHandler g.LeaveCell, Sub(sender, e) seen = stored
            g.ClickCell(1, 1)
            Type(g.TextEditor.txtEditor, "typed")
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter))
            Assert.Equal("typed", seen)
            Assert.Equal(2, g.ActiveCell.Col)
        End Using
    End Sub

    <Fact>
    Public Sub LeavingACellTheUserDidNotChangeWritesNothingBack()
        ' The calendar cell opens with existing text and is left without typing. Neither a rewrite
        ' of the date nor a CellChange may happen.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 3, 3)
            g.Column(1).CellType = CellTypeEnum.Calendar
            g.Cell(1, 1).Text = "2024-05-06"
            Dim changes As Integer
            AddHandler g.CellChange, Sub() changes += 1
            g.ClickCell(1, 1)
            g.ClickCell(1, 2)
            Assert.Equal("2024-05-06", g.Cell(1, 1).Text)
            Assert.Equal(0, changes)
        End Using
    End Sub

    <Fact>
    Public Sub TheFirstTypedChangeInARowRaisesEditRow()
        ' EditRow comes once per row: "ab" and then "c" in row 1 give one event, and "d" in row 2
        ' gives a second, so the list is {1, 2}.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 3, 3)
            Dim rows As New List(Of Integer)
            AddHandler g.EditRow, Sub(sender, e) rows.Add(e.Row)
            g.ClickCell(1, 1)
            Type(g.TextEditor.txtEditor, "ab")
            g.ClickCell(1, 2)
            Type(g.TextEditor.txtEditor, "c")
            g.ClickCell(2, 1)
            Type(g.TextEditor.txtEditor, "d")
            Assert.Equal(New Integer() {1, 2}, rows.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ACharacterTheMaskRefusesRaisesMaskErrorForTheCell()
        Using form As New Windows.Forms.Form
            ' Column 2 takes digits only. "4" passes and "x" raises exactly one MaskError, naming
            ' row 1, column 2.
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 3, 3)
            g.Column(2).Mask = MaskEnum.Digital
            Dim errors As New List(Of String)
            AddHandler g.MaskError, Sub(sender, e) errors.Add(e.Row & "," & e.Col)
            g.ClickCell(1, 2)
            Type(g.TextEditor.txtEditor, "4x")
            Assert.Equal(New String() {"1,2"}, errors.ToArray())
            Assert.Equal("4", g.TextEditor.Text)
            ' A button cell edits in its own box; digits pass a number mask as typed.
            g.Column(1).CellType = CellTypeEnum.Button
            g.Column(1).Mask = MaskEnum.Numeric
            g.ClickCell(1, 1)
            ' Button cells edit in the RowModel's box, not the TextEditor.
            Type(g.RowModel.txtEditor, "12")
            Assert.Equal("12", g.RowModel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EscClosesTheOpenEditorAndDropsWhatWasTyped()
        ' Esc hides the editor without storing "x", so the cell stays empty, and focus returns to
        ' the grid.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 3, 3)
            g.ClickCell(1, 1)
            Type(g.TextEditor.txtEditor, "x")
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Escape))
            Assert.False(g.EditorVisible)
            Assert.Equal("", g.Cell(1, 1).Text)
            ' The keys that follow go to the grid, not to the hidden editor.
            Assert.True(g.Focused)
        End Using
    End Sub

    <Fact>
    Public Sub ArrowSpaceAndTabKeysOnTheGrid()
        ' Space toggles the focused check box. Down then Right take (1, 1) to (2, 2).
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 4, 4)
            g.Column(1).CellType = CellTypeEnum.CheckBox
            g.Cell(1, 1).SetFocus()
            g.Press(Windows.Forms.Keys.Space)
            Assert.True(g.Cell(1, 1).BooleanValue)
            g.Press(Windows.Forms.Keys.Down)
            g.Press(Windows.Forms.Keys.Right)
            Assert.Equal({2, 2}, {g.ActiveCell.Row, g.ActiveCell.Col})
            ' Tab moves along the row and wraps within it, or with NextRow on to the next row.
            g.Cell(2, 3).SetFocus()
            ' From column 3, the last of the 4 columns, Tab wraps to column 1 in the same row.
            ' With NextRow it goes to (3, 1).
            g.Press(Windows.Forms.Keys.Tab)
            Assert.Equal({2, 1}, {g.ActiveCell.Row, g.ActiveCell.Col})
            g.TabKeyMoveTo = TabKeyMoveToEnum.NextRow
            g.Cell(2, 3).SetFocus()
            g.Press(Windows.Forms.Keys.Tab)
            Assert.Equal({3, 1}, {g.ActiveCell.Row, g.ActiveCell.Col})
        End Using
    End Sub

    <Fact>
    Public Sub ArrowKeysInAnOpenEditorStoreItAndMoveOrExtendTheSelectionAsOnTheGrid()
        ' The caret is at the end of "ab", so Left moves inside the text and the cell stays put.
        ' Right at the end stores "ab" and moves to (1, 2). Down moves to (2, 2). Shift+Down
        ' extends the selection to rows 2 to 3 of column 2 and leaves no editor open.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 5, 4)
            g.ClickCell(1, 1)
            Type(g.TextEditor.txtEditor, "ab")
            ' Left inside the text stays with the text; Right at its end stores it and moves on.
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Left))
            Assert.Equal({1, 1}, {g.ActiveCell.Row, g.ActiveCell.Col})
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Right))
            Assert.Equal("ab", g.Cell(1, 1).Text)
            Assert.Equal({1, 2}, {g.ActiveCell.Row, g.ActiveCell.Col})
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Down))
            Assert.Equal({2, 2}, {g.ActiveCell.Row, g.ActiveCell.Col})
            Raise(g.TextEditor.txtEditor, "OnKeyDown", New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Shift Or Windows.Forms.Keys.Down))
            Assert.Equal({2, 2, 3, 2}, {g.Selection.FirstRow, g.Selection.FirstCol, g.Selection.LastRow, g.Selection.LastCol})
            Assert.False(g.EditorVisible)
        End Using
    End Sub

    <Fact>
    Public Sub ACheckBoxClickWritesWhatBooleanValueReadsAsTicked()
        ' A click on an empty check box cell ticks it. Text "1" already reads as ticked, so a
        ' click on it unticks it.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 4, 4)
            g.Column(1).CellType = CellTypeEnum.CheckBox
            g.ClickCell(1, 1)
            Assert.True(g.Cell(1, 1).BooleanValue)
            g.Cell(2, 1).Text = "1"
            g.ClickCell(2, 1)
            Assert.False(g.Cell(2, 1).BooleanValue)
        End Using
    End Sub

    <Fact>
    Public Sub InsertingRowsOrColumnsStoresTheOpenEditorFirst()
        ' The typed text is stored before the insert, so it moves with its cell: down to (3, 2)
        ' for a row and right to (1, 3) for a column. The inserted cell is left empty.
        Using form As New Windows.Forms.Form
            Dim g = PublicSurfaceTests.ShowClickedGrid(form, 4, 4)
            g.ClickCell(2, 2)
            Type(g.TextEditor.txtEditor, "typed")
            g.Range(2, 2, 2, 2).InsertRows()
            Assert.Equal({"", "typed"}, {g.Cell(2, 2).Text, g.Cell(3, 2).Text})
            g.ClickCell(1, 2)
            Type(g.TextEditor.txtEditor, "col")
            g.Range(1, 2, 1, 2).InsertCols()
            Assert.Equal({"", "col"}, {g.Cell(1, 2).Text, g.Cell(1, 3).Text})
        End Using
    End Sub

End Class
