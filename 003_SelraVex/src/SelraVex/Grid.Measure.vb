' Measures how much room one column or one row needs for its formatted cell text.
' MeasureColumnWidth walks the rows of one column and MeasureRowHeight walks the columns of one
' row. For each cell, each method loads it with LoadCellData, skips it if it is empty or hidden,
' and applies the same number and date formatting. It then builds a GDI font from _fontTable and
' the style bits in _styleTable and measures the text on the screen device context through
' DrawTextNative. Both keep the largest measurement, cap it at 32767 and fall back to the stored
' column width or row height when nothing was measured.
#Region " Imports "

Imports System.Runtime.CompilerServices
Imports NativeInterop
Imports Rendering

#End Region

Namespace SelraVex
    Partial Public Class Grid
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' When set, row 0 and column 0 are measured bold regardless of the font's own bold bit;
        ''' when clear they are measured at normal weight.
        ''' </summary>
        Private _boldFixedCell As Boolean
        ''' <summary>
        ''' Added to the row number shown in column 0 by MeasureColumnWidth, so with MinColumn 1 and
        ''' an offset of 1 the row at MinColumn is numbered 1.
        ''' </summary>
        Private _rowNumberOffset As Integer
        ''' <summary>
        ''' Indexed by cell.FontIndex; supplies the point size, the face name and FontStyleBits,
        ''' whose values 2, 4 and 8 become the three CreateFont flags after the weight.
        ''' </summary>
        Private _fontTable() As CellStyle
        ''' <summary>
        ''' Indexed by cell.StyleIndex; the low three bits of BoxBottom give the format kind, while
        ''' BoxRight bit 16 and BoxLeft bit 64 choose how the text is measured.
        ''' </summary>
        Private _styleTable() As CellStyle2

        ''' <summary>
        ''' Returns the pixel width column col needs: the widest formatted text among visible cells
        ''' in rows 0 through _layout.MaxColumn, capped at 32767, or the column's stored CellWidth
        ''' when no cell produced a width.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Function MeasureColumnWidth(ByVal col As Integer) As Integer
            Dim rect As NativeMethods.Rect
            Dim isVisible As Boolean
            Dim formatKind As Byte
            Dim dataType As Byte
            Dim hdc As Integer
            Dim hFont As Integer
            Dim oldFont As Integer
            Dim row As Integer
            Dim drawFlags As Integer
            Dim maxWidth As Integer
            Dim mergeIndex As Integer
            Dim total As Integer
            Dim textWidth As Integer
            Dim i As Integer
            Dim cellText As String
            Dim numberFormat As String
            Dim cell As CellInfo

            ' A failing statement is skipped instead of thrown, so a bad index or a failed Format
            ' leaves earlier values in place and the loop carries on; the pending error is cleared
            ' after the loop.
            On Error Resume Next
            ' One screen device context is borrowed for the whole loop and released once after it.
            hdc = NativeMethods.GetDC(0)
            maxWidth = 0
            ' The format string depends only on the column, so it is looked up once before the
            ' loop.
            numberFormat = GetFormatString(_columnInfos(col).FormatIndex)

            For row = 0 To _layout.MaxColumn
                LoadCellData(row, col, cell, False, True)

                ' With row numbers shown, column 0 cells from MinColumn on get their row number as
                ' text, so they are not skipped as empty.
                If _layout.DisplayRowNumber Then
                    If col = 0 AndAlso row >= _layout.MinColumn Then
                        cell.Formula = CStr(row - _layout.MinColumn + _rowNumberOffset)
                    End If
                End If

                If Len(cell.Formula) > 0 Then

                    ' Flag bit 128 marks a merged cell; it is measured only when its merge has
                    ' MinRow equal to EndRow and GetRowHeight summed over MinCol..EndColumn is
                    ' positive.
                    If (cell.Flags And 128) <> 0 Then
                        mergeIndex = BinarySearchMerge(cell.Row, cell.Column)
                        If _mergedRanges(mergeIndex).MinRow = _mergedRanges(mergeIndex).EndRow Then
                            total = 0
                            For i = _mergedRanges(mergeIndex).MinCol To _mergedRanges(mergeIndex).EndColumn
                                total += GetRowHeight(i)
                            Next
                            If total > 0 Then
                                isVisible = True
                            Else
                                isVisible = False
                            End If
                        Else
                            isVisible = False
                        End If

                    ElseIf GetRowHeight(row) > 0 Then
                        isVisible = True
                    Else
                        isVisible = False
                    End If

                    If isVisible Then

                        If col = 0 AndAlso _layout.DisplayRowNumber AndAlso row >= _layout.MinColumn Then
                            ' The last row number is the longest, so its digit count is measured
                            ' as all nines. Setting row to the loop bound ends the loop after this
                            ' cell. For example, MaxColumn 120, MinColumn 1 and offset 1 give 120
                            ' and the text 999.
                            row = _layout.MaxColumn
                            cellText = New String("9"c, Len(CStr(row - _layout.MinColumn + _rowNumberOffset)))
                        Else
                            cellText = cell.DisplayText
                        End If

                        ' Formatting applies only from MinColumn on; earlier rows are measured
                        ' with their display text unchanged.
                        If row >= _layout.MinColumn Then
                            ' The low four flag bits hold the data type; type 6 takes the column's
                            ' Kind2 instead.
                            dataType = CByte(cell.Flags And 15)

                            If dataType = 6 Then
                                dataType = _columnInfos(col).Kind2
                            End If

                            ' A format kind of 0 in the style falls back to the column's format kind.
                            formatKind = CByte(_styleTable(cell.StyleIndex).BoxBottom And 7)
                            If formatKind = 0 Then
                                formatKind = _columnInfos(col).FormatKind
                            End If

                            ' Format kind 6 formats numbers after stripping thousands separators.
                            ' With no column format string and DecimalPlaces of 2, the format is a
                            ' fixed prefix followed by 00. With zero places, a fixed format is
                            ' used unless the text equals one given string.
                            If formatKind = 6 Then
                                If Len(numberFormat) = 0 Then
                                    If _columnInfos(col).DecimalPlaces > 0 Then
                                        If IsNumeric(cellText) Then
                                            cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), StringTable.GetString(27504) & New String("0"c, _columnInfos(col).DecimalPlaces))
                                        End If
                                    ElseIf cellText <> StringTable.GetString(27522) AndAlso IsNumeric(cellText) Then
                                        cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), StringTable.GetString(27528))
                                    End If
                                ElseIf IsNumeric(cellText) Then
                                    cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), numberFormat)
                                End If

                            ElseIf dataType = 3 OrElse dataType = 8 Then
                                ' Date types 3 and 8 are reformatted only when the column has a
                                ' format string; otherwise the text is measured as loaded.
                                If IsDate(cellText) Then
                                    If Len(numberFormat) <> 0 Then
                                        cellText = Format(CDate(cellText), numberFormat)
                                    End If
                                End If

                            ElseIf Len(numberFormat) <> 0 Then
                                ' Any other type with a column format string is tried as a number
                                ' first, then as a date.
                                If IsNumeric(cellText) Then
                                    cellText = Format(CDbl(cellText.Replace(GridHelpers.ThousandsSeparator, "")), numberFormat)
                                ElseIf IsDate(cellText) Then
                                    cellText = Format(CDate(cellText), numberFormat)
                                End If
                            End If
                        End If

                        ' Row 0 and column 0 take their bold weight from _boldFixedCell, while
                        ' other cells use FontStyleBits bit 1. Weight 700 is bold and 400 is normal.
                        ' The negative height requests a character height.
                        If row = 0 OrElse col = 0 Then
                            ' The point size, PixelsPerInchY and 72 go through ScaleValue to give
                            ' the font height in pixels.
                            hFont = GridHelpers.CreateFont(-GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, GridHelpers.ChooseInt(_boldFixedCell, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                        Else
                            hFont = GridHelpers.CreateFont(-GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                        End If

                        ' The previous font is kept so it can be selected back before the new one
                        ' is deleted, since a GDI font still selected into a DC should not be
                        ' deleted.
                        oldFont = NativeMethods.SelectObject(hdc, hFont)

                        ' BoxRight bit 16 measures wrapped text. The rectangle's width is the row
                        ' height less 5 (at least 1), and the width taken is DrawTextNative's
                        ' return value plus 5. For example, a row height of 20 gives a 15-pixel
                        ' rectangle.
                        If (_styleTable(cell.StyleIndex).BoxRight And 16) <> 0 Then
                            If (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0 Then
                                drawFlags = 76816
                            Else
                                drawFlags = 3104
                            End If
                            If GetRowHeight(row) >= 5 Then
                                NativeMethods.SetRect(rect, 0, 0, GetRowHeight(row) - 5, 0)
                            Else
                                NativeMethods.SetRect(rect, 0, 0, 1, 0)
                            End If
                            textWidth = GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags) + 5

                        ElseIf (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0 AndAlso (InStr(1, cellText, StringTable.GetString(27544)) > 0 OrElse InStr(1, cellText, StringTable.GetString(27550)) > 0) Then
                            ' With BoxLeft bit 64 and either marker string present, the text is
                            ' rewritten by fixed string replacements, measured in an empty
                            ' rectangle, and the width is the rectangle's Right after the call
                            ' plus 4.
                            drawFlags = 11264
                            NativeMethods.SetRect(rect, 0, 0, 0, 0)
                            cellText = Replace(Replace(cellText & StringTable.GetString(27556), StringTable.GetString(27562), StringTable.GetString(27568)), StringTable.GetString(27576), "")
                            GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags)
                            textWidth = rect.Right + 4

                        Else
                            ' In every other case a fixed suffix is appended before measuring, and
                            ' the width is again rect.Right plus 4.
                            drawFlags = 3104
                            NativeMethods.SetRect(rect, 0, 0, 0, 0)
                            cellText &= StringTable.GetString(27582)
                            GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags)
                            textWidth = rect.Right + 4
                        End If

                        ' The original font goes back into the DC first, then the per-cell font is
                        ' deleted, so each pass creates and frees exactly one font.
                        NativeMethods.SelectObject(hdc, oldFont)
                        NativeMethods.DeleteObject(hFont)

                        ' Only the widest measurement is kept.
                        If textWidth > maxWidth Then
                            maxWidth = textWidth
                        End If
                    End If

                End If
            Next

            ' Under Resume Next this point is reached even when statements inside the loop failed,
            ' so the DC is always released.
            NativeMethods.ReleaseDC(0, hdc)
            If Err.Number <> 0 Then
                Err.Clear()
            End If

            ' A zero maximum means no visible, non-empty cell produced a width, so the stored
            ' CellWidth is returned instead.
            If maxWidth > 0 Then
                If maxWidth > 32767 Then
                    MeasureColumnWidth = 32767
                    Exit Function
                End If
                MeasureColumnWidth = maxWidth
                Exit Function
            End If
            MeasureColumnWidth = _columnInfos(col).CellWidth

        End Function

        ''' <summary>
        ''' Returns the pixel height row row needs: the tallest formatted text among visible cells
        ''' in columns 0 through _layout.MaxRow, capped at 32767, or the row's stored RowHeight when
        ''' nothing was measured.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Function MeasureRowHeight(ByVal row As Integer) As Integer
            Dim available As Integer
            Dim rect As NativeMethods.Rect
            Dim isVisible As Boolean
            Dim formatKind As Byte
            Dim dataType As Byte
            Dim hdc As Integer
            Dim hFont As Integer
            Dim oldFont As Integer
            Dim col As Integer
            Dim drawFlags As Integer
            Dim textHeight As Integer
            Dim mergeIndex As Integer
            Dim maxHeight As Integer
            Dim i As Integer
            Dim cellText As String
            Dim numberFormat As String
            Dim cell As CellInfo

            On Error Resume Next
            hdc = NativeMethods.GetDC(0)
            maxHeight = 0

            For col = 0 To _layout.MaxRow
                LoadCellData(row, col, cell, False, True)

                ' Here the row number is row - MinColumn + 1, without _rowNumberOffset, and it is
                ' set for every row, including rows before MinColumn; for example, row 5 with
                ' MinColumn 1 gives 5.
                If col = 0 AndAlso _layout.DisplayRowNumber Then
                    cell.Formula = CStr(row - _layout.MinColumn + 1)
                End If

                If Len(cell.Formula) > 0 Then
                    If (cell.Flags And 128) <> 0 Then
                        ' Merged cells (flag bit 128) are looked up with BinarySearchMerge on the
                        ' cell's own row and column.
                        mergeIndex = BinarySearchMerge(cell.Row, cell.Column)
                        ' Only merges with MinCol equal to EndColumn are measured. The value
                        ' available sums _columnInfos(i).CellWidth over MinRow..EndRow and is
                        ' reused as the wrap width.
                        If _mergedRanges(mergeIndex).MinCol = _mergedRanges(mergeIndex).EndColumn Then
                            available = 0
                            For i = _mergedRanges(mergeIndex).MinRow To _mergedRanges(mergeIndex).EndRow
                                available += _columnInfos(i).CellWidth
                            Next
                            If available > 0 Then
                                isVisible = True
                            Else
                                isVisible = False
                            End If
                        Else
                            isVisible = False
                        End If

                    Else
                        ' An unmerged cell's available width is its column's CellWidth; a zero
                        ' width hides the cell, and this value is the wrap width used further
                        ' down.
                        available = _columnInfos(col).CellWidth
                        If available > 0 Then
                            isVisible = True
                        Else
                            isVisible = False
                        End If
                    End If

                    If isVisible Then
                        cellText = cell.DisplayText

                        ' As in MeasureColumnWidth, only rows from MinColumn on are formatted.
                        If row >= _layout.MinColumn Then

                            dataType = CByte(cell.Flags And 15)
                            If dataType = 6 Then
                                dataType = _columnInfos(col).Kind2
                            End If

                            formatKind = CByte(_styleTable(cell.StyleIndex).BoxBottom And 7)
                            If formatKind = 0 Then
                                formatKind = _columnInfos(col).FormatKind
                            End If

                            ' Looked up per cell here because the column changes on each pass.
                            numberFormat = GetFormatString(_columnInfos(col).FormatIndex)

                            If formatKind = 6 Then
                                If Len(numberFormat) = 0 Then
                                    If _columnInfos(col).DecimalPlaces > 0 Then
                                        If IsNumeric(cellText) Then
                                            cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), StringTable.GetString(27588) & New String("0"c, _columnInfos(col).DecimalPlaces))
                                        End If
                                    ElseIf cellText <> StringTable.GetString(27606) AndAlso IsNumeric(cellText) Then
                                        cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), StringTable.GetString(27612))
                                    End If
                                ElseIf IsNumeric(cellText) Then
                                    cellText = Format(CDbl(Replace(cellText, GridHelpers.ThousandsSeparator, "")), numberFormat)
                                End If

                            ElseIf dataType = 3 OrElse dataType = 8 Then
                                If IsDate(cellText) Then
                                    If Len(numberFormat) <> 0 Then
                                        cellText = Format(CDate(cellText), numberFormat)
                                    End If
                                End If

                            ElseIf Len(numberFormat) <> 0 Then
                                If IsNumeric(cellText) Then
                                    cellText = Format(CDbl(cellText.Replace(GridHelpers.ThousandsSeparator, "")), numberFormat)
                                ElseIf IsDate(cellText) Then
                                    cellText = Format(CDate(cellText), numberFormat)
                                End If
                            End If
                        End If

                        If row = 0 OrElse col = 0 Then
                            hFont = GridHelpers.CreateFont(-GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, GridHelpers.ChooseInt(_boldFixedCell, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                        Else
                            hFont = GridHelpers.CreateFont(-GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                        End If

                        oldFont = NativeMethods.SelectObject(hdc, hFont)

                        ' In this method BoxRight bit 16 measures unwrapped text in an empty
                        ' rectangle, and the height taken is rect.Right plus 4, matching the
                        ' non-wrapping branches of MeasureColumnWidth.
                        If (_styleTable(cell.StyleIndex).BoxRight And 16) <> 0 Then
                            If (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0 AndAlso (InStr(1, cellText, StringTable.GetString(27628)) > 0 OrElse InStr(1, cellText, StringTable.GetString(27634)) > 0) Then
                                drawFlags = 11264
                                NativeMethods.SetRect(rect, 0, 0, 0, 0)
                                cellText = Replace(Replace(cellText & StringTable.GetString(27640), StringTable.GetString(27646), StringTable.GetString(27652)), StringTable.GetString(27660), "")
                                GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags)
                                textHeight = rect.Right + 4
                            Else
                                drawFlags = 3104
                                NativeMethods.SetRect(rect, 0, 0, 0, 0)
                                cellText &= StringTable.GetString(27666)
                                GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags)
                                textHeight = rect.Right + 4
                            End If
                        Else
                            ' Otherwise the text is wrapped to the available width less 5 (at
                            ' least 1), and the height is DrawTextNative's return value plus 5.
                            ' For example, an 80-pixel column wraps at 75.
                            If (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0 Then
                                drawFlags = 76816
                            Else
                                drawFlags = 3104
                            End If
                            If available >= 5 Then
                                NativeMethods.SetRect(rect, 0, 0, available - 5, 0)
                            Else
                                NativeMethods.SetRect(rect, 0, 0, 1, 0)
                            End If
                            textHeight = GridHelpers.DrawTextNative(hdc, cellText, -1, rect, drawFlags) + 5
                        End If

                        ' The original font is restored before the per-cell font is deleted.
                        NativeMethods.SelectObject(hdc, oldFont)
                        NativeMethods.DeleteObject(hFont)
                        ' Only the tallest measurement is kept.
                        If textHeight > maxHeight Then
                            maxHeight = textHeight
                        End If

                    End If
                End If
            Next

            ' The DC is released here even when statements inside the loop failed, because Resume
            ' Next always reaches this point.
            NativeMethods.ReleaseDC(0, hdc)
            If Err.Number <> 0 Then
                Err.Clear()
            End If

            ' A zero maximum means nothing was measured, so the row's stored RowHeight is
            ' returned; larger results are capped at 32767.
            If maxHeight > 0 Then
                If maxHeight > 32767 Then
                    MeasureRowHeight = 32767
                    Exit Function
                End If
                MeasureRowHeight = maxHeight
                Exit Function
            End If
            MeasureRowHeight = _rowInfos(row).RowHeight

        End Function

    End Class
End Namespace
