' Computes the on-screen pixel layout of a grid control and the rectangle that highlights a
' dragged selection, and compacts the font and style tables that cells index into.
' BuildLayoutOffsets fills position arrays for the fixed leading rows and columns, the scrollable
' block and the trailing rows pinned to the bottom. ComputeSelectionRange reads those arrays and
' rebuilds them first if they are missing or sized for other freeze counts.
' RemoveUnusedFontsAndStyles rewrites the index pair at the start of each cell's native memory
' block through RtlMoveMemory, then reloads the current cell.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Math
Imports Rendering
Imports NativeInterop

Namespace SelraVex
	Partial Public Class Grid
		Inherits UserControl

		''' <summary>
		''' ComputeSelectionRange stops early while this is a resize mode and the matching split
		''' index has reached the fixed area.
		''' </summary>
		Dim _clickedRange As ClickedRangeEnum
		''' <summary>
		''' Set to -2 on all four sides whenever no part of the selection can be shown.
		''' </summary>
		Dim _highlightRange As NativeMethods.Rect

		''' <summary>
		''' ComputeSelectionRange clears these when that edge of the highlight is cut off by
		''' scrolling or clamped to the scroll area.
		''' </summary>
		Dim _hasLeftBorder As Boolean
		Dim _hasRightBorder As Boolean
		Dim _hasTopBorder As Boolean
		Dim _hasBottomBorder As Boolean

		''' <summary>
		''' Snapshot of _totalWidth and _totalHeight, copied by SaveLayoutEdges.
		''' </summary>
		Dim TotalWidth As Integer
		Dim TotalHeight As Integer
		Dim _totalWidth As Integer
		Dim _totalHeight As Integer

		''' <summary>
		''' Combined width of the columns before the frozen columns, as summed by
		''' BuildLayoutOffsets.
		''' </summary>
		Dim FixedColumnsWidth As Integer
		''' <summary>
		''' Combined height of the rows before the frozen rows.
		''' </summary>
		Dim _scrollOffsetY As Integer
		''' <summary>
		''' Only its sign is used here: zero collapses ScrollAreaStart, ScrollAreaTop and the
		''' scrollable loop bounds to 0.
		''' </summary>
		Dim _hiddenRowCount As Integer
		''' <summary>
		''' Bottom pixel of the scrollable row block, clamped to the space above the bottom margin.
		''' </summary>
		Dim _lastVisibleRowPos As Integer
		Dim RowSplitIndex As Integer

		Dim ColumnSplitIndex As Integer

		Dim FrozenRowPositions() As Integer
		Dim FrozenColumnPositions() As Integer
		''' <summary>
		''' Top pixel of each row pinned to the bottom; index 0 is the highest of them.
		''' </summary>
		Dim TrailingRowPositions() As Integer

		'used for Int16 array <-> IntPtr copying
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination As IntPtr, ByVal source() As Int16, ByVal length As Integer)
		End Sub
		''' <summary>
		''' Overloads of the same kernel32 copy; length is always a byte count, not an element
		''' count.
		''' </summary>
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination() As Int16, ByVal source As IntPtr, ByVal length As Integer)
		End Sub
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination As IntPtr, ByRef source As Byte, ByVal length As Integer)
		End Sub
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination As IntPtr, ByVal source() As Byte, ByVal length As Integer)
		End Sub
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination As IntPtr, ByRef source As Int16, ByVal length As Integer)
		End Sub

		''' <summary>
		''' Each nonzero cached handle goes to CloseThemeData; any exception is swallowed, so this
		''' never throws to the caller.
		''' </summary>
		Private Sub ReleaseNativeHandles()
			Try
				If Not GridHelpers.CachedBitmapHandle.Equals(IntPtr.Zero) Then
					NativeMethods.CloseThemeData(GridHelpers.CachedBitmapHandle)
				End If
				If Not GridHelpers.CachedDeviceHandle.Equals(IntPtr.Zero) Then
					NativeMethods.CloseThemeData(GridHelpers.CachedDeviceHandle)
				End If
				If Not GridHelpers.CachedFontHandle.Equals(IntPtr.Zero) Then
					NativeMethods.CloseThemeData(GridHelpers.CachedFontHandle)
				End If
				If Not GridHelpers.CachedBrushHandle.Equals(IntPtr.Zero) Then
					NativeMethods.CloseThemeData(GridHelpers.CachedBrushHandle)
				End If
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Drops font and style entries that no cell references and renumbers the rest, so
		''' each cell's stored indices stay valid. Entry 0 is always kept.
		''' </summary>
		Private Sub RemoveUnusedFontsAndStyles()
			Dim i, keptIndex, col As Integer
			Dim blockPtr As IntPtr
			Dim fontUsed(), styleUsed() As Boolean
			Dim blockIndices(1) As Int16
			Dim newFontIndex() As Int16
			Dim newStyleIndex() As Int16
			Dim cell As New CellInfo

			' Both flag and map arrays span the whole table, so any stored index up to UBound can
			' be looked up.
			ReDim fontUsed(UBound(_fontTable))
			ReDim newFontIndex(UBound(_fontTable))
			ReDim styleUsed(UBound(_styleTable))
			ReDim newStyleIndex(UBound(_styleTable))

			'mark all used style entries
			For i = 0 To _layout.MaxColumn
				' A cell is visited only when its block handle is positive; empty cells mark
				' nothing.
				For col = 0 To _layout.MaxRow
					If _cellHandles(col, i).ToInt64 > 0 Then
						LoadCellData(i, col, cell, True, True)
						fontUsed(cell.FontIndex) = True
						styleUsed(cell.StyleIndex) = True
					End If
				Next
			Next

			' Renumbering example: fontUsed = T,F,T,T gives newFontIndex = 0,0,1,2 and
			' LastFontIndex = 2. Unused slots map to 0, but no cell refers to them.
			fontUsed(0) = True
			_layout.LastFontIndex = 0
			For i = 1 To UBound(_fontTable)
				If fontUsed(i) Then
					_layout.LastFontIndex += 1
					newFontIndex(i) = _layout.LastFontIndex
				End If
			Next
			styleUsed(0) = True
			_layout.LastStyleIndex = 0
			For i = 1 To UBound(_styleTable)
				If styleUsed(i) Then
					_layout.LastStyleIndex += 1
					newStyleIndex(i) = _layout.LastStyleIndex
				End If
			Next

			For i = 0 To _layout.MaxColumn
				For col = 0 To _layout.MaxRow
					If _cellHandles(col, i).ToInt64 > 0 Then
						blockPtr = _cellHandles(col, i)
						' The first 4 bytes of each cell's block are two Int16 values: the
						' style index, then the font index. The 4 is a byte count.
						RtlMoveMemory(blockIndices, blockPtr, 4)
						' Indices are read, remapped and written back, so a block that refers to
						' entry 3 in the example now refers to entry 2.
						blockIndices(0) = newStyleIndex(blockIndices(0))
						blockIndices(1) = newFontIndex(blockIndices(1))
						RtlMoveMemory(blockPtr, blockIndices, 4)
					End If
				Next
			Next

			' Compaction in place works because keptIndex never exceeds i, so each source entry is read
			' before it can be overwritten.
			If _layout.LastFontIndex <> UBound(_fontTable) Then
				keptIndex = 0
				For i = 1 To UBound(_fontTable)
					If fontUsed(i) = True Then
						keptIndex += 1
						' Only these three fields move into the lower slot; other fields of
						' _fontTable(keptIndex) are left as they were.
						With _fontTable(keptIndex)
							.FontStyleBits = _fontTable(i).FontStyleBits
							.FontSize = _fontTable(i).FontSize
							.FontName = _fontTable(i).FontName
						End With
					End If
				Next
				ReDim Preserve _fontTable(keptIndex)
			End If
			' With the example, slots 2 and 3 move to 1 and 2, and the table is cut to three
			' entries.
			fontUsed = Nothing
			newFontIndex = Nothing

			If _layout.LastStyleIndex <> UBound(_styleTable) Then
				keptIndex = 0
				For i = 1 To UBound(_styleTable)
					If styleUsed(i) = True Then
						keptIndex += 1
						_styleTable(keptIndex) = _styleTable(i)
					End If
				Next
				ReDim Preserve _styleTable(keptIndex)
			End If
			styleUsed = Nothing
			newStyleIndex = Nothing

			' The current cell's cached copy still holds the old indices, so it must be reloaded
			' after the renumbering.
			LoadCellData(_currentCell.Row, _currentCell.Column, _currentCell, False, True)
		End Sub

		Private Sub ComputeSelectionRange()
			Dim rectLeft, rectRight, rectTop, rectBottom, leftCol, rightCol, topRow, bottomRow As Integer

			' Runs only during a drag; otherwise _highlightRange keeps its previous value.
			If Not _isDragging Then Exit Sub

			If (_clickedRange = ClickedRangeEnum.ResizeColumn) AndAlso (ColumnSplitIndex >= _layout.MinRow) Then
				Exit Sub
			End If
			If (_clickedRange = ClickedRangeEnum.ResizeRow) AndAlso (RowSplitIndex >= _layout.MinColumn) Then
				Exit Sub
			End If

			' An empty grid has nothing to highlight.
			If _layout.MaxRow < _layout.MinRow OrElse _layout.MaxColumn < _layout.MinColumn Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			' The selection's MinCol/EndColumn pair gives the row bounds here and MinRow/EndRow
			' the column bounds. Both pairs are ordered so that top is not below bottom and left
			' is not right of right.
			If _layout.SelectionRange.MinCol < _layout.SelectionRange.EndColumn Then
				topRow = _layout.SelectionRange.MinCol : bottomRow = _layout.SelectionRange.EndColumn
			Else
				topRow = _layout.SelectionRange.EndColumn : bottomRow = _layout.SelectionRange.MinCol
			End If

			If _layout.SelectionRange.MinRow < _layout.SelectionRange.EndRow Then
				leftCol = _layout.SelectionRange.MinRow : rightCol = _layout.SelectionRange.EndRow
			Else
				leftCol = _layout.SelectionRange.EndRow : rightCol = _layout.SelectionRange.MinRow
			End If

			' A selection lying wholly inside the leading rows or columns gets no highlight.
			If bottomRow < _layout.MinColumn OrElse rightCol < _layout.MinRow Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then BuildLayoutOffsets()
			If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			' The arrays are rebuilt when their bounds no longer match the current freeze counts,
			' so the index lookups below stay in range.
			If (UBound(FrozenRowPositions) <> Max(_layout.MinColumn + FrozenRowCount - 1, 0)) OrElse (UBound(FrozenColumnPositions) <> Max(_layout.MinRow + FrozenColumnCount - 1, 0)) Then
				BuildLayoutOffsets()
			End If

			' The left edge takes one of three cases: a fixed column gives its stored position, a
			' column scrolled out of view clamps to the start of the scroll area, and a visible
			' column reads its 1-based scrollable offset. A selection starting past the last
			' visible column has nothing to show.
			If leftCol < _layout.MinRow + FrozenColumnCount Then
				rectLeft = FrozenColumnPositions(leftCol) - 1
			ElseIf leftCol < FirstScrollableColumn Then
				If rightCol < FirstScrollableColumn Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				rectLeft = ScrollAreaStart + _borderWidth - 1
				_hasLeftBorder = False
			Else
				If leftCol > FirstScrollableColumn + ScrollableColumnCount - 1 Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				' Example: FirstScrollableColumn = 5 and leftCol = 7 read
				' ScrollableColumnOffsets(3), one pixel left of the cell.
				rectLeft = ScrollableColumnOffsets(leftCol - FirstScrollableColumn + 1) - 1
			End If

			If rightCol < _layout.MinRow + FrozenColumnCount Then
				rectRight = FrozenColumnPositions(rightCol) + GetColumnWidth(rightCol) - 1
			ElseIf rightCol < FirstScrollableColumn Then
				rectRight = ScrollAreaStart + _borderWidth - 1
				_hasRightBorder = False
			ElseIf rightCol > FirstScrollableColumn + ScrollableColumnCount - 1 Then
				' A right edge past the visible columns clamps to the far side of the last built
				' column.
				rectRight = ScrollableColumnOffsets(ScrollableColumnCount) + GetColumnWidth(ScrollableColumnCount + FirstScrollableColumn - 1)
			Else
				rectRight = ScrollableColumnOffsets(rightCol - FirstScrollableColumn + 1) + GetColumnWidth(rightCol) - 1
			End If

			' Rows add a fourth case, the trailing rows pinned to the bottom. Example: MaxColumn =
			' 20 and FrozenTailCount = 2 make rows 19 and 20 trailing, and row 19 reads
			' TrailingRowPositions(0).
			If topRow < _layout.MinColumn + FrozenRowCount Then
				rectTop = FrozenRowPositions(topRow) - 1
			ElseIf topRow < _scrollRowStart Then
				If bottomRow < _scrollRowStart Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				rectTop = ScrollAreaTop + _borderWidth - 1
				_hasTopBorder = False
			ElseIf topRow <= _scrollRowStart + _scrollRowCount - 1 Then
				rectTop = ScrollableRowOffsets(topRow - _scrollRowStart + 1) - 1
			ElseIf topRow > _layout.MaxColumn - FrozenTailCount Then
				rectTop = TrailingRowPositions(topRow - (_layout.MaxColumn - FrozenTailCount + 1)) - 1
			Else
				' The top lies in rows scrolled below the view. If the bottom does too, nothing
				' shows; otherwise the highlight starts just above the trailing rows.
				If bottomRow <= _layout.MaxColumn - FrozenTailCount Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				rectTop = Me.ClientSize.Height - _borderWidth - _bottomMargin - 1
			End If

			If (bottomRow < _layout.MinColumn + FrozenRowCount) Then
				rectBottom = FrozenRowPositions(bottomRow) + GetRowHeight(bottomRow) - 1
			ElseIf bottomRow < _scrollRowStart Then
				rectBottom = ScrollAreaTop + _borderWidth - 1
				_hasBottomBorder = False
			ElseIf bottomRow <= _scrollRowStart + _scrollRowCount - 1 Then
				rectBottom = ScrollableRowOffsets(bottomRow - _scrollRowStart + 1) + GetRowHeight(bottomRow) - 1
				' A partly visible last row is clipped to the client height less the border and a
				' ChooseInt term keyed on whether FrozenTailCount is zero.
				If (rectBottom > Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1) Then
					rectBottom = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
				End If
			ElseIf bottomRow > _layout.MaxColumn - FrozenTailCount Then
				rectBottom = TrailingRowPositions(bottomRow - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(bottomRow) - 1
			Else
				rectBottom = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
				_hasBottomBorder = False
			End If

			NativeMethods.SetRect(_highlightRange, rectLeft, rectTop, rectRight, rectBottom)
		End Sub

		''' <summary>
		''' Call after BuildLayoutOffsets so the snapshot holds the latest totals.
		''' </summary>
		Private Sub SaveLayoutEdges()
			TotalWidth = _totalWidth
			TotalHeight = _totalHeight
		End Sub

		Private Sub BuildLayoutOffsets()
			Dim i, TmpSum As Integer
			' Each array keeps at least one element, even when its count is zero.
			ReDim FrozenRowPositions(Max(_layout.MinColumn + FrozenRowCount - 1, 0))
			ReDim FrozenColumnPositions(Max(_layout.MinRow + FrozenColumnCount - 1, 0))
			ReDim TrailingRowPositions(Max(FrozenTailCount - 1, 0))

			ReDim ScrollableRowOffsets(0)
			ReDim ScrollableColumnOffsets(0)

			TmpSum = 0
			'Calculate relative Top coordinates for frozen rows
			'they do not depend of the first visible row
			For i = 0 To _layout.MinColumn - 1
				FrozenRowPositions(i) = TmpSum + _borderWidth
				TmpSum += GetRowHeight(i)
			Next

			'remember the positions of the freeze line, too
			_scrollOffsetY = TmpSum 'On-screen Bottom coordinate for the freeze area
			For i = _layout.MinColumn To _layout.MinColumn + FrozenRowCount - 1
				FrozenRowPositions(i) = TmpSum + _borderWidth
				TmpSum += GetRowHeight(i)
			Next
			' Multiplying by Sign(_hiddenRowCount) makes this 0 when _hiddenRowCount is 0.
			ScrollAreaTop = TmpSum * Sign(_hiddenRowCount) 'On-screen Top coordinate for the first non-prefix row
			_totalHeight = ScrollAreaTop + _borderWidth

			TmpSum = 0
			'Calculate relative Left coordinates for frozen columns
			'they do not depend of the first visible column
			For i = 0 To _layout.MinRow - 1
				FrozenColumnPositions(i) = TmpSum + _borderWidth
				TmpSum += GetColumnWidth(i)
			Next

			'remember the positions of the freeze line, too
			FixedColumnsWidth = TmpSum 'On-screen Right coordinate for the freeze area
			For i = _layout.MinRow To _layout.MinRow + FrozenColumnCount - 1
				FrozenColumnPositions(i) = TmpSum + _borderWidth
				TmpSum += GetColumnWidth(i)
			Next
			ScrollAreaStart = TmpSum * Sign(_hiddenRowCount) 'On-screen Left coordinate for the first non-prefix column
			_totalWidth = ScrollAreaStart + _borderWidth

			' The bottom margin is the horizontal scrollbar's height, when one is shown, plus the
			' heights of all trailing rows.
			TmpSum = GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)

			If FrozenTailCount > 0 Then
				For i = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
					TmpSum += GetRowHeight(i)
				Next
			End If
			_bottomMargin = TmpSum

			'Calculate on-screen Top coordinates of the scrollable rows
			TmpSum = ScrollAreaTop
			_scrollRowCount = 0
			' ScrollableRowOffsets is 1-based and grows one row at a time. It stops at the first
			' row whose bottom reaches the usable height, so the last entry may be only partly
			' visible.
			If _scrollRowStart >= _layout.MinColumn + FrozenRowCount Then
				For i = _scrollRowStart To (_layout.MaxColumn - FrozenTailCount) * Sign(_hiddenRowCount)
					_scrollRowCount = i - _scrollRowStart + 1
					ReDim Preserve ScrollableRowOffsets(_scrollRowCount)
					ScrollableRowOffsets(_scrollRowCount) = TmpSum + _borderWidth
					TmpSum += GetRowHeight(i)
					_totalHeight = TmpSum + _borderWidth
					If TmpSum >= Me.ClientSize.Height - 2 * _borderWidth - _bottomMargin Then Exit For
				Next
			End If
			' Example: client height 200, border 1 and margin 20 give a limit of 178. With
			' 20-pixel rows from ScrollAreaTop 40, seven rows end at 180 and the bottom clamps to
			' 179.
			If TmpSum > Me.ClientSize.Height - 2 * _borderWidth - _bottomMargin Then
				_lastVisibleRowPos = Me.ClientRectangle.Height - _borderWidth - _bottomMargin
			Else
				_lastVisibleRowPos = _totalHeight
			End If

			If FrozenTailCount > 0 Then
				TmpSum = GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
				' Trailing rows are stacked upward from the scrollbar. Example: height 300, border
				' 1, scrollbar 17, two 20-pixel rows: the last row gets top 262 at index 1 and the
				' one above gets 242 at index 0.
				For i = FrozenTailCount * Sign(_hiddenRowCount) To 1 Step -1
					TmpSum += GetRowHeight(_layout.MaxColumn - (FrozenTailCount - i))
					TrailingRowPositions(i - 1) = Me.ClientSize.Height - _borderWidth - TmpSum
				Next i
				' With trailing rows, the total height always reaches the area just above the
				' scrollbar.
				_totalHeight = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
			End If

			'Calculate on-screen Left coordinates of the scrollable columns
			TmpSum = ScrollAreaStart
			ScrollableColumnCount = 0
			' Columns follow the same rule as rows, limited by the client width less both borders,
			' with no trailing block.
			For i = FirstScrollableColumn To _layout.MaxRow * Sign(_hiddenRowCount)
				ScrollableColumnCount = i - FirstScrollableColumn + 1
				ReDim Preserve ScrollableColumnOffsets(ScrollableColumnCount)
				ScrollableColumnOffsets(ScrollableColumnCount) = TmpSum + _borderWidth
				TmpSum += GetColumnWidth(i)
				_totalWidth = TmpSum + _borderWidth
				If TmpSum >= Me.ClientSize.Width - 2 * _borderWidth Then Exit For
			Next
		End Sub
	End Class
End Namespace
