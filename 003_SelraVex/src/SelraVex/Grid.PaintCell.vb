' Paints one grid cell into an off-screen buffer, using GDI calls on _bufferDc and GDI+ calls on
' _bufferGraphics. DrawCell first works out the rectangle to paint, widening it to the whole
' merged range when the cell is a merge anchor or is covered by one (through BinarySearchMerge,
' FindMergeIndex and _mergedRanges), and loads the cell through LoadCellData. It then builds a
' text format from style and column alignment bits and decides selection highlighting from
' _layout.SelectionRange and _selection. After that it paints the background (themed or flat
' fill), runs the owner-draw event, and draws text, indicator glyphs, the comment mark, borders
' and an optional header arrow, in that order. Every temporary clip region is combined with the
' caller's hClipRgn and swapped back before the next step selects its own.
Namespace SelraVex
    Partial Public Class Grid
        Inherits System.Windows.Forms.UserControl

#Region " C o d e "

#Region "  P a i n t   E v e n t "

        ''' <summary>
        ''' Paints one cell with its top-left corner at OffsetX, OffsetY. Output goes to the
        ''' _bufferDc device context and to _bufferGraphics. hClipRgn is the caller's clip region;
        ''' every temporary clip below is intersected with it and then reselected, so the caller's
        ''' clip is in place again on return.
        ''' </summary>
        Private Sub DrawCell(ByVal row As Integer, ByVal col As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal hClipRgn As Integer)
            ' Style bits tested against FontStyleBits of a _fontTable entry.
            Const FS_S_BOLD As Integer = 1
            Const FS_S_ITALIC As Integer = 2
            Const FS_S_UNDERLINE As Integer = 4
            Const FS_S_STRIKEOUT As Integer = 8

            ' Set only when a themed background call returns 0 (success). It then skips the flat
            ' fill and the edge drawing, and only thin grid lines are drawn at the end.
            Dim bCustomDraw As Boolean
            ' True when the painted span overlaps the normalized _layout.SelectionRange on the
            ' axis that applies to this cell; used for the selection fill, the theme state and
            ' bold header text.
            Dim bCellBackground As Boolean
            ' True when the cell's own row or column lies inside the normalized _selection; picks
            ' theme state 3 over 4 and the DrawEdge variant used for the border.
            Dim bCellForeground As Boolean
            Dim bHandled As Boolean
            ' Set only in the branch that paints the row matching _layout.MaxColumn in column 0;
            ' later it makes the check bitmap get drawn instead of text.
            Dim bClipped As Boolean
            Dim bCurrentRow As Boolean
            Dim bThemed As Boolean

            ' nFromRow..nToCol hold the span that is actually painted: the single cell, or a
            ' merged range whose rows come from MinCol..EndColumn and whose columns come from
            ' MinRow..EndRow.
            Dim nFromRow As Integer
            Dim nToRow As Integer
            Dim nFromCol As Integer
            Dim nToCol As Integer
            ' Min/max pairs for the two selections, normalized below so that From is never greater
            ' than To, whichever corner the selection was started from.
            Dim nSelRowFrom As Integer
            Dim nSelRowTo As Integer
            Dim nSelColFrom As Integer
            Dim nSelColTo As Integer
            Dim nCurRowFrom As Integer
            Dim nCurRowTo As Integer
            Dim nCurColFrom As Integer
            Dim nCurColTo As Integer

            Dim cell As CellInfo = Nothing
            Dim sDispText As String
            Dim crRect As NativeInterop.NativeMethods.Rect
            Dim crTextRect As NativeInterop.NativeMethods.Rect
            Dim bitmapRect As NativeInterop.NativeMethods.Rect
            Dim rcTheme As NativeInterop.NativeMethods.Rect
            Dim crClipRect As NativeInterop.NativeMethods.Rect
            Dim nCell As Integer
            Dim i As Integer
            Dim j As Integer
            ' The low two bits carry the horizontal choice (0, 1 or 2), the values 4 and 8 carry
            ' the vertical choice, and the remaining bits are a fixed base set. The whole value
            ' goes to DrawAlignedText or DrawRotatedText.
            Dim uFormat As Integer
            ' Stays 0 unless a font is created below; the restore-and-delete step keys on this, so
            ' a cell with no created font leaves the DC's current font untouched.
            Dim hFont As Integer
            Dim hOldFont As Integer
            Dim crOldColor As Integer
            Dim bmp As Bitmap
            Dim g As Graphics
            Dim hdcBitmap As IntPtr
            Dim hRgn As Integer
            Dim handler As OwnerDrawCellEventHandler
            Dim args As OwnerDrawCellEventArgs
            Dim cellFont As Font
            Dim cellFontStyle As FontStyle
            Dim hRgnIndicator As Integer
            Dim hRgnCheck As Integer
            Dim hRgnComment As Integer
            Dim hRgnArrowUp As Integer
            Dim hRgnArrowDown As Integer
            Dim crGridLine As Integer
            Dim crArrow As Integer
            Dim penUpShade As Pen
            Dim penUpLight As Pen
            Dim penDownShade As Pen
            Dim penDownLight As Pen

            ' The True branch handles cells backed by data and merges. The False branch only
            ' produces row-number text or an empty cell with a fixed format.
            If _isDragging Then
                ' When rows can be added to a bound source, this row in column 0 is drawn with no
                ' text and with bClipped set, so only the check bitmap shows there.
                If row = _layout.MaxColumn AndAlso col = 0 AndAlso Not HasNoDataSource AndAlso CanAddRows Then
                    LoadCellData(row, col, cell, False, True)
                    sDispText = ""
                    NativeInterop.NativeMethods.SetRect(crRect, OffsetX, OffsetY, OffsetX + GetColumnWidth(col), OffsetY + GetRowHeight(row))
                    bClipped = True
                    nFromRow = row
                    nToRow = row
                    nFromCol = col
                    nToCol = col
                Else
                    ' A handle of zero or more means the cell owns its data (plain cell or merge
                    ' anchor). A negative handle means the position is covered by a merge anchored
                    ' elsewhere and is handled in the Else branch.
                    If _cellHandles(col, row).ToInt64() >= 0 Then
                        LoadCellData(row, col, cell, False, True)
                        ' Row-number text counts from _rowNumberOffset at the row equal to
                        ' _layout.MinColumn; with MinColumn 1 and offset 1, row 4 shows "4".
                        If col = 0 AndAlso _layout.DisplayRowNumber AndAlso row >= _layout.MinColumn Then
                            sDispText = CStr(row - _layout.MinColumn + _rowNumberOffset)
                        Else
                            sDispText = cell.Formula
                        End If
                        ' Bit 128 of Flags marks a merge anchor. The rectangle starts as a
                        ' zero-size point at the offset and grows right and down over the merge
                        ' extent.
                        If (cell.Flags And 128) <> 0 Then
                            nCell = BinarySearchMerge(row, col)
                            NativeInterop.NativeMethods.SetRect(crRect, OffsetX, OffsetY, OffsetX, OffsetY)
                            ' MinRow..EndRow are summed with GetColumnWidth and MinCol..EndColumn
                            ' with GetRowHeight. The rectangle therefore covers the whole merged
                            ' range from this anchor cell.
                            For i = _mergedRanges(nCell).MinRow To _mergedRanges(nCell).EndRow
                                crRect.Right = crRect.Right + GetColumnWidth(i)
                            Next
                            For i = _mergedRanges(nCell).MinCol To _mergedRanges(nCell).EndColumn
                                crRect.Bottom = crRect.Bottom + GetRowHeight(i)
                            Next
                            ' Stores the merge bounds so that selection tests and owner-draw use
                            ' the whole range, not just this cell.
                            nFromRow = _mergedRanges(nCell).MinCol
                            nToRow = _mergedRanges(nCell).EndColumn
                            nFromCol = _mergedRanges(nCell).MinRow
                            nToCol = _mergedRanges(nCell).EndRow
                        Else
                            NativeInterop.NativeMethods.SetRect(crRect, OffsetX, OffsetY, OffsetX + GetColumnWidth(col), OffsetY + GetRowHeight(row))
                            nFromRow = row
                            nToRow = row
                            nFromCol = col
                            nToCol = col
                        End If
                    Else 'Overflowing Cell
                        ' For a covered cell, the rectangle is pushed left and up by the sizes of
                        ' the merged columns and rows before this one, then right and down through
                        ' the merge end. Example: merge columns 2..4, all 30 px wide, painting
                        ' column 3 at OffsetX 100 gives Left 70 and Right 160, which spans all
                        ' three columns.
                        nCell = FindMergeIndex(row, col)
                        ' Reads the anchor, passing its row (MinCol) and column (MinRow), so text,
                        ' style, font and comment all come from the anchor cell.
                        LoadCellData(_mergedRanges(nCell).MinCol, _mergedRanges(nCell).MinRow, cell, False, True)
                        If _mergedRanges(nCell).MinRow = 0 AndAlso _layout.DisplayRowNumber AndAlso _mergedRanges(nCell).MinCol >= _layout.MinColumn Then
                            sDispText = CStr(_mergedRanges(nCell).MinCol - _layout.MinColumn + _rowNumberOffset)
                        Else
                            sDispText = cell.Formula
                        End If
                        NativeInterop.NativeMethods.SetRect(crRect, OffsetX, OffsetY, OffsetX, OffsetY)
                        For i = _mergedRanges(nCell).MinRow To col - 1
                            crRect.Left = crRect.Left - GetColumnWidth(i)
                        Next
                        For i = _mergedRanges(nCell).MinCol To row - 1
                            crRect.Top = crRect.Top - GetRowHeight(i)
                        Next
                        For i = col To _mergedRanges(nCell).EndRow
                            crRect.Right = crRect.Right + GetColumnWidth(i)
                        Next
                        For i = row To _mergedRanges(nCell).EndColumn
                            crRect.Bottom = crRect.Bottom + GetRowHeight(i)
                        Next
                        nFromRow = _mergedRanges(nCell).MinCol
                        nToRow = _mergedRanges(nCell).EndColumn
                        nFromCol = _mergedRanges(nCell).MinRow
                        nToCol = _mergedRanges(nCell).EndRow
                    End If

                    ' The format is built only for non-blank text; for blank text uFormat stays 0,
                    ' which matters for the indicator shift test further down.
                    If Len(Trim(sDispText)) > 0 Then
                        ' Bit 64 of BoxLeft picks one of two fixed base flag sets; the alignment
                        ' bits are OR-ed onto it below.
                        If (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0 Then
                            uFormat = &H12810
                        Else
                            uFormat = &H820
                        End If
                        ' Style bits 0-1 override the horizontal alignment when they are non-zero.
                        ' A value of 0 defers to the column's Alignment, where 0 and 2 both map to
                        ' 1. Example: style bits 0 and column Alignment 3 add 2.
                        Select Case _styleTable(cell.StyleIndex).BoxLeft And 3
                            Case 0
                                Select Case _columnInfos(cell.Column).Alignment And 3
                                    Case 1
                                        uFormat = uFormat Or 0
                                    Case 0, 2
                                        uFormat = uFormat Or 1
                                    Case 3
                                        uFormat = uFormat Or 2
                                End Select
                            Case 1
                                uFormat = uFormat Or 0
                            Case 2
                                uFormat = uFormat Or 1
                            Case 3
                                uFormat = uFormat Or 2
                        End Select

                        ' Bits 2-3 of BoxLeft are divided by 4 to give 0..3 and map the same way
                        ' as the horizontal bits: 1 adds 0, 2 adds 4, 3 adds 8, and 0 defers to
                        ' the column. Example: BoxLeft 8 gives 2, so 4 is added.
                        Dim dTmpValue As Double = (_styleTable(cell.StyleIndex).BoxLeft And 12) / 4
                        If dTmpValue = 0 Then
                            Dim dColValue As Double = (_columnInfos(cell.Column).Alignment And 12) / 4
                            If dColValue = 1 Then
                                uFormat = uFormat Or 0
                            ElseIf dColValue = 0 OrElse dColValue = 2 Then
                                uFormat = uFormat Or 4
                            ElseIf dColValue = 3 Then
                                uFormat = uFormat Or 8
                            End If
                        ElseIf dTmpValue = 1 Then
                            uFormat = uFormat Or 0
                        ElseIf dTmpValue = 2 Then
                            uFormat = uFormat Or 4
                        ElseIf dTmpValue = 3 Then
                            uFormat = uFormat Or 8
                        End If
                    End If
                End If

                ' Marks the current row: the painted span's first row matches the active range's
                ' row, it lies at or past _layout.MinColumn, and it starts in column 0. This later
                ' draws _dropdownBitmap.
                If _showRowIndicator Then
                    If nFromRow = _layout.ActiveRange.MinCol AndAlso nFromRow >= _layout.MinColumn AndAlso nFromCol = 0 Then
                        bCurrentRow = True
                    End If
                End If
            Else
                ' Without data, only column 0 of rows from _layout.MinColumn gets a row number,
                ' aligned from _columnInfos(col). The alignment code mirrors the data path's
                ' column fallback.
                If col = 0 AndAlso _layout.DisplayRowNumber AndAlso row >= _layout.MinColumn Then
                    sDispText = CStr(row - _layout.MinColumn + _rowNumberOffset)
                    uFormat = 32
                    Select Case _columnInfos(col).Alignment And 3
                        Case 1
                            uFormat = uFormat Or 0
                        Case 0, 2
                            uFormat = uFormat Or 1
                        Case 3
                            uFormat = uFormat Or 2
                    End Select
                    Dim dHeaderValue As Double = (_columnInfos(col).Alignment And 12) / 4
                    If dHeaderValue = 1 Then
                        uFormat = uFormat Or 0
                    ElseIf dHeaderValue = 0 OrElse dHeaderValue = 2 Then
                        uFormat = uFormat Or 4
                    ElseIf dHeaderValue = 3 Then
                        uFormat = uFormat Or 8
                    End If
                Else
                    sDispText = ""
                    ' 37 equals the base 32 with horizontal 1 and vertical 4, the same values the
                    ' alignment code gives for a column Alignment of 0.
                    uFormat = 37
                End If
                NativeInterop.NativeMethods.SetRect(crRect, OffsetX, OffsetY, OffsetX + GetColumnWidth(col), OffsetY + GetRowHeight(row))
            End If

            ' The text rectangle is inset 2 px on each side from the cell rectangle; the diagonal
            ' lines further down reach back from it to the cell edges.
            NativeInterop.NativeMethods.SetRect(crTextRect, crRect.Left + 2, crRect.Top + 2, crRect.Right - 2, crRect.Bottom - 2)

            If _isDragging Then
                ' In column 0 with the row indicator shown and horizontal bits 0, text moves 10 px
                ' right to clear the glyph. Right is then clamped so the rectangle never inverts
                ' on narrow cells.
                If _showRowIndicator AndAlso nFromCol = 0 AndAlso (uFormat And 3) = 0 Then
                    crTextRect.Left = crTextRect.Left + 10
                    If crTextRect.Right < crTextRect.Left Then
                        crTextRect.Right = crTextRect.Left
                    End If
                End If

                ' Selection ranges may be stored in either direction, so each axis is ordered
                ' before the overlap tests.
                If _layout.SelectionRange.MinCol < _layout.SelectionRange.EndColumn Then
                    nSelRowFrom = _layout.SelectionRange.MinCol
                    nSelRowTo = _layout.SelectionRange.EndColumn
                Else
                    nSelRowFrom = _layout.SelectionRange.EndColumn
                    nSelRowTo = _layout.SelectionRange.MinCol
                End If
                If _layout.SelectionRange.MinRow < _layout.SelectionRange.EndRow Then
                    nSelColFrom = _layout.SelectionRange.MinRow
                    nSelColTo = _layout.SelectionRange.EndRow
                Else
                    nSelColFrom = _layout.SelectionRange.EndRow
                    nSelColTo = _layout.SelectionRange.MinRow
                End If
                If _selection.MinCol < _selection.EndColumn Then
                    nCurRowFrom = _selection.MinCol
                    nCurRowTo = _selection.EndColumn
                Else
                    nCurRowFrom = _selection.EndColumn
                    nCurRowTo = _selection.MinCol
                End If
                If _selection.MinRow < _selection.EndRow Then
                    nCurColFrom = _selection.MinRow
                    nCurColTo = _selection.EndRow
                Else
                    nCurColFrom = _selection.EndRow
                    nCurColTo = _selection.MinRow
                End If

                ' For spans at or past column _layout.MinRow, highlighting is tested on columns.
                ' Left is clamped to FixedColumnsWidth + _borderWidth so a scrolled merge does not
                ' paint over the fixed columns.
                If nFromCol >= _layout.MinRow Then
                    ' The span is highlighted unless it lies wholly before or wholly after the
                    ' selection; for example, columns 3..5 against a selection of 5..8 overlap.
                    bCellBackground = Not (nToCol < nSelColFrom OrElse nFromCol > nSelColTo)
                    bCellForeground = Not (cell.Column < nCurColFrom OrElse cell.Column > nCurColTo)
                    If crRect.Left < FixedColumnsWidth + _borderWidth Then
                        crRect.Left = FixedColumnsWidth + _borderWidth
                    End If
                ElseIf nFromRow >= _layout.MinColumn Then
                    bCellBackground = Not (nToRow < nSelRowFrom OrElse nFromRow > nSelRowTo)
                    bCellForeground = Not (cell.Row < nCurRowFrom OrElse cell.Row > nCurRowTo)
                    If crRect.Top < _scrollOffsetY + _borderWidth Then
                        crRect.Top = _scrollOffsetY + _borderWidth
                    End If
                Else
                    ' For the corner cell, both flags are set only when the normalized _selection
                    ' begins at row 0 and column 0.
                    bCellBackground = Not (nCurRowFrom <> 0 OrElse nCurColFrom <> 0)
                    bCellForeground = Not (nCurRowFrom <> 0 OrElse nCurColFrom <> 0)
                End If

                ' Once rows are scrolled past the frozen band, a frozen row's bottom is clipped at
                ' ScrollAreaTop, and a scrolled cell whose anchor sits in the frozen band has its
                ' top pushed below it.
                If _scrollRowStart > _layout.MinColumn + FrozenRowCount Then
                    If row < _layout.MinColumn + FrozenRowCount Then
                        If crRect.Bottom > ScrollAreaTop + _borderWidth Then
                            crRect.Bottom = ScrollAreaTop + _borderWidth
                        End If
                    ElseIf cell.Row < _layout.MinColumn + FrozenRowCount AndAlso crRect.Top < ScrollAreaTop + _borderWidth Then
                        crRect.Top = ScrollAreaTop + _borderWidth
                    End If
                End If

                ' The same clipping on the horizontal axis, at ScrollAreaStart, for frozen columns
                ' and for scrolled cells whose anchor column is frozen.
                If FirstScrollableColumn > _layout.MinRow + FrozenColumnCount Then
                    If col < _layout.MinRow + FrozenColumnCount Then
                        If crRect.Right > ScrollAreaStart + _borderWidth Then
                            crRect.Right = ScrollAreaStart + _borderWidth
                        End If
                    ElseIf cell.Column < _layout.MinRow + FrozenColumnCount AndAlso crRect.Left < ScrollAreaStart + _borderWidth Then
                        crRect.Left = ScrollAreaStart + _borderWidth
                    End If
                End If
            End If

            ' bThemed stays False when the OS check fails or IsAppThemed throws; the exception is
            ' swallowed so painting falls back to the flat style.
            bThemed = False
            If Rendering.GridHelpers.IsWindowsXPOrLater Then
                Try
                    bThemed = NativeInterop.NativeMethods.IsAppThemed()
                Catch ex As Exception
                End Try
            End If

            ' Themed backgrounds are tried only for AppearanceStyle 2 and a rectangle with
            ' non-zero width and height.
            If crRect.Left <> crRect.Right AndAlso crRect.Top <> crRect.Bottom AndAlso _layout.AppearanceStyle = 2 Then
                If bThemed AndAlso Not Rendering.GridHelpers.CachedBitmapHandle.Equals(IntPtr.Zero) Then
                    ' Preset to a non-zero value so bCustomDraw stays False unless a theme call
                    ' below returns 0.
                    i = -1
                    If row >= _layout.MinColumn Then
                        ' The bitmap's width and height are swapped from the cell's. The theme
                        ' part is drawn into it and then rotated, which turns the horizontal theme
                        ' image into a vertical strip for row headers.
                        bmp = New Bitmap(crRect.Bottom - crRect.Top, crRect.Right - crRect.Left)
                        g = Graphics.FromImage(bmp)
                        Try
                            NativeInterop.NativeMethods.SetRect(bitmapRect, 0, 0, crRect.Bottom - crRect.Top, crRect.Right - crRect.Left - 1)
                            hdcBitmap = g.GetHdc()
                            ' Theme state 3 is used when the cell is selected and inside
                            ' _selection, state 4 when only selected, and state 1 otherwise.
                            If bCellBackground Then
                                If bCellForeground Then
                                    i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdcBitmap, 1, 3, bitmapRect, 0)
                                ElseIf Rendering.GridHelpers.IsWindowsXPOrLater Then
                                    i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdcBitmap, 1, 4, bitmapRect, 0)
                                Else
                                    i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdcBitmap, 1, 1, bitmapRect, 0)
                                End If
                            Else
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdcBitmap, 1, 1, bitmapRect, 0)
                            End If
                            ' The HDC must be released before the Graphics is disposed and before
                            ' the bitmap is rotated and drawn, or the GDI output may not be in the
                            ' bitmap.
                            g.ReleaseHdc(hdcBitmap)
                        Finally
                            If (Not g Is Nothing) Then
                                g.Dispose()
                            End If
                        End Try
                        ' Rotate90FlipX swaps the bitmap back to the cell's width and height
                        ' before it is copied to the buffer at the cell's corner.
                        bmp.RotateFlip(RotateFlipType.Rotate90FlipX)
                        _bufferGraphics.DrawImage(bmp, crRect.Left, crRect.Top)
                        bmp.Dispose()
                    ElseIf col >= _layout.MinRow Then
                        ' Column headers are drawn straight into the buffer; the bottom edge is
                        ' pulled up 1 px.
                        NativeInterop.NativeMethods.SetRect(rcTheme, crRect.Left, crRect.Top, crRect.Right, crRect.Bottom - 1)
                        If bCellBackground Then
                            If bCellForeground Then
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 3, rcTheme, 0)
                            ElseIf Rendering.GridHelpers.IsWindowsXPOrLater Then
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 4, rcTheme, 0)
                            Else
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 1, rcTheme, 0)
                            End If
                        Else
                            i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 1, rcTheme, 0)
                        End If
                    Else
                        ' The corner cell is clipped to its own rectangle, intersected with the
                        ' caller's clip, and the theme part is drawn oversized by 15 px up/left
                        ' and 10 px down/right, so the part's edges fall outside and are cut off.
                        hRgn = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                        NativeInterop.NativeMethods.CombineRgn(hRgn, hRgn, hClipRgn, 1)
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgn)
                        NativeInterop.NativeMethods.SetRect(crClipRect, crRect.Left - 15, crRect.Top - 15, crRect.Right + 10, crRect.Bottom + 10)
                        If bCellBackground Then
                            If bCellForeground Then
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 3, crClipRect, 0)
                            ElseIf Rendering.GridHelpers.IsWindowsXPOrLater Then
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 4, crClipRect, 0)
                            Else
                                i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 1, crClipRect, 0)
                            End If
                        Else
                            i = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, CType(_bufferDc, IntPtr), 1, 1, crClipRect, 0)
                        End If
                        ' The caller's clip is reselected before the temporary region is deleted,
                        ' so the DC never holds a deleted region.
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                        NativeInterop.NativeMethods.DeleteObject(hRgn)
                    End If
                    ' A return value of 0 is the success code of the theme call.
                    If i = 0 Then
                        bCustomDraw = True
                    End If
                End If
            End If

            ' The flat fill runs only when no themed background was drawn.
            If Not bCustomDraw Then
                ' The fill is skipped when the fixed selection colour equals the fixed back colour.
                ' Unselected empty cells (handle 0) get no fill at all.
                If bCellBackground AndAlso Not _appearance.FixedBackColor.Equals(_appearance.FixedSelectionBackColor) Then
                    Rendering.GridHelpers.FillRectangleArea(_bufferDc, crRect, ColorTranslator.ToWin32(_appearance.FixedSelectionBackColor))
                ElseIf _isDragging AndAlso _cellHandles(col, row) <> CType(0, IntPtr) Then
                    ' Bit 32 of BoxLeft uses the style's BoxForeColor as the fill; otherwise
                    ' FixedBackColor is used.
                    If (_styleTable(cell.StyleIndex).BoxLeft And 32) <> 0 Then
                        Rendering.GridHelpers.FillRectangleArea(_bufferDc, crRect, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxForeColor))
                    Else
                        Rendering.GridHelpers.FillRectangleArea(_bufferDc, crRect, ColorTranslator.ToWin32(_appearance.FixedBackColor))
                    End If
                End If
            End If

            ' The owner-draw event is raised only in the data path and when _ownerDrawMode is 1.
            ' The handler is copied to a local first so a handler removed during painting is not
            ' invoked as null.
            If _isDragging AndAlso _ownerDrawMode = 1 Then
                handler = OwnerDrawCellEvent
                If handler IsNot Nothing Then
                    ' The event gets the first row and column of the painted span (the merge
                    ' anchor for merged cells) and the clipped rectangle. Setting Handled skips
                    ' text and glyphs, but the comment mark, borders and arrows are still drawn.
                    args = New OwnerDrawCellEventArgs(nFromRow, nFromCol, _bufferGraphics, _bufferHdc, New Rectangle(crRect.Left, crRect.Top, crRect.Right - crRect.Left, crRect.Bottom - crRect.Top), False)
                    handler.Invoke(Me, args)
                    bHandled = args.Handled
                End If
            End If

            If Not bHandled Then
                ' Text is drawn only when it is non-blank and the inset rectangle still has
                ' positive width and height after clamping.
                If Len(Trim(sDispText)) > 0 AndAlso crTextRect.Bottom > crTextRect.Top AndAlso crTextRect.Right > crTextRect.Left Then
                    ' Bit 16 of BoxRight draws through GDI+ with a managed Font. Otherwise text
                    ' goes through GDI on _bufferDc.
                    If (_styleTable(cell.StyleIndex).BoxRight And 16) <> 0 Then
                        ' The four style bits are OR-ed into one FontStyle, with Regular (0) for
                        ' each bit that is clear. Bits 1 and 4, for example, give Bold Or
                        ' Underline.
                        cellFontStyle = CType(Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_BOLD) <> 0, FontStyle.Bold, FontStyle.Regular) Or _
                                        Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_ITALIC) <> 0, FontStyle.Italic, FontStyle.Regular) Or _
                                        Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_UNDERLINE) <> 0, FontStyle.Underline, FontStyle.Regular) Or _
                                        Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_STRIKEOUT) <> 0, FontStyle.Strikeout, FontStyle.Regular), FontStyle)
                        ' A managed Font is created for this one call and disposed right after
                        ' drawing.
                        cellFont = New Font(_fontTable(cell.FontIndex).FontName, _fontTable(cell.FontIndex).FontSize, cellFontStyle)
                        Rendering.GridHelpers.DrawRotatedText(_bufferGraphics, cellFont, _styleTable(cell.StyleIndex).BoxBackColor, sDispText, crRect, uFormat)
                        cellFont.Dispose()
                    Else
                        ' Selected header cells (anchor row 0 or column 0) are bold when
                        ' _boldFixedCell is set, whatever the font entry's own bold bit is. CInt
                        ' of a True Boolean is -1, which the font call takes as a non-zero flag.
                        If _boldFixedCell AndAlso bCellBackground AndAlso (cell.Row = 0 OrElse cell.Column = 0) Then
                            ' A negative height asks for the character height rather than the cell
                            ' height. Weight 700 forces bold for selected header cells when
                            ' BoldFixedCell is set.
                            hFont = Rendering.GridHelpers.CreateFont(0 - Rendering.GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), _
                                                                     0, 0, 0, 700, CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_ITALIC) <> 0), _
                                                                     CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_UNDERLINE) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_STRIKEOUT) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                            hOldFont = NativeInterop.NativeMethods.SelectObject(_bufferDc, hFont)
                        ElseIf cell.FontIndex > 0 Then
                            hFont = Rendering.GridHelpers.CreateFont(0 - Rendering.GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), _
                                                                     0, 0, 0, Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_BOLD) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_ITALIC) <> 0), _
                                                                     CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_UNDERLINE) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And FS_S_STRIKEOUT) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                            hOldFont = NativeInterop.NativeMethods.SelectObject(_bufferDc, hFont)
                        End If

                        ' The previous text colour is restored right after drawing so later GDI
                        ' text on the same DC is not affected.
                        crOldColor = NativeInterop.NativeMethods.SetTextColor(_bufferDc, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor))
                        Rendering.GridHelpers.DrawAlignedText(_bufferDc, sDispText, crTextRect, uFormat)
                        NativeInterop.NativeMethods.SetTextColor(_bufferDc, crOldColor)
                        ' The created font is deselected before it is deleted; deleting a font
                        ' while it is still selected into a DC would not free it.
                        If hFont <> 0 Then
                            NativeInterop.NativeMethods.SelectObject(_bufferDc, hOldFont)
                            NativeInterop.NativeMethods.DeleteObject(hFont)
                        End If
                    End If
                End If

                ' Only one glyph is drawn per call: the current-row indicator takes precedence
                ' over the check bitmap.
                If bCurrentRow Then
                    hRgnIndicator = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                    NativeInterop.NativeMethods.CombineRgn(hRgnIndicator, hRgnIndicator, hClipRgn, 1)
                    NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgnIndicator)
                    ' The 5x9 indicator is placed at x 6 and centred vertically: Top + Int((height
                    ' - 9) / 2). With Top 40 and height 20 that is y 45.
                    Rendering.GridHelpers.DrawBitmapToDc(_bufferDc, 6, CLng(crRect.Top + Int((crRect.Bottom - crRect.Top - 9) / 2)), 5, 9, _dropdownBitmap, &H8800C6)
                    NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                    NativeInterop.NativeMethods.DeleteObject(hRgnIndicator)
                ElseIf bClipped Then
                    hRgnCheck = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                    NativeInterop.NativeMethods.CombineRgn(hRgnCheck, hRgnCheck, hClipRgn, 1)
                    NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgnCheck)
                    ' Without row numbers, the check sits at x 5. With row numbers, it follows
                    ' column 0's horizontal alignment: left at the text inset, centred, or 12 px
                    ' in from the right edge.
                    If _showRowIndicator AndAlso Not _layout.DisplayRowNumber Then
                        Rendering.GridHelpers.DrawBitmapToDc(_bufferDc, 5, CLng(crRect.Top + Int((crRect.Bottom - crRect.Top - 9) / 2)), 9, 9, _checkBitmap, &H8800C6)
                    Else
                        Select Case _columnInfos(0).Alignment And 3
                            Case 1
                                Rendering.GridHelpers.DrawBitmapToDc(_bufferDc, crTextRect.Left, CLng(crRect.Top + Int((crRect.Bottom - crRect.Top - 9) / 2)), 9, 9, _checkBitmap, &H8800C6)
                            Case 0, 2
                                Rendering.GridHelpers.DrawBitmapToDc(_bufferDc, CLng(crRect.Left + Int((crRect.Right - crRect.Left - 9) / 2)), CLng(crRect.Top + Int((crRect.Bottom - crRect.Top - 9) / 2)), 9, 9, _checkBitmap, &H8800C6)
                            Case 3
                                Rendering.GridHelpers.DrawBitmapToDc(_bufferDc, crRect.Right - 12, CLng(crRect.Top + Int((crRect.Bottom - crRect.Top - 9) / 2)), 9, 9, _checkBitmap, &H8800C6)
                        End Select
                    End If
                    NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                    NativeInterop.NativeMethods.DeleteObject(hRgnCheck)
                End If
            End If

            ' The comment mark is clipped to the cell and drawn with variant 0 for AppearanceStyle
            ' 0 and variant 1 for every other style.
            If Len(cell.Comment) > 0 Then
                hRgnComment = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                NativeInterop.NativeMethods.CombineRgn(hRgnComment, hRgnComment, hClipRgn, 1)
                NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgnComment)
                If _layout.AppearanceStyle = 0 Then
                    DrawCommentMark(crRect, 0)
                Else
                    DrawCommentMark(crRect, 1)
                End If
                NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                NativeInterop.NativeMethods.DeleteObject(hRgnComment)
            End If

            ' After a themed background, only 1 px grid lines in GridColor are added: the right
            ' edge for row headers, the bottom edge for column headers, and both for the corner.
            If bCustomDraw Then
                crGridLine = ColorTranslator.ToWin32(_appearance.GridColor)
                If row >= _layout.MinColumn Then
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 1, crRect.Top, crRect.Right - 1, crRect.Bottom, crGridLine, 1, 0, True)
                ElseIf col >= _layout.MinRow Then
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Left, crRect.Bottom - 1, crRect.Right, crRect.Bottom - 1, crGridLine, 1, 0, True)
                Else
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 1, crRect.Top, crRect.Right - 1, crRect.Bottom, crGridLine, 1, 0, True)
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Left, crRect.Bottom - 1, crRect.Right, crRect.Bottom - 1, crGridLine, 1, 0, True)
                End If
            ElseIf crRect.Bottom > crRect.Top AndAlso crRect.Right > crRect.Left Then
                ' Diagonals are drawn only for cells with positive handles. Bits 0-1 of BoxRight
                ' draw from the bottom-left to the top-right, and bits 2-3 draw from the top-left
                ' to the bottom-right. The text-rect offsets land back on the cell edges, for
                ' example crTextRect.Left - 2 = crRect.Left.
                If _isDragging AndAlso _cellHandles(col, row).ToInt64() > 0 Then
                    If (_styleTable(cell.StyleIndex).BoxRight And 3) > 0 Then
                        Rendering.GridHelpers.DrawLine(_bufferDc, crTextRect.Left - 2, crTextRect.Bottom + 1, crTextRect.Right + 1, crTextRect.Top - 2, ColorTranslator.ToWin32(_appearance.GridColor), 1, 0, True)
                    End If
                    If (_styleTable(cell.StyleIndex).BoxRight And 12) \ 4 > 0 Then
                        Rendering.GridHelpers.DrawLine(_bufferDc, crTextRect.Left - 2, crTextRect.Top - 2, crTextRect.Right + 1, crTextRect.Bottom + 1, ColorTranslator.ToWin32(_appearance.GridColor), 1, 0, True)
                    End If
                End If
                ' Flat styles 0 and 2 draw the grid outline one pixel up and left of the cell, so
                ' adjacent cells share a single line.
                If _layout.AppearanceStyle = 0 OrElse _layout.AppearanceStyle = 2 Then
                    Rendering.GridHelpers.FillRegion(_bufferDc, crRect.Left - 1, crRect.Top - 1, crRect.Right - crRect.Left + 1, crRect.Bottom - crRect.Top + 1, ColorTranslator.ToWin32(_appearance.GridColor), 0, True, 1)
                ElseIf bCellForeground Then
                    ' Cells inside _selection get a different DrawEdge variant than the raised
                    ' edges used below.
                    NativeInterop.NativeMethods.DrawEdge(_bufferDc, crRect, 2, 15)
                Else
                    ' The row just past the frozen tail band gets an extra line along the bottom
                    ' of the client area, above _bottomMargin and the border.
                    If row = _layout.MaxColumn - FrozenTailCount + 1 Then
                        Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Left + 1, Me.ClientSize.Height - _borderWidth - _bottomMargin - 1, crRect.Right, Me.ClientSize.Height - _borderWidth - _bottomMargin - 1, 0, 1, 0, True)
                    End If
                    ' Raised-style cells get an edge plus colour-0 lines on the bottom and right
                    ' sides.
                    NativeInterop.NativeMethods.DrawEdge(_bufferDc, crRect, 4, 3)
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Left + 1, crRect.Bottom - 1, crRect.Right, crRect.Bottom - 1, 0, 1, 0, True)
                    Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 1, crRect.Top, crRect.Right - 1, crRect.Bottom, 0, 1, 0, True)
                End If
            End If

            ' The header arrow needs bits 6-7 of the column's Alignment to be 1 (up) or 2 (down).
            ' For example, Alignment 65 gives 1 and 129 gives 2; any other value leaves the sub
            ' here.
            If _isDragging AndAlso cell.Column >= _layout.MinRow Then
                Select Case (_columnInfos(cell.Column).Alignment And 192) \ 64
                    Case 1
                    Case 2
                    Case Else
                        Exit Sub
                End Select

                ' The arrow goes only on the first header row that can hold it. Any row above with
                ' an unmerged cell, a single-column merge or a zero handle ends the sub. Only
                ' covered cells and multi-column merges above let the check continue.
                For i = 0 To cell.Row - 1
                    If _cellHandles(cell.Column, i).ToInt64() > 0 Then
                        Dim mergeInfo As CellInfo = Nothing
                        LoadCellData(i, cell.Column, mergeInfo, True, True)
                        If (mergeInfo.Flags And 128) = 0 Then
                            Exit Sub
                        End If
                        nCell = BinarySearchMerge(i, cell.Column)
                        If _mergedRanges(nCell).MinRow = _mergedRanges(nCell).EndRow Then
                            Exit Sub
                        End If
                    Else
                        If _cellHandles(cell.Column, i) = CType(0, IntPtr) Then
                            Exit Sub
                        End If
                    End If
                Next

                ' A multi-column merge anchored at this cell gets no arrow, so the arrow is not
                ' drawn across a spanning header.
                If _cellHandles(cell.Column, cell.Row).ToInt64() > 0 Then
                    If (cell.Flags And 128) <> 0 Then
                        nCell = BinarySearchMerge(cell.Row, cell.Column)
                        If _mergedRanges(nCell).MinRow <> _mergedRanges(nCell).EndRow Then
                            Exit Sub
                        End If
                    End If
                Else
                    ' The For loop above always leaves i equal to cell.Row, so this reads
                    ' the current cell. A negative handle here means the cell is covered by a
                    ' merge anchored elsewhere, and it gets no arrow.
                    If _cellHandles(cell.Column, i) <> CType(0, IntPtr) Then
                        If _cellHandles(cell.Column, i).ToInt64() < 0 Then
                            Exit Sub
                        End If
                    End If
                End If

                ' From here, i no longer counts rows: it is reused as the arrow's vertical
                ' midline.
                crArrow = ColorTranslator.ToWin32(_appearance.ArrowColor)
                Select Case (_columnInfos(cell.Column).Alignment And 192) \ 64
                    Case 1
                        hRgnArrowUp = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                        NativeInterop.NativeMethods.CombineRgn(hRgnArrowUp, hRgnArrowUp, hClipRgn, 1)
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgnArrowUp)
                        ' Midline example: Top 0 and Bottom 20 give Int(10) - 1 = 9, so the up
                        ' arrow's four scan lines run from y 7 to y 10.
                        i = CInt(Int((crRect.Top + crRect.Bottom) / 2) - 1)
                        If _arrowStyle = 0 Then
                            ' Four horizontal lines widen by one pixel on each side per step (from
                            ' Right-10..Right-9 to Right-13..Right-6), which forms an upward
                            ' triangle 10 to 14 px in from the right edge.
                            For j = 0 To 3
                                Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 10 - j, i + j - 2, crRect.Right - 9 + j, i + j - 2, crArrow, 1, 0, True)
                            Next
                            ' A white arrow (white in the ToWin32 colour format) gets translucent
                            ' black GDI+ outlines so it stays visible on light backgrounds. Each
                            ' pen is disposed before the next alpha is set.
                            If crArrow = &HFFFFFF Then
                                penUpShade = New Pen(Color.FromArgb(60, Color.Black))
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 10, i - 3, crRect.Right - 14, i + 1)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 9, i - 2, crRect.Right - 6, i + 1)
                                penUpShade.Dispose()
                                penUpShade = New Pen(Color.FromArgb(36, Color.Black))
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 11, i - 3, crRect.Right - 14, i)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 9, i - 3, crRect.Right - 6, i)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 14, i + 2, crRect.Right - 6, i + 2)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 13, i + 2, crRect.Right - 7, i + 2)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 12, i + 2, crRect.Right - 8, i + 2)
                                penUpShade.Dispose()
                                penUpShade = New Pen(Color.FromArgb(8, Color.Black))
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 14, i + 3, crRect.Right - 6, i + 3)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 13, i + 3, crRect.Right - 7, i + 3)
                                _bufferGraphics.DrawLine(penUpShade, crRect.Right - 12, i + 3, crRect.Right - 8, i + 3)
                                penUpShade.Dispose()
                            Else
                                ' Non-white arrows get a faint white highlight, more opaque (alpha
                                ' 50) when the app is themed than otherwise (alpha 20).
                                penUpLight = New Pen(Color.FromArgb(Rendering.GridHelpers.ChooseInt(bThemed, 50, 20), Color.White))
                                _bufferGraphics.DrawLine(penUpLight, crRect.Right - 14, i + 2, crRect.Right - 6, i + 2)
                                _bufferGraphics.DrawLine(penUpLight, crRect.Right - 10, i - 3, crRect.Right - 14, i + 1)
                                _bufferGraphics.DrawLine(penUpLight, crRect.Right - 9, i - 2, crRect.Right - 6, i + 1)
                                penUpLight.Dispose()
                            End If
                        Else
                            ' A non-zero _arrowStyle draws an outlined triangle from three
                            ' fixed-colour GDI lines instead of a filled one.
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 9, i - 3, crRect.Right - 13, i + 4, &H828282, 1, 0, True)
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 8, i - 3, crRect.Right - 4, i + 4, &HFFFFFF, 1, 0, True)
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 12, i + 3, crRect.Right - 5, i + 3, &HFFFFFF, 1, 0, True)
                        End If
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                        NativeInterop.NativeMethods.DeleteObject(hRgnArrowUp)
                    Case 2
                        ' Same layout as the up arrow, with the triangle flipped; clip and cleanup
                        ' follow the same pattern.
                        hRgnArrowDown = NativeInterop.NativeMethods.CreateRectRgn(crRect.Left, crRect.Top, crRect.Right, crRect.Bottom)
                        NativeInterop.NativeMethods.CombineRgn(hRgnArrowDown, hRgnArrowDown, hClipRgn, 1)
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgnArrowDown)
                        i = CInt(Int((crRect.Top + crRect.Bottom) / 2) - 1)
                        If _arrowStyle = 0 Then
                            ' The lines narrow by one pixel on each side per step, from
                            ' Right-13..Right-6 to Right-10..Right-9, which forms a downward
                            ' triangle.
                            For j = 0 To 3
                                Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 13 + j, i + j - 2, crRect.Right - 6 - j, i + j - 2, crArrow, 1, 0, True)
                            Next
                            ' The white-arrow shading mirrors the up arrow: translucent black
                            ' lines along the slanted sides and a faint band above the top edge.
                            If crArrow = &HFFFFFF Then
                                penDownShade = New Pen(Color.FromArgb(60, Color.Black))
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 14, i - 2, crRect.Right - 11, i + 1)
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 6, i - 1, crRect.Right - 10, i + 3)
                                penDownShade.Dispose()
                                penDownShade = New Pen(Color.FromArgb(90, Color.Black))
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 6, i - 2, crRect.Right - 10, i + 2)
                                penDownShade.Dispose()
                                penDownShade = New Pen(Color.FromArgb(36, Color.Black))
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 14, i - 1, crRect.Right - 11, i + 2)
                                penDownShade.Dispose()
                                penDownShade = New Pen(Color.FromArgb(25, Color.Black))
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 14, i - 3, crRect.Right - 6, i - 3)
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 13, i - 3, crRect.Right - 7, i - 3)
                                _bufferGraphics.DrawLine(penDownShade, crRect.Right - 12, i - 3, crRect.Right - 8, i - 3)
                                penDownShade.Dispose()
                            Else
                                penDownLight = New Pen(Color.FromArgb(Rendering.GridHelpers.ChooseInt(bThemed, 50, 20), Color.White))
                                _bufferGraphics.DrawLine(penDownLight, crRect.Right - 14, i - 3, crRect.Right - 6, i - 3)
                                _bufferGraphics.DrawLine(penDownLight, crRect.Right - 14, i - 2, crRect.Right - 10, i + 2)
                                _bufferGraphics.DrawLine(penDownLight, crRect.Right - 6, i - 2, crRect.Right - 9, i + 1)
                                penDownLight.Dispose()
                            End If
                        Else
                            ' Outlined down arrow: a top edge and a left side in one colour and a
                            ' right side in the other.
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 12, i - 3, crRect.Right - 5, i - 3, &H828282, 1, 0, True)
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 12, i - 3, crRect.Right - 9, i + 4, &H828282, 1, 0, True)
                            Rendering.GridHelpers.DrawLine(_bufferDc, crRect.Right - 5, i - 3, crRect.Right - 8, i + 4, &HFFFFFF, 1, 0, True)
                        End If
                        ' The caller's clip is restored last, so DrawCell leaves _bufferDc clipped
                        ' exactly as it found it on this path too.
                        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hClipRgn)
                        NativeInterop.NativeMethods.DeleteObject(hRgnArrowDown)
                End Select
            End If
        End Sub

#End Region

#End Region
    End Class
End Namespace
