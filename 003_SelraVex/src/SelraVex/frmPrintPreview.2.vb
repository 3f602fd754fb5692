Imports System.IO

Namespace SelraVex
Partial Public Class frmPrintPreview
    Inherits System.Windows.Forms.Form

    Private _grid As Grid
    Private _normalCursor As Cursor
    Private _dragCursor As Cursor
    Private _pageCount As Integer
    Private _currentPage As Integer
    Private _savedLeft As Integer
    Private _savedTop As Integer
    Private _savedWidth As Integer
    Private _savedHeight As Integer
    Private _isReady As Boolean
    Private _leftPanelVisible As Boolean
    Private _middlePanelVisible As Boolean
    Private _rightPanelVisible As Boolean
    Private _printCollated As Boolean
    Private _printReversed As Boolean
    Private _zoom As Single

#Region "Form Events"
    Private Sub HandlePageKeys(ByVal e As Object, ByVal m As KeyEventArgs)

        Select Case m.KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
            Case System.Windows.Forms.Keys.Prior
                Dim ScrollerH As Integer = GetViewPanel().Height - GetTopRuler().Height - GetHorizontalScrollBar().Height

                Dim lowMargin As Integer = GetPageBox().Top - GetTopRuler().Height
                ' Turn to the previous page only when the page top already sits within 20 px below
                ' the ruler, meaning it is scrolled fully up. If there is no vertical scrolling,
                ' the key turns the page directly.
                If (_currentPage > 0 AndAlso lowMargin > 0 AndAlso lowMargin <= 20) OrElse Not (GetVerticalScrollBar().Enabled) Then
                    If _currentPage > 0 Then
                        _currentPage = _currentPage - 1
                        UpdatePageInfo()
                        PrintPreview(_zoom, True)
                        If ScrollerH - 40 >= GetPageBox().Height Then
                            GetPageBox().Top = (ScrollerH - GetPageBox().Height) / 2 + GetTopRuler().Height
                        Else
                            ' The largest value a WinForms scroll bar can reach by scrolling is
                            ' Maximum - LargeChange + 1, so this places the previous page scrolled
                            ' fully down and shows its bottom, continuing upward from the page
                            ' just left.
                            GetPageBox().Top = GetTopRuler().Height + 20 - (GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1) * 5
                        End If
                        GetPageBox().Invalidate()
                        ' Converts the new position back to a scroll value. A centred page gives a
                        ' negative result, which is outside the bar's range, so it is not
                        ' assigned.
                        Dim valuem As Integer = (GetTopRuler().Height + 20 - GetPageBox().Top) / 5
                        If GetVerticalScrollBar().Enabled AndAlso valuem >= 0 Then GetVerticalScrollBar().Value = valuem
                    End If
                Else
                    Dim p As Point = GetPageBox().Location
                    If ScrollerH - 40 >= GetPageBox().Height Then
                        p.Y = (ScrollerH - GetPageBox().Height) / 2 + GetTopRuler().Height
                    Else

                        ' Scroll up by one visible height, but never past the top position of
                        ' ruler height + 20.
                        p.Y += ScrollerH
                        If p.Y > GetTopRuler().Height + 20 Then p.Y = GetTopRuler().Height + 20
                    End If

                    If Not GetPageBox().Location.Equals(p) Then
                        GetPageBox().Location = p
                        GetPageBox().Invalidate()
                        Dim valuem As Integer = (GetTopRuler().Height + 20 - GetPageBox().Top) / 5
                        If GetVerticalScrollBar().Enabled AndAlso valuem >= 0 Then GetVerticalScrollBar().Value = valuem
                    End If
                End If

            Case System.Windows.Forms.Keys.Next
                Dim ScrollerH As Integer = GetViewPanel().Height - GetTopRuler().Height - GetHorizontalScrollBar().Height
                ' U is the gap between the page bottom and the horizontal bar. A value from 1 to
                ' 20 means the page is scrolled fully down.
                Dim U As Integer = GetViewPanel().Height - GetHorizontalScrollBar().Height - (GetPageBox().Top + GetPageBox().Height)
                If (_currentPage < _pageCount - 1 AndAlso U > 0 AndAlso U <= 20) OrElse Not (GetVerticalScrollBar().Enabled) Then
                    If _currentPage < _pageCount - 1 Then
                        _currentPage = _currentPage + 1
                        UpdatePageInfo()
                        PrintPreview(_zoom, True)
                        If ScrollerH - 40 >= GetPageBox().Height Then
                            GetPageBox().Top = (ScrollerH - GetPageBox().Height) / 2 + GetTopRuler().Height
                        Else
                            ' The next page opens at its top, continuing downward.
                            GetPageBox().Top = GetTopRuler().Height + 20
                        End If
                        GetPageBox().Invalidate()
                        Dim valuem As Integer = (GetTopRuler().Height + 20 - GetPageBox().Top) / 5
                        If GetVerticalScrollBar().Enabled AndAlso valuem >= 0 Then GetVerticalScrollBar().Value = valuem
                    End If
                Else
                    Dim p As Point = GetPageBox().Location
                    If ScrollerH - 40 >= GetPageBox().Height Then
                        p.Y = (ScrollerH - GetPageBox().Height) / 2 + GetTopRuler().Height
                    Else

                        ' Scroll down by one visible height, clamped to the bottom position
                        ' derived from the largest reachable scroll value.
                        p.Y -= ScrollerH
                        If p.Y < GetTopRuler().Height + 20 - (GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1) * 5 Then p.Y = GetTopRuler().Height + 20 - (GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1) * 5
                    End If

                    If Not GetPageBox().Location.Equals(p) Then
                        GetPageBox().Location = p
                        GetPageBox().Invalidate()
                        Dim valuem As Integer = (GetTopRuler().Height + 20 - GetPageBox().Top) / 5
                        If GetVerticalScrollBar().Enabled AndAlso valuem >= 0 Then GetVerticalScrollBar().Value = valuem
                    End If
                End If

        End Select
    End Sub

    Private Sub LayoutControls(ByVal e As Object, ByVal m As EventArgs)

        ' Any statement that throws is skipped and layout carries on with the remaining controls.
        On Error Resume Next

        With GetToolbar()
            .Width = ClientSize.Width - 3
        End With
        With GetViewPanel()
            .Width = ClientSize.Width - 2
            .Height = ClientSize.Height - GetViewPanel().Top - 1
        End With

        GetVerticalScrollBar().SetBounds(GetViewPanel().ClientSize.Width - GetVerticalScrollBar().Width, GetVerticalScrollBar().Top, GetVerticalScrollBar().Width, GetViewPanel().ClientSize.Height - GetHorizontalScrollBar().Height)
        GetHorizontalScrollBar().SetBounds(0, GetViewPanel().ClientSize.Height - GetHorizontalScrollBar().Height, GetViewPanel().ClientSize.Width - GetVerticalScrollBar().Width, GetHorizontalScrollBar().Height)

        GetTopRuler().Width = GetViewPanel().ClientSize.Width
        GetLeftRuler().Height = GetViewPanel().ClientSize.Height

        GetCornerBox().SetBounds(GetVerticalScrollBar().Left, GetHorizontalScrollBar().Top, GetVerticalScrollBar().Width, GetHorizontalScrollBar().Height)
        GetCornerFiller().SetBounds(GetVerticalScrollBar().Left, GetHorizontalScrollBar().Top, GetVerticalScrollBar().Width, GetHorizontalScrollBar().Height)

        'fit the image in if possible
        Dim width As Integer = GetViewPanel().Width - GetLeftRuler().Width - GetVerticalScrollBar().Width
        Dim height As Integer = GetViewPanel().Height - GetTopRuler().Height - GetHorizontalScrollBar().Height
        Dim T As Integer
        ' A page that fits with 20 px on each side is centred and the bar is disabled. Otherwise
        ' the page is positioned from the current scroll value.
        If width - 40 >= GetPageBox().Width Then
            GetHorizontalScrollBar().Enabled = False
            GetPageBox().Left = (width - GetPageBox().Width) / 2 + GetLeftRuler().Width
        Else
            GetHorizontalScrollBar().Enabled = True
            ' One scroll unit is 5 pixels, and LargeChange spans the visible width plus both 20 px
            ' margins.
            T = (width + 40) / 5
            If T < 1 Then T = 1
            ' Maximum includes T - 1 so that the reachable value Maximum - LargeChange + 1 equals
            ' the overflow in 5-pixel units. For a 600 px view and an 800 px page, T = 128 and
            ' Maximum = 48 + 127 = 175; at the reachable 48 the page moves 240 px left, leaving a
            ' 20 px margin at its right edge.
            GetHorizontalScrollBar().Maximum = ((GetPageBox().Width - width + 40) / 5) + T - 1
            GetHorizontalScrollBar().LargeChange = T
            GetPageBox().Left = GetLeftRuler().Width + 20 - GetHorizontalScrollBar().Value * 5
            If GetPageBox().Left < GetLeftRuler().Width + 20 - GetHorizontalScrollBar().Maximum * 5 Then GetPageBox().Left = GetLeftRuler().Width + 20 - GetHorizontalScrollBar().Maximum * 5
        End If
        If height - 40 > GetPageBox().Height Then
            GetVerticalScrollBar().Enabled = False
            GetPageBox().Top = (height - GetPageBox().Height) / 2 + GetTopRuler().Height
        Else
            GetVerticalScrollBar().Enabled = True
            T = (height + 40) / 5
            If T < 1 Then T = 1
            GetVerticalScrollBar().Maximum = ((GetPageBox().Height - height + 40) / 5) + T - 1
            GetVerticalScrollBar().LargeChange = T
            GetPageBox().Top = GetTopRuler().Height + 20 - GetVerticalScrollBar().Value * 5
            If GetPageBox().Top < GetTopRuler().Height + 20 - GetVerticalScrollBar().Maximum * 5 Then GetPageBox().Top = GetTopRuler().Height + 20 - GetVerticalScrollBar().Maximum * 5
        End If
        GetHorizontalScrollBar().Refresh()
        GetVerticalScrollBar().Refresh()
        GetPageBox().Invalidate()

        ' Processes pending messages so the scroll bars and page box repaint before the form is
        ' invalidated.
        Application.DoEvents()
        Invalidate()

    End Sub

    Private Sub OnVerticalScroll(ByVal e As Object, ByVal m As ScrollEventArgs)
        ' Inverse of the layout mapping: value 0 puts the page top 20 px below the ruler, and each
        ' unit moves it 5 px up.
        GetPageBox().Top = GetTopRuler().Height + 20 - m.NewValue * 5
        GetPageBox().Invalidate()
    End Sub

    Private Sub OnHorizontalScroll(ByVal e As Object, ByVal m As ScrollEventArgs)
        GetPageBox().Left = GetLeftRuler().Width + 20 - m.NewValue * 5
        GetPageBox().Invalidate()
    End Sub

    Private Sub HandleFormLoad(ByVal e As Object, ByVal m As EventArgs)

        GetToolbar().Height = 30 * Messages.MessageTable.BaseHeightTwips / 96

        GetViewPanel().Top = GetToolbar().Top + GetToolbar().Height + 1

        ' Buttons take the toolbar client height less equal top and bottom gaps, so they sit
        ' vertically centred.
        GetPrintButton().Height = GetToolbar().ClientSize.Height - GetPrintButton().Top * 2
        GetExportButton().Height = GetPrintButton().Height
        GetPreviousButton().Height = GetPrintButton().Height
        GetNextButton().Height = GetPrintButton().Height
        GetPageSetupButton().Height = GetPrintButton().Height
        GetSetupButton().Height = GetPrintButton().Height
        GetFirstSeparator().Height = GetToolbar().ClientSize.Height - GetFirstSeparator().Top * 2
        GetSecondSeparator().Height = GetToolbar().ClientSize.Height - GetSecondSeparator().Top * 2
        GetThirdSeparator().Height = GetToolbar().ClientSize.Height - GetThirdSeparator().Top * 2
        GetZoomCombo().Width = 72
        GetPageCombo().Width = 72

        GetPrintButton().Text = Messages.MessageTable.WarningMessages(21)
        Dim stream As Stream
        Try
            ' A missing resource leaves the button without an icon. A failure while loading it is
            ' ignored, so the form still opens.
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7488))
            If Not stream Is Nothing Then
                GetPrintButton().SetIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        GetPrintButton().Refresh()
        GetPrintButton().FitToContent()

        GetExportButton().Text = Messages.MessageTable.WarningMessages(22)
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7528))
            If Not stream Is Nothing Then
                GetExportButton().SetIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        GetExportButton().Refresh()
        GetExportButton().FitToContent()

        GetSetupButton().Text = Messages.MessageTable.WarningMessages(23)
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7576))
            If Not stream Is Nothing Then
                GetSetupButton().SetIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        GetSetupButton().Refresh()
        GetSetupButton().FitToContent()

        GetPreviousButton().Text = ""
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7618))
            If Not stream Is Nothing Then
                GetPreviousButton().SetIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7664))
            If Not stream Is Nothing Then
                GetPreviousButton().SetAlternateIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        GetPreviousButton().Refresh()
        GetPreviousButton().FitToContent()

        GetNextButton().Text = ""
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7714))
            If Not stream Is Nothing Then
                GetNextButton().SetIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7752))
            If Not stream Is Nothing Then
                GetNextButton().SetAlternateIcon(New Icon(stream))
                stream.Close()
            End If
        Catch ex As Exception
        End Try
        GetNextButton().Refresh()
        GetNextButton().FitToContent()

        GetPageSetupButton().Text = Messages.MessageTable.WarningMessages(24)
        GetPageSetupButton().SetIcon(Nothing)
        GetPageSetupButton().Refresh()
        GetPageSetupButton().FitToContent()

        Dim x As Integer
        ' x runs left to right through the toolbar. Hidden buttons take no space, and the controls
        ' after them move left.
        If _leftPanelVisible Then
            x = GetPrintButton().Left + GetPrintButton().Width
        Else
            x = GetPrintButton().Left
            GetPrintButton().Visible = False
        End If

        If _middlePanelVisible Then
            GetExportButton().Left = x
            x = x + GetExportButton().Width
        Else
            GetExportButton().Visible = False
        End If

        If _rightPanelVisible Then
            GetSetupButton().Left = x
            x = x + GetSetupButton().Width
        Else
            GetSetupButton().Visible = False
        End If

        ' The separator gets 4 px before it and 5 px after. With all three buttons hidden, only a
        ' 2 px gap is left.
        If _leftPanelVisible OrElse _middlePanelVisible OrElse _rightPanelVisible Then
            x = x + 4
            GetFirstSeparator().Left = x
            x = x + 5
        Else
            GetFirstSeparator().Visible = False
            x = x + 2
        End If

        GetZoomCombo().Left = x
        GetSecondSeparator().Left = GetZoomCombo().Left + GetZoomCombo().Width + 4
        GetPreviousButton().Left = GetSecondSeparator().Left + 5
        GetNextButton().Left = GetPreviousButton().Left + GetPreviousButton().Width
        GetPageCombo().Left = GetNextButton().Left + GetNextButton().Width + 4
        GetThirdSeparator().Left = GetPageCombo().Left + GetPageCombo().Width + 4
        GetPageSetupButton().Left = GetThirdSeparator().Left + 5

        GetZoomCombo().Top = (GetToolbar().ClientSize.Height - GetZoomCombo().Height) / 2
        GetPageCombo().Top = (GetToolbar().ClientSize.Height - GetPageCombo().Height) / 2

        GetZoomCombo().Items.Add(StringTable.GetString(7794))
        GetZoomCombo().Items.Add(StringTable.GetString(7804))
        GetZoomCombo().Items.Add(StringTable.GetString(7814))
        GetZoomCombo().Items.Add(StringTable.GetString(7824))
        GetZoomCombo().Items.Add(StringTable.GetString(7834))
        GetZoomCombo().Items.Add(StringTable.GetString(7846))
        GetZoomCombo().Items.Add(StringTable.GetString(7858))

        ' Setting the text of a ComboBox selects a matching preset. A zoom that matches no preset
        ' is appended and selected, so the combo always shows the current zoom.
        GetZoomCombo().Text = CInt(_zoom * 100) & StringTable.GetString(7870)
        If GetZoomCombo().SelectedIndex = -1 Then
            GetZoomCombo().Items.Add(CInt(_zoom * 100) & StringTable.GetString(7876))
            GetZoomCombo().SelectedIndex = GetZoomCombo().Items.Count - 1
        End If
        Try
            stream = Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(7882))
            If Not stream Is Nothing Then
                ' A missing resource leaves the cursor unset. The Arrow fallback applies only when
                ' loading throws.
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

        GetPageBox().Cursor = _normalCursor
        stream = Nothing
        ' This is set only after the zoom combo is filled and selected. Text changes made during
        ' loading therefore do not reach ApplyZoomFromText and render a preview.
        _isReady = True
        ' All four saved values being zero means no bounds were stored, so the form fills the
        ' working area of its current screen and is maximized.
        If _savedLeft = 0 AndAlso _savedTop = 0 AndAlso _savedWidth = 0 AndAlso _savedHeight = 0 Then
            Dim currentScreen As Screen = Screen.FromControl(Me)
            Bounds = currentScreen.WorkingArea
            WindowState = FormWindowState.Maximized

        Else
            SetBounds(_savedLeft, _savedTop, _savedWidth, _savedHeight)
        End If

    End Sub

    Private Sub ApplyZoomFromText(ByVal e As Object, ByVal m As EventArgs)
        If _isReady Then
            ' A new zoom always starts at the top-left of the page.
            GetHorizontalScrollBar().Value = 0
            GetVerticalScrollBar().Value = 0
            ' Val reads only the leading number after the suffix is removed, so "150" gives 1.5.
            ' Text with no leading number gives 0.
            Dim x As Single = Val(Replace(GetZoomCombo().Text, StringTable.GetString(7970), "")) / 100
            PrintPreview(x, False)
            GetPageBox().Focus()
        End If
    End Sub

    Private Sub OnPrintClicked(ByVal e As Object, ByVal m As EventArgs)
        ' Printed pages are numbered from 1, while _currentPage counts from 0.
        Me.Print(1, _pageCount, _printReversed, _printCollated)
        PrintPreview(_zoom, True)
    End Sub

    Private Sub ShowPageSetup(ByVal e As Object, ByVal m As EventArgs)
        If _grid.ShowPageSetupDialog() = DialogResult.OK Then
            ' Page setup can change paper size or margins, so pages are rebuilt before rendering
            ' the current one again.
            ResetPages()
            Initialize()
            PrintPreview(_zoom, True)
        End If
    End Sub

    Private Sub ExportDocument(ByVal e As Object, ByVal m As EventArgs)
        Dim saveFileDialog1 As SaveFileDialog = New SaveFileDialog()
        saveFileDialog1.Title = Messages.MessageTable.WarningMessages(27)
        saveFileDialog1.Filter = Messages.MessageTable.WarningMessages(33)
        saveFileDialog1.FileName = ""

        Dim fName As String
        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            fName = saveFileDialog1.FileName
            ' The dialog is disposed on both the OK and the cancel paths before any export runs.
            saveFileDialog1.Dispose()
            saveFileDialog1 = Nothing
        Else
            saveFileDialog1.Dispose()
            saveFileDialog1 = Nothing
            Return
        End If

        ' The format is chosen from the last four characters, lowercased, so the extension must be
        ' three letters plus the dot. A name matching none of them writes nothing.
        Dim ext As String = LCase(Strings.Right(fName, 4))
        If ext = StringTable.GetString(7976) Then
            _grid.SaveFile(fName)
        ElseIf ext = StringTable.GetString(7988) Then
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

    Private Sub ShowPreviousPage(ByVal e As Object, ByVal m As EventArgs)
        ' _currentPage ranges from 0 to _pageCount - 1.
        If _currentPage = 0 Then Return
        _currentPage = _currentPage - 1
        UpdatePageInfo()
        PrintPreview(_zoom, True)
    End Sub

    Private Sub ShowNextPage(ByVal e As Object, ByVal m As EventArgs)
        If _currentPage = _pageCount - 1 Then Return
        _currentPage = _currentPage + 1
        UpdatePageInfo()
        PrintPreview(_zoom, True)
    End Sub

    Private Sub CloseWindow(ByVal e As Object, ByVal m As EventArgs)
        Me.Close()
    End Sub

    Private Sub RefreshPreview(ByVal e As Object, ByVal m As EventArgs)
        UpdatePageInfo()
    End Sub

#End Region

End Class
End Namespace
