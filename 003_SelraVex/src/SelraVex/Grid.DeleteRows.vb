' Removes a block of rows from the grid and scrolls the grid so that a given cell is in view.
' DeleteRows may first ask listeners and the bound CurrencyManager to delete the matching records.
' It then shifts page breaks, charts, merged ranges, row info and cell handles up by the number of
' rows deleted, and places the active cell and the vertical scroll position again. It finishes by
' calling ScrollToCell, which moves the scroll bars using the row heights, column widths and
' offset tables that the layout code fills. In this code the _layout MinColumn and MaxColumn
' fields hold the first and last row indices, and MinRow and MaxRow hold the column bounds.
Namespace SelraVex
Partial Public Class Grid
    Inherits UserControl

#Region "Private variables"

    ''' <summary>
    ''' Raised when committing the pending edit fails before rows are removed; the handler decides
    ''' through ThrowException whether the exception is rethrown.
    ''' </summary>
    Public Event DataError As DataErrorEventHandler

    Private _currencyManager As CurrencyManager
    Private _isScrollingCells As Boolean
    ''' <summary>
    ''' When set, the last row (_layout.MaxColumn) is the placeholder for a new record, so
    ''' DeleteRows keeps it out of deletes and out of the active position.
    ''' </summary>
    Private CanAddRows As Boolean
    Private HasNoDataSource As Boolean
    ''' <summary>
    ''' Set only while DeleteRows is changing the CurrencyManager, and cleared in a Finally block.
    ''' </summary>
    Private _isAddingRow As Boolean
    Private HasHorizontalScroll As Boolean
    Private _bottomMargin As Integer
    Private ScrollAreaTop As Integer
    Private ScrollAreaStart As Integer
    Private _scrollRowStart As Integer
    ''' <summary>
    ''' Number of scrollable rows visible from _scrollRowStart; ScrollToCell uses it to test whether
    ''' a target row is on screen.
    ''' </summary>
    Private _scrollRowCount As Integer
    Private ScrollableColumnCount As Integer
    Private FrozenRowCount As Integer
    Private FrozenTailCount As Integer

    'This stores all the data related to each cell
    Private ScrollableColumnOffsets As Integer()
    Private _rowInfos As RowInfo()
    ''' <summary>
    ''' Top offsets of the visible scrollable rows, where entry n + 1 belongs to row _scrollRowStart
    ''' + n.
    ''' </summary>
    Private ScrollableRowOffsets As Integer()
    Private _hPageBreaks As HPageBreaks

#End Region

    ''' <summary>
    ''' Delete a block of rows from the grid object
    ''' </summary>
    ''' <param name="firstRow">Index of the first row to be deleted</param>
    ''' <param name="lastRow">Index of the last row to be deleted</param>
    ''' <param name="updateDataSource">Specifies a user delete: BeforeUserDeleteRow is raised first, and the rows are also removed from the bound data source</param>
    Friend Sub DeleteRows(ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal updateDataSource As Boolean)
        Dim keptRanges(-1) As CellRange
        Dim colIndex As Integer
        Dim index As Integer
        Dim availableHeight As Integer
        Dim startRow As Integer
        Dim endRow As Integer
        Dim deleteCount As Integer
        Dim scrollValue As Integer
        Dim counter As Integer
        Dim lowRow As Integer
        Dim highRow As Integer
        Dim rowIndex As Integer
        Dim oldRowCount As Integer
        Dim gridChart As Chart
        Dim newEndRow As Integer
        Dim cell As CellInfo = Nothing

        startRow = firstRow
        endRow = lastRow

        ' Both bounds are checked against _layout.MaxColumn, the last row index; anything outside
        ' 1..MaxColumn returns before any state changes.
        If startRow > _layout.MaxColumn Then Exit Sub
        If startRow < 1 Then Exit Sub
        If endRow > _layout.MaxColumn Then Exit Sub
        If endRow < 1 Then Exit Sub

        ' Any cell edit is ended first, so no editor is left pointing at a row that moves or
        ' disappears.
        EndEditing()

        If updateDataSource Then
            Dim deleteArgs As New BeforeUserDeleteRowEventArgs
            RaiseEvent BeforeUserDeleteRow(Me, deleteArgs)
            If deleteArgs.Cancel Then Exit Sub
        End If

        If Not HasNoDataSource Then
            If updateDataSource Then
                If Not CanRemoveRows Then Exit Sub
                If startRow < _layout.MinColumn Then startRow = _layout.MinColumn
                ' Example: MinColumn 1, MaxColumn 11 and CanAddRows true means row 11 is the
                ' placeholder, so a request for 5..11 becomes 5..10.
                If CanAddRows AndAlso endRow >= _layout.MaxColumn Then endRow = _layout.MaxColumn - 1
                If endRow < startRow Then Exit Sub

                _isAddingRow = True
                Try
                    ' The current record maps to grid row Position + MinColumn. If that is the
                    ' placeholder row, its pending add is cancelled instead of committed.
                    If _currencyManager.Position + _layout.MinColumn = _layout.MaxColumn AndAlso CanAddRows Then
                        _currencyManager.CancelCurrentEdit()
                    End If
                    Try
                        _currencyManager.EndCurrentEdit()
                    Catch ex As Exception
                        ' A failed commit is rolled back before listeners see it. Deletion
                        ' continues unless the handler asks for a rethrow.
                        _currencyManager.CancelCurrentEdit()
                        Dim args As New DataErrorEventArgs(ex, False)
                        RaiseEvent DataError(Me, args)
                        If args.ThrowException Then
                            Throw ex
                        End If
                    End Try

                    ' Records are removed from the highest index down, so each removal leaves the
                    ' indices still to be removed unchanged. Rows outside the record range are
                    ' skipped.
                    For index = endRow To startRow Step -1
                        If index - _layout.MinColumn >= 0 AndAlso index - _layout.MinColumn < _currencyManager.Count Then
                            _currencyManager.RemoveAt(index - _layout.MinColumn)
                        End If
                    Next
                    _currencyManager.Refresh()
                Finally
                    _isAddingRow = False
                End Try
            End If
        End If

        'Fix row index
        If startRow < endRow Then
            lowRow = startRow
            highRow = endRow
        Else
            lowRow = endRow
            highRow = startRow
        End If

        oldRowCount = _layout.MaxColumn
        ' The block is inclusive: rows 4 to 6 give a deleteCount of 3.
        deleteCount = highRow - lowRow + 1
        _layout.MaxColumn = _layout.MaxColumn - deleteCount

        'Delete references to page breaks
        For index = _hPageBreaks.Count() To 1 Step -1
            If _hPageBreaks.Item(index).Location > highRow Then
                _hPageBreaks.Item(index).Location = _hPageBreaks.Item(index).Location - (highRow - lowRow + 1)
            ElseIf _hPageBreaks.Item(index).Location >= lowRow AndAlso _hPageBreaks.Item(index).Location <= highRow Then
                _hPageBreaks.Remove(index)
            End If
        Next

        'Delete or move charts
        For index = _charts.Count To 1 Step -1
            gridChart = CType(_charts(index), Chart)
            If gridChart.Row >= lowRow AndAlso gridChart.Row <= highRow Then
                _charts.Remove(index)
            ElseIf gridChart.Row > highRow Then
                gridChart.Row = gridChart.Row - (highRow - lowRow + 1)
            End If
        Next

        'Update merged cells
        counter = 0
        ' Rebuilds the merged-range list into keptRanges. Ranges anchored inside the block are
        ' dropped, ranges wholly above stay, ranges below shift up, and ranges that overlap the
        ' block from above are cut down.
        For index = 0 To UBound(_mergedRanges)
            If _mergedRanges(index).MinCol >= lowRow AndAlso _mergedRanges(index).MinCol <= highRow Then
                'Free cell memory
                _cellHandles(_mergedRanges(index).MinRow, _mergedRanges(index).MinCol) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(_mergedRanges(index).MinRow, _mergedRanges(index).MinCol))

                For rowIndex = _mergedRanges(index).MinCol To _mergedRanges(index).EndColumn
                    For colIndex = _mergedRanges(index).MinRow To _mergedRanges(index).EndRow
                        _cellHandles(colIndex, rowIndex) = CType(0, IntPtr)
                    Next
                Next
            ElseIf _mergedRanges(index).EndColumn < lowRow Then
                ReDim Preserve keptRanges(counter)
                keptRanges(counter) = _mergedRanges(index)
                counter = counter + 1
            ElseIf _mergedRanges(index).MinCol > highRow Then
                'shift merged cell up
                ReDim Preserve keptRanges(counter)
                With keptRanges(counter)
                    .MinCol = _mergedRanges(index).MinCol - deleteCount
                    .EndColumn = _mergedRanges(index).EndColumn - deleteCount
                    .MinRow = _mergedRanges(index).MinRow
                    .EndRow = _mergedRanges(index).EndRow
                End With
                counter = counter + 1
            Else
                'Resize merged cell
                newEndRow = _mergedRanges(index).EndColumn - deleteCount
                If newEndRow < lowRow - 1 Then newEndRow = lowRow - 1

                ' The range is kept only if it still covers more than one cell. Otherwise its
                ' anchor cell is reloaded and bit 128 of its Flags is cleared before it is stored
                ' again.
                If (newEndRow > _mergedRanges(index).MinCol) OrElse (newEndRow = _mergedRanges(index).MinCol AndAlso _mergedRanges(index).EndRow > _mergedRanges(index).MinRow) Then
                    ReDim Preserve keptRanges(counter)
                    With keptRanges(counter)
                        .MinCol = _mergedRanges(index).MinCol
                        .EndColumn = newEndRow
                        .MinRow = _mergedRanges(index).MinRow
                        .EndRow = _mergedRanges(index).EndRow
                    End With
                    counter = counter + 1
                Else
                    LoadCellData(_mergedRanges(index).MinCol, _mergedRanges(index).MinRow, cell, False, True)
                    cell.Flags = CByte(cell.Flags And 127)
                    StoreCell(cell, False)
                End If
            End If
        Next

        ' When nothing survives, the array is sized to a single default entry rather than left
        ' empty.
        If counter > 0 Then
            ReDim _mergedRanges(counter - 1)
            _mergedRanges = CType(keptRanges.Clone(), CellRange())
            keptRanges = Nothing
        Else
            ReDim _mergedRanges(0)
        End If

        'Move row information
        If highRow < oldRowCount Then
            For index = lowRow To _layout.MaxColumn
                _rowInfos(index) = _rowInfos(index + deleteCount)
            Next
        End If
        ReDim Preserve _rowInfos(_layout.MaxColumn)

        'Free cell memory
        For index = 0 To UBound(_cellHandles, 1)
            For counter = lowRow To highRow
                If _cellHandles(index, counter).ToInt64() > 0 Then
                    _cellHandles(index, counter) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(index, counter))
                End If
            Next
        Next

        'Move cells
        For index = 0 To UBound(_cellHandles, 1)
            ' The loop stops at UBound - deleteCount, so counter + deleteCount reaches exactly the
            ' old last row.
            For counter = lowRow To UBound(_cellHandles, 2) - (highRow - lowRow) - 1
                _cellHandles(index, counter) = _cellHandles(index, counter + deleteCount)
            Next
        Next
        ' ReDim Preserve can change only the last dimension. Rows are that dimension here, so
        ' trimming deleteCount rows keeps every remaining cell.
        ReDim Preserve _cellHandles(UBound(_cellHandles, 1), UBound(_cellHandles, 2) - (highRow - lowRow) - 1)

        ' Clears the stored selection to -1 bounds; it is rebuilt from the active cell below.
        SetRange(_selection, -1, -1, -1, -1)

        'Shift active cell
        If _layout.ActiveRange.MinCol >= lowRow Then
            If _layout.ActiveRange.MinCol >= lowRow AndAlso _layout.ActiveRange.MinCol <= highRow Then
                _layout.ActiveRange.MinCol = lowRow
            Else
                _layout.ActiveRange.MinCol = _layout.ActiveRange.MinCol - deleteCount
            End If
        End If

        If _layout.ActiveRange.MinCol > _layout.MaxColumn Then _layout.ActiveRange.MinCol = _layout.MaxColumn

        _layout.ActiveRange.EndColumn = _layout.ActiveRange.MinCol

        ' With a data source and a placeholder row, the active row is moved off the placeholder to
        ' the last real record.
        If Not HasNoDataSource AndAlso CanAddRows AndAlso _layout.ActiveRange.MinCol = _layout.MaxColumn Then
            _layout.ActiveRange.MinCol = _layout.MaxColumn - 1
        End If

        _layout.ActiveRange.EndColumn = _layout.ActiveRange.MinCol
        _layout.ActiveRange.EndRow = _layout.ActiveRange.MinRow

        ' The active range becomes a single cell, then grows to cover any merge containing it, and
        ' the selection copies it.
        ExpandToMerges(_layout.ActiveRange)

        _layout.SelectionRange = _layout.ActiveRange

        ' In SelectionMode 1 the selection spans every column from _layout.MinRow to MaxRow on the
        ' active row, and _selection keeps only its row bounds.
        If _layout.SelectionMode = 1 Then
            _layout.SelectionRange.MinRow = _layout.MinRow
            _layout.SelectionRange.EndRow = _layout.MaxRow
            _selection.MinCol = _layout.ActiveRange.MinCol
            _selection.EndColumn = _layout.ActiveRange.EndColumn
            _selection.MinRow = -1
            _selection.EndRow = -1
        End If

        ScrollToCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)

        ' If rows were removed down past the first data row or the frozen rows, these bounds are
        ' clamped so they do not point past the new last row.
        If _layout.MinColumn > _layout.MaxColumn + 1 Then _layout.MinColumn = _layout.MaxColumn + 1

        If FrozenRowCount > _layout.MaxColumn + 1 - _layout.MinColumn Then FrozenRowCount = _layout.MaxColumn + 1 - _layout.MinColumn

        ' Height left for scrollable rows: client height minus both borders, minus the horizontal
        ' scroll bar if shown, minus every header and frozen row.
        availableHeight = Me.ClientSize.Height - _borderWidth * 2 - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)

        For index = 0 To _layout.MinColumn + FrozenRowCount - 1
            availableHeight = availableHeight - GetRowHeight(index)
        Next

        ' Walks up from the last row, adding heights until they exceed availableHeight, so index
        ' ends on the first row of the last full page. Example: 100 pixels and 20-pixel rows 1..10
        ' overflow at row 5, giving index 6. If every row fits, the For loop leaves index one
        ' below the first scrollable row.
        counter = 0
        For index = _layout.MaxColumn To _layout.MinColumn + FrozenRowCount Step -1
            counter = counter + GetRowHeight(index)
            If counter > availableHeight Then
                index = index + 1
                Exit For
            End If
        Next

        ' With no rows left the scroll start is the first data row. If everything fits it is the
        ' first scrollable row, and if even the last row alone overflows it is that last row.
        ' Otherwise the start is only pulled up, so no blank space is left below the last row.
        If _layout.MaxColumn = _layout.MinColumn - 1 Then
            _scrollRowStart = _layout.MinColumn
        ElseIf index = _layout.MinColumn + FrozenRowCount - 1 Then
            _scrollRowStart = _layout.MinColumn + FrozenRowCount
        ElseIf index > _layout.MaxColumn Then
            _scrollRowStart = _layout.MaxColumn
        ElseIf index < _scrollRowStart Then
            _scrollRowStart = index
        End If

        ' Scroll bar values count scrollable rows past the frozen ones. The value is set only when
        ' it lies inside Minimum..Maximum, because the ScrollBar.Value setter throws outside that
        ' range.
        scrollValue = _scrollRowStart - _layout.MinColumn - FrozenRowCount

        If scrollValue >= GetVerticalScrollBar().Minimum AndAlso scrollValue <= GetVerticalScrollBar().Maximum Then
            GetVerticalScrollBar().Value = scrollValue
        End If

        ' The layout is rebuilt from the new counts before the entered row and active cell are
        ' set, so both see the trimmed arrays.
        RefreshLayout()
        SetEnteredRow(_layout.ActiveRange.MinCol)
        SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)

        _isEditingRow = False

    End Sub

    ''' <summary>
    ''' Scrolls the grid so that the specified cell is visible
    ''' </summary>
    Friend Sub ScrollToCell(ByVal targetRow As Integer, ByVal targetCol As Integer)
        ' Returns early only when the target row is above the first data row and the target column
        ' is also left of the first data column.
        If targetRow < _layout.MinColumn AndAlso targetCol < _layout.MinRow Then Exit Sub

        ' Raised for the whole method and cleared at its end, while the scroll bar Value setters
        ' below run.
        _isScrollingCells = True

        Dim colIndex As Integer
        Dim position As Integer
        Dim rowIndex As Integer

        ' If the row is on screen, scrolling happens only when its bottom edge passes the client
        ' bottom less margin and border. A row taller than the viewport goes to the top; otherwise
        ' the loop picks the highest top row that still shows it fully.
        If targetRow >= _scrollRowStart AndAlso targetRow <= _scrollRowStart + _scrollRowCount - 1 Then
            If ScrollableRowOffsets(targetRow - _scrollRowStart + 1) + GetRowHeight(targetRow) > Me.ClientSize.Height - _bottomMargin - _borderWidth Then
                If targetRow < _layout.MaxColumn - FrozenTailCount Then
                    If GetRowHeight(targetRow) > Me.ClientSize.Height - ScrollAreaTop - _bottomMargin - _borderWidth Then
                        GetVerticalScrollBar().Value = targetRow - _layout.MinColumn - FrozenRowCount
                    Else
                        ' Example: viewport 100, border 2, 30-pixel rows, target 10, MinColumn 1,
                        ' no frozen rows. Positions 32, 62, 92 and 122 overflow at row 7, so Value
                        ' becomes 7 and rows 8..10 show.
                        position = _borderWidth
                        For rowIndex = targetRow To _layout.MinColumn + FrozenRowCount Step -1
                            position = position + GetRowHeight(rowIndex)
                            If position > Me.ClientSize.Height - ScrollAreaTop - _bottomMargin - _borderWidth Then
                                GetVerticalScrollBar().Value = rowIndex - _layout.MinColumn - FrozenRowCount + 1
                                Exit For
                            End If
                        Next
                    End If
                ElseIf targetRow = _layout.MaxColumn - FrozenTailCount AndAlso targetRow > 1 Then
                    ' The last scrollable row is shown by setting Value to Maximum - LargeChange +
                    ' 1, the largest value a user can reach by scrolling.
                    GetVerticalScrollBar().Value = GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1
                End If
            End If
        ElseIf targetRow >= _layout.MinColumn + FrozenRowCount AndAlso targetRow <= _layout.MaxColumn - FrozenTailCount Then
            If targetRow < _scrollRowStart Then
                GetVerticalScrollBar().Value = targetRow - _layout.MinColumn - FrozenRowCount
            ElseIf targetRow < _layout.MaxColumn - FrozenTailCount Then
                position = _borderWidth
                For rowIndex = targetRow To _layout.MinColumn + FrozenRowCount Step -1
                    position = position + GetRowHeight(rowIndex)
                    If position > Me.ClientSize.Height - ScrollAreaTop - _bottomMargin - _borderWidth Then
                        If rowIndex = targetRow Then
                            GetVerticalScrollBar().Value = rowIndex - _layout.MinColumn - FrozenRowCount
                            Exit For
                        End If
                        GetVerticalScrollBar().Value = rowIndex - _layout.MinColumn - FrozenRowCount + 1
                        Exit For
                    End If
                Next
            ElseIf targetRow = _layout.MaxColumn - FrozenTailCount Then
                GetVerticalScrollBar().Value = GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1
            End If
        End If

        ' Columns follow the row logic with widths, ScrollAreaStart and FirstScrollableColumn. The
        ' vertical scroll bar width is subtracted from the client width while that bar is shown.
        If targetCol >= FirstScrollableColumn AndAlso targetCol <= FirstScrollableColumn + ScrollableColumnCount - 1 Then
            If ScrollableColumnOffsets(targetCol - FirstScrollableColumn + 1) + GetColumnWidth(targetCol) > Me.ClientSize.Width - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth Then
                If targetCol < _layout.MaxRow Then
                    If GetColumnWidth(targetCol) > Me.ClientSize.Width - ScrollAreaStart - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth Then
                        GetHorizontalScrollBar().Value = targetCol - _layout.MinRow - FrozenColumnCount
                    Else
                        position = _borderWidth
                        For colIndex = targetCol To _layout.MinRow + FrozenColumnCount Step -1
                            position = position + GetColumnWidth(colIndex)
                            If position > Me.ClientSize.Width - ScrollAreaStart - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth Then
                                GetHorizontalScrollBar().Value = colIndex - _layout.MinRow - FrozenColumnCount + 1
                                Exit For
                            End If
                        Next
                    End If
                ElseIf targetCol = _layout.MaxRow Then
                    GetHorizontalScrollBar().Value = GetHorizontalScrollBar().Maximum - GetHorizontalScrollBar().LargeChange + 1
                End If
            End If
        ElseIf targetCol >= _layout.MinRow + FrozenColumnCount Then
            If targetCol < FirstScrollableColumn Then
                GetHorizontalScrollBar().Value = targetCol - _layout.MinRow - FrozenColumnCount
            ElseIf targetCol < _layout.MaxRow Then
                position = _borderWidth
                For colIndex = targetCol To _layout.MinRow + FrozenColumnCount Step -1
                    position = position + GetColumnWidth(colIndex)
                    If position > Me.ClientSize.Width - ScrollAreaStart - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth Then
                        If colIndex = targetCol Then
                            GetHorizontalScrollBar().Value = colIndex - _layout.MinRow - FrozenColumnCount
                            Exit For
                        End If
                        GetHorizontalScrollBar().Value = colIndex - _layout.MinRow - FrozenColumnCount + 1
                        Exit For
                    End If
                Next
            ElseIf targetCol = _layout.MaxRow Then
                GetHorizontalScrollBar().Value = GetHorizontalScrollBar().Maximum - GetHorizontalScrollBar().LargeChange + 1
            End If
        End If

        _isScrollingCells = False
    End Sub

End Class

End Namespace
