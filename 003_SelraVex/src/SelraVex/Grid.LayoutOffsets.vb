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

		Dim _clickedRange As ClickedRangeEnum
		Dim _highlightRange As NativeMethods.Rect

		Dim _hasLeftBorder As Boolean
		Dim _hasRightBorder As Boolean
		Dim _hasTopBorder As Boolean
		Dim _hasBottomBorder As Boolean

		Dim TotalWidth As Integer
		Dim TotalHeight As Integer
		Dim _totalWidth As Integer
		Dim _totalHeight As Integer

		Dim FixedColumnsWidth As Integer
		Dim _scrollOffsetY As Integer
		Dim _hiddenRowCount As Integer
		Dim _lastVisibleRowPos As Integer
		Dim RowSplitIndex As Integer

		Dim ColumnSplitIndex As Integer

		Dim FrozenRowPositions() As Integer
		Dim FrozenColumnPositions() As Integer
		Dim TrailingRowPositions() As Integer

		'used for Int16 array <-> IntPtr copying
		<DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
		<SuppressUnmanagedCodeSecurity>
		Private Shared Sub RtlMoveMemory(ByVal destination As IntPtr, ByVal source() As Int16, ByVal length As Integer)
		End Sub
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
		Private Sub RemoveHiddenCells()
			Dim i, x, StartColumn As Integer
			Dim lpPtr As IntPtr
			Dim UsedColumn(), UsedRow() As Boolean
			Dim ColumnSwitch(1) As Int16
			Dim NewColumnIndex() As Int16
			Dim NewRowIndex() As Int16
			Dim celli As New CellInfo

			' One flag and one new index per existing entry, so any index a cell holds is in range
			' here.
			ReDim UsedColumn(UBound(_fontTable))
			ReDim NewColumnIndex(UBound(_fontTable))
			ReDim UsedRow(UBound(ColumnHeaders))
			ReDim NewRowIndex(UBound(ColumnHeaders))

			'mark all used style entries
			For i = 0 To _layout.MaxColumn
				For StartColumn = 0 To _layout.MaxRow
					' Only cells with a positive handle own native data; the others have no
					' indices to count or rewrite.
					If _cellHandles(StartColumn, i).ToInt64 > 0 Then
						LoadCellData(i, StartColumn, celli, True, True)
						UsedColumn(celli.FontIndex) = True
						UsedRow(celli.StyleIndex) = True
					End If
				Next
			Next

			' Entry 0 is always kept and stays 0, so cells pointing at it keep the same index.
			UsedColumn(0) = True
			_layout.ComboCount = 0
			' Used entries are numbered densely from 1. Example: with entries 1 to 4 and only 1, 3
			' and 4 used, they map 1→1, 3→2, 4→3. Unused entries map to 0.
			For i = 1 To UBound(_fontTable)
				If UsedColumn(i) Then
					_layout.ComboCount += 1
					NewColumnIndex(i) = _layout.ComboCount
				End If
			Next
			UsedRow(0) = True
			_layout.TextBlockCount = 0
			For i = 1 To UBound(ColumnHeaders)
				If UsedRow(i) Then
					_layout.TextBlockCount += 1
					NewRowIndex(i) = _layout.TextBlockCount
				End If
			Next

			For i = 0 To _layout.MaxColumn
				For StartColumn = 0 To _layout.MaxRow
					If _cellHandles(StartColumn, i).ToInt64 > 0 Then
						lpPtr = _cellHandles(StartColumn, i)
						' The first 4 bytes of each cell's block are two Int16 values: the
						' style index, then the font index. The 4 is a byte count.
						RtlMoveMemory(ColumnSwitch, lpPtr, 4)
						ColumnSwitch(0) = NewRowIndex(ColumnSwitch(0))
						ColumnSwitch(1) = NewColumnIndex(ColumnSwitch(1))
						RtlMoveMemory(lpPtr, ColumnSwitch, 4)
					End If
				Next
			Next

			' Compaction in place works because x never exceeds i, so each source entry is read
			' before it can be overwritten.
			If _layout.ComboCount <> UBound(_fontTable) Then
				x = 0
				For i = 1 To UBound(_fontTable)
					If UsedColumn(i) = True Then
						x += 1
						' Only these three fields move into the lower slot; other fields of
						' _fontTable(x) are left as they were.
						With _fontTable(x)
							.ComboColumn = _fontTable(i).ComboColumn
							.ComboRow = _fontTable(i).ComboRow
							.ComboItemsText = _fontTable(i).ComboItemsText
						End With
					End If
				Next
				ReDim Preserve _fontTable(x)
			End If
			UsedColumn = Nothing
			NewColumnIndex = Nothing

			If _layout.TextBlockCount <> UBound(ColumnHeaders) Then
				x = 0
				For i = 1 To UBound(ColumnHeaders)
					If UsedRow(i) = True Then
						x += 1
						ColumnHeaders(x) = ColumnHeaders(i)
					End If
				Next
				ReDim Preserve ColumnHeaders(x)
			End If
			UsedRow = Nothing
			NewRowIndex = Nothing

			' The current cell's cached indices changed above, so it is loaded again from its
			' native data.
			LoadCellData(_currentCell.Row, _currentCell.Column, _currentCell, False, True)
		End Sub

		''' <summary>
		''' Sets _highlightRange to the selection's on-screen rectangle. The value (-2, -2, -2, -2)
		''' means nothing is shown. Edges start one pixel early to take in the cell border line.
		''' </summary>
		Private Sub ComputeSelectionRange()
			Dim Col1, Col2, Row1, Row2, TopRow, BottomRow, LeftCol, RightCol As Integer

			If Not _isDragging Then Exit Sub

			' While a column or row is being resized past the split, the previous rectangle is
			' kept.
			If (_clickedRange = ClickedRangeEnum.ResizeColumn) AndAlso (ColumnSplitIndex >= _layout.MinRow) Then
				Exit Sub
			End If
			If (_clickedRange = ClickedRangeEnum.ResizeRow) AndAlso (RowSplitIndex >= _layout.MinColumn) Then
				Exit Sub
			End If

			If _layout.MaxRow < _layout.MinRow OrElse _layout.MaxColumn < _layout.MinColumn Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			If _layout.SelectionRange.MinCol < _layout.SelectionRange.EndColumn Then
				LeftCol = _layout.SelectionRange.MinCol : RightCol = _layout.SelectionRange.EndColumn
			Else
				LeftCol = _layout.SelectionRange.EndColumn : RightCol = _layout.SelectionRange.MinCol
			End If

			If _layout.SelectionRange.MinRow < _layout.SelectionRange.EndRow Then
				TopRow = _layout.SelectionRange.MinRow : BottomRow = _layout.SelectionRange.EndRow
			Else
				TopRow = _layout.SelectionRange.EndRow : BottomRow = _layout.SelectionRange.MinRow
			End If

			If RightCol < _layout.MinColumn OrElse BottomRow < _layout.MinRow Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then BuildLayoutOffsets()
			If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then
				NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
				Exit Sub
			End If

			' The frozen arrays are rebuilt when their bounds no longer match the frozen counts,
			' using the same Max(..., 0) sizing as BuildLayoutOffsets.
			If (UBound(FrozenRowPositions) <> Max(_layout.MinColumn + FrozenRowCount - 1, 0)) OrElse (UBound(FrozenColumnPositions) <> Max(_layout.MinRow + FrozenColumnCount - 1, 0)) Then
				BuildLayoutOffsets()
			End If

			If TopRow < _layout.MinRow + FrozenColumnCount Then
				Col1 = FrozenColumnPositions(TopRow) - 1
			ElseIf TopRow < FirstScrollableColumn Then
				' If the selection lies entirely in the part scrolled out of view, nothing is
				' drawn. If it only starts there, it is cut at the scroll area edge and loses its
				' leading border.
				If BottomRow < FirstScrollableColumn Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				Col1 = ScrollAreaStart + _borderWidth - 1
				_hasLeftBorder = False
			Else
				If TopRow > FirstScrollableColumn + ScrollableColumnCount - 1 Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				Col1 = ScrollableColumnOffsets(TopRow - FirstScrollableColumn + 1) - 1
			End If

			If BottomRow < _layout.MinRow + FrozenColumnCount Then
				Col2 = FrozenColumnPositions(BottomRow) + GetColumnWidth(BottomRow) - 1
			ElseIf BottomRow < FirstScrollableColumn Then
				Col2 = ScrollAreaStart + _borderWidth - 1
				_hasRightBorder = False
			ElseIf BottomRow > FirstScrollableColumn + ScrollableColumnCount - 1 Then
				' A selection that runs past the last on-screen scrollable column is clipped to
				' that column's right edge.
				Col2 = ScrollableColumnOffsets(ScrollableColumnCount) + GetColumnWidth(ScrollableColumnCount + FirstScrollableColumn - 1)
			Else
				Col2 = ScrollableColumnOffsets(BottomRow - FirstScrollableColumn + 1) + GetColumnWidth(BottomRow) - 1
			End If

			If LeftCol < _layout.MinColumn + FrozenRowCount Then
				Row1 = FrozenRowPositions(LeftCol) - 1
			ElseIf LeftCol < _scrollRowStart Then
				If RightCol < _scrollRowStart Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				Row1 = TrailingWidth + _borderWidth - 1
				_hasTopBorder = False
			ElseIf LeftCol <= _scrollRowStart + _scrollRowCount - 1 Then
				Row1 = ScrollableRowOffsets(LeftCol - _scrollRowStart + 1) - 1
			ElseIf LeftCol > _layout.MaxColumn - FrozenTailCount Then
				Row1 = TrailingRowPositions(LeftCol - (_layout.MaxColumn - FrozenTailCount + 1)) - 1
			Else
				If RightCol <= _layout.MaxColumn - FrozenTailCount Then
					NativeMethods.SetRect(_highlightRange, -2, -2, -2, -2)
					Exit Sub
				End If

				Row1 = Me.ClientSize.Height - _borderWidth - _bottomMargin - 1
			End If

			If (RightCol < _layout.MinColumn + FrozenRowCount) Then
				Row2 = FrozenRowPositions(RightCol) + GetRowHeight(RightCol) - 1
			ElseIf RightCol < _scrollRowStart Then
				Row2 = TrailingWidth + _borderWidth - 1
				_hasBottomBorder = False
			ElseIf RightCol <= _scrollRowStart + _scrollRowCount - 1 Then
				Row2 = ScrollableRowOffsets(RightCol - _scrollRowStart + 1) + GetRowHeight(RightCol) - 1
				' The bottom edge is clamped so it never overlaps the trailing rows and scrollbar
				' held in _bottomMargin.
				If (Row2 > Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1) Then
					Row2 = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
				End If
			ElseIf RightCol > _layout.MaxColumn - FrozenTailCount Then
				Row2 = TrailingRowPositions(RightCol - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(RightCol) - 1
			Else
				Row2 = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
				_hasBottomBorder = False
			End If

			NativeMethods.SetRect(_highlightRange, Col1, Row1, Col2, Row2)
		End Sub

		Private Sub SaveLayoutEdges()
			TotalWidth = _totalWidth
			TotalHeight = _totalHeight
		End Sub

		''' <summary>
		''' Rebuilds the on-screen pixel offsets. Frozen positions are 0-based, but
		''' ScrollableRowOffsets and ScrollableColumnOffsets are 1-based, with slot 0 unused.
		''' </summary>
		Private Sub BuildLayoutOffsets()
			Dim i, TmpSum As Integer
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
			' When _hiddenRowCount is 0, Sign gives 0. This start and the upper bounds of both
			' scroll loops below then become 0.
			TrailingWidth = TmpSum * Sign(_hiddenRowCount) 'On-screen Top coordinate for the first non-prefix row
			_totalHeight = TrailingWidth + _borderWidth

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

			TmpSum = GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)

			If FrozenTailCount > 0 Then
				For i = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
					TmpSum += GetRowHeight(i)
				Next
			End If
			' _bottomMargin is the scrollbar height, when present, plus the heights of all
			' trailing rows.
			_bottomMargin = TmpSum

			'Calculate on-screen Top coordinates of the scrollable rows
			TmpSum = TrailingWidth
			_scrollRowCount = 0
			If _scrollRowStart >= _layout.MinColumn + FrozenRowCount Then
				For i = _scrollRowStart To (_layout.MaxColumn - FrozenTailCount) * Sign(_hiddenRowCount)
					_scrollRowCount = i - _scrollRowStart + 1
					ReDim Preserve ScrollableRowOffsets(_scrollRowCount)
					ScrollableRowOffsets(_scrollRowCount) = TmpSum + _borderWidth
					TmpSum += GetRowHeight(i)
					_totalHeight = TmpSum + _borderWidth
					' Stops at the first row that reaches the space above the bottom margin. Later
					' rows get no offset, and _scrollRowCount counts only rows that start on
					' screen.
					If TmpSum >= Me.ClientSize.Height - 2 * _borderWidth - _bottomMargin Then Exit For
				Next
			End If
			' When the rows overflow, the last visible edge is clipped to the top of the bottom
			' margin.
			If TmpSum > Me.ClientSize.Height - 2 * _borderWidth - _bottomMargin Then
				_lastVisibleRowPos = Me.ClientRectangle.Height - _borderWidth - _bottomMargin
			Else
				_lastVisibleRowPos = _totalHeight
			End If

			If FrozenTailCount > 0 Then
				TmpSum = GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
				' Trailing rows are stacked upward from the scrollbar. Example: height 300, border
				' 1, scrollbar 17, two rows of 20. The last row gets 300-1-37=262 and the one
				' above it gets 242.
				For i = FrozenTailCount * Sign(_hiddenRowCount) To 1 Step -1
					TmpSum += GetRowHeight(_layout.MaxColumn - (FrozenTailCount - i))
					TrailingRowPositions(i - 1) = Me.ClientSize.Height - _borderWidth - TmpSum
				Next i
				_totalHeight = Me.ClientSize.Height - _borderWidth - GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
			End If

			'Calculate on-screen Left coordinates of the scrollable columns
			TmpSum = ScrollAreaStart
			ScrollableColumnCount = 0
			For i = FirstScrollableColumn To _layout.MaxRow * Sign(_hiddenRowCount)
				ScrollableColumnCount = i - FirstScrollableColumn + 1
				ReDim Preserve ScrollableColumnOffsets(ScrollableColumnCount)
				ScrollableColumnOffsets(ScrollableColumnCount) = TmpSum + _borderWidth
				TmpSum += GetColumnWidth(i)
				_totalWidth = TmpSum + _borderWidth
				' Same rule as for rows: only columns that start inside the client width get an
				' offset.
				If TmpSum >= Me.ClientSize.Width - 2 * _borderWidth Then Exit For
			Next
		End Sub
	End Class
End Namespace
