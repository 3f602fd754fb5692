Namespace SelraVex
Partial Public Class Grid

    Inherits UserControl

#Region "Methods"

#Region "Methods declared as Friend"

#Region "Methods declared as Friend in Alphabetical order"


    Friend Function PasteFromClipboard(ByVal iRow As Integer, ByVal iCol As Integer, ByVal blnSelect As Boolean) As Boolean

        ' Any runtime error in this function jumps to ErrorHandler, which clears it and resumes at
        ' the next statement. A failing cell, font or chart step is skipped and the paste goes on,
        ' so the later CloseClipboard and state restores still run.
        On Error GoTo ErrorHandler

        Dim oldInitialized As Boolean
        Dim blocked As Boolean
        Dim lastCol As Integer
        Dim header As PasteHeader
        Dim mergeRange As CellRange
        Dim lastRow As Integer
        Dim seriesColor As ColorRecord
        Dim seriesNumber As Integer
        Dim chartDesc As ChartRecord
        Dim pasteRange As CellRange
        Dim fields As Object
        Dim colWidths() As Integer
        Dim comments As Object
        Dim fontNames As Object
        Dim rowHeights() As Integer
        Dim lines As Object
        Dim c As Integer
        Dim clipCells() As CellRecord
        Dim cellFontStyle As System.Drawing.FontStyle
        Dim index As Integer
        Dim dataPtr As IntPtr
        Dim seriesIndex As Integer
        Dim chartOffset As Integer
        Dim chartEnd As Long
        Dim r As Integer
        Dim commentsText As String
        Dim fontsText As String
        Dim clipText As String
        Dim cell As CellInfo
        Dim boxStyle As CellStyle2

        ' Without a data source, every edit mode except 3 may paste. With one, only mode 2 passes.
        ' That mode skips the private-format branch (modes 0 and 1) and the HTML attempt (mode 0),
        ' so only the plain-text path runs.
        If HasNoDataSource Then
            If _editMode = 3 Then

                Return False
            End If
        Else
            If _editMode <> 2 Then

                Return False
            End If
        End If

        ' The text is read before the private format is checked, because the private-format branch
        ' still needs it for formulas. On Windows the Unicode text format is used, otherwise the
        ' plain Text format.
        If Rendering.GridHelpers.IsWindows Then

            clipText = CStr(System.Windows.Forms.Clipboard.GetDataObject().GetData(DataFormats.UnicodeText))
        Else

            clipText = CStr(System.Windows.Forms.Clipboard.GetDataObject().GetData(DataFormats.Text))
        End If

        ' The private clipboard format carries styles, fonts, comments, merges and charts. It is
        ' used only in edit modes 0 and 1, and only when _clipboardFormat is on the clipboard.
        ' Otherwise control falls through to the HTML and plain-text paths below.
        If _editMode = 0 OrElse _editMode = 1 Then
            If NativeInterop.NativeMethods.IsClipboardFormatAvailable(_clipboardFormat) Then
                If NativeInterop.NativeMethods.OpenClipboard(0) Then

                    dataPtr = NativeInterop.NativeMethods.GetClipboardData(_clipboardFormat)
                    ' GlobalSize must show room for the 36-byte header before it is copied, and
                    ' then for the whole length PasteDataLength derives from it. A header with a
                    ' negative count makes PasteDataLength return -1, which fails the second
                    ' check.
                    If Not ClipboardBlockHolds(dataPtr, 36) Then
                        NativeInterop.NativeMethods.CloseClipboard()
                        Return False
                    End If
                    CopyHeader(header, dataPtr, 36)

                    If Not ClipboardBlockHolds(dataPtr, PasteDataLength(header)) Then
                        NativeInterop.NativeMethods.CloseClipboard()
                        Return False
                    End If

                    ' The block is placed with its top-left at (iRow, iCol). For example, a 3 x 4
                    ' block at row 5, column 2 ends at row 7, column 5. It must fit inside
                    ' _layout's limits, or the paste is refused with PrintStrings(4).
                    lastRow = iRow + header.RowCount - 1
                    lastCol = iCol + header.ColCount - 1

                    If lastRow > _layout.MaxColumn OrElse lastCol > _layout.MaxRow Then
                        NativeInterop.NativeMethods.CloseClipboard()
                        If UseMsgBox Then
                            MsgBox(Rendering.GridHelpers.PrintStrings(4), MsgBoxStyle.Exclamation)
                        End If
                        lastMessage = Rendering.GridHelpers.PrintStrings(4)
                        Return False
                    End If

                    ' A paste is refused with PrintStrings(5) if the layout is protected, if any
                    ' target column has Alignment bit 16, if any target row is Locked, or if any
                    ' existing cell (positive handle) uses a style whose BoxLeft has bit 16.
                    If _layout.IsProtected Then
                        blocked = True
                    End If

                    If Not blocked Then
                        For c = iCol To lastCol
                            If (_columnInfos(c).Alignment And 16) <> 0 Then
                                blocked = True
                                Exit For
                            End If
                        Next c
                    End If

                    If Not blocked Then
                        For r = iRow To lastRow
                            If _rowInfos(r).Locked Then
                                blocked = True
                                Exit For
                            End If
                        Next r
                    End If

                    If Not blocked Then
                        For r = iRow To lastRow
                            For c = iCol To lastCol
                                If _cellHandles(c, r).ToInt64() > 0 Then
                                    LoadCellData(r, c, cell, True, True)
                                    If (_styleTable(cell.StyleIndex).BoxLeft And 16) <> 0 Then
                                        blocked = True
                                        Exit For
                                    End If
                                End If
                            Next c
                        Next r
                    End If

                    If blocked Then
                        NativeInterop.NativeMethods.CloseClipboard()
                        If UseMsgBox Then
                            MsgBox(Rendering.GridHelpers.PrintStrings(5), MsgBoxStyle.Exclamation)
                        End If
                        lastMessage = Rendering.GridHelpers.PrintStrings(5)
                        Return False
                    End If

                    ' _isInitialized is cleared while cells are rewritten and restored to its old
                    ' value before each later return.
                    oldInitialized = _isInitialized
                    _isInitialized = False

                    ' When row heights are present, they follow the header and dataPtr is moved
                    ' past them. All later offsets are therefore still written as 36 plus the
                    ' section offset from this moved pointer.
                    If header.HasRowHeights Then
                        ReDim rowHeights(header.RowCount - 1)
                        CopyIntegers(rowHeights, OffsetPointer(dataPtr, 36), header.RowCount * 4)
                        dataPtr = OffsetPointer(dataPtr, header.RowCount * 4)

                        ' The heights are applied only when the paste spans the full range between
                        ' _layout.MinRow and _layout.MaxRow on this axis. The same holds for
                        ' widths below on the other axis. _selection is then set to the affected
                        ' span.
                        If iCol = _layout.MinRow AndAlso lastCol = _layout.MaxRow Then
                            For r = iRow To lastRow
                                _rowInfos(r).RowHeight = CShort(rowHeights(r - iRow))
                            Next r
                            RaiseEvent RowHeightChange(Me, New RowHeightChangeEventArgs(iRow, lastRow))
                            _selection.MinCol = iRow
                            _selection.EndColumn = lastRow
                        End If
                    End If

                    If header.HasColWidths Then
                        ReDim colWidths(header.ColCount - 1)
                        CopyIntegers(colWidths, OffsetPointer(dataPtr, 36), header.ColCount * 4)
                        dataPtr = OffsetPointer(dataPtr, header.ColCount * 4)

                        If iRow = _layout.MinColumn AndAlso lastRow = _layout.MaxColumn Then
                            For c = iCol To lastCol
                                _columnInfos(c).CellWidth = colWidths(c - iCol)
                            Next c
                            RaiseEvent ColWidthChange(Me, New ColWidthChangeEventArgs(iCol, lastCol))
                            _selection.MinRow = iCol
                            _selection.EndRow = lastCol
                        End If
                    End If

                    ' When _selection covers the whole grid in both directions, its MinCol and
                    ' MinRow are reset to 0.
                    If _selection.MinCol = _layout.MinColumn AndAlso _selection.EndColumn = _layout.MaxColumn AndAlso _selection.MinRow = _layout.MinRow AndAlso _selection.EndRow = _layout.MaxRow Then
                        _selection.MinCol = 0
                        _selection.MinRow = 0
                    End If

                    ' There is one 32-byte record per cell, stored row by row. The same index
                    ' later picks the cell's font name and comment, so each of those lists also
                    ' has one entry per cell.
                    ReDim clipCells(header.RowCount * header.ColCount - 1)

                    For index = 0 To header.ColCount * header.RowCount - 1

                        CopyCellRecord(clipCells(index), OffsetPointer(dataPtr, 36 + index * 32), 32)

                    Next index

                    fontsText = Space(header.FontNamesLength)
                    ' After the cells come the merges (16 bytes each), then the charts (104 bytes
                    ' each) with their series colours (12 bytes each), then the font names, and
                    ' last the comments. The two text sections are found by adding up these sizes.
                    CopyText(fontsText, OffsetPointer(dataPtr, 36 + header.RowCount * header.ColCount * 32 + header.ChartCount * 104 + header.SeriesColorCount * 12 + header.MergeCount * 16), header.FontNamesLength)

                    fontNames = Split(fontsText, StringTable.GetString(27672), -1, CompareMethod.Binary)

                    commentsText = Space(header.CommentsLength)

                    CopyText(commentsText, OffsetPointer(dataPtr, 36 + header.RowCount * header.ColCount * 32 + header.ChartCount * 104 + header.SeriesColorCount * 12 + header.MergeCount * 16 + header.FontNamesLength), header.CommentsLength)

                    comments = Split(commentsText, StringTable.GetString(27678), -1, CompareMethod.Binary)

                    SetRange(pasteRange, iRow, iCol, lastRow, lastCol)

                    ' The paste range, after ExpandToMerges, goes to MergeCells with its first
                    ' flag False. A False result closes the clipboard and aborts before any cell
                    ' is written.
                    ExpandToMerges(pasteRange)

                    If Not MergeCells(pasteRange.MinCol, pasteRange.MinRow, pasteRange.EndColumn, pasteRange.EndRow, False, False, True) Then

                        NativeInterop.NativeMethods.CloseClipboard()

                        clipCells = Nothing

                        _isInitialized = oldInitialized

                        Return False

                    End If

                    ' Existing charts (flag 32) and images (flag 64) in the target cells are
                    ' removed first, before the new cell data is stored over them.
                    For r = iRow To lastRow
                        For c = iCol To lastCol
                            LoadCellData(r, c, cell, True, True)

                            If (cell.Flags And 32) <> 0 Then
                                RemoveChart(r, c)
                            ElseIf (cell.Flags And 64) <> 0 Then
                                SetCellImage(r, c, "")
                            End If
                        Next c
                    Next r

                    ' Row r of the block takes line r - iRow of the clipboard text, and column c
                    ' takes field c - iCol of that line. The formula is therefore positional text,
                    ' while style, flags and font come from the binary records.
                    lines = Split(clipText, StringTable.GetString(27684), -1, CompareMethod.Binary)

                    index = 0

                    For r = iRow To lastRow

                        fields = Split(CStr(lines(r - iRow)), StringTable.GetString(27692), -1, CompareMethod.Binary)
                        For c = iCol To lastCol
                            cellFontStyle = System.Drawing.FontStyle.Regular

                            ' FontStyleBits maps bit 1 to Bold, 2 to Italic, 4 to Underline and 8
                            ' to Strikeout. For example, 5 gives Bold plus Underline.
                            If (clipCells(index).FontStyleBits And 1) <> 0 Then
                                cellFontStyle = cellFontStyle Or System.Drawing.FontStyle.Bold
                            End If
                            If (clipCells(index).FontStyleBits And 2) <> 0 Then
                                cellFontStyle = cellFontStyle Or System.Drawing.FontStyle.Italic
                            End If
                            If (clipCells(index).FontStyleBits And 4) <> 0 Then
                                cellFontStyle = cellFontStyle Or System.Drawing.FontStyle.Underline
                            End If
                            If (clipCells(index).FontStyleBits And 8) <> 0 Then
                                cellFontStyle = cellFontStyle Or System.Drawing.FontStyle.Strikeout
                            End If
                            SetCellFont(r, c, New Font(CStr(fontNames(index)), clipCells(index).FontSize, cellFontStyle))

                            LoadCellData(r, c, cell, False, True)
                            ' The four box sides and the two colours form a CellStyle2.
                            ' GetStyleIndex turns it into the style index stored on the cell.
                            boxStyle.BoxLeft = clipCells(index).BoxLeft
                            boxStyle.BoxTop = clipCells(index).BoxTop
                            boxStyle.BoxRight = clipCells(index).BoxRight
                            boxStyle.BoxBottom = clipCells(index).BoxBottom
                            boxStyle.BoxForeColor = ToColor(clipCells(index).ForeColor)
                            boxStyle.BoxBackColor = ToColor(clipCells(index).BackColor)
                            cell.StyleIndex = GetStyleIndex(boxStyle)

                            cell.Flags = clipCells(index).Flags
                            cell.BarcodeType = clipCells(index).Alignment

                            cell.Comment = Replace(CStr(comments(index)), StringTable.GetString(27698), StringTable.GetString(27704), 1, -1, CompareMethod.Binary)
                            If UBound(lines) >= 0 Then
                                If UBound(fields) >= 0 Then
                                    cell.Formula = Replace(CStr(fields(c - iCol)), StringTable.GetString(27710), StringTable.GetString(27716), 1, -1, CompareMethod.Binary)
                                Else
                                    cell.Formula = ""
                                End If
                            Else
                                cell.Formula = ""
                            End If

                            ' An image cell whose formula names no picture in _imageList loses its
                            ' image and chart bits. And 159 clears bits 32 and 64 and keeps the
                            ' others; its formula is also emptied.
                            If (clipCells(index).Flags And 64) <> 0 Then
                                If _imageList.Item(cell.Formula).Picture Is Nothing Then
                                    cell.Flags = CByte(cell.Flags And 159)

                                    cell.Formula = ""
                                End If
                            End If

                            StoreCell(cell, True)

                            ' _currentCell is replaced by the stored copy when it is overwritten,
                            ' so it keeps the pasted values. Any cell in the current row also
                            ' calls BeginEdit.
                            If r = _currentCell.Row AndAlso c = _currentCell.Column Then
                                _currentCell = cell
                            End If

                            RaiseEvent CellChanging(Me, New CellChangingEventArgs(cell.Row, cell.Column))
                            RaiseEvent CellChange(Me, New CellChangeEventArgs(cell.Row, cell.Column))

                            If r = _currentCell.Row Then
                                BeginEdit()
                            End If

                            index = index + 1
                        Next c

                    Next r

                    clipCells = Nothing


                    If header.MergeCount > 0 Then

                        For index = 0 To header.MergeCount - 1

                            ' Merge rectangles are stored relative to the block's top-left. For
                            ' example, MinCol 1 with iRow 5 merges from row 6.
                            CopyRange(mergeRange, OffsetPointer(dataPtr, 36 + header.RowCount * header.ColCount * 32 + index * 16), 16)

                            MergeCells(iRow + mergeRange.MinCol, iCol + mergeRange.MinRow, iRow + mergeRange.EndColumn, iCol + mergeRange.EndRow, True, False, True)

                        Next index

                    End If

                    If header.ChartCount > 0 Then

                        ' The chart section starts after the cells and merges, and chartEnd marks
                        ' where the charts and their series colours end. Each loop stops reading
                        ' as soon as a chart or its series would run past chartEnd.
                        chartOffset = 36 + header.RowCount * header.ColCount * 32 + header.MergeCount * 16
                        chartEnd = CLng(chartOffset) + CLng(header.ChartCount) * 104 + CLng(header.SeriesColorCount) * 12

                        For index = 0 To header.ChartCount - 1

                            If CLng(chartOffset) + 104 > chartEnd Then
                                Exit For
                            End If

                            CopyChartRecord(chartDesc, OffsetPointer(dataPtr, chartOffset), 104)

                            chartOffset = chartOffset + 104

                            If chartDesc.lSeriesCount < 0 OrElse CLng(chartOffset) + CLng(chartDesc.lSeriesCount) * 12 > chartEnd Then
                                Exit For
                            End If

                            ' The chart's position is also relative to the paste origin. AddChart
                            ' creates it, and the With block then copies every stored property
                            ' onto Chart at that cell.
                            AddChart(iRow + chartDesc.PTopRow, iCol + chartDesc.PLeftCol)

                            With Chart(iRow + chartDesc.PTopRow, iCol + chartDesc.PLeftCol)

                                .SetDataSource(chartDesc.PDSN1Range, chartDesc.PDSN2Range, chartDesc.PDSX1Range, chartDesc.PDSX2Range)

                                .ChartType = CType(chartDesc.nChartType, Chart.ChartTypeEnum)
                                .PlotBy = CType(chartDesc.nPlotType, Chart.PlotTypeEnum)
                                .AxesColor = ToColor(chartDesc.clrAxesColor)
                                .GridLinesColor = ToColor(chartDesc.clrGridLinesColor)
                                .WallColor = ToColor(chartDesc.clrWallColor)
                                .DisplayAxes = chartDesc.bDisplayAxes
                                .DisplayAxesLabels = CType(chartDesc.bDisplayAxesLabels, Chart.AxesLabelsEnum)
                                .DisplayGridLines = chartDesc.bDisplayGridLines
                                .DisplayLegend = chartDesc.bDisplayLegend
                                .DisplayDataLabels = chartDesc.bDisplayDataLabels
                                .DisplayCategoryName = chartDesc.bDisplayCategoryName
                                .ScaleFont = chartDesc.bScaleFont
                                .LineWidth = chartDesc.lLineWidth
                                .XAxisLabelAngle = chartDesc.lXAxisLabelAngle

                                .HideSmallPercentage = chartDesc.bHideSmallPercentage

                                .YMin = chartDesc.dYMin


                                ' Each series takes 12 bytes: a 4-byte series number, then an
                                ' 8-byte colour. For example, two series advance chartOffset by
                                ' 24.
                                For seriesIndex = 0 To chartDesc.lSeriesCount - 1

                                    CopyInteger(seriesNumber, OffsetPointer(dataPtr, chartOffset), 4)

                                    chartOffset = chartOffset + 4
                                    CopyColor(seriesColor, OffsetPointer(dataPtr, chartOffset), 8)

                                    chartOffset = chartOffset + 8
                                    .SetSeriesColor(seriesNumber, ToColor(seriesColor))

                                Next seriesIndex

                            End With


                        Next index

                    End If

                Else
                    ' Failing to open the clipboard ends the paste here, without trying the HTML
                    ' or text paths.
                    Return False
                End If

                NativeInterop.NativeMethods.CloseClipboard()

                lines = Nothing
                fields = Nothing
                fontNames = Nothing
                comments = Nothing

                ' With blnSelect, the pasted block is selected. Otherwise a selection that
                ' overlaps the block is selected again.
                If blnSelect Then
                    Range(iRow, iCol, lastRow, lastCol).SelectCells()
                ElseIf iRow <= _layout.SelectionRange.EndColumn AndAlso iCol <= _layout.SelectionRange.EndRow AndAlso lastRow >= _layout.SelectionRange.MinCol AndAlso lastCol >= _layout.SelectionRange.MinRow Then
                    Range(_layout.SelectionRange.MinCol, _layout.SelectionRange.MinRow, _layout.SelectionRange.EndColumn, _layout.SelectionRange.EndRow).SelectCells()
                End If

                _isInitialized = oldInitialized

                ' Changed row heights or column widths need RefreshLayout; plain cell changes only
                ' need a Redraw.
                If header.HasRowHeights OrElse header.HasColWidths Then
                    RefreshLayout()
                Else
                    Redraw()
                End If

                PasteFromClipboard = True
                Exit Function
            End If
        End If

        ' HTML is tried only in edit mode 0. If PasteHtml returns False, the plain-text path still
        ' runs.
        If _editMode = 0 AndAlso System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Html) Then
            If PasteHtml(iRow, iCol, blnSelect) Then
                Return True
            End If
        End If

        ' A trailing terminator from StringTable is cut off before splitting. Without this, the
        ' text would end with an empty last line that still counts as a row.
        If Strings.Right(clipText, 2) = StringTable.GetString(27724) Then
            clipText = Strings.Left(clipText, Len(clipText) - 2)
        End If

        lines = Split(clipText, StringTable.GetString(27732), -1, CompareMethod.Binary)

        ' The target rows run from iRow for as many lines as there are, and the columns run to the
        ' widest line that fits. For example, 3 lines at row 5, column 2 with at most 4 fields
        ' give rows 5..7 and columns 2..5. Both ends are then clamped to the layout limits.
        pasteRange.MinCol = iRow
        pasteRange.MinRow = iCol
        pasteRange.EndColumn = iRow + Math.Max(UBound(lines), 0)
        pasteRange.EndRow = iCol

        For r = LBound(lines) To UBound(lines)
            fields = Split(CStr(lines(r)), StringTable.GetString(27740), -1, CompareMethod.Binary)
            If r + iRow <= _layout.MaxColumn Then
                If pasteRange.EndRow < iCol + UBound(fields) Then
                    pasteRange.EndRow = iCol + UBound(fields)
                End If
            End If
        Next r

        If pasteRange.EndColumn > _layout.MaxColumn Then
            pasteRange.EndColumn = _layout.MaxColumn
        End If

        If pasteRange.EndRow > _layout.MaxRow Then
            pasteRange.EndRow = _layout.MaxRow
        End If

        ' These are the same four lock checks as in the private-format path, now over the text
        ' range. A refusal leaves the function with its default False.
        If _layout.IsProtected Then
            blocked = True
        End If

        If Not blocked Then
            For c = pasteRange.MinRow To pasteRange.EndRow
                If (_columnInfos(c).Alignment And 16) <> 0 Then
                    blocked = True
                    Exit For
                End If
            Next c
        End If

        If Not blocked Then
            For r = pasteRange.MinCol To pasteRange.EndColumn
                If _rowInfos(r).Locked Then
                    blocked = True
                    Exit For
                End If
            Next r
        End If

        If Not blocked Then
            For r = pasteRange.MinCol To pasteRange.EndColumn
                For c = pasteRange.MinRow To pasteRange.EndRow
                    If _cellHandles(c, r).ToInt64() > 0 Then
                        LoadCellData(r, c, cell, True, True)
                        If (_styleTable(cell.StyleIndex).BoxLeft And 16) <> 0 Then
                            blocked = True
                            Exit For
                        End If
                    End If
                Next c
            Next r
        End If

        If blocked Then
            If UseMsgBox Then
                MsgBox(Rendering.GridHelpers.PrintStrings(5), MsgBoxStyle.Exclamation)
            End If
            lastMessage = Rendering.GridHelpers.PrintStrings(5)
            Exit Function
        End If

        oldInitialized = _isInitialized
        _isInitialized = False

        ' Each field becomes the cell text after a StringTable replacement. Fields past the layout
        ' limit are dropped. A line shorter than the widest one clears the rest of its row, so
        ' with columns 2..5 a 2-field line clears columns 4 and 5.
        For r = LBound(lines) To UBound(lines)
            fields = Split(CStr(lines(r)), StringTable.GetString(27746), -1, CompareMethod.Binary)
            If r + iRow <= _layout.MaxColumn Then
                If UBound(fields) >= 0 Then
                    For c = LBound(fields) To UBound(fields)
                        If c + iCol <= _layout.MaxRow Then
                            ChangeCellText(r + iRow, c + iCol, Replace(CStr(fields(c)), StringTable.GetString(27752), StringTable.GetString(27758), 1, -1, CompareMethod.Binary))
                        End If
                    Next c
                    For c = iCol + UBound(fields) + 1 To pasteRange.EndRow
                        ChangeCellText(r + iRow, c, "")
                    Next c
                Else
                    For c = pasteRange.MinRow To pasteRange.EndRow
                        ChangeCellText(r + iRow, c, "")
                    Next c
                End If
                If r + iRow = _currentCell.Row Then
                    BeginEdit()
                End If
            End If
        Next r

        ' With blnSelect, the text range is selected and the active range is set to its top-left
        ' cell. Otherwise any non-empty existing selection is selected again, with its top-left
        ' cell active.
        If blnSelect Then
            Range(pasteRange.MinCol, pasteRange.MinRow, pasteRange.EndColumn, pasteRange.EndRow).SelectCells()
            SetRange(_layout.ActiveRange, pasteRange.MinCol, pasteRange.MinRow, pasteRange.MinCol, pasteRange.MinRow)
        ElseIf _layout.SelectionRange.MinCol <> 0 OrElse _layout.SelectionRange.MinRow <> 0 OrElse _layout.SelectionRange.EndColumn <> 0 OrElse _layout.SelectionRange.EndRow <> 0 Then
            Range(_layout.SelectionRange.MinCol, _layout.SelectionRange.MinRow, _layout.SelectionRange.EndColumn, _layout.SelectionRange.EndRow).SelectCells()
            SetRange(_layout.ActiveRange, _layout.SelectionRange.MinCol, _layout.SelectionRange.MinRow, _layout.SelectionRange.MinCol, _layout.SelectionRange.MinRow)
        End If

        ' The active range is widened by ExpandToMerges after it is set.
        ExpandToMerges(_layout.ActiveRange)

        _isInitialized = oldInitialized

        Redraw()
        PasteFromClipboard = True
        Exit Function

