' Removes a contiguous block of lines from the grid and renumbers everything after it.
' DeleteColumnsCore orders the bounds and shrinks _layout.MaxRow. It then updates, in turn, each
' structure indexed along that axis: editor controls, vertical page breaks, charts, merged ranges,
' column infos and the _cellHandles table, freeing heap blocks for removed cells. Only after that
' does it rebuild the active cell and selection, recompute FirstScrollableColumn and the
' horizontal scroll value, and refresh. DeleteColumns itself forwards to DeleteRows.
Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl
	Private _layout As GridLayout
	Private _selection As CellRange
	Private _cellHeap As IntPtr
	Private _isEditingRow As Boolean
	Private HasVerticalScroll As Boolean
	Private _borderWidth As Integer
	Private FirstScrollableColumn As Integer
	Private FrozenColumnCount As Integer
	''' <summary>
	''' The first index runs along the axis bounded by _layout.MaxRow and the second from 0 to
	''' _layout.MaxColumn; DeleteColumnsCore frees and shifts entries along the first index.
	''' </summary>
	Private _cellHandles As IntPtr(,)
	Private _columnInfos As ColumnInfo()
	Private _mergedRanges As CellRange()
	Private _vPageBreaks As VPageBreaks
	'holds all the chart objects
	Private _charts As Collection
	
	
	Friend Sub DeleteColumnsCore(ByVal firstCol As Integer, ByVal lastCol As Integer)
		' Starts as an empty array, so each ReDim Preserve keptRanges(counter) below grows it by
		' exactly one kept merge.
		Dim keptRanges() As CellRange = New CellRange(-1) {}
		
		Dim lowCol As Integer
		Dim highCol As Integer
		Dim colIndex As Integer
		Dim oldColCount As Integer
		Dim index As Integer
		Dim availableWidth As Integer
		Dim deleteCount As Integer
		Dim scrollValue As Integer
		Dim counter As Integer
		Dim savedHandles(,) As IntPtr
		Dim rowIndex As Integer
		Dim gridChart As Chart
		Dim newEndCol As Integer
		Dim cell As CellInfo
		
		' Both bounds must lie in 1.._layout.MaxRow; if either does not, the sub returns before
		' anything changes.
		If firstCol > _layout.MaxRow Or firstCol < 1 Then Exit Sub
		If lastCol > _layout.MaxRow Or lastCol < 1 Then Exit Sub
		
		' Editing is ended before any index moves, so the editor never points at a shifted or
		' removed cell.
		Call EndEditing()
		' The two bounds may come in either order; lowCol is always the lower and highCol the upper. For
		' example, firstCol=5 and lastCol=3 give lowCol=3, highCol=5 and deleteCount=3.
		If firstCol < lastCol Then
			lowCol = firstCol
			highCol = lastCol
		Else
			lowCol = lastCol
			highCol = firstCol
		End If
		
		' The old bound is kept because MaxRow is reduced next, and the column-info shift below
		' needs to know whether the block reached the old end.
		oldColCount = _layout.MaxRow
		deleteCount = highCol - lowCol + 1
		_layout.MaxRow = _layout.MaxRow - deleteCount
		
		' From here on, any runtime error is cleared and execution resumes at the following
		' statement, so a failing step does not stop the rest of the update.
		On Error GoTo L1
		' Walks backwards because RemoveCellControl can take a control out of Me.Controls, which
		' would shift the indexes still to be visited.
		For index = Me.Controls.Count - 1 To 0 Step -1
			If Me.Controls(index).GetType Is GetColumnModel.GetType Then
				'delete controls
				counter = CType(Me.Controls(index), Global.SelraVex.Controls.ComboEditor).Col
				If counter >= lowCol And counter <= highCol Then
					Call RemoveCellControl(CType(Me.Controls(index), Global.SelraVex.Controls.ComboEditor), False)
				Else
					If counter > highCol Then CType(Me.Controls(index), Global.SelraVex.Controls.ComboEditor).Col = counter - deleteCount
				End If
			End If
		Next 
		
		'delete breaks
		For index = _vPageBreaks.Count() To 1 Step -1
			If _vPageBreaks.Item(index).Location > highCol Then
				_vPageBreaks.Item(index).Location = _vPageBreaks.Item(index).Location - (highCol - lowCol + 1)
			ElseIf (_vPageBreaks.Item(index).Location >= lowCol And _vPageBreaks.Item(index).Location <= highCol) Then 
				_vPageBreaks.Remove(index)
			End If
		Next 
		
		' Delete charts
		For index = _charts.Count() To 1 Step -1
			gridChart = CType(_charts.Item(index), Chart)
			If gridChart.Col >= lowCol And gridChart.Col <= highCol Then
				_charts.Remove(index)
			ElseIf gridChart.Col > highCol Then 
				gridChart.Col = gridChart.Col - (highCol - lowCol + 1)
			End If
		Next 
		
		counter = 0
		' Merges starting inside the block are dropped and their handles cleared. Merges after the
		' block move up by deleteCount. Merges overlapping the block are cut at the block.
		For index = 0 To UBound(_mergedRanges)
			If _mergedRanges(index).MinRow >= lowCol And _mergedRanges(index).MinRow <= highCol Then
				' The block at the merge's anchor cell is freed once, and every handle the merge
				' covers is then zeroed, so the clear-handles loop below does not free the same
				' block again.
				_cellHandles(_mergedRanges(index).MinRow, _mergedRanges(index).MinCol) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(_mergedRanges(index).MinRow, _mergedRanges(index).MinCol))
				For rowIndex = _mergedRanges(index).MinCol To _mergedRanges(index).EndColumn
					For colIndex = _mergedRanges(index).MinRow To _mergedRanges(index).EndRow
						_cellHandles(colIndex, rowIndex) = IntPtr.Zero
					Next colIndex
				Next rowIndex
				
			Else
				If _mergedRanges(index).EndRow < lowCol Then
					ReDim Preserve keptRanges(counter)
					keptRanges(counter) = _mergedRanges(index)
					counter = counter + 1
				Else
					If _mergedRanges(index).MinRow > highCol Then
						ReDim Preserve keptRanges(counter)
						With keptRanges(counter)
							.MinCol = _mergedRanges(index).MinCol
							.EndColumn = _mergedRanges(index).EndColumn
							.MinRow = _mergedRanges(index).MinRow - deleteCount
							.EndRow = _mergedRanges(index).EndRow - deleteCount
						End With
						counter = counter + 1
					Else
						' For example, MinRow=2, MaxRow=6, lowCol=4 and highCol=8 give newEndCol=1, which is clamped
						' to 3, so the range is kept as 2..3.
						newEndCol = _mergedRanges(index).EndRow - deleteCount
						If newEndCol < lowCol - 1 Then newEndCol = lowCol - 1
						' The cut range is kept only if it still covers more than one cell; a
						' merge left as a single cell is dropped and its anchor cell is reloaded
						' with the &H80 bit cleared from Flags.
						If newEndCol > _mergedRanges(index).MinRow Or (newEndCol = _mergedRanges(index).MinRow And _mergedRanges(index).EndColumn > _mergedRanges(index).MinCol) Then
							ReDim Preserve keptRanges(counter)
							With keptRanges(counter)
								.MinCol = _mergedRanges(index).MinCol
								.EndColumn = _mergedRanges(index).EndColumn
								.MinRow = _mergedRanges(index).MinRow
								.EndRow = newEndCol
							End With
							counter = counter + 1
						Else
							Call LoadCellData(_mergedRanges(index).MinCol, _mergedRanges(index).MinRow, cell, False, True)
							cell.Flags = cell.Flags And Not (&H80)
							Call StoreCell(cell, False)
						End If
					End If
				End If
			End If
		Next 
		
		' _mergedRanges ends up as a copy of the kept ranges; when none are kept it is left
		' holding one default-valued element.
		If counter > 0 Then
			ReDim _mergedRanges(counter - 1)
			_mergedRanges = CType(keptRanges.Clone(), CellRange())
			keptRanges = Nothing
		Else
			ReDim _mergedRanges(0)
		End If
		
		'move column properties
		If highCol < oldColCount Then
			For index = lowCol To _layout.MaxRow
				_columnInfos(index) = _columnInfos(index + deleteCount)
			Next index
		End If
		
		ReDim Preserve _columnInfos(_layout.MaxRow)
		
		'clear handles
		For index = lowCol To highCol
			' Only positive handles are freed; merge handles already zeroed above are skipped.
			For counter = 0 To _layout.MaxColumn
				If _cellHandles(index, counter).ToInt64 > 0 Then
					_cellHandles(index, counter) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(index, counter))
				End If
			Next counter
		Next index
		
		' Lines before lowCol keep their index; lines after highCol move up by deleteCount.
		savedHandles = CType(_cellHandles.Clone(), IntPtr(,))
		ReDim _cellHandles(_layout.MaxRow, UBound(_cellHandles, 2))
		For index = 0 To lowCol - 1
			For counter = 0 To _layout.MaxColumn
				_cellHandles(index, counter) = savedHandles(index, counter)
			Next counter
		Next index
		
		For index = lowCol To _layout.MaxRow
			For counter = 0 To _layout.MaxColumn
				_cellHandles(index, counter) = savedHandles(index + deleteCount, counter)
			Next counter
		Next index
		savedHandles = Nothing
		
		
		Call SetRange(_selection, -1, -1, -1, -1)
		' An active cell inside the block moves to lowCol, one after it moves up by deleteCount, and the result
		' is clamped to MaxRow.
		If _layout.ActiveRange.MinRow >= lowCol Then
			If _layout.ActiveRange.MinRow >= lowCol And _layout.ActiveRange.MinRow <= highCol Then
				_layout.ActiveRange.MinRow = lowCol
			Else
				_layout.ActiveRange.MinRow = _layout.ActiveRange.MinRow - deleteCount
			End If
		End If
		If _layout.ActiveRange.MinRow > _layout.MaxRow Then _layout.ActiveRange.MinRow = _layout.MaxRow
		' The active range is collapsed to one cell and then grown by ExpandToMerges, so it covers
		' whole merged areas after the shift.
		_layout.ActiveRange.EndRow = _layout.ActiveRange.MinRow
		_layout.ActiveRange.EndColumn = _layout.ActiveRange.MinCol
		Call ExpandToMerges(_layout.ActiveRange)
		_layout.SelectionRange = _layout.ActiveRange
		' In selection mode 2 the selection spans MinColumn..MaxColumn on the other axis, and
		' _selection records only the active range's lines.
		If _layout.SelectionMode = 2 Then
			_layout.SelectionRange.MinCol = _layout.MinColumn
			_layout.SelectionRange.EndColumn = _layout.MaxColumn
			_selection.MinCol = -1
			_selection.EndColumn = -1
			_selection.MinRow = _layout.ActiveRange.MinRow
			_selection.EndRow = _layout.ActiveRange.EndRow
		End If
		Call SetCurrentCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
		' MinRow and FrozenColumnCount are clamped so that the frozen lines never reach past the
		' lines that remain.
		If _layout.MinRow > _layout.MaxRow + 1 Then _layout.MinRow = _layout.MaxRow + 1
		If FrozenColumnCount > _layout.MaxRow + 1 - _layout.MinRow Then FrozenColumnCount = _layout.MaxRow + 1 - _layout.MinRow
		' Width left for scrolling: the client width minus both borders and the ChooseInt term for
		' the vertical scroll bar, and then minus every line before MinRow+FrozenColumnCount.
		availableWidth = Me.ClientSize.Width - _borderWidth * 2 - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar.Width, 0)
		For index = 0 To _layout.MinRow + FrozenColumnCount - 1
			availableWidth = availableWidth - GetColumnWidth(index)
		Next index
		counter = 0
		' Adds line extents from the end until they exceed availableWidth; index+1 is then the first line from
		' which the tail fits. FirstScrollableColumn is only ever lowered here.
		For index = _layout.MaxRow To _layout.MinRow + FrozenColumnCount Step -1
			counter = counter + GetColumnWidth(index)
			If counter > availableWidth Then
				index = index + 1
				Exit For
			End If
		Next index
		' If the loop ends without overflowing, index is MinRow+FrozenColumnCount-1 and the whole
		' tail fits. If the last line alone overflows, index is MaxRow+1 and is clamped to MaxRow.
		' For example, widths 40, 40, 40 from the end with availableWidth 100 overflow at
		' MaxRow-2, giving MaxRow-1.
		If _layout.MaxRow = _layout.MinRow - 1 Then
			FirstScrollableColumn = _layout.MinRow
		ElseIf index = _layout.MinRow + FrozenColumnCount - 1 Then 
			FirstScrollableColumn = _layout.MinRow + FrozenColumnCount
		Else
			If index > _layout.MaxRow Then
				FirstScrollableColumn = _layout.MaxRow
			ElseIf index < FirstScrollableColumn Then 
				FirstScrollableColumn = index
			End If
		End If
		
		' The scroll value counts lines past the frozen block; it is applied only when it lies
		' inside the scroll bar's Minimum..Maximum, so an out-of-range value never reaches Value.
		scrollValue = FirstScrollableColumn - _layout.MinRow - FrozenColumnCount
		If scrollValue >= GetHorizontalScrollBar.Minimum And scrollValue <= GetHorizontalScrollBar.Maximum Then GetHorizontalScrollBar.Value = scrollValue
		' The layout is refreshed before the entered row and active cell are set, so both are
		' applied to the shrunken grid.
		Call RefreshLayout()
		Call SetEnteredRow(_layout.ActiveRange.MinCol)
		Call SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
		_isEditingRow = False
		Exit Sub
L1:
		Err.Clear()
		Resume Next
	End Sub
	
	Friend Sub DeleteColumns(ByVal firstRow As Integer, ByVal lastRow As Integer)
		' Hands both bounds to DeleteRows with True as the third argument and does not call
		' DeleteColumnsCore itself.
		Call DeleteRows(firstRow, lastRow, True)
	End Sub
End Class
End Namespace
