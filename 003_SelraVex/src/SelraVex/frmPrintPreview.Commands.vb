' Lays out, navigates and drives a print preview form for a Grid, and runs its toolbar commands.
' HandleFormLoad sizes the toolbar for the screen DPI, loads button icons and cursors, places the
' visible buttons and restores or maximizes the window. LayoutControls centres the page image
' (PreviewBox) when it fits and otherwise sets up scroll bars. Page keys, scroll events and
' LayoutControls share one mapping: a scroll value v puts the page edge at the top or left offset
' plus 20 minus v*5, so one scroll unit is 5 pixels. The page commands change _currentPage and
' then call UpdatePageInfo and PrintPreview in that order.
Imports System.IO

Namespace SelraVex
Partial Public Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    Private _grid As Grid
    Private _normalCursor As Cursor
    Private _dragCursor As Cursor
    ''' <summary>
    ''' Number of preview pages. _currentPage is zero-based and the navigation code keeps it in 0 to
    ''' _pageCount - 1.
    ''' </summary>
    Private _pageCount As Integer
    Private _currentPage As Integer
    ''' <summary>
    ''' Window bounds to restore on load. All four being zero means no bounds were saved, and
    ''' HandleFormLoad then maximizes the window instead.
    ''' </summary>
    Private _savedLeft As Integer
    Private _savedTop As Integer
    Private _savedWidth As Integer
    Private _savedHeight As Integer
    Private _isReady As Boolean
    ''' <summary>
    ''' Set before load to choose which of the three leading toolbar buttons are shown; hidden ones
    ''' take no toolbar space.
    ''' </summary>
    Private _printButtonVisible As Boolean
    Private _pageSetupButtonVisible As Boolean
    Private _exportButtonVisible As Boolean
    ''' <summary>
    ''' Passed unchanged to Print by OnPrintClicked.
    ''' </summary>
    Private _printCollated As Boolean
    Private _printReversed As Boolean
    ''' <summary>
    ''' Preview scale, where 1 is 100 percent. It is passed back into PrintPreview whenever the page
    ''' changes.
    ''' </summary>
    Private _zoom As Single

#Region "Form Events"
    ''' <summary>
    ''' Escape closes the form. Page Up and Page Down scroll by one view height inside the current
    ''' page. At the page's edge, or when there is no vertical scrolling, they move to the
    ''' neighbouring page instead.
    ''' </summary>
    Private Sub HandlePageKeys(ByVal sender As Object, ByVal e As KeyEventArgs)

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
            Case System.Windows.Forms.Keys.Prior
                ' Visible height of the page area: the panel minus the strip above the page and
                ' the horizontal scroll bar.
                Dim viewHeight As Integer = PreviewPanel.Height - PictureBox1.Height - PreviewHScroll.Height

                Dim topGap As Integer = PreviewBox.Top - PictureBox1.Height
                ' A gap of 1 to 20 pixels above the page means it is scrolled fully up. Changing
                ' page also happens whenever vertical scrolling is off, because then the whole
                ' page is already in view.
                If (_currentPage > 0 AndAlso topGap > 0 AndAlso topGap <= 20) OrElse Not (PreviewVScroll.Enabled) Then
                    If _currentPage > 0 Then
                        _currentPage = _currentPage - 1
                        UpdatePageInfo()
                        PrintPreview(_zoom, True)
                        ' The 40 allows a 20 pixel margin above and below. Dividing with / gives a
                        ' Double, and assigning it to an Integer rounds it rather than truncating.
                        If viewHeight - 40 >= PreviewBox.Height Then
                            PreviewBox.Top = (viewHeight - PreviewBox.Height) / 2 + PictureBox1.Height
                        Else
                            ' The previous page opens scrolled to its bottom so reading continues
                            ' upward. For a 500 pixel view and a 1000 pixel page, LayoutControls
                            ' gives LargeChange 108 and Maximum 215. The reachable value is then
                            ' 108, so Top is the offset minus 520 and the page ends 20 pixels
                            ' above the horizontal bar.
                            PreviewBox.Top = PictureBox1.Height + 20 - (PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) * 5
                        End If
                        PreviewBox.Invalidate()
                        ' Inverts the Top mapping to keep the scroll bar in step with the page. A
                        ' centred page gives a negative value, which the guard skips.
                        Dim scrollValue As Integer = (PictureBox1.Height + 20 - PreviewBox.Top) / 5
                        If PreviewVScroll.Enabled AndAlso scrollValue >= 0 Then PreviewVScroll.Value = scrollValue
                    End If
                Else
                    Dim p As Point = PreviewBox.Location
                    If viewHeight - 40 >= PreviewBox.Height Then
                        p.Y = (viewHeight - PreviewBox.Height) / 2 + PictureBox1.Height
                    Else

                        ' Page Up moves the page down by one view, then clamps it so the top
                        ' margin never grows beyond 20 pixels.
                        p.Y += viewHeight
                        If p.Y > PictureBox1.Height + 20 Then p.Y = PictureBox1.Height + 20
                    End If

                    ' Repaints and resyncs only if the position really changed, so repeated Page
                    ' Up at the top does nothing.
                    If Not PreviewBox.Location.Equals(p) Then
                        PreviewBox.Location = p
                        PreviewBox.Invalidate()
                        Dim scrollValue As Integer = (PictureBox1.Height + 20 - PreviewBox.Top) / 5
                        If PreviewVScroll.Enabled AndAlso scrollValue >= 0 Then PreviewVScroll.Value = scrollValue
                    End If
                End If

            Case System.Windows.Forms.Keys.Next
                Dim viewHeight As Integer = PreviewPanel.Height - PictureBox1.Height - PreviewHScroll.Height
                ' bottomGap is the gap between the page bottom and the horizontal bar. A value from 1 to
                ' 20 means the page is scrolled fully down.
                Dim bottomGap As Integer = PreviewPanel.Height - PreviewHScroll.Height - (PreviewBox.Top + PreviewBox.Height)
                ' Mirrors the Page Up case: at the bottom edge it moves forward, except from the
                ' last page.
                If (_currentPage < _pageCount - 1 AndAlso bottomGap > 0 AndAlso bottomGap <= 20) OrElse Not (PreviewVScroll.Enabled) Then
                    If _currentPage < _pageCount - 1 Then
                        _currentPage = _currentPage + 1
                        UpdatePageInfo()
                        PrintPreview(_zoom, True)
                        If viewHeight - 40 >= PreviewBox.Height Then
                            PreviewBox.Top = (viewHeight - PreviewBox.Height) / 2 + PictureBox1.Height
                        Else
                            ' The next page opens at its top, with the normal 20 pixel margin.
                            PreviewBox.Top = PictureBox1.Height + 20
                        End If
                        PreviewBox.Invalidate()
                        Dim scrollValue As Integer = (PictureBox1.Height + 20 - PreviewBox.Top) / 5
                        If PreviewVScroll.Enabled AndAlso scrollValue >= 0 Then PreviewVScroll.Value = scrollValue
                    End If
                Else
                    Dim p As Point = PreviewBox.Location
                    If viewHeight - 40 >= PreviewBox.Height Then
                        p.Y = (viewHeight - PreviewBox.Height) / 2 + PictureBox1.Height
                    Else

                        ' Page Down moves the page up by one view. The clamp stops it at the
                        ' bottom position, where the last scroll value is Maximum - LargeChange +
                        ' 1.
                        p.Y -= viewHeight
                        If p.Y < PictureBox1.Height + 20 - (PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) * 5 Then p.Y = PictureBox1.Height + 20 - (PreviewVScroll.Maximum - PreviewVScroll.LargeChange + 1) * 5
                    End If

                    If Not PreviewBox.Location.Equals(p) Then
                        PreviewBox.Location = p
                        PreviewBox.Invalidate()
                        Dim scrollValue As Integer = (PictureBox1.Height + 20 - PreviewBox.Top) / 5
                        If PreviewVScroll.Enabled AndAlso scrollValue >= 0 Then PreviewVScroll.Value = scrollValue
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Resizes the panels and scroll bars to the client area, then either centres the page in each
    ''' direction or sets up that scroll bar. With On Error Resume Next, a failing step is skipped
    ''' and the rest of the layout still runs.
    ''' </summary>
    Private Sub LayoutControls(ByVal sender As Object, ByVal e As EventArgs)

        On Error Resume Next

        With ToolbarPanel
            .Width = ClientSize.Width - 3
        End With
        With PreviewPanel
            .Width = ClientSize.Width - 2
            .Height = ClientSize.Height - PreviewPanel.Top - 1
        End With

        ' The vertical bar sits on the panel's right edge and stops above the horizontal bar. The
        ' corner box and focus box then fill the square where the two bars meet.
        PreviewVScroll.SetBounds(PreviewPanel.ClientSize.Width - PreviewVScroll.Width, PreviewVScroll.Top, PreviewVScroll.Width, PreviewPanel.ClientSize.Height - PreviewHScroll.Height)
        PreviewHScroll.SetBounds(0, PreviewPanel.ClientSize.Height - PreviewHScroll.Height, PreviewPanel.ClientSize.Width - PreviewVScroll.Width, PreviewHScroll.Height)

        PictureBox1.Width = PreviewPanel.ClientSize.Width
        PictureBox2.Height = PreviewPanel.ClientSize.Height

        CornerBox.SetBounds(PreviewVScroll.Left, PreviewHScroll.Top, PreviewVScroll.Width, PreviewHScroll.Height)
        FocusTextBox.SetBounds(PreviewVScroll.Left, PreviewHScroll.Top, PreviewVScroll.Width, PreviewHScroll.Height)

        'fit the image in if possible
        Dim width As Integer = PreviewPanel.Width - PictureBox2.Width - PreviewVScroll.Width
        Dim height As Integer = PreviewPanel.Height - PictureBox1.Height - PreviewHScroll.Height
        Dim largeChange As Integer
        ' Horizontally, a page that fits with 20 pixels spare on each side is centred and the bar
        ' is disabled.
        If width - 40 >= PreviewBox.Width Then
            PreviewHScroll.Enabled = False
            PreviewBox.Left = (width - PreviewBox.Width) / 2 + PictureBox2.Width
        Else
            PreviewHScroll.Enabled = True
            ' LargeChange is the view width plus the margins in 5 pixel units, with a floor of 1
            ' so a tiny window still gives a valid scroll bar.
            largeChange = (width + 40) / 5
            If largeChange < 1 Then largeChange = 1
            ' Maximum includes largeChange - 1 so that the reachable value Maximum - LargeChange + 1 equals
            ' the overflow in 5-pixel units. For a 600 px view and an 800 px page, largeChange = 128 and
            ' Maximum = 48 + 127 = 175; at the reachable 48 the page moves 240 px left, leaving a
            ' 20 px margin at its right edge.
            PreviewHScroll.Maximum = ((PreviewBox.Width - width + 40) / 5) + largeChange - 1
            PreviewHScroll.LargeChange = largeChange
            ' Re-applies the current scroll value so the page keeps its place after a resize.
            PreviewBox.Left = PictureBox2.Width + 20 - PreviewHScroll.Value * 5
            If PreviewBox.Left < PictureBox2.Width + 20 - PreviewHScroll.Maximum * 5 Then PreviewBox.Left = PictureBox2.Width + 20 - PreviewHScroll.Maximum * 5
        End If
        ' Same scheme for height, except that a page exactly 40 pixels shorter than the view still
        ' scrolls, because this test uses > where the width test uses >=.
        If height - 40 > PreviewBox.Height Then
            PreviewVScroll.Enabled = False
            PreviewBox.Top = (height - PreviewBox.Height) / 2 + PictureBox1.Height
        Else
            PreviewVScroll.Enabled = True
            largeChange = (height + 40) / 5
            If largeChange < 1 Then largeChange = 1
            PreviewVScroll.Maximum = ((PreviewBox.Height - height + 40) / 5) + largeChange - 1
            PreviewVScroll.LargeChange = largeChange
            PreviewBox.Top = PictureBox1.Height + 20 - PreviewVScroll.Value * 5
            If PreviewBox.Top < PictureBox1.Height + 20 - PreviewVScroll.Maximum * 5 Then PreviewBox.Top = PictureBox1.Height + 20 - PreviewVScroll.Maximum * 5
        End If
        PreviewHScroll.Refresh()
        PreviewVScroll.Refresh()
        PreviewBox.Invalidate()

        ' Lets pending messages, such as the scroll bar refreshes above, be handled before the
        ' whole form is invalidated.
        Application.DoEvents()
        Invalidate()

    End Sub

    Private Sub OnVerticalScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        PreviewBox.Top = PictureBox1.Height + 20 - e.NewValue * 5
        PreviewBox.Invalidate()
    End Sub

    Private Sub OnHorizontalScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        PreviewBox.Left = PictureBox2.Width + 20 - e.NewValue * 5
        PreviewBox.Invalidate()
    End Sub

    ''' <summary>
    ''' Builds the toolbar once when the form loads. It must run before layout-dependent commands,
    ''' because it sets _isReady and applies the window bounds that trigger layout.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As EventArgs)

        ' Scales the 30 pixel toolbar by the screen DPI; at 144 DPI it becomes 45 pixels.
        ToolbarPanel.Height = 30 * Rendering.GridHelpers.PixelsPerInchY / 96

        PreviewPanel.Top = ToolbarPanel.Top + ToolbarPanel.Height + 1

        ' Subtracting twice the top offset centres the buttons vertically in the toolbar.
        PrintButton.Height = ToolbarPanel.ClientSize.Height - PrintButton.Top * 2
        PageSetupButton.Height = PrintButton.Height
        PreviousPageButton.Height = PrintButton.Height
        NextPageButton.Height = PrintButton.Height
        CloseButton.Height = PrintButton.Height
        ExportButton.Height = PrintButton.Height
        Label1.Height = ToolbarPanel.ClientSize.Height - Label1.Top * 2
        Label2.Height = ToolbarPanel.ClientSize.Height - Label2.Top * 2
        Label3.Height = ToolbarPanel.ClientSize.Height - Label3.Top * 2
        ZoomComboBox.Width = 72
        PageTextBox.Width = 72

        PrintButton.Text = Rendering.GridHelpers.PrintStrings(21)
        Dim stream As Stream
        Try
            ' A missing resource returns Nothing and leaves the button's icon as it was. Any
            ' exception while building the icon is swallowed, so the button simply keeps its text.
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7488))
            If Not stream Is Nothing Then
                PrintButton.SetNormalIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        PrintButton.Refresh()
        PrintButton.AdjustWidth()

        PageSetupButton.Text = Rendering.GridHelpers.PrintStrings(22)
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7528))
            If Not stream Is Nothing Then
                PageSetupButton.SetNormalIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        PageSetupButton.Refresh()
        PageSetupButton.AdjustWidth()

        ExportButton.Text = Rendering.GridHelpers.PrintStrings(23)
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7576))
            If Not stream Is Nothing Then
                ExportButton.SetNormalIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        ExportButton.Refresh()
        ExportButton.AdjustWidth()

        ' The paging buttons show icons only. They get both a normal and a disabled image.
        PreviousPageButton.Text = ""
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7618))
            If Not stream Is Nothing Then
                PreviousPageButton.SetNormalIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7664))
            If Not stream Is Nothing Then
                PreviousPageButton.SetDisabledIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        PreviousPageButton.Refresh()
        PreviousPageButton.AdjustWidth()

        NextPageButton.Text = ""
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7714))
            If Not stream Is Nothing Then
                NextPageButton.SetNormalIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7752))
            If Not stream Is Nothing Then
                NextPageButton.SetDisabledIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        NextPageButton.Refresh()
        NextPageButton.AdjustWidth()

        CloseButton.Text = Rendering.GridHelpers.PrintStrings(24)
        CloseButton.SetNormalIcon(Nothing)
        CloseButton.Refresh()
        CloseButton.AdjustWidth()

        ' x advances left to right past each visible button, so hidden buttons leave no gap.
        ' Example: PrintButton at 2 and 60 wide, page setup 80 wide, export hidden gives x = 142;
        ' Label1 goes to 146 and the zoom box to 151.
        Dim x As Integer
        If _printButtonVisible Then
            x = PrintButton.Left + PrintButton.Width
        Else
            x = PrintButton.Left
            PrintButton.Visible = False
        End If

        If _pageSetupButtonVisible Then
            PageSetupButton.Left = x
            x = x + PageSetupButton.Width
        Else
            PageSetupButton.Visible = False
        End If

        If _exportButtonVisible Then
            ExportButton.Left = x
            x = x + ExportButton.Width
        Else
            ExportButton.Visible = False
        End If

        If _printButtonVisible OrElse _pageSetupButtonVisible OrElse _exportButtonVisible Then
            x = x + 4
            Label1.Left = x
            x = x + 5
        Else
            ' With none of the three buttons shown, the separator label is hidden and the zoom box
            ' starts 2 pixels right of where PrintButton would be.
            Label1.Visible = False
            x = x + 2
        End If

        ZoomComboBox.Left = x
        Label2.Left = ZoomComboBox.Left + ZoomComboBox.Width + 4
        PreviousPageButton.Left = Label2.Left + 5
        NextPageButton.Left = PreviousPageButton.Left + PreviousPageButton.Width
        PageTextBox.Left = NextPageButton.Left + NextPageButton.Width + 4
        Label3.Left = PageTextBox.Left + PageTextBox.Width + 4
        CloseButton.Left = Label3.Left + 5

        ZoomComboBox.Top = (ToolbarPanel.ClientSize.Height - ZoomComboBox.Height) / 2
        PageTextBox.Top = (ToolbarPanel.ClientSize.Height - PageTextBox.Height) / 2

        ZoomComboBox.Items.Add(StringTable.GetString(7794))
        ZoomComboBox.Items.Add(StringTable.GetString(7804))
        ZoomComboBox.Items.Add(StringTable.GetString(7814))
        ZoomComboBox.Items.Add(StringTable.GetString(7824))
        ZoomComboBox.Items.Add(StringTable.GetString(7834))
        ZoomComboBox.Items.Add(StringTable.GetString(7846))
        ZoomComboBox.Items.Add(StringTable.GetString(7858))

        ' Sets the text from _zoom; a _zoom of 0.85 gives 85. If that text matches no preset,
        ' SelectedIndex stays -1, so a custom entry is appended and selected.
        ZoomComboBox.Text = CInt(_zoom * 100) & StringTable.GetString(7870)
        If ZoomComboBox.SelectedIndex = -1 Then
            ZoomComboBox.Items.Add(CInt(_zoom * 100) & StringTable.GetString(7876))
            ZoomComboBox.SelectedIndex = ZoomComboBox.Items.Count - 1
        End If
        ' If the resource is missing, the cursor field is left unchanged. Only an exception falls
        ' back to the arrow cursor.
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7882))
            If Not stream Is Nothing Then
                _normalCursor = New Cursor(stream)
                stream.Close()
            End If
        Catch ex As Exception
            _normalCursor = Cursors.Arrow
        End Try
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7926))
            If Not stream Is Nothing Then
                _dragCursor = New Cursor(stream)
                stream.Close()
            End If
        Catch ex As Exception
            _dragCursor = Cursors.Arrow
        End Try

        PreviewBox.Cursor = _normalCursor
        stream = Nothing
        ' Set only after the combo box is filled, so ApplyZoomFromText does nothing for any calls
        ' made during the steps above.
        _isReady = True
        If _savedLeft = 0 AndAlso _savedTop = 0 AndAlso _savedWidth = 0 AndAlso _savedHeight = 0 Then
            Dim currentScreen As Screen = Screen.FromControl(Me)
            ' Fills the working area of the screen the form is on before maximizing, so the
            ' restored size is full-screen too.
            Bounds = currentScreen.WorkingArea
            WindowState = FormWindowState.Maximized

        Else
            SetBounds(_savedLeft, _savedTop, _savedWidth, _savedHeight)
        End If

    End Sub

    ''' <summary>
    ''' Reads the zoom percentage from the combo box text and renders at that scale, starting from
    ''' the top-left of the page. Val reads the leading number, so 150 becomes 1.5.
    ''' </summary>
    Private Sub ApplyZoomFromText(ByVal sender As Object, ByVal e As EventArgs)
        If _isReady Then
            PreviewHScroll.Value = 0
            PreviewVScroll.Value = 0
            Dim zoom As Single = Val(Replace(ZoomComboBox.Text, StringTable.GetString(7970), "")) / 100
            PrintPreview(zoom, False)
            PreviewBox.Focus()
        End If
    End Sub

    Private Sub OnPrintClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Print takes one-based page numbers, so 1 to _pageCount prints the whole document. The
        ' preview is redrawn afterwards at the current zoom.
        Me.Print(1, _pageCount, _printReversed, _printCollated)
        PrintPreview(_zoom, True)
    End Sub

    Private Sub ShowPageSetup(ByVal sender As Object, ByVal e As EventArgs)
        ' Only an OK result rebuilds the preview. The old pages are released before Initialize
        ' runs, and the page info and image are refreshed afterwards.
        If _grid.ShowPageSetupDialog() = DialogResult.OK Then
            DisposePages()
            Initialize()
            UpdatePageInfo()
            PrintPreview(_zoom, True)
        End If
    End Sub

    Private Sub ExportDocument(ByVal sender As Object, ByVal e As EventArgs)
        Dim saveFileDialog1 As SaveFileDialog = New SaveFileDialog()
        saveFileDialog1.Title = Rendering.GridHelpers.PrintStrings(27)
        saveFileDialog1.Filter = Rendering.GridHelpers.PrintStrings(33)
        saveFileDialog1.FileName = ""

        Dim fName As String
        ' The dialog is disposed on both paths before any file is written. Cancel returns without
        ' exporting.
        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            fName = saveFileDialog1.FileName
            saveFileDialog1.Dispose()
            saveFileDialog1 = Nothing
        Else
            saveFileDialog1.Dispose()
            saveFileDialog1 = Nothing
            Return
        End If

        ' The last four characters of the chosen name, lowercased, select the exporter. A name
        ' that matches none of the listed endings writes nothing.
        Dim ext As String = LCase(Strings.Right(fName, 4))
        If ext = StringTable.GetString(7976) Then
            _grid.SaveFile(fName)
        ElseIf ext = StringTable.GetString(7988) Then
            ' The Excel export takes its fixed row and fixed column settings from the grid's page
            ' setup; the CSV export passes False for both of its flags.
            _grid.ExportToExcel(fName, _grid.PageSetup.PrintFixedRow, _grid.PageSetup.PrintFixedColumn)
        ElseIf ext = StringTable.GetString(8000) Then
            _grid.ExportToCSV(fName, False, False)
        ElseIf ext = StringTable.GetString(8012) Then
            _grid.ExportToPDF(fName)
        ElseIf ext = StringTable.GetString(8024) Then
            _grid.ExportToXML(fName)
        ElseIf ext = StringTable.GetString(8036) Then
            _grid.ExportToHTML(fName)
        End If

    End Sub

    Private Sub ShowPreviousPage(ByVal sender As Object, ByVal e As EventArgs)
        ' The guard keeps the zero-based page index from going below the first page.
        If _currentPage = 0 Then Return
        _currentPage = _currentPage - 1
        UpdatePageInfo()
        PrintPreview(_zoom, True)
    End Sub

    Private Sub ShowNextPage(ByVal sender As Object, ByVal e As EventArgs)
        ' Stops at the last page, index _pageCount - 1.
        If _currentPage = _pageCount - 1 Then Return
        _currentPage = _currentPage + 1
        UpdatePageInfo()
        PrintPreview(_zoom, True)
    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refreshes only the page information and leaves the rendered image as it is.
    ''' </summary>
    Private Sub RefreshPreview(ByVal sender As Object, ByVal e As EventArgs)
        UpdatePageInfo()
    End Sub

#End Region

End Class
End Namespace