ErrorHandler:

        Err.Clear()
        Resume Next

    End Function

#End Region

#End Region

#Region "Methods declared as Private"

    ''' <summary>
    ''' The pointer is taken ByRef but not changed; the sum is returned as a new value, and callers
    ''' that must move dataPtr assign the result back.
    ''' </summary>
    Private Function OffsetPointer(ByRef pointer As IntPtr, ByVal offset As Integer) As IntPtr
        Return pointer + offset
    End Function

    ''' <summary>
    ''' GlobalSize returns the size in bytes of a global memory block, such as the one behind a
    ''' clipboard data handle.
    ''' </summary>
    Private Declare Function GlobalSize Lib "kernel32" (ByVal hMem As IntPtr) As IntPtr

    ''' <summary>
    ''' A zero handle or a negative length fails at once. Otherwise the block must be at least
    ''' length bytes.
    ''' </summary>
    Private Function ClipboardBlockHolds(ByVal block As IntPtr, ByVal length As Long) As Boolean
        If block = IntPtr.Zero OrElse length < 0 Then
            Return False
        End If
        Return GlobalSize(block).ToInt64() >= length
    End Function

    ''' <summary>
    ''' Any negative count returns -1, which makes ClipboardBlockHolds fail. The sum uses Long so
    ''' that large counts cannot overflow Integer. For example, 2 rows by 3 columns, one merge, 20
    ''' bytes of font names, 10 of comments and row heights give 36 + 192 + 16 + 20 + 10 + 8 = 282.
    ''' </summary>
    Private Function PasteDataLength(ByRef header As PasteHeader) As Long
        If header.RowCount < 0 OrElse header.ColCount < 0 OrElse header.ChartCount < 0 OrElse header.SeriesColorCount < 0 OrElse header.MergeCount < 0 OrElse header.FontNamesLength < 0 OrElse header.CommentsLength < 0 Then
            Return -1
        End If
        Dim length As Long = CLng(36) + CLng(header.RowCount) * CLng(header.ColCount) * 32 + CLng(header.ChartCount) * 104 + CLng(header.SeriesColorCount) * 12 + CLng(header.MergeCount) * 16 + CLng(header.FontNamesLength) + CLng(header.CommentsLength)
        If header.HasRowHeights Then
            length = length + CLng(header.RowCount) * 4
        End If
        If header.HasColWidths Then
            length = length + CLng(header.ColCount) * 4
        End If
        Return length
    End Function

#End Region

#End Region

End Class
End Namespace
