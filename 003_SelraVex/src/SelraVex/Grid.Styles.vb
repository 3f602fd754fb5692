' Sets up the grid's default font entry and arranges its two scroll bars. UpdateScrollLayout first
' clamps the frozen leading rows and columns and the trailing fixed rows to the current _layout
' bounds. It then sums GetRowHeight and GetColumnWidth values against ClientSize to decide which
' bars are needed, and sets each bar's LargeChange and Maximum. Last, it positions each bar and
' shows or hides it. Nothing happens until _isReady is set and _bufferDc is nonzero, and the sizes
' those helpers return must be current before the call.
Namespace SelraVex
Partial Public Class Grid
    Inherits UserControl

#Region " Private variables "

    ''' <summary>
    ''' Forced to True during UpdateScrollLayout and then restored to its value on entry, so a
    ''' caller that had already set it keeps it set.
    ''' </summary>
    Private _isUpdating As Boolean
    ''' <summary>
    ''' Column width used to turn free pixels into a horizontal page size; a zero value is replaced
    ''' by 80 during layout.
    ''' </summary>
    Private _defaultColumnWidth As Long
    ''' <summary>
    ''' Row height used for the vertical page size whenever _layout.RowHeightFactor is zero.
    ''' </summary>
    Private _defaultRowHeight As Long
    ''' <summary>
    ''' One byte per entry, summed into _hiddenRowCount after layout, so a flag of 1 adds one to
    ''' that count.
    ''' </summary>
    Private _hiddenRowFlags() As Byte

#End Region ' Private variables


#Region " Styles "

    Private Sub InitializeStyles()
        ' ReDim without Preserve discards any earlier entries, leaving exactly one font record at
        ' index 0 that holds the GridHelpers defaults.
        ReDim _fontTable(0)
        _fontTable(0).FontName = Rendering.GridHelpers.DefaultFontName
        _fontTable(0).FontSize = Rendering.GridHelpers.DefaultFontSize
    End Sub

#End Region ' Styles


#Region " Scroll Bars Arrangement "

    Private Sub UpdateScrollLayout()
        ' With On Error Resume Next, a runtime error anywhere below moves on to the following
        ' statement, so later steps still run with whatever values were already set.
        On Error Resume Next

        ' Layout runs only once the grid is ready and _bufferDc is nonzero. Until then the bars
        ' keep their previous state.
        If Not _isReady OrElse _bufferDc = 0 Then
            Exit Sub
        End If

        ' The caller's flag is saved here and put back before the hidden-row recount and the bar
        ' placement.
        Dim wasUpdating As Boolean = _isUpdating
        _isUpdating = True

        Dim i As Integer
        Dim lastColumn As Integer = 0
        Dim availHeight As Integer, availWidth As Integer
        Dim rowHeight As Integer, pageSize As Integer
        Dim lastRow As Integer = 0
        Dim hScrollHeight As Integer
        ' System metrics 2 and 3 give the standard vertical bar width and horizontal bar height,
        ' used to reserve room for each bar.
        Dim vScrollWidth As Integer = NativeInterop.NativeMethods.GetSystemMetrics(2)
        hScrollHeight = NativeInterop.NativeMethods.GetSystemMetrics(3)

        'Adjust rows---------------------------------------------------------------------------------
        If _layout.MinColumn + FrozenRowCount > _layout.MaxColumn + 1 Then
            ' Keeps the frozen rows within MaxColumn; e.g. MinColumn 1, MaxColumn 3 and
            ' FrozenRowCount 5 give 6 > 4, so FrozenRowCount becomes 3 and _scrollRowStart becomes
            ' 4.
            FrozenRowCount = Math.Max(_layout.MaxColumn + 1 - _layout.MinColumn, 0)
            _scrollRowStart = _layout.MinColumn + FrozenRowCount
        End If

        If _layout.MinColumn + FrozenRowCount + _fixedCount > _layout.MaxColumn + 1 Then
            ' _fixedCount is limited to the rows left after the frozen ones and can fall to zero.
            _fixedCount = Math.Max(_layout.MaxColumn + 1 - _layout.MinColumn - FrozenRowCount, 0)
        End If

        ' FrozenTailCount copies _fixedCount only when those rows still fit, and may be zeroed
        ' again below if they do not fit on screen.
        If _fixedCount > 0 Then
            If _layout.MinColumn + FrozenRowCount + _fixedCount > _layout.MaxColumn + 1 Then
                FrozenTailCount = 0
            Else
                FrozenTailCount = _fixedCount
            End If
        Else
            FrozenTailCount = 0
        End If

        'Adjust columns---------------------------------------------------------------------------------
        If _layout.MinRow + FrozenColumnCount > _layout.MaxRow + 1 Then
            ' Same clamp for columns, moving FirstScrollableColumn to just past the frozen ones.
            FrozenColumnCount = Math.Max(_layout.MaxRow + 1 - _layout.MinRow, 0)
            FirstScrollableColumn = _layout.MinRow + FrozenColumnCount
        End If

        ' Neither the first scrolling row nor the first scrolling column may sit inside the frozen
        ' area.
        If _scrollRowStart < _layout.MinColumn + FrozenRowCount Then
            _scrollRowStart = _layout.MinColumn + FrozenRowCount
        End If

        If FirstScrollableColumn < _layout.MinRow + FrozenColumnCount Then
            FirstScrollableColumn = _layout.MinRow + FrozenColumnCount
        End If

        'Total width of the frozen columns.
        ScrollAreaStart = 0
        Dim pass As Integer, total As Integer
        ' ScrollAreaStart and ScrollAreaTop are the pixel offsets where scrolling content begins,
        ' summed over every index before the first scrollable one.
        For i = 0 To _layout.MinRow + FrozenColumnCount - 1
            ScrollAreaStart = ScrollAreaStart + GetColumnWidth(i)
        Next

        'Total height of the frozen rows.
        ScrollAreaTop = 0
        For i = 0 To _layout.MinColumn + FrozenRowCount - 1
            ScrollAreaTop = ScrollAreaTop + GetRowHeight(i)
        Next

        HasHorizontalScroll = False
        HasVerticalScroll = False

        'If all columns fit on the screen, scroll back to the first scrollable column.
        total = ScrollAreaStart + _borderWidth * 2 + vScrollWidth
        ' If this loop ends without Exit For, i is left at MaxRow + 1. The next test reads that to
        ' tell that every column fits even with room kept for a vertical bar, and then resets the
        ' view to its start.
        For i = _layout.MinRow + FrozenColumnCount To _layout.MaxRow
            total = total + GetColumnWidth(i)
            Select Case total
                Case Is > ClientSize.Width
                    Exit For
            End Select
        Next
        If i = _layout.MaxRow + 1 Then
            FirstScrollableColumn = _layout.MinRow + FrozenColumnCount
            _isUpdating = True
            GetHorizontalScrollBar().Value = 0
        End If

        'If all rows fit on the screen, scroll back to the first scrollable row.
        total = ScrollAreaTop + _borderWidth * 2 + hScrollHeight
        For i = _layout.MinColumn + FrozenRowCount To _layout.MaxColumn
            total = total + GetRowHeight(i)
            Select Case total
                Case Is > ClientSize.Height
                    Exit For
            End Select
        Next
        ' Same end-of-loop test for rows: i equals MaxColumn + 1 only when no row overflowed.
        If i = _layout.MaxColumn + 1 Then
            _scrollRowStart = _layout.MinColumn + FrozenRowCount
            _isUpdating = True
            GetVerticalScrollBar().Value = 0
        End If

        ' A view already scrolled past its start keeps its bar if ScrollBarMode allows it: 1 or 3
        ' for horizontal, 2 or 3 for vertical.
        If FirstScrollableColumn > _layout.MinRow + FrozenColumnCount Then
            HasHorizontalScroll = _layout.ScrollBarMode = 1 OrElse _layout.ScrollBarMode = 3
        End If

        If _scrollRowStart > _layout.MinColumn + FrozenRowCount Then
            HasVerticalScroll = _layout.ScrollBarMode = 2 OrElse _layout.ScrollBarMode = 3
        End If

        'Each scroll bar takes room from the other one, so check twice.
        For pass = 1 To 2
            ' A bar added in pass 1 shrinks the space in the other direction, which pass 2
            ' rechecks. The loop stops early once both bars are on.
            If Not HasHorizontalScroll Then
                total = ScrollAreaStart + _borderWidth * 2 + Rendering.GridHelpers.ChooseInt(HasVerticalScroll, vScrollWidth, 0)
                For i = FirstScrollableColumn To _layout.MaxRow
                    total = total + GetColumnWidth(i)
                    If total > ClientSize.Width Then
                        HasHorizontalScroll = _layout.ScrollBarMode = 1 OrElse _layout.ScrollBarMode = 3
                        Exit For
                    End If
                Next
            End If

            If Not HasVerticalScroll Then
                total = ScrollAreaTop + _borderWidth * 2 + Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, hScrollHeight, 0)
                For i = _scrollRowStart To _layout.MaxColumn
                    total = total + GetRowHeight(i)
                    If total > ClientSize.Height Then
                        HasVerticalScroll = _layout.ScrollBarMode = 2 OrElse _layout.ScrollBarMode = 3
                        Exit For
                    End If
                Next
            End If

            If HasHorizontalScroll AndAlso HasVerticalScroll Then
                Exit For
            End If
        Next

        'Rows frozen at the bottom must fit on the screen.
        If FrozenTailCount > 0 Then
            ' The frozen top rows, the horizontal bar and every tail row must fit inside the
            ' borders, or the tail stops being frozen.
            total = ScrollAreaTop
            If HasHorizontalScroll Then
                total = total + GetHorizontalScrollBar().Height
            End If

            For i = _layout.MaxColumn To _layout.MaxColumn - FrozenTailCount + 1 Step -1
                total = total + GetRowHeight(i)
                If total > ClientSize.Height - _borderWidth * 2 Then
                    FrozenTailCount = 0
                    Exit For
                End If
            Next

            If FrozenTailCount > 0 Then
                ' There must also be room for the nearest scrolling row of nonzero height above
                ' the tail, so at least one such row can show.
                For i = _layout.MaxColumn - FrozenTailCount To _layout.MinColumn + FrozenRowCount Step -1
                    If GetRowHeight(i) > 0 Then
                        total = total + GetRowHeight(i)
                        If total > ClientSize.Height - _borderWidth * 2 Then
                            FrozenTailCount = 0
                        End If
                        Exit For
                    End If
                Next
            End If
        End If

        If FrozenTailCount > 0 Then
            ' With a frozen tail, scrolling may not start inside the tail rows.
            If _scrollRowStart > _layout.MaxColumn - FrozenTailCount Then
                _scrollRowStart = _layout.MaxColumn - FrozenTailCount
            End If
        End If

        If HasHorizontalScroll Then
            ' A bar is dropped when the client area is smaller than the bar itself or MaxRow is 1
            ' or less; the vertical check uses MaxColumn.
            If ClientSize.Height - _borderWidth * 2 < GetHorizontalScrollBar().Height OrElse _layout.MaxRow <= 1 Then
                HasHorizontalScroll = False
            End If
        End If

        If HasVerticalScroll Then
            If ClientSize.Width - _borderWidth * 2 < GetVerticalScrollBar().Width OrElse _layout.MaxColumn <= 1 Then
                HasVerticalScroll = False
            End If
        End If

        ' With _hiddenRowCount at zero, neither bar is shown, whatever the checks above decided.
        If _hiddenRowCount = 0 Then
            HasHorizontalScroll = False
            HasVerticalScroll = False
        End If

        'Compute the range of horizontal scroll bar.
        total = ScrollAreaStart + _borderWidth * 2 + Rendering.GridHelpers.ChooseInt(HasVerticalScroll, vScrollWidth, 0)
        ' Walks back from the last column, adding widths until they overflow. The overflowing
        ' index i means that starting at i + 1 lets the rest fit. If nothing overflows, the loop
        ' leaves i at FirstScrollableColumn - 1.
        For i = _layout.MaxRow To FirstScrollableColumn Step -1
            total = total + GetColumnWidth(i)
            If total > ClientSize.Width Then
                lastColumn = i
                Exit For
            End If
        Next
        If i < FirstScrollableColumn Then
            lastColumn = FirstScrollableColumn - 1
        End If
        ' If the last column alone overflows, i + 1 would lie past the end, so the limit is pulled
        ' back to leave MaxRow as the first column shown.
        If lastColumn = _layout.MaxRow AndAlso _layout.MaxRow >= 1 Then
            lastColumn = _layout.MaxRow - 1
        End If
        ' Turns the index into an offset from the first scrollable column. E.g. MinRow 0,
        ' FrozenColumnCount 1 and an overflow at column 5 give 5, the offset of column 6 from
        ' column 1.
        lastColumn = lastColumn - _layout.MinRow - FrozenColumnCount + 1

        If lastColumn < 0 Then
            HasHorizontalScroll = False
        Else
            If _defaultColumnWidth = 0 Then
                _defaultColumnWidth = 80
            End If

            availWidth = ClientSize.Width - ScrollAreaStart - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, vScrollWidth, 0) - 2 * _borderWidth
            If availWidth > 0 Then
                ' E.g. 400 free pixels at width 80 give a page of 5. With lastColumn 3, Maximum
                ' becomes 7, and a WinForms bar then stops at value 7 - 5 + 1 = 3.
                If Int(availWidth / _defaultColumnWidth) > 0 Then
                    pageSize = CInt(Int(availWidth / _defaultColumnWidth))
                    GetHorizontalScrollBar().LargeChange = pageSize
                    GetHorizontalScrollBar().Maximum = lastColumn + pageSize - 1
                Else
                    GetHorizontalScrollBar().LargeChange = 1
                    GetHorizontalScrollBar().Maximum = lastColumn
                End If
            Else
                ' With no width left, the range runs instead to the last column of nonzero width,
                ' one step per column.
                For i = _layout.MaxRow To FirstScrollableColumn Step -1
                    If GetColumnWidth(i) > 0 Then
                        lastColumn = i
                        Exit For
                    End If
                Next
                If lastColumn < FirstScrollableColumn Then
                    lastColumn = FirstScrollableColumn - 1
                End If
                If lastColumn = _layout.MaxRow AndAlso _layout.MaxRow >= 1 Then
                    lastColumn = _layout.MaxRow - 1
                End If
                lastColumn = lastColumn - _layout.MinRow - FrozenColumnCount + 1
                GetHorizontalScrollBar().LargeChange = 1
                GetHorizontalScrollBar().Maximum = lastColumn
            End If
        End If

        'Compute the range of vertical scroll bar.
        total = ScrollAreaTop + _borderWidth * 2 + Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, hScrollHeight, 0)
        ' The frozen tail rows always stay on screen, so their heights count first before the
        ' backward walk over the scrolling rows.
        For i = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
            total = total + GetRowHeight(i)
        Next
        For i = _layout.MaxColumn - FrozenTailCount To _scrollRowStart Step -1
            total = total + GetRowHeight(i)
            If total > ClientSize.Height Then
                lastRow = i
                Exit For
            End If
        Next
        If i < _scrollRowStart Then
            lastRow = _scrollRowStart - 1
        End If
        If lastRow = _layout.MaxColumn AndAlso _layout.MaxColumn >= 1 Then
            lastRow = _layout.MaxColumn - 1
        End If
        lastRow = lastRow - _layout.MinColumn - FrozenRowCount + 1

        If lastRow < 0 Then
            HasVerticalScroll = False
        Else
            ' The page size uses RowHeightFactor when set and falls back to _defaultRowHeight
            ' otherwise.
            If _layout.RowHeightFactor = 0 Then
                rowHeight = CInt(_defaultRowHeight)
            Else
                rowHeight = _layout.RowHeightFactor
            End If

            availHeight = ClientSize.Height - ScrollAreaTop - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, hScrollHeight, 0) - 2 * _borderWidth
            ' The tail rows take their share of the page height as well.
            For i = _layout.MaxColumn - FrozenTailCount + 1 To _layout.MaxColumn
                availHeight = availHeight - GetRowHeight(i)
            Next

            If availHeight > 0 Then
                If Int(availHeight / rowHeight) > 0 Then
                    pageSize = CInt(Int(availHeight / rowHeight))
                    GetVerticalScrollBar().LargeChange = pageSize
                    GetVerticalScrollBar().Maximum = lastRow + pageSize - 1
                Else
                    GetVerticalScrollBar().LargeChange = 1
                    GetVerticalScrollBar().Maximum = lastRow
                End If
            Else
                ' Mirrors the horizontal fallback, searching from just above the tail for the last
                ' row of nonzero height.
                For i = _layout.MaxColumn - FrozenTailCount To _scrollRowStart Step -1
                    If GetRowHeight(i) > 0 Then
                        lastRow = i
                        Exit For
                    End If
                Next
                If lastRow < _scrollRowStart Then
                    lastRow = _scrollRowStart - 1
                End If
                If lastRow = _layout.MaxColumn AndAlso _layout.MaxColumn >= 1 Then
                    lastRow = _layout.MaxColumn - 1
                End If
                lastRow = lastRow - _layout.MinColumn - FrozenRowCount + 1
                GetVerticalScrollBar().Maximum = lastRow
                GetVerticalScrollBar().LargeChange = 1
            End If
        End If

        _isUpdating = wasUpdating

        ' Rebuilds _hiddenRowCount as the sum of every flag byte, starting from zero.
        If _hiddenRowCount > 0 Then
            _hiddenRowCount = 0
            ' The sum runs only when the upper bound is above 0, so an array holding a single
            ' element leaves the count at zero.
            If UBound(_hiddenRowFlags, 1) > 0 Then
                For i = LBound(_hiddenRowFlags, 1) To UBound(_hiddenRowFlags, 1)
                    _hiddenRowCount = _hiddenRowCount + _hiddenRowFlags(i)
                Next
            End If
        End If

        'Place the scroll bars------------------------------------------------------------------------------
        SuspendLayout()

        If HasHorizontalScroll Then
            ' The horizontal bar sits along the bottom edge inside the border, narrowed by the
            ' vertical bar's width when both show.
            availWidth = Math.Max(0, ClientSize.Width - Rendering.GridHelpers.ChooseInt(HasVerticalScroll, vScrollWidth, 0) - 2 * _borderWidth)
            GetHorizontalScrollBar().SetBounds(_borderWidth, ClientSize.Height - hScrollHeight - _borderWidth, availWidth, hScrollHeight)
            GetHorizontalScrollBar().Visible = True
        Else
            GetHorizontalScrollBar().Visible = False
        End If

        If HasVerticalScroll Then
            availHeight = Math.Max(0, ClientSize.Height - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, hScrollHeight, 0) - 2 * _borderWidth)
            ' The vertical bar sits along the right edge, shortened by the horizontal bar's height
            ' when both show.
            GetVerticalScrollBar().SetBounds(ClientSize.Width - vScrollWidth - _borderWidth, _borderWidth, vScrollWidth, availHeight)
            GetVerticalScrollBar().Visible = True
        Else
            GetVerticalScrollBar().Visible = False
        End If

        ' Passing False closes the suspended block without forcing an immediate layout pass.
        ResumeLayout(False)
    End Sub

#End Region ' Scroll Bars Arrangement

End Class
End Namespace
