' Draws the border lines of one grid cell onto the off-screen device context _bufferDc. A cell
' whose handle marks it as merged is first resolved through its merged range. Its rectangle is
' then clipped to the pane picked by area, and optionally to a caller region, before any line is
' drawn. Depending on drawBorders, either the styled borders from _styleTable are drawn in
' _appearance.BorderColor, or plain lines in the style's fore colour are drawn on unstyled sides.
' The clip is removed at the end, and errors are swallowed so that painting continues.
Imports NativeInterop

Namespace SelraVex

    Partial Public Class Grid
        Inherits UserControl

        ''' <summary>
        ''' skipSides is a bit mask: 1 suppresses the left side, 2 the right, 4 the top and 8 the
        ''' bottom. The two diagonals ignore it. limitRegion is a GDI region handle, or zero. area
        ''' takes a value from 1 to 6 and both selects the clip band and is passed on to
        ''' GetCellRect.
        ''' </summary>
        Private Sub DrawCellBorders(ByVal cell As CellInfo, ByVal drawBorders As Boolean, ByVal skipSides As Byte, ByVal limitRegion As Integer, ByVal area As Integer)
            Dim clipRegion As Integer
            Dim pos As NativeMethods.Point2
            Dim oldPen As Integer
            Dim pen As Integer
            Dim mergeIndex As Integer
            Dim lineStyle As Byte
            Dim bounds As NativeMethods.Rect
            Dim cellData As CellInfo
            ' Each error goes to ErrorHandler, which resumes at the statement after the one that
            ' failed. A bad style index or a failed GDI call therefore skips one step instead of
            ' aborting the whole paint.
            On Error GoTo ErrorHandler
            cellData = cell
            ' _cellHandles is indexed (column, row), but FindMergeIndex and LoadCellData take (row,
            ' column). Keep each argument order as it is.
            If _cellHandles(cellData.Column, cellData.Row).ToInt64() < 0L Then
                ' A negative handle value is what sends a cell through the merge lookup. Only a
                ' non-negative merge index leads to LoadCellData being called with that range's
                ' minimum corner.
                mergeIndex = FindMergeIndex(cellData.Row, cellData.Column)
                If mergeIndex >= 0 Then
                    LoadCellData(_mergedRanges(mergeIndex).MinCol, _mergedRanges(mergeIndex).MinRow, cellData, True, True)
                End If
            End If
            ' Everything from here on reads cellData, so whatever LoadCellData left there decides
            ' which rectangle is measured and which style is used.
            bounds = GetCellRect(cellData.Row, cellData.Column, area)
            ' Grows the rectangle one pixel to the left and one pixel up, so this cell's lines
            ' land on the pixel it shares with its left and upper neighbours. Example:
            ' (10,20)-(60,40) becomes (9,19)-(60,40).
            NativeMethods.SetRect(bounds, bounds.Left - 1, bounds.Top - 1, bounds.Right, bounds.Bottom)
            ' A hidden row or column gives zero width or height, so one after the grow. Leave
            ' before any region is made or the clip is changed, so there is nothing to restore.
            If bounds.Right - bounds.Left = 1 OrElse bounds.Bottom - bounds.Top = 1 Then
                Exit Sub
            End If
            ' Each case intersects the cell rectangle, widened by one more pixel on every side,
            ' with one band of the control. Odd areas run from FixedColumnsWidth + _borderWidth to
            ' ScrollAreaStart + _borderWidth, and even areas run from about ScrollAreaStart to
            ' TotalWidth. Areas 1 and 2 run from _scrollOffsetY down to ScrollAreaTop, 3 and 4 run
            ' below that, and 5 and 6 form the strip at the bottom. Example, area 1: with
            ' FixedColumnsWidth 40, _borderWidth 2 and bounds.Left 9, Max(42, 8) gives a left edge
            ' of 42.
            Select Case area
                Case 1
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(_scrollOffsetY + _borderWidth, bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth, bounds.Right + 1), Math.Min(ScrollAreaTop + _borderWidth, bounds.Bottom + 1))
                Case 2
                    ' When frozen columns exist, the left limit moves back one pixel. Example:
                    ' with ScrollAreaStart 100, _borderWidth 2 and one frozen column, the limit is
                    ' 101, and a bounds.Left of 150 still yields Max(101, 149) = 149.
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt((FrozenColumnCount > 0), 1, 0), bounds.Left - 1), Math.Max(_scrollOffsetY + _borderWidth, bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(ScrollAreaTop + _borderWidth, bounds.Bottom + 1))
                Case 3
                    ' The bottom limit is the smallest of three values: _lastVisibleRowPos, the
                    ' client height less the border and _bottomMargin (one less again when
                    ' FrozenTailCount is not zero), and bounds.Bottom + 1. Example: with height
                    ' 300, border 2, margin 18 and three tail rows, the middle value is 279. With
                    ' _lastVisibleRowPos 290 and bounds.Bottom 100, the result is 101.
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(ScrollAreaTop + _borderWidth - Rendering.GridHelpers.ChooseInt((FrozenRowCount > 0), 1, 0), bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth, bounds.Right + 1), Math.Min(_lastVisibleRowPos, Math.Min(Me.ClientSize.Height - _borderWidth - _bottomMargin - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, 0, 1), bounds.Bottom + 1)))
                Case 4
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt((FrozenColumnCount > 0), 1, 0), bounds.Left - 1), Math.Max(ScrollAreaTop + _borderWidth - Rendering.GridHelpers.ChooseInt((FrozenRowCount > 0), 1, 0), bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(_lastVisibleRowPos, Math.Min(Me.ClientSize.Height - _borderWidth - _bottomMargin - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, 0, 1), bounds.Bottom + 1)))
                Case 5
                    ' The bottom strip starts one pixel above the client height less the border
                    ' and margin, at the same line that areas 3 and 4 use as their limit when
                    ' FrozenTailCount is not zero. It extends down to TotalHeight.
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(Me.ClientSize.Height - _borderWidth - _bottomMargin - 1, bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth, bounds.Right + 1), Math.Min(TotalHeight, bounds.Bottom + 1))
                Case 6
                    clipRegion = NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt((FrozenColumnCount > 0), 1, 0), bounds.Left - 1), Math.Max(Me.ClientSize.Height - _borderWidth - _bottomMargin - 1, bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(TotalHeight, bounds.Bottom + 1))
            End Select
            If limitRegion <> 0 Then
                ' Mode 1 is RGN_AND, so the clip keeps only the part that also lies inside
                ' limitRegion. Zero means no extra limit.
                NativeMethods.CombineRgn(clipRegion, clipRegion, limitRegion, 1)
            End If
            ' GDI keeps its own copy of a selected clip region, so the handle can be deleted at
            ' once while the clip stays in force on _bufferDc.
            NativeMethods.SelectClipRgn(_bufferDc, clipRegion)
            NativeMethods.DeleteObject(clipRegion)
            ' True draws the explicit border codes in the grid's border colour. False draws only
            ' the optional plain lines on sides whose code is zero.
            If drawBorders Then
                If (skipSides And 1) = 0 Then
                    ' BoxTop packs four two-bit codes: bits 0-1 for the left side, 2-3 for the
                    ' right, 4-5 for the top and 6-7 for the bottom. A code of 0 means no line, 1
                    ' a solid pen, 2 two solid lines and 3 pen style 2 (a dotted pen). Example:
                    ' BoxTop 150 (binary 10 01 01 10) gives a double left, a single right, a
                    ' single top and a double bottom.
                    lineStyle = CByte(_styleTable(cellData.StyleIndex).BoxTop And 3)
                    Select Case lineStyle
                        Case 1
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            ' The previous pen is put back before DeleteObject, because a pen must
                            ' not be deleted while it is still selected into the DC. Every case
                            ' below follows the same create, select, restore and delete order.
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                            ' LineTo does not paint its end point, so this line covers Top through
                            ' Bottom - 1. The right and bottom sides end at +1 so that their last
                            ' pixel is included.
                            NativeMethods.LineTo(_bufferDc, bounds.Left, bounds.Bottom)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 2
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            ' The extra line of a left double border lies outside the rectangle,
                            ' at Left - 1. It is visible only because the clip band reaches one
                            ' pixel beyond bounds.
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Top - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Left - 1, bounds.Bottom + 1)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Left, bounds.Bottom + 1)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 3
                            ' Pen style 2 gives a dotted line.
                            pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Left, bounds.Bottom)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                    End Select
                End If
                If (skipSides And 2) = 0 Then
                    ' Integer division by 4 shifts bits 2-3 down to a code from 0 to 3. The later
                    ' divisions by 16 and 64 do the same for the top and bottom fields.
                    lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 12) \ 4)
                    Select Case lineStyle
                        Case 1
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Right, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right, bounds.Bottom + 1)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 2
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            ' A right double border grows inward, at Right - 1 and Right, unlike
                            ' the left one, which grows outward.
                            NativeMethods.MoveToEx(_bufferDc, bounds.Right - 1, bounds.Top - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right - 1, bounds.Bottom + 1)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Right, bounds.Top - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right, bounds.Bottom + 1)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 3
                            pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Right, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right, bounds.Bottom + 1)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                    End Select
                End If
                If (skipSides And 4) = 0 Then
                    lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 48) \ 16)
                    Select Case lineStyle
                        Case 1
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right, bounds.Top)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 2
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            ' A top double border uses Top - 1 and Top, spanning Left - 1 through
                            ' Right. It mirrors the outward growth of the left side.
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Top - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top - 1)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 3
                            pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right, bounds.Top)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                    End Select
                End If
                If (skipSides And 8) = 0 Then
                    lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 192) \ 64)
                    Select Case lineStyle
                        Case 1
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Bottom, pos)
                            ' Ends at Right + 1 so the bottom line includes the lower-right corner
                            ' pixel, which the single right line also reaches.
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 2
                            pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            ' A bottom double border grows inward, at Bottom - 1 and Bottom,
                            ' matching the right side.
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Bottom - 1, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom - 1)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Bottom, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                        Case 3
                            pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                            oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                            NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Bottom, pos)
                            NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                            NativeMethods.SelectObject(_bufferDc, oldPen)
                            NativeMethods.DeleteObject(pen)
                    End Select
                End If
                ' The low two bits of BoxRight hold a diagonal from the lower-left to the
                ' upper-right corner. It uses the same codes as the sides, and skipSides has no
                ' effect on it.
                lineStyle = CByte(_styleTable(cellData.StyleIndex).BoxRight And 3)
                Select Case lineStyle
                    Case 1
                        pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Bottom, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                    Case 2
                        pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        ' The second stroke of a double diagonal is shifted up one pixel and
                        ' starts one pixel further left, which gives a parallel line.
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Bottom - 1, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top - 1)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Bottom, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                    Case 3
                        pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Bottom, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Top)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                End Select
                ' Bits 2-3 of BoxRight hold the opposite diagonal, from the upper-left to the
                ' lower-right corner. Its double form likewise adds a stroke one pixel higher.
                lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxRight And 12) \ 4)
                Select Case lineStyle
                    Case 1
                        pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                    Case 2
                        pen = NativeMethods.CreatePen(0, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Top - 1, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom - 1)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left - 1, bounds.Top, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                    Case 3
                        pen = NativeMethods.CreatePen(2, 1, ColorTranslator.ToWin32(_appearance.BorderColor))
                        oldPen = NativeMethods.SelectObject(_bufferDc, pen)
                        NativeMethods.MoveToEx(_bufferDc, bounds.Left, bounds.Top, pos)
                        NativeMethods.LineTo(_bufferDc, bounds.Right + 1, bounds.Bottom)
                        NativeMethods.SelectObject(_bufferDc, oldPen)
                        NativeMethods.DeleteObject(pen)
                End Select
            Else
                ' In this branch, sides that have a border code draw nothing at all. A side with
                ' code 0 that is not skipped gets a line only when bit 32 of BoxLeft is set. That
                ' line is drawn in the style's BoxForeColor rather than the grid's border colour.
                lineStyle = CByte(_styleTable(cellData.StyleIndex).BoxTop And 3)
                If lineStyle = 0 AndAlso (skipSides And 1) = 0 Then
                    If (_styleTable(cellData.StyleIndex).BoxLeft And 32) <> 0 Then
                        Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Left, bounds.Top, bounds.Left, bounds.Bottom, ColorTranslator.ToWin32(_styleTable(cellData.StyleIndex).BoxForeColor), 1, 0, True)
                    End If
                End If
                lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 12) \ 4)
                If lineStyle = 0 AndAlso (skipSides And 2) = 0 Then
                    If (_styleTable(cellData.StyleIndex).BoxLeft And 32) <> 0 Then
                        Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Right, bounds.Top, bounds.Right, bounds.Bottom + 1, ColorTranslator.ToWin32(_styleTable(cellData.StyleIndex).BoxForeColor), 1, 0, True)
                    End If
                End If
                lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 48) \ 16)
                If lineStyle = 0 AndAlso (skipSides And 4) = 0 Then
                    If (_styleTable(cellData.StyleIndex).BoxLeft And 32) <> 0 Then
                        ' Starts at Left + 1 because the left line already paints the corner pixel
                        ' at (Left, Top).
                        Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Left + 1, bounds.Top, bounds.Right, bounds.Top, ColorTranslator.ToWin32(_styleTable(cellData.StyleIndex).BoxForeColor), 1, 0, True)
                    End If
                End If
                lineStyle = CByte((_styleTable(cellData.StyleIndex).BoxTop And 192) \ 64)
                If lineStyle = 0 AndAlso (skipSides And 8) = 0 Then
                    If (_styleTable(cellData.StyleIndex).BoxLeft And 32) <> 0 Then
                        ' Ends at Right + 1 so the lower-right corner pixel is painted, just as
                        ' the right line ends at Bottom + 1.
                        Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Left, bounds.Bottom, bounds.Right + 1, bounds.Bottom, ColorTranslator.ToWin32(_styleTable(cellData.StyleIndex).BoxForeColor), 1, 0, True)
                    End If
                End If
            End If
            ' Removes the clip so later painting on _bufferDc is not confined to this cell.
            ' Because errors resume at the next statement, this line is reached even after a
            ' drawing failure.
            NativeMethods.SelectClipRgn(_bufferDc, 0)
            ' Keeps the normal path from falling into the handler below.
            Exit Sub
ErrorHandler:
            ' The error is cleared and never reported to the caller. Execution resumes after the
            ' failing statement, so the remaining sides are still attempted.
            Err.Clear()
            Resume Next
        End Sub

    End Class

End Namespace
