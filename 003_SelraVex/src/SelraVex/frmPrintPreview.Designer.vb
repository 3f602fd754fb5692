Namespace SelraVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to free the rendered page and its memory DC.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        DisposePages()
        If _printDeviceContext <> 0 Then
            NativeInterop.NativeMethods.DeleteObject(NativeInterop.NativeMethods.SelectObject(_printDeviceContext, _printHandleOut))
            NativeInterop.NativeMethods.DeleteDC(_printDeviceContext)
            _printDeviceContext = 0
        End If
        MyBase.Dispose(disposing)
    End Sub

    'The toolbar runs Print, Page Setup, Export | zoom | previous, next, page number | Close; HandleFormLoad
    'places and sizes its controls. The view panel holds the page, its scroll bars and the two rulers
    'that the page keeps 20 px away from; LayoutControls places them.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolbarPanel = New System.Windows.Forms.Panel()
        Me.PrintButton = New PictureButtons.PictureButton()
        Me.PageSetupButton = New PictureButtons.PictureButton()
        Me.ExportButton = New PictureButtons.PictureButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ZoomComboBox = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PreviousPageButton = New PictureButtons.PictureButton()
        Me.NextPageButton = New PictureButtons.PictureButton()
        Me.PageTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CloseButton = New PictureButtons.PictureButton()
        Me.PreviewPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PreviewVScroll = New System.Windows.Forms.VScrollBar()
        Me.PreviewHScroll = New System.Windows.Forms.HScrollBar()
        Me.CornerBox = New System.Windows.Forms.PictureBox()
        Me.FocusTextBox = New System.Windows.Forms.TextBox()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.ToolbarPanel.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolbarPanel
        '
        Me.ToolbarPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.PrintButton, Me.PageSetupButton, Me.ExportButton, Me.Label1, Me.ZoomComboBox, Me.Label2, Me.PreviousPageButton, Me.NextPageButton, Me.PageTextBox, Me.Label3, Me.CloseButton})
        Me.ToolbarPanel.Location = New System.Drawing.Point(1, 1)
        Me.ToolbarPanel.Size = New System.Drawing.Size(797, 30)
        Me.ToolbarPanel.TabIndex = 1
        Me.PrintButton.Location = New System.Drawing.Point(2, 2)
        Me.PageSetupButton.Top = 2
        Me.ExportButton.Top = 2
        Me.PreviousPageButton.Top = 2
        Me.NextPageButton.Top = 2
        Me.CloseButton.Top = 2
        '
        'Label1, Label2, Label3 (separators)
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Bounds = New System.Drawing.Rectangle(0, 3, 2, 24)
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Bounds = New System.Drawing.Rectangle(0, 3, 2, 24)
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Bounds = New System.Drawing.Rectangle(0, 3, 2, 24)
        '
        'PreviewPanel
        '
        Me.PreviewPanel.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PreviewPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.PreviewVScroll, Me.PreviewHScroll, Me.CornerBox, Me.FocusTextBox, Me.PictureBox1, Me.PictureBox2, Me.PreviewBox})
        Me.PreviewPanel.Location = New System.Drawing.Point(1, 32)
        Me.PreviewPanel.Size = New System.Drawing.Size(798, 567)
        Me.PreviewPanel.TabIndex = 0
        Me.PictureBox1.Size = New System.Drawing.Size(798, 0)
        Me.PictureBox2.Size = New System.Drawing.Size(0, 567)
        Me.CornerBox.BackColor = System.Drawing.SystemColors.Control
        'FocusTextBox lies under CornerBox and takes the keys and the wheel for the page.
        Me.FocusTextBox.TabIndex = 0
        Me.PreviewBox.BackColor = System.Drawing.Color.White
        '
        'frmPrintPreview
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.ToolbarPanel)
        Me.Text = Rendering.GridHelpers.PrintStrings(20)
        Me.ToolbarPanel.ResumeLayout(False)
        Me.PreviewPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

        AddHandler Me.Load, AddressOf HandleFormLoad
        AddHandler Me.Resize, AddressOf LayoutControls
        AddHandler PrintButton.Activated, AddressOf OnPrintClicked
        AddHandler PageSetupButton.Activated, AddressOf ShowPageSetup
        AddHandler ExportButton.Activated, AddressOf ExportDocument
        AddHandler ZoomComboBox.TextChanged, AddressOf ApplyZoomFromText
        AddHandler PreviousPageButton.Activated, AddressOf ShowPreviousPage
        AddHandler NextPageButton.Activated, AddressOf ShowNextPage
        AddHandler PageTextBox.KeyDown, AddressOf HandleKeyDown
        AddHandler PageTextBox.Leave, AddressOf RefreshPreview
        AddHandler CloseButton.Activated, AddressOf CloseWindow
        AddHandler PreviewPanel.Click, AddressOf FocusPreviewPanel
        AddHandler PreviewVScroll.Scroll, AddressOf OnVerticalScroll
        AddHandler PreviewHScroll.Scroll, AddressOf OnHorizontalScroll
        AddHandler FocusTextBox.KeyDown, AddressOf HandlePageKeys
        AddHandler FocusTextBox.MouseWheel, AddressOf HandleMouseWheel
        AddHandler PreviewBox.Paint, AddressOf HandlePaintPreview
        AddHandler PreviewBox.MouseDown, AddressOf HandleMouseDown
        AddHandler PreviewBox.MouseMove, AddressOf HandleMouseMove
        AddHandler PreviewBox.MouseUp, AddressOf HandleMouseUp
    End Sub
    Friend WithEvents PreviewPanel As System.Windows.Forms.Panel

    Private Structure PreviewPageInfo
        Dim Image As Bitmap
    End Structure

    Private _lastPageIndex As Integer

    ''' <summary>
    ''' The preview of a grid with every toolbar button shown, laid out from its page setup at the first
    ''' page. PrintPreview renders a page; Print sends pages to the printer.
    ''' </summary>
    Friend Sub New(ByVal grid As Grid)
        Me.New()
        _grid = grid
        _printButtonVisible = True
        _pageSetupButtonVisible = True
        _exportButtonVisible = True
        _zoom = 1
        Initialize()
        UpdatePageInfo()
    End Sub

    Friend ReadOnly Property PageCount() As Integer
        Get
            Return _pageCount
        End Get
    End Property

    ''' <summary>
    ''' Takes the page size, margins, repeated rows and columns and report titles from the grid's page
    ''' setup and splits the print range into pages. Lengths are screen pixels at 100% zoom; margins
    ''' are centimetres and paper sizes hundredths of an inch.
    ''' </summary>
    Private Sub Initialize()
        Dim i As Integer
        Dim setup As PageSetup = _grid.PageSetup
        Dim paper As Printing.PaperSize = setup.PaperSize
        Dim perCmX As Single = Rendering.GridHelpers.PixelsPerInchX / 2.54F
        Dim perCmY As Single = Rendering.GridHelpers.PixelsPerInchY / 2.54F

        If paper Is Nothing Then paper = _printerSettings.DefaultPageSettings.PaperSize
        If setup.Landscape Then
            _pageBounds = New Rectangle(0, 0, paper.Height, paper.Width)
        Else
            _pageBounds = New Rectangle(0, 0, paper.Width, paper.Height)
        End If
        _baseZoom = setup.Zoom / 100
        _outerMargin = setup.LeftMargin * perCmX
        _innerMargin = setup.RightMargin * perCmX
        _baseOffset = setup.TopMargin * perCmY
        _bottomMarginBase = setup.BottomMargin * perCmY
        _headerMargin = setup.HeaderMargin * perCmY
        _footerMargin = setup.FooterMargin * perCmY

        ' PrintRows and PrintColumns name the last row and column printed; 0 prints them all.
        _bodyRowLimit = _grid.Rows - 1
        If setup.PrintRows > 0 AndAlso setup.PrintRows < _bodyRowLimit Then _bodyRowLimit = setup.PrintRows
        _bodyColumnLimit = _grid.Cols - 1
        If setup.PrintColumns > 0 AndAlso setup.PrintColumns < _bodyColumnLimit Then _bodyColumnLimit = setup.PrintColumns
        _fixedRowsOnPage = setup.PrintTitleRows
        _fixedColumnsOnPage = setup.PrintTitleColumns
        _trailingRows = setup.PrintBottomTitleRows

        ' Fixed rows and columns print only when asked; the title rows and columns below them repeat
        ' on every page, and so do the trailing rows at the bottom.
        _fixedColumnsWidth = 0
        _fixedRowsHeight = 0
        If setup.PrintFixedColumn Then
            For i = 0 To _grid.FixedCols - 1
                _fixedColumnsWidth = _fixedColumnsWidth + _grid.GetColumnWidth(i)
            Next
        End If
        If setup.PrintFixedRow Then
            For i = 0 To _grid.FixedRows - 1
                _fixedRowsHeight = _fixedRowsHeight + _grid.GetRowHeight(i)
            Next
        End If
        _fixedColumnBase = _fixedColumnsWidth
        For i = _grid.FixedCols To _grid.FixedCols + _fixedColumnsOnPage - 1
            _fixedColumnBase = _fixedColumnBase + _grid.GetColumnWidth(i)
        Next
        _fixedRowBase = _fixedRowsHeight
        For i = _grid.FixedRows To _grid.FixedRows + _fixedRowsOnPage - 1
            _fixedRowBase = _fixedRowBase + _grid.GetRowHeight(i)
        Next
        _repeatedRowsHeight = _fixedRowBase
        For i = _bodyRowLimit - _trailingRows + 1 To _bodyRowLimit
            _repeatedRowsHeight = _repeatedRowsHeight + _grid.GetRowHeight(i)
        Next

        ' The first page holds every report title, later pages only those printed on all pages.
        LayoutReportTitles()
        _firstPageTitleHeight = _totalTitleHeight
        _laterPageTitleHeight = _allPagesTitleHeight
        _firstPagePadding = _firstPageTitleHeight
        _columnSpacingAfter = _fixedColumnBase
        _fixedRowSpacing2 = _repeatedRowsHeight
        ComputePageBreaks(_pageBounds.Width * Rendering.GridHelpers.PixelsPerInchX / 100 - _outerMargin - _innerMargin, _pageBounds.Height * Rendering.GridHelpers.PixelsPerInchY / 100 - _baseOffset - _bottomMarginBase)
        If _currentPage >= _pageCount Then _currentPage = _pageCount - 1
    End Sub

    ''' <summary>
    ''' Shows the current page at the given zoom (1 is 100%). With render set the page is painted again
    ''' and copied into the picture the page box draws; otherwise only the page box is resized.
    ''' </summary>
    Friend Sub PrintPreview(ByVal zoom As Single, ByVal render As Boolean)
        _zoom = zoom
        _previewZoom = zoom
        If render Then
            _pageIndex = _currentPage
            RenderPage()
            DisposePages()
            ReDim _pages(0)
            _pages(0).Image = New Bitmap(_pageWidth, _pageHeight, Imaging.PixelFormat.Format32bppRgb)
            Dim bits As Imaging.BitmapData = _pages(0).Image.LockBits(New Rectangle(0, 0, _pageWidth, _pageHeight), Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppRgb)
            Dim header As NativeInterop.NativeMethods.BitmapInfoHeader
            header.Size = 40
            header.Width = _pageWidth
            header.Height = -_pageHeight
            header.Planes = 1
            header.BitCount = 32
            ' The page bitmap is selected out of its DC while its top-down 32-bit rows are read, then
            ' back in for the 1:1 copy in HandlePaintPreview.
            Dim hBitmap As Integer = NativeInterop.NativeMethods.SelectObject(_printDeviceContext, _printHandleOut)
            NativeInterop.NativeMethods.GetDIBits(New IntPtr(_printDeviceContext), New IntPtr(hBitmap), 0, _pageHeight, bits.Scan0, header, 0)
            NativeInterop.NativeMethods.SelectObject(_printDeviceContext, hBitmap)
            _pages(0).Image.UnlockBits(bits)
        End If
        PreviewBox.Size = New Size(CInt(_pageWidth * zoom), CInt(_pageHeight * zoom))
        LayoutControls(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Prints the pages fromPage to toPage (1-based) through PrintDocument1. Pages always go out in
    ''' ascending order: HandlePrintPage only moves forward.
    ''' </summary>
    Friend Sub Print(ByVal fromPage As Integer, ByVal toPage As Integer, ByVal reversed As Boolean, ByVal collated As Boolean)
        _pageIndex = fromPage - 1
        _lastPageIndex = toPage - 1
        If Len(_grid.PageSetup.PrinterName) > 0 Then _printerSettings.PrinterName = _grid.PageSetup.PrinterName
        _printerSettings.Collate = collated
        PrintDocument1.PrinterSettings = _printerSettings
        PrintDocument1.DocumentName = _grid.PageSetup.DocumentName
        PrintDocument1.DefaultPageSettings.Landscape = _grid.PageSetup.Landscape
        If _grid.PageSetup.PaperSize IsNot Nothing Then PrintDocument1.DefaultPageSettings.PaperSize = _grid.PageSetup.PaperSize
        PrintDocument1.Print()
    End Sub

    ' The page box shows "page, separator, page count"; the arrow buttons grey out at either end.
    Private Sub UpdatePageInfo()
        PageTextBox.Text = (_currentPage + 1) & StringTable.GetString(8048) & _pageCount
        PreviousPageButton.SetEnabled(_currentPage > 0)
        NextPageButton.SetEnabled(_currentPage < _pageCount - 1)
    End Sub

    Private Sub ResetPageBox()
        UpdatePageInfo()
        FocusTextBox.Focus()
    End Sub

    ''' <summary>
    ''' &amp;D is today's date, &amp;P the page number counted from PageSetup.FirstPageNumber and
    ''' &amp;N the number of pages.
    ''' </summary>
    Private Function PrnPrvConvertAmpersands(ByVal text As String) As String
        Return Replace(Replace(Replace(text, "&D", FormatDateTime(Now, DateFormat.ShortDate)), "&P", CStr(_pageIndex + _grid.PageSetup.FirstPageNumber)), "&N", CStr(_pageCount))
    End Function

    ''' <summary>
    ''' Paints the report titles in the band LayoutReportTitles kept between the top margin and the
    ''' table: all of them on the first page, those printed on all pages after it. A title aligns within
    ''' the margins or over the table (AlignTo); a text split by "|" puts its parts left, centre and right.
    ''' </summary>
    Private Sub PaintBorders(ByVal hDC As Integer)
        Dim i, j, alignIndex, hFont, hOld, hColor As Integer
        Dim titleRect As NativeInterop.NativeMethods.Rect
        Dim parts() As String
        Dim picture As Bitmap
        Dim x As Integer = Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetX)
        Dim y As Single = _pageTopOffset - Rendering.GridHelpers.ChooseInt(_pageIndex = 0, _firstPageTitleHeight, _laterPageTitleHeight) * _scaleY - Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetY)

        For i = 1 To _grid.ReportTitles.Count
            With _grid.ReportTitles.Item(i)
                If _pageIndex = 0 OrElse .PrintOnAllPages Then
                    If .AlignTo = AlignToEnum.Grid Then
                        titleRect.Left = _leftMargin - x
                        If _grid.PageSetup.CenterHorizontally Then titleRect.Left = titleRect.Left + Math.Max(0, (_pageWidth - (_contentWidth + _leftMargin + _rightMargin)) \ 2)
                        titleRect.Right = titleRect.Left + _contentWidth
                    Else
                        titleRect.Left = _leftMargin - x
                        titleRect.Right = _pageWidth - _rightMargin - x
                    End If
                    titleRect.Top = y
                    titleRect.Bottom = y + .GetPrintHeight() * _scaleY
                    ' Left 0, Right 1 and Center 2 become the DrawText alignments 0, 2 and 1.
                    alignIndex = CInt(.Align) * 2 Mod 3

                    If Len(.ImageKey) = 0 Then
                        hFont = Rendering.GridHelpers.CreateFont(0 - Rendering.GridHelpers.ScaleValue(.Font.Size * _baseZoom, NativeInterop.NativeMethods.GetDeviceCaps(hDC, 90), 72.0F), 0, 0, 0, Rendering.GridHelpers.ChooseInt(.Font.Bold, 700, 400), -CInt(.Font.Italic), -CInt(.Font.Underline), -CInt(.Font.Strikeout), 1, 0, 0, Rendering.GridHelpers.ChooseInt(_firstPass, 0, 3), 48, .Font.Name)
                        hOld = NativeInterop.NativeMethods.SelectObject(hDC, hFont)
                        hColor = NativeInterop.NativeMethods.SetTextColor(hDC, ToPrintColor(.Color, ColorMode.ForeColor))
                        parts = Split(PrnPrvConvertAmpersands(.Text), "|")
                        For j = 0 To UBound(parts)
                            Rendering.GridHelpers.DrawAlignedText(hDC, parts(j), titleRect, 2080 Or Rendering.GridHelpers.ChooseInt(UBound(parts) = 0, alignIndex, Math.Min(j, 2)))
                        Next
                        NativeInterop.NativeMethods.SetTextColor(hDC, hColor)
                        NativeInterop.NativeMethods.SelectObject(hDC, hOld)
                        NativeInterop.NativeMethods.DeleteObject(hFont)
                    Else
                        picture = _grid.Images.Item(.ImageKey).Picture
                        If picture IsNot Nothing Then
                            Rendering.GridHelpers.DrawBitmapStretched(hDC, titleRect.Left + (titleRect.Right - titleRect.Left - picture.Width * _scaleX) * alignIndex / 2, titleRect.Top, picture.Width * _scaleX, picture.Height * _scaleY, picture, 0, 0, picture.Width, picture.Height, &HCC0020L)
                        End If
                    End If
                    y = titleRect.Bottom
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Like PaintHeader, but the text stands on the footer margin, one line high.
    ''' </summary>
    Private Sub PrintFooterText(ByVal hDC As Integer, ByVal sText As String, ByVal sFont As Font, ByVal sAlignIndex As Integer)
        If Len(Trim(sText)) = 0 Then Exit Sub
        Dim displRect As NativeInterop.NativeMethods.Rect
        Dim x As Integer = Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetX)
        Dim y As Integer = Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetY)
        Dim hFont As Integer = Rendering.GridHelpers.CreateFont(0 - Rendering.GridHelpers.ScaleValue(sFont.Size * _baseZoom, NativeInterop.NativeMethods.GetDeviceCaps(hDC, 90), 72.0F), 0, 0, 0, Rendering.GridHelpers.ChooseInt(sFont.Bold, 700, 400), -CInt(sFont.Italic), -CInt(sFont.Underline), -CInt(sFont.Strikeout), 1, 0, 0, Rendering.GridHelpers.ChooseInt(_firstPass, 0, 3), 48, sFont.Name)
        Dim hOld As Integer = NativeInterop.NativeMethods.SelectObject(hDC, hFont)

        ' The margin is scaled without the zoom, as margins keep their true size. 2088 is
        ' DT_SINGLELINE, DT_NOPREFIX and DT_BOTTOM.
        NativeInterop.NativeMethods.SetRect(displRect, _leftMargin - x, 0, _pageWidth - _rightMargin - x, _pageHeight - CInt(_footerMargin * _scaleY / _baseZoom) - y)
        Rendering.GridHelpers.DrawAlignedText(hDC, PrnPrvConvertAmpersands(sText), displRect, 2088 Or sAlignIndex)
        NativeInterop.NativeMethods.SelectObject(hDC, hOld)
        NativeInterop.NativeMethods.DeleteObject(hFont)
    End Sub

    ' The header line runs along the top margin, the footer line along the bottom margin.
    Private Sub PrintHeaderLine(ByVal hDC As Integer)
        DrawPageLine(hDC, _grid.PageSetup.HeaderLineStyle, CInt(_baseOffset * _scaleY / _baseZoom))
    End Sub

    Private Sub PrintFooterLine(ByVal hDC As Integer)
        DrawPageLine(hDC, _grid.PageSetup.FooterLineStyle, _pageHeight - _bottomMargin)
    End Sub

    ' Thin is one screen pixel wide and Thick two, at the page scale; Dot is a dotted pen (style 2).
    Private Sub DrawPageLine(ByVal hDC As Integer, ByVal style As LineStyleEnum, ByVal y As Integer)
        If style = LineStyleEnum.None Then Exit Sub
        Dim x As Integer = Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetX)
        y = y - Rendering.GridHelpers.ChooseInt(_firstPass, 0, _physicalOffsetY)
        Rendering.GridHelpers.DrawLine(hDC, _leftMargin - x, y, _pageWidth - _rightMargin - x, y, _borderColor, Rendering.GridHelpers.ChooseInt(style = LineStyleEnum.Dot, 1, Math.Max(1, CInt(_scaleY / _baseZoom)) * style), Rendering.GridHelpers.ChooseInt(style = LineStyleEnum.Dot, 2, 0), True)
    End Sub
End Class
End Namespace
