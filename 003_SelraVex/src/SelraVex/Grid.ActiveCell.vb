' Moves the active cell and selection, keeps a bound CurrencyManager in step with the active row,
' begins row edits, and sorts the unbound cell-handle array in place. TryMoveCell and MoveCell do
' the navigation. Each first commits the open editor and then raises the cancellable LeaveCell and
' LeaveRow events. Next it updates ActiveRange, SelectionRange and the _selection bounds, and
' finally calls SetEnteredRow and SetActiveCell. Those two raise EnterRow and RowColChange only
' when the row or cell actually changes. The flags _isRefreshingRows, _isLocked, _isAddingRow and
' _needsRedraw are set around particular steps so that other grid code can tell which phase is
' running.
Namespace SelraVex

    Partial Public Class Grid
        Inherits UserControl

#Region "Events"

        Public Event EditRow As EditRowEventHandler
        Public Event EnterRow As EnterRowEventHandler
        Public Event LeaveCell As LeaveCellEventHandler
        Public Event LeaveRow As LeaveRowEventHandler
        Public Event OwnerDrawCell As OwnerDrawCellEventHandler
        Public Event PrintPage As PrintPageEventHandler
        Public Event PercentComplete As PercentCompleteEventHandler
        Public Event RowColChange As RowColChangeEventHandler

#End Region

