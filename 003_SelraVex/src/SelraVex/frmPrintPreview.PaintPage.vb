' Paints one print-preview page of the grid onto a device context and tracks which cells have
' already been drawn. PaintPage picks the page's row and column area from _pageIndex, measures it,
' centres it if asked, and builds a page clip region. It then calls PaintRegion for each block of
' the page (repeated rows and columns, the area body, the trailing rows and the fixed cells) in
' three passes: content first, then two border passes. PaintRegion clips to its block and calls
' PaintCell for merged or floating cells, which places a whole span and flags it in the shared
' _drawnCells grid; other cells go to PrintCell. Borders, headers and footers are drawn last, with
' no clip.
Imports NativeInterop
Imports Rendering

Namespace SelraVex
Partial Public Class frmPrintPreview
    Inherits Form

#Region " Preview Variables "

    ' The arrays below are used to optimize the printing Preview speed
    ' They store the rows and columns coordinate of the upper left and the lower right cell
    ' of each printing area
    ' This way we can skip invisible cells when showing a preview page

    ' The top and bottom row of each printing area
    ' The left and right col of each printing area

    ' This array flags the already printed cells when a cell hangs across several cells of an area
    ' thus preventing from printing it twice
    Private _drawnCells As Boolean(,)

    ''' <summary>
    ''' Scaled width from the left margin to the right edge of the page's column area: the area's
    ''' column widths times _scaleX, plus _columnSpacingAfter. PaintPage uses it only as the right
    ''' edge of the clip rectangles.
    ''' </summary>
    Private _contentWidth As Integer
    ''' <summary>
    ''' Scaled height of the page's row area plus _fixedRowSpacing2, so it reaches the bottom of the
    ''' trailing rows. The trailing band itself starts at _contentHeight - (_fixedRowSpacing2 -
    ''' _rowSpacingAfter). PaintCell uses the same value to place trailing-row cells.
    ''' </summary>
    Private _contentHeight As Integer
    ''' <summary>
    ''' First grid row and column of the region PaintRegion is painting. Subtracting them from a
    ''' grid coordinate gives the index into _drawnCells.
    ''' </summary>
    Private _printedColumnOffset As Integer
    Private _printedRowOffset As Integer
#End Region
#Region " Private methods"


    ''' <summary>
    ''' Computes one cell's rectangle on the page and draws its content (PaintType 0) or one of its
    ''' two border passes (1 or 2). Merged or floating cells are expanded to their full span. The
    ''' span is placed from the area or band it belongs to, so a span that starts in an earlier area
    ''' gets a Top or Left outside the clip and is cut.
    ''' </summary>
    Private Sub PaintCell(ByVal hDC As Integer, ByVal Row As Integer, ByVal Col As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer, Optional ByVal PaintType As Integer = 0)
        Dim FromCol As Integer, ToCol As Integer, tRow As Integer
        ' column and row of the printing area
        Dim colArrayIndex As Integer = _pageIndex Mod (UBound(_columnStarts) + 1)
        ' Pages run across the column areas first. With 3 column areas (UBound 2) and _pageIndex
        ' 7: colArrayIndex = 7 Mod 3 = 1 and RowArrayIndex = (7 - 1) / 3 = 2. PaintPage uses the
        ' same formula.
        Dim RowArrayIndex As Integer = CInt((_pageIndex - colArrayIndex) / (UBound(_columnStarts) + 1))
        Dim tCol As Integer
        Dim tTop As Single, tLeft As Single
        Dim printingRectSrc As NativeMethods.Rect     ' here we will store the coordinates of the cell according to the source rect
        Dim printingRectTrg As NativeMethods.Rect     ' here we will store the coordinates of the cell according to target rect
        Dim FromRow As Integer = _grid.MergeTopRow(Row, Col)
        Dim ToRow As Integer = _grid.MergeBottomRow(Row, Col)
        FromCol = _grid.MergeLeftCol(Row, Col)
        ToCol = _grid.MergeRightCol(Row, Col)
        Dim I As Integer

        ' flag the cells of the range as printed
        For tRow = FromRow To ToRow
            For tCol = FromCol To ToCol
                ' A merged span can reach past the region PaintRegion sized _drawnCells for, so
                ' only the cells inside that window are flagged. Flagging every cell of the span
                ' stops the PaintRegion loop from painting the same span again from another of its
                ' cells.
                If tRow >= LBound(_drawnCells, 1) + _printedRowOffset AndAlso tRow <= UBound(_drawnCells, 1) + _printedRowOffset AndAlso tCol >= LBound(_drawnCells, 2) + _printedColumnOffset AndAlso tCol <= UBound(_drawnCells, 2) + _printedColumnOffset Then
                    _drawnCells(tRow - _printedRowOffset, tCol - _printedColumnOffset) = True
                End If
            Next
        Next

        ' The flags are set before this check, so a span whose top-left cell is not printable is
        ' still skipped for all its other cells.
        If Not _grid.IsCellPrintable(FromRow, FromCol) Then
            Exit Sub
        End If

        ' Vertical placement depends on the band that holds Row: fixed rows, repeated rows,
        ' trailing rows, area rows that start in an earlier area, or ordinary area rows. In each
        ' case heights are summed from the band's first row and multiplied by _scaleY.
        If Row < _grid.FixedRows Then
            ' fixed non repeated rows - start at the printing area's top
            tTop = OffsetY + _pageTopOffset
            ' accumulate row heights 
            I = 0
            For tRow = 0 To (FromRow - 1)
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Top = CInt(tTop + I * _scaleY)
            ' Then calculate the bottom
            For tRow = FromRow To ToRow
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Bottom = CInt(tTop + I * _scaleY)

        ElseIf (Row >= _grid.FixedRows) AndAlso (Row <= _grid.FixedRows + _fixedRowsOnPage - 1) Then
            ' scrolling fixed rows are repeated
            tTop = OffsetY + _pageTopOffset + _fixedRowSpacing
            ' accumulate row heights 
            I = 0
            ' Repeated rows are measured from the first scrolling row (FixedRows) and sit below
            ' the fixed block, offset by _fixedRowSpacing.
            For tRow = _grid.FixedRows To (FromRow - 1)
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Top = CInt(tTop + I * _scaleY)
            ' Then calculate the bottom
            For tRow = FromRow To ToRow
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Bottom = CInt(tTop + I * _scaleY)

        ElseIf Row > (_bodyRowLimit - _trailingRows) Then
            ' Repeated rows at the bottom 
            ' We need to handle the case when a cell is so high that its start hangs before the repeated rows
            If FromRow < (_bodyRowLimit - _trailingRows + 1) Then
                ' When cell start hangs 
                tTop = OffsetY + _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter)
                ' accumulate row heights 
                I = 0
                ' The span starts above the trailing band. Heights from the row just before the
                ' band down to FromRow are subtracted, so Top lands above the band start and the
                ' clip cuts that part away.
                For tRow = _bodyRowLimit - _trailingRows To FromRow Step -1
                    I = I - _grid.GetRowHeight(tRow)
                Next
                printingRectSrc.Top = CInt(tTop + I * _scaleY)

                tTop = OffsetY + _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter)
                ' accumulate row heights 
                I = 0
                ' The bottom edge is measured from the band's first row (_bodyRowLimit -
                ' _trailingRows + 1) through ToRow, using the same band origin as Top.
                For tRow = _bodyRowLimit - _trailingRows + 1 To ToRow
                    I = I + _grid.GetRowHeight(tRow)
                Next
                printingRectSrc.Bottom = CInt(tTop + I * _scaleY)

            Else
                ' When the cell begins after the repeated rows start
                tTop = OffsetY + _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter)
                ' accumulate row heights 
                I = 0
                ' The span begins inside the trailing band, so its offset counts only the band
                ' rows before FromRow.
                For tRow = _bodyRowLimit - _trailingRows + 1 To FromRow - 1
                    I = I + _grid.GetRowHeight(tRow)
                Next
                printingRectSrc.Top = CInt(tTop + I * _scaleY)
                ' Then calculate the bottom
                For tRow = FromRow To ToRow
                    I = I + _grid.GetRowHeight(tRow)
                Next
                printingRectSrc.Bottom = CInt(tTop + I * _scaleY)
            End If

        ElseIf FromRow < _pageRowStarts(RowArrayIndex) Then
            ' scrolling usual rows
            ' If the cell start is hanging before the beginning of the area
            ' then it's originally started in a previous area and it should be cut
            tTop = OffsetY + _pageTopOffset + _rowSpacingAfter
            ' accumulate row heights 
            I = 0
            For tRow = (_pageRowStarts(RowArrayIndex) - 1) To FromRow Step -1
                I = I - _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Top = CInt(tTop + I * _scaleY)
            ' Then calculate the bottom
            tTop = OffsetY + _pageTopOffset + _rowSpacingAfter
            ' accumulate row heights 
            I = 0
            For tRow = _pageRowStarts(RowArrayIndex) To ToRow
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Bottom = CInt(tTop + I * _scaleY)

        Else
            ' The ordinary case: the span starts inside the page's row area, so its offset is the
            ' sum of the area rows above FromRow.
            tTop = OffsetY + _pageTopOffset + _rowSpacingAfter
            ' accumulate row heights 
            I = 0
            For tRow = _pageRowStarts(RowArrayIndex) To (FromRow - 1)
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Top = CInt(tTop + I * _scaleY)
            ' Then calculate the bottom
            For tRow = FromRow To ToRow
                I = I + _grid.GetRowHeight(tRow)
            Next
            printingRectSrc.Bottom = CInt(tTop + I * _scaleY)
        End If

        ' Horizontal placement follows the same scheme as the rows: fixed columns, repeated
        ' columns, area columns that start in an earlier area, and ordinary area columns. There is
        ' no trailing-column case.
        If Col < _grid.FixedCols Then
            ' fixed non repeated columns - start at the printing area's left
            tLeft = OffsetX + _leftMargin
            ' accumulate column width 
            I = 0
            For tCol = 0 To (FromCol - 1)
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Left = CInt(tLeft + I * _scaleX)
            ' Then calculate the right side
            For tCol = FromCol To ToCol
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Right = CInt(tLeft + I * _scaleX)

        ElseIf (Col >= _grid.FixedCols) AndAlso (Col <= _grid.FixedCols + _fixedColumnsOnPage - 1) Then
            ' scrolling fixed columns are repeated
            tLeft = OffsetX + _leftMargin + _fixedColumnSpacing
            ' accumulate column width 
            I = 0
            For tCol = _grid.FixedCols To (FromCol - 1)
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Left = CInt(tLeft + I * _scaleX)
            ' Then calculate the right side
            For tCol = FromCol To ToCol
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Right = CInt(tLeft + I * _scaleX)

        ElseIf FromCol < _columnStarts(colArrayIndex) Then
            ' usual scrolling columns
            ' If the cell start is hanging before the beginning of the area
            ' then it has started originally in a previous area and it should be cut
            tLeft = OffsetX + _leftMargin + _columnSpacingAfter
            ' accumulate column width 
            I = 0
            ' As with rows, widths of the columns before the area start are subtracted, so a span
            ' begun in an earlier column area keeps its width and is clipped on the left.
            For tCol = _columnStarts(colArrayIndex) - 1 To FromCol Step -1
                I = I - _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Left = CInt(tLeft + I * _scaleX)
            ' Then calculate the right side
            tLeft = OffsetX + _leftMargin + _columnSpacingAfter
            ' accumulate column width 
            I = 0
            For tCol = _columnStarts(colArrayIndex) To ToCol
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Right = CInt(tLeft + I * _scaleX)

        Else
            tLeft = OffsetX + _leftMargin + _columnSpacingAfter
            ' accumulate column width 
            I = 0
            For tCol = _columnStarts(colArrayIndex) To FromCol - 1
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Left = CInt(tLeft + I * _scaleX)
            ' Then calculate the right side
            For tCol = FromCol To ToCol
                I = I + _grid.GetColumnWidth(tCol)
            Next
            printingRectSrc.Right = CInt(tLeft + I * _scaleX)
        End If
        ' we are done with the cell coord

        printingRectTrg.Left = CInt(printingRectSrc.Left / _scaleX * _baseZoom * 100.0F / Rendering.GridHelpers.PixelsPerInchX)
        ' Each target edge divides out the scale factor, multiplies by _baseZoom * 100 and divides
        ' by the helper's pixels-per-inch. Example: Left 300, _scaleX 3, _baseZoom 1, 96 pixels
        ' per inch gives 300 / 3 * 100 / 96 = 104.17, which rounds to 104.
        printingRectTrg.Right = CInt(printingRectSrc.Right / _scaleX * _baseZoom * 100.0F / Rendering.GridHelpers.PixelsPerInchX)
        printingRectTrg.Top = CInt(printingRectSrc.Top / _scaleY * _baseZoom * 100.0F / Rendering.GridHelpers.PixelsPerInchY)
        printingRectTrg.Bottom = CInt(printingRectSrc.Bottom / _scaleY * _baseZoom * 100.0F / Rendering.GridHelpers.PixelsPerInchY)

        Select Case PaintType
            Case 0
                ' A collapsed or inverted rectangle, for example a span whose rows or columns all
                ' have zero size, draws no content. Border passes are not filtered this way.
                If (printingRectSrc.Right > printingRectSrc.Left) AndAlso (printingRectSrc.Bottom > printingRectSrc.Top) Then
                    ' With simple borders the source rectangle is passed for both rectangles;
                    ' otherwise DrawCell also gets the converted target rectangle.
                    If _drawSimpleBorders Then
                        DrawCell(hDC, FromRow, FromCol, printingRectSrc, printingRectSrc)
                    Else
                        DrawCell(hDC, FromRow, FromCol, printingRectSrc, printingRectTrg)
                    End If
                End If
            Case 1
                PrintCellBorders(hDC, _grid.Cell(FromRow, FromCol), printingRectSrc, True)
            Case 2
                PrintCellBorders(hDC, _grid.Cell(FromRow, FromCol), printingRectSrc, False)
        End Select
    End Sub


    ''' <summary>
    ''' Paints one rectangular block of cells (FromRow..ToRow by FromCol..ToCol), clipped to the
    ''' given rectangle intersected with the page region. StartX and StartY give the block's
    ''' unscaled page position for cells that PrintCell draws, and OffsetX and OffsetY carry the
    ''' centring offsets down to PaintCell.
    ''' </summary>
    Private Sub PaintRegion(ByVal hDC As Integer, ByVal FromRow As Integer, ByVal FromCol As Integer, _
                          ByVal ToRow As Integer, ByVal ToCol As Integer, _
                          ByVal ClipLeft As Integer, ByVal ClipTop As Integer, ByVal ClipRight As Integer, ByVal ClipBottom As Integer, _
                          ByVal hPageRgn As Integer, ByVal StartX As Integer, ByVal StartY As Integer, _
                          ByVal OffsetX As Integer, ByVal OffsetY As Integer, _
                          ByVal PaintType As Integer)

        Dim tClip As Integer = 0, row As Integer, col As Integer
        Dim accumulateWidth As Integer
        Dim ThickBorderLineWidth As Integer = _grid.PageSetup.ThickBorderLineWidth
        ' Use a default width when none is set
        If ThickBorderLineWidth = 0 Then
            ' A width of 0 in PageSetup means "use the default": two units scaled by _scaleX.
            ThickBorderLineWidth = CInt(2.0F * _scaleX)
        End If

        ' We can not print non-rectangular areas
        If (FromRow > ToRow) Or (FromCol > ToCol) Then Exit Sub

        ' These offsets and the freshly sized _drawnCells are state that PaintCell reads during
        ' the loop below. Each call resets them, so regions must be painted one after another,
        ' never nested.
        _printedRowOffset = FromRow
        _printedColumnOffset = FromCol

        ReDim _drawnCells(ToRow - FromRow, ToCol - FromCol)

        ' Content is clipped to the exact block. Border pass 1 widens the clip up and down by the
        ' thick line width, and pass 2 widens it left and right, so lines on the block edges are
        ' not cut.
        Select Case PaintType
            Case 0
                tClip = NativeMethods.CreateRectRgn(ClipLeft, ClipTop, ClipRight, ClipBottom)
            Case 1
                tClip = NativeMethods.CreateRectRgn(ClipLeft, ClipTop - ThickBorderLineWidth, ClipRight, ClipBottom + ThickBorderLineWidth)
            Case 2
                tClip = NativeMethods.CreateRectRgn(ClipLeft - ThickBorderLineWidth, ClipTop, ClipRight + ThickBorderLineWidth, ClipBottom)
        End Select
        ' CombineRgn mode 1 intersects the block clip with hPageRgn, so no block paints outside
        ' the page area built in PaintPage.
        NativeMethods.CombineRgn(tClip, tClip, hPageRgn, 1)
        NativeMethods.SelectClipRgn(hDC, tClip)
        NativeMethods.DeleteObject(tClip)

        Dim accumulateHeight As Integer = 0
        For row = FromRow To ToRow
            accumulateWidth = 0
            For col = FromCol To ToCol
                ' The flags are written by PaintCell when an earlier merged or floating cell
                ' covered this position.
                If Not _drawnCells(row - _printedRowOffset, col - _printedColumnOffset) Then
                    If _grid.IsMergedCell(row, col) Then
                        PaintCell(hDC, row, col, OffsetX, OffsetY, PaintType)
                    ElseIf _grid.IsFloatingCell(row, col) Then
                        PaintCell(hDC, row, col, OffsetX, OffsetY, PaintType)
                    Else
                        ' The position is the block start plus the scaled widths and heights
                        ' passed so far. Example: StartX 100, earlier widths 50 and 60, _scaleX 2
                        ' gives 100 + 110 * 2 = 320.
                        PrintCell(hDC, row, col, StartX + accumulateWidth * _scaleX, StartY + accumulateHeight * _scaleY, OffsetX, OffsetY, PaintType)
                    End If
                End If
                ' The width is added even when the cell was skipped, so later cells in the row
                ' keep their correct positions.
                accumulateWidth = accumulateWidth + _grid.GetColumnWidth(col)
            Next
            accumulateHeight = accumulateHeight + _grid.GetRowHeight(row)
        Next
        ' The flag grid is shrunk once the block is done; the next PaintRegion call sizes it
        ' again.
        ReDim _drawnCells(0, 0)
    End Sub

    ''' <summary>
    ''' Renders the current preview page in full. It measures the area, works out centring, paints
    ''' the cell blocks in three passes, then draws borders, headers and footers.
    ''' </summary>
    Private Sub PaintPage(ByVal hDC As Integer)
        Dim hPageRgn As Integer, I As Integer
        Dim backColor1 As Integer, backColor2 As Integer
        Dim colArrayIndex As Integer, centerX As Integer
        Dim ThickBorderLineWidth As Integer = _grid.PageSetup.ThickBorderLineWidth
        If ThickBorderLineWidth = 0 Then
            ThickBorderLineWidth = CInt(2.0F * _scaleX)
        End If
        colArrayIndex = _pageIndex Mod (UBound(_columnStarts) + 1)
        Dim centerY As Integer
        Dim RowArrayIndex As Integer = CInt((_pageIndex - colArrayIndex) / (UBound(_columnStarts) + 1))
        backColor1 = ToPrintColor(_grid.BackColor1, ColorMode.Printer)
        backColor2 = ToPrintColor(_grid.BackColor2, ColorMode.Printer)

        ' accumulate column width of the area
        _contentWidth = 0
        ' _columnStarts, _columnEnds, _pageRowStarts and _pageRowEnds give, per area index, the
        ' first and last grid column or row. The same indices select them in PaintCell.
        For I = _columnStarts(colArrayIndex) To _columnEnds(colArrayIndex)
            _contentWidth = _contentWidth + _grid.GetColumnWidth(I)
        Next
        _contentWidth = CInt(_contentWidth * _scaleX + _columnSpacingAfter)

        ' accumulate row heights of the area
        _contentHeight = 0
        For I = _pageRowStarts(RowArrayIndex) To _pageRowEnds(RowArrayIndex)
            _contentHeight = _contentHeight + _grid.GetRowHeight(I)
        Next
        _contentHeight = CInt(_contentHeight * _scaleY + _fixedRowSpacing2)

        If _grid.PageSetup.CenterHorizontally Then
            ' Example: page width 1000, content 700, margins 100 and 100 gives (1000 - 900) / 2 =
            ' 50. An odd remainder such as 101 / 2 = 50.5 goes through CInt's round-half-to-even,
            ' giving 50. Content wider than the page is clamped to 0 rather than shifted left.
            centerX = CInt(Int(_pageWidth - (_contentWidth + _leftMargin + _rightMargin)) / 2)
            If centerX < 0 Then
                centerX = 0
            End If
        Else
            centerX = 0
        End If
        If _grid.PageSetup.CenterVertically Then
            centerY = CInt(Int(_pageHeight - (_contentHeight + _pageTopOffset + _bottomMargin)) / 2)
            If centerY < 0 Then
                centerY = 0
            End If
        Else
            centerY = 0
        End If

        ' Mode 1 is the transparent background mode, so text drawn later does not fill its
        ' background box.
        NativeMethods.SetBkMode(hDC, 1)
        ' The first pass ignores the physical offset. Later passes shift both the content and the
        ' page region's left and top edges by it.
        If _firstPass Then
            ' The page region is widened by the thick line width on every side, so borders on the
            ' outer cells stay visible.
            hPageRgn = NativeMethods.CreateRectRgn(_leftMargin - ThickBorderLineWidth, _pageTopOffset - ThickBorderLineWidth, _pageWidth - _rightMargin + ThickBorderLineWidth, _pageHeight - _bottomMargin + ThickBorderLineWidth)
        Else
            centerX = centerX - _physicalOffsetX
            centerY = centerY - _physicalOffsetY
            ' Only the left and top edges of the region are shifted by the physical offset; the
            ' right and bottom keep the unshifted values.
            hPageRgn = NativeMethods.CreateRectRgn(_leftMargin - ThickBorderLineWidth - _physicalOffsetX, _pageTopOffset - ThickBorderLineWidth - _physicalOffsetY, _pageWidth - _rightMargin + ThickBorderLineWidth, _pageHeight - _bottomMargin + ThickBorderLineWidth)
        End If

        For I = 0 To 2
            ' repeated rows and repeated columns
            PaintRegion(hDC, _grid.FixedRows, _grid.FixedCols, _grid.FixedRows + _fixedRowsOnPage - 1, _grid.FixedCols + _fixedColumnsOnPage - 1, _leftMargin + centerX + _fixedColumnSpacing, _pageTopOffset + centerY + _fixedRowSpacing, centerX + _leftMargin + _columnSpacingAfter, _pageTopOffset + centerY + _rowSpacingAfter, hPageRgn, _leftMargin + _fixedColumnSpacing, _pageTopOffset + _fixedRowSpacing, centerX, centerY, I)

            ' repeated rows and the columns of the area
            PaintRegion(hDC, _grid.FixedRows, _columnStarts(colArrayIndex), _grid.FixedRows + _fixedRowsOnPage - 1, _columnEnds(colArrayIndex), _leftMargin + centerX + _columnSpacingAfter, _pageTopOffset + centerY + _fixedRowSpacing, centerX + _leftMargin + _contentWidth, _pageTopOffset + centerY + _rowSpacingAfter, hPageRgn, _leftMargin + _columnSpacingAfter, _pageTopOffset + _fixedRowSpacing, centerX, centerY, I)

            ' rows of the area and repeated columns
            PaintRegion(hDC, _pageRowStarts(RowArrayIndex), _grid.FixedCols, _pageRowEnds(RowArrayIndex), _grid.FixedCols + _fixedColumnsOnPage - 1, _leftMargin + centerX + _fixedColumnSpacing, _pageTopOffset + centerY + _rowSpacingAfter, centerX + _leftMargin + _columnSpacingAfter, _pageTopOffset + centerY + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), hPageRgn, _leftMargin + _fixedColumnSpacing, _pageTopOffset + _rowSpacingAfter, centerX, centerY, I)

            ' rows and columns of the area
            PaintRegion(hDC, _pageRowStarts(RowArrayIndex), _columnStarts(colArrayIndex), _pageRowEnds(RowArrayIndex), _columnEnds(colArrayIndex), _leftMargin + centerX + _columnSpacingAfter, _pageTopOffset + centerY + _rowSpacingAfter, centerX + _leftMargin + _contentWidth, centerY + _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), hPageRgn, _leftMargin + _columnSpacingAfter, _pageTopOffset + _rowSpacingAfter, centerX, centerY, I)

            ' The bottom rows and repeated columns
            PaintRegion(hDC, _bodyRowLimit - _trailingRows + 1, _grid.FixedCols, _bodyRowLimit, _grid.FixedCols + _fixedColumnsOnPage - 1, _leftMargin + centerX + _fixedColumnSpacing, _pageTopOffset + centerY + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX + _leftMargin + _columnSpacingAfter, _pageTopOffset + centerY + _contentHeight, hPageRgn, _leftMargin + _fixedColumnSpacing, _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX, centerY, I)

            ' The bottom rows and the columns of the area
            PaintRegion(hDC, _bodyRowLimit - _trailingRows + 1, _columnStarts(colArrayIndex), _bodyRowLimit, _columnEnds(colArrayIndex), _leftMargin + centerX + _columnSpacingAfter, _pageTopOffset + centerY + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX + _leftMargin + _contentWidth, _pageTopOffset + centerY + _contentHeight, hPageRgn, _leftMargin + _columnSpacingAfter, _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX, centerY, I)
        Next

        '-----------------------------------------------------
        ' print fixed cells left and top of the area
        '-----------------------------------------------------
        For I = 0 To 2
            ' The top-left corner of fixed cells is painted only when both the fixed-column and
            ' fixed-row spacing are non-zero.
            If (_fixedColumnSpacing > 0) AndAlso (_fixedRowSpacing > 0) Then
                PaintRegion(hDC, 0, 0, _grid.FixedRows - 1, _grid.FixedCols - 1, _leftMargin + centerX, _pageTopOffset + centerY, centerX + _leftMargin + _fixedColumnSpacing, _pageTopOffset + centerY + _fixedRowSpacing, hPageRgn, _leftMargin, _pageTopOffset, centerX, centerY, I)
            End If

            If _fixedRowSpacing > 0 Then
                If _fixedColumnsOnPage > 0 Then
                    ' This block covers the fixed rows above the repeated columns. It is skipped
                    ' when no repeated columns are on the page, since its column range would be
                    ' empty.
                    PaintRegion(hDC, 0, _grid.FixedCols, _grid.FixedRows - 1, _grid.FixedCols + _fixedColumnsOnPage - 1, _leftMargin + centerX + _fixedColumnSpacing, _pageTopOffset + centerY, centerX + _leftMargin + _columnSpacingAfter, _pageTopOffset + centerY + _fixedRowSpacing, hPageRgn, _leftMargin + _fixedColumnSpacing, _pageTopOffset, centerX, centerY, I)
                End If

                PaintRegion(hDC, 0, _columnStarts(colArrayIndex), _grid.FixedRows - 1, _columnEnds(colArrayIndex), _leftMargin + centerX + _columnSpacingAfter, _pageTopOffset + centerY, centerX + _leftMargin + _contentWidth, _pageTopOffset + centerY + _fixedRowSpacing, hPageRgn, _leftMargin + _columnSpacingAfter, _pageTopOffset, centerX, centerY, I)
            End If

            If _fixedColumnSpacing > 0 Then
                ' These three blocks stack the fixed columns beside the repeated rows, the area
                ' rows and the trailing rows. They use the same vertical clip edges as the main
                ' loop.
                PaintRegion(hDC, _grid.FixedRows, 0, _grid.FixedRows + _fixedRowsOnPage - 1, _grid.FixedCols - 1, _leftMargin + centerX, _pageTopOffset + centerY + _fixedRowSpacing, centerX + _leftMargin + _fixedColumnSpacing, _pageTopOffset + centerY + _rowSpacingAfter, hPageRgn, _leftMargin, _pageTopOffset + _fixedRowSpacing, centerX, centerY, I)

                PaintRegion(hDC, _pageRowStarts(RowArrayIndex), 0, _pageRowEnds(RowArrayIndex), _grid.FixedCols - 1, _leftMargin + centerX, _pageTopOffset + centerY + _rowSpacingAfter, centerX + _leftMargin + _fixedColumnSpacing, _pageTopOffset + centerY + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), hPageRgn, _leftMargin, _pageTopOffset + _rowSpacingAfter, centerX, centerY, I)

                PaintRegion(hDC, _bodyRowLimit - _trailingRows + 1, 0, _bodyRowLimit, _grid.FixedCols - 1, _leftMargin + centerX, _pageTopOffset + centerY + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX + _leftMargin + _fixedColumnSpacing, _pageTopOffset + centerY + _contentHeight, hPageRgn, _leftMargin, _pageTopOffset + _contentHeight - (_fixedRowSpacing2 - _rowSpacingAfter), centerX, centerY, I)
            End If
        Next

        ' After this, SelectClipRgn with 0 removes clipping, so borders, headers and footers can
        ' be drawn anywhere on the page, including the margins.
        NativeMethods.DeleteObject(hPageRgn)
        NativeMethods.SelectClipRgn(hDC, 0)

        ' Print Cell Borders
        PaintBorders(hDC)

        ' The last argument is the alignment index: 0 for left, 1 for centre and 2 for right.
        ' PaintHeader ORs it into its text flags.
        PaintHeader(hDC, _grid.PageSetup.LeftHeader, _grid.PageSetup.LeftHeaderFont, 0)
        PaintHeader(hDC, _grid.PageSetup.CenterHeader, _grid.PageSetup.CenterHeaderFont, 1)
        PaintHeader(hDC, _grid.PageSetup.RightHeader, _grid.PageSetup.RightHeaderFont, 2)
        PrintHeaderLine(hDC)

        ' Footers follow the same left, centre and right order, and the footer line is drawn after
        ' its texts.
        PrintFooterText(hDC, _grid.PageSetup.LeftFooter, _grid.PageSetup.LeftFooterFont, 0)
        PrintFooterText(hDC, _grid.PageSetup.CenterFooter, _grid.PageSetup.CenterFooterFont, 1)
        PrintFooterText(hDC, _grid.PageSetup.RightFooter, _grid.PageSetup.RightFooterFont, 2)
        PrintFooterLine(hDC)
    End Sub

    ''' <summary>
    ''' Draws one header text, skipping text that is empty or only spaces. The text is aligned
    ''' inside a rectangle that spans from the margins and header margin to the page bottom, shifted
    ''' by the physical offset after the first pass.
    ''' </summary>
    Private Sub PaintHeader(ByVal hDC As Integer, ByVal sText As String, ByVal sFont As Font, ByVal sAlignIndex As Integer)
        If Len(Trim(sText)) = 0 Then Exit Sub
        Dim hFont As Integer, hOld As Integer
        Dim offsetX As Integer, offsetY As Integer

        If _firstPass Then
            offsetX = 0
            offsetY = 0
        Else
            offsetX = _physicalOffsetX
            offsetY = _physicalOffsetY
        End If
        Dim iFlags As Integer
        Dim displRect As NativeMethods.Rect
        Dim headerText As String
        headerText = PrnPrvConvertAmpersands(sText)
        ' convert font height to logical units
        hFont = GridHelpers.CreateFont(0 - GridHelpers.ScaleValue(sFont.Size * _baseZoom, NativeMethods.GetDeviceCaps(hDC, 90), 72.0F), 0, 0, 0, GridHelpers.ChooseInt(sFont.Bold, 700, 400), -CInt(sFont.Italic), -CInt(sFont.Underline), -CInt(sFont.Strikeout), 1, 0, 0, GridHelpers.ChooseInt(_firstPass, 0, 3), 48, sFont.Name)

        hOld = NativeMethods.SelectObject(hDC, hFont)
        ' The flag set depends on whether the converted text contains a given string-table entry.
        ' In both branches the alignment index fills the low bits.
        If InStr(1, headerText, StringTable.GetString(8142)) > 0 Then
            iFlags = 75792 Or sAlignIndex
        Else
            iFlags = 2080 Or sAlignIndex
        End If

        NativeMethods.SetRect(displRect, _leftMargin - offsetX, _headerMargin - offsetY, _pageWidth - _rightMargin - offsetX, _pageHeight - offsetY)
        GridHelpers.DrawAlignedText(hDC, headerText, displRect, iFlags)

        ' The previous font is selected back before the created font is deleted, so the device
        ' context never holds a deleted font.
        NativeMethods.SelectObject(hDC, hOld)

        NativeMethods.DeleteObject(hFont)
    End Sub

#End Region


End Class
End Namespace
