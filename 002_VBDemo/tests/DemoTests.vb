''' <summary>Each demo opened as frmMain opens it (shown here without blocking), one of its jobs done as a user
''' does it, and closed through its Quit menu.</summary>
Public Class DemoTests
    Private Shared Function Grid1(f As Form) As Grid
        Return Member(f, "Grid1")
    End Function

    <Fact> Sub Demo01_PickInPopup_StoresIdShowsName()
        Using f = Open(Of frmDemo1)()
            Dim g = Grid1(f), popup As Grid = Member(f, "dropdownGrid")
            Answering(Sub() Click(f, "mnuAddData"))
            ClickCell(g, 3, 2)
            popup.Cell(5, 2).SetFocus()
            Input(popup, "OnKeyDown", New KeyEventArgs(Keys.Enter))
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
            Answering(Sub() Click(f, "mnuRows"), "0")
            Answering(Sub() Click(f, "mnuCols"), "20000000")
            Assert.Equal(50, g.Rows)
            Assert.NotEqual(20000000, g.Cols)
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
            Assert.Contains("VBDemo: 列 'TEL' 已经存在。", Answering(Sub() Input(EditorBox(g), "OnKeyDown", New KeyEventArgs(Keys.Enter))))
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
            Assert.Equal({"Remark", "char", "10", "1"}, Enumerable.Range(1, 4).Select(Function(c) g.Cell(11, c).Text))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo04_SymbolInName_GivesMaskMessage()
        Using f = Open(Of frmDemo4)()
            Dim g = Grid1(f)
            ClickCell(g, 11, 1)
            Assert.Contains("VBDemo: 列名只能输入字母和数字。", Answering(Sub() TypeInto(EditorBox(g), "a-")))
            Assert.Equal("a", EditorBox(g).Text)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo05_EditedFigure_RedrawsCharts()
        Using f = Open(Of frmDemo5)()
            Dim g = Grid1(f), painted = 0
            AddHandler g.Paint, Sub() painted += 1
            g.Cell(3, 2).Text = "99"
            Assert.True(painted > 0)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo06_ClearLineSpacingBox_SetsSpacingZero()
        Using f = Open(Of frmDemo6)()
            Dim g = Grid1(f)
            g.Cell(4, 2).SetFocus()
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
            Assert.Equal(Enumerable.Range(2, last - 2).Sum(Function(r) g.Cell(r, 5).SingleValue), g.Cell(last, 5).SingleValue)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo08_EditGoesToTheArrayAndShowsAgain()
        Using f = Open(Of frmDemo8)()
            Dim g = Grid1(f)
            g.Cell(5, 2).Text = "42"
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

    <Fact> Sub Demo10_EnterOnChosenCategory_StoresIdInTable()
        Using f = Open(Of frmDemo10)()
            Dim g = Grid1(f), table As DataTable = Member(f, "productTable")
            ClickCell(g, 1, 3)
            Dim list As ListBox = Member(g.Controls.OfType(Of SelraVex.Controls.ComboEditor)().First(Function(c) c.Visible), "_list")
            list.SelectedIndex = 2
            Input(list, "OnKeyDown", New KeyEventArgs(Keys.Enter))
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
            AddHandler g.OwnerDrawCell, Sub(o, e) If e.Row > 0 AndAlso e.Handled Then drawn.Add(e.Col)
            g.Refresh()
            Assert.Equal({2, 3}, drawn.OrderBy(Function(c) c))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo12_ShowText_TogglesBarcodeText()
        Using f = Open(Of frmDemo12)()
            Click(f, "mnuDisplayBarcodeText")
            Assert.False(Grid1(f).DisplayBarcodeText)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo13_ListItemDroppedOnGrid_MovesThere()
        Using f = Open(Of frmDemo13)()
            Dim g = Grid1(f), list As ListView = Member(f, "ListView1"), rows = g.Rows
            Dim drop As New DragEventArgs(New DataObject(New DraggedItem(list.Items(0))), 0, 0, 0, DragDropEffects.Move, DragDropEffects.None)
            Raise(f, "Grid1_DragEnter", drop)
            Raise(f, "Grid1_DragDrop", drop)
            Assert.Equal(rows + 1, g.Rows)
            Assert.Equal(4, list.Items.Count)
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo14_RightClickNodeThenCollapse_HidesChildren()
        Using f = Open(Of frmDemo14)()
            Dim g = Grid1(f)
            ClickCell(g, 2, g.Tree.Col, MouseButtons.Right)
            Click(f, "mnuCollapse")
            Assert.False(g.Tree.SelectedNode.Expanded)
            Assert.False(g.Row(3).Visible)
            f.Close()
        End Using
    End Sub

    <Fact> Sub Demo15_PrintPreview_OpensOnPagedSheet()
        Using f = Open(Of frmDemo15)()
            Assert.Equal(4, Grid1(f).HPageBreaks.Count)
            Assert.NotEmpty(Answering(Sub() Click(f, "mnuPrintPreview")))
            Click(f, "mnuQuit")
        End Using
    End Sub

    <Fact> Sub Demo16_AmountColumns_AreOwnerDrawn()
        Using f = Open(Of frmDemo16)()
            Dim g = Grid1(f), drawn As New HashSet(Of Integer)
            AddHandler g.OwnerDrawCell, Sub(o, e) If e.Handled Then drawn.Add(e.Col)
            g.Refresh()
            Assert.Equal({4, 5}, drawn.OrderBy(Function(c) c))
            Click(f, "mnuQuit")
        End Using
    End Sub
End Class
