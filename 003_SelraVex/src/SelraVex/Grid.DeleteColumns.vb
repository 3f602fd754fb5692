Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl
	Private _layout As GridLayout
	Private _selection As CellRange
	Private _cellHandle As IntPtr
	Private _isEditingRow As Boolean
	Private HasVerticalScroll As Boolean
	Private _borderWidth As Integer
	Private FirstScrollableColumn As Integer
	Private FrozenColumnCount As Integer
	Private _cellHandles As IntPtr(,)
	Private _columnInfos As ColumnInfo()
	Private _mergedRanges As CellRange()
	Private _pageBreaks2 As VPageBreaks
	'holds all the chart objects
	Private _charts As Collection
	
	
	Friend Sub DeleteColumnsCore(ByVal e As Integer, ByVal m As Integer)
		Dim o() As CellRange = New CellRange(-1) {}
		
		Dim u As Integer
		Dim v As Integer
		Dim w As Integer
		Dim x As Integer
		Dim y As Integer
		Dim z As Integer
		Dim aa As Integer
		Dim ab As Integer
		Dim ac As Integer
		Dim ad(,) As IntPtr
		Dim ae As Integer
		Dim af As Chart
		Dim ag As Integer
		Dim ah As CellInfo
		
		If e > _layout.MaxRow Or e < 1 Then Exit Sub
		If m > _layout.MaxRow Or m < 1 Then Exit Sub
		
		Call EndEditing()
		' The two bounds may come in either order; u is always the lower and v the upper. For
		' example, e=5 and m=3 give u=3, v=5 and aa=3.
		If e < m Then
			u = e
			v = m
		Else
			u = m
			v = e
		End If
		
		x = _layout.MaxRow
		aa = v - u + 1
		_layout.MaxRow = _layout.MaxRow - aa
		
		' From here on, any statement that raises an error is skipped and execution resumes with
		' the next one, so a failure never leaves the grid half-updated by an exit.
		On Error GoTo L1
		' The loop walks backwards because removing a control shifts the indexes of the ones after
		' it.
		For y = Me.Controls.Count - 1 To 0 Step -1
			If Me.Controls(y).GetType Is GetColumnModel.GetType Then
				'delete controls
				ac = CType(Me.Controls(y), Global.SelraVex.Controls.ComboEditor).Col
				If ac >= u And ac <= v Then
					Call RemoveCellControl(CType(Me.Controls(y), Global.SelraVex.Controls.ComboEditor), False)
				Else
					If ac > v Then CType(Me.Controls(y), Global.SelraVex.Controls.ComboEditor).Col = ac - aa
				End If
			End If
		Next 
		
		'delete breaks
		For y = _pageBreaks2.Count() To 1 Step -1
			If _pageBreaks2.Item(y).Location > v Then
				_pageBreaks2.Item(y).Location = _pageBreaks2.Item(y).Location - (v - u + 1)
			ElseIf (_pageBreaks2.Item(y).Location >= u And _pageBreaks2.Item(y).Location <= v) Then 
				_pageBreaks2.Remove(y)
			End If
		Next 
		
		' Delete charts
		For y = _charts.Count() To 1 Step -1
			af = CType(_charts.Item(y), Chart)
			If af.Col >= u And af.Col <= v Then
				_charts.Remove(y)
			ElseIf af.Col > v Then 
				af.Col = af.Col - (v - u + 1)
			End If
		Next 
		
		ac = 0
		' Merges starting inside the block are dropped and their handles cleared. Merges after the
		' block move up by aa. Merges overlapping the block are cut at the block.
		For y = 0 To UBound(_mergedRanges)
			If _mergedRanges(y).MinRow >= u And _mergedRanges(y).MinRow <= v Then
				_cellHandles(_mergedRanges(y).MinRow, _mergedRanges(y).MinCol) = Messages.MessageTable.FreeBlock(_cellHandle, _cellHandles(_mergedRanges(y).MinRow, _mergedRanges(y).MinCol))
				For ae = _mergedRanges(y).MinCol To _mergedRanges(y).EndColumn
					For w = _mergedRanges(y).MinRow To _mergedRanges(y).EndRow
						_cellHandles(w, ae) = IntPtr.Zero
					Next w
				Next ae
				
			Else
				If _mergedRanges(y).EndRow < u Then
					ReDim Preserve o(ac)
					o(ac) = _mergedRanges(y)
					ac = ac + 1
				Else
					If _mergedRanges(y).MinRow > v Then
						ReDim Preserve o(ac)
						With o(ac)
							.MinCol = _mergedRanges(y).MinCol
							.EndColumn = _mergedRanges(y).EndColumn
							.MinRow = _mergedRanges(y).MinRow - aa
							.EndRow = _mergedRanges(y).EndRow - aa
						End With
						ac = ac + 1
					Else
						' For example, MinRow=2, MaxRow=6, u=4 and v=8 give ag=1, which is clamped
						' to 3, so the range is kept as 2..3.
						ag = _mergedRanges(y).EndRow - aa
						If ag < u - 1 Then ag = u - 1
						If ag > _mergedRanges(y).MinRow Or (ag = _mergedRanges(y).MinRow And _mergedRanges(y).EndColumn > _mergedRanges(y).MinCol) Then
							ReDim Preserve o(ac)
							With o(ac)
								.MinCol = _mergedRanges(y).MinCol
								.EndColumn = _mergedRanges(y).EndColumn
								.MinRow = _mergedRanges(y).MinRow
								.EndRow = ag
							End With
							ac = ac + 1
						Else
							' A merge cut down to a single cell is not kept; its anchor cell is
							' stored again with bit &H80 cleared.
							Call LoadCellData(_mergedRanges(y).MinCol, _mergedRanges(y).MinRow, ah, False, True)
							ah.Flags = ah.Flags And Not (&H80)
							Call StoreCell(ah, False)
						End If
					End If
				End If
			End If
		Next 
		
		If ac > 0 Then
			ReDim _mergedRanges(ac - 1)
			_mergedRanges = CType(o.Clone(), CellRange())
			o = Nothing
		Else
			ReDim _mergedRanges(0)
		End If
		
		'move column properties
		If v < x Then
			For y = u To _layout.MaxRow
				_columnInfos(y) = _columnInfos(y + aa)
			Next y
		End If
		
		ReDim Preserve _columnInfos(_layout.MaxRow)
		
		'clear handles
		For y = u To v
			For ac = 0 To _layout.MaxColumn
				If _cellHandles(y, ac).ToInt64 > 0 Then
					_cellHandles(y, ac) = Messages.MessageTable.FreeBlock(_cellHandle, _cellHandles(y, ac))
				End If
			Next ac
		Next y
		
		' Lines before u keep their index; lines after v move up by aa.
		ad = CType(_cellHandles.Clone(), IntPtr(,))
		ReDim _cellHandles(_layout.MaxRow, UBound(_cellHandles, 2))
		For y = 0 To u - 1
			For ac = 0 To _layout.MaxColumn
				_cellHandles(y, ac) = ad(y, ac)
			Next ac
		Next y
		
		For y = u To _layout.MaxRow
			For ac = 0 To _layout.MaxColumn
				_cellHandles(y, ac) = ad(y + aa, ac)
			Next ac
		Next y
		ad = Nothing
		
		
		Call SetRange(_selection, -1, -1, -1, -1)
		' An active cell inside the block moves to u, one after it moves up by aa, and the result
		' is clamped to MaxRow.
		If _layout.ActiveRange.MinRow >= u Then
			If _layout.ActiveRange.MinRow >= u And _layout.ActiveRange.MinRow <= v Then
				_layout.ActiveRange.MinRow = u
			Else
				_layout.ActiveRange.MinRow = _layout.ActiveRange.MinRow - aa
			End If
		End If
		If _layout.ActiveRange.MinRow > _layout.MaxRow Then _layout.ActiveRange.MinRow = _layout.MaxRow
		_layout.ActiveRange.EndRow = _layout.ActiveRange.MinRow
		_layout.ActiveRange.EndColumn = _layout.ActiveRange.MinCol
		Call ExpandToMerges(_layout.ActiveRange)
		_layout.SelectionRange = _layout.ActiveRange
		If _layout.SelectionMode = 2 Then
			_layout.SelectionRange.MinCol = _layout.MinColumn
			_layout.SelectionRange.EndColumn = _layout.MaxColumn
			_selection.MinCol = -1
			_selection.EndColumn = -1
			_selection.MinRow = _layout.ActiveRange.MinRow
			_selection.EndRow = _layout.ActiveRange.EndRow
		End If
		Call SetCurrentCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
		If _layout.MinRow > _layout.MaxRow + 1 Then _layout.MinRow = _layout.MaxRow + 1
		If FrozenColumnCount > _layout.MaxRow + 1 - _layout.MinRow Then FrozenColumnCount = _layout.MaxRow + 1 - _layout.MinRow
		z = Me.ClientSize.Width - _borderWidth * 2 - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar.Width, 0)
		For y = 0 To _layout.MinRow + FrozenColumnCount - 1
			z = z - GetColumnWidth(y)
		Next y
		ac = 0
		' Adds line extents from the end until they exceed z; y+1 is then the first line from
		' which the tail fits. FirstScrollableColumn is only ever lowered here.
		For y = _layout.MaxRow To _layout.MinRow + FrozenColumnCount Step -1
			ac = ac + GetColumnWidth(y)
			If ac > z Then
				y = y + 1
				Exit For
			End If
		Next y
		If _layout.MaxRow = _layout.MinRow - 1 Then
			FirstScrollableColumn = _layout.MinRow
		ElseIf y = _layout.MinRow + FrozenColumnCount - 1 Then 
			FirstScrollableColumn = _layout.MinRow + FrozenColumnCount
		Else
			If y > _layout.MaxRow Then
				FirstScrollableColumn = _layout.MaxRow
			ElseIf y < FirstScrollableColumn Then 
				FirstScrollableColumn = y
			End If
		End If
		
		ab = FirstScrollableColumn - _layout.MinRow - FrozenColumnCount
		If ab >= GetHorizontalScrollBar.Minimum And ab <= GetHorizontalScrollBar.Maximum Then GetHorizontalScrollBar.Value = ab
		Call RefreshLayout()
		Call SetEnteredRow(_layout.ActiveRange.MinCol)
		Call SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
		_isEditingRow = False
		Exit Sub
L1:
		Err.Clear()
		Resume Next
	End Sub
	
	Friend Sub DeleteColumns(ByVal e As Integer, ByVal m As Integer)
		Call DeleteRows(e, m, True)
	End Sub
End Class
End Namespace
