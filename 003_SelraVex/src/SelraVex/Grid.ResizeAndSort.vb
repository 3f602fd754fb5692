' Grows or shrinks the row store, shows a borderless popup that carries tooltips and size hints,
' and sorts rows. Row state lives in _rowInfos and in the second dimension of _cellHandles, with
' _layout.MaxColumn holding the last row index; ResizeRows keeps all three in step and rolls them
' back together if an array copy fails. ShowTooltip and ShowSizeTooltip measure their text into
' _tooltipText and size and place the surface from GetPaintSurface, and PaintSurface_Paint later
' draws that same text in the same font. SortColumn cycles a two-bit sort state kept in each
' column's Alignment and raises BeforeUserSort and AfterUserSort around the sort, while SortRows
' orders rows through SortedList keys and uses ReverseSortedRange to order runs of equal keys by
' row number.
Imports System.ComponentModel
Imports NativeInterop
Imports ComparisonHelpers

Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl

#Region "SelraVex"

	''' <summary>
	''' Raised by SortColumn after the sort bits are updated and the sort has run, with the clicked
	''' column index.
	''' </summary>
	Public Event AfterUserSort As AfterUserSortEventHandler
	''' <summary>
	''' Raised by SortColumn before any column's sort bits change, with the clicked column index.
	''' </summary>
	Public Event BeforeUserSort As BeforeUserSortEventHandler

	''' <summary>
	''' Text shared by both popup builders and PaintSurface_Paint, so the paint handler draws
	''' exactly what was measured.
	''' </summary>
	Private _tooltipText As String
	''' <summary>
	''' Only ShowSizeTooltip checks this; ShowTooltip shows its text regardless.
	''' </summary>
	Private _tooltipsEnabled As Boolean
	''' <summary>
	''' Set True by ShowTooltip and False by ShowSizeTooltip.
	''' </summary>
	Private _tooltipVisible As Boolean
	''' <summary>
	''' Upper bound on the popup width in ShowTooltip; wider text is re-measured with wrapping at
	''' this width.
	''' </summary>
	Private _maxTooltipWidth As Short

	''' <summary>
	''' Row count here is a count, so rowCount 10 means row indexes up to 9 stored in
	''' _layout.MaxColumn.
	''' </summary>
	Private Sub ResizeRows(ByVal rowCount As Integer)
		'*****************************************************************
		'*	Purpose: Manage rows add / remove
		'*	Parameters: new number of rows
		'*	Returns: 
		'*	Notes: 
		'*****************************************************************
		Dim i As Integer
		Dim lastRow As Integer

		lastRow = rowCount - 1
		' Counts above MaxIndex + 1, and counts of zero or less, are ignored without any change.
		If lastRow > MaxIndex Then
			Exit Sub
		ElseIf lastRow < 0 Then
			Return
		End If
		'removing rows
		If lastRow <= _layout.MaxColumn Then
			' Shrinking, or asking for the current count, is handed to DeleteRows from the first
			' row past the new end; when lastRow equals MaxColumn the start index is one past the
			' end.
			DeleteRows(lastRow + 1, _layout.MaxColumn, False)
		Else
			'adding rows
			Dim oldLastRow As Integer = _layout.MaxColumn
			' The new last index is stored first so each Catch can put back oldLastRow and shrink
			' every array to match it.
			_layout.MaxColumn = lastRow
			Try
				ReDim Preserve _rowInfos(lastRow)
			Catch ex As Exception
				'something went wrong copying the array
				'we reinit the number of rows then copy the array to its original size exactly.
				_layout.MaxColumn = oldLastRow
				ReDim Preserve _rowInfos(oldLastRow)
				Return
			End Try
			' Only the newly added rows are initialised; -1 height marks a row that has no
			' explicit height.
			For i = oldLastRow + 1 To _layout.MaxColumn
				_rowInfos(i).RowHeight = -1
				_rowInfos(i).Visible = True
				_rowInfos(i).IsSelected = False
			Next
			' ReDim Preserve can change only the last dimension, which is why rows sit in the
			' second dimension of _cellHandles and columns keep their count.
			Dim lastCol As Integer = UBound(_cellHandles, 1)
			Try
				ReDim Preserve _cellHandles(lastCol, lastRow)
			Catch ex As Exception
				'something went wrong copying the array
				'we reinit the number of rows then copy the array to its original size exactly.
				_layout.MaxColumn = oldLastRow
				ReDim Preserve _rowInfos(oldLastRow)
				ReDim Preserve _cellHandles(lastCol, oldLastRow)
				Return
			End Try
			' A scroll start beyond the last row is reset to MinColumn with the scrollbar at 0.
			If _scrollRowStart > _layout.MaxColumn Then
				_scrollRowStart = _layout.MinColumn
				GetVerticalScrollBar().Value = 0
			End If
		End If

		' Either selection edge past the last row clears the whole selection rather than trimming
		' it.
		If _selection.MinCol > _layout.MaxColumn OrElse _selection.EndColumn > _layout.MaxColumn Then
			SetRange(_selection, -1, -1, -1, -1)
		End If
		RefreshLayout()
	End Sub

	Private Sub ShowTooltip(ByVal text As String, ByVal x As Integer, ByVal y As Integer)
		'*****************************************************************
		'*	Purpose: Displays a string in the text box
		'*	Parameters: cellular formatted text, X Y coordinates of text box relative to grid client area
		'*	Returns: 
		'*	Notes: 
		'*****************************************************************
		Dim w As Integer
		Dim h As Integer
		Dim hdc As IntPtr
		Dim pt As Point
		Dim textRect As NativeMethods.Rect

		_tooltipText = text
		_tooltipVisible = True


		Dim graph As Graphics = GetPaintSurface().CreateGraphics()
		Me.SuspendLayout()
		' The drop shadow is ORed into the existing class style, using the 32-bit or pointer-sized
		' call to match the process bitness from IntPtr.Size.
		If Rendering.GridHelpers.IsWindowsXPOrLater Then
			'GCL_STYLE: adds CS_DROPSHADOW
			If IntPtr.Size = 4 Then
				NativeMethods.SetClassLongW(GetPaintSurface().Handle, -26, NativeMethods.GetClassLongW(GetPaintSurface().Handle, -26) Or 131072)
			Else
				NativeMethods.SetClassLongPtrW(GetPaintSurface().Handle, -26, NativeMethods.GetClassLongPtrW(GetPaintSurface().Handle, -26) Or 131072)
			End If
		End If
		' Style, parent and z-order changes are made only while the surface is hidden, so a popup
		' already on screen is just resized and moved; SetParent with 0 lets the popup extend past
		' the grid's bounds.
		If GetPaintSurface().Visible = False Then
			NativeMethods.SetWindowLongA(GetPaintSurface().Handle.ToInt32(), -20, 136)                  'WS_EX_TOOLWINDOW Or WS_EX_TOPMOST
			NativeMethods.SetParent(GetPaintSurface().Handle.ToInt32(), 0)
			NativeMethods.SetWindowPos(GetPaintSurface().Handle.ToInt32(), -1, 0, 0, 0, 0, 3)           'HWND_TOPMOST, SWP_NOSIZE Or SWP_NOMOVE
		End If
		'check screen width
		hdc = graph.GetHdc()
		' The same font is created here, in ShowSizeTooltip and in the paint handler, so
		' measurement and drawing agree.
		Dim hfont As Integer = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(Rendering.GridHelpers.DefaultFontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, 400, 0, 0, 0, 1, 0, 0, 0, 48, Rendering.GridHelpers.DefaultFontName)
		Dim oldfont As Integer = NativeMethods.SelectObject(hdc.ToInt32(), hfont)
		Dim drawFlags As Integer

		' Text holding the table string is measured with flags 10240; other text gets a table
		' string appended and is measured with flags 2080.
		If InStr(1, text, StringTable.GetString(51392)) > 0 Then
			drawFlags = 10240
			NativeMethods.SetRect(textRect, 0, 0, 0, 0)
			Rendering.GridHelpers.DrawTextNative(hdc.ToInt32(), text, -1, textRect, drawFlags Or 1024)                                                   'finds rectangle
		Else
			drawFlags = 2080
			NativeMethods.SetRect(textRect, 0, 0, 0, 0)
			text += StringTable.GetString(51398)
			Rendering.GridHelpers.DrawTextNative(hdc.ToInt32(), text, -1, textRect, drawFlags Or 1024)                                                   'finds rectangle
		End If

		' Six pixels pad the measured text, matching the 3-pixel inset PaintSurface_Paint uses on
		' each side; a 200 by 16 text gives a 206 by 22 box.
		w = textRect.Right + 6
		h = textRect.Bottom + 6

		' Too-wide text is re-measured at the capped width minus the padding, and the call's
		' return value plus 6 becomes the height; with a cap of 300, text 450 wide is wrapped at
		' 294.
		If w > _maxTooltipWidth Then
			w = _maxTooltipWidth
			NativeMethods.SetRect(textRect, 0, 0, w - 6, 0)
			h = Rendering.GridHelpers.DrawTextNative(hdc.ToInt32(), text, -1, textRect, 76816) + 6
		End If
		NativeMethods.SelectObject(hdc.ToInt32(), oldfont)
		NativeMethods.DeleteObject(hfont)
		' The DC is released before Dispose, as GetHdc requires.
		graph.ReleaseHdc(hdc)
		graph.Dispose()

		GetPaintSurface().Width = w
		GetPaintSurface().Height = h

		Dim scr As Screen = Screen.FromControl(Me)
		pt = New Point(x, y)
		pt = Me.PointToScreen(pt)
		' The box starts 15 pixels right of and 10 above the point; if it would pass the screen's
		' right edge and fits on the left, it flips left: x 1800 on a 1920-wide screen with w 200
		' gives 1815, then 1815 - 30 - 200 = 1585, ending 15 pixels left of the point.
		pt.X += 15
		If pt.X + w > scr.Bounds.Right AndAlso pt.X - 30 > w Then
			pt.X = Math.Max(pt.X - 30 - w, scr.Bounds.Left)
		End If
		pt.Y -= 10
		' Same idea vertically: an overflowing box moves up by its height when there is room
		' above, clamped to the screen top.
		If pt.Y + h > scr.Bounds.Bottom AndAlso pt.Y > h Then
			pt.Y = Math.Max(pt.Y - h, scr.Bounds.Top)
		End If


		GetPaintSurface().Location = pt
		If GetPaintSurface().Visible = False Then GetPaintSurface().Visible = True

		Me.ResumeLayout(False)
		GetPaintSurface().Refresh()
		' The blink timer is started each time a tooltip is shown.
		GetBlinkTimer().Enabled = True
	End Sub

	Private Sub ShowSizeTooltip(ByVal size As Integer, ByVal isHorz As Boolean, ByVal x As Integer, ByVal y As Integer)
		' Nothing changes when size tips are off, including any popup already on screen.
		If Not _tooltipsEnabled Then
			Exit Sub
		End If
		Dim toolTipStr As String

		_tooltipVisible = False
		' Display a temporary text box showing the size in pixels and cm 
		If isHorz Then
			' If PixelsPerInchY is 96, then size = 192 shows as 5.08.
			toolTipStr = Rendering.GridHelpers.PrintStrings(17) + StringTable.GetString(51404) + CStr(size) + Rendering.GridHelpers.PrintStrings(18) + StringTable.GetString(51410) + Format(CDbl(size) / CDbl(Rendering.GridHelpers.PixelsPerInchY) * 2.54, StringTable.GetString(51418)) + Rendering.GridHelpers.PrintStrings(19) + StringTable.GetString(51430)
		Else
			' Vertical sizes use PixelsPerInchX; with 96, size 48 gives 48 / 96 * 2.54 = 1.27
			' before formatting.
			toolTipStr = Rendering.GridHelpers.PrintStrings(16) + StringTable.GetString(51436) + CStr(size) + Rendering.GridHelpers.PrintStrings(18) + StringTable.GetString(51442) + Format(CDbl(size) / CDbl(Rendering.GridHelpers.PixelsPerInchX) * 2.54, StringTable.GetString(51450)) + Rendering.GridHelpers.PrintStrings(19) + StringTable.GetString(51462)
		End If
		Me._tooltipText = toolTipStr

		Me.SuspendLayout()
		If Rendering.GridHelpers.IsWindowsXPOrLater Then
			'GCL_STYLE: adds CS_DROPSHADOW
			If IntPtr.Size = 4 Then
				NativeMethods.SetClassLongW(GetPaintSurface().Handle, -26, NativeMethods.GetClassLongW(GetPaintSurface().Handle, -26) Or 131072)
			Else
				NativeMethods.SetClassLongPtrW(GetPaintSurface().Handle, -26, NativeMethods.GetClassLongPtrW(GetPaintSurface().Handle, -26) Or 131072)
			End If
		End If
		If GetPaintSurface().Visible = False Then
			NativeMethods.SetWindowLongA(GetPaintSurface().Handle.ToInt32(), -20, 136)                  'WS_EX_TOOLWINDOW Or WS_EX_TOPMOST
			NativeMethods.SetParent(GetPaintSurface().Handle.ToInt32(), 0)
		End If
		Dim graph As Graphics = GetPaintSurface().CreateGraphics()
		Dim hdc As IntPtr = graph.GetHdc
		Dim hfont As Integer = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(Rendering.GridHelpers.DefaultFontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, 400, 0, 0, 0, 1, 0, 0, 0, 48, Rendering.GridHelpers.DefaultFontName)
		Dim oldfont As Integer = NativeMethods.SelectObject(hdc.ToInt32(), hfont)
		Dim drawFlags As Integer = 3104
		Dim textRect As NativeMethods.Rect
		NativeMethods.SetRect(textRect, 0, 0, 0, 0)
		Rendering.GridHelpers.DrawTextNative(hdc.ToInt32(), _tooltipText, -1, textRect, drawFlags)
		' Padding here is 8 wide and 4 high, and the width never drops below 120 so short values
		' keep a steady box.
		Dim w As Integer = textRect.Right + 8
		Dim h As Integer = textRect.Bottom + 4
		GetPaintSurface().Width = Math.Max(120, w)
		GetPaintSurface().Height = h
		NativeMethods.SelectObject(hdc.ToInt32(), oldfont)
		NativeMethods.DeleteObject(hfont)
		graph.ReleaseHdc(hdc)                        'Do just before calling Dispose!
		graph.Dispose()

		' Position is set only when the popup first appears; later calls while visible only resize
		' and repaint it, so it stays put during a drag.
		If GetPaintSurface().Visible = False Then
			Dim scr As Screen = Screen.FromControl(Me)
			' x and y are taken as screen coordinates here; x is pulled left so the right edge
			' stays on screen and y is kept at or below 0.
			GetPaintSurface().Location = New Point(Math.Min(x, scr.Bounds.Right - GetPaintSurface().Width), Math.Max(y, 0))
			GetPaintSurface().Visible = True
		End If
		Me.ResumeLayout(False)
		GetPaintSurface().Refresh()
	End Sub

	' The box ShowTooltip and ShowSizeTooltip size and show draws their text, in the font they
	' measured it with, wrapped at the width they gave the box.
	Private Sub PaintSurface_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PaintSurface.Paint
		Dim hdc As IntPtr = e.Graphics.GetHdc()
		Dim textRect As NativeMethods.Rect
		Dim hfont As Integer = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(Rendering.GridHelpers.DefaultFontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, 400, 0, 0, 0, 1, 0, 0, 0, 48, Rendering.GridHelpers.DefaultFontName)
		Dim oldfont As Integer = NativeMethods.SelectObject(hdc.ToInt32(), hfont)
		NativeMethods.SetBkMode(hdc.ToInt32(), 1)                                                   'TRANSPARENT
		' The 3-pixel inset matches the 6 pixels of padding ShowTooltip adds, so wrapping happens
		' at the measured width.
		NativeMethods.SetRect(textRect, 3, 3, GetPaintSurface().Width - 3, GetPaintSurface().Height - 3)
		Rendering.GridHelpers.DrawTextNative(hdc.ToInt32(), _tooltipText, -1, textRect, 2064)           'DT_NOPREFIX Or DT_WORDBREAK
		NativeMethods.SelectObject(hdc.ToInt32(), oldfont)
		NativeMethods.DeleteObject(hfont)
		e.Graphics.ReleaseHdc(hdc)
	End Sub

	'--------------------------------------------- SORTING ----------------------------------------

	Private Sub SortColumn(ByVal col As Integer)
		'*****************************************************************
		'*	Purpose: manages the sort process
		'*	Parameters: Column to be sorted
		'*	Returns: 
		'*	Notes: 
		'*****************************************************************
		If _layout.AllowUserSort = False Then
			Exit Sub
		End If

		' Bits 6 and 7 of Alignment hold the sort state 0 to 3; 69 And 192 is 64, so the state is
		' 1.
		Dim sortOrder As Byte = CByte((_columnInfos(col).Alignment And 192) \ 64)

		' A Byte is never negative, so only state 3 is skipped, and then no events are raised.
		If sortOrder >= 0 AndAlso sortOrder <= 2 Then    'toggle sort order
			Dim i As Integer
			RaiseEvent BeforeUserSort(Me, New BeforeUserSortEventArgs(col))
			' Sort bits are cleared on columns 1 to MaxRow whose state is 0 to 2; columns in state
			' 3 keep it, so only one column shows a sort state afterwards.
			For i = 1 To _layout.MaxRow
				Select Case (_columnInfos(i).Alignment And 192) \ 64
					Case 0, 1, 2 'ok
					Case 3 : Continue For
					Case Else : Continue For
				End Select
				_columnInfos(i).Alignment = CByte(_columnInfos(i).Alignment And 63)
			Next i
			' States cycle so 0 or 2 sorts ascending and stores 1, and 1 sorts descending and
			' stores 2; 69 becomes 5 Or 128 = 133, and the next click turns it back to 69.
			Select Case sortOrder
				Case 0, 2 'ascending
					_columnInfos(col).Alignment = CByte(_columnInfos(col).Alignment Or 64)
					' The overload's Boolean result decides whether RefreshLayout is called here.
					If Not SortColumn(col, SortEnum.Ascending) Then
						RefreshLayout()
					End If
				Case 1 'descending
					_columnInfos(col).Alignment = CByte(_columnInfos(col).Alignment Or 128)
					If Not SortColumn(col, SortEnum.Descending) Then
						RefreshLayout()
					End If
			End Select
			RaiseEvent AfterUserSort(Me, New AfterUserSortEventArgs(col))
		End If
	End Sub

	Private Sub SortRows(ByVal col As Integer, ByVal sortType As Short, ByVal rowFrom As Integer, ByVal rowTo As Integer, ByVal asc As Boolean)
		'*****************************************************************
		'*	Purpose: Actually sorts a column  between rowFrom and rowTo
		'*	Parameters: Column to be sorted (col), type of sort (sortType), first row (rowFrom) last row (rowTo), and sort order (asc)
		'*	Returns: 
		'*	Notes: 
		'*****************************************************************
		Dim k As Integer
		Dim text As String
		Dim lists As SortedList()
		Dim sourceRow As Integer
		Dim oldHandles As IntPtr(,)
		Dim oldRowInfos As RowInfo()
		Dim i As Integer
		Dim oldKey, newKey As String
		Dim targetRow As Integer


		' Editing is ended before any cell text is read or rows move.
		EndEditing()

		If Not HasNoDataSource Then
			'bound grid: let the data source sort itself
			If TypeOf _currencyManager.List Is IBindingList AndAlso CType(_currencyManager.List, IBindingList).SupportsSorting Then
				' ListSortDirection uses 0 for ascending and 1 for descending; a bound list that
				' cannot sort is left unchanged.
				CType(_currencyManager.List, IBindingList).ApplySort(_currencyManager.GetItemProperties()(_columnInfos(col).FieldIndex), CType(Rendering.GridHelpers.ChooseInt(asc, 0, 1), ListSortDirection))
				Return
			End If
		Else
			'sort using current sort column
			text = ""

			ReDim lists(1)

			' Snapshots of handles and row infos are the copy source, so writing sorted rows back
			' over the live arrays cannot overwrite a row not yet copied.
			oldHandles = CType(_cellHandles.Clone, IntPtr(,))
			oldRowInfos = CType(_rowInfos.Clone, RowInfo())
			'setup sort 
			Select Case sortType
				Case 0
					lists(0) = New SortedList(New VisualBasicComparer(0))
				Case 1
					lists(0) = New SortedList(New VisualBasicComparer(1))
					lists(1) = New SortedList(New VisualBasicComparer(0))
				Case 2
					lists(0) = New SortedList(New VisualBasicComparer(2))
					lists(1) = New SortedList(New VisualBasicComparer(0))
			End Select

			' Only rows rowFrom to rowTo take part; each row index is stored as the value so rows
			' can be found after keys are ordered.
			For i = rowFrom To rowTo
				GetCellDisplayText(i, col, text)
				Select Case sortType
					Case 0
						lists(0).Add(text, i)
					Case 1
						If Not IsDate(text) Then
							lists(1).Add(text, i)
						Else
							lists(0).Add(CDate(text), i)
						End If
					Case 2
						If Not IsNumeric(text) Then
							lists(1).Add(text, i)
						Else
							' IsNumeric is tested on the raw text, but the key is parsed after
							' thousands separators are stripped.
							lists(0).Add(CDbl(Replace(text, Rendering.GridHelpers.ThousandsSeparator, "")), i)
						End If
				End Select
			Next i
			'sort procedure will manage duplicates

			For i = 0 To 1
				' A list with one entry cannot have a run of equal keys.
				If lists(i) IsNot Nothing AndAlso lists(i).Count > 1 Then    'skip null keys and keys with one single item 
					Dim nDuplicates As Integer = 0
					Dim j As Integer = 0
					oldKey = CStr(lists(i).GetKey(j))
					' nDuplicates marks where the current run starts; with keys A, B, B, B, C the
					' run 1 to 3 is reordered when C is reached at j = 4.
					For j = 1 To lists(i).Count - 1       'look for identical key values 
						newKey = CStr(lists(i).GetKey(j))
						If newKey <> oldKey Then
							If j > nDuplicates + 1 Then
								'sort duplicates
								ReverseSortedRange(lists(i), nDuplicates, j - 1, asc)
							End If
							nDuplicates = j
							oldKey = newKey
						End If
					Next j
					'sort last duplicate sequence
					If j > nDuplicates + 1 Then
						ReverseSortedRange(lists(i), nDuplicates, j - 1, asc)
					End If
				End If
			Next i

			' Ascending puts the rows whose text failed date or number conversion (lists(1)) first,
			' then the converted ones; descending walks both lists backwards, so those rows end up
			' last.
			If asc Then
				' Rows are written into consecutive positions from rowFrom, copying every column
				' of the snapshot row and its row info.
				targetRow = rowFrom
				If lists(1) IsNot Nothing Then
					For i = 0 To lists(1).Count - 1
						sourceRow = CInt(lists(1).GetByIndex(i))
						For k = 0 To _layout.MaxRow
							_cellHandles(k, targetRow) = oldHandles(k, sourceRow)
						Next k
						_rowInfos(targetRow) = oldRowInfos(sourceRow)
						targetRow += 1
					Next
					lists(1).Clear()
				End If
				If lists(0) IsNot Nothing Then
					For i = 0 To lists(0).Count - 1
						sourceRow = CInt(lists(0).GetByIndex(i))
						For k = 0 To _layout.MaxRow
							_cellHandles(k, targetRow) = oldHandles(k, sourceRow)
						Next k
						_rowInfos(targetRow) = oldRowInfos(sourceRow)
						targetRow += 1
					Next
					lists(0).Clear()
				End If
			Else    'descending
				targetRow = rowFrom
				If lists(0) IsNot Nothing Then
					For i = lists(0).Count - 1 To 0 Step -1
						sourceRow = CInt(lists(0).GetByIndex(i))
						For k = 0 To _layout.MaxRow
							_cellHandles(k, targetRow) = oldHandles(k, sourceRow)
						Next k
						_rowInfos(targetRow) = oldRowInfos(sourceRow)
						targetRow += 1
					Next
					lists(0).Clear()
				End If
				If lists(1) IsNot Nothing Then
					For i = lists(1).Count - 1 To 0 Step -1
						sourceRow = CInt(lists(1).GetByIndex(i))
						For k = 0 To _layout.MaxRow
							_cellHandles(k, targetRow) = oldHandles(k, sourceRow)
						Next k
						_rowInfos(targetRow) = oldRowInfos(sourceRow)
						targetRow += 1
					Next
					lists(1).Clear()
				End If
			End If

			oldHandles = Nothing
			oldRowInfos = Nothing
		End If

	End Sub

	Private Sub SortMergedRanges()
		'*****************************************************************
		'*	Purpose: sort merged ranges list
		'*	Parameters: 
		'*	Returns: 
		'*	Notes: 
		'*****************************************************************
		Dim outOfOrder As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim swap As CellRange
		' A single entry needs no sort; an empty array gives -1 and both loops are skipped.
		Dim last As Integer = UBound(_mergedRanges, 1)
		If last = 0 Then
			Exit Sub
		End If
		' One pass over adjacent pairs, ordered by MinCol then MinRow, decides whether the full
		' sort is needed.
		For i = 0 To last - 1
			If _mergedRanges(i).MinCol > _mergedRanges(i + 1).MinCol OrElse (_mergedRanges(i).MinCol = _mergedRanges(i + 1).MinCol AndAlso _
				_mergedRanges(i).MinRow > _mergedRanges(i + 1).MinRow) Then
				outOfOrder = True
				Exit For
			End If
		Next
		If outOfOrder Then
			' Exchange sort: each later entry smaller than position i is swapped in, so
			' (2,1),(1,5),(1,3) becomes (1,3),(1,5),(2,1).
			For i = 0 To last - 1
				For j = i + 1 To last
					If _mergedRanges(j).MinCol < _mergedRanges(i).MinCol OrElse (_mergedRanges(j).MinCol = _mergedRanges(i).MinCol AndAlso _
						_mergedRanges(j).MinRow < _mergedRanges(i).MinRow) Then
						swap = _mergedRanges(i)
						_mergedRanges(i) = _mergedRanges(j)
						_mergedRanges(j) = swap
					End If
				Next j
			Next i
		End If
	End Sub

	''' <summary>
	''' Reorders entries iFrom to iTo, which share one key, by their stored row numbers.
	''' </summary>
	Private Sub ReverseSortedRange(ByVal lst As SortedList, ByVal iFrom As Integer, ByVal iTo As Integer, ByVal asc As Boolean)
		Dim j As Integer
		Dim curRow As Integer
		' Row numbers become keys here, so the default comparer orders them from lowest to
		' highest.
		Dim tempLst As New SortedList
		Dim i As Integer
		For i = iFrom To iTo
			'Reorder for equal values
			curRow = CInt(lst.GetByIndex(i))
			tempLst.Add(curRow, i)
		Next i
		' The run's key is re-added as its string form, even where the original key was a date or
		' number.
		Dim newKey As String = CStr(lst.GetKey(iFrom))
		For j = iFrom To iTo
			' Removing at iFrom each time takes out the whole run, since later entries shift down.
			lst.RemoveAt(iFrom)
		Next j
		' Ascending re-adds rows lowest first; descending re-adds them highest first, mirroring
		' the ascending case because the descending copy in SortRows reads the list from its end.
		If asc Then
			For j = 0 To iTo - iFrom
				curRow = CInt(tempLst.GetKey(j))
				lst.Add(newKey, curRow)
			Next
		Else
			For j = iTo - iFrom To 0 Step -1
				curRow = CInt(tempLst.GetKey(j))
				lst.Add(newKey, curRow)
			Next
		End If

	End Sub

#End Region

End Class
End Namespace
