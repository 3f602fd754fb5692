' Opens an in-place editor over the grid's current cell. ActivateEditor hides any open editor,
' loads the active range's top-left cell into _currentCell, then runs a chain of guards and exits
' at the first that fails. The guards cover initialization, the cell handle, lock and drag state,
' split positions, visibility in the frozen and scrollable bands, editability, zero size, and
' read-only or locked settings. It then builds the cell's pixel rectangle, clips its bottom and
' right edges to the visible area, and picks an editor from the low four bits of the cell flags.
' The chosen editor gets colors, font, mask, bounds and text, is shown and focused, and _isEditing
' is set.
Namespace SelraVex

    Partial Public Class Grid
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Passed unchanged to the date picker as its TimeFormat before the picker rebuilds its
        ''' mask.
        ''' </summary>
        Private _timeFormatCode As Short
        ''' <summary>
        ''' Read only by the kind-5 branch, where it lets a cell with a non-blank Formula still open
        ''' the text editor.
        ''' </summary>
        Private IsSuppressingRedraw As Boolean
        ''' <summary>
        ''' Passed to the date picker as DisplayDateTimeMask.
        ''' </summary>
        Private _displayDateMask As Boolean
        ''' <summary>
        ''' Set to True here once an editor has been made visible; this method does not set it back
        ''' to False.
        ''' </summary>
        Private _isEditing As Boolean

        '   hash for cell references

        Friend Sub ActivateEditor()
            Dim noTrailingRows As Boolean

            ' Holds the bottom clip limit first and the right clip limit later; it starts at 0 for
            ' each call.
            Dim bottom As Integer
            Dim mergeIndex As Integer
            ' Stays all zero when no region branch fills it, which the size check further down
            ' turns into an early exit.
            Dim cellRect As NativeInterop.NativeMethods.Rect

            ' Any runtime error below, such as an out-of-range array index, is skipped and
            ' execution goes on with the next statement; Err is cleared at the end.
            On Error Resume Next

            ' Runs before every guard, so a previously open editor is hidden even when this call
            ' then exits without opening a new one.
            HideEditors(True)

            If Not _isInitialized Then Exit Sub

            ' A negative handle for the active range's top-left cell stops the method before any
            ' cell data is loaded.
            If _cellHandles(_layout.ActiveRange.MinRow, _layout.ActiveRange.MinCol).ToInt64 < 0 Then Exit Sub

            ' Fills _currentCell from the active range's MinCol and MinRow, column first. Every
            ' later check reads _currentCell, so this load must come before them.
            LoadCellData(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow, _currentCell, False, True)

            ' The load has already happened, so _currentCell is refreshed even when the grid is
            ' locked or _isDragging is False and no editor opens.
            If _isLocked OrElse Not _isDragging Then Exit Sub

            ' A split index set below the first visible position stops editing; a value below 0
            ' skips the test.
            If RowSplitIndex >= 0 AndAlso RowSplitIndex < _layout.MinColumn Then Exit Sub
            If ColumnSplitIndex >= 0 AndAlso ColumnSplitIndex < _layout.MinRow Then Exit Sub

            ' The column must be at or after _layout.MinRow, not past the last visible scrollable
            ' column, and not in the gap between the frozen columns and FirstScrollableColumn.
            ' With MinRow 0, two frozen columns, FirstScrollableColumn 5 and four scrollable
            ' columns, columns 0, 1 and 5 to 8 pass, while 2 to 4 and 9 onward exit.
            If _currentCell.Column >= _layout.MinRow Then
                If _currentCell.Column > FirstScrollableColumn + ScrollableColumnCount - 1 Then
                    Exit Sub
                End If
                If _currentCell.Column >= _layout.MinRow + FrozenColumnCount AndAlso _currentCell.Column < FirstScrollableColumn Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            If _currentCell.Row >= _layout.MinColumn Then
                ' When ChooseInt yields 0 the limit is _scrollRowStart + _scrollRowCount, so with
                ' start 10 and count 5, row 15 still passes and row 16 exits. Rows beyond
                ' MaxColumn - FrozenTailCount are trailing rows and are not stopped by this test.
                If _currentCell.Row > _scrollRowStart + _scrollRowCount - Rendering.GridHelpers.ChooseInt(_scrollRowStart >= _layout.MaxColumn + FrozenRowCount, 1, 0) AndAlso _currentCell.Row <= _layout.MaxColumn - FrozenTailCount Then
                    Exit Sub
                End If
                ' Rows after the frozen band but before _scrollRowStart are scrolled out of view
                ' and stop editing.
                If _currentCell.Row >= _layout.MinColumn + FrozenRowCount AndAlso _currentCell.Row < _scrollRowStart Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            ' CanEdit is consulted only when HasNoDataSource is False.
            If Not HasNoDataSource Then
                If Not CanEdit Then
                    Exit Sub
                End If
            End If
            ' A zero-width column or zero-height row blocks editing unless flag 128 is set on the
            ' cell.
            If GetColumnWidth(_currentCell.Column) = 0 OrElse GetRowHeight(_currentCell.Row) = 0 Then
                If (_currentCell.Flags And 128) = 0 Then
                    Exit Sub
                End If
            End If
            ' A read-only layout stops here. Otherwise each of five settings blocks editing on its
            ' own: the row's Locked, bit 16 of the style's BoxLeft, bit 16 of the column's
            ' Alignment, and cell flags 32 and 64.
            If Not _layout.IsReadOnly Then
                If _rowInfos(_currentCell.Row).Locked Then
                    Exit Sub
                End If
                If (_styleTable(_currentCell.StyleIndex).BoxLeft And 16) <> 0 Then
                    Exit Sub
                End If
                If (_columnInfos(_currentCell.Column).Alignment And 16) <> 0 Then
                    Exit Sub
                End If
                If (_currentCell.Flags And 32) <> 0 Then
                    Exit Sub
                End If
                If (_currentCell.Flags And 64) <> 0 Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            ' noTrailingRows is True when the bottom margin equals the horizontal scroll bar height, or 0
            ' when there is no bar. It adds one pixel to the client-area bottom limit below.
            If _bottomMargin = Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0) Then
                noTrailingRows = True
            End If
            If (_currentCell.Flags And 128) <> 0 Then
                ' mergeIndex is set only for flag-128 cells. Every later _mergedRanges(mergeIndex) read sits under
                ' the same flag test.
                mergeIndex = BinarySearchMerge(_currentCell.Row, _currentCell.Column)
            End If
            ' GetCellRect gets region codes by band: 1 and 2 for frozen rows, 3 and 4 for
            ' scrolling rows, 5 and 6 for trailing rows. Each band has a frozen-column and a
            ' scrollable-column code. A cell in neither column band leaves cellRect unset.
            If _currentCell.Row >= _layout.MinColumn AndAlso _currentCell.Row < _layout.MinColumn + FrozenRowCount Then
                If _currentCell.Column >= _layout.MinRow AndAlso _currentCell.Column < _layout.MinRow + FrozenColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 1)
                ElseIf _currentCell.Column >= FirstScrollableColumn AndAlso _currentCell.Column < FirstScrollableColumn + ScrollableColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 2)
                End If
            ElseIf _currentCell.Row >= _scrollRowStart AndAlso _currentCell.Row < _scrollRowStart + _scrollRowCount Then
                If _currentCell.Column >= _layout.MinRow AndAlso _currentCell.Column < _layout.MinRow + FrozenColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 3)
                ElseIf _currentCell.Column >= FirstScrollableColumn AndAlso _currentCell.Column < FirstScrollableColumn + ScrollableColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 4)
                End If
            ElseIf _currentCell.Row > _layout.MaxColumn - FrozenTailCount Then
                If _currentCell.Column >= _layout.MinRow AndAlso _currentCell.Column < _layout.MinRow + FrozenColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 5)
                ElseIf _currentCell.Column >= FirstScrollableColumn AndAlso _currentCell.Column < FirstScrollableColumn + ScrollableColumnCount Then
                    cellRect = GetCellRect(_currentCell.Row, _currentCell.Column, 6)
                End If
            End If
            ' Right and Bottom are widened by one pixel before clipping. The size check and the
            ' SetBounds arithmetic below subtract from this widened span.
            cellRect.Right = cellRect.Right + 1
            cellRect.Bottom = cellRect.Bottom + 1

            ' A flag-128 cell in the frozen top rows may reach past that band. Its bottom then
            ' follows the row EndColumn into the trailing rows or the scrolling rows, clamped to
            ' the client area. A cell without that flag stops at ScrollAreaTop plus the border.
            If _currentCell.Row >= _layout.MinColumn AndAlso _currentCell.Row < _layout.MinColumn + FrozenRowCount Then
                If (_currentCell.Flags And 128) <> 0 Then
                    If _mergedRanges(mergeIndex).EndColumn > _layout.MaxColumn - FrozenTailCount Then
                        ' TrailingRowPositions is indexed from the first trailing row. With
                        ' MaxColumn 99 and FrozenTailCount 2 the first trailing row is 98, so an
                        ' EndColumn of 99 reads index 1 and adds the height of row 99.
                        bottom = TrailingRowPositions(_mergedRanges(mergeIndex).EndColumn - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(_mergedRanges(mergeIndex).EndColumn)
                    ElseIf _mergedRanges(mergeIndex).EndColumn > _scrollRowStart + _scrollRowCount - 1 Then
                        ' When EndColumn lies past the last visible scrolling row, the bottom goes
                        ' to the client-area limit instead.
                        bottom = Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0)
                    ElseIf _mergedRanges(mergeIndex).EndColumn >= _scrollRowStart Then
                        ' ScrollableRowOffsets is indexed one past the row's offset from
                        ' _scrollRowStart. With _scrollRowStart 10 and EndColumn 12 the index is
                        ' 3, and the result is capped at the client-area limit.
                        bottom = ScrollableRowOffsets(_mergedRanges(mergeIndex).EndColumn - _scrollRowStart + 1) + GetRowHeight(_mergedRanges(mergeIndex).EndColumn)
                        If bottom > Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0) Then
                            bottom = Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0)
                        End If
                    Else
                        ' An EndColumn before _scrollRowStart ends the cell at the top of the
                        ' scroll area plus the border.
                        bottom = ScrollAreaTop + _borderWidth
                    End If
                Else
                    ' This yields the smaller of the client-area limit and ScrollAreaTop plus the
                    ' border.
                    bottom = Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0)
                    If bottom > ScrollAreaTop + _borderWidth Then
                        bottom = ScrollAreaTop + _borderWidth
                    End If
                End If
            ElseIf _currentCell.Row >= _scrollRowStart AndAlso _currentCell.Row < _scrollRowStart + _scrollRowCount Then
                ' A scrolling-row cell extends into the trailing rows only through flag 128 and an
                ' EndColumn in that band. Any other result is capped at _lastVisibleRowPos just
                ' after.
                If (_currentCell.Flags And 128) <> 0 Then
                    If _mergedRanges(mergeIndex).EndColumn > _layout.MaxColumn - FrozenTailCount Then
                        bottom = TrailingRowPositions(_mergedRanges(mergeIndex).EndColumn - (_layout.MaxColumn - FrozenTailCount + 1)) + GetRowHeight(_mergedRanges(mergeIndex).EndColumn)
                    Else
                        bottom = Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0)
                    End If
                Else
                    bottom = Me.ClientSize.Height - _borderWidth - _bottomMargin + Rendering.GridHelpers.ChooseInt(noTrailingRows, 1, 0)
                End If
                If bottom > _lastVisibleRowPos Then
                    bottom = _lastVisibleRowPos
                End If
            ElseIf _currentCell.Row > _layout.MaxColumn - FrozenTailCount Then
                ' Trailing rows use the horizontal scroll bar height here instead of
                ' _bottomMargin, and the extra pixel is added without the noTrailingRows test.
                bottom = Me.ClientSize.Height - _borderWidth - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, GetHorizontalScrollBar().Height, 0) + 1
            End If
            ' The limit can only shrink the rectangle; a cell already shorter than the limit keeps
            ' its own bottom.
            If cellRect.Bottom > bottom Then
                cellRect.Bottom = bottom
            End If
            ' The variable bottom is reused here as the right-hand clip limit. A frozen-column
            ' cell stops at the end of the frozen band unless it is a flag-128 cell whose
            ' EndRow reaches into the visible scrollable columns.
            If _currentCell.Column >= _layout.MinRow AndAlso _currentCell.Column < _layout.MinRow + FrozenColumnCount Then
                If (_currentCell.Flags And 128) <> 0 Then
                    If _mergedRanges(mergeIndex).EndRow > FirstScrollableColumn + ScrollableColumnCount - 1 Then
                        ' An EndRow past the last visible scrollable column reaches to the client
                        ' width, less the border and any vertical scroll bar, plus one pixel.
                        bottom = Me.ClientSize.Width - _borderWidth - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) + 1
                    ElseIf _mergedRanges(mergeIndex).EndRow >= FirstScrollableColumn Then
                        ' Same indexing as the row offsets. With FirstScrollableColumn 5 and
                        ' EndRow 7, the result is ScrollableColumnOffsets(3) plus the width of
                        ' column 7, capped at the client edge.
                        bottom = ScrollableColumnOffsets(_mergedRanges(mergeIndex).EndRow - FirstScrollableColumn + 1) + GetColumnWidth(_mergedRanges(mergeIndex).EndRow)
                        If bottom > Me.ClientSize.Width - _borderWidth - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) + 1 Then
                            bottom = Me.ClientSize.Width - _borderWidth - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) + 1
                        End If
                    Else
                        bottom = ScrollAreaStart + _borderWidth
                    End If
                Else
                    ' This yields the smaller of the client-edge limit and ScrollAreaStart plus
                    ' the border.
                    bottom = Me.ClientSize.Width - _borderWidth - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) + 1
                    If bottom > ScrollAreaStart + _borderWidth Then
                        bottom = ScrollAreaStart + _borderWidth
                    End If
                End If
            ElseIf _currentCell.Column >= FirstScrollableColumn AndAlso _currentCell.Column < FirstScrollableColumn + ScrollableColumnCount Then
                ' Scrollable columns are limited only by the client edge, less the border and any
                ' vertical scroll bar.
                bottom = Me.ClientSize.Width - _borderWidth - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, GetVerticalScrollBar().Width, 0) + 1
            End If
            If cellRect.Right > bottom Then
                cellRect.Right = bottom
            End If
            ' The span must be at least 3 pixels in each direction. At a span of exactly 3, the
            ' editor is 0 pixels wide with borders and 2 pixels wide without. This also catches a
            ' cellRect that no region branch filled, which stays zero and becomes 1 by 1 after the
            ' widening.
            If cellRect.Right <= cellRect.Left + 2 OrElse cellRect.Bottom <= cellRect.Top + 2 Then Exit Sub

            Dim editorKind As Byte
            Dim editorMask As Byte

            ' The low four bits pick the editor. Flags 134 gives 6, which defers to the column's
            ' Kind2, so a Kind2 of 1 reaches the combo branch.
            editorKind = CByte(_currentCell.Flags And 15)
            If editorKind = 6 Then
                editorKind = _columnInfos(_currentCell.Column).Kind2
            End If

            ' A BoxBottom value of 0 in the low three bits falls back to the column's
            ' FormatKind. The result is passed to the editors as Mask.
            editorMask = CByte(_styleTable(_currentCell.StyleIndex).BoxBottom And 7)
            If editorMask = 0 Then
                editorMask = _columnInfos(_currentCell.Column).FormatKind
            End If

            ' Each exit after this point calls ResumeLayout(False) first. Kinds with no Case, such
            ' as 2 or 11 to 15, show no editor and leave _isEditing unchanged.
            Me.SuspendLayout()

            Select Case editorKind
                Case 0, 5, 6, 9, 10
                    If editorKind = 5 Then
                        ' Kind 5 with a non-blank Formula opens no editor unless
                        ' IsSuppressingRedraw is set.
                        If Len(Trim(_currentCell.Formula)) > 0 AndAlso Not IsSuppressingRedraw Then
                            Me.ResumeLayout(False)
                            Exit Sub
                        End If
                    End If

                    Dim oEditBox As MaskedTextInput.MaskedTextEditor

                    oEditBox = GetTextEditor()

                    ' The low two bits of the style's BoxLeft override the column. A value of 0
                    ' defers to the column's Alignment, where both 0 and 1 mean left.
                    Select Case _styleTable(_currentCell.StyleIndex).BoxLeft And 3
                        Case 0
                            Select Case _columnInfos(_currentCell.Column).Alignment And 3
                                Case 0, 1
                                    oEditBox.Alignment = HorizontalAlignment.Left
                                Case 2
                                    oEditBox.Alignment = HorizontalAlignment.Center
                                Case 3
                                    oEditBox.Alignment = HorizontalAlignment.Right
                            End Select
                        Case 1
                            oEditBox.Alignment = HorizontalAlignment.Left
                        Case 2
                            oEditBox.Alignment = HorizontalAlignment.Center
                        Case 3
                            oEditBox.Alignment = HorizontalAlignment.Right
                    End Select

                    oEditBox.SetMaxLength(_columnInfos(_currentCell.Column).MaxLength)
                    oEditBox.DecimalLength = _columnInfos(_currentCell.Column).DecimalPlaces

                    ' Bit 64 of BoxLeft turns on wrapping. The editor ForeColor comes from the
                    ' style's BoxBackColor, as it does in every other branch.
                    oEditBox.WrapText = (_styleTable(_currentCell.StyleIndex).BoxLeft And 64) <> 0
                    oEditBox.ForeColor = _styleTable(_currentCell.StyleIndex).BoxBackColor

                    oEditBox.SetEditorBackColor(GetCellBackColor(_currentCell))

                    oEditBox.SetEditorFont(GetCellFont(_currentCell.Row, _currentCell.Column))

                    oEditBox.Mask = editorMask

                    ' The text is cleared before the bounds change, and Formula is assigned only
                    ' after SetBounds.
                    oEditBox.Text = ""

                    ' With borders, the editor sits one pixel inside the cell and is 3 pixels
                    ' smaller. For a cellRect from 10 to 110, that gives left 11 and width 97. Without
                    ' borders it gives left 10 and width 99.
                    If _layout.HasCellBorder OrElse _hasInnerBorder Then
                        oEditBox.SetBounds(cellRect.Left + 1, cellRect.Top + 1, cellRect.Right - cellRect.Left - 3, cellRect.Bottom - cellRect.Top - 3)
                    Else
                        oEditBox.SetBounds(cellRect.Left, cellRect.Top, cellRect.Right - cellRect.Left - 1, cellRect.Bottom - cellRect.Top - 1)
                    End If
                    oEditBox.Text = _currentCell.Formula
                    ' With borders the caret goes to the end of the text; without them the whole
                    ' text is selected.
                    If _layout.HasCellBorder OrElse _hasInnerBorder Then
                        oEditBox.SetSelectionStart(Len(oEditBox.Text))
                    Else
                        oEditBox.SetSelectionStart(0)
                        oEditBox.SetSelectionLength(Len(oEditBox.Text))
                    End If
                    oEditBox.UpdateEditorLayout()
                    oEditBox.Visible = True
                    ' Focus goes to the inner txtEditor rather than to the wrapper control.
                    oEditBox.txtEditor.Focus()
                    oEditBox.Refresh()
                    oEditBox = Nothing
                    _isEditing = True
                Case 1
                    Dim combo As SelraVex.Controls.ComboEditor
                    ' Flags with low bits 1 use the shared combo from GetColumnModel. Reaching
                    ' this branch through a column Kind2 of 1 uses that column's own combo
                    ' instead, and a missing one ends the call with layout resumed.
                    If (_currentCell.Flags And 15) = 1 Then
                        combo = GetColumnModel()
                    Else
                        combo = FindComboEditor(_currentCell.Column)
                        If combo Is Nothing Then
                            Me.ResumeLayout(False)
                            Exit Sub
                        End If
                    End If
                    ' A ComboDropDown handler fills the list as the cell's editor opens; the shared
                    ' list starts empty for it.
                    If ComboDropDownEvent IsNot Nothing Then
                        If combo Is GetColumnModel() Then combo.GetItems().Clear()
                        ' The event arguments carry only the row, raised before the combo's
                        ' colors, bounds and text are set.
                        RaiseEvent ComboDropDown(Me, New ComboDropDownEventArgs(_currentCell.Row))
                    End If
                    With combo
                        .ForeColor = _styleTable(_currentCell.StyleIndex).BoxBackColor
                        .SetEditorBackColor(GetCellBackColor(_currentCell))
                        .SetEditorFont(GetCellFont(_currentCell.Row, _currentCell.Column))
                        .Mask = editorMask
                        .SetMaxLength(_columnInfos(_currentCell.Column).MaxLength)
                        .DecimalLength = _columnInfos(_currentCell.Column).DecimalPlaces
                        .Text = ""
                        If _layout.HasCellBorder OrElse _hasInnerBorder Then
                            .SetBounds(cellRect.Left + 1, cellRect.Top + 1, cellRect.Right - cellRect.Left - 3, cellRect.Bottom - cellRect.Top - 3)
                        Else
                            .SetBounds(cellRect.Left, cellRect.Top, cellRect.Right - cellRect.Left - 1, cellRect.Bottom - cellRect.Top - 1)
                        End If
                        ' A drop-down with Col above 0 shows DisplayText instead of Formula.
                        If combo.Col > 0 Then
                            .Text = _currentCell.DisplayText
                        Else
                            .Text = _currentCell.Formula
                        End If
                        If _layout.HasCellBorder OrElse _hasInnerBorder Then
                            .SetSelectionStart(Len(.Text))
                        Else
                            .SetSelectionStart(0)
                            .SetSelectionLength(Len(.Text))
                        End If
                        .UpdateEditorLayout()
                        .Visible = True
                        .Focus()
                        .Refresh()
                    End With
                    _isEditing = True
                Case 3, 7, 8
                    Dim dtPicker As DatePickerControls.DatePicker
                    dtPicker = GetCalendarEditor()
                    ' Kinds 3, 7 and 8 map in order to value kinds 0, 1 and 2.
                    Select Case editorKind
                        Case 3
                            dtPicker.SetValueKind(0)
                        Case 7
                            dtPicker.SetValueKind(1)
                        Case 8
                            dtPicker.SetValueKind(2)
                    End Select

                    ' RebuildMask is called only after DateFormat, TimeFormat and
                    ' DisplayDateTimeMask are all assigned.
                    dtPicker.DateFormat = _layout.DateFormatCode
                    dtPicker.TimeFormat = _timeFormatCode
                    dtPicker.DisplayDateTimeMask = _displayDateMask
                    dtPicker.RebuildMask()

                    dtPicker.ForeColor = _styleTable(_currentCell.StyleIndex).BoxBackColor

                    dtPicker.SetEditorBackColor(GetCellBackColor(_currentCell))

                    dtPicker.SetEditorFont(GetCellFont(_currentCell.Row, _currentCell.Column))

                    If _layout.HasCellBorder OrElse _hasInnerBorder Then
                        dtPicker.SetBounds(cellRect.Left + 1, cellRect.Top + 1, cellRect.Right - cellRect.Left - 3, cellRect.Bottom - cellRect.Top - 3)
                    Else
                        dtPicker.SetBounds(cellRect.Left, cellRect.Top, cellRect.Right - cellRect.Left - 1, cellRect.Bottom - cellRect.Top - 1)
                    End If

                    dtPicker.Text = _currentCell.Formula

                    ' The length test reads Text, but caret and selection positions use
                    ' GetEditorText. Text of four characters or fewer puts the caret at 0 and
                    ' selects nothing.
                    If _layout.HasCellBorder OrElse _hasInnerBorder Then
                        If Len(dtPicker.Text) > 4 Then
                            dtPicker.SetEditorSelectionStart(Len(dtPicker.GetEditorText()))
                        Else
                            dtPicker.SetEditorSelectionStart(0)
                        End If
                    Else
                        dtPicker.SetEditorSelectionStart(0)
                        If Len(dtPicker.Text) > 4 Then
                            dtPicker.SetEditorSelectionLength(Len(dtPicker.GetEditorText()))
                        End If
                    End If

                    dtPicker.LayoutChildren()
                    dtPicker.Visible = True
                    dtPicker.Focus()
                    dtPicker.Refresh()
                    dtPicker = Nothing

                    _isEditing = True

                Case 4
                    ' The kind-4 editor from GetRowModel takes SetBackColor and SetFont rather
                    ' than the SetEditor variants used by the other editors.
                    With GetRowModel()
                        .SetMaxLength(_columnInfos(_currentCell.Column).MaxLength)

                        .ForeColor = _styleTable(_currentCell.StyleIndex).BoxBackColor

                        .SetBackColor(GetCellBackColor(_currentCell))

                        .SetFont(GetCellFont(_currentCell.Row, _currentCell.Column))

                        .Mask = editorMask
                        .SetMaxLength(_columnInfos(_currentCell.Column).MaxLength)
                        .DecimalLength = _columnInfos(_currentCell.Column).DecimalPlaces

                        .Text = ""

                        If _layout.HasCellBorder OrElse _hasInnerBorder Then
                            .SetBounds(cellRect.Left + 1, cellRect.Top + 1, cellRect.Right - cellRect.Left - 3, cellRect.Bottom - cellRect.Top - 3)
                        Else
                            .SetBounds(cellRect.Left, cellRect.Top, cellRect.Right - cellRect.Left - 1, cellRect.Bottom - cellRect.Top - 1)
                        End If

                        .Text = _currentCell.Formula

                        If _layout.HasCellBorder Or _hasInnerBorder Then
                            .SetSelectionStart(Len(.Text))
                        Else
                            .SetSelectionStart(0)
                            .SetSelectionLength(Len(.Text))
                        End If

                        ' FitTextBoxHeight runs after bounds and text are set and before the
                        ' editor is shown.
                        .FitTextBoxHeight()

                        .Visible = True
                        .Focus()
                        .Refresh()
                    End With

                    _isEditing = True

            End Select

            ' Layout resumes without forcing a layout pass.
            Me.ResumeLayout(False)

            ' An error skipped under On Error Resume Next is cleared here, so Err.Number is 0 when
            ' the method returns normally.
            If Err.Number <> 0 Then
                Err.Clear()
            End If
        End Sub

    End Class
End Namespace
