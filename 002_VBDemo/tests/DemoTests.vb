''' <summary>Each demo opened as frmMain opens it (shown here without blocking), one of its jobs done as a user
''' does it, and closed through its Quit menu.</summary>
Public Class DemoTests
    ''' <summary>
    ''' Reads the form's Grid1 through Member, which looks up public and non-public instance
    ''' properties, then fields, by reflection.
    ''' </summary>
    Private Shared Function Grid1(f As Form) As Grid
        Return Member(f, "Grid1")
    End Function

    <Fact> Sub Demo01_PickInPopup_StoresIdShowsName()
        Using f = Open(Of frmDemo1)()
            Dim g = Grid1(f), popup As Grid = Member(f, "dropdownGrid")
            ' Answering accepts or closes each dialog that mnuAddData opens, so the click returns
            ' before the popup is used.
            Answering(Sub() Click(f, "mnuAddData"))
            ClickCell(g, 3, 2)
            popup.Cell(5, 2).SetFocus()
            Input(popup, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' Focus moves to the next cell before the checks, as it would when a user leaves the
            ' edited cell.
            g.Cell(4, 2).SetFocus()
            Assert.Equal("5", g.Cell(3, 2).Text)
            Assert.Equal("Demo5", g.Cell(3, 2).DisplayText)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo02_SavedFileOpensAgain()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "vbdemo02.flx")
        Using f = Open(Of frmDemo2)()
            Dim g = Grid1(f)
            g.Cell(2, 3).Text = "42"
            ' The list that Answering returns holds each dialog's caption and message text, so the
            ' save confirmation can be matched against it.
            Assert.Contains("VBDemo: 保存成功。", Answering(Sub() Click(f, "mnuSave"), path))
            Click(f, "mnuNew")
            Answering(Sub() Click(f, "mnuOpen"), path)
            Assert.Equal("42", g.Cell(2, 3).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo02_RowAndColumnCount_OutOfRangeIgnored()
        Using f = Open(Of frmDemo2)()
            Dim g = Grid1(f)
            Answering(Sub() Click(f, "mnuRows"), "50")
            ' A row count of 0 must be refused, which leaves the 50 set by the previous answer.
            Answering(Sub() Click(f, "mnuRows"), "0")
            Answering(Sub() Click(f, "mnuCols"), "20000000")
            Assert.Equal(50, g.Rows)
            ' Only inequality is checked, so the oversized column count must simply not be taken.
            Assert.NotEqual(20000000, g.Cols)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo02_TypeMenu_ActsOnTheCellsDraggedOver()
        Using f = Open(Of frmDemo2)()
            ' p is where the drag ends. Going 2.5 default row heights down puts it in row 2: with
            ' rows 20 px high, y is 50, past rows 0 and 1. Across, x is two column-0 widths plus
            ' half a column-1 width, which is taken as column 2.
            Dim g = Grid1(f), p As New Point(2 * g.Column(0).Width + g.Column(1).Width \ 2, 5 * g.DefaultRowHeight \ 2)
            ClickCell(g, 1, 1)
            Input(g, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, p.X, p.Y, 0))
            Input(g, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            Click(f, "mnuType_CheckBox")
            Assert.Equal(CellTypeEnum.CheckBox, g.Cell(2, 2).CellType)
            ' Cell (3, 3) lies outside the dragged range, so the menu must leave its type alone.
            Assert.NotEqual(CellTypeEnum.CheckBox, g.Cell(3, 3).CellType)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo03_ClickGroupPicture_CollapsesGroup()
        Using f = Open(Of frmDemo3)()
            Dim g = Grid1(f)
            ClickCell(g, 1, 1)
            Assert.Equal("Image1", g.Cell(1, 1).ImageKey)
            Assert.False(g.Row(9).Visible)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo04_DuplicateColumnName_IsRefused()
        Using f = Open(Of frmDemo4)()
            Dim g = Grid1(f)
            ClickCell(g, 11, 1)
            TypeInto(EditorBox(g), "TEL")
            ' The Enter key goes to the editor's text box, and the refusal message is read from
            ' the dialog that Answering closes.
            Assert.Contains("VBDemo: 列 'TEL' 已经存在。", Answering(Sub() Input(EditorBox(g), "OnKeyDown", New KeyEventArgs(Keys.Enter))))
            ' The active cell staying in column 1 shows that the refused name kept the user on the
            ' name cell.
            Assert.Equal(1, g.ActiveCell.Col)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo04_NewColumnName_GetsCharTenAndNull()
        Using f = Open(Of frmDemo4)()
            Dim g = Grid1(f)
            ClickCell(g, 11, 1)
            TypeInto(EditorBox(g), "Remark")
            Input(EditorBox(g), "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' Accepting a new name fills the rest of row 11: columns 1-4 hold the name, type char,
            ' length 10 and 1.
            Assert.Equal({"Remark", "char", "10", "1"}, Enumerable.Range(1, 4).Select(Function(c) g.Cell(11, c).Text))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo04_SymbolInName_GivesMaskMessage()
        Using f = Open(Of frmDemo4)()
            Dim g = Grid1(f)
            ClickCell(g, 11, 1)
            ' TypeInto inserts a character only when KeyPress leaves it unhandled, so the refused
            ' hyphen brings up the message and the box keeps only "a".
            Assert.Contains("VBDemo: 列名只能输入字母和数字。", Answering(Sub() TypeInto(EditorBox(g), "a-")))
            Assert.Equal("a", EditorBox(g).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo05_TypedFigure_ReachesTheCharts()
        Using f = Open(Of frmDemo5)()
            Dim g = Grid1(f)
            ClickCell(g, 3, 2)
            Dim editor = g.Controls.Cast(Of Control).Where(Function(c) c.Visible).SelectMany(Function(c) c.Controls.OfType(Of TextBox)).First()
            For Each c In "123"
                ' Each character is passed straight to the editor's window procedure as a message,
                ' with its character code in wParam, so it goes through the text box's own
                ' handling.
                editor.GetType().GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(editor, {Message.Create(editor.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
            Next
            Input(editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' The charts on screen redraw from rows 2-4, columns 1-7: the edited cell (3, 2) is their item (1, 1).
            For Each row In {6, 17}
                Dim data As String(,) = Member(g.Chart(row, 1), "_data")
                Assert.Equal("123", data(1, 1))
            Next
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo06_ClearLineSpacingBox_SetsSpacingZero()
        Using f = Open(Of frmDemo6)()
            Dim g = Grid1(f)
            g.Cell(4, 2).SetFocus()
            ' Space on (4, 2) must switch line spacing off to 0, and a later click on the same
            ' cell must set it back to 23.
            Input(g, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Assert.Equal(0, g.LineSpacing)
            ClickCell(g, 4, 2)
            Assert.Equal(23, g.LineSpacing)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo07_EditQuantity_RecomputesAmountAndTotals()
        Using f = Open(Of frmDemo7)()
            Dim g = Grid1(f), last = g.Rows - 1
            g.Cell(2, 3).Text = "10"
            g.Cell(2, 4).Text = "3"
            Assert.Equal("30", g.Cell(2, 5).Text)
            ' The last row holds the totals. Range(2, last - 2) covers rows 2 to last - 1, so with
            ' 10 rows it sums rows 2-8 and compares the result with row 9.
            Assert.Equal(Enumerable.Range(2, last - 2).Sum(Function(r) g.Cell(r, 5).SingleValue), g.Cell(last, 5).SingleValue)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo07_ClickNameHeader_SortsRowsAboveTotals()
        Using f = Open(Of frmDemo7)()
            ' p is the middle of column 1's header cell: past column 0, halfway across column 1
            ' and half a row down.
            Dim g = Grid1(f), last = g.Rows - 1, p As New Point(g.Column(0).Width + g.Column(1).Width \ 2, g.DefaultRowHeight \ 2)
            Input(g, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            Input(g, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            Dim names = Enumerable.Range(2, last - 2).Select(Function(r) g.Cell(r, 1).Text).ToArray()
            ' The rows must already stand in case-insensitive order, so sorting the names read
            ' back must leave them unchanged.
            Assert.Equal(names.OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase), names)
            Assert.Equal("合计：", g.Cell(last, 3).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo08_EditGoesToTheArrayAndShowsAgain()
        Using f = Open(Of frmDemo8)()
            Dim g = Grid1(f)
            g.Cell(5, 2).Text = "42"
            ' The form keeps cell text in marrCellText at the grid's own row and column, so the
            ' edit is found at (5, 2) there and is shown again from it.
            Assert.Equal("42", CStr(Member(f, "marrCellText")(5, 2)))
            Assert.Equal("42", g.Cell(5, 2).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo09_ShowArrowOff_PutsSpaceInCorner()
        Using f = Open(Of frmDemo9)()
            Click(f, "mnuDisplayArrow")
            Assert.Equal(" ", Grid1(f).Cell(0, 0).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    ' Runs in DrawLog's own domain. The demo shows the vertical scroll bar only; with both bars shown (the form
    ' narrowed) the corner between them shows the scroll bar colour.
    Private Shared Sub Demo09LightGreen()
        Dim f = Open(Of frmDemo9)()
        Grid1(f).ScrollBars = ScrollBarsEnum.Both
        f.Width = 300
        ' A marker line is written to the DRAWLOG file before the click, so the test can keep only
        ' the drawing logged after it.
        IO.File.AppendAllText(Environment.GetEnvironmentVariable("DRAWLOG"), "mnuColor2" & vbLf)
        Click(f, "mnuColor2")
        f.Close()
    End Sub

    <Fact> Sub Demo09_LightGreen_ColoursFrameHeadersAndScrollBar()
        ' Rectangle dc left top right bottom pen brush, after the click
        Dim drawn = Global.SelraVex.Tests.DrawLog.Drawn(AddressOf Demo09LightGreen).SkipWhile(Function(c) c <> "mnuColor2") _
            .Where(Function(c) c.StartsWith("Rectangle ")).Select(Function(c) c.Split(" "c)).ToArray()
        ' Fields 2 and 3 are left and top, and field 6 is the pen: some rectangle drawn from the
        ' origin must use pen 5699a5.
        Assert.Contains(drawn, Function(c) c(2) = "0" AndAlso c(3) = "0" AndAlso c(6) = "5699a5")
        ' Field 7 is the brush. Leaving out ffffffff, exactly these two distinct brush colours
        ' must appear, compared in sorted order.
        Assert.Equal({"e6f0f2", "eef5f7"}, drawn.Select(Function(c) c(7)).Where(Function(c) c <> "ffffffff").Distinct().OrderBy(Function(c) c))
    End Sub

    <Fact> Sub Demo10_EnterOnChosenCategory_StoresIdInTable()
        Using f = Open(Of frmDemo10)()
            Dim g = Grid1(f), table As DataTable = Member(f, "productTable")
            ClickCell(g, 1, 3)
            Dim list As ListBox = Member(g.Controls.OfType(Of SelraVex.Controls.ComboEditor)().First(Function(c) c.Visible), "_list")
            list.SelectedIndex = 2
            Input(list, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' The table holds the category as a Byte, and Assert.Equal on boxed values needs the
            ' same type, so CByte is used.
            Assert.Equal(CByte(2), table.Rows(0)("Category"))
            Assert.Equal("Confections", g.Cell(1, 3).DisplayText)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo10_LetterInProductId_GivesMaskMessage()
        Using f = Open(Of frmDemo10)()
            Dim g = Grid1(f)
            ClickCell(g, 1, 1)
            Assert.Contains("VBDemo: [产品编号] 列只能输入数字。", Answering(Sub() TypeInto(EditorBox(g), "x")))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo11_ProgressAndRating_AreOwnerDrawn()
        Using f = Open(Of frmDemo11)()
            Dim g = Grid1(f), drawn As New HashSet(Of Integer)
            ' Header row 0 is left out, and the set keeps each column only once however many of
            ' its rows are drawn.
            AddHandler g.OwnerDrawCell, Sub(o, e) If e.Row > 0 AndAlso e.Handled Then drawn.Add(e.Col)
            g.Refresh()
            Assert.Equal({2, 3}, drawn.OrderBy(Function(c) c))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo12_RowsEncodeTheirValues_MenusSwitchTextAndStretch()
        Using f = Open(Of frmDemo12)()
            Dim g = Grid1(f), barcodes = GetType(Grid).Assembly.GetType("BarcodeRendering.BarcodeRenderer")
            Dim encode = Function(name As String, args As Object()) CStr(barcodes.GetMethod(name, BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, args))
            ' Each pattern character is a width in modules. AscW minus 48 turns "3" into 3, so
            ' "211214" sums to 11.
            Dim widths = Function(pattern As String) pattern.Sum(Function(c) AscW(c) - 48)
            ' The modules each barcode takes: Code 39 gives dark and light modules; Code 128 (types 2-5 are
            ' sets 1-4, the last EAN-128) and Interleaved 2 of 5 give bar and space widths.
            Dim modules As New List(Of Integer) From {encode("Code39Pattern", {g.Cell(2, 2).Text}).Length}
            For row = 3 To 6
                modules.Add(widths(encode("Code128Pattern", {CInt(g.Cell(row, 2).BarcodeType) - 1, g.Cell(row, 2).Text})))
            Next
            modules.Add(widths(encode("Interleaved2of5Pattern", {g.Cell(7, 2).Text})))
            ' Code 39 takes 13 modules per character plus 13 each for start and stop, so 182 means
            ' 12 characters. Code 128 takes 11 per symbol plus 35 for start, checksum and stop, so
            ' 167 means 12 symbols.
            Assert.Equal({182, 167, 178, 145, 167, 189}, modules)
            Click(f, "mnuDisplayBarcodeText")
            Click(f, "mnuStretchBarcode")
            Assert.False(g.DisplayBarcodeText)
            Assert.True(g.StretchBarcode)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo13_ListItemDroppedOnGrid_MovesThere()
        Using f = Open(Of frmDemo13)()
            Dim g = Grid1(f), list As ListView = Member(f, "ListView1"), rows = g.Rows
            Dim drop As New DragEventArgs(New DataObject(New DraggedItem(list.Items(0))), 0, 0, 0, DragDropEffects.Move, DragDropEffects.None)
            ' The form's handlers are called directly in drag order: DragEnter first, then
            ' DragDrop with the same args.
            Raise(f, "Grid1_DragEnter", drop)
            Raise(f, "Grid1_DragDrop", drop)
            Assert.Equal(rows + 1, g.Rows)
            ' The dropped item leaves the list, which then holds 4 items.
            Assert.Equal(4, list.Items.Count)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo14_RightClickEditedNodeThenCollapse_HidesChildren()
        Using f = Open(Of frmDemo14)()
            Dim g = Grid1(f)
            ' The left click opens the cell editor over the node, so the right click falls on its text box.
            ClickCell(g, 2, g.Tree.Col)
            Input(EditorBox(g), "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 3, 3, 0))
            Assert.True(CType(Member(f, "ContextMenuStrip1"), ContextMenuStrip).Visible)
            Click(f, "mnuCollapse")
            ' Collapse acts on the tree's selected node, so row 3 under it is hidden.
            Assert.False(g.Tree.SelectedNode.Expanded)
            Assert.False(g.Row(3).Visible)
            f.Close()
        End Using
    End Sub

    <Fact> Sub Demo15_PrintPreview_ShowsFivePagesOfTwentyRows()
        Using f = Open(Of frmDemo15)()
            Dim pageBox As String = Nothing, starts As Integer() = Nothing, ends As Integer() = Nothing
            ' The preview is modal: its pages are read while it is open, then the user closes it.
            Using user As New Timer With {.Interval = 100, .Enabled = True}
                AddHandler user.Tick, Sub()
                                          ' The tick returns until a modal form is open, then
                                          ' treats the first one found as the preview.
                                          Dim preview = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(d) d.Modal)
                                          If preview Is Nothing Then Return
                                          pageBox = Member(preview, "PageTextBox").Text
                                          starts = Member(preview, "_pageRowStarts")
                                          ends = Member(preview, "_pageRowEnds")
                                          preview.Close()
                                      End Sub
                ' The click blocks inside the modal preview until the timer's tick closes it, so
                ' the values are checked only afterwards.
                Click(f, "mnuPrintPreview")
            End Using
            Assert.EndsWith("5", pageBox)
            ' Page 1 starts at row 1, below header row 0, and each later page starts at one of the
            ' breaks frmDemo15 adds. Each page ends one row before the next starts, and the last
            ' ends at row 100.
            Assert.Equal({1, 21, 41, 61, 81}, starts)
            Assert.Equal({20, 40, 60, 80, 100}, ends)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo16_AmountColumns_AreOwnerDrawn()
        Using f = Open(Of frmDemo16)()
            Dim g = Grid1(f), drawn As New HashSet(Of Integer)
            ' Unlike Demo11, rows are not filtered here, so a handled header cell would also
            ' count.
            AddHandler g.OwnerDrawCell, Sub(o, e) If e.Handled Then drawn.Add(e.Col)
            g.Refresh()
            Assert.Equal({4, 5}, drawn.OrderBy(Function(c) c))
            Click(f, "mnuQuit")
        End Using
    End Sub
End Class
