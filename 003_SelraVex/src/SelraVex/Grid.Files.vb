Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

#Region "Files and exports"

    ''' <summary>Empties the sheet: cells, merges, styles, sizes, images, charts and page breaks.</summary>
    Public Sub NewFile()
        ' The first index of _cellHandles runs to _layout.MaxRow and the second to
        ' _layout.MaxColumn. A positive handle marks a block allocated in _cellHeap, so each one
        ' is freed here; a zero handle is an empty cell and is skipped.
        Dim r, c As Integer
        For c = 0 To _layout.MaxRow
            For r = 0 To _layout.MaxColumn
                If _cellHandles(c, r).ToInt64() > 0 Then Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(c, r))
            Next
        Next
        ' ReDim without Preserve zeroes every handle, so every cell reads as empty afterwards.
        ' Without the freeing loop above, the old blocks would stay allocated in _cellHeap with
        ' nothing left pointing at them.
        ReDim _cellHandles(_layout.MaxRow, _layout.MaxColumn)
        ' Only slot 0 is left, and SaveFile writes UBound(_mergedRanges) as MergedRangeCount, so a
        ' new sheet reports zero merged ranges.
        ReDim _mergedRanges(0)
        ReDim _rowInfos(_layout.MaxColumn)
        For r = 0 To _layout.MaxColumn
            _rowInfos(r).RowHeight = -1
            _rowInfos(r).Visible = True
        Next
        ReDim _columnInfos(_layout.MaxRow)
        For c = 0 To _layout.MaxRow
            ' Entry 0 takes _fixedColumnWidth and every other entry takes _defaultColumnWidth.
            _columnInfos(c).CellWidth = CInt(If(c = 0, _fixedColumnWidth, _defaultColumnWidth))
            _columnInfos(c).Visible = True
        Next
        InitializeStyles()
        ' After InitializeStyles, only the first style entry is kept, so SaveFile would write
        ' LastStyleIndex as 0 for a fresh sheet.
        ReDim Preserve _styleTable(0)
        _charts = New Collection
        _layout.ChartCount = 0
        _imageList = New Images
        _hPageBreaks = New HPageBreaks
        _vPageBreaks = New VPageBreaks
        RefreshLayout()
    End Sub

    ''' <summary>Opens a file written by SaveFile; an empty path asks for one.</summary>
    Public Function OpenFile(ByVal path As String) As Boolean
        ' An empty path opens a dialog; 82 selects its title from PrintStrings. A cancelled dialog
        ' gives "", and the method then returns False without touching the sheet.
        path = AskFileName(path, False, 82, "flx")
        If Len(path) = 0 Then Return False
        OpenFile = LoadFromFile(path)
        ' The layout is refreshed even when LoadFromFile reports failure.
        RefreshLayout()
    End Function

    ''' <summary>Writes the sheet in the binary layout LoadFromFile reads, in its newest version.</summary>
    Public Function SaveFile(ByVal path As String) As Boolean
        Dim fd, i, r, c, n As Integer
        Dim block() As Byte
        Dim p As IntPtr

        path = AskFileName(path, True, 83, "flx")
        If Len(path) = 0 Then Return False
        ' Unused fonts and styles are removed before the table bounds are taken below, so
        ' LastStyleIndex and LastFontIndex count only the trimmed tables.
        RemoveUnusedFontsAndStyles()

        ' The print settings are copied into _layout because the whole _layout structure is
        ' written in one FilePut further down.
        With printSettings
            _layout.LeftMarginValue = .LeftMargin
            _layout.RightMarginValue = .RightMargin
            _layout.TopMarginValue = .TopMargin
            _layout.BottomMarginValue = .BottomMargin
            _layout.HeaderMarginValue = .HeaderMargin
            _layout.FooterMarginValue = .FooterMargin
            _layout.LandscapeValue = .Landscape
            _layout.PrintFixedRowValue = .PrintFixedRow
            _layout.PrintFixedColumnValue = .PrintFixedColumn
            _layout.PrintGridLinesValue = .PrintGridLines
            _layout.CenterHorizontallyValue = .CenterHorizontally
            _layout.CenterVerticallyValue = .CenterVertically
            _layout.PrintTitleRowsValue = .PrintTitleRows
            _layout.PrintTitleColumnsValue = .PrintTitleColumns
            _layout.PrintBottomTitleRowsValue = .PrintBottomTitleRows
            _layout.PrintRowsValue = .PrintRows
            _layout.PrintColumnsValue = .PrintColumns
            _layout.ThinBorderLineWidthValue = .ThinBorderLineWidth
            _layout.ThickBorderLineWidthValue = .ThickBorderLineWidth
            ' Without a PaperSize, the paper fields keep whatever _layout already held.
            If .PaperSize IsNot Nothing Then
                _layout.PaperKind = .PaperSize.RawKind
                _layout.PaperWidth = .PaperSize.Width
                _layout.PaperHeight = .PaperSize.Height
            End If
        End With
        ' These counts go into the header so a reader knows how many records of each kind follow.
        _layout.LastStyleIndex = CShort(UBound(_styleTable))
        _layout.LastFontIndex = CShort(UBound(_fontTable))
        _layout.ChartCount = _charts.Count
        _layout.PictureCount = _imageList.Count
        _layout.MergedRangeCount = UBound(_mergedRanges)
        n = 0
        For Each p In _cellHandles
            If p.ToInt64() > 0 Then n += 1
        Next
        ' CellRecordCount counts the positive handles, the same test the last loop uses, so it
        ' equals the number of cell records written.
        _layout.CellRecordCount = n

        ' Binary FileOpen does not truncate an existing file, so without this delete, bytes left
        ' over from a longer earlier file would remain after the new data.
        IO.File.Delete(path)
        fd = FreeFile()
        FileOpen(fd, path, OpenMode.Binary, OpenAccess.Write)
        ' The version comes first as an Integer, before anything whose layout it governs.
        FilePut(fd, CInt(CurrentFileVersion))
        FilePut(fd, _layout)
        ' From here the scalars are written back to back with no tags, so a reader must take them
        ' in exactly this order and with these types.
        FilePut(fd, FrozenRowCount)
        FilePut(fd, FrozenColumnCount)
        FilePut(fd, _fixedCount)
        FilePut(fd, _rowNumberOffset)
        FilePut(fd, _drawsSecondPass)
        FilePut(fd, _drawOption)
        FilePut(fd, _isMultiSelect)
        FilePut(fd, _selectionMode)
        FilePut(fd, _selectionOption)
        FilePut(fd, printSettings.BlackAndWhite)
        FilePut(fd, printSettings.PrintCellBorders)
        FilePut(fd, printSettings.MirrorMargins)
        FilePut(fd, _scrollOption)
        FilePut(fd, _boldFixedCell)
        FilePut(fd, _displayOption)
        FilePut(fd, _gridOption)
        FilePut(fd, _gridOption2)
        FilePut(fd, printSettings.Zoom)
        FilePut(fd, printSettings.FirstPageNumber)
        FilePut(fd, _editOption)
        FilePut(fd, _tooltipsEnabled)
        FilePut(fd, _extraOption)
        FilePut(fd, _sheetOption)
        FilePut(fd, _displayDateMask)
        FilePut(fd, _headerOption1)
        FilePut(fd, _headerOption2)
        FilePut(fd, CShort(printSettings.HeaderLineStyle))
        FilePut(fd, CShort(printSettings.FooterLineStyle))
        FilePut(fd, _maxTooltipWidth)
        FilePut(fd, _boolOption)
        FilePut(fd, _timeFormatCode)
        FilePut(fd, _newOption1)
        FilePut(fd, _newOption2)
        FilePut(fd, Rendering.GridHelpers.PixelsPerInchX)
        FilePut(fd, Rendering.GridHelpers.PixelsPerInchY)

        With _appearance
            ' Seventeen colors in a fixed order, each written by WriteColor.
            For Each clr As Color In New Color() {.BackColor, .BackColorAlternate, .EditorBackColor, .BackColorBkg, .CommentColor, .FixedBackColor, .ScrollBarColor, .SelectionBorderColor, .ForeColor, .FixedForeColor, .GridColor, .CommentIndicatorColor, .BorderColor, .CellBorderColor, .EditorForeColor, .DisabledForeColor, .Color17}
                WriteColor(fd, clr)
            Next
        End With

        ' Horizontal breaks come first, then vertical ones; each set is a count followed by that
        ' many locations, with items taken from 1.
        For Each breaks As PageBreaks In New PageBreaks() {_hPageBreaks, _vPageBreaks}
            FilePut(fd, breaks.Count)
            For i = 1 To breaks.Count
                FilePut(fd, breaks.Item(i).Location)
            Next
        Next
        ' Sheet names are joined with line feeds; with no names, an empty string is written.
        WriteString(fd, If(sheetNames Is Nothing, "", Join(sheetNames, Chr(10))))
        ' The arrays are written whole with no length prefix, so a reader must size them from
        ' MaxColumn, MaxRow and MergedRangeCount in the header.
        FilePut(fd, _rowInfos)
        FilePut(fd, _columnInfos)
        FilePut(fd, _mergedRanges)

        ' _charts is a Collection, so indexing starts at 1.
        For i = 1 To _charts.Count
            Dim ch As Chart = CType(_charts(i), Chart)
            Dim spec As ChartSpec
            spec.ChartRow = ch.Row
            spec.ChartColumn = ch.Col
            spec.DataFirstRow = ch.FirstRow
            spec.DataFirstCol = ch.FirstCol
            spec.DataLastRow = ch.LastRow
            spec.DataLastCol = ch.LastCol
            spec.ChartType = ch.ChartType
            spec.PlotBy = ch.PlotBy
            spec.LineWidth = ch.LineWidth
            spec.XAxisLabelAngle = ch.XAxisLabelAngle
            ' SeriesColorCount tells a reader how many key and color pairs follow the chart's
            ' fixed fields.
            spec.SeriesColorCount = ch.GetSeriesCount()
            spec.DisplayAxes = ch.DisplayAxes
            spec.DisplayGridLines = ch.DisplayGridLines
            spec.DisplayLegend = ch.DisplayLegend
            spec.DisplayDataLabels = ch.DisplayDataLabels
            spec.ScaleFont = ch.ScaleFont
            FilePut(fd, spec)
            FilePut(fd, ch.HideDecimalAxisLabel)
            FilePut(fd, CByte(ch.DisplayAxesLabels))
            FilePut(fd, ch.HideSmallPercentage)
            FilePut(fd, ch.YMin)
            FilePut(fd, ch.DisplayCategoryName)
            WriteColor(fd, ch.AxesColor)
            WriteColor(fd, ch.GridLinesColor)
            WriteColor(fd, ch.WallColor)
            For r = 0 To spec.SeriesColorCount - 1
                FilePut(fd, ch.GetSeriesKeyAt(r))
                WriteColor(fd, ch.GetSeriesColorAt(r))
            Next
        Next

        For i = 1 To _imageList.Count
            ' The image's bytes are read from its file on disk at save time, so that file must
            ' still exist.
            block = IO.File.ReadAllBytes(_imageList.Item(i).FilePath())
            WriteString(fd, _imageList.Item(i).Key)
            ' The length prefix lets a reader know how many bytes of image follow the key.
            FilePut(fd, block.Length)
            FilePut(fd, block)
        Next

        ' The bound is inclusive: LastStyleIndex 3 writes four style records, each with four box
        ' values and two colors.
        For i = 0 To _layout.LastStyleIndex
            FilePut(fd, _styleTable(i).BoxLeft)
            FilePut(fd, _styleTable(i).BoxTop)
            FilePut(fd, _styleTable(i).BoxRight)
            FilePut(fd, _styleTable(i).BoxBottom)
            WriteColor(fd, _styleTable(i).BoxForeColor)
            WriteColor(fd, _styleTable(i).BoxBackColor)
        Next
        For i = 0 To _layout.LastFontIndex
            FilePut(fd, _fontTable(i).FontSize)
            FilePut(fd, _fontTable(i).FontStyleBits)
            FilePut(fd, _fontTable(i).ComboFlags)
            WriteString(fd, _fontTable(i).FontName)
        Next

        With printSettings
            ' Nine strings in a fixed order; the second is always empty, and the paper name is ""
            ' when there is no PaperSize.
            For Each s As String In New String() {.DocumentName, "", If(.PaperSize Is Nothing, "", .PaperSize.PaperName), .LeftHeader, .CenterHeader, .RightHeader, .LeftFooter, .CenterFooter, .RightFooter}
                WriteString(fd, s)
            Next
            For Each f As Font In New Font() {.LeftHeaderFont, .CenterHeaderFont, .RightHeaderFont, .LeftFooterFont, .CenterFooterFont, .RightFooterFont}
                WriteFont(fd, f)
            Next
        End With

        ' Titles are written as a count and then one record each, with Align stored as a Byte and
        ' AlignTo as a Short.
        FilePut(fd, reportTitles.Count)
        For i = 1 To reportTitles.Count
            With reportTitles.Item(i)
                FilePut(fd, .Height)
                FilePut(fd, CByte(.Align))
                FilePut(fd, CShort(.AlignTo))
                FilePut(fd, .PrintOnAllPages)
                WriteString(fd, .Text)
                WriteFont(fd, .Font)
                WriteColor(fd, .Color)
                WriteString(fd, .ImageKey)
            End With
        Next

        ' Columns start at 1, and only those whose Kind2 is 1 get a combo record, so a reader must
        ' test the same condition on _columnInfos to know which records are present.
        For c = 1 To _layout.MaxRow
            If _columnInfos(c).Kind2 = 1 Then
                Dim editor As Controls.ComboEditor = FindComboEditor(c)
                Dim spec As ComboSpec
                Dim items As String = ""
                spec.ListRows = editor.ListRows
                spec.DropdownListWidth = editor.DropdownListWidth
                FilePut(fd, spec)
                FilePut(fd, editor.AutoComplete)
                FilePut(fd, editor.Locked)
                FilePut(fd, editor.Sorted)
                For Each o As Object In editor.GetItems()
                    ' Items are joined with Chr(11): "A" and "B" become "A" & Chr(11) & "B". An
                    ' ImageComboBoxItem contributes its Text, and any other item its CStr value.
                    If Len(items) > 0 Then items &= Chr(11)
                    items &= If(TypeOf o Is ImageComboBoxItem, CType(o, ImageComboBoxItem).Text, CStr(o))
                Next
                WriteString(fd, items)
            End If
        Next

        ' A cell record is the row and column, then the cell's native block as it stands.
        For r = 0 To _layout.MaxColumn
            For c = 0 To _layout.MaxRow
                p = _cellHandles(c, r)
                If p.ToInt64() > 0 Then
                    ' The block length is 12 plus the three Int16 values at offsets 4, 6 and 8.
                    ' For example, values 5, 0 and 3 give 20 bytes, so the upper bound is 19.
                    ReDim block(12 + Runtime.InteropServices.Marshal.ReadInt16(p, 4) + Runtime.InteropServices.Marshal.ReadInt16(p, 6) + Runtime.InteropServices.Marshal.ReadInt16(p, 8) - 1)
                    Runtime.InteropServices.Marshal.Copy(p, block, 0, block.Length)
                    ' The outer loop index is written before the inner one, and then the raw
                    ' bytes, with no length prefix; a reader must take the length from the block's
                    ' own Int16 fields.
                    FilePut(fd, r)
                    FilePut(fd, c)
                    FilePut(fd, block)
                End If
            Next
        Next
        FileClose(fd)
        Return True
    End Function

    Public Function LoadFromXML(ByVal path As String) As Boolean
        path = AskFileName(path, False, 86, "xml")
        If Len(path) = 0 Then Return False
        ' The sheet is emptied first, so the XML is applied to a blank grid.
        NewFile()
        LoadFromXML = ApplyXmlLayout(path, True)
        RefreshLayout()
    End Function

    Public Function ExportToXML(ByVal path As String) As Boolean
        path = AskFileName(path, True, 85, "xml")
        If Len(path) = 0 Then Return False
        ' No dialog is shown when a path is supplied, and any existing file at that path is
        ' replaced by Save.
        SerializeLayout().Save(path)
        Return True
    End Function

    ''' <summary>The cells' displayed text, one line per row; fixed rows and columns only when asked.</summary>
    Public Function ExportToCSV(ByVal path As String, ByVal withFixedRow As Boolean, ByVal withFixedCol As Boolean) As Boolean
        Dim sb As New System.Text.StringBuilder
        Dim r, c As Integer
        path = AskFileName(path, True, 88, "csv")
        If Len(path) = 0 Then Return False
        ' Excluding the fixed row starts at _layout.MinColumn instead of 0; the rows run up to
        ' _layout.MaxColumn either way.
        For r = If(withFixedRow, 0, _layout.MinColumn) To _layout.MaxColumn
            For c = If(withFixedCol, 0, _layout.MinRow) To _layout.MaxRow
                Dim s As String = PlainCellText(r, c)
                ' A field holding a comma, quote, CR or LF is quoted, with its inner quotes
                ' doubled: a"b becomes "a""b".
                If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
                ' A comma is placed before every cell except the first one of the row, which is
                ' the starting column chosen above.
                sb.Append(If(c > If(withFixedCol, 0, _layout.MinRow), ",", "") & s)
            Next
            sb.Append(vbCrLf)
        Next
        ' Encoding.UTF8 makes WriteAllText begin the file with a UTF-8 byte order mark.
        IO.File.WriteAllText(path, sb.ToString(), System.Text.Encoding.UTF8)
        Return True
    End Function

    ''' <summary>The whole sheet's displayed text as one HTML table.</summary>
    Public Function ExportToHTML(ByVal path As String) As Boolean
        Dim sb As New System.Text.StringBuilder("<html><head><meta charset=""utf-8""></head><body><table border=""1"">" & vbCrLf)
        Dim r, c As Integer
        path = AskFileName(path, True, 84, "htm")
        If Len(path) = 0 Then Return False
        ' The extension check ignores case; any other extension produces message 4 and a False
        ' result.
        If LCase(IO.Path.GetExtension(path)) <> ".htm" AndAlso LCase(IO.Path.GetExtension(path)) <> ".html" Then Return RefuseExport(4)
        ' Every row and column from 0 is exported, so fixed rows and columns are always included.
        For r = 0 To _layout.MaxColumn
            sb.Append("<tr>")
            For c = 0 To _layout.MaxRow
                ' HtmlEncode escapes characters such as <, > and &, so cell text cannot break the
                ' table markup.
                sb.Append("<td>" & Net.WebUtility.HtmlEncode(PlainCellText(r, c)) & "</td>")
            Next
            sb.Append("</tr>" & vbCrLf)
        Next
        IO.File.WriteAllText(path, sb.Append("</table></body></html>").ToString(), System.Text.Encoding.UTF8)
        Return True
    End Function

    ''' <summary>
    ''' Writes an .xls workbook: numbers and texts of the cells and the cells' pictures, in the
    ''' Workbook stream of a compound file.
    ''' </summary>
    Public Function ExportToExcel(ByVal path As String, ByVal withFixedRow As Boolean, ByVal withFixedCol As Boolean) As Boolean
        Dim writer As ExcelExport.BiffWorkbookWriter
        Dim cell As CellInfo
        Dim r, c, r0, c0, m As Integer
        Dim v As Double
        path = AskFileName(path, True, 87, "xls")
        If Len(path) = 0 Then Return False
        If LCase(IO.Path.GetExtension(path)) <> ".xls" Then Return RefuseExport(10)
        ' The sheet name is the first entry of sheetNames, or else the file name without
        ' extension, cut to 31 characters by Strings.Left.
        writer = New ExcelExport.BiffWorkbookWriter(_imageList, Strings.Left(If(sheetNames Is Nothing, IO.Path.GetFileNameWithoutExtension(path), sheetNames(0)), 31))
        ' r0 and c0 are subtracted from every position, so the first exported cell lands at 0,0.
        ' For example, with withFixedRow False and MinColumn 1, sheet row 1 becomes workbook row
        ' 0.
        r0 = If(withFixedRow, 0, _layout.MinColumn)
        c0 = If(withFixedCol, 0, _layout.MinRow)
        For r = r0 To _layout.MaxColumn
            For c = c0 To _layout.MaxRow
                LoadCellData(r, c, cell, False, True)
                If (cell.Flags And 64) <> 0 Then
                    ' BinarySearchMerge is consulted only when flag 128 is set; otherwise m is -1.
                    m = If((cell.Flags And 128) <> 0, BinarySearchMerge(r, c), -1)
                    If m < 0 Then
                        ' An unmerged cell's picture starts and ends at the cell itself, while a
                        ' merged one ends at its range's EndColumn and EndRow.
                        AddCellPicture(writer, r, c, r, c, -r0, -c0, _styleTable(cell.StyleIndex).BoxLeft, cell.Formula)
                    Else
                        AddCellPicture(writer, r, c, _mergedRanges(m).EndColumn, _mergedRanges(m).EndRow, -r0, -c0, _styleTable(cell.StyleIndex).BoxLeft, cell.Formula)
                    End If
                ElseIf (cell.Flags And 32) = 0 AndAlso Len(cell.DisplayText) > 0 Then
                    ' A Formula that parses as a Double, using the current culture, is written as
                    ' a number; otherwise the displayed text is written.
                    If Double.TryParse(cell.Formula, v) Then writer.AddNumber(r - r0, c - c0, v) Else writer.AddText(r - r0, c - c0, cell.DisplayText)
                End If
            Next
        Next
        IO.File.Delete(path)
        ' RootStorage.Create makes a compound file, whose single "Workbook" stream receives
        ' everything the writer collected.
        Using root As OpenMcdf.RootStorage = OpenMcdf.RootStorage.Create(path)
            Using stream As IO.Stream = root.CreateStream("Workbook")
                writer.WriteTo(stream)
            End Using
        End Using
        Return True
    End Function

    ''' <summary>The displayed text of a cell; picture and chart cells give none.</summary>
    Private Function PlainCellText(ByVal row As Integer, ByVal col As Integer) As String
        Dim cell As CellInfo
        LoadCellData(row, col, cell, False, True)
        ' The result is the display text only when neither flag 32 nor flag 64 is set; otherwise
        ' it is "".
        Return If((cell.Flags And 96) = 0, cell.DisplayText, "")
    End Function

    Private Function RefuseExport(ByVal message As Integer) As Boolean
        ' The message box appears only when UseMsgBox is set, but lastMessage is updated in every
        ' case.
        If UseMsgBox Then
            MsgBox(Rendering.GridHelpers.ErrorMessages(message), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, Rendering.GridHelpers.PrintStrings(2))
        End If
        lastMessage = Rendering.GridHelpers.ErrorMessages(message)
        ' Returning False lets callers end with Return RefuseExport(...).
        Return False
    End Function

    ''' <summary>Returns path, or when it is empty the file the user picks ("" when cancelled).</summary>
    Private Function AskFileName(ByVal path As String, ByVal saving As Boolean, ByVal title As Integer, ByVal extension As String) As String
        ' A supplied path is returned unchanged, and no dialog is shown.
        If Len(path) > 0 Then Return path
        ' A SaveFileDialog is used when saving and an OpenFileDialog otherwise; Using disposes
        ' either one.
        Using dialog As FileDialog = If(saving, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
            dialog.Title = Rendering.GridHelpers.PrintStrings(title)
            ' The filter shows one entry, for example "*.csv|*.csv".
            dialog.Filter = "*." & extension & "|*." & extension
            If dialog.ShowDialog() = DialogResult.OK Then Return dialog.FileName
        End Using
        Return ""
    End Function

#End Region

End Class
End Namespace
