' Windows Forms under Mono is not thread-safe: test classes that build grids must not run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The grid engine's cell storage, row order and paste, driven through the Grid.</summary>
Public Class GridEngineTests

    Private Shared Function NewGrid(ByVal rows As Integer, ByVal cols As Integer) As Grid
        Dim g As New Grid()
        g.Rows = rows
        g.Cols = cols
        Return g
    End Function

    ''' <summary>The texts of one column, from the first data row down.</summary>
    Private Shared Function ColumnTexts(ByVal g As Grid, ByVal col As Integer) As String
        Dim texts As New List(Of String)
        For r As Integer = 1 To g.Rows - 1
            texts.Add(g.ReadCell(r, col).Formula)
        Next
        Return String.Join(",", texts)
    End Function

    <Fact>
    Public Sub CellBlockReadsBackAfterRowsAndColumnsMoveAndAfterAMerge()
        Using g As Grid = NewGrid(6, 6)
            g.EditCells(3, 3, 3, 3, Sub(ByRef cell As CellInfo)
                                        cell.Formula = "text" : cell.Comment = "note" : cell.Tag = "tag"
                                    End Sub)
            g.Cell(4, 4).Text = "covered"
            g.InsertRows(2, 1)
            g.InsertCols(1, 2)
            Assert.Equal("note", g.ReadCell(4, 5).Comment)
            g.DeleteRows(1, 1, False)
            g.DeleteColumnsCore(1, 2)
            Dim back As CellInfo = g.ReadCell(3, 3)
            Assert.Equal({"text", "note", "tag"}, {back.Formula, back.Comment, back.Tag})
            Assert.Equal("covered", g.Cell(4, 4).Text)
            ' The merge keeps its first cell's block; the covered cell's text is gone for good.
            Assert.True(g.MergeCells(3, 3, 4, 4, True, False, True))
            Assert.Equal("tag", g.ReadCell(4, 4).Tag)
            Assert.True(g.MergeCells(3, 3, 4, 4, False, False, True))
            Assert.Equal("", g.Cell(4, 4).Text)
            Assert.Equal("text", g.Cell(3, 3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub SortMovesWholeRowsByTheColumnInBothDirections()
        Using g As Grid = NewGrid(5, 3)
            g.PutTexts(1, 1, "b" & vbTab & "2")
            g.PutTexts(2, 1, "c" & vbTab & "3")
            g.PutTexts(3, 1, "a" & vbTab & "1")
            Assert.True(g.SortColumn(1, SortEnum.Ascending))
            Assert.Equal("a,b,c,", ColumnTexts(g, 1))
            Assert.Equal("1,2,3,", ColumnTexts(g, 2))
            Assert.True(g.SortColumn(1, SortEnum.Descending))
            Assert.Equal("c,b,a,", ColumnTexts(g, 1))
            Assert.Equal("3,2,1,", ColumnTexts(g, 2))
        End Using
    End Sub

    ' The stand-in string table gives each separator the paste reads its own token, so the copied
    ' text is built with those: the line separator and the field separator of the writing pass.
    <Fact>
    Public Sub PastedCellsLandFromTheTargetCellOn()
        Dim lineBreak As String = StringTable.GetString(27732), tab As String = StringTable.GetString(27746)
        Using g As Grid = NewGrid(5, 5)
            System.Windows.Forms.Clipboard.SetText("a" & tab & "b" & lineBreak & "c" & tab & "d")
            Assert.True(g.PasteFromClipboard(2, 2, False))
            Assert.Equal({"a", "b", "c", "d"}, {g.Cell(2, 2).Text, g.Cell(2, 3).Text, g.Cell(3, 2).Text, g.Cell(3, 3).Text})
            Assert.Equal({"", "", ""}, {g.Cell(1, 2).Text, g.Cell(2, 1).Text, g.Cell(4, 2).Text})
        End Using
    End Sub

End Class
