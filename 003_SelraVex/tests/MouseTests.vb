''' <summary>The grid's mouse jobs, driven through its own input handlers as Windows Forms calls them.</summary>
Public Class MouseTests

    ''' <summary>
    ''' Packs a range as first row, first column, last row and last column, so a whole selection
    ''' compares in one assertion.
    ''' </summary>
    Private Shared Function Bounds(ByVal range As Range) As Integer()
        Return {range.FirstRow, range.FirstCol, range.LastRow, range.LastCol}
    End Function

    <Fact>
    Public Sub DraggingOverCellsAndShiftArrowsSelectARangeFromTheActiveCell()
        Using form As New Form
            Dim g As PublicSurfaceTests.ClickedGrid = PublicSurfaceTests.ShowClickedGrid(form, 6, 6)
            ' The drag starts at (3,2) and ends at (1,1). The selection spans rows 1-3 and columns
            ' 1-2, and the active cell stays where the button went down.
            g.Drag(g.PointOf(3, 2), g.PointOf(2, 2), g.PointOf(1, 1))
            Assert.Equal({1, 1, 3, 2}, Bounds(g.Selection))
            Assert.Equal({3, 2}, {g.ActiveCell.Row, g.ActiveCell.Col})
            Assert.False(g.EditorVisible)
            ' Shift+arrows move the edge across from the active cell: here the left one.
            g.Press(Keys.Shift Or Keys.Right)
            Assert.Equal({1, 2, 3, 2}, Bounds(g.Selection))
        End Using
    End Sub

    <Fact>
    Public Sub DraggingAHeaderBorderResizesTheColumnOrRowAsAllowUserResizingAllows()
        Using form As New Form
            Dim g As PublicSurfaceTests.ClickedGrid = PublicSurfaceTests.ShowClickedGrid(form, 6, 6)
            ' PointOf adds 3 to the first pixel the hit test gives to header cell (0,2), so taking
            ' 3 away lands on column 2's left edge, the border with column 1.
            Dim edge As New Drawing.Point(g.PointOf(0, 2).X - 3, g.PointOf(0, 2).Y)
            g.Drag(edge, edge + New Drawing.Size(30, 0))
            Assert.Equal(110, g.Column(1).Width)
            g.AllowUserResizing = ResizeEnum.Columns
            edge = New Drawing.Point(g.PointOf(3, 0).X, g.PointOf(3, 0).Y - 3)
            g.Drag(edge, edge + New Drawing.Size(0, 15))
            ' With only column resizing allowed, the row drag changes nothing and row 2 keeps -1,
            ' the height it had before any resize.
            Assert.Equal(-1, g.Row(2).Height)
            g.AllowUserResizing = ResizeEnum.Both
            ' The same drag from the same edge, now allowed, grows row 2 by 15 pixels from the
            ' default height.
            g.Drag(edge, edge + New Drawing.Size(0, 15))
            Assert.Equal(g.DefaultRowHeight + 15, g.Row(2).Height)
        End Using
    End Sub

    <Fact>
    Public Sub HoveringACellWithACommentShowsIt()
        Using form As New Form
            Dim g As PublicSurfaceTests.ClickedGrid = PublicSurfaceTests.ShowClickedGrid(form, 4, 4)
            g.Cell(2, 2).Comment = "note"
            ' Hover sends a move with no button held, so it goes through the pointing path and not
            ' the drag path.
            g.Hover(2, 2)
            Assert.True(g.PaintSurface.Visible)
            g.Hover(1, 1)
            Assert.False(g.PaintSurface.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AWheelNotchScrollsMouseWheelSpeedRowsAndTheOpenEditorFollowsItsCell()
        Using form As New Form
            Dim g As PublicSurfaceTests.ClickedGrid = PublicSurfaceTests.ShowClickedGrid(form, 40, 3)
            Dim top As Drawing.Point = g.PointOf(1, 1)
            g.ClickCell(3, 1)
            EditingTests.Type(g.TextEditor.txtEditor, "ab")
            ' One notch at the default speed moves the top row from 1 to 2. The earlier click on
            ' (3,1) opened the editor with "ab" typed.
            g.Wheel(1)
            Assert.Equal(2, g.HitTest(top.X, top.Y).Row)
            ' The editor stands over its cell again and goes on with what was typed.
            Assert.Equal(3, g.HitTest(g.TextEditor.Left + 2, g.TextEditor.Top + 2).Row)
            EditingTests.Type(g.TextEditor.txtEditor, "c")
            Assert.Equal("abc", g.TextEditor.Text)
            g.MouseWheelSpeed = 3
            ' At speed 3 one notch moves the top row from 2 to 5. Row 3 is then above the view and
            ' the editor is no longer visible.
            g.Wheel(1)
            Assert.Equal(5, g.HitTest(top.X, top.Y).Row)
            Assert.False(g.EditorVisible)
            ' The scroll stays within the scroll bar's range at either end.
            g.Wheel(-10)
            ' Ten notches up would pass row 1, but the top stops there. Row 3 is back in view and
            ' the editor shows again with its text kept.
            Assert.Equal(1, g.HitTest(top.X, top.Y).Row)
            Assert.Equal("abc", g.TextEditor.Text)
            Assert.True(g.EditorVisible)
            g.Wheel(20)
            ' Twenty notches down overshoot the end. PointOf throws if row 39 is off screen, so
            ' this call checks that the last row is in view.
            g.PointOf(39, 1)
        End Using
    End Sub

    <Fact>
    Public Sub ACopiedRangePastesBackAsARange()
        Using form As New Form
            Dim g As PublicSurfaceTests.ClickedGrid = PublicSurfaceTests.ShowClickedGrid(form, 6, 6)
            g.PutTexts(1, 1, "a" & vbTab & "b")
            g.PutTexts(2, 1, "c" & vbTab & "d")
            g.Drag(g.PointOf(1, 1), g.PointOf(2, 2))
            g.Selection.CopyData()
            ' A one-point drag acts as a click on (3,3), giving a single-cell paste target.
            g.Drag(g.PointOf(3, 3))
            g.Selection.PasteData()
            Assert.Equal({"a", "b", "c", "d"}, {g.Cell(3, 3).Text, g.Cell(3, 4).Text, g.Cell(4, 3).Text, g.Cell(4, 4).Text})
            ' The paste widens the selection to the 2 x 2 block it filled.
            Assert.Equal({3, 3, 4, 4}, Bounds(g.Selection))
        End Using
    End Sub

End Class
