Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl
	' Window handle
	
	Private ClipBounds As NativeInterop.NativeMethods.Rect ' Cell being edited on screen
	Private IsLocked As Boolean
	Private CanRemoveRows As Boolean
	Private RowAreaHeight As Integer
	Private RowResizeLimit As Integer
	Private RowScrollHeight As Integer
	Private ColumnScrollWidth As Integer
	Private SplitterPosition As Integer
	Private MoveTargetColumn As Integer
	
	''' <summary>
	''' Editing starts only when every check below passes; any failing check leaves the key
	''' unhandled here.
	''' </summary>
	Private Sub ProcessKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		If IsLocked Then Exit Sub
		' Refreshes _currentCell first, because the checks below read its Flags, StyleIndex, Row
		' and Column.
		LoadCellData(_currentCell.Row, _currentCell.Column, _currentCell, False, True)
		' Get out if the Grid is empty (no rows/cols)
		If _layout.IsEmpty Then Exit Sub
		
		' Bit 16 set in the cell style's BoxLeft or in the column's Options stops keyboard
		' editing.
		If (_styleTable(_currentCell.StyleIndex).BoxLeft And 16) <> 0 Then Exit Sub
		If (_columnInfos(_currentCell.Column).Alignment And 16) <> 0 Then Exit Sub
		
		If _rowInfos(_currentCell.Row).Locked Then Exit Sub
		' Get out if we have AddItem, or Separator as current cell
		If (_currentCell.Flags And &H20) <> 0 Then Exit Sub 'CELLHASADDITEM
		If (_currentCell.Flags And &H40) <> 0 Then Exit Sub 'CELLHASSEPARATION
		
		If _currentCell.Row < _layout.MinColumn Then Exit Sub
		If _currentCell.Column < _layout.MinRow Then Exit Sub
		
		Dim cellKind As Byte
		' The low four bits of Flags hold the cell type; type 6 takes its type from the column
		' instead.
		cellKind = CByte(_currentCell.Flags And &HF) 'CELLTYPEMASK
		If cellKind = 6 Then
			cellKind = _columnInfos(_currentCell.Column).Kind2 'use the column cell's format, not of the row (which is always 0)
		End If
		' Space toggles a check box cell
		If cellKind = 2 AndAlso _layout.ActiveRange.MinCol >= _layout.MinColumn Then
			ScrollToCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
			' For type 2 only Space is acted on; any other key just scrolls the cell into view.
			If e.KeyCode = System.Windows.Forms.Keys.Space Then
				ToggleCheckBox(False)
				Exit Sub
			End If
		Else
			ScrollToCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
			
			If e.KeyCode = System.Windows.Forms.Keys.F2 Then
				' IsSuppressingRedraw is raised only around ActivateEditor and must be lowered
				' right after it.
				IsSuppressingRedraw = True
				ActivateEditor()
				IsSuppressingRedraw = False
			Else
				Select Case cellKind
					Case 1
						Dim cbo As SelraVex.Controls.ComboEditor
						' A cell flagged as type 1 uses the shared editor 0; a type-6 cell whose
						' column Kind2 is 1 uses its own column's editor.
						If CByte(_currentCell.Flags And &HF) = 1 Then 'Combo
							cbo = FindComboEditor(0)
						Else
							cbo = FindComboEditor(_currentCell.Column)
						End If
						' Get out if combobox is AutoComplete = False
						If Not cbo Is Nothing AndAlso cbo.AutoComplete = False Then Exit Sub
						If Not cbo Is Nothing Then
							' Get out of edit mode
							IsSuppressingRedraw = True 'No invalidate needed here
							ActivateEditor()
							IsSuppressingRedraw = False
							' Clearing the text and the length limit before the key is replayed
							' makes the typed key replace the old value.
							cbo.Text = ""
							cbo.SetMaxLength(0)
							' Pass the current keystroke to the control
							NativeInterop.NativeMethods.keybd_event(CByte(e.KeyCode), 0, 0, 0)
						End If
					Case 3, 7, 8
						IsSuppressingRedraw = True
						ActivateEditor()
						IsSuppressingRedraw = False
						' The caret is set before the key is replayed, so the replayed character
						' lands at that position.
						GetCalendarEditor().Text = ""
						If Len(GetCalendarEditor().Text) = 0 Then
							GetCalendarEditor().SetEditorSelectionStart(0)
							GetCalendarEditor().SetEditorSelectionLength(0)
						Else
							GetCalendarEditor().SetEditorSelectionStart(Len(GetCalendarEditor().GetEditorText()))
						End If
						' Pass the current keystroke to the control
						NativeInterop.NativeMethods.keybd_event(CByte(e.KeyCode), 0, 0, 0)
				End Select
			End If
		End If
	End Sub
	'=========================================================
	' This method handles the display of the horizontal arrow of 
	' the active grid when dragging the column with the mouse. This method
	' moves the arrow to a new position, or show it.
	' The parameter x is the screen current x coordinate for mouse.
	Private Sub ShowColumnMoveArrow(ByVal x As Integer)
		Dim I As Integer
		Dim arrowPoint As System.Drawing.Point
		
		If x < FixedColumnsWidth + _borderWidth Then
			' In the frozen column area (in the left).
			If FrozenColumnCount > 0 Then
				arrowPoint.X = FixedColumnsWidth + _borderWidth
				MoveTargetColumn = _layout.MinRow
			Else
				arrowPoint.X = ScrollableColumnOffsets(1)
				MoveTargetColumn = FirstScrollableColumn
			End If
		ElseIf x < ScrollAreaStart + _borderWidth Then
			' Locate among the columns which is the column to which the cursor belong.
			For I = _layout.MinRow To _layout.MinRow + FrozenColumnCount - 1
				' Midpoint rule: for a column at x = 100 with width 60, a cursor below 130 puts
				' the marker at 100, before that column; from 130 on, it goes to the next column.
				If x < FrozenColumnPositions(I) + GetColumnWidth(I) / 2 Then
					' The cursor is located between col I-1 and I.
					arrowPoint.X = FrozenColumnPositions(I)
					MoveTargetColumn = I
					Exit For
				End If
			Next 
			' The loop ran to the end without Exit For, so the cursor lies past the middle of the
			' last frozen column.
			If I = _layout.MinRow + FrozenColumnCount Then
				' The cursor is located in the frozen columns area but at the right.
				arrowPoint.X = ScrollAreaStart + _borderWidth
				MoveTargetColumn = FirstScrollableColumn
			End If
		ElseIf x >= TotalWidth - GetColumnWidth(FirstScrollableColumn + ScrollableColumnCount - 1) / 2 Then
			' Behind the last column of the center pane.
			arrowPoint.X = ScrollableColumnOffsets(ScrollableColumnCount) + GetColumnWidth(FirstScrollableColumn + ScrollableColumnCount - 1)
			MoveTargetColumn = FirstScrollableColumn + ScrollableColumnCount
		Else
			' Locate among the columns which is the column to which the cursor belong.
			For I = FirstScrollableColumn To FirstScrollableColumn + ScrollableColumnCount - 1
				If x < ScrollableColumnOffsets(I - FirstScrollableColumn + 1) + GetColumnWidth(I) / 2 Then
					' The cursor is located after col I-1.
					arrowPoint.X = ScrollableColumnOffsets(I - FirstScrollableColumn + 1)
					MoveTargetColumn = I
					Exit For
				End If
			Next
		End If
		' Convert in screen coordinate
		arrowPoint = Me.PointToScreen(arrowPoint)
		Dim currentLocation As System.Drawing.Point = GetHeaderPictureBox().Location
		' If the marker is already visible at this spot, it is not moved or redrawn.
		If currentLocation.X = arrowPoint.X - 6 Then
			If GetHeaderPictureBox().Location.Y = arrowPoint.Y - 8 Then
				If GetHeaderPictureBox().Visible Then Exit Sub
			End If
		End If
		
		' Index -20 is GWL_EXSTYLE; &H88 sets WS_EX_TOPMOST and WS_EX_TOOLWINDOW. With SetParent
		' to 0 the marker becomes a top-level window, which is why arrowPoint was converted to
		' screen coordinates.
		NativeInterop.NativeMethods.SetWindowLongA(GetHeaderPictureBox().Handle.ToInt32(), -20, &H88)
		NativeInterop.NativeMethods.SetParent(GetHeaderPictureBox().Handle.ToInt32(), 0)
		
		ShapeColumnMoveArrow()
		SuspendLayout()
		' The 11 x GripHeight image is offset by 6 and 8, so the arrow tip sits on arrowPoint.
		GetHeaderPictureBox().SetBounds(arrowPoint.X - 6, arrowPoint.Y - 8, 11, GripHeight)
		GetHeaderPictureBox().Visible = True
		GetHeaderPictureBox().Refresh()
		ResumeLayout(False)
	End Sub
	'=========================================================
	' Use by the Grid to draw a line at the side of the column
	' being resized.
	Private Sub BeginColumnResize()
		' Columns before _layout.MinRow only set ClipBounds; no line is drawn and tracking stays
		' off.
		If ColumnSplitIndex < _layout.MinRow Then
			' The influenced column is a frozen column
			NativeInterop.NativeMethods.SetRect(ClipBounds, FrozenColumnPositions(ColumnSplitIndex) - 1, 0, FrozenColumnPositions(ColumnSplitIndex) + GetColumnWidth(ColumnSplitIndex), Me.ClientSize.Height + 1)
		ElseIf ColumnSplitIndex < _layout.MinRow + FrozenColumnCount Then
			NativeInterop.NativeMethods.SetRect(ClipBounds, FrozenColumnPositions(ColumnSplitIndex) - 1, 0, FrozenColumnPositions(ColumnSplitIndex) + GetColumnWidth(ColumnSplitIndex), Me.ClientSize.Height + 1)
			' DrawFocusRect draws by XOR, so ClipBounds must stay unchanged until the same
			' rectangle is drawn again to erase it.
			NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
			SetTrackingMode(True)
		Else
			NativeInterop.NativeMethods.SetRect(ClipBounds, ScrollableColumnOffsets(ColumnSplitIndex - FirstScrollableColumn + 1) - 1, 0, ScrollableColumnOffsets(ColumnSplitIndex - FirstScrollableColumn + 1) + GetColumnWidth(ColumnSplitIndex), Me.ClientSize.Height + 1)
			NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
			SetTrackingMode(True)
		End If
		RowScrollHeight = RowAreaHeight - ClipBounds.Right + 1
		
		If ColumnSplitIndex < _layout.MinRow + FrozenColumnCount Then
			' Distance from the column's left edge to the usable right edge. Example: width 500,
			' scroll bar 17, border 2, column at 100 gives 381.
			SplitterPosition = Me.ClientSize.Width - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth - FrozenColumnPositions(ColumnSplitIndex)
		Else
			SplitterPosition = Me.ClientSize.Width - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) - _borderWidth - ScrollableColumnOffsets(ColumnSplitIndex - FirstScrollableColumn + 1)
		End If
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.VSplit
		' The size tooltip appears 30 pixels above the cursor.
		ShowSizeTooltip(GetColumnWidth(ColumnSplitIndex), False, System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y - 30)
	End Sub
	'=========================================================
	' Use by the Grid to draw a line at the side of the row
	' being resized.
	Private Sub BeginRowResize()
		Dim I As Integer
		' Frozen, scrolled and trailing rows each have their own position table; a row in none of
		' these views keeps the old ClipBounds.
		If RowSplitIndex < _layout.MinColumn Then
			' The influenced row is a frozen row
			NativeInterop.NativeMethods.SetRect(ClipBounds, 0, FrozenRowPositions(RowSplitIndex) - 1, Me.ClientSize.Width + 1, FrozenRowPositions(RowSplitIndex) + GetRowHeight(RowSplitIndex))
		ElseIf RowSplitIndex < _layout.MinColumn + FrozenRowCount Then
			NativeInterop.NativeMethods.SetRect(ClipBounds, 0, FrozenRowPositions(RowSplitIndex) - 1, Me.ClientSize.Width + 1, FrozenRowPositions(RowSplitIndex) + GetRowHeight(RowSplitIndex))
			NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
			SetTrackingMode(True)
		ElseIf RowSplitIndex <= _scrollRowStart + _scrollRowCount - 1 Then
			NativeInterop.NativeMethods.SetRect(ClipBounds, 0, ScrollableRowOffsets(RowSplitIndex - _scrollRowStart + 1) - 1, Me.ClientSize.Width + 1, ScrollableRowOffsets(RowSplitIndex - _scrollRowStart + 1) + GetRowHeight(RowSplitIndex))
			NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
			SetTrackingMode(True)
		ElseIf RowSplitIndex > _layout.MaxColumn - FrozenTailCount Then
			' Trailing rows are indexed from _layout.MaxColumn - FrozenTailCount + 1.
			NativeInterop.NativeMethods.SetRect(ClipBounds, 0, TrailingRowPositions(RowSplitIndex - (_layout.MaxColumn - FrozenTailCount + 1)) - 1, Me.ClientSize.Width + 1, TrailingRowPositions(RowSplitIndex - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(RowSplitIndex))
			NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
			SetTrackingMode(True)
		End If
		
		If RowSplitIndex < _layout.MinColumn + FrozenRowCount Then
			' The trailing rows are taken off as well. Example: height 400, border 2, row top 50,
			' scroll bar 17, two trailing rows of 20 gives 291.
			SplitterPosition = Me.ClientSize.Height - _borderWidth - FrozenRowPositions(RowSplitIndex) - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
			If FrozenTailCount > 0 Then
				For I = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
					SplitterPosition = SplitterPosition - GetRowHeight(I)
				Next I
			End If
			ColumnScrollWidth = RowResizeLimit - ClipBounds.Bottom + 1
		ElseIf RowSplitIndex <= _scrollRowStart + _scrollRowCount - 1 Then
			SplitterPosition = Me.ClientSize.Height - _borderWidth - ScrollableRowOffsets(RowSplitIndex - _scrollRowStart + 1) - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0)
			If FrozenTailCount > 0 Then
				For I = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
					SplitterPosition = SplitterPosition - GetRowHeight(I)
				Next I
			End If
			ColumnScrollWidth = RowResizeLimit - ClipBounds.Bottom + 1
		ElseIf RowSplitIndex > _layout.MaxColumn - FrozenTailCount Then
			' For a trailing row, only the trailing rows before it are taken off.
			SplitterPosition = ClipBounds.Bottom - ScrollAreaTop - _borderWidth
			For I = _layout.MaxColumn - FrozenTailCount + 1 To RowSplitIndex - 1
				SplitterPosition = SplitterPosition - GetRowHeight(I)
			Next I
			ColumnScrollWidth = RowResizeLimit - ClipBounds.Top - 1
		End If
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.HSplit
		ShowSizeTooltip(GetRowHeight(RowSplitIndex), True, System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y - 30)
	End Sub
	'=========================================================
	' This method exchanges two integers.
	' The parameter a and b are exchanged.
	Private Sub SwapInts(ByRef a As Integer, ByRef b As Integer)
		Dim temp As Integer
		temp = a
		a = b
		b = temp
	End Sub
	'=========================================================
	' This method exchanges two short integers.
	' The parameter a and b are exchanged.
	Private Sub SwapShorts(ByRef a As Short, ByRef b As Short)
		Dim temp As Short
		temp = a
		a = b
		b = temp
	End Sub
	'=========================================================
	' This method exchanges two rows.
	' The parameter a and b are exchanged.
	Private Sub SwapRows(ByRef a As RowInfo, ByRef b As RowInfo)
		Dim temp As RowInfo
		temp = a
		a = b
		b = temp
	End Sub
	'=========================================================
	' Updates the flags telling whether rows may be added, removed
	' or edited through the bound data source.
	Private Sub UpdateBindingFlags()
		HasNoDataSource = _currencyManager Is Nothing
		If HasNoDataSource Then
			CanAddRows = False
			CanEdit = False
			CanRemoveRows = False
			Exit Sub
		End If
		
		' An empty layout gives no rights, even when the source would allow them.
		If _layout.IsEmpty Then
			CanAddRows = False
			CanRemoveRows = False
			CanEdit = False
		Else
			If TypeOf _currencyManager.List Is System.ComponentModel.IBindingList Then
				' Adding and removing also need SupportsChangeNotification; editing needs only
				' AllowEdit.
				CanAddRows = CType(_currencyManager.List, System.ComponentModel.IBindingList).AllowNew AndAlso CType(_currencyManager.List, System.ComponentModel.IBindingList).SupportsChangeNotification
				CanRemoveRows = CType(_currencyManager.List, System.ComponentModel.IBindingList).AllowRemove AndAlso CType(_currencyManager.List, System.ComponentModel.IBindingList).SupportsChangeNotification
				
				CanEdit = CType(_currencyManager.List, System.ComponentModel.IBindingList).AllowEdit
			Else
				' A list that is not an IBindingList never allows adding or removing rows;
				' IsReadOnly decides only whether editing is allowed.
				CanAddRows = False
				CanRemoveRows = False
				If _currencyManager.List Is Nothing Then
					CanEdit = False
				Else
					CanEdit = Not _currencyManager.List.IsReadOnly
				End If
			End If
		End If
	End Sub
	Private Function ValidateLicense() As Boolean
		Dim revokedHashes() As String
		Dim revokedData As Byte()
		Dim buffer As Byte()
		Dim hash As Byte()
		Dim encoding As System.Text.UnicodeEncoding
		Dim I As Integer
		Dim serial As Integer
		Dim hasher As System.Security.Cryptography.MD5
		Dim key As Microsoft.Win32.RegistryKey
		Dim decoded As String = ""
		Dim license As String = ""
		
		' The key is read-only; the legacy path is read only when the first one gives no value.
		key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Messages.MessageTable.RegistryKeyPath, False)
		If Not key Is Nothing Then
			license = CStr(key.GetValue(Messages.MessageTable.LicenseValueName))
			key.Close()
		End If
		If Len(license) = 0 Then
			key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Messages.MessageTable.LegacyRegistryKeyPath, False)
			If Not key Is Nothing Then
				license = CStr(key.GetValue(Messages.MessageTable.LicenseValueName))
				key.Close()
			End If
		End If
		' Removes every occurrence of the table string and upper-cases the result before the
		' length check.
		license = UCase(Replace(license, StringTable.GetString(51468), ""))
		' A longer key is cut to 25 characters; a shorter one is refused.
		If Len(license) > 25 Then
			license = license.Substring(0, 25)
		ElseIf Len(license) < 25 Then
			' The license size is actually different.
			Return False
		End If
		' Decode the key.
		decoded = TransformKey(license, 34, True)
		decoded = TransformKey(decoded, 34, False)
		Dim letters As String = decoded
		' Codes 48 to 57 are the digits, so letters keeps everything except digits.
		For I = 48 To 57
			letters = Replace(letters, Chr(I), "")
		Next I
		If Len(letters) = 0 Then Return False
		Dim digits As String = decoded
		' Codes 65 to 90 and 97 to 122 are the ASCII letters, so digits keeps everything except
		' letters.
		For I = 65 To 90
			digits = Replace(digits, Chr(I), "")
		Next I
		For I = 97 To 122
			digits = Replace(digits, Chr(I), "")
		Next I
		If Len(digits) = 0 Then Return False
		encoding = New System.Text.UnicodeEncoding
		hasher = New System.Security.Cryptography.MD5CryptoServiceProvider
		' Both halves must be non-empty. The letters are hashed as UTF-16 bytes and compared in
		' ToHexString's form.
		buffer = encoding.GetBytes(letters)
		hash = hasher.ComputeHash(buffer)
		If ToHexString(hash) <> StringTable.GetString(51474) Then Return False
		serial = CInt(Val(digits))
		' The serial must lie between 10000 and 50000, both ends included.
		If serial < 10000 Or serial > 50000 Then Return False
		revokedHashes = New String() {StringTable.GetString(51542), StringTable.GetString(51610), StringTable.GetString(51678), StringTable.GetString(51746), StringTable.GetString(51814), StringTable.GetString(51882), StringTable.GetString(51950), StringTable.GetString(52018), StringTable.GetString(52086), StringTable.GetString(52154), StringTable.GetString(52222), StringTable.GetString(52290), StringTable.GetString(52358)}
		' Revocation is checked against the hash of the normalised 25-character key, not the
		' decoded one.
		buffer = encoding.GetBytes(license)
		hash = hasher.ComputeHash(buffer)
		license = ToHexString(hash)
		For I = 0 To UBound(revokedHashes)
			If license = revokedHashes(I) Then Return False
		Next I
		Dim byteCount As Integer
		key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Messages.MessageTable.RevokedKeysPath, False)
		If Not key Is Nothing Then
			' DirectCast accepts only a binary value; any other registry type throws here.
			revokedData = DirectCast(key.GetValue(Messages.MessageTable.RevokedKeysValueName), Byte())
			key.Close()
			If Not revokedData Is Nothing Then
				byteCount = UBound(revokedData) + 1
				For I = 0 To byteCount - 1
					revokedData(I) = CByte(revokedData(I) Xor 137)
				Next I
				' The data is read as 16-bit serials, for example 6 bytes give three values,
				' copied in the machine's byte order.
				Dim revokedSerials(CInt(byteCount / 2 - 1)) As UShort
				MoveMemory(revokedSerials, revokedData, byteCount)
				For I = 0 To UBound(revokedSerials)
					If serial = revokedSerials(I) Then Return False
				Next I
			End If
		End If
		Return True
	End Function
	'====================================
	' Converts bytes to a hexadecimal string.
	Private Function ToHexString(ByVal bytes() As Byte) As String
		Dim I As Integer
		
		Dim result As String = ""
		For I = 0 To UBound(bytes)
			' Hex gives one digit for bytes below 16; taking the right two characters after the
			' table prefix keeps each byte at a fixed width, in upper case.
			result = result & Strings.Right(StringTable.GetString(52426) & Hex(bytes(I)), 2)
		Next I
		
		Return result
	End Function
End Class
End Namespace
