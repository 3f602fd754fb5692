' Paints the grid into its back buffer and copies that buffer to the window. PaintCellRange draws
' a block of cells in three sweeps: content first, then an optional border pass, then the final
' border pass. A shared covered array makes each merged range draw once, at one anchor cell.
' PaintFrame draws the control's outer edge and the corner between the scroll bars on _bufferDc.
' PaintSelectionOverlay copies _bufferDc to the target DC. While a drag is in progress it copies
' the active range into a temporary DC, tints and frames it there, and copies it back on top,
' clipped away from the fixed area and the scroll bars.
Option Strict Off
Option Explicit On



Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Supplies the border, scroll bar, selection and active cell colours that PaintFrame and
	''' PaintSelectionOverlay read.
	''' </summary>
	Private _appearance As CellAppearance
	''' <summary>
	''' Pixel rectangle of the selection being dragged, in client coordinates and inclusive of Right
	''' and Bottom. A Left of -2 makes PaintSelectionOverlay skip the overlay.
	''' </summary>
	Private _activeRange As NativeInterop.NativeMethods.Rect
	''' <summary>
	''' When set, PaintSelectionOverlay also tints the highlight area with ActiveCellBackColor,
	''' unless that colour is white.
	''' </summary>
	Private _hasInnerBorder As Boolean
	''' <summary>
	''' Chooses the selection outline: either a focus rectangle or double lines when set, or a plain
	''' focus frame when clear.
	''' </summary>
	Private _drawsOverlay As Boolean
	''' <summary>
	''' Enables the middle pass of PaintCellRange, which calls DrawCellBorders with False before the
	''' final True pass.
	''' </summary>
	Private _drawsSecondPass As Boolean

	''' <summary>
	''' Paints the cells from firstRow..lastRow and firstCol..lastCol of pane area (1 to 6) in up to
	''' three passes: content, then the optional second border pass, then the final border pass. If
	''' the range is empty in either direction, nothing is drawn.
	''' </summary>
	Private Sub PaintCellRange(ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer, ByVal area As Integer)
		' One flag per painted cell, indexed from the range origin. For rows 5..10 and cols 2..4
		' the array is 6 by 3, and cell (7,3) sits at (2,1). Covered cells are skipped in all
		' three passes.
		Dim covered(,) As Boolean
		Dim needsText As Boolean
		Dim mergeCol As Integer
		Dim colStart As Integer
		Dim colEnd As Integer
		Dim rowIndex As Integer
		Dim mergeIndex As Integer
		Dim colIndex As Integer
		Dim mergeRow As Integer
		Dim rowStart As Integer
		Dim rowEnd As Integer
		Dim info As CellInfo = Nothing

		' An empty range, where lastRow < firstRow or lastCol < firstCol, returns before the array
		' is sized, since New Boolean(-1, ...) would be invalid.
		If firstRow <= lastRow Then
			If firstCol > lastCol Then
				Return
			End If
			covered = New Boolean(lastRow - firstRow, lastCol - firstCol) {}

			For rowIndex = firstRow To lastRow
				' Hidden rows are still walked when HasNoDataSource is true.
				If _rowInfos(rowIndex).Visible OrElse HasNoDataSource Then
					For colIndex = firstCol To lastCol
						' Each cell has its own Try with an empty Catch, so an exception on one
						' cell skips only that cell and the loop goes on.
						Try
							If Not covered(rowIndex - firstRow, colIndex - firstCol) Then
								' A negative handle sends the cell to the merge found by
								' FindMergeIndex. Data is loaded from the merge's anchor, taking
								' MinCol as the row argument and MinRow as the column argument.
								If _cellHandles(colIndex, rowIndex).ToInt64() < 0L Then
									mergeIndex = FindMergeIndex(rowIndex, colIndex)
									Call LoadCellData(_mergedRanges(mergeIndex).MinCol, _mergedRanges(mergeIndex).MinRow, info, False, True)
									' The merge's span is clipped to the painted block. rowStart
									' and rowEnd come from MinCol and EndColumn and are held
									' within firstRow..lastRow. colStart and colEnd come from
									' MinRow and EndRow and are held within firstCol..lastCol.
									If _mergedRanges(mergeIndex).MinCol < firstRow Then
										rowStart = firstRow
									Else
										rowStart = _mergedRanges(mergeIndex).MinCol
									End If
									If _mergedRanges(mergeIndex).EndColumn > lastRow Then
										rowEnd = lastRow
									Else
										rowEnd = _mergedRanges(mergeIndex).EndColumn
									End If
									If _mergedRanges(mergeIndex).MinRow < firstCol Then
										colStart = firstCol
									Else
										colStart = _mergedRanges(mergeIndex).MinRow
									End If
									If _mergedRanges(mergeIndex).EndRow > lastCol Then
										colEnd = lastCol
									Else
										colEnd = _mergedRanges(mergeIndex).EndRow
									End If
									For mergeRow = rowStart To rowEnd
										For mergeCol = colStart To colEnd
											covered(mergeRow - firstRow, mergeCol - firstCol) = True
										Next
									Next
									' After the span is marked, its clipped top-left cell and the
									' current cell are unmarked. The current cell is drawn in this
									' sweep with the anchor's info, so DrawCell uses the anchor's
									' rectangle.
									covered(rowStart - firstRow, colStart - firstCol) = False
									covered(rowIndex - firstRow, colIndex - firstCol) = False
								Else
									Call LoadCellData(rowIndex, colIndex, info, False, False)
									' With bit 128 of the loaded flags set, the merge is found by
									' BinarySearchMerge instead. Only the clipped top-left cell
									' stays unmarked, and text is always formatted.
									If (info.Flags And 128) <> 0 Then
										mergeIndex = BinarySearchMerge(rowIndex, colIndex)
										If _mergedRanges(mergeIndex).MinCol < firstRow Then
											rowStart = firstRow
										Else
											rowStart = _mergedRanges(mergeIndex).MinCol
										End If
										If _mergedRanges(mergeIndex).EndColumn > lastRow Then
											rowEnd = lastRow
										Else
											rowEnd = _mergedRanges(mergeIndex).EndColumn
										End If
										If _mergedRanges(mergeIndex).MinRow < firstCol Then
											colStart = firstCol
										Else
											colStart = _mergedRanges(mergeIndex).MinRow
										End If
										If _mergedRanges(mergeIndex).EndRow > lastCol Then
											colEnd = lastCol
										Else
											colEnd = _mergedRanges(mergeIndex).EndRow
										End If
										For mergeRow = rowStart To rowEnd
											For mergeCol = colStart To colEnd
												covered(mergeRow - firstRow, mergeCol - firstCol) = True
											Next
										Next
										covered(rowStart - firstRow, colStart - firstCol) = False
										needsText = True
									Else
										' An unmerged cell gets its text formatted only when its
										' row and column are both visible and have non-zero size.
										' Otherwise DrawCell still runs with the info as loaded.
										needsText = _rowInfos(rowIndex).Visible AndAlso _rowInfos(rowIndex).RowHeight <> 0 AndAlso _columnInfos(colIndex).Visible AndAlso _columnInfos(colIndex).CellWidth <> 0
									End If
									If needsText Then
										info.DisplayText = FormatCellText(rowIndex, colIndex, info.Flags, info.Formula)
									End If
								End If
								' The rectangle comes from info.Row and info.Column rather than
								' the loop indices. For a merge these are the anchor's, so the
								' whole merged area is drawn in one call.
								Call DrawCell(GetCellRect(info.Row, info.Column, area), info, area, False)
							End If
						Catch ex As Exception
						End Try
					Next
				End If
			Next

			' Borders are drawn only after all content, so a neighbouring cell's fill cannot paint
			' over a border already drawn. Covered cells are skipped here too, so a merge's
			' interior lines are not drawn.
			If _drawsSecondPass Then
				For rowIndex = firstRow To lastRow
					If _rowInfos(rowIndex).Visible OrElse HasNoDataSource Then
						For colIndex = firstCol To lastCol
							Try
								If Not covered(rowIndex - firstRow, colIndex - firstCol) Then
									Call LoadCellData(rowIndex, colIndex, info, True, True)
									Call DrawCellBorders(info, False, 0, 0, area)
								End If
							Catch ex As Exception
							End Try
						Next
					End If
				Next
			End If

			' The final pass always runs and calls DrawCellBorders with True. It reloads each cell
			' with LoadCellData(…, True, True) rather than reusing info from the content pass.
			For rowIndex = firstRow To lastRow
				If _rowInfos(rowIndex).Visible OrElse HasNoDataSource Then
					For colIndex = firstCol To lastCol
						Try
							If Not covered(rowIndex - firstRow, colIndex - firstCol) Then
								Call LoadCellData(rowIndex, colIndex, info, True, True)
								Call DrawCellBorders(info, True, 0, 0, area)
							End If
						Catch ex As Exception
						End Try
					Next
				End If
			Next
			covered = Nothing
		End If
	End Sub

	''' <summary>
	''' Draws the frame that BorderStyle sets (_layout.BorderMode) in the _borderWidth pixels the
	''' layout leaves at the edges: a line in the border colour, or a sunken 3D edge. Then fills the
	''' square where the two scroll bars meet with the scroll bar colour, when both bars are shown.
	''' Nothing is drawn without a host DC.
	''' </summary>
	Private Sub PaintFrame()
		Dim frame As NativeInterop.NativeMethods.Rect
		' Without a back buffer DC there is nothing to draw on, so the method returns.
		If _bufferDc = 0 Then
			Return
		End If
		' The frame rectangle spans the whole client area, and DrawEdge draws inside it at the
		' outer edge.
		NativeInterop.NativeMethods.SetRect(frame, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
		Select Case _layout.BorderMode
			Case BorderStyleEnum.FixedSingle
				Call Rendering.GridHelpers.FillRegion(_bufferDc, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height, System.Drawing.ColorTranslator.ToWin32(_appearance.BorderColor), 0, True, 1)
			Case BorderStyleEnum.Fixed3D
				' EDGE_SUNKEN (10) on all four sides (BF_RECT, 15); Light3D takes its outer half only.
				Call NativeInterop.NativeMethods.DrawEdge(_bufferDc, frame, 10, 15)
			Case BorderStyleEnum.Light3D
				Call NativeInterop.NativeMethods.DrawEdge(_bufferDc, frame, 2, 15)
		End Select
		' The square at the right end of the horizontal bar and the bottom of the vertical bar
		' belongs to neither bar. It is filled only when both bars are shown, using the vertical
		' bar's Left and Width and the horizontal bar's Top and Height.
		If HasHorizontalScroll AndAlso HasVerticalScroll Then
			Call Rendering.GridHelpers.FillRegion(_bufferDc, GetVerticalScrollBar().Left, GetHorizontalScrollBar().Top, GetVerticalScrollBar().Width, GetHorizontalScrollBar().Height, System.Drawing.ColorTranslator.ToWin32(_appearance.ScrollBarColor), System.Drawing.ColorTranslator.ToWin32(_appearance.ScrollBarColor), False, 1)
		End If
	End Sub

	''' <summary>
	''' Copies the back buffer (_bufferDc) to hdc. During a drag it also blends a translucent
	''' selection fill and a border or focus frame over the active range. Every early exit still
	''' does the plain copy, so the window is never left unpainted.
	''' </summary>
	Private Sub PaintSelectionOverlay(ByVal hdc As System.IntPtr, ByVal ScreenOffsetX As Integer, ByVal ScreenOffsetY As Integer, ByVal wndWidth As Integer, ByVal wndHeight As Integer)
		Dim focusClipRgn As Integer
		Dim focusRect As NativeInterop.NativeMethods.Rect
		Dim frameRect As NativeInterop.NativeMethods.Rect

		' Plain copy when not dragging, when there is no active range (Left = -2), when the range
		' starts past the inner right or bottom edge, or when it has zero width or height.
		If Not _isDragging OrElse _activeRange.Left = -2 OrElse (_activeRange.Left >= Me.ClientSize.Width - _borderWidth OrElse (_activeRange.Top >= Me.ClientSize.Height - _borderWidth OrElse _activeRange.Left = _activeRange.Right OrElse _activeRange.Top = _activeRange.Bottom)) Then
			Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), ScreenOffsetX, ScreenOffsetY, wndWidth, wndHeight, _bufferDc, 0, 0, &HCC0020)
			Return
		End If

		Dim overlayGraphics As System.Drawing.Graphics
		Dim overlayDcPointer As System.IntPtr

		Dim overlayBitmap As Integer

		' Right and Bottom are inclusive, so Left 100 and Right 180 give an 81-pixel wide overlay.
		Dim bufferWidth As Integer = _activeRange.Right - _activeRange.Left + 1
		Dim bufferHeight As Integer = _activeRange.Bottom - _activeRange.Top + 1

		Dim overlayDc As Integer = NativeInterop.NativeMethods.CreateCompatibleDC(_bufferDc)

		If overlayDc = 0 Then
			Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), ScreenOffsetX, ScreenOffsetY, wndWidth, wndHeight, _bufferDc, 0, 0, &HCC0020)
			Return
		End If
		' The overlay bitmap is created compatible with _bufferDc, not with overlayDc. A new
		' memory DC holds only a one-pixel monochrome bitmap, so creating it from overlayDc would
		' give a monochrome bitmap.
		overlayBitmap = NativeInterop.NativeMethods.CreateCompatibleBitmap(_bufferDc, bufferWidth, bufferHeight)
		If overlayBitmap = 0 Then
			Call NativeInterop.NativeMethods.DeleteObject(overlayDc)
			Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), ScreenOffsetX, ScreenOffsetY, wndWidth, wndHeight, _bufferDc, 0, 0, &HCC0020)
			Return
		End If
		' The DC's previous bitmap is kept in BitmapHandle so it can be selected back before
		' overlayDc is deleted.
		BitmapHandle = NativeInterop.NativeMethods.SelectObject(overlayDc, overlayBitmap)
		' The overlay starts as an exact copy of the active range in the buffer. Drawing then
		' happens at overlay coordinates 0,0.
		Call NativeInterop.NativeMethods.BitBlt(overlayDc, 0, 0, bufferWidth, bufferHeight, _bufferDc, _activeRange.Left, _activeRange.Top, &HCC0020)

		overlayDcPointer = New System.IntPtr(overlayDc)
		Try
			overlayGraphics = System.Drawing.Graphics.FromHdc(overlayDcPointer)
		Catch exc As System.ArgumentNullException
			Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), ScreenOffsetX, ScreenOffsetY, wndWidth, wndHeight, _bufferDc, 0, 0, &HCC0020)
			Return
		End Try

		Dim brush As System.Drawing.SolidBrush

		' With no highlight range (Left = -2), the whole inset area gets a fill with alpha 100 of
		' 255.
		If (_highlightRange.Left = -2) Then
			brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, _appearance.SelectionBackColor))
			Call overlayGraphics.FillRectangle(brush, New Rectangle(2 - Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 0, 2), 2 - Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, 2), bufferWidth - 4 + Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 0, 2) + Rendering.GridHelpers.ChooseInt(_hasRightBorder, 0, 1), bufferHeight - 4 + Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, 2) + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, 0, 1)))
			brush.Dispose()
		Else
			Dim container As System.Drawing.Drawing2D.GraphicsContainer = overlayGraphics.BeginContainer()
			' The highlight interior is excluded from the clip. The rectangle is moved into
			' overlay coordinates and inset by one pixel: highlight Left 120 with active Left 100
			' gives x = 21.
			Call overlayGraphics.SetClip(New Rectangle(_highlightRange.Left - _activeRange.Left + 1, _highlightRange.Top - _activeRange.Top + 1, _highlightRange.Right - _highlightRange.Left - 1, _highlightRange.Bottom - _highlightRange.Top - 1), System.Drawing.Drawing2D.CombineMode.Exclude)
			brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, _appearance.SelectionBackColor))
			Call overlayGraphics.FillRectangle(brush, New Rectangle(2 - Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 0, 2), 2 - Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, 2), bufferWidth - 4 + Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 0, 2) + Rendering.GridHelpers.ChooseInt(_hasRightBorder, 0, 1), bufferHeight - 4 + Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, 2) + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, 0, 1)))
			brush.Dispose()
			Call overlayGraphics.EndContainer(container)
			' The active cell tint is clipped to a 2-pixel inset of the overlay, so it cannot
			' cover the outline drawn later.
			If _hasInnerBorder AndAlso Not _appearance.ActiveCellBackColor.Equals(System.Drawing.Color.White) Then
				container = overlayGraphics.BeginContainer()

				Call overlayGraphics.SetClip(New Rectangle(2, 2, bufferWidth - 4, bufferHeight - 4), System.Drawing.Drawing2D.CombineMode.Replace)
				brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, _appearance.ActiveCellBackColor))
				Call overlayGraphics.FillRectangle(brush, New Rectangle(_highlightRange.Left - _activeRange.Left + 1, _highlightRange.Top - _activeRange.Top + 1, _highlightRange.Right - _highlightRange.Left - 1, _highlightRange.Bottom - _highlightRange.Top - 1))
				brush.Dispose()
				Call overlayGraphics.EndContainer(container)
			End If

		End If

		Dim borderColor As Integer

		If _drawsOverlay Then
			borderColor = System.Drawing.ColorTranslator.ToWin32(_appearance.SelectionBorderColor)
			' A selection border colour of pure white, in Win32 COLORREF form, switches to a
			' dotted focus rectangle instead of solid lines.
			If borderColor = &HFFFFFF Then
				Call NativeInterop.NativeMethods.SetRect(focusRect, 1, 1, _activeRange.Right - _activeRange.Left, _activeRange.Bottom - _activeRange.Top)
				' Each side without a border is pushed 2 pixels outward, past the clip region made
				' below. The dotted edge on that side then falls outside the clip and the side is
				' left open.
				If Not _hasTopBorder Then focusRect.Top += -2
				If Not _hasBottomBorder Then focusRect.Bottom += 2
				If Not _hasLeftBorder Then focusRect.Left += -2
				If Not _hasRightBorder Then focusRect.Right += 2

				' A clip region is made and removed only when at least one side is open. With all
				' four borders the rectangle is drawn unclipped.
				If Not (_hasTopBorder AndAlso _hasBottomBorder AndAlso _hasLeftBorder AndAlso _hasRightBorder) Then

					focusClipRgn = NativeInterop.NativeMethods.CreateRectRgn(0, 0, _activeRange.Right - _activeRange.Left, _activeRange.Bottom - _activeRange.Top)

					Call NativeInterop.NativeMethods.SelectClipRgn(overlayDc, focusClipRgn)
				End If

				Call NativeInterop.NativeMethods.DrawFocusRect(overlayDc, focusRect)


				If Not (_hasTopBorder AndAlso _hasBottomBorder AndAlso _hasLeftBorder AndAlso _hasRightBorder) Then
					Call NativeInterop.NativeMethods.SelectClipRgn(overlayDc, 0)
					Call NativeInterop.NativeMethods.DeleteObject(focusClipRgn)
				End If

			Else
				' The previous mix mode is kept and restored after the lines are drawn. 10 is R2_NOTXORPEN.
				Dim oldMixMode As Integer = NativeInterop.NativeMethods.SetROP2(overlayDc, 10)

				' Each bordered side gets two 1-pixel lines, the outer and the next inner pixel.
				' They are drawn in the mix mode set above, so they stand out against whatever
				' lies beneath.
				If (_hasLeftBorder) Then
					Call Rendering.GridHelpers.DrawLine(overlayDc, 0, Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, -1), 0, bufferHeight + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, 0, -1), borderColor, 1, 0, True)
					Call Rendering.GridHelpers.DrawLine(overlayDc, 1, Rendering.GridHelpers.ChooseInt(_hasTopBorder, 1, -1), 1, bufferHeight + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, -1, -1), borderColor, 1, 0, True)
				End If

				If (_hasRightBorder) Then
					Call Rendering.GridHelpers.DrawLine(overlayDc, bufferWidth - 2, Rendering.GridHelpers.ChooseInt(_hasTopBorder, 1, -1), bufferWidth - 2, bufferHeight + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, -1, -1), borderColor, 1, 0, True)
					Call Rendering.GridHelpers.DrawLine(overlayDc, bufferWidth - 1, Rendering.GridHelpers.ChooseInt(_hasTopBorder, 0, -1), bufferWidth - 1, bufferHeight + Rendering.GridHelpers.ChooseInt(_hasBottomBorder, 0, -1), borderColor, 1, 0, True)
				End If

				If _hasTopBorder Then
					Call Rendering.GridHelpers.DrawLine(overlayDc, Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 1, 0), 0, bufferWidth + Rendering.GridHelpers.ChooseInt(_hasRightBorder, -1, -1), 0, borderColor, 1, 0, True)
					Call Rendering.GridHelpers.DrawLine(overlayDc, Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 2, 0), 1, bufferWidth + Rendering.GridHelpers.ChooseInt(_hasRightBorder, -2, -1), 1, borderColor, 1, 0, True)
				End If

				If _hasBottomBorder Then
					Call Rendering.GridHelpers.DrawLine(overlayDc, Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 1, 0), bufferHeight - 1, bufferWidth + Rendering.GridHelpers.ChooseInt(_hasRightBorder, -1, -1), bufferHeight - 1, borderColor, 1, 0, True)
					Call Rendering.GridHelpers.DrawLine(overlayDc, Rendering.GridHelpers.ChooseInt(_hasLeftBorder, 2, 0), bufferHeight - 2, bufferWidth + Rendering.GridHelpers.ChooseInt(_hasRightBorder, -2, -1), bufferHeight - 2, borderColor, 1, 0, True)
				End If

				Call NativeInterop.NativeMethods.SetROP2(overlayDc, oldMixMode)

			End If
		Else
			' Same open-side trick as the focus rectangle above, but starting at 0,0 instead of
			' 1,1.
			Call NativeInterop.NativeMethods.SetRect(frameRect, 0, 0, _activeRange.Right - _activeRange.Left, _activeRange.Bottom - _activeRange.Top)
			If Not _hasTopBorder Then frameRect.Top += -2
			If Not _hasBottomBorder Then frameRect.Bottom += 2
			If Not _hasLeftBorder Then frameRect.Left += -2
			If Not _hasRightBorder Then frameRect.Right += 2
			If Not (_hasTopBorder AndAlso _hasBottomBorder AndAlso _hasLeftBorder AndAlso _hasRightBorder) Then
				focusClipRgn = NativeInterop.NativeMethods.CreateRectRgn(0, 0, _activeRange.Right - _activeRange.Left, _activeRange.Bottom - _activeRange.Top)
				Call NativeInterop.NativeMethods.SelectClipRgn(overlayDc, focusClipRgn)
			End If
			Call NativeInterop.NativeMethods.DrawFocusRect(overlayDc, frameRect)
			If Not (_hasTopBorder AndAlso _hasBottomBorder AndAlso _hasLeftBorder AndAlso _hasRightBorder) Then
				Call NativeInterop.NativeMethods.SelectClipRgn(overlayDc, 0)
				Call NativeInterop.NativeMethods.DeleteObject(focusClipRgn)
			End If
		End If

		' The overlay is trimmed so it stops before the frame and any vertical scroll bar. With
		' client width 500, border 2, bar 17, Left 420 and width 81: 420 + 81 = 501 > 481, so the
		' width becomes 500 − 2 − 420 − 17 = 61.
		Dim scrollBarSize As Integer = Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0)
		If (_activeRange.Left + bufferWidth > Me.ClientSize.Width - _borderWidth - scrollBarSize) Then
			bufferWidth = Me.ClientSize.Width - _borderWidth - _activeRange.Left - scrollBarSize
		End If

		scrollBarSize = Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
		If (_activeRange.Top + bufferHeight > Me.ClientSize.Height - _borderWidth - scrollBarSize) Then
			bufferHeight = Me.ClientSize.Height - _borderWidth - _activeRange.Top - scrollBarSize
		End If

		Dim windowRgn As Integer = NativeInterop.NativeMethods.CreateRectRgn(ScreenOffsetX, ScreenOffsetY, ScreenOffsetX + wndWidth, ScreenOffsetY + wndHeight)
		' The active area's left and top are held past the fixed columns (FixedColumnsWidth +
		' _borderWidth) and below _scrollOffsetY + _borderWidth. CombineRgn then builds blitRgn
		' from windowRgn and this area, and blitRgn clips the full-buffer copy.
		Dim blitRgn As Integer = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(_activeRange.Left, FixedColumnsWidth + _borderWidth), Math.Max(_activeRange.Top, _scrollOffsetY + _borderWidth), _activeRange.Left + bufferWidth, _activeRange.Top + bufferHeight)

		Call NativeInterop.NativeMethods.CombineRgn(blitRgn, windowRgn, blitRgn, 4)
		Call NativeInterop.NativeMethods.SelectClipRgn(hdc.ToInt32(), blitRgn)

		Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), ScreenOffsetX, ScreenOffsetY, wndWidth, wndHeight, _bufferDc, 0, 0, &HCC0020)

		' The clip is released before the regions are deleted, so the DC never keeps a deleted
		' region selected.
		Call NativeInterop.NativeMethods.SelectClipRgn(hdc.ToInt32(), 0)

		Call NativeInterop.NativeMethods.DeleteObject(blitRgn)
		Call NativeInterop.NativeMethods.DeleteObject(windowRgn)


		' If trimming left no width or height, for example a range that starts under the scroll
		' bar, the overlay is not copied at all.
		If bufferWidth > 0 AndAlso bufferHeight > 0 Then
			' This clip keeps the overlay out of the fixed columns and the rows above
			' _scrollOffsetY, even where the active range reaches into them.
			blitRgn = NativeInterop.NativeMethods.CreateRectRgn(FixedColumnsWidth + _borderWidth, _scrollOffsetY + _borderWidth, Me.ClientSize.Width, Me.ClientSize.Height)
			Call NativeInterop.NativeMethods.SelectClipRgn(hdc.ToInt32(), blitRgn)

			Call NativeInterop.NativeMethods.BitBlt(hdc.ToInt32(), _activeRange.Left, _activeRange.Top, bufferWidth, bufferHeight, overlayDc, 0, 0, &HCC0020)

			Call NativeInterop.NativeMethods.SelectClipRgn(hdc.ToInt32(), 0)
			Call NativeInterop.NativeMethods.DeleteObject(blitRgn)
		End If

		' The Graphics built on overlayDc is released before the DC is deleted, and the bitmap once
		' it is no longer selected into the DC.
		overlayGraphics.Dispose()
		Call NativeInterop.NativeMethods.SelectObject(overlayDc, BitmapHandle)
		Call NativeInterop.NativeMethods.DeleteObject(overlayBitmap)
		Call NativeInterop.NativeMethods.DeleteDC(overlayDc)

	End Sub

End Class
End Namespace
