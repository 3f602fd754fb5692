' Reads per-cell data for the grid and works out where the selection frame is drawn. A cell either
' has no data block, when its handle in _cellHandles is zero or less, or has an unmanaged block.
' The block starts with style, font, three text lengths, a barcode type and flags, followed by
' UTF-16 formula, comment and tag text. LoadCellData decodes the whole block, and the smaller
' readers fetch single parts of it. When the grid is bound, data-row text comes from the
' CurrencyManager list; unbound cells can take their text from the GetCellText event.
' UpdateSelectionRectangle maps the selection onto frozen, scrolled and trailing bands to fill
' _activeRange, then loads the active cell to decide whether an edit overlay is drawn.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports System.Threading.Thread
Imports NativeInterop

Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Fills _activeRange with the frame's pixel rectangle and sets _drawsOverlay. Each _has*Border
	''' flag ends up False for an edge that was clipped at a scroll boundary. A rectangle of -2 on
	''' every side means no frame. In this code, rows are bounded by _layout.MinColumn and MaxColumn
	''' and columns by _layout.MinRow and MaxRow. The selection's MinCol and EndColumn pair gives
	''' rows, and its MinRow and EndRow pair gives columns.
	''' </summary>
	Private Sub UpdateSelectionRectangle()
		If Not _isDragging Then Exit Sub

		' During a column resize at or past index _layout.MinRow, or a row resize at or past
		' _layout.MinColumn, the method returns without touching _activeRange, so the previous
		' frame stays.
		If _clickedRange = ClickedRangeEnum.ResizeColumn AndAlso ColumnSplitIndex >= _layout.MinRow Then
			'just don't draw the rectangle
			Exit Sub
		End If
		If _clickedRange = ClickedRangeEnum.ResizeRow AndAlso RowSplitIndex >= _layout.MinColumn Then
			'just don't draw the rectangle
			Exit Sub
		End If

		Dim cellKind As Byte
		Dim leftCol, rightCol, rectBottom, rectLeft, rectRight, rectTop, topRow, bottomRow As Integer
		Dim xCellData As CellInfo
		xCellData = Nothing

		' A grid with no data rows or columns has nothing to frame.
		If _layout.MaxRow < _layout.MinRow OrElse _layout.MaxColumn < _layout.MinColumn Then
			NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
			Exit Sub
		End If

		' The ends are ordered so that topRow <= bottomRow and leftCol <= rightCol, whichever way
		' the selection was dragged.
		If _layout.SelectionRange.MinCol < _layout.SelectionRange.EndColumn Then
			topRow = _layout.SelectionRange.MinCol
			bottomRow = _layout.SelectionRange.EndColumn
		Else
			topRow = _layout.SelectionRange.EndColumn
			bottomRow = _layout.SelectionRange.MinCol
		End If

		If _layout.SelectionRange.MinRow < _layout.SelectionRange.EndRow Then
			leftCol = _layout.SelectionRange.MinRow
			rightCol = _layout.SelectionRange.EndRow
		Else
			leftCol = _layout.SelectionRange.EndRow
			rightCol = _layout.SelectionRange.MinRow
		End If

		' A selection lying wholly in the header rows or columns gets no frame.
		If bottomRow < _layout.MinColumn OrElse rightCol < _layout.MinRow Then
			NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
			Exit Sub
		End If

		' The position tables are built on demand; if they are still missing after
		' BuildLayoutOffsets, no geometry can be computed.
		If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then
			BuildLayoutOffsets()
		End If
		If FrozenRowPositions Is Nothing OrElse FrozenColumnPositions Is Nothing Then
			NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
			Exit Sub
		End If

		_hasLeftBorder = True
		_hasRightBorder = True
		_hasTopBorder = True
		_hasBottomBorder = True

		' Left edge by band. Frozen columns use their fixed positions. Columns between the frozen
		' part and FirstScrollableColumn are scrolled out to the left, so the frame starts at the
		' scroll area edge with no left border. Visible columns index ScrollableColumnOffsets from
		' 1. Example: FirstScrollableColumn 5 and ScrollableColumnCount 4 show columns 5 to 8, so
		' leftCol 7 reads ScrollableColumnOffsets(3), while leftCol 9 hides the frame.
		If leftCol < _layout.MinRow + FrozenColumnCount Then
			rectLeft = FrozenColumnPositions(leftCol) - 1
		ElseIf leftCol < FirstScrollableColumn Then
			If rightCol < FirstScrollableColumn Then
				NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
				Exit Sub
			End If
			rectLeft = ScrollAreaStart + _borderWidth
			_hasLeftBorder = False
		Else
			If leftCol > FirstScrollableColumn + ScrollableColumnCount - 1 Then
				NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
				Exit Sub
			End If
			rectLeft = ScrollableColumnOffsets(leftCol - FirstScrollableColumn + 1) - 1
		End If

		' A right end past the last visible column is clamped to that column's right edge and
		' keeps its border. A right end among the scrolled-out columns stops at the scroll area
		' start with no right border.
		If rightCol < _layout.MinRow + FrozenColumnCount Then
			rectRight = FrozenColumnPositions(rightCol) + GetColumnWidth(rightCol) - 1
		ElseIf rightCol < FirstScrollableColumn Then
			rectRight = ScrollAreaStart + _borderWidth - 1
			_hasRightBorder = False
		ElseIf rightCol > FirstScrollableColumn + ScrollableColumnCount - 1 Then
			rectRight = ScrollableColumnOffsets(ScrollableColumnCount) + GetColumnWidth(ScrollableColumnCount + FirstScrollableColumn - 1)
		Else
			rectRight = ScrollableColumnOffsets(rightCol - FirstScrollableColumn + 1) + GetColumnWidth(rightCol) - 1
		End If

		' Top edge uses four bands: frozen rows, rows scrolled out above, visible scroll rows, and
		' the last FrozenTailCount rows, which are pinned at the bottom and indexed from zero in
		' TrailingRowPositions. Example: MaxColumn 100 and FrozenTailCount 2 pin rows 99 and 100,
		' so topRow 100 reads TrailingRowPositions(1).
		If topRow < _layout.MinColumn + FrozenRowCount Then
			rectTop = FrozenRowPositions(topRow) - 1
		ElseIf topRow < _scrollRowStart Then
			If bottomRow < _scrollRowStart Then
				NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
				Exit Sub
			End If
			rectTop = ScrollAreaTop + _borderWidth
			_hasTopBorder = False
		ElseIf topRow <= _scrollRowStart + _scrollRowCount - 1 Then
			rectTop = ScrollableRowOffsets(topRow - _scrollRowStart + 1) - 1
		ElseIf topRow > _layout.MaxColumn - FrozenTailCount Then
			rectTop = TrailingRowPositions(topRow - (_layout.MaxColumn - FrozenTailCount + 1)) - 1
		Else
			' A top row lying below the visible rows but before the trailing band is framed only
			' if the selection reaches that band; the frame then starts just above the bottom
			' margin, without a top border.
			If bottomRow <= _layout.MaxColumn - FrozenTailCount Then
				NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
				Exit Sub
			End If
			rectTop = Me.ClientSize.Height - _borderWidth - _bottomMargin - 1
			_hasTopBorder = False
		End If

		If bottomRow < _layout.MinColumn + FrozenRowCount Then
			rectBottom = FrozenRowPositions(bottomRow) + GetRowHeight(bottomRow) - 1
		ElseIf bottomRow < _scrollRowStart Then
			rectBottom = ScrollAreaTop + _borderWidth - 1
			_hasBottomBorder = False
		ElseIf bottomRow <= _scrollRowStart + _scrollRowCount - 1 Then
			rectBottom = ScrollableRowOffsets(bottomRow - _scrollRowStart + 1) + GetRowHeight(bottomRow) - 1
			' A visible bottom row that runs past the client area is clipped to the bottom limit
			' and loses its bottom border. That limit subtracts a ChooseInt value picked by
			' whether FrozenTailCount is zero.
			If rectBottom > Me.ClientSize.Height - _borderWidth - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1 Then
				rectBottom = Me.ClientSize.Height - _borderWidth - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
				_hasBottomBorder = False
			End If
		ElseIf bottomRow > _layout.MaxColumn - FrozenTailCount Then
			rectBottom = TrailingRowPositions(bottomRow - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(bottomRow) - 1
		Else
			rectBottom = Me.ClientSize.Height - _borderWidth - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, -1, _bottomMargin) - 1
			_hasBottomBorder = False
		End If

		' The rectangle and overlay flag are cleared, and ComputeSelectionRange runs, before the
		' active cell is read from _layout.ActiveRange below.
		NativeMethods.SetRect(_activeRange, 0, 0, 0, 0)
		_drawsOverlay = False
		ComputeSelectionRange()

		' The first read passes fDontUseProperty True, so no bound value, pending edit or
		' GetCellText event is consulted. A kind of 6 in the low four flag bits defers to the
		' column's Kind2. Kind 5 triggers a second read that fetches formula text as well.
		LoadCellData(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow, xCellData, True, True)
		cellKind = CByte(xCellData.Flags And 15)
		If cellKind = 6 Then
			cellKind = _columnInfos(xCellData.Column).Kind2
		End If
		If cellKind = 5 Then
			LoadCellData(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow, xCellData, False, True)
		End If

		' In SelectionMode 1 without an inner border, a cell that cannot be edited gets a frame
		' inset by one pixel on the left and top, and no overlay. Such cells have style BoxLeft
		' bit 16 or column Alignment bit 16 set, a locked row, a read-only grid or a non-editable
		' data source. Kind 5 with a non-blank formula, or kind 2, also counts when DirectEdit is
		' off.
		If Not _hasInnerBorder AndAlso _layout.SelectionMode = 1 Then
			If (_styleTable(xCellData.StyleIndex).BoxLeft And 16) <> 0 _
				OrElse (_columnInfos(xCellData.Column).Alignment And 16) <> 0 _
				OrElse _rowInfos(xCellData.Row).Locked _
				OrElse _layout.IsReadOnly _
				OrElse (Not HasNoDataSource AndAlso Not CanEdit) _
				OrElse (cellKind = 5 AndAlso Len(Trim(xCellData.Formula)) <> 0 AndAlso Not _layout.DirectEdit) _
				OrElse (cellKind = 2 AndAlso Not _layout.DirectEdit) Then
				NativeMethods.SetRect(_activeRange, rectLeft + 1, rectTop + 1, rectRight, rectBottom)
				_drawsOverlay = False
				Exit Sub
			End If
		End If

		' The full frame with overlay is drawn when any of these conditions holds; otherwise the
		' frame is hidden.
		If (IsLocked AndAlso _layout.DirectEdit) _
			OrElse _hasInnerBorder _
			OrElse (_layout.DirectEdit AndAlso (_styleTable(xCellData.StyleIndex).BoxLeft And 16) = 0 AndAlso (_columnInfos(xCellData.Column).Alignment And 16) = 0 AndAlso Not _rowInfos(xCellData.Row).Locked AndAlso Not _layout.IsReadOnly) _
			OrElse (_layout.DirectEdit AndAlso _layout.SelectionMode = 0) Then
			NativeMethods.SetRect(_activeRange, rectLeft, rectTop, rectRight, rectBottom)
			_drawsOverlay = True
		Else
			NativeMethods.SetRect(_activeRange, -2, -2, -2, -2)
		End If
	End Sub


	''' <summary>
	''' Gives the header picture box a window region shaped as an arrow. A shaft spans x 3 to 8 down
	''' to y 4, then a head spans x 0 to 11 and narrows to a tip at (5, GripHeight). Passing True to
	''' SetWindowRgn makes the box redraw.
	''' </summary>
	Private Sub ShapeColumnMoveArrow()
		Dim hRgn As Integer
		Dim PointList(6) As NativeMethods.Point2

		PointList(0).X = 3
		PointList(0).Y = 0

		PointList(1).X = 3
		PointList(1).Y = 4

		PointList(2).X = 0
		PointList(2).Y = 4

		PointList(3).X = 5
		PointList(3).Y = GripHeight

		PointList(4).X = 11
		PointList(4).Y = 4

		PointList(5).X = 8
		PointList(5).Y = 4

		PointList(6).X = 8
		PointList(6).Y = 0

		hRgn = NativeMethods.CreatePolygonRgn(PointList, 7, 1)

		NativeMethods.SetWindowRgn(GetHeaderPictureBox().Handle.ToInt32(), hRgn, True)
		NativeMethods.DeleteObject(hRgn)

	End Sub

	''' <summary>
	''' Fills xCellData for one cell and returns False, leaving it untouched, when the coordinates
	''' are out of range. row is stored as Row and indexes the second dimension of _cellHandles.
	''' </summary>
	Private Function LoadCellData(ByVal row As Integer, ByVal col As Integer, ByRef xCellData As CellInfo, Optional ByVal fDontUseProperty As Boolean = False, Optional ByVal FillFormattedValue As Boolean = True) As Boolean
		Dim cellTextArgs As Grid.GetCellTextEventArgs
		Dim tagBytes() As Byte
		Dim commentBytes() As Byte
		Dim ByteArray() As Byte
		Dim DataPtr As IntPtr

		Dim cellLengths(2) As Short
		Dim myUniCodeEncoding As New System.Text.UnicodeEncoding

		' Rows are limited by _layout.MaxColumn and columns by _layout.MaxRow, matching the order
		' of the _cellHandles indexes.
		LoadCellData = False

		If row < 0 Then Exit Function
		If col < 0 Then Exit Function
		If row > _layout.MaxColumn Then Exit Function
		If col > _layout.MaxRow Then Exit Function

		xCellData.Row = row
		xCellData.Column = col

		xCellData.DisplayText = ""

		' With no stored block, the cell gets default values, with Flags 6 so that its kind comes
		' from the column.
		If _cellHandles(col, row).ToInt64() <= 0 Then
			xCellData.Formula = ""
			xCellData.Comment = ""
			xCellData.Tag = ""
			xCellData.FontIndex = 0
			xCellData.StyleIndex = 0
			xCellData.Flags = 6
			xCellData.BarcodeType = 0
			xCellData.HasFormula = False
			xCellData.HasValue = False

			' Unbound grids, rows before _layout.MinColumn and column 0 use a pending edit of this
			' cell if there is one, else the GetCellText event. HasValue becomes True only for an
			' edit or for non-empty event text. With fDontUseProperty True the cell stays blank.
			If Not fDontUseProperty Then
				If HasNoDataSource OrElse xCellData.Row < _layout.MinColumn OrElse xCellData.Column = 0 Then
					If (_currentCell.Row = row AndAlso _currentCell.Column = col) AndAlso _hasPendingEdit Then
						xCellData.Formula = _currentCell.Formula
						xCellData.HasValue = True
					Else
						'get property information
						cellTextArgs = New Grid.GetCellTextEventArgs(xCellData.Row, xCellData.Column, "", False)
						RaiseEvent GetCellText(Me, cellTextArgs)

						If cellTextArgs.Changed Then
							xCellData.Formula = cellTextArgs.Text
							If Len(cellTextArgs.Text) > 0 Then
								xCellData.HasValue = True
							End If
						End If
					End If
				Else
					'retrive value from the collection
					If xCellData.Row > _currencyManager.Count + _layout.MinColumn - 1 Then
						xCellData.Formula = ""
						xCellData.HasValue = False
					ElseIf (_currentCell.Row = row AndAlso _currentCell.Column = col) AndAlso _hasPendingEdit Then
						xCellData.Formula = _currentCell.Formula
						xCellData.HasValue = True
					Else
						Dim o As Object = Nothing
						o = _currencyManager.GetItemProperties()(_columnInfos(xCellData.Column).FieldIndex).GetValue(_currencyManager.List(xCellData.Row - _layout.MinColumn))

						If o Is Nothing Then
							xCellData.Formula = ""
							xCellData.HasValue = False
						Else
							' DBNull leaves the text empty but sets flag bit 16, and the cell
							' still counts as having a value.
							If IsDBNull(o) Then
								xCellData.Formula = ""
								xCellData.Flags = CByte(xCellData.Flags Or 16)
							Else
								Try
									'get a type of the property
									Dim Objtype As Type
									Objtype = _currencyManager.GetItemProperties()(_columnInfos(xCellData.Column).FieldIndex).PropertyType

									' DateTime properties in columns whose Kind2 is 3 use CStr
									' instead of ToString. Any exception while reading the value
									' yields empty text.
									If Objtype Is GetType(DateTime) Then
										If _columnInfos(xCellData.Column).Kind2 = 3 Then
											xCellData.Formula = CStr(o)
										Else
											xCellData.Formula = o.ToString
										End If
									Else
										xCellData.Formula = o.ToString
									End If

								Catch ex As System.Exception
									xCellData.Formula = ""
								End Try
							End If
							xCellData.HasValue = True
						End If
					End If

				End If
			End If
		Else
			' Block layout: StyleIndex (2 bytes), FontIndex (2), three text lengths in bytes (6),
			' BarcodeType (1), Flags (1). Then, from offset 12, the formula, comment and
			' tag as UTF-16. For example, "AB" takes 4 bytes.
			DataPtr = _cellHandles(col, row)
			' The header is read one field at a time, moving DataPtr on by each field's size.
			' cellLengths holds the formula, comment and tag byte counts, in that order.
			MoveMemoryShort(xCellData.StyleIndex, DataPtr, 2)

			DataPtr = OffsetPointer(DataPtr, 2)
			MoveMemoryShort(xCellData.FontIndex, DataPtr, 2)

			DataPtr = OffsetPointer(DataPtr, 2)
			Call RtlMoveMemory(cellLengths, DataPtr, 6)

			DataPtr = OffsetPointer(DataPtr, 6)
			MoveMemoryByte(xCellData.BarcodeType, DataPtr, 1)

			DataPtr = OffsetPointer(DataPtr, 1)
			Call MoveMemoryByte(xCellData.Flags, DataPtr, 1)

			DataPtr = OffsetPointer(DataPtr, 1)

			If cellLengths(2) > 0 Then
				xCellData.HasFormula = True
			Else
				xCellData.HasFormula = False
			End If

			' Bit 16 marks DBNull. In bound mode it is cleared here, so only the bound value read
			' below can set it again.
			If Not HasNoDataSource Then
				xCellData.Flags = CByte(xCellData.Flags And 239)
			End If

			' With fDontUseProperty True, only the header fields are refreshed. Formula, Comment
			' and Tag keep the values xCellData came in with, yet HasValue is still set True.
			If Not fDontUseProperty Then
				' The same source rules apply as for a cell without a block, except that unbound
				' text comes from the stored formula bytes.
				If HasNoDataSource OrElse xCellData.Row < _layout.MinColumn OrElse xCellData.Column = 0 Then
					If (_currentCell.Row = row AndAlso _currentCell.Column = col) AndAlso _hasPendingEdit Then
						xCellData.Formula = _currentCell.Formula
					ElseIf cellLengths(0) > 0 Then
						ReDim ByteArray(cellLengths(0) - 1)
						MoveMemoryBytes(ByteArray, DataPtr, cellLengths(0))
						xCellData.Formula = myUniCodeEncoding.GetString(ByteArray)
					Else
						xCellData.Formula = ""
					End If
				Else
					'retrive value from the collection
					If xCellData.Row > _currencyManager.Count + _layout.MinColumn - 1 Then
						xCellData.Formula = ""
					ElseIf (_currentCell.Row = row AndAlso _currentCell.Column = col) AndAlso _hasPendingEdit Then
						xCellData.Formula = _currentCell.Formula
					Else
						Dim o As Object = Nothing
						o = _currencyManager.GetItemProperties()(_columnInfos(xCellData.Column).FieldIndex).GetValue(_currencyManager.List(xCellData.Row - _layout.MinColumn))

						If o Is Nothing Then
							xCellData.Formula = ""
						ElseIf IsDBNull(o) Then
							xCellData.Formula = ""
							xCellData.Flags = CByte(xCellData.Flags Or 16)
						Else
							Try
								'get a type of the property
								Dim Objtype As Type
								Objtype = _currencyManager.GetItemProperties()(_columnInfos(xCellData.Column).FieldIndex).PropertyType

								If Objtype Is GetType(DateTime) Then
									If _columnInfos(xCellData.Column).Kind2 = 3 Then
										xCellData.Formula = CStr(o)
									Else
										xCellData.Formula = o.ToString
									End If
								Else
									xCellData.Formula = o.ToString
								End If

							Catch ex As System.Exception
								xCellData.Formula = ""
							End Try
						End If
					End If

				End If

				' The pointer moves past the stored formula bytes even when Formula came from
				' elsewhere. Without this, the comment and tag offsets would be wrong.
				DataPtr = OffsetPointer(DataPtr, cellLengths(0))

				If cellLengths(1) > 0 Then
					ReDim commentBytes(cellLengths(1) - 1)

					MoveMemoryBytes(commentBytes, DataPtr, cellLengths(1))
					xCellData.Comment = myUniCodeEncoding.GetString(commentBytes)
				Else
					xCellData.Comment = ""
				End If

				DataPtr = OffsetPointer(DataPtr, cellLengths(1))

				If cellLengths(2) > 0 Then
					ReDim tagBytes(cellLengths(2) - 1)

					MoveMemoryBytes(tagBytes, DataPtr, cellLengths(2))
					xCellData.Tag = myUniCodeEncoding.GetString(tagBytes)
				Else
					xCellData.Tag = ""
				End If

				' In unbound mode, GetCellText may override the stored text unless this cell has a
				' pending edit. The event is raised when flag bit 32 is clear or bit 64 is set,
				' and its text replaces Formula only when Changed is True.
				If HasNoDataSource Then
					If Not ((_currentCell.Row = row AndAlso _currentCell.Column = col) AndAlso _hasPendingEdit) Then
						If ((xCellData.Flags And 32) = 0) OrElse ((xCellData.Flags And 64) <> 0) Then
							cellTextArgs = New Grid.GetCellTextEventArgs(xCellData.Row, xCellData.Column, "", False)
							RaiseEvent GetCellText(Me, cellTextArgs)

							If cellTextArgs.Changed Then
								xCellData.Formula = cellTextArgs.Text
							End If
						End If
					End If
				End If
			End If

			xCellData.HasValue = True
		End If

		' DisplayText is the formatted form of Formula, using the cell's flags; when
		' FillFormattedValue is False it stays empty.
		If FillFormattedValue Then
			xCellData.DisplayText = FormatCellText(xCellData.Row, xCellData.Column, xCellData.Flags, xCellData.Formula)
		End If

		LoadCellData = True
	End Function

	''' <summary>
	''' Reads just the tag without decoding the rest of the cell. The tag follows the formula and
	''' the comment, so a 4-byte formula with no comment puts it at offset 16.
	''' </summary>
	Private Sub ReadCellTag(ByVal row As Integer, ByVal col As Integer, ByRef sText As String)
		Dim ByteArray() As Byte
		Dim myUniCodeEncoding As New System.Text.UnicodeEncoding
		Dim cellLengths(2) As Short

		If _cellHandles(col, row).ToInt64() <= 0 Then
			sText = ""
		Else
			Call RtlMoveMemory(cellLengths, OffsetPointer(_cellHandles(col, row), 4), 6)

			If cellLengths(2) > 0 Then
				ReDim ByteArray(cellLengths(2) - 1)
				Call MoveMemoryBytes(ByteArray, OffsetPointer(_cellHandles(col, row), 12 + cellLengths(0) + cellLengths(1)), cellLengths(2))
				sText = myUniCodeEncoding.GetString(ByteArray)
			Else
				sText = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Reads just the comment, which starts at offset 12 plus the formula byte count. Only the
	''' first two length fields are copied.
	''' </summary>
	Private Sub ReadCellNote(ByVal row As Integer, ByVal col As Integer, ByRef sText As String)
		Dim ByteArray() As Byte
		Dim myUniCodeEncoding As New System.Text.UnicodeEncoding
		Dim cellLengths(1) As Short

		If _cellHandles(col, row).ToInt64() <= 0 Then
			sText = ""
		Else
			Call RtlMoveMemory(cellLengths, OffsetPointer(_cellHandles(col, row), 4), 4)

			If cellLengths(1) > 0 Then
				ReDim ByteArray(cellLengths(1) - 1)
				Call MoveMemoryBytes(ByteArray, OffsetPointer(_cellHandles(col, row), 12 + cellLengths(0)), cellLengths(1))
				sText = myUniCodeEncoding.GetString(ByteArray)
			Else
				sText = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Out-of-range coordinates leave both ByRef values as they were passed in; a cell with no
	''' block gives zero for both.
	''' </summary>
	Private Sub ReadCellStyleAndFont(ByVal row As Integer, ByVal col As Integer, ByRef styleIndex As Short, ByRef fontIndex As Short)

		If row < 0 Then Exit Sub
		If col < 0 Then Exit Sub
		If row > _layout.MaxColumn Then Exit Sub
		If col > _layout.MaxRow Then Exit Sub

		If _cellHandles(col, row).ToInt64() <= 0 Then
			fontIndex = 0
			styleIndex = 0
		Else
			Dim DataPtr As IntPtr = _cellHandles(col, row)
			Call MoveMemoryShort(styleIndex, DataPtr, 2)
			DataPtr = OffsetPointer(DataPtr, 2)
			Call MoveMemoryShort(fontIndex, DataPtr, 2)
		End If

	End Sub

	Private Sub GetCellDisplayText(ByVal row As Integer, ByVal col As Integer, ByRef sText As String)
		Dim cellFlags As Byte
		Dim textLength As Short
		Dim ByteArray() As Byte
		Dim myUniCodeEncoding As New System.Text.UnicodeEncoding

		' Unbound grids, and header rows that have a stored block, format the stored formula bytes
		' with the stored flags. A pending edit on this cell is returned as typed, without
		' formatting.
		If HasNoDataSource OrElse (row < _layout.MinColumn AndAlso _cellHandles(col, row).ToInt64() > 0) Then
			If row = _currentCell.Row AndAlso col = _currentCell.Column AndAlso _hasPendingEdit Then
				sText = _currentCell.Formula
				Exit Sub
			End If

			If _cellHandles(col, row).ToInt64() <= 0 Then
				sText = ""
				Exit Sub
			End If

			Call MoveMemoryShort(textLength, OffsetPointer(_cellHandles(col, row), 4), 2)
			Call MoveMemoryByte(cellFlags, OffsetPointer(_cellHandles(col, row), 11), 1)

			If textLength > 0 Then
				ReDim ByteArray(textLength - 1)
				Call MoveMemoryBytes(ByteArray, OffsetPointer(_cellHandles(col, row), 12), textLength)
				sText = myUniCodeEncoding.GetString(ByteArray)
			Else
				sText = ""
			End If

			sText = FormatCellText(row, col, cellFlags, sText)
		Else
			' In bound mode only a negative handle means blank, so a zero handle still reads the
			' bound value. Row 0 shows the bound property's name as the column caption, and column
			' 0 of that row is blank. Data rows read the list at Row - _layout.MinColumn.
			If _cellHandles(col, row).ToInt64() < 0 Then
				sText = ""
				Exit Sub
			End If

			If row = 0 Then
				If col = 0 Then
					sText = ""
				Else
					sText = _currencyManager.GetItemProperties()(_columnInfos(col).FieldIndex).Name
				End If
			ElseIf _currentCell.Row = row AndAlso _currentCell.Column = col AndAlso _hasPendingEdit Then
				sText = _currentCell.Formula
			Else
				'retrive value from the collection
				Dim o As Object = _currencyManager.GetItemProperties()(_columnInfos(col).FieldIndex).GetValue(_currencyManager.List(row - _layout.MinColumn))

				If o Is Nothing Then
					sText = ""
				ElseIf IsDBNull(o) Then
					sText = ""
				Else
					Try
						'get a type of the property
						Dim Objtype As Type
						Objtype = _currencyManager.GetItemProperties()(_columnInfos(col).FieldIndex).PropertyType

						If Objtype Is GetType(DateTime) Then
							If _columnInfos(col).Kind2 = 3 Then
								sText = CStr(o)
							Else
								sText = o.ToString
							End If
						Else
							sText = o.ToString
						End If

					Catch ex As System.Exception
						sText = ""
					End Try
				End If
			End If

			' Bound text is formatted with flags 6, the same value a cell with no block receives.
			sText = FormatCellText(row, col, 6, sText)
		End If
	End Sub

	''' <summary>
	''' Reads one ColorRecord with FileGet from the open file fileNumber. A known-color record casts
	''' ColorValue to KnownColor; otherwise ColorValue is taken as a 32-bit ARGB value.
	''' </summary>
	Private Function ReadColorFromFile(ByVal fileNumber As Integer) As Color
		Dim record As ColorRecord

		FileGet(fileNumber, record)

		If record.IsKnownColor Then
			Return Color.FromKnownColor(CType(record.ColorValue, KnownColor))
		End If
		Return Color.FromArgb(record.ColorValue)
	End Function

End Class

End Namespace
