Public Class PrintTests

    ' A 10 x 10 inch page without margins holds 960 x 960 screen pixels at 96 dpi: three of the
    ' 300-pixel columns across and nine of the 100-pixel rows down.
    Private Shared Function NewGrid() As SelraVex.Grid
        Dim grid As New SelraVex.Grid With {.Rows = 26, .Cols = 6, .FixedRows = 1, .FixedCols = 1}
        For c As Integer = 1 To 5
            grid.Column(c).Width = 300
        Next
        For r As Integer = 0 To 25
            grid.Row(r).Height = 100
        Next
        With grid.PageSetup
            .PaperSize = New Drawing.Printing.PaperSize("Square", 1000, 1000)
            .LeftMargin = 0 : .RightMargin = 0 : .TopMargin = 0 : .BottomMargin = 0
        End With
        Return grid
    End Function

    Private Shared Function PageCount(ByVal grid As SelraVex.Grid) As Integer
        Using preview As New SelraVex.frmPrintPreview(grid)
            Return preview.PageCount
        End Using
    End Function

    <Fact>
    Public Sub PagesSplitWhereColumnsAndRowsOverflowThePage()
        ' Columns 1-3 | 4-5 times rows 1-9 | 10-18 | 19-25.
        Assert.Equal(6, PageCount(NewGrid()))
    End Sub

    <Fact>
    Public Sub ManualPageBreaksStartNewPages()
        Dim grid As SelraVex.Grid = NewGrid()
        grid.HPageBreaks.Add(5)
        grid.VPageBreaks.Add(2)
        ' Columns 1 | 2-4 | 5 times rows 1-4 | 5-13 | 14-22 | 23-25.
        Assert.Equal(12, PageCount(grid))
    End Sub

    <Fact>
    Public Sub FixedAndTitleRowsRepeatOnEveryPage()
        Dim grid As SelraVex.Grid = NewGrid()
        grid.PageSetup.PrintFixedRow = True
        grid.PageSetup.PrintTitleRows = 1
        ' Rows 0 and 1 take 200 pixels of each page: body rows 2-8 | 9-15 | 16-22 | 23-25.
        Assert.Equal(8, PageCount(grid))
    End Sub

    <Fact>
    Public Sub ExportToPdfWritesOnePagePerPreviewPage()
        Dim grid As SelraVex.Grid = NewGrid()
        Dim path As String = IO.Path.GetTempFileName()
        Assert.True(grid.ExportToPDF(path))
        Dim text As String = Encoding.ASCII.GetString(File.ReadAllBytes(path))
        Assert.StartsWith("%PDF-", text)
        Assert.Contains("/Count 6" & vbLf, text)
        Assert.Equal(PageCount(grid), System.Text.RegularExpressions.Regex.Matches(text, "/Type /Page" & vbLf).Count)
        File.Delete(path)
    End Sub

End Class