#Region "Variables"

        ''' <summary>
        ''' Cell whose Row, Column, Flags and Formula BeginEdit, TryMoveCell and MoveCell read; it
        ''' is replaced through SetCurrentCell.
        ''' </summary>
        Private _currentCell As CellInfo
        Private _isLocked As Boolean
        Private _isReady As Boolean
        Private _isMultiSelect As Boolean
        Private _needsRedraw As Boolean
        Private _isRefreshingRows As Boolean
        ''' <summary>
        ''' Row for which EnterRow was last raised; SetEnteredRow compares against it so repeated
        ''' calls for the same row stay silent.
        ''' </summary>
        Private _enteredRow As Integer
        ''' <summary>
        ''' Last percent value passed to RaisePercentComplete, kept even when it is above 100 and no
        ''' event was raised.
        ''' </summary>
        Private _percentComplete As Integer
        ''' <summary>
        ''' _activeRow and _activeCol hold the cell last reported through RowColChange.
        ''' </summary>
        Private _activeRow As Integer
        Private _activeCol As Integer
        Private _selectedRow As Integer
        Private _selectedCol As Integer
        ''' <summary>
        ''' Subtracted from _layout.MaxColumn in SortColumn so that the trailing entries are left
        ''' out of the sortable band.
        ''' </summary>
        Private _fixedCount As Integer

#End Region

#Region "Editing"

        ''' <summary>
        ''' Raises EditRow once per row edit; _isEditingRow stays True until SetEnteredRow sees a
        ''' different row. When the current row equals _layout.MaxColumn on a bound grid that allows
        ''' adding rows, the grid grows by one row and the editor is re-activated. The typed text
        ''' and caret are read before ResizeRows and ActivateEditor and written back afterwards, so
        ''' the input survives the re-activation.
        ''' </summary>
        Friend Sub BeginEdit()
            If Not _isEditingRow Then
                Dim editorKind As Byte
                Dim combo As SelraVex.Controls.ComboEditor
                Dim selectionStart As Integer
                Dim cellText As String
                RaiseEvent EditRow(Me, New EditRowEventArgs(_currentCell.Row))
                _isEditingRow = True
                If _currentCell.Row = _layout.MaxColumn AndAlso Not HasNoDataSource AndAlso CanAddRows Then
                    cellText = ""
                    ' The low four bits of Flags select the editor kind; the value 6 defers to the
                    ' column's Kind2. For example, Flags of &H26 gives 6, so the column decides.
                    editorKind = CByte(_currentCell.Flags And 15)
                    If editorKind = 6 Then
                        editorKind = _columnInfos(_currentCell.Column).Kind2
                    End If
                    Select Case editorKind
                        Case 0, 5, 6, 9, 10
                            cellText = GetTextEditor().Text
                            ' _isRefreshingRows is True only while the rows are resized and the
                            ' editor re-activated, and is cleared before the saved text is
                            ' restored.
                            _isRefreshingRows = True
                            ResizeRows(Rows + 1)
                            ActivateEditor()
                            _isRefreshingRows = False
                            GetTextEditor().Text = cellText
                            GetTextEditor().SetSelectionStart(Len(cellText))
                        Case 1
                            ' Kind 1 coming straight from Flags uses the column model. Kind 1
                            ' reached through the column's Kind2 looks up that column's combo
                            ' instead. If there is none, the method returns with _isEditingRow
                            ' already True and _needsRedraw left unchanged.
                            If (_currentCell.Flags And 15) = 1 Then
                                combo = GetColumnModel()
                            Else
                                combo = FindComboEditor(_currentCell.Column)
                                If combo Is Nothing Then
                                    Return
                                End If
                            End If
                            cellText = combo.Text
                            _isRefreshingRows = True
                            ResizeRows(Rows + 1)
                            ActivateEditor()
                            _isRefreshingRows = False
                            combo.Text = cellText
                            combo.SetSelectionStart(Len(cellText))
                        Case 2
                            ' The formula editor restores only the formula text and sets no caret.
                            cellText = _currentCell.Formula
                            _isRefreshingRows = True
                            ResizeRows(Rows + 1)
                            ActivateEditor()
                            _isRefreshingRows = False
                            _currentCell.Formula = cellText
                        Case 3, 7, 8
                            cellText = GetCalendarEditor().GetEditorText()
                            ' The calendar editor keeps the caret where it was, whereas the other
                            ' kinds move it to the end of the restored text.
                            selectionStart = GetCalendarEditor().GetEditorSelectionStart()
                            _isRefreshingRows = True
                            ResizeRows(Rows + 1)
                            ActivateEditor()
                            _isRefreshingRows = False
                            GetCalendarEditor().SetEditorText(cellText)
                            GetCalendarEditor().SetEditorSelectionStart(selectionStart)
                        Case 4
                            cellText = GetRowModel().Text
                            _isRefreshingRows = True
                            ResizeRows(Rows + 1)
                            ActivateEditor()
                            _isRefreshingRows = False
                            GetRowModel().Text = cellText
                            GetRowModel().SetSelectionStart(Len(cellText))
                    End Select
                End If
            End If
            ' Reached on every call except the early return for a missing combo, including when a
            ' row edit was already under way.
            _needsRedraw = False
        End Sub

        ''' <summary>
        ''' Resetting _isEditingRow here lets the next BeginEdit raise EditRow again for the new
        ''' row.
        ''' </summary>
        Friend Sub SetEnteredRow(ByVal newRow As Integer)
            If _enteredRow <> newRow Then
                _isEditingRow = False
                _needsRedraw = True
                _enteredRow = newRow
                RaiseEvent EnterRow(Me, New EnterRowEventArgs(newRow))
            End If
        End Sub

        Friend Sub RaiseOwnerDrawCell(ByVal e As OwnerDrawCellEventArgs)
            RaiseEvent OwnerDrawCell(Me, e)
        End Sub

        ''' <summary>
        ''' Repeated percent values are dropped. A value above 100 is stored but not raised, so
        ''' after 101 a later call with 101 stays silent, while 100 would be raised again.
        ''' </summary>
        Friend Sub RaisePercentComplete(ByVal message As String, ByVal percent As Integer)
            If percent <> _percentComplete Then
                _percentComplete = percent
                If percent <= 100 Then
                    RaiseEvent PercentComplete(Me, New PercentCompleteEventArgs(message, percent))
                End If
            End If
        End Sub

        Friend Sub RaisePrintPage(ByVal e As PrintPageEventArgs)
            RaiseEvent PrintPage(Me, e)
        End Sub

        ''' <summary>
        ''' RowColChange is raised before the data source is moved. A data row maps to
        ''' CurrencyManager position newRow - _layout.MinColumn: with MinColumn 1, row 5 becomes
        ''' position 4.
        ''' </summary>
        Friend Sub SetActiveCell(ByVal newRow As Integer, ByVal newCol As Integer)
            Dim oldCount As Integer
            If _activeRow <> newRow OrElse _activeCol <> newCol Then
                _activeRow = newRow
                _activeCol = newCol
                RaiseEvent RowColChange(Me, New RowColChangeEventArgs(newRow, newCol))
                If Not HasNoDataSource Then
                    If newRow - _layout.MinColumn >= 0 AndAlso newRow - _layout.MinColumn < _currencyManager.Count Then
                        ' The position is set only when it differs, so re-activating the same row
                        ' triggers no change of current record.
                        If newRow <> _currencyManager.Position + _layout.MinColumn Then
                            Try
                                _currencyManager.Position = newRow - _layout.MinColumn
                            Catch ex As Exception
                                ' If moving fails, the pending edit is cancelled and the same
                                ' position is tried again before the data source is refreshed.
                                ' DataError then decides whether the original exception is thrown
                                ' again.
                                _currencyManager.CancelCurrentEdit()
                                _currencyManager.Position = newRow - _layout.MinColumn
                                _currencyManager.Refresh()
                                Redraw()
                                Dim errorArgs As New DataErrorEventArgs(ex, False)
                                RaiseEvent DataError(Me, errorArgs)
                                If errorArgs.ThrowException Then
                                    Throw ex
                                End If
                            End Try
                        End If
                    ElseIf newRow = _layout.MaxColumn AndAlso CanAddRows AndAlso Not _layout.IsReadOnly AndAlso Not _rowInfos(_layout.MaxColumn).Locked Then
                        _isAddingRow = True
                        Try
                            oldCount = _currencyManager.Count
                            _currencyManager.AddNew()
                            ' If AddNew did not raise the count, the add is cancelled and the rows
                            ' are recomputed. With Count 10, MinColumn 1 and CanAddRows, that
                            ' gives 12 rows.
                            If _currencyManager.Count <= oldCount Then
                                _currencyManager.CancelCurrentEdit()
                                ResizeRows(_currencyManager.Count + _layout.MinColumn + Rendering.GridHelpers.ChooseInt(CanAddRows, 1, 0))
                            End If
                        Catch ex As Exception
                            ' An unchanged count after an exception gets the same rollback plus
                            ' Refresh. Otherwise the new item exists, so the position moves to it
                            ' and the rows are sized without the extra row: Count 11 with
                            ' MinColumn 1 gives 12.
                            If oldCount = _currencyManager.Count Then
                                _currencyManager.CancelCurrentEdit()
                                _currencyManager.Refresh()
                                ResizeRows(_currencyManager.Count + _layout.MinColumn + Rendering.GridHelpers.ChooseInt(CanAddRows, 1, 0))
                            Else
                                _currencyManager.Position = newRow - _layout.MinColumn
                                ResizeRows(_currencyManager.Count + _layout.MinColumn)
                            End If
                            Dim errorArgs As New DataErrorEventArgs(ex, False)
                            RaiseEvent DataError(Me, errorArgs)
                            If errorArgs.ThrowException Then
                                Throw ex
                            End If
                        Finally
                            ' The flag is cleared and the grid redrawn even when the exception is
                            ' rethrown.
                            _isAddingRow = False
                            Redraw()
                        End Try
                    End If
                    ' Set whenever the cell changes on a bound grid, whether or not the position
                    ' moved.
                    _needsRedraw = True
                End If
            End If
        End Sub

#End Region

#Region "Sorting"

        ''' <summary>
        ''' Returns False when no sort takes place. On an unbound grid the sort is refused if a
        ''' merged range reaches into the sortable band or any chart exists. Otherwise the last used
        ''' cell is found by scanning for nonzero handles, and the sort type comes from the column:
        ''' Kind2 3 or 8 gives 1, FormatKind 6 gives 2, anything else gives 0. With a data source,
        ''' sortType and lastUsedRow keep their default of zero.
        ''' </summary>
        Friend Function SortColumn(ByVal sortCol As Integer, ByVal order As SortEnum) As Boolean
            Dim i As Integer
            Dim lastUsedCol As Integer
            Dim lastUsedRow As Integer
            Dim sortType As Short
            If HasNoDataSource Then
                ' A merged range is rejected when its start or end is at most MaxColumn -
                ' _fixedCount and its start or end is at least MinColumn + FrozenRowCount.
                For i = UBound(_mergedRanges, 1) To 0 Step -1
                    If _mergedRanges(i).MinCol <= _layout.MaxColumn - _fixedCount OrElse _mergedRanges(i).EndColumn <= _layout.MaxColumn - _fixedCount Then
                        If _mergedRanges(i).MinCol >= _layout.MinColumn + FrozenRowCount OrElse _mergedRanges(i).EndColumn >= _layout.MinColumn + FrozenRowCount Then
                            Return False
                        End If
                    End If
                Next
                If _charts.Count > 0 Then
                    Return False
                End If
                Dim rowIndex As Integer
                ' The first index runs over MinRow to MaxRow and the second over MinColumn to
                ' MaxColumn - _fixedCount. lastUsedCol records the highest first index holding a
                ' handle and lastUsedRow the highest second index.
                For i = _layout.MinRow To _layout.MaxRow
                    For rowIndex = _layout.MinColumn To _layout.MaxColumn - _fixedCount
                        If _cellHandles(i, rowIndex).ToInt64() > 0L Then
                            If i > lastUsedCol Then
                                lastUsedCol = i
                            End If
                            If rowIndex > lastUsedRow Then
                                lastUsedRow = rowIndex
                            End If
                        End If
                    Next
                Next
                ' There is nothing to sort if no handle lies past MinColumn on the second index,
                ' or if no handle was found at all.
                If lastUsedRow <= _layout.MinColumn OrElse lastUsedCol < _layout.MinRow Then
                    Return False
                End If
                If _columnInfos(sortCol).Kind2 = 3 OrElse _columnInfos(sortCol).Kind2 = 8 Then
                    sortType = 1
                ElseIf _columnInfos(sortCol).FormatKind = 6 Then
                    sortType = 2
                Else
                    sortType = 0
                End If
            End If
            If order = SortEnum.Ascending Then
                SortRows(sortCol, sortType, _layout.MinColumn, lastUsedRow, True)
            Else
                SortRows(sortCol, sortType, _layout.MinColumn, lastUsedRow, False)
            End If
            ' _isLocked is True only while RefreshLayout runs after the reorder.
            _isLocked = True
            RefreshLayout()
            _isLocked = False
            Return True
        End Function

        ''' <summary>
        ''' Works only on an unbound grid. It reorders the block from row1 to row2 on the second
        ''' index and col1 to col2 on the first, keyed on the display text of sortCol. Copies read
        ''' from a cloned snapshot, so a handle moved earlier is never read from its new place.
        ''' </summary>
        Friend Sub SortRows(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal sortCol As Integer, ByVal sortType As SortTypeEnum, ByVal order As SortEnum)
            If Not HasNoDataSource Then
                Return
            End If
            ' A negative sortCol does nothing, and so does a sortCol past MaxRow or a block of a
            ' single cell.
            If sortCol >= 0 Then
                If sortCol > _layout.MaxRow Then
                    Return
                End If
                If row1 = row2 AndAlso col1 = col2 Then
                    Return
                End If
                Dim savedCells As IntPtr(,)
                Dim colIndex As Integer
                Dim i As Integer
                Dim groupStart As Integer
                Dim sourceRow As Integer
                Dim j As Integer
                Dim lists As SortedList()
                Dim previousKey As String
                Dim currentKey As String
                Dim cellText As String = ""
                lists = New SortedList(1) {}
                ' Any merged range overlapping the block aborts the sort before editing is ended
                ' or anything is copied.
                For i = 0 To UBound(_mergedRanges, 1)
                    If _mergedRanges(i).EndColumn >= row1 AndAlso _mergedRanges(i).MinCol <= row2 AndAlso _mergedRanges(i).EndRow >= col1 AndAlso _mergedRanges(i).MinRow <= col2 Then
                        Return
                    End If
                Next
                EndEditing()
                savedCells = CType(_cellHandles.Clone(), IntPtr(,))
                ' Text keys use one list. Date and Numeric put convertible values into lists(0)
                ' with a typed comparer and the rest into lists(1) as text.
                Select Case sortType
                    Case SortTypeEnum.Text
                        lists(0) = New SortedList(New ComparisonHelpers.VisualBasicComparer(0))
                    Case SortTypeEnum.Date
                        lists(0) = New SortedList(New ComparisonHelpers.VisualBasicComparer(1))
                        lists(1) = New SortedList(New ComparisonHelpers.VisualBasicComparer(0))
                    Case SortTypeEnum.Numeric
                        lists(0) = New SortedList(New ComparisonHelpers.VisualBasicComparer(2))
                        lists(1) = New SortedList(New ComparisonHelpers.VisualBasicComparer(0))
                End Select
                For i = row1 To row2
                    GetCellDisplayText(i, sortCol, cellText)
                    Select Case sortType
                        Case SortTypeEnum.Text
                            lists(0).Add(cellText, i)
                        Case SortTypeEnum.Date
                            If Not IsDate(cellText) Then
                                lists(1).Add(cellText, i)
                            Else
                                lists(0).Add(CDate(cellText), i)
                            End If
                        Case SortTypeEnum.Numeric
                            If Not IsNumeric(cellText) Then
                                lists(1).Add(cellText, i)
                            Else
                                ' The thousands separator is removed before CDbl; with "," as the
                                ' separator, "1,234.5" becomes 1234.5.
                                lists(0).Add(CDbl(Replace(cellText, Rendering.GridHelpers.ThousandsSeparator, "")), i)
                            End If
                    End Select
                Next
                ' Within each list, runs of adjacent keys whose string forms are equal go to
                ' ReverseSortedRange along with a flag that is True for ascending order. The loop
                ' closes a run only when the key changes, so the final run is handled after it,
                ' when j equals Count. For example, keys a, a, b pass the run 0 to 1.
                For i = 0 To 1
                    If lists(i) IsNot Nothing AndAlso lists(i).Count > 1 Then
                        groupStart = 0
                        j = 0
                        previousKey = CStr(lists(i).GetKey(j))
                        For j = 1 To lists(i).Count - 1
                            currentKey = CStr(lists(i).GetKey(j))
                            If currentKey <> previousKey Then
                                If j > groupStart + 1 Then
                                    ReverseSortedRange(lists(i), groupStart, j - 1, Rendering.GridHelpers.ChooseBool(order = SortEnum.Ascending, True, False))
                                End If
                                groupStart = j
                                previousKey = currentKey
                            End If
                        Next
                        If j > groupStart + 1 Then
                            ReverseSortedRange(lists(i), groupStart, j - 1, Rendering.GridHelpers.ChooseBool(order = SortEnum.Ascending, True, False))
                        End If
                    End If
                Next
                ' Ascending order places the non-convertible entries (lists(1)) first, then the
                ' typed values. For Numeric, "10", "abc", "2" become "abc", 2, 10.
                If order = SortEnum.Ascending Then
                    j = row1
                    If lists(1) IsNot Nothing Then
                        For i = 0 To lists(1).Count - 1
                            sourceRow = CInt(lists(1).GetByIndex(i))
                            For colIndex = col1 To col2
                                _cellHandles(colIndex, j) = savedCells(colIndex, sourceRow)
                            Next
                            j += 1
                        Next
                        lists(1).Clear()
                    End If
                    If lists(0) IsNot Nothing Then
                        For i = 0 To lists(0).Count - 1
                            sourceRow = CInt(lists(0).GetByIndex(i))
                            For colIndex = col1 To col2
                                _cellHandles(colIndex, j) = savedCells(colIndex, sourceRow)
                            Next
                            j += 1
                        Next
                        lists(0).Clear()
                    End If
                Else
                    ' Descending order walks both lists backwards with typed values first, so the
                    ' same example becomes 10, 2, "abc".
                    j = row1
                    If lists(0) IsNot Nothing Then
                        For i = lists(0).Count - 1 To 0 Step -1
                            sourceRow = CInt(lists(0).GetByIndex(i))
                            For colIndex = col1 To col2
                                _cellHandles(colIndex, j) = savedCells(colIndex, sourceRow)
                            Next
                            j += 1
                        Next
                        lists(0).Clear()
                    End If
                    If lists(1) IsNot Nothing Then
                        For i = lists(1).Count - 1 To 0 Step -1
                            sourceRow = CInt(lists(1).GetByIndex(i))
                            For colIndex = col1 To col2
                                _cellHandles(colIndex, j) = savedCells(colIndex, sourceRow)
                            Next
                            j += 1
                        Next
                        lists(1).Clear()
                    End If
                End If
                savedCells = Nothing
                Redraw()
            End If
        End Sub

#End Region

#Region "Layout and navigation"

        ''' <summary>
        ''' Loads the stored CellInfo for one cell, then hands it to ResetCell.
        ''' </summary>
        Friend Sub ResetRange(ByVal cellRow As Integer, ByVal cellCol As Integer)
            Dim cell As CellInfo = Nothing
            LoadCellData(cellRow, cellCol, cell, False, True)
            ResetCell(cell)
        End Sub

        ''' <summary>
        ''' Does nothing before the grid is ready or while no buffer DC exists. The scroll layout is
        ''' updated before the offsets and edges are rebuilt from it, and the redraw comes last.
        ''' </summary>
        Friend Sub RefreshLayout()
            If _isReady Then
                If _bufferDc = 0 Then
                    Return
                End If
                UpdateScrollLayout()
                BuildLayoutOffsets()
                SaveLayoutEdges()
                Redraw()
            End If
        End Sub

        ''' <summary>
        ''' Returns False if either leave event is cancelled. A LeaveCell handler may redirect the
        ''' target through NewRow and NewCol, and the LeaveRow check uses that redirected row. With
        ''' raiseEvents False, no events are raised and no editor is opened.
        ''' </summary>
        Friend Function TryMoveCell(ByVal newRow As Integer, ByVal newCol As Integer, ByVal raiseEvents As Boolean) As Boolean
            Dim targetCol As Integer
            Dim targetRow As Integer = newRow
            targetCol = newCol
            ' What was typed in the open editor is stored first, so LeaveCell sees it in the cell.
            CommitEditor()
            If raiseEvents Then
                ' Moving to the cell that is already current raises neither leave event.
                If newRow <> _currentCell.Row OrElse newCol <> _currentCell.Column Then
                    If LeaveCellEvent IsNot Nothing Then
                        Dim leaveCellArgs As New LeaveCellEventArgs(_currentCell.Row, _currentCell.Column, _currentCell.Formula, newRow, newCol, False)
                        RaiseEvent LeaveCell(Me, leaveCellArgs)
                        If leaveCellArgs.Cancel Then
                            Return False
                        End If
                        targetRow = leaveCellArgs.NewRow
                        targetCol = leaveCellArgs.NewCol
                    End If
                    If targetRow <> _currentCell.Row Then
                        If LeaveRowEvent IsNot Nothing Then
                            Dim leaveRowArgs As New LeaveRowEventArgs(_currentCell.Row, False)
                            RaiseEvent LeaveRow(Me, leaveRowArgs)
                            If leaveRowArgs.Cancel Then
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            EndEditing()
            _selectedRow = targetRow
            _selectedCol = targetCol
            ScrollToCell(targetRow, targetCol)
            ' The active range starts as the single target cell and is widened to any merge
            ' covering it; the selection then equals it.
            SetRange(_layout.ActiveRange, targetRow, targetCol, targetRow, targetCol)
            ExpandToMerges(_layout.ActiveRange)
            _layout.SelectionRange = _layout.ActiveRange
            If targetRow >= _layout.MinColumn AndAlso targetCol >= _layout.MinRow Then
                ' Selection mode 1 stretches the selection from MinRow to MaxRow and records
                ' MinCol and EndColumn in _selection. Mode 2 stretches the other axis. In both
                ' modes the unused pair of _selection is set to -1.
                If _layout.SelectionMode = 1 Then
                    _layout.SelectionRange.MinRow = _layout.MinRow
                    _layout.SelectionRange.EndRow = _layout.MaxRow
                    _selection.MinCol = _layout.ActiveRange.MinCol
                    _selection.EndColumn = _layout.ActiveRange.EndColumn
                    _selection.MinRow = -1
                    _selection.EndRow = -1
                ElseIf _layout.SelectionMode = 2 Then
                    _layout.SelectionRange.MinCol = _layout.MinColumn
                    _layout.SelectionRange.EndColumn = _layout.MaxColumn
                    _selection.MinCol = -1
                    _selection.EndColumn = -1
                    _selection.MinRow = _layout.ActiveRange.MinRow
                    _selection.EndRow = _layout.ActiveRange.EndRow
                End If
            Else
                ' A target before the first data row or column clears all four _selection bounds.
                _selection.MinCol = -1
                _selection.EndColumn = -1
                _selection.MinRow = -1
                _selection.EndRow = -1
            End If
            ' The current cell becomes the top-left of the possibly merged active range rather
            ' than the requested target.
            SetCurrentCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
            Redraw()
            ' As in MoveCell: EnterRow, then RowColChange and the data source position; they come
            ' before the editor here, as a bound list moves the grid again when it ends its edit.
            SetEnteredRow(_layout.ActiveRange.MinCol)
            SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
            If raiseEvents Then
                ActivateEditor()
            End If
            Return True
        End Function

        ''' <summary>
        ''' (row1, col1) to (row2, col2) is the requested selection and (cellRow, cellCol) the cell
        ''' to activate. That cell is first widened to its merge, so the target is the merge's
        ''' top-left. If LeaveCell redirects the target, the selection collapses to that single
        ''' cell.
        ''' </summary>
        Friend Sub MoveCell(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal cellRow As Integer, ByVal cellCol As Integer)
            Dim targetCol As Integer
            Dim targetRow As Integer
            Dim startCol As Integer
            Dim startRow As Integer
            Dim endCol As Integer
            Dim endRow As Integer
            Dim activeRange As CellRange
            activeRange.MinCol = cellRow
            activeRange.EndColumn = cellRow
            activeRange.MinRow = cellCol
            activeRange.EndRow = cellCol
            ExpandToMerges(activeRange)
            startRow = row1
            startCol = col1
            endRow = row2
            endCol = col2
            targetRow = activeRange.MinCol
            targetCol = activeRange.MinRow
            CommitEditor()
            If targetRow <> _currentCell.Row OrElse targetCol <> _currentCell.Column Then
                If LeaveCellEvent IsNot Nothing Then
                    Dim leaveCellArgs As New LeaveCellEventArgs(_currentCell.Row, _currentCell.Column, _currentCell.Formula, targetRow, targetCol, False)
                    RaiseEvent LeaveCell(Me, leaveCellArgs)
                    If leaveCellArgs.Cancel Then
                        Return
                    End If
                    targetRow = leaveCellArgs.NewRow
                    targetCol = leaveCellArgs.NewCol
                End If
                If targetRow <> activeRange.MinCol OrElse targetCol <> activeRange.MinRow Then
                    startRow = targetRow
                    startCol = targetCol
                    endRow = targetRow
                    endCol = targetCol
                End If
                If targetRow <> _currentCell.Row Then
                    If LeaveRowEvent IsNot Nothing Then
                        Dim leaveRowArgs As New LeaveRowEventArgs(_currentCell.Row, False)
                        RaiseEvent LeaveRow(Me, leaveRowArgs)
                        If leaveRowArgs.Cancel Then
                            Return
                        End If
                    End If
                End If
            End If
            ' A target before both the first data row and column selects everything when
            ' multi-select is on and is ignored otherwise. _selection then spans from 0 to both
            ' maxima.
            If startRow < _layout.MinColumn AndAlso startCol < _layout.MinRow Then
                If Not _isMultiSelect Then
                    Return
                End If
                startRow = _layout.MinColumn
                endRow = _layout.MaxColumn
                startCol = _layout.MinRow
                endCol = _layout.MaxRow
                _selection.MinCol = 0
                _selection.EndColumn = _layout.MaxColumn
                _selection.MinRow = 0
                _selection.EndRow = _layout.MaxRow
            Else
                ' A target before the first data row, or selection mode 2, spans MinColumn to
                ' MaxColumn. Without multi-select the _selection end collapses to the start.
                If startRow < _layout.MinColumn OrElse _layout.SelectionMode = 2 Then
                    startRow = _layout.MinColumn
                    endRow = _layout.MaxColumn
                    _selection.MinCol = -1
                    _selection.EndColumn = -1
                    _selection.MinRow = startCol
                    If _isMultiSelect Then
                        _selection.EndRow = endCol
                    Else
                        _selection.EndRow = startCol
                    End If
                ElseIf Not _isMultiSelect Then
                    endRow = startRow
                End If
                ' The same widening applies on the other axis for a target before the first data
                ' column or selection mode 1.
                If startCol < _layout.MinRow OrElse _layout.SelectionMode = 1 Then
                    startCol = _layout.MinRow
                    endCol = _layout.MaxRow
                    _selection.MinCol = startRow
                    If _isMultiSelect Then
                        _selection.EndColumn = endRow
                    Else
                        _selection.EndColumn = startRow
                    End If
                    _selection.MinRow = -1
                    _selection.EndRow = -1
                ElseIf Not _isMultiSelect Then
                    endCol = startCol
                End If
            End If
            ' The active cell and the selection are both widened to merges before the current cell
            ' is taken from the active range.
            SetRange(_layout.ActiveRange, targetRow, targetCol, targetRow, targetCol)
            ExpandToMerges(_layout.ActiveRange)
            SetRange(_layout.SelectionRange, startRow, startCol, endRow, endCol)
            ExpandToMerges(_layout.SelectionRange)
            _selectedRow = _layout.ActiveRange.MinCol
            _selectedCol = _layout.ActiveRange.MinRow
            ScrollToCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
            Redraw()
            EndEditing()
            SetCurrentCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
            Redraw()
            ' The editor opens only when no drag selection is in progress and the selection
            ' exactly equals the active range, for example a single cell or one merged block.
            If Not _layout.IsSelecting AndAlso _layout.ActiveRange.MinCol = _layout.SelectionRange.MinCol AndAlso _layout.ActiveRange.EndColumn = _layout.SelectionRange.EndColumn AndAlso _layout.ActiveRange.MinRow = _layout.SelectionRange.MinRow AndAlso _layout.ActiveRange.EndRow = _layout.SelectionRange.EndRow Then
                ActivateEditor()
            End If
            ' Unlike TryMoveCell, EnterRow and RowColChange come after the editor is activated
            ' here.
            SetEnteredRow(_layout.ActiveRange.MinCol)
            SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
        End Sub

#End Region

    End Class

End Namespace
