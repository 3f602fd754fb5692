''' <summary>
''' Checks how the print preview splits a grid into pages, with automatic, manual and repeated-title
''' breaks, and checks that the PDF export matches the preview's page count. Every page-count test
''' builds the same 26 x 6 grid on a margin-free square page and reads PageCount from a fresh
''' preview. The page-setup test drives the modal dialog with a timer. The barcode test compares the
''' black fills logged while the grid paints with those logged while the preview draws.
''' </summary>
Public Class PrintTests

    ' A 10 x 10 inch page without margins holds 960 x 960 screen pixels at 96 dpi: three of the
    ' 300-pixel columns across and nine of the 100-pixel rows down.
    Private Shared Function NewGrid() As SelraVex.Grid
        ' Row 0 and column 0 are fixed. Data rows 1-25 and columns 1-5 are what the page comments
        ' count.
        Dim grid As New SelraVex.Grid With {.Rows = 26, .Cols = 6, .FixedRows = 1, .FixedCols = 1}
        For c As Integer = 1 To 5
            grid.Column(c).Width = 300
        Next
        For r As Integer = 0 To 25
            grid.Row(r).Height = 100
        Next
        With grid.PageSetup
            ' PaperSize takes hundredths of an inch, so 1000 x 1000 is a 10-inch square.
            .PaperSize = New Drawing.Printing.PaperSize("Square", 1000, 1000)
            .LeftMargin = 0 : .RightMargin = 0 : .TopMargin = 0 : .BottomMargin = 0
        End With
        Return grid
    End Function

    Private Shared Function PageCount(ByVal grid As SelraVex.Grid) As Integer
        ' PageCount is read straight after construction, with no preview shown.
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
        ' A break at row 5 ends the first band after row 4, and the later bands refill nine rows
        ' each: 4 + 9 + 9 + 3 = 25. Three column bands times four row bands gives 12.
        grid.HPageBreaks.Add(5)
        grid.VPageBreaks.Add(2)
        ' Columns 1 | 2-4 | 5 times rows 1-4 | 5-13 | 14-22 | 23-25.
        Assert.Equal(12, PageCount(grid))
    End Sub

    <Fact>
    Public Sub FixedAndTitleRowsRepeatOnEveryPage()
        Dim grid As SelraVex.Grid = NewGrid()
        grid.PageSetup.PrintFixedRow = True
        ' 760 pixels are left for body rows, which is 7 rows of 100. Rows 2-25 fall into four
        ' bands, and two column bands make 8 pages.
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
        ' The trailing line feed keeps a larger count such as "/Count 60" from matching.
        Assert.Contains("/Count 6" & vbLf, text)
        ' "/Type /Pages" is followed by "s", not a line feed, so the regex counts only page
        ' objects and leaves the page tree root out.
        Assert.Equal(PageCount(grid), System.Text.RegularExpressions.Regex.Matches(text, "/Type /Page" & vbLf).Count)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub PageSetupFromThePreviewRecountsThePageBox()
        Using preview As New SelraVex.frmPrintPreview(NewGrid())
            preview.PrintPreview(1, True)
            preview.Show()
            ' The dialog is modal: the user halves the zoom and presses OK. Columns 1-5 by rows 1-13 | 14-25.
            Using user As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                AddHandler user.Tick, Sub()
                                          For Each dialog As SelraVex.frmPageSetup In System.Windows.Forms.Application.OpenForms.OfType(Of SelraVex.frmPageSetup).ToArray()
                                              ' The first of the dialog's private NumericUpDown
                                              ' boxes is reached through reflection on the private
                                              ' _numbers field.
                                              CType(GetType(SelraVex.frmPageSetup).GetField("_numbers", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(dialog), System.Windows.Forms.NumericUpDown())(0).Value = 50
                                              ' Accepting closes the dialog, which lets the invoke
                                              ' below return.
                                              dialog.AcceptButton.PerformClick()
                                          Next
                                      End Sub
                ' OnMouseUp is protected on Control, so it is invoked through reflection to press
                ' the button the way a release of the mouse would.
                GetType(System.Windows.Forms.Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(preview.PageSetupButton, {New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 1, 1, 0)})
            End Using
            ' The page box reads page 1 of 2, joined by the string-table text.
            Assert.Equal("1" & StringTable.GetString(8048) & "2", preview.PageTextBox.Text)
        End Using
    End Sub

    ''' <summary>The black bars of each barcode in the log, top to bottom, as "bar,gap,bar,...,bar" widths.</summary>
    Private Shared Function Bars(ByVal lines As IEnumerable(Of String)) As String()
        ' Keys each barcode row by the fill's top edge, and within a row keys each bar's right
        ' edge by its left edge, so every row reads out left to right.
        Dim rows As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Integer))
        For Each line As String In lines
            ' FillRect dc left top right bottom colour
            Dim f As String() = line.Split(" "c)
            ' Lines that are not black FillRect calls are skipped.
            If f(0) <> "FillRect" OrElse f(6) <> "000000" Then Continue For
            If Not rows.ContainsKey(CInt(f(3))) Then rows(CInt(f(3))) = New SortedDictionary(Of Integer, Integer)
            rows(CInt(f(3)))(CInt(f(2))) = CInt(f(4))
        Next
        Dim result As New List(Of String)
        For Each row As SortedDictionary(Of Integer, Integer) In rows.Values
            ' Widths start at the first bar's left edge, so the leading margin is not counted. A
            ' gap is added only where a bar starts right of the last bar's end. For example, bars
            ' 10-12 and 14-15 give "2,2,1".
            Dim widths As New List(Of Integer), edge As Integer = row.Keys.First()
            For Each bar As KeyValuePair(Of Integer, Integer) In row
                If bar.Key > edge Then widths.Add(bar.Key - edge)
                widths.Add(bar.Value - bar.Key)
                edge = bar.Value
            Next
            result.Add(String.Join(",", widths))
        Next
        Return result.ToArray()
    End Function

    ' Demo 12's seven barcodes, one a row, drawn on the grid and then on the previewed page.
    Private Shared Sub DrawBarcodesAndPreview()
        ' The "grid" and "page" markers appended to this file split the fills that follow into a
        ' screen part and a printed part.
        Dim log As String = Environment.GetEnvironmentVariable("DRAWLOG")
        Using form As New System.Windows.Forms.Form With {.Width = 800, .Height = 600}
            Dim grid As New SelraVex.Grid With {.Dock = System.Windows.Forms.DockStyle.Fill, .Rows = 8, .Cols = 3, .DefaultRowHeight = 50}
            form.Controls.Add(grid)
            grid.Column(2).Width = 300
            Dim values As String() = {"1234567890128", "202201010888", "123-456-7890", "FLEX-20220101", "20220101001010020001", "0199310095000358\F3008", "20220101001010020001"}
            Dim types As BarcodeTypeEnum() = {BarcodeTypeEnum.EAN13, BarcodeTypeEnum.CODE39, BarcodeTypeEnum.CODE128A, BarcodeTypeEnum.CODE128B, BarcodeTypeEnum.CODE128C, BarcodeTypeEnum.EAN128, BarcodeTypeEnum.Interleaved2of5}
            For r As Integer = 1 To 7
                grid.Cell(r, 2).Text = values(r - 1)
                grid.Cell(r, 2).CellType = CellTypeEnum.BarCode
                grid.Cell(r, 2).BarcodeType = types(r - 1)
            Next
            form.Show()
            ' DoEvents lets the first paint finish before the marker, so the screen fills after
            ' "grid" come from the Refresh below.
            System.Windows.Forms.Application.DoEvents()
            File.AppendAllText(log, "grid" & vbLf)
            grid.Refresh()
            File.AppendAllText(log, "page" & vbLf)
            Using preview As New SelraVex.frmPrintPreview(grid)
                preview.PrintPreview(1, True)
            End Using
        End Using
    End Sub

    ' The printed page draws each barcode with the symbology the grid draws.
    <Fact>
    Public Sub PrintedPageDrawsEachBarcodeAsTheGridDoes()
        Dim fills As String() = Drawn(AddressOf DrawBarcodesAndPreview)
        Dim page As Integer = Array.IndexOf(fills, "page"), onGrid As Integer = Array.IndexOf(fills, "grid")
        ' The screen part is the lines between the two markers. The printed part is everything
        ' after "page".
        Dim onScreen As String() = Bars(fills.Skip(onGrid + 1).Take(page - onGrid - 1))
        Assert.Equal(7, onScreen.Length)
        ' The same bar patterns in the same order show that the printed page draws the same
        ' symbology and widths as the screen.
        Assert.Equal(onScreen, Bars(fills.Skip(page + 1)))
    End Sub

End Class
