' Sets up a print preview form and prints a grid page by page through PrintDocument1. On each
' PrintPage event, HandlePrintPage reads the printer's resolution and offsets from its device
' context. It then converts the screen-based margins, title heights and fixed-area sizes into
' printer pixels scaled by the zoom, paints the page, and passes the same page to the grid's own
' PrintPage handlers before releasing the context. _pageIndex carries the page position from one
' event to the next and advances until it reaches _lastPageIndex, and EndPrint clears _firstPass
' when a run ends.
Imports System.Drawing.Printing

Namespace SelraVex
Partial Public Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    Friend WithEvents PreviewHScroll As System.Windows.Forms.HScrollBar
    Friend WithEvents PreviewVScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents CornerBox As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents FocusTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents ToolbarPanel As System.Windows.Forms.Panel
    Friend WithEvents PageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ZoomComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PrintButton As PictureButtons.PictureButton
    Friend WithEvents CloseButton As PictureButtons.PictureButton
    Friend WithEvents NextPageButton As PictureButtons.PictureButton
    Friend WithEvents PreviousPageButton As PictureButtons.PictureButton
    Friend WithEvents PageSetupButton As PictureButtons.PictureButton
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ExportButton As PictureButtons.PictureButton

    Dim _physicalOffsetX As Single
    Dim _physicalOffsetY As Single
    ''' <summary>
    ''' These are recomputed on every page, and from the zoom step onward they also include
    ''' _baseZoom.
    ''' </summary>
    Dim _scaleX As Single
    Dim _scaleY As Single
    Dim _leftMargin As Integer
    Dim _rightMargin As Integer
    Dim _bottomMargin As Integer
    Dim _footerMarginPx As Integer
    Dim _headerMarginPx As Integer
    Dim _fixedColumnSpacing As Integer
    Dim _fixedRowSpacing As Integer
    Dim _columnSpacingAfter As Integer
    Dim _rowSpacingAfter As Integer
    Dim _fixedRowSpacing2 As Integer
    ''' <summary>
    ''' Page size in printer pixels, set on each page and readable from elsewhere in the assembly.
    ''' </summary>
    Friend _pageWidth As Integer
    Friend _pageHeight As Integer
    Dim _pageTopOffset As Integer
    Dim _printerSettings As New PrinterSettings
    Dim _printGraphics As Graphics
    Dim _toolTip As ToolTip

    Public Sub New()
        InitializeComponent()

        ' Scroll bar thicknesses come from the system metrics, so the corner box that fills the
        ' gap between the two bars matches both of them.
        PreviewVScroll.Width = NativeInterop.NativeMethods.GetSystemMetrics(2)
        PreviewHScroll.Height = NativeInterop.NativeMethods.GetSystemMetrics(3)

        CornerBox.Width = PreviewVScroll.Width
        CornerBox.Height = PreviewHScroll.Height
        _toolTip = New ToolTip
        ' Tooltip texts come from the shared print string table, at indices 25 to 32, one for each
        ' toolbar control.
        _toolTip.SetToolTip(PrintButton, Rendering.GridHelpers.PrintStrings(25))
        _toolTip.SetToolTip(PageSetupButton, Rendering.GridHelpers.PrintStrings(26))
        _toolTip.SetToolTip(ExportButton, Rendering.GridHelpers.PrintStrings(27))
        _toolTip.SetToolTip(ZoomComboBox, Rendering.GridHelpers.PrintStrings(28))
        _toolTip.SetToolTip(PreviousPageButton, Rendering.GridHelpers.PrintStrings(29))
        _toolTip.SetToolTip(NextPageButton, Rendering.GridHelpers.PrintStrings(30))
        _toolTip.SetToolTip(PageTextBox, Rendering.GridHelpers.PrintStrings(31))
        _toolTip.SetToolTip(CloseButton, Rendering.GridHelpers.PrintStrings(32))
    End Sub

    Private Sub HandlePrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' GDI handles carry 32 significant bits (Mono's GetHdc gives a 64-bit pointer). The Graphics
        ' handed to handlers is a page-sized bitmap's: on Mono FromHdc(hdcPtr) would share e.Graphics.
        Dim hdcPtr As IntPtr = e.Graphics.GetHdc
        ' Shifting left and then arithmetically right by 32 keeps the low 32 bits and sign-extends
        ' them, so CInt cannot overflow; for example, a pointer value of &HFFFF1234 becomes
        ' -60876.
        Dim hdc As Integer = CInt(hdcPtr.ToInt64 << 32 >> 32)
        ' A new bitmap-backed Graphics, sized to the page bounds, is made for each page and
        ' disposed once the handlers are done with it.
        _printGraphics = Graphics.FromImage(New Bitmap(e.PageBounds.Width, e.PageBounds.Height))

        _physicalOffsetX = NativeInterop.NativeMethods.GetDeviceCaps(hdc, 112)        ' PHYSICALOFFSETX
        _physicalOffsetY = NativeInterop.NativeMethods.GetDeviceCaps(hdc, 113)        ' PHYSICALOFFSETY

        Dim dpiX As Integer = NativeInterop.NativeMethods.GetDeviceCaps(hdc, 88)        ' resolution of printer
        Dim dpiY As Integer = NativeInterop.NativeMethods.GetDeviceCaps(hdc, 90)

        ' Example: with dpiX at 600 and PixelsPerInchX at 96, _scaleX is 6.25, so a 10 pixel
        ' margin becomes 62.5, which is stored as 62 because VB rounds half to even when it
        ' converts to Integer.
        _scaleX = dpiX / Rendering.GridHelpers.PixelsPerInchX    ' compute factor for conversion from screen to print resolution
        _scaleY = dpiY / Rendering.GridHelpers.PixelsPerInchY

        ' _pageIndex is zero-based, so the swap happens on odd indices, which are the second,
        ' fourth and later even-numbered printed pages; these get the inner margin on the left.
        If _grid.PageSetup.MirrorMargins AndAlso _pageIndex Mod 2 = 1 Then
            _leftMargin = _innerMargin * _scaleX
            _rightMargin = _outerMargin * _scaleX
        Else
            _leftMargin = _outerMargin * _scaleX
            _rightMargin = _innerMargin * _scaleX
        End If


        ' Only the first page takes the height of all titles. Every later page takes the height
        ' of the titles printed on all pages, whatever its parity.
        If _pageIndex = 0 Then
            ' Only the title height is zoomed. For example, with _baseOffset 20, a title height of
            ' 30, _scaleY 6.25 and zoom 0.5, the result is 125 + 93.75 = 218.75, which is stored
            ' as 219.
            _pageTopOffset = _baseOffset * _scaleY + _firstPageTitleHeight * _scaleY * _baseZoom
        Else
            _pageTopOffset = _baseOffset * _scaleY + _laterPageTitleHeight * _scaleY * _baseZoom
        End If

        ' Margins are converted without the zoom, so they keep their physical size at every zoom
        ' level.
        _bottomMargin = _bottomMarginBase * _scaleY
        _footerMarginPx = _footerMargin * _scaleY
        _headerMarginPx = _headerMargin * _scaleY
        ' Fixed-area sizes and repeated rows are zoomed as well as converted, because they are
        ' drawn along with the grid content.
        _fixedColumnSpacing = _fixedColumnsWidth * _scaleX * _baseZoom
        _fixedRowSpacing = _fixedRowsHeight * _scaleY * _baseZoom
        _columnSpacingAfter = _fixedColumnBase * _scaleX * _baseZoom
        _rowSpacingAfter = _fixedRowBase * _scaleY * _baseZoom
        _fixedRowSpacing2 = _repeatedRowsHeight * _scaleY * _baseZoom

        ' The division implies _pageBounds is measured in hundredths of an inch, and VB's / is
        ' floating-point; for example, 850 / 100 * 600 gives 5100.
        _pageWidth = _pageBounds.Width / 100 * dpiX
        _pageHeight = _pageBounds.Height / 100 * dpiY

        ' The zoom is folded in only after the values above are derived, because those lines
        ' already multiply by _baseZoom; doing this earlier would apply the zoom to them twice.
        _scaleX *= _baseZoom
        _scaleY *= _baseZoom

        ' This runs only after every margin, offset and scale field for the page has been set, and
        ' it receives the 32-bit handle rather than the pointer.
        PaintPage(hdc)

        ' The page number is one-based, and the handlers get the bitmap Graphics and the full
        ' pointer rather than the truncated handle.
        Dim args As New Grid.PrintPageEventArgs(_pageIndex + 1, _printGraphics, hdcPtr, e.PageBounds, _firstPass)

        ' The event is raised while the device context is still held, so handlers can use the
        ' pointer passed in the args.
        _grid.RaisePrintPage(args)

        ' The device context must be released only after PaintPage and the PrintPage handlers are
        ' done with it. e.Graphics cannot be used while it is held.
        e.Graphics.ReleaseHdc(hdcPtr)

        If _printGraphics IsNot Nothing Then
            ' It is disposed on every page because a new one is created at the start of each call.
            _printGraphics.Dispose()
        End If

        ' With _lastPageIndex at 2, indices 0, 1 and 2 print, the third event reports no more
        ' pages, and _pageIndex stays at the last index.
        If _pageIndex < _lastPageIndex Then
            e.HasMorePages = True
            _pageIndex += 1
        Else
            e.HasMorePages = False
        End If
    End Sub

    Private Sub HandleEndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.EndPrint
        ' After a print run ends, later pages pass False for this flag to the grid's handlers
        ' until it is set to True again.
        _firstPass = False
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Draws a one-pixel frame: lines in the background color along the left and top edges and
        ' beside and below the toolbar, and white lines along the right and bottom edges.
        Using backPen As New System.Drawing.Pen(Me.BackColor), whitePen As New System.Drawing.Pen(Color.White)
            e.Graphics.DrawLine(backPen, 0, 0, 0, ClientSize.Height() - 1)
            e.Graphics.DrawLine(backPen, 0, 0, Me.ClientSize.Width() - 1, 0)
            e.Graphics.DrawLine(backPen, 0, Me.ToolbarPanel.Height + 1, ClientSize.Width() - 1, Me.ToolbarPanel.Height + 1)
            e.Graphics.DrawLine(backPen, Me.ToolbarPanel.Width + 1, 0, Me.ToolbarPanel.Width + 1, Me.ToolbarPanel.Height + 1)
            e.Graphics.DrawLine(whitePen, Me.ClientSize.Width() - 1, 0, Me.ClientSize.Width() - 1, ClientSize.Height() - 1)
            e.Graphics.DrawLine(whitePen, 0, Me.ClientSize.Height() - 1, Me.ClientSize.Width() - 1, ClientSize.Height() - 1)
        End Using
    End Sub
End Class
End Namespace
