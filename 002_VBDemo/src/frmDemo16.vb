' Sets up a six-column grid for a ledger of debits and credits in Load, then custom-paints the two
' amount columns (4 and 5) in the OwnerDrawCell handler. Each amount column is split into twelve
' equal boxes, one per digit place. Header row 1 shows the twelve place labels. Data rows show the
' amount in cents, one digit per box, aligned to the right. Load switches the grid to owner-draw
' mode, which is what makes the grid raise OwnerDrawCell.
Imports SelraVex

Public Class frmDemo16

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub


    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何使用OwnerDraw模式绘制财务金额栏。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo16_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Redraw stays off while the grid is configured and filled, and is switched back on at the
        ' end with a single Refresh.
        Grid1.AutoRedraw = False

        Grid1.Cols = 6
        ' Row 0 holds the column titles; row 1 becomes the place-label header for columns 4 and 5.
        Grid1.FixedRows = 2

        Grid1.AutoScale = True
        Grid1.DrawMode = SelraVex.DrawModeEnum.OwnerDraw

        Grid1.FixedRowColStyle = FixedRowColStyleEnum.VisualStyles
        Grid1.BoldFixedCell = False

        Grid1.DisplayRowArrow = True
        Grid1.DefaultRowHeight = 30

        Grid1.SelectionBorderColor = Color.FromArgb(120, 168, 198)
        Grid1.BackColorSel = Color.FromArgb(192, 192, 192)

        'Fill the column names
        Grid1.Cell(0, 1).Text = "记账日期"
        Grid1.Cell(0, 2).Text = "科目编号"
        Grid1.Cell(0, 3).Text = "科目名称"
        Grid1.Cell(0, 4).Text = "借方金额"
        Grid1.Cell(0, 5).Text = "贷方金额"

        Grid1.Cell(0, 4).Alignment = AlignmentEnum.CenterCenter
        Grid1.Cell(0, 5).Alignment = AlignmentEnum.CenterCenter

        ' Columns 0 through 3 are merged across both fixed rows, so only columns 4 and 5 show row
        ' 1 as a separate band.
        Grid1.Range(0, 0, 1, 0).Merge()
        Grid1.Range(0, 1, 1, 1).Merge()
        Grid1.Range(0, 2, 1, 2).Merge()
        Grid1.Range(0, 3, 1, 3).Merge()

        Grid1.Column(0).Width = 20
        Grid1.Column(1).Width = 80
        Grid1.Column(2).Width = 80
        Grid1.Column(3).Width = 125
        ' At width 180 each amount box is Int(180 / 12) = 15 pixels, giving the twelve boxes
        ' exactly 180 pixels.
        Grid1.Column(4).Width = 180
        Grid1.Column(5).Width = 180

        Grid1.Column(4).Mask = MaskEnum.Numeric
        Grid1.Column(5).Mask = MaskEnum.Numeric

        ' Two decimals matter because the painter multiplies by 100 to get the digits for 角 and 分.
        Grid1.Column(4).DecimalLength = 2
        Grid1.Column(5).DecimalLength = 2

        Grid1.Column(4).Alignment = AlignmentEnum.RightCenter
        Grid1.Column(5).Alignment = AlignmentEnum.RightCenter

        Grid1.Cell(2, 1).Text = "2024-02-06"
        Grid1.Cell(2, 2).Text = "1001"
        Grid1.Cell(2, 3).Text = "现金"
        Grid1.Cell(2, 4).Text = "2000"
        Grid1.Cell(2, 5).Text = "0"

        Grid1.Cell(3, 1).Text = "2024-02-06"
        Grid1.Cell(3, 2).Text = "1002"
        Grid1.Cell(3, 3).Text = "银行存款"
        Grid1.Cell(3, 4).Text = "100800"
        Grid1.Cell(3, 5).Text = "0"

        Grid1.Cell(4, 1).Text = "2024-02-06"
        Grid1.Cell(4, 2).Text = "113101"
        Grid1.Cell(4, 3).Text = "应收账款-第一商厦"
        Grid1.Cell(4, 4).Text = "6200"
        Grid1.Cell(4, 5).Text = "0"


        Grid1.AutoRedraw = True
        Grid1.Refresh()


    End Sub

    ''' <summary>
    ''' Only rows 1 and up of columns 4 and 5 are painted here. Other cells, including the row 0
    ''' titles, keep the grid's own drawing because Handled stays unset.
    ''' </summary>
    Private Sub Grid1_OwnerDrawCell(ByVal Sender As Object, ByVal e As SelraVex.Grid.OwnerDrawCellEventArgs) Handles Grid1.OwnerDrawCell
        Dim rc As API.RECT
        Dim ColWidth, DigitCount As Integer
        Dim s As String

        If e.Col = 4 Or e.Col = 5 Then
            If (e.Row = 1) Then
                ' Integer division leaves any remainder pixels unused at the right edge of the
                ' cell.
                ColWidth = CInt(Int(Grid1.Column(e.Col).Width / 12))
                s = "十亿千百十万千百十元角分"

                rc.Top = e.Bounds.Top
                rc.Bottom = e.Bounds.Bottom

                For i = 0 To 11

                    rc.Left = e.Bounds.Left + i * ColWidth
                    rc.Right = rc.Left + ColWidth

                    API.DrawText(e.hDC, s.Substring(i, 1), -1, rc, DT_CENTER Or DT_VCENTER Or DT_SINGLELINE)
                Next

                ' Separators sit one pixel left of each box boundary; the first box needs no left
                ' separator.
                For i = 1 To 11
                    e.Graphics.DrawLine(System.Drawing.Pens.DarkGray, New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Top), New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Bottom - 2))
                Next

                'Mark the cell as handled so the grid does not draw it itself.
                e.Handled = True

            ElseIf (e.Row > 1) Then

                ColWidth = CInt(Int(Grid1.Column(e.Col).Width / 12))

                If Len(Grid1.Cell(e.Row, e.Col).Text) <> 0 Then
                    ' The "000" format always gives at least three digits, so 元, 角 and 分 are
                    ' filled even for zero. For example, 0 becomes "000", and 2000 becomes
                    ' "200000", which is 2000.00 in cents.
                    s = Format((Grid1.Cell(e.Row, e.Col).DoubleValue) * 100, "000")
                    DigitCount = Len(s)

                    rc.Top = e.Bounds.Top
                    rc.Bottom = e.Bounds.Bottom

                    For i = 0 To Len(s) - 1
                        ' The digits are right-aligned so the last one lands in box 11 (分). For
                        ' "200000", DigitCount = 6 and drawing starts at box 6.
                        rc.Left = e.Bounds.Left + (12 - DigitCount + i) * ColWidth
                        rc.Right = rc.Left + ColWidth
                        API.DrawText(e.hDC, s.Substring(i, 1), -1, rc, DT_CENTER Or DT_VCENTER Or DT_SINGLELINE)
                    Next
                End If

                ' Box 9 is 元. Light blue lines before boxes 1, 4 and 7 group the whole-unit digits
                ' in threes counted from 元, and the pink line before box 10 marks the decimal
                ' point. Dividers are drawn even when the cell text is empty.
                For i = 1 To 11
                    Select Case i
                        Case 1, 4, 7
                            e.Graphics.DrawLine(System.Drawing.Pens.LightBlue, New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Top), New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Bottom - 1))
                        Case 10
                            e.Graphics.DrawLine(System.Drawing.Pens.Pink, New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Top), New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Bottom - 1))
                        Case Else
                            e.Graphics.DrawLine(System.Drawing.Pens.LightGray, New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Top), New Point(e.Bounds.Left + i * ColWidth - 1, e.Bounds.Bottom - 1))
                    End Select

                Next

                'Mark the cell as handled so the grid does not draw it itself.
                e.Handled = True

            End If
        End If
    End Sub

End Class
