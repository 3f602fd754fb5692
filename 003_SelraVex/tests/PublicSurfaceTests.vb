''' <summary>Each public object reads and writes a shown grid through the engine.</summary>
Public Class PublicSurfaceTests

    ''' <summary>
    ''' Docks the grid and shows the form before AutoRedraw and the size are set. When a g is passed
    ''' in, that same instance is returned, which lets ClickedGrid reuse this setup.
    ''' </summary>
    Friend Shared Function ShowGrid(ByVal form As System.Windows.Forms.Form, ByVal rows As Integer, ByVal cols As Integer, Optional ByVal g As Grid = Nothing) As Grid
        If g Is Nothing Then g = New Grid
        g.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(g)
        form.Show()
        g.AutoRedraw = True
        g.Rows = rows
        g.Cols = cols
        Return g
    End Function

    ''' <summary>The column of the drop-down editor on show, or -1.</summary>
    Private Shared Function ShownComboColumn(ByVal g As Grid) As Integer
        For Each child As System.Windows.Forms.Control In g.Controls
            ' The grid hosts its editors as child controls. A visible ComboEditor is the open
            ' drop-down, and its Col tells which column opened it.
            If TypeOf child Is Controls.ComboEditor AndAlso child.Visible Then Return CType(child, Controls.ComboEditor).Col
        Next
        Return -1
    End Function

    <Fact>
    Public Sub MergedRangeReadsAndWritesItsFirstCellFromAnyCell()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 4, 4)
            g.Cell(1, 1).Text = "merged"
            ' The range is given bottom-right first, yet (1,1) still becomes the first cell, whose
            ' text every covered cell reads and writes.
            g.Range(2, 2, 1, 1).Merge()
            Assert.Equal("merged", g.Cell(2, 2).Text)
            g.Cell(2, 1).Text = "changed"
            Assert.Equal("changed", g.Cell(1, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RangeFormatsReachEachCellAndInsideEdgesBothNeighbours()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 4, 4)
            g.Range(1, 1, 2, 2).Alignment = AlignmentEnum.CenterBottom
            ' The Or sets two edges in one assignment: the range's top edge and the vertical line
            ' inside it.
            g.Range(1, 1, 2, 2).Borders(EdgeEnum.InsideVertical Or EdgeEnum.Top) = LineStyleEnum.Thick
            Assert.Equal(AlignmentEnum.CenterBottom, g.Cell(2, 2).Alignment)
            ' After the thick inside edge reaches cell (2,2)'s left side, the low four bits of its
            ' stored BoxLeft read 14.
            Assert.Equal(14, g.ReadStyle(2, 2).BoxLeft And 15)
            ' The inside vertical edge is shared, so it shows as the right border of (2,1) and the
            ' left border of (2,2). The range's outer left edge stays None.
            Assert.Equal(LineStyleEnum.Thick, g.Cell(2, 1).Border(EdgeEnum.Right))
            Assert.Equal(LineStyleEnum.Thick, g.Cell(2, 2).Border(EdgeEnum.Left))
            Assert.Equal(LineStyleEnum.None, g.Cell(2, 1).Border(EdgeEnum.Left))
            ' Top reaches only the range's first row, so (2,2) below keeps no top border.
            Assert.Equal(LineStyleEnum.Thick, g.Cell(1, 2).Border(EdgeEnum.Top))
            Assert.Equal(LineStyleEnum.None, g.Cell(2, 2).Border(EdgeEnum.Top))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnCellTypeChoosesTheEditorThatOpens()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 3, 3)
            g.Column(2).CellType = CellTypeEnum.ComboBox
            ' Focusing a cell in the ComboBox column opens the drop-down editor for column 2.
            g.Cell(1, 2).SetFocus()
            Assert.Equal(2, ShownComboColumn(g))
            ' Moving to an ordinary column hides the drop-down and shows the text editor instead.
            g.Cell(1, 1).SetFocus()
            Assert.True(g.EditorVisible)
            Assert.Equal(-1, ShownComboColumn(g))
        End Using
    End Sub

    <Fact>
    Public Sub SelectionDeleteByRowRemovesItsRowsUnlessBeforeUserDeleteRowCancels()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 5, 2)
            For r As Integer = 1 To 4
                g.Cell(r, 1).Text = "r" & r
            Next
            g.MultiSelect = True
            g.Range(1, 1, 2, 1).SelectCells()
            Dim cancel As Boolean = True
            ' The lambda reads cancel each time it runs, so changing the local later decides the
            ' next delete.
            AddHandler g.BeforeUserDeleteRow, Sub(sender, e) e.Cancel = cancel
            ' With cancel True the event stops the deletion, and the grid keeps all 5 rows.
            g.Selection.DeleteByRow()
            Assert.Equal(5, g.Rows)
            cancel = False
            ' Now rows 1 and 2 go, leaving the fixed row and the former rows 3 and 4. That moves
            ' "r3" up to row 1.
            g.Selection.DeleteByRow()
            Assert.Equal(3, g.Rows)
            Assert.Equal("r3", g.Cell(1, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RowSelectCellsSelectsTheRowAcrossTheDataColumns()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 4, 4)
            g.MultiSelect = True
            g.Row(2).SelectCells()
            Assert.Equal(2, g.ActiveCell.Row)
            Assert.Equal(2, g.Selection.LastRow)
            ' The selection starts at the first non-fixed column and runs to the last column,
            ' index 3 of 4.
            Assert.Equal(g.FixedCols, g.Selection.FirstCol)
            Assert.Equal(3, g.Selection.LastCol)
        End Using
    End Sub

    <Fact>
    Public Sub ComboBoxFindItemMatchesFromStartByPrefixOrWholeText()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 2, 2)
            Dim list As SelraVex.ComboBox = g.ComboBox(1)
            list.Items.AddRange(New Object() {"Apple", "Banana", "apricot"})
            ' Matching ignores case and starts at the index given. "AP" searched from 1 skips
            ' "Apple" and finds "apricot" at 2, and a whole-text search rejects a prefix.
            Assert.Equal(0, list.FindItem("ap", 0, False))
            Assert.Equal(2, list.FindItem("AP", 1, False))
            Assert.Equal(-1, list.FindItem("ap", 0, True))
            Assert.Equal(1, list.FindItem("banana", 0, True))
        End Using
    End Sub

    <Fact>
    Public Sub TreeCollapseHidesDescendantRowsAndExpandShowsOnlyExpandedOnes()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 1, 3)
            ' Level 0 is the root, level 1 its children and level 2 a child of "a". The tab sends
            ' "x" to the column after the tree column.
            g.AddItem(0, "root" & vbTab & "x", "")
            g.AddItem(1, "a", "")
            g.AddItem(2, "a1", "")
            g.AddItem(1, "b", "")
            ' The starting row plus four items makes 5 rows.
            Assert.Equal(5, g.Rows)
            Assert.Equal("x", g.Cell(1, g.Tree.Col + 1).Text)
            Assert.Equal("a1", g.Cell(3, g.Tree.Col).Text)

            g.Range(2, 1, 2, 1).SelectCells()
            ' "a" is collapsed first, so its child stays hidden when the root is expanded again.
            g.Tree.SelectedNode.Collapse()
            g.Range(1, 1, 1, 1).SelectCells()
            Dim root As Node = g.Tree.SelectedNode
            root.Collapse()
            Assert.False(g.Row(2).Visible Or g.Row(3).Visible Or g.Row(4).Visible)
            root.Expand()
            Assert.True(g.Row(2).Visible And g.Row(4).Visible)
            Assert.False(g.Row(3).Visible)

            ' Child index 1 places the new row between "a" with its child and "b". That pushes "b"
            ' from row 4 to row 5.
            root.Nodes.Insert(1, "")
            Assert.Equal(6, g.Rows)
            Assert.Equal("b", g.Cell(5, g.Tree.Col).Text)
        End Using
    End Sub

    <Fact>
    Public Sub AddItemFillsTheColumnsFromTheFirstNonFixedOne()
        Using form As New System.Windows.Forms.Form
            Dim g As Grid = ShowGrid(form, 1, 3)
            ' Fields go to consecutive columns from FixedCols on. The test checks only the first
            ' two.
            g.AddItem("one" & vbTab & "two" & vbTab & "dropped", False)
            Assert.Equal(2, g.Rows)
            Assert.Equal("one", g.Cell(1, g.FixedCols).Text)
            Assert.Equal("two", g.Cell(1, g.FixedCols + 1).Text)
        End Using
    End Sub

    ''' <summary>A grid driven through its own input handlers, as Windows Forms calls them.</summary>
    Friend Class ClickedGrid
        Inherits Grid
        ''' <summary>
        ''' Calls the protected handler directly, so keys reach the grid without focus or a message
        ''' loop.
        ''' </summary>
        Public Sub Press(ByVal key As System.Windows.Forms.Keys)
            OnKeyDown(New System.Windows.Forms.KeyEventArgs(key))
        End Sub

        ''' <summary>A point inside the cell, found as the mouse would find it.</summary>
        Public Function PointOf(ByVal row As Integer, ByVal col As Integer) As System.Drawing.Point
            ' Scans rows of pixels from the top, so the first hit is the cell's top-left pixel,
            ' and adding 3 moves inside its border.
            For y As Integer = 0 To Height
                For x As Integer = 0 To Width
                    Dim hit As Cell = HitTest(x, y)
                    If hit IsNot Nothing AndAlso hit.Row = row AndAlso hit.Col = col Then Return New System.Drawing.Point(x + 3, y + 3)
                Next
            Next
            ' Callers rely on this throw to learn that a cell is not visible.
            Throw New ArgumentException("cell not on screen")
        End Function

        ''' <summary>A left click in the cell.</summary>
        Public Sub ClickCell(ByVal row As Integer, ByVal col As Integer)
            OnMouseDown(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, PointOf(row, col).X, PointOf(row, col).Y, 0))
        End Sub

        ''' <summary>Presses the left button at the first point, moves through the others and lets go at the last.</summary>
        Public Sub Drag(ByVal ParamArray points() As System.Drawing.Point)
            OnMouseDown(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, points(0).X, points(0).Y, 0))
            ' Every point, the first included, gets a move with the button held, so the drag
            ' passes through each point in order.
            For Each p As System.Drawing.Point In points
                OnMouseMove(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, p.X, p.Y, 0))
            Next
            OnMouseUp(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, points(points.Length - 1).X, points(points.Length - 1).Y, 0))
        End Sub

        ''' <summary>Turns the mouse wheel by notches towards the user (down the grid).</summary>
        Public Sub Wheel(ByVal notches As Integer)
            ' In Windows Forms one notch is a delta of 120, and a negative delta turns towards the
            ' user. Negative notches therefore scroll up.
            OnMouseWheel(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, 10, 10, -120 * notches))
        End Sub

        Public Sub Hover(ByVal row As Integer, ByVal col As Integer)
            OnMouseMove(New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, PointOf(row, col).X, PointOf(row, col).Y, 0))
        End Sub
    End Class

    Friend Shared Function ShowClickedGrid(ByVal form As System.Windows.Forms.Form, ByVal rows As Integer, ByVal cols As Integer) As ClickedGrid
        ' ShowGrid returns the instance it was given, so this cast holds.
        Return CType(ShowGrid(form, rows, cols, New ClickedGrid), ClickedGrid)
    End Function

    <Fact>
    Public Sub ClickOnHyperLinkCellHandsItsTextToHyperLinkClick()
        Using form As New System.Windows.Forms.Form
            Dim g As ClickedGrid = ShowClickedGrid(form, 4, 4)
            g.Column(1).CellType = CellTypeEnum.HyperLink
            g.Cell(1, 1).Text = "link"
            g.Cell(1, 2).Text = "plain"
            Dim seen As New List(Of String)
            AddHandler g.HyperLinkClick, Sub(sender As Object, e As Grid.HyperLinkClickEventArgs)
                                             seen.Add(e.URL)
                                             e.URL = ""
                                         End Sub
            ' The plain cell is clicked first, outside the HyperLink column, and raises nothing.
            ' Only the click on (1,1) is recorded.
            g.ClickCell(1, 2)
            g.ClickCell(1, 1)
            Assert.Equal(New String() {"link"}, seen.ToArray())
        End Using
    End Sub

End Class
