' Paints one grid cell into the off-screen device context. It clips drawing to the cell's pane,
' fills selection and row backgrounds, and then draws owner-drawn content, a chart, a picture, or
' text-based content (glyph bitmaps, QR codes, linear barcodes or formatted text). Cell flags
' choose the content kind, and style-table entries override column defaults for alignment, format
' and font. The buffer DC and Graphics, the style, font and column tables, and the DC's clip
' region are shared with the rest of the control. The clip region is set near the start and
' cleared before returning. GDI fonts created for a cell stay selected only for that draw, and are
' restored and deleted before their branch ends.
Option Strict Off
Option Explicit On

Namespace SelraVex
Partial Public Class Grid
    Inherits UserControl

    ''' <summary>
    ''' Draws one cell whose screen rectangle is bounds. area names the pane (1 to 6) used for
    ''' clipping, and selected adds the selection highlight. cell supplies the row, column, flags,
    ''' style and font indexes, and the text.
    ''' </summary>
    Private Sub DrawCell(ByVal bounds As NativeInterop.NativeMethods.Rect, ByVal cell As CellInfo, ByVal area As Integer, ByVal selected As Boolean)

        Dim fitted As Boolean, barcodeDrawn As Boolean
        Dim destHeight As Integer, destX As Integer, destY As Integer, destWidth As Integer, hFont As Integer, hOldFont As Integer, hRgn As Integer
        Dim cellRect As NativeInterop.NativeMethods.Rect, textRect As NativeInterop.NativeMethods.Rect
        Dim srcHeight As Integer, srcX As Integer, srcY As Integer, srcWidth As Integer, barX As Integer, barY As Integer

        ' Empty or inverted rectangles return before any clip region is created, so the DC is left
        ' unchanged for them.
        If bounds.Left >= bounds.Right Then Exit Sub
        If bounds.Top >= bounds.Bottom Then Exit Sub

        ' Clip to the pane the cell belongs to
        Select Case area
            ' Odd areas span from FixedColumnsWidth to ScrollAreaStart, and even areas from
            ' ScrollAreaStart to TotalWidth. Areas 1 and 2 run from _scrollOffsetY to
            ' ScrollAreaTop, 3 and 4 from ScrollAreaTop down to the bottom margin, and 5 and 6
            ' from there to TotalHeight.
            Case 1
                ' Each case intersects the cell rectangle, grown by 1 px on every side, with its
                ' pane's limits, so a cell partly scrolled under a frozen pane is cut at the pane
                ' edge. A frozen pane's right or bottom limit loses 0 or 1 px, depending on how
                ' FirstScrollableColumn compares with _layout.MinRow plus FrozenColumnCount (or
                ' _scrollRowStart with _layout.MinColumn plus FrozenRowCount). An area outside 1
                ' to 6 leaves hRgn at 0.
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(_scrollOffsetY + _borderWidth, bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt(FirstScrollableColumn <= _layout.MinRow + FrozenColumnCount, 0, 1), bounds.Right + 1), Math.Min(ScrollAreaTop + _borderWidth - Rendering.GridHelpers.ChooseInt(_scrollRowStart <= _layout.MinColumn + FrozenRowCount, 0, 1), bounds.Bottom + 1))
            Case 2
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth, bounds.Left - 1), Math.Max(_scrollOffsetY + _borderWidth, bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(ScrollAreaTop + _borderWidth - Rendering.GridHelpers.ChooseInt(_scrollRowStart <= _layout.MinColumn + FrozenRowCount, 0, 1), bounds.Bottom + 1))
            Case 3
                ' Areas 3 and 4 also stop at _lastVisibleRowPos and at the top of the bottom
                ' margin. That limit is trimmed by 0 or 1 px depending on whether FrozenTailCount
                ' is zero, so scrolling rows never paint into the frozen tail.
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(ScrollAreaTop + _borderWidth, bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt(FirstScrollableColumn <= _layout.MinRow + FrozenColumnCount, 0, 1), bounds.Right + 1), Math.Min(_lastVisibleRowPos, Math.Min(bounds.Bottom + 1, Me.ClientSize.Height - _borderWidth - _bottomMargin - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, 0, 1))))
            Case 4
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth, bounds.Left - 1), Math.Max(ScrollAreaTop + _borderWidth, bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(_lastVisibleRowPos, Math.Min(bounds.Bottom + 1, Me.ClientSize.Height - _borderWidth - _bottomMargin - Rendering.GridHelpers.ChooseInt(FrozenTailCount = 0, 0, 1))))
            Case 5
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(FixedColumnsWidth + _borderWidth, bounds.Left - 1), Math.Max(Me.ClientSize.Height - _borderWidth - _bottomMargin, bounds.Top - 1), Math.Min(ScrollAreaStart + _borderWidth - Rendering.GridHelpers.ChooseInt(FirstScrollableColumn <= _layout.MinRow + FrozenColumnCount, 0, 1), bounds.Right + 1), Math.Min(TotalHeight, bounds.Bottom + 1))
            Case 6
                hRgn = NativeInterop.NativeMethods.CreateRectRgn(Math.Max(ScrollAreaStart + _borderWidth, bounds.Left - 1), Math.Max(Me.ClientSize.Height - _borderWidth - _bottomMargin, bounds.Top - 1), Math.Min(TotalWidth, bounds.Right + 1), Math.Min(TotalHeight, bounds.Bottom + 1))
        End Select

        ' Win32 SelectClipRgn stores a copy of the region in the DC, so the handle can be deleted
        ' on the next line. A region handle of 0 removes clipping instead.
        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, hRgn)
        NativeInterop.NativeMethods.DeleteObject(hRgn)
        ' cellRect is a working copy of bounds that the fill, chart, picture and text code all
        ' read.
        NativeInterop.NativeMethods.SetRect(cellRect, bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)

        ' The highlight extends 1 px beyond the cell on each side, matching the 1 px growth of the
        ' clip region so the clip does not cut it off.
        If selected Then
            Rendering.GridHelpers.FillRegion(_bufferDc, cellRect.Left - 1, cellRect.Top - 1, cellRect.Right - cellRect.Left + 2, cellRect.Bottom - cellRect.Top + 2, ColorTranslator.ToWin32(_appearance.SelectionBackColor), 0, True, 1)
        End If

        ' Style bit 32 of BoxLeft paints the cell in the style's BoxForeColor and takes priority.
        ' Otherwise a fill happens only for selected cells or cells with flag bit 128, alternating
        ' by row parity: row 4 gets EvenRowBackColor and row 5 gets OddRowBackColor. Cells
        ' matching none of these keep what is already in the buffer.
        If (_styleTable(cell.StyleIndex).BoxLeft And 32) <> 0 Then
            FillCellRect(_bufferDc, cellRect, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxForeColor))
        ElseIf selected OrElse (cell.Flags And 128) <> 0 Then
            If cell.Row Mod 2 = 0 Then
                FillCellRect(_bufferDc, cellRect, ColorTranslator.ToWin32(_appearance.EvenRowBackColor))
            Else
                FillCellRect(_bufferDc, cellRect, ColorTranslator.ToWin32(_appearance.OddRowBackColor))
            End If
        End If

        Dim wordBreak As Boolean
        Dim formatKind As Byte, cellKind As Byte
        Dim scale As Double
        Dim picHeight As Integer, picWidth As Integer
        Dim picture As Bitmap
        Dim drawFlags As Integer, barAlign As Integer, oldTextColor As Integer
        Dim cellText As String, formatString As String
        Dim handler As OwnerDrawCellEventHandler
        Dim args As OwnerDrawCellEventArgs
        Dim cellChart As Chart
        Dim chartStyle As FontStyle
        Dim barSize As Integer
        Dim barcode As BarcodeModel.EncodedBarcode
        Dim barcodeType As Byte
        Dim textFont As Font
        Dim textStyle As FontStyle
        Dim handled As Boolean = False
        Dim nodeIndent As Integer

        ' Owner drawing is offered only while _isDragging is set and _ownerDrawMode is 1. Copying
        ' the event to a local before the null check keeps the invoke from racing with a handler
        ' being removed.
        If _isDragging AndAlso _ownerDrawMode = 1 Then
            handler = OwnerDrawCellEvent
            If handler IsNot Nothing Then
                ' The event gets bounds converted to a position-and-size rectangle, together with
                ' both the managed Graphics and the raw HDC of the buffer, so a handler can draw
                ' with either.
                args = New OwnerDrawCellEventArgs(cell.Row, cell.Column, _bufferGraphics, _bufferHdc, New Rectangle(bounds.Left, bounds.Top, bounds.Right - bounds.Left, bounds.Bottom - bounds.Top), False)
                handler.Invoke(Me, args)
                ' When the handler sets Handled, all built-in content below is skipped. The
                ' comment marker and the clip reset at the end still run.
                handled = args.Handled
            End If
        End If

        If Not handled Then

            ' Flag bit 32 wins over bit 64, and either wins over the text path, so a cell with
            ' both the chart and picture bits draws only its chart.
            If (cell.Flags And 32) <> 0 Then

                ' Chart
                cellChart = Chart(cell.Row, cell.Column)
                LoadChartData(cellChart)
                ' Builds a FontStyle from the low four bits of the font entry's FontStyleBits, one
                ' bit at a time.
                chartStyle = CType(Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 1, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0, 2, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0, 4, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0, 8, 0), FontStyle)
                With cellChart
                    ' A new Font and the chart rectangle are set on every draw before DrawChart,
                    ' so the chart always follows the cell's current font entry and size.
                    .Font = New Font(_fontTable(cell.FontIndex).FontName, _fontTable(cell.FontIndex).FontSize, chartStyle)
                    .SetChartRect(cellRect.Left, cellRect.Top, cellRect.Right - cellRect.Left, cellRect.Bottom - cellRect.Top)
                    .DrawChart(_bufferDc)
                End With

            ElseIf (cell.Flags And 64) <> 0 Then

                ' Picture
                Try
                    ' A failed image-list lookup is swallowed and leaves picture as Nothing. Then
                    ' no picture is drawn, but the background and comment mark still appear.
                    picture = _imageList.Item(cell.Formula).Picture
                Catch ex As Exception
                End Try

                If picture IsNot Nothing Then
                    picWidth = picture.Width
                    picHeight = picture.Height

                    ' Scale-to-fit applies only when both alignment fields of BoxLeft are 2
                    ' (horizontal bits 0-1 and vertical bits 2-3) and the picture exceeds the cell
                    ' in width or height. Masking with 12 leaves a multiple of 4, so dividing by 4
                    ' gives exactly 0 to 3.
                    If (_styleTable(cell.StyleIndex).BoxLeft And 3) = 2 AndAlso (_styleTable(cell.StyleIndex).BoxLeft And 12) / 4 = 2 Then
                        If picWidth > cellRect.Right - cellRect.Left OrElse picHeight > cellRect.Bottom - cellRect.Top Then
                            fitted = True
                            ' The larger overflow ratio decides which dimension fits exactly; the
                            ' other is scaled by the same factor and centred. Example: a 200x50
                            ' picture in a 100x61 cell gives ratios 2 and about 0.82, so the width
                            ' fits. The scale is 0.5, destHeight is 25, and destY is Top plus (61
                            ' - 25) / 2, which is Top + 18.
                            If picWidth / (cellRect.Right - cellRect.Left) > picHeight / (cellRect.Bottom - cellRect.Top) Then
                                destX = cellRect.Left
                                destWidth = cellRect.Right - cellRect.Left
                                srcX = 0
                                srcWidth = picWidth
                                scale = (cellRect.Right - cellRect.Left) / picWidth
                                destY = CInt(cellRect.Top + (cellRect.Bottom - cellRect.Top - picHeight * scale) / 2)
                                destHeight = CInt(picHeight * scale)
                                srcY = 0
                                srcHeight = picHeight
                            Else
                                ' In the height-fitted case, destWidth becomes picWidth times
                                ' scale and destX centres it. Both branches copy the whole source
                                ' bitmap.
                                destY = cellRect.Top
                                destHeight = cellRect.Bottom - cellRect.Top
                                srcY = 0
                                srcHeight = picHeight
                                scale = (cellRect.Bottom - cellRect.Top) / picHeight
                                destX = CInt(cellRect.Left + (cellRect.Right - cellRect.Left - picWidth * scale) / 2)
                                destWidth = CInt(picWidth * scale)
                                srcX = 0
                                srcWidth = picWidth
                            End If
                        End If
                    End If

                    ' Without fitting, each axis is placed on its own. Value 0 stretches the full
                    ' picture across the cell, 1 anchors it at the start, 2 centres it and 3
                    ' anchors it at the end. In modes 1 to 3 the picture keeps its natural size
                    ' and is cropped, not scaled, when larger than the cell.
                    If Not fitted Then
                        Select Case _styleTable(cell.StyleIndex).BoxLeft And 3
                            Case 0
                                destX = cellRect.Left
                                destWidth = cellRect.Right - cellRect.Left
                                srcX = 0
                                srcWidth = picWidth
                            Case 1
                                destX = cellRect.Left
                                If picWidth > cellRect.Right - cellRect.Left Then
                                    destWidth = cellRect.Right - cellRect.Left
                                Else
                                    destWidth = picWidth
                                End If
                                srcX = 0
                                srcWidth = destWidth
                            Case 2
                                ' A centred crop takes the middle of the picture. For example, a
                                ' 150 px wide picture in a 100 px cell gives srcX = 25, copying
                                ' source columns 25 to 124.
                                If picWidth > cellRect.Right - cellRect.Left Then
                                    destX = cellRect.Left
                                    destWidth = cellRect.Right - cellRect.Left
                                    srcX = CInt((picWidth - destWidth) / 2)
                                Else
                                    destX = CInt(cellRect.Left + (cellRect.Right - cellRect.Left - picWidth) / 2)
                                    destWidth = picWidth
                                    srcX = 0
                                End If
                                srcWidth = destWidth
                            Case 3
                                If picWidth > cellRect.Right - cellRect.Left Then
                                    destX = cellRect.Left
                                    destWidth = cellRect.Right - cellRect.Left
                                Else
                                    destX = cellRect.Right - picWidth
                                    destWidth = picWidth
                                End If
                                ' For end alignment the source starts at picWidth - destWidth, so
                                ' a cropped picture keeps its right part (150 px picture in a 100
                                ' px cell gives srcX 50). When the picture fits, this gives srcX
                                ' 0.
                                srcX = picWidth - destWidth
                                srcWidth = destWidth
                        End Select

                        ' The vertical pass repeats the horizontal rules, with top, centre and
                        ' bottom in place of left, centre and right.
                        Select Case (_styleTable(cell.StyleIndex).BoxLeft And 12) / 4
                            Case 0
                                destY = cellRect.Top
                                destHeight = cellRect.Bottom - cellRect.Top
                                srcY = 0
                                srcHeight = picHeight
                            Case 1
                                destY = cellRect.Top
                                If picHeight > cellRect.Bottom - cellRect.Top Then
                                    destHeight = cellRect.Bottom - cellRect.Top
                                Else
                                    destHeight = picHeight
                                End If
                                srcY = 0
                                srcHeight = destHeight
                            Case 2
                                If picHeight > cellRect.Bottom - cellRect.Top Then
                                    destY = cellRect.Top
                                    destHeight = cellRect.Bottom - cellRect.Top
                                    srcY = CInt((picHeight - destHeight) / 2)
                                Else
                                    destY = CInt(cellRect.Top + (cellRect.Bottom - cellRect.Top - picHeight) / 2)
                                    destHeight = picHeight
                                    srcY = 0
                                End If
                                srcHeight = destHeight
                            Case 3
                                If picHeight > cellRect.Bottom - cellRect.Top Then
                                    destY = cellRect.Top
                                    destHeight = cellRect.Bottom - cellRect.Top
                                Else
                                    destY = cellRect.Bottom - picHeight
                                    destHeight = picHeight
                                End If
                                ' As horizontally, a picture taller than the cell keeps its bottom
                                ' part.
                                srcY = picHeight - destHeight
                                srcHeight = destHeight
                        End Select
                    End If

                    ' Source and destination rectangles are passed separately, so one call both
                    ' scales (fit and stretch modes) and crops (anchored modes).
                    Rendering.GridHelpers.DrawBitmapStretched(_bufferDc, destX, destY, destWidth, destHeight, picture, srcX, srcY, srcWidth, srcHeight, 13369376L)
                End If

            Else

                ' Text, glyphs and barcodes. In the tree column a node's outline and image come first,
                ' and its text starts after them.
                If _tree IsNot Nothing AndAlso cell.Column = _tree.Col Then
                    ' DrawNode paints the tree outline and node image for the row and returns the
                    ' width they used, which later shifts the text rectangle right.
                    nodeIndent = _tree.DrawNode(_bufferDc, cell.Row, cellRect)
                End If
                ' Flag bit 16 marks a null value, shown as NullText. This text then feeds the
                ' glyph, QR, barcode and plain text paths alike.
                If (cell.Flags And 16) <> 0 Then
                    cellText = NullText
                Else
                    cellText = cell.Formula
                End If

                ' The low four flag bits give the cell kind. Kind 6 takes its effective kind from
                ' the column's Kind2.
                cellKind = CByte(cell.Flags And 15)
                If cellKind = 6 Then
                    cellKind = _columnInfos(cell.Column).Kind2
                End If

                Dim drawn As Boolean = False

                ' A kind-6 cell whose column Kind2 is 1 shows cell.DisplayText instead of the
                ' formula, unless it is null. It then falls through to the plain text drawing
                ' below.
                If (cell.Flags And 15) = 6 AndAlso _columnInfos(cell.Column).Kind2 = 1 Then

                    If (cell.Flags And 16) = 0 Then
                        cellText = cell.DisplayText
                    End If

                ElseIf cellKind = 2 Then

                    ' Kind 2 draws a bitmap and never text. Either of two string-table values (the
                    ' second compared case-insensitively) selects the calendar image; any other
                    ' text selects the arrow image. When no custom bitmap is set, the image of the
                    ' matching picture box is used.
                    If cellText = StringTable.GetString(38800) OrElse LCase(cellText) = StringTable.GetString(38806) Then
                        If _calendarBitmap Is Nothing Then
                            Rendering.GridHelpers.DrawBitmapInRect(_bufferDc, CType(GetLeftPictureBox().Image, Bitmap), cellRect)
                        Else
                            Rendering.GridHelpers.DrawBitmapInRect(_bufferDc, _calendarBitmap, cellRect)
                        End If
                    ElseIf _arrowBitmap Is Nothing Then
                        Rendering.GridHelpers.DrawBitmapInRect(_bufferDc, CType(GetFooterPictureBox().Image, Bitmap), cellRect)
                    Else
                        Rendering.GridHelpers.DrawBitmapInRect(_bufferDc, _arrowBitmap, cellRect)
                    End If
                    drawn = True

                ElseIf cellKind = CellTypeEnum.QRCode Then

                    ' Kind 10 draws the text as a QR code.
                    If Len(cellText) > 0 Then
                        Try
                            ' The module count times QRCodeModuleSize gives the side of the square
                            ' symbol. Example: 25 modules at 4 px give 100 px, so in a cell
                            ' spanning x 0 to 160, centring gives barX = (160 - 100) / 2 = 30.
                            barcode = BarcodeEncoding.BarcodeEncoder.Encode(cellText, CorrectionLevel)
                            barSize = barcode.GetModuleCount() * QRCodeModuleSize

                            ' Style alignment overrides the column's, and only a style value of 0
                            ' defers to the column. Start and end placements keep one module of
                            ' margin from the cell edge, and a column value of 0 is treated as
                            ' centred.
                            Select Case _styleTable(cell.StyleIndex).BoxLeft And 3
                                Case 0
                                    Select Case _columnInfos(cell.Column).Alignment And 3
                                        Case 1
                                            barX = cellRect.Left + QRCodeModuleSize
                                        Case 0, 2
                                            barX = CInt(cellRect.Left + (cellRect.Right - cellRect.Left - barSize) / 2)
                                        Case 3
                                            barX = cellRect.Right - barSize - QRCodeModuleSize
                                    End Select
                                Case 1
                                    barX = cellRect.Left + QRCodeModuleSize
                                Case 2
                                    barX = CInt(cellRect.Left + (cellRect.Right - cellRect.Left - barSize) / 2)
                                Case 3
                                    barX = cellRect.Right - barSize - QRCodeModuleSize
                            End Select

                            Select Case (_styleTable(cell.StyleIndex).BoxLeft And 12) / 4
                                Case 0
                                    Select Case (_columnInfos(cell.Column).Alignment And 12) / 4
                                        Case 1
                                            barY = cellRect.Top + QRCodeModuleSize
                                        Case 0, 2
                                            barY = CInt(cellRect.Top + (cellRect.Bottom - cellRect.Top - barSize) / 2)
                                        Case 3
                                            barY = cellRect.Bottom - barSize - QRCodeModuleSize
                                    End Select
                                Case 1
                                    barY = cellRect.Top + QRCodeModuleSize
                                Case 2
                                    barY = CInt(cellRect.Top + (cellRect.Bottom - cellRect.Top - barSize) / 2)
                                Case 3
                                    barY = cellRect.Bottom - barSize - QRCodeModuleSize
                            End Select

                            ' The symbol is drawn in the style's BoxBackColor. Encoding and
                            ' drawing errors are swallowed, and drawn is set regardless, so a QR
                            ' cell never falls back to plain text, even when its text is empty.
                            BarcodeEncoding.BarcodeEncoder.Draw(_bufferDc, barX, barY, barcode, QRCodeModuleSize, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor))
                            barcode = Nothing
                        Catch ex As Exception
                        End Try
                    End If
                    drawn = True

                ElseIf cellKind = 9 Then

                    ' Horizontal alignment for the linear barcode comes from the style, or from
                    ' the column when the style value is 0. If both are 0, 0 is passed on.
                    barAlign = _styleTable(cell.StyleIndex).BoxLeft And 3
                    If barAlign = 0 Then
                        barAlign = _columnInfos(cell.Column).Alignment And 3
                    End If

                    ' The cell's barcode type overrides the column's; 0 on the cell means the
                    ' column type is used.
                    barcodeType = cell.BarcodeType
                    If barcodeType = 0 Then
                        barcodeType = _columnInfos(cell.Column).BarcodeType
                    End If

                    ' With a nonzero font index, a GDI font is built from the font table (weight
                    ' 700 for bold, 400 otherwise) and selected, so the renderers print any
                    ' human-readable text in the cell's font. Index 0 keeps the font already in
                    ' the DC. hFont stays 0 unless a font is created, which is how cleanup knows
                    ' whether to run.
                    If cell.FontIndex > 0 Then
                        hFont = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                        hOldFont = NativeInterop.NativeMethods.SelectObject(_bufferDc, hFont)
                    End If

                    Try
                        ' Every renderer gets the cell rectangle inset by 2 px on each side. Types
                        ' 0 and 1 both call DrawCode39; types 2 to 5 call DrawCode128 with variant
                        ' argument 1 to 4; 6 calls DrawEan13; and 7 calls DrawInterleaved2of5. Any
                        ' other type draws nothing and leaves barcodeDrawn False.
                        Select Case barcodeType
                            Case 0, 1
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawCode39(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 2
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawCode128(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, 1, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 3
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawCode128(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, 2, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 4
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawCode128(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, 3, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 5
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawCode128(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, 4, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 6
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawEan13(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                            Case 7
                                barcodeDrawn = BarcodeRendering.BarcodeRenderer.DrawInterleaved2of5(_bufferDc, cellRect.Left + 2, cellRect.Top + 2, cellRect.Right - cellRect.Left - 4, cellRect.Bottom - cellRect.Top - 4, cellText, DisplayBarcodeText, StretchBarcode, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor), barAlign, 1.0F, 1.0F)
                        End Select
                    Catch ex As Exception
                        ' A renderer that throws counts as not drawn, the same as one that returns
                        ' False.
                        barcodeDrawn = False
                    End Try

                    ' The previous font is selected back before the created one is deleted,
                    ' because a GDI object should not be deleted while it is still selected into a
                    ' DC.
                    If hFont <> 0 Then
                        NativeInterop.NativeMethods.SelectObject(_bufferDc, hOldFont)
                        NativeInterop.NativeMethods.DeleteObject(hFont)
                    End If

                    ' When the barcode was not drawn, drawn stays False and the text below is
                    ' drawn as plain text instead.
                    drawn = barcodeDrawn

                End If

                ' Plain text is drawn for every kind not already drawn above; empty text draws
                ' nothing.
                If Not drawn AndAlso Len(cellText) <> 0 Then

                    ' Bit 64 of BoxLeft switches to word-wrapped drawing.
                    wordBreak = (_styleTable(cell.StyleIndex).BoxLeft And 64) <> 0
                    formatString = GetFormatString(_columnInfos(cell.Column).FormatIndex)
                    ' The style's format kind (BoxBottom bits 0 to 2) overrides the column's, and
                    ' 0 defers to the column. The format string always comes from the column.
                    formatKind = CByte(_styleTable(cell.StyleIndex).BoxBottom And 7)
                    If formatKind = 0 Then
                        formatKind = _columnInfos(cell.Column).FormatKind
                    End If

                    Try
                        ' Format kind 6 is numeric. With no format string and a positive
                        ' DecimalPlaces, the pattern is a string-table prefix followed by that
                        ' many zeros (DecimalPlaces 2 appends "00"). With no format string and no
                        ' decimal places, text other than one string-table value gets a fixed
                        ' string-table pattern. Thousands separators are removed before CDbl.
                        If formatKind = 6 Then
                            If Len(formatString) = 0 Then
                                If _columnInfos(cell.Column).DecimalPlaces > 0 Then
                                    If IsNumeric(cellText) Then
                                        cellText = Format(CDbl(cellText.Replace(Rendering.GridHelpers.ThousandsSeparator, "")), StringTable.GetString(38818) & New String("0"c, _columnInfos(cell.Column).DecimalPlaces))
                                    End If
                                ElseIf cellText <> StringTable.GetString(38836) AndAlso IsNumeric(cellText) Then
                                    cellText = Format(CDbl(cellText.Replace(Rendering.GridHelpers.ThousandsSeparator, "")), StringTable.GetString(38842))
                                End If
                            ElseIf IsNumeric(cellText) Then
                                cellText = Format(CDbl(cellText.Replace(Rendering.GridHelpers.ThousandsSeparator, "")), formatString)
                            End If
                        ElseIf cellKind = 3 OrElse cellKind = 8 Then
                            ' Kinds 3 and 8 are formatted as dates, and only when a format string
                            ' exists; text that is not a date is left as it is.
                            If Len(formatString) > 0 Then
                                If IsDate(cellText) Then
                                    cellText = Format(CDate(cellText), formatString)
                                End If
                            End If
                        ElseIf Len(formatString) <> 0 Then
                            ' Other kinds with a format string try a number first and then a date.
                            ' Any exception in this block leaves cellText as it was before the
                            ' failing Format call.
                            If IsNumeric(cellText) Then
                                cellText = Format(CDbl(cellText.Replace(Rendering.GridHelpers.ThousandsSeparator, "")), formatString)
                            ElseIf IsDate(cellText) Then
                                cellText = Format(CDate(cellText), formatString)
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                    ' Text is inset by 2 px horizontally and 1 px vertically from the cell edges, and a
                    ' tree node's text by its indent as well.
                    NativeInterop.NativeMethods.SetRect(textRect, cellRect.Left + 2 + nodeIndent, cellRect.Top + 1, cellRect.Right - 2, cellRect.Bottom - 1)

                    ' The base flag set depends only on word wrapping; the alignment bits are ORed
                    ' onto it below.
                    If wordBreak Then
                        drawFlags = 75792
                    Else
                        drawFlags = 2080
                    End If

                    ' Horizontal alignment adds 0, 1 or 2. Style bits override the column's, and a
                    ' column value of 0 adds nothing, the same as a value of 1.
                    Select Case _styleTable(cell.StyleIndex).BoxLeft And 3
                        Case 0
                            Select Case _columnInfos(cell.Column).Alignment And 3
                                Case 1
                                    drawFlags = drawFlags Or 0
                                Case 2
                                    drawFlags = drawFlags Or 1
                                Case 3
                                    drawFlags = drawFlags Or 2
                            End Select
                        Case 1
                            drawFlags = drawFlags Or 0
                        Case 2
                            drawFlags = drawFlags Or 1
                        Case 3
                            drawFlags = drawFlags Or 2
                    End Select

                    ' Vertical alignment adds 0, 4 or 8 in the same way. Here, though, a column
                    ' value of 0 is treated like 2 and adds 4, so the vertical and horizontal
                    ' defaults differ.
                    Select Case (_styleTable(cell.StyleIndex).BoxLeft And 12) / 4
                        Case 0
                            Select Case (_columnInfos(cell.Column).Alignment And 12) / 4
                                Case 1
                                    drawFlags = drawFlags Or 0
                                Case 0, 2
                                    drawFlags = drawFlags Or 4
                                Case 3
                                    drawFlags = drawFlags Or 8
                            End Select
                        Case 1
                            drawFlags = drawFlags Or 0
                        Case 2
                            drawFlags = drawFlags Or 4
                        Case 3
                            drawFlags = drawFlags Or 8
                    End Select

                    ' Bit 16 of BoxRight selects the managed path, which draws on _bufferGraphics
                    ' with cellRect. The GDI path below draws on _bufferDc with textRect instead.
                    If (_styleTable(cell.StyleIndex).BoxRight And 16) <> 0 Then
                        ' Kind 5 forces the FontStyle bit with value 4 on, whatever the font entry
                        ' holds.
                        textStyle = CType(Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 1, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0, 2, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0 Or cellKind = 5, 4, 0) Or Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0, 8, 0), FontStyle)
                        textFont = New Font(_fontTable(cell.FontIndex).FontName, _fontTable(cell.FontIndex).FontSize, textStyle)
                        ' This path draws into the full cellRect, so the 2 px and 1 px insets and
                        ' the tree indent are not applied. The font is disposed right after its
                        ' single use.
                        Rendering.GridHelpers.DrawRotatedText(_bufferGraphics, textFont, _styleTable(cell.StyleIndex).BoxBackColor, cellText, cellRect, drawFlags)
                        textFont.Dispose()
                    Else
                        ' The GDI path handles kind 5 by passing -1 as the underline argument. It
                        ' builds a font for kind 5 even when the font index is 0, while other
                        ' kinds with index 0 use the DC's current font.
                        If cellKind = 5 Then
                            ' The height argument is the point size scaled by the vertical
                            ' pixels-per-inch over 72, then negated.
                            hFont = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), -1, CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                            hOldFont = NativeInterop.NativeMethods.SelectObject(_bufferDc, hFont)
                        ElseIf cell.FontIndex > 0 Then
                            hFont = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(_fontTable(cell.FontIndex).FontSize, Rendering.GridHelpers.PixelsPerInchY, 72.0F), 0, 0, 0, Rendering.GridHelpers.ChooseInt((_fontTable(cell.FontIndex).FontStyleBits And 1) <> 0, 700, 400), CInt((_fontTable(cell.FontIndex).FontStyleBits And 2) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 4) <> 0), CInt((_fontTable(cell.FontIndex).FontStyleBits And 8) <> 0), 1, 0, 0, 0, 48, _fontTable(cell.FontIndex).FontName)
                            hOldFont = NativeInterop.NativeMethods.SelectObject(_bufferDc, hFont)
                        End If

                        ' BoxBackColor is used as the text colour. SetTextColor returns the
                        ' previous colour, which is restored right after, so later cells start
                        ' from the same DC state.
                        oldTextColor = NativeInterop.NativeMethods.SetTextColor(_bufferDc, ColorTranslator.ToWin32(_styleTable(cell.StyleIndex).BoxBackColor))
                        Rendering.GridHelpers.DrawAlignedText(_bufferDc, cellText, textRect, drawFlags)
                        NativeInterop.NativeMethods.SetTextColor(_bufferDc, oldTextColor)

                        ' As in the barcode branch, the old font goes back into the DC before the
                        ' created one is deleted.
                        If hFont <> 0 Then
                            NativeInterop.NativeMethods.SelectObject(_bufferDc, hOldFont)
                            NativeInterop.NativeMethods.DeleteObject(hFont)
                        End If
                    End If

                End If

            End If

        End If

        ' Comment marker
        If Len(cell.Comment) > 0 Then
            ' The marker is drawn after the content, owner-drawn cells included, so the content
            ' never covers it. The pane clip is still active while it is drawn.
            DrawCommentMark(bounds, 0)
        End If

        ' Clearing the clip region stops later drawing on _bufferDc from being confined to this
        ' cell's pane. This line runs even when an owner-draw handler took over.
        NativeInterop.NativeMethods.SelectClipRgn(_bufferDc, 0)

    End Sub

End Class
End Namespace
