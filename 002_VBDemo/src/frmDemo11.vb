''' <summary>
''' Sets up a read-only grid of 30 tasks with random progress (20 to 100) and rating (1 to 5)
''' values, then paints the body cells itself in owner-draw mode. The Load handler fetches the star
''' image that the OwnerDrawCell handler draws, and the Disposed handler releases it. Row 0 holds
''' the headers and is left to default drawing.
''' </summary>
Public Class frmDemo11

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何使用OwnerDraw模式。", vbExclamation, "演示")
    End Sub

    Private mStarImage As Image

    Private Sub frmDemo11_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases the image that Load took from the resources.
        mStarImage.Dispose()
    End Sub

    Private Sub frmDemo11_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mStarImage = My.Resources.star

        Grid1.AutoRedraw = False
        Grid1.Rows = 31
        Grid1.Cols = 4
        Grid1.AutoScale = True
        Grid1.DisplayRowNumber = True
        Grid1.BoldFixedCell = False
        Grid1.ReadonlyFocusRect = SelraVex.FocusRectEnum.None
        Grid1.DrawMode = SelraVex.DrawModeEnum.OwnerDraw
        Grid1.ExtendLastCol = True
        Grid1.DefaultFont = New System.Drawing.Font("Tahoma", 8)
        Grid1.DefaultRowHeight = 26
        Grid1.PageSetup.PrintFixedRow = True
        Grid1.PageSetup.PrintGridLines = True

        Grid1.Column(0).Visible = False
        Grid1.Column(1).Width = 90
        Grid1.Column(2).Width = 420
        Grid1.Column(3).Width = 90
        Grid1.Column(1).Alignment = SelraVex.AlignmentEnum.CenterCenter
        Grid1.Range(0, 1, 0, 3).Alignment = SelraVex.AlignmentEnum.CenterCenter

        Grid1.Cell(0, 1).Text = "任务"
        Grid1.Cell(0, 2).Text = "进度"
        Grid1.Cell(0, 3).Text = "评分"

        For i As Integer = 1 To 30
            Grid1.Cell(i, 1).Text = "Task " & i.ToString("00")
            ' Rnd() * 80 rounded by CInt gives 0 to 80, so progress runs from 20 to 100; the
            ' rating below runs from 1 to 5 in the same way.
            Grid1.Cell(i, 2).Text = CStr(20 + CInt(Rnd() * 80))
            Grid1.Cell(i, 3).Text = CStr(1 + CInt(Rnd() * 4))
        Next i

        ' Grid lines are hidden, so the thin borders below outline only the data cells in rows 1
        ' to 30.
        Grid1.HideGridLines = True
        Grid1.CellBorderColor = System.Drawing.Color.FromArgb(210, 210, 210)
        With Grid1.Range(1, 1, 30, 3)
            .BackColor = System.Drawing.Color.White
            .Borders(SelraVex.EdgeEnum.Outside Or SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.Thin
        End With

        Grid1.Locked = True

        '只有在全部设置完成后，才打开自动绘制
        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    Private Sub Grid1_OwnerDrawCell(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.OwnerDrawCellEventArgs) Handles Grid1.OwnerDrawCell
        If e.Row = 0 Then
            Exit Sub
        End If

        Select Case e.Col
            Case 1
                ' A 3-pixel red strip on the left edge marks a task with progress at least 70 and
                ' rating at least 4. Handled is not set here, unlike columns 2 and 3.
                If Grid1.Cell(e.Row, 2).IntegerValue >= 70 AndAlso Grid1.Cell(e.Row, 3).IntegerValue >= 4 Then
                    e.Graphics.FillRectangle(Brushes.Red, New RectangleF(e.Bounds.Left, e.Bounds.Top, 3, e.Bounds.Height))
                End If
            Case 2
                Dim rect As Rectangle = e.Bounds
                ' The inset is 2 pixels on each side and 7 pixels top and bottom. A 420 by 26 cell
                ' gives 416 by 12, so progress 50 draws a bar (416 - 2) * 50 / 100 = 207 pixels
                ' wide.
                rect.Inflate(-2, -7)
                rect.Width = CInt((rect.Width - 2) * Grid1.Cell(e.Row, e.Col).SingleValue / 100)
                e.Graphics.FillRectangle(Brushes.DodgerBlue, rect)
                e.Handled = True
            Case 3
                ' Centers a 13-pixel band vertically. For height 26, Int(6.5) gives an offset of
                ' 6.
                Dim y As Integer = CInt(e.Bounds.Top + Int((e.Bounds.Height - 13) / 2))
                Dim x As Integer = e.Bounds.Left + 2
                ' Draws at most five stars, one every 12 pixels.
                For i As Integer = 0 To Math.Min(Grid1.Cell(e.Row, e.Col).IntegerValue, 5) - 1
                    e.Graphics.DrawImage(mStarImage, x, y)
                    x += 12
                Next

                e.Handled = True
        End Select
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Me.Grid1.PrintPreview()
    End Sub
End Class
