' Runs a print preview of a grid: it splits the grid into row and column page strips, renders one
' page at a time into an off-screen memory DC, and paints either that DC or a stored page image
' into PreviewBox. The user moves through pages and around the picture with the keyboard, the
' mouse wheel and a left-button drag. ComputePageBreaks fills the strip arrays and _pageCount. It
' reads scaled spacing fields that only RenderPage and TryRenderPageData set, so those fields hold
' the values of the last page that was set up. The scroll bars and the PreviewBox position stay in
' step: one scroll unit is 5 px, measured from a 20 px gap past PictureBox1 (top) or PictureBox2
' (left).
Imports System.Drawing.Printing

Namespace SelraVex
Partial Public Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Page images; only element 0 is drawn by HandlePaintPage, and DisposePages disposes every
    ''' element.
    ''' </summary>
    Private _pages() As PreviewPageInfo
    Private _pageBounds As Rectangle
    ''' <summary>
    ''' Handle of the memory DC holding the last rendered page, or 0 when none exists yet;
    ''' HandlePaintPage blits from it.
    ''' </summary>
    Private _printDeviceContext As Integer
    ''' <summary>
    ''' Object that was selected into _printDeviceContext before its page bitmap; RenderPage selects
    ''' it back so that bitmap can be deleted.
    ''' </summary>
    Private _printHandleOut As Integer

    ''' <summary>
    ''' Parallel arrays: strip i covers grid rows _pageRowStarts(i) to _pageRowEnds(i) inclusive,
    ''' after the fixed and repeated rows.
    ''' </summary>
    Private _pageRowStarts() As Integer
    Private _pageRowEnds() As Integer
    ''' <summary>
    ''' Same layout as the row arrays, but for column strips that run across the page width.
    ''' </summary>
    Private _columnStarts() As Integer
    Private _columnEnds() As Integer

    Private _bodyRowLimit As Integer
    Private _bodyColumnLimit As Integer
    Private _previewFooterMargin As Integer
    Private _fixedRowsOnPage As Integer
    Private _fixedColumnsOnPage As Integer
    Private _trailingRows As Integer
    Private _firstPagePadding As Integer
    Private _allPagesTitleHeight As Integer
    Private _outerMargin As Integer
    Private _innerMargin As Integer
    Private _baseOffset As Integer
    Private _bottomMarginBase As Integer
    Private _footerMargin As Integer
    Private _headerMargin As Integer
    Private _fixedColumnsWidth As Integer
    Private _fixedRowsHeight As Integer
    Private _fixedColumnBase As Integer
    Private _fixedRowBase As Integer
    Private _repeatedRowsHeight As Integer
    Private _firstPageTitleHeight As Integer
    Private _laterPageTitleHeight As Integer
    Private _pageIndex As Integer
    Private _dragStartX As Integer
    Private _dragStartY As Integer
    ''' <summary>
    ''' True between a left-button MouseDown and MouseUp; while set, mouse moves pan the picture and
    ''' the wheel is ignored.
    ''' </summary>
    Private _isDragging As Boolean
    Private _firstPass As Boolean
    Private _drawSimpleBorders As Boolean
    Private _previewZoom As Single

    ''' <summary>
    ''' Scale from grid units to page pixels; every spacing field that a render method sets is
    ''' multiplied by it.
    ''' </summary>
    Private _baseZoom As Single
    Private _totalPageCells As Integer
	Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' With errors resumed, a failure in parsing or paging leaves the current page as it was
        ' and handling goes on.
        On Error Resume Next

        Dim slashPos, pageNumber As Integer
        ' The text box shows page numbers starting at 1, while _currentPage starts at 0.
        Dim currentPageNumber As Integer = _currentPage + 1

        pageNumber = currentPageNumber

        Select Case e.KeyCode()
            Case Keys.Escape
                ResetPageBox()
            Case Keys.Return
                ' Only the text before the separator string is parsed, so the number typed in
                ' front of a page total is the one used.
                slashPos = InStr(1, PageTextBox.Text, StringTable.GetString(8048))
                Dim pageText As String
                If (slashPos > 0) Then
                    pageText = Microsoft.VisualBasic.Left(PageTextBox.Text, slashPos - 1)
                Else
                    pageText = PageTextBox.Text
                End If

                If (IsNumeric(pageText)) Then
                    pageNumber = Val(pageText)

                    ' Numbers out of range are ignored, but the preview is still redrawn and the
                    ' box reset below.
                    If (pageNumber <= _pageCount And pageNumber > 0) Then
                        If (pageNumber <> currentPageNumber) Then
                            _currentPage = pageNumber - 1
                        End If
                    End If
                End If

                PrintPreview(_previewZoom, True)

                ResetPageBox()
            Case Keys.Down
                e.Handled = True

                If (_currentPage < _pageCount - 1) Then
                    ShowNextPage(NextPageButton, New System.EventArgs())
                End If
            Case Keys.Up
                e.Handled = True

                If (_currentPage > 0) Then
                    ShowPreviousPage(PreviousPageButton, New System.EventArgs())
                End If
            ' Arrow, edit and digit keys return without setting Handled, so the text box still
            ' receives them for editing.
            Case Keys.Left
                Return
            Case Keys.Right
                Return
            Case Keys.Back, Keys.Delete, Keys.End, Keys.Home, Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                Return
            Case Else
                ' Every other key is marked handled.
                e.Handled = True
                Return
        End Select
    End Sub

    Private Sub HandleMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (PreviewVScroll.Enabled = True) Then
            If (_isDragging <> True) Then
                Dim stepSize, oldValue As Integer

                ' For a standard 120 delta, stepSize = Abs(120 / 60) * 2 = 4 scroll units, which
                ' is 20 px.
                stepSize = Math.Abs(e.Delta / 60) * 2
                oldValue = PreviewVScroll.Value

                If (e.Delta < 0) Then
                    ' Maximum - LargeChange + 1 is the largest value a user can reach with a
                    ' scroll bar; scrolling down clamps to it.
                    If (PreviewVScroll.Value < PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) Then
                        If (PreviewVScroll.Value + stepSize < PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) Then
                            PreviewVScroll.Value = PreviewVScroll.Value + stepSize
                        Else
                            PreviewVScroll.Value = PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1
                        End If
                    End If
                Else
                    ' Scrolling up clamps at 0 rather than going negative.
                    If (PreviewVScroll.Value > stepSize) Then
                        PreviewVScroll.Value = PreviewVScroll.Value - stepSize
                    Else
                        If (PreviewVScroll.Value > 0) Then
                            PreviewVScroll.Value = 0
                        End If
                    End If
                End If

                If (PreviewVScroll.Value <> oldValue) Then
                    ' Same mapping as the drag code: value 0 puts the top 20 px below PictureBox1,
                    ' and each unit shifts it up 5 px.
                    PreviewBox.Top = PictureBox1.Height + 20 - PreviewVScroll.Value * 5
                    PreviewBox.Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub HandlePaintPreview(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim frame As New Rectangle()

        frame.Width = PreviewBox.Width - 3
        frame.Height = PreviewBox.Height - 3
        Dim ratioX, ratioY As Single

        ' When the zoom box shows that one entry and a page DC exists, the clip area is copied
        ' pixel for pixel from the DC, with no scaling.
        If (ZoomComboBox.Text = StringTable.GetString(8054) And _printDeviceContext <> 0) Then
            Dim hdc As IntPtr = e.Graphics.GetHdc()
            ' Shifting left then right by 32 keeps the low 32 bits with their sign, so CInt
            ' receives a value that fits in an Integer.
            NativeInterop.NativeMethods.BitBlt(CInt(hdc.ToInt64 << 32 >> 32), e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, _printDeviceContext, e.ClipRectangle.Left, e.ClipRectangle.Top, &HCC0020)
            e.Graphics.ReleaseHdc(hdc)
        Else
            If (Not _pages(0).Image Is Nothing) Then
                ' Ratios map screen pixels to image pixels; for example, a 1700-wide image in an
                ' 850-wide frame gives 2, so a clip Left of 100 reads from source x 200.
                ratioX = _pages(0).Image.Width / frame.Width
                ratioY = _pages(0).Image.Height / frame.Height

                ' A zero-sized image or frame would give a zero ratio; in that case nothing is
                ' drawn.
                If (ratioX > 0 And ratioY > 0) Then
                    g.DrawImage(_pages(0).Image, New Rectangle(e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height), New Rectangle(e.ClipRectangle.Left * ratioX, e.ClipRectangle.Top * ratioY, e.ClipRectangle.Width * ratioX, e.ClipRectangle.Height * ratioY), GraphicsUnit.Pixel)
                End If
            End If
        End If

        ' The outline is drawn 3 px inside the right and bottom edges, leaving room for the shadow
        ' strips below.
        g.DrawRectangle(Pens.Black, frame)
        frame = New Rectangle(PreviewBox.Width - 3, 0, 3, PreviewBox.Height)
        g.FillRectangle(Brushes.Black, frame)
        ' Repainting the top 3 px of the right strip and the left 3 px of the bottom strip in the
        ' workspace colour offsets the shadow from the corners.
        frame = New Rectangle(PreviewBox.Width - 2, 0, 3, 3)
        g.FillRectangle(New SolidBrush(SystemColors.AppWorkspace), frame)

        frame = New Rectangle(0, PreviewBox.Height - 3, PreviewBox.Width, 3)
        g.FillRectangle(Brushes.Black, frame)
        frame = New Rectangle(0, PreviewBox.Height - 2, 3, 3)
        g.FillRectangle(New SolidBrush(SystemColors.AppWorkspace), frame)
    End Sub

    Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _dragStartX = e.X
            _dragStartY = e.Y
            ' Shows the drag cursor until release and records the press point from which later
            ' moves are measured.
            System.Windows.Forms.Cursor.Current = _dragCursor

            _isDragging = True
        End If
    End Sub

    Private Sub HandleMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim location As Point
        Dim availableWidth, availableHeight As Long

        If _isDragging Then
            location = PreviewBox.Location
            availableWidth = (PreviewPanel.Width - PictureBox2.Width - PreviewVScroll.Width)
            availableHeight = PreviewPanel.Height - PictureBox1.Height - PreviewHScroll.Height

            ' If the picture fits with 20 px to spare on each side, it is centred and a horizontal
            ' drag does nothing; for example, a gap of 200 puts it 100 px right of PictureBox2.
            If (PreviewBox.Width <= availableWidth - 40) Then
                location.X = PictureBox2.Width + (availableWidth - PreviewBox.Width) / 2
            Else
                ' The left edge may move from 20 px right of PictureBox2 down to 20 - maxValue * 5.
                ' Inside that range the picture follows the mouse and the scrollbar value is
                ' derived back from the position. Outside it, the picture clamps to the nearer
                ' end.
                If (PreviewBox.Left + e.X - _dragStartX - PictureBox2.Width <= 20 And PreviewBox.Left + e.X - _dragStartX - PictureBox2.Width >= 20 - (PreviewHScroll.Maximum - PreviewHScroll.LargeChange + 1) * 5) Then
                    ' A move with no horizontal change leaves location.X as the current Left.
                    If e.X <> _dragStartX Then
                        location.X = PreviewBox.Left + e.X - _dragStartX
                        ' Reverses the position mapping: Left = PictureBox2.Width + 20 - value *
                        ' 5.
                        PreviewHScroll.Value = (PictureBox2.Width + 20 - PreviewBox.Left) / 5
                    End If
                Else
                    If (PreviewBox.Left + e.X - _dragStartX - PictureBox2.Width > 20) Then
                        PreviewHScroll.Value = 0
                        location.X = PictureBox2.Width + 20
                    Else
                        PreviewHScroll.Value = PreviewHScroll.Maximum - PreviewHScroll.LargeChange + 1
                        location.X = PictureBox2.Width + 20 - PreviewHScroll.Value * 5
                    End If
                End If
            End If

            ' The vertical axis follows the same rules as the horizontal one, measured from the
            ' toolbar instead of PictureBox2.
            If (PreviewBox.Height <= availableHeight - 40) Then
                location.Y = PictureBox1.Height + (availableHeight - PreviewBox.Height) / 2
            Else
                If (PreviewBox.Top + e.Y - _dragStartY - PictureBox1.Height <= 20 And PreviewBox.Top + e.Y - _dragStartY - PictureBox1.Height >= 20 - (PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) * 5) Then
                    If e.Y <> _dragStartY Then
                        location.Y = PreviewBox.Top + e.Y - _dragStartY
                        PreviewVScroll.Value = (PictureBox1.Height + 20 - PreviewBox.Top) / 5
                    End If
                Else
                    If (PreviewBox.Top + e.Y - _dragStartY - PictureBox1.Height > 20) Then
                        PreviewVScroll.Value = 0
                        location.Y = PictureBox1.Height + 20
                    Else
                        PreviewVScroll.Value = PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1
                        location.Y = PictureBox1.Height + 20 - PreviewVScroll.Value * 5
                    End If
                End If
            End If


            ' Invalidating only on a real change avoids repainting on every mouse move at a clamp.
            If (Not PreviewBox.Location.Equals(location)) Then
                PreviewBox.Location = location
                PreviewBox.Invalidate()
            End If
        End If
    End Sub

    Private Sub HandleMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _isDragging = False
        End If

        ' Focus goes back to the hidden text box so that key presses keep reaching HandleKeyDown.
        FocusTextBox.Focus()
    End Sub

    Private Sub FocusPreviewPanel(ByVal sender As Object, ByVal e As System.EventArgs)
        FocusTextBox.Focus()
    End Sub

    Private Sub DisposePages()
        ' Returns at once when no pages exist, so repeated calls do nothing.
        If (_pages Is Nothing) Then
            Return
        End If

        Dim index, first As Integer

        first = LBound(_pages)

        For index = first To UBound(_pages)
            _pages(index).Image.Dispose()
        Next index
        ' Setting the array to Nothing makes a second call return early instead of disposing the
        ' same images again.
        _pages = Nothing
    End Sub

    Private Sub ComputePageBreaks(ByVal availableWidth As Integer, ByVal availableHeight As Integer)
        ' Each array starts with one strip and grows by one each time a break is found.
        ReDim _pageRowStarts(0)
        ReDim _pageRowEnds(0)
        ReDim _columnStarts(0)
        ReDim _columnEnds(0)

        Dim index, columnPage, rowPage, extent As Integer

        ' Each column strip is charged _columnSpacingAfter on top of its column widths.
        extent = _columnSpacingAfter
        columnPage = 0
        ' Column strips begin after the grid's fixed columns and the fixed columns repeated on the
        ' page.
        _columnStarts(0) = _grid.FixedCols + _fixedColumnsOnPage

        For index = _fixedColumnsOnPage + _grid.FixedCols To _bodyColumnLimit
            extent = extent + _grid.GetColumnWidth(index)
            ' A column continues the strip if the running width fits, the column alone fits, and
            ' no manual break falls on it; breaks within one column of the start are ignored.
            If (extent * _baseZoom <= availableWidth) Then
                If (_grid.GetColumnWidth(index) * _baseZoom <= availableWidth AndAlso (index <= _fixedColumnsOnPage + 1 OrElse Not _grid.VPageBreaks.HasBreak(index))) Then
                    Continue For
                End If
            End If

            ' If the strip would be empty, the column alone did not fit, so it gets a page by
            ' itself. For example, with width 100, zoom 1, no spacing and columns of 40, 40, 40,
            ' the extent reaches 120 at the third column, so strip 0 ends at the second and the
            ' third starts the next strip.
            If (index - 1 < _columnStarts(columnPage)) Then
                _columnEnds(columnPage) = index
                extent = _columnSpacingAfter
            Else
                _columnEnds(columnPage) = index - 1
                ' The extent restarts with the column that overflowed, because that column opens
                ' the next strip.
                extent = _grid.GetColumnWidth(index) + _columnSpacingAfter
            End If

            columnPage = columnPage + 1
            ReDim Preserve _columnStarts(columnPage), _columnEnds(columnPage)

            ' After an oversized column has its own strip, the next strip starts past it, unless
            ' it was the last body column.
            If (index - 1 < _columnStarts(columnPage - 1) And index < _bodyColumnLimit) Then
                _columnStarts(columnPage) = index + 1
            Else
                _columnStarts(columnPage) = index
            End If
        Next index

        _columnEnds(columnPage) = _bodyColumnLimit
        ' The first page's height budget also includes _firstPagePadding; later pages use
        ' _allPagesTitleHeight instead.
        extent = _fixedRowSpacing2 + _firstPagePadding

        rowPage = 0
        _pageRowStarts(0) = _grid.FixedRows + _fixedRowsOnPage
        ' Trailing rows are left out of the strips.
        For index = _fixedRowsOnPage + _grid.FixedRows To _bodyRowLimit - _trailingRows
            extent = extent + _grid.GetRowHeight(index)

            If (extent * _baseZoom <= availableHeight) Then
                If (_grid.GetRowHeight(index) * _baseZoom <= availableHeight AndAlso (index <= _fixedRowsOnPage + 1 OrElse Not _grid.HPageBreaks.HasBreak(index))) Then
                    Continue For
                End If
            End If

            If (index - 1 < _pageRowStarts(rowPage)) Then
                _pageRowEnds(rowPage) = index
                extent = _fixedRowSpacing2 + _allPagesTitleHeight
            Else
                _pageRowEnds(rowPage) = index - 1
                extent = _grid.GetRowHeight(index) + _fixedRowSpacing2 + _allPagesTitleHeight
            End If

            rowPage = rowPage + 1
            ReDim Preserve _pageRowStarts(rowPage), _pageRowEnds(rowPage)

            If (index - 1 < _pageRowStarts(rowPage - 1) And index < _bodyRowLimit - _trailingRows) Then
                _pageRowStarts(rowPage) = index + 1
            Else
                _pageRowStarts(rowPage) = index
            End If
        Next index
        _pageRowEnds(rowPage) = _bodyRowLimit - _trailingRows

        ' Every column strip is printed for every row strip, so 2 column strips and 3 row strips
        ' give 6 pages.
        _pageCount = (columnPage + 1) * (rowPage + 1)
        _totalPageCells = _pageCount
    End Sub

    Private Sub RenderPage()
        ' The previous page DC is freed first. The object saved in _printHandleOut is selected
        ' back before DeleteDC, and the page bitmap that this selects out is deleted.
        If _printDeviceContext <> 0 Then
            ' Selecting the saved object back returns the page bitmap, which is then deleted
            ' before its DC.
            NativeInterop.NativeMethods.DeleteObject(NativeInterop.NativeMethods.SelectObject(_printDeviceContext, _printHandleOut))
            NativeInterop.NativeMethods.DeleteDC(_printDeviceContext)
        End If

        _firstPass = True
        _drawSimpleBorders = True
        _physicalOffsetX = 0
        _physicalOffsetY = 0
        _scaleX = 1
        _scaleY = 1

        If _grid.PageSetup.MirrorMargins Then
            ' With mirrored margins the inner and outer margins swap on odd _pageIndex values,
            ' which are the even-numbered pages when counted from 1.
            If (_pageIndex Mod 2 = 1) Then
                _leftMargin = _innerMargin
                _rightMargin = _outerMargin
            Else
                _leftMargin = _outerMargin
                _rightMargin = _innerMargin
            End If
        Else
            _leftMargin = _outerMargin
            _rightMargin = _innerMargin
        End If

        ' Only the first page reserves the first-page title height; every other page reserves the
        ' later-page height.
        If (_pageIndex = 0) Then
            _pageTopOffset = _baseOffset + _firstPageTitleHeight * _baseZoom
        Else
            _pageTopOffset = _baseOffset + _laterPageTitleHeight * _baseZoom
        End If

        _bottomMargin = _bottomMarginBase
        _previewFooterMargin = _footerMargin
        _headerMarginPx = _headerMargin
        ' The unscaled layout values are scaled into the fields that PaintPage and
        ' ComputePageBreaks read.
        _fixedColumnSpacing = _fixedColumnsWidth * _baseZoom
        _fixedRowSpacing = _fixedRowsHeight * _baseZoom
        _columnSpacingAfter = _fixedColumnBase * _baseZoom
        _rowSpacingAfter = _fixedRowBase * _baseZoom
        _fixedRowSpacing2 = _repeatedRowsHeight * _baseZoom
        _firstPagePadding = _firstPageTitleHeight * _baseZoom
        _allPagesTitleHeight = _laterPageTitleHeight * _baseZoom
        ' The bounds are scaled by PixelsPerInch / 100; for example, a width of 850 at 96 per inch
        ' gives 816 px.
        _pageWidth = _pageBounds.Width * Rendering.GridHelpers.PixelsPerInchX / 100
        _pageHeight = _pageBounds.Height * Rendering.GridHelpers.PixelsPerInchY / 100

        _scaleX = _baseZoom
        _scaleY = _baseZoom

        Dim screenDc As Integer

        screenDc = NativeInterop.NativeMethods.GetDC(0)
        ' The new DC is made to match the screen; the object it had selected before is stored in
        ' _printHandleOut so it can be restored later.
        _printDeviceContext = Rendering.GridHelpers.CreateMemoryDc(screenDc, _pageWidth, _pageHeight, _printHandleOut)
        NativeInterop.NativeMethods.ReleaseDC(0, screenDc)

        ' The whole page is filled before PaintPage draws over it.
        Rendering.GridHelpers.FillRectangleByRect(_printDeviceContext, 0, 0, _pageWidth, _pageHeight, 16777215)

        _printGraphics = Graphics.FromImage(New Bitmap(_pageWidth, _pageHeight))
        PaintPage(_printDeviceContext)
        ' Handlers receive a page number that starts at 1, both the GDI+ surface and the DC
        ' handle, and the full page rectangle.
        _grid.RaisePrintPage(New Grid.PrintPageEventArgs(_pageIndex + 1, _printGraphics, New IntPtr(_printDeviceContext), New Rectangle(0, 0, _pageWidth, _pageHeight), _firstPass))
        If Not _printGraphics Is Nothing Then
            _printGraphics.Dispose()
        End If

        ' _drawSimpleBorders is True only while a page is being rendered.
        _drawSimpleBorders = False
    End Sub

    ''' <summary>
    ''' Uses the same layout setup as RenderPage but with a temporary DC that is deleted before
    ''' returning. It raises no PrintPage event and leaves _printDeviceContext untouched. It returns
    ''' the result of CompressBitmapData.
    ''' </summary>
    Friend Function TryRenderPageData(ByVal pageIndex As Integer, ByRef data() As Byte) As Boolean
        ' Unlike RenderPage, the page index is taken from the argument here, so _pageIndex keeps
        ' this value after the call.
        _pageIndex = pageIndex
        _physicalOffsetX = 0
        _physicalOffsetY = 0
        _scaleX = 1
        _scaleY = 1

        If _grid.PageSetup.MirrorMargins Then
            If (_pageIndex Mod 2 = 1) Then
                _leftMargin = _innerMargin
                _rightMargin = _outerMargin
            Else
                _leftMargin = _outerMargin
                _rightMargin = _innerMargin
            End If
        Else
            _leftMargin = _outerMargin
            _rightMargin = _innerMargin
        End If

        If (_pageIndex = 0) Then
            _pageTopOffset = _baseOffset + _firstPageTitleHeight * _baseZoom
        Else
            _pageTopOffset = _baseOffset + _laterPageTitleHeight * _baseZoom
        End If

        _bottomMargin = _bottomMarginBase
        _previewFooterMargin = _footerMargin
        _headerMarginPx = _headerMargin
        _fixedColumnSpacing = _fixedColumnsWidth * _baseZoom
        _fixedRowSpacing = _fixedRowsHeight * _baseZoom
        _columnSpacingAfter = _fixedColumnBase * _baseZoom
        _rowSpacingAfter = _fixedRowBase * _baseZoom
        _fixedRowSpacing2 = _repeatedRowsHeight * _baseZoom
        _firstPagePadding = _firstPageTitleHeight * _baseZoom
        _allPagesTitleHeight = _laterPageTitleHeight * _baseZoom
        _pageWidth = _pageBounds.Width * Rendering.GridHelpers.PixelsPerInchX / 100
        _pageHeight = _pageBounds.Height * Rendering.GridHelpers.PixelsPerInchY / 100

        _scaleX = _baseZoom
        _scaleY = _baseZoom

        Dim memoryDc As Integer
        Dim screenDc As Integer
        Dim oldObject As Integer
        screenDc = NativeInterop.NativeMethods.GetDC(0)
        ' oldObject plays the same part as _printHandleOut, but only for this temporary DC.
        memoryDc = Rendering.GridHelpers.CreateMemoryDc(screenDc, _pageWidth, _pageHeight, oldObject)
        NativeInterop.NativeMethods.ReleaseDC(0, screenDc)
        Rendering.GridHelpers.FillRectangleByRect(memoryDc, 0, 0, _pageWidth, _pageHeight, 16777215)
        _printGraphics = Graphics.FromImage(New Bitmap(_pageWidth, _pageHeight))
        PaintPage(memoryDc)
        If Not _printGraphics Is Nothing Then
            _printGraphics.Dispose()
        End If
        Dim result As Boolean
        ' The bitmap data is read while the DC still exists; it is deleted just below.
        result = Rendering.GridHelpers.CompressBitmapData(memoryDc, _pageWidth, _pageHeight, data)
        NativeInterop.NativeMethods.DeleteObject(NativeInterop.NativeMethods.SelectObject(memoryDc, oldObject))
        NativeInterop.NativeMethods.DeleteDC(memoryDc)
        Return (result)
    End Function

    Private Function ToPrintColor(ByVal color As Color, ByVal mode As ColorMode) As Integer
        ' In black-and-white mode the colour argument is ignored: foreground gives 0 and
        ' background gives 16777215, and any other mode leaves the Function through End Function,
        ' which returns the Integer default 0.
        If _grid.PageSetup.BlackAndWhite Then
            Select Case mode
                Case ColorMode.ForeColor
                    Return 0
                Case ColorMode.BackColor
                    Return 16777215
            End Select
        Else
            ' Colour mode converts to a Win32 colour value for use with GDI calls.
            Return ColorTranslator.ToWin32(color)
        End If
    End Function

    Private Function ToGrayscale(ByVal color As Color) As Color
        ' The weights add up to 1, so white stays at 255. The product is rounded when stored in an
        ' Integer: pure red gives 0.299 * 255 = 76.245, which becomes 76.
        Dim gray As Integer = 0.299 * color.R + 0.587 * color.G + 0.114 * color.B
        ' FromArgb with three values gives an opaque colour, so any alpha in the input is lost.
        Return (Color.FromArgb(gray, gray, gray))
    End Function
End Class
End Namespace
