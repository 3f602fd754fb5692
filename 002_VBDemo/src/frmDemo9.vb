' Sets up a demo grid form. Its Load handler styles the grid, fills 100 labelled rows under
' lettered column headers, and registers a logo image and three report titles for printing. The
' menu handlers then work on that prepared grid. One opens a print preview that shows the titles,
' and three swap the border and fixed-cell colour scheme as mutually exclusive checked items. The
' last toggles the top-left corner cell's text. Redraw is suspended around each batch of style
' changes so the grid repaints once.
Imports SelraVex

Public Class frmDemo9

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何设置报表标题，请点击 [打印预览] 菜单观看效果。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo9_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' 准备填充数据
        Grid1.AutoRedraw = False

        Grid1.AutoScale = True
        Grid1.BoldFixedCell = False
        Grid1.DisplayClientBorder = False
        Grid1.FixedRowColStyle = SelraVex.FixedRowColStyleEnum.VisualStyles
        Grid1.ScrollBarStyle = ScrollBarStyleEnum.XPStyle

        Grid1.BorderStyle = BorderStyleEnum.FixedSingle
        Grid1.BorderColor = Color.FromArgb(101, 147, 207)
        Grid1.BackColorFixed = Color.FromArgb(229, 236, 244)
        Grid1.BackColorFixedSel = Color.FromArgb(229, 236, 244)

        Grid1.BackColorSel = Color.FromArgb(192, 192, 192)
        Grid1.SelectionBorderColor = Color.White
        Grid1.GridColor = Color.FromArgb(208, 215, 229)

        Grid1.BackColorBkg = Color.White
        Grid1.BackColorScrollBar = Color.FromArgb(235, 242, 250)

        Grid1.DefaultFont = New Font("Times New Roman", 10.5, FontStyle.Regular)

        Grid1.PageSetup.TopMargin = 1.5
        Grid1.PageSetup.BottomMargin = 2.4
        Grid1.PageSetup.FooterMargin = 2
        Grid1.PageSetup.CenterHorizontally = True
        Grid1.PageSetup.PrintGridLines = True
        Grid1.PageSetup.PrintFixedRow = True

        ' Row 0 is the header row, so 101 rows leave 100 data rows, matching the fill loop below;
        ' column 0 is the narrow 22-wide row-header column.
        Grid1.Rows = 101
        Grid1.Cols = 7
        Grid1.AutoScale = True

        Grid1.DefaultRowHeight = 22
        Grid1.Column(0).Width = 22
        For i As Integer = 1 To 6
            Grid1.Column(i).Width = 96
            ' Chr(64 + i) turns column numbers into letters: i = 1 gives "A" and i = 6 gives "F".
            Grid1.Cell(0, i).Text = Chr(64 + i)
        Next i

        For i As Integer = 1 To 100
            Grid1.Cell(i, 1).Text = "Row " & i
        Next i

        ' 准备设置打印报表标题，演示将公司 Logo 打印在报表标题左侧。

        ' 添加一个图片到 Grid1.Images 集合，图片 Key 设为 logo，以便后续操作。
        ' 图片 Logo 在工程资源 Resources 中，请参考 Resources 的使用。
        Grid1.AutoRedraw = True
        ' Redraw is switched back on and refreshed once the cells are filled, so the whole load
        ' paints in one pass instead of once per cell change.
        Grid1.Refresh()

        ' The key "logo" is what the first report title refers to below, so the image must be
        ' added before that title's ImageKey is set.
        Grid1.Images.Add(My.Resources.logo, "logo")

        ' 添加一个报表标题，不设置其他属性，主要用以放图片。
        ' 注意：要设置图片，必须是第一个设置标题，标题索引为 1。
        Grid1.ReportTitles.Add(New SelraVex.ReportTitle())
        Grid1.ReportTitles.Item(1).ImageKey = "logo"

        ' 添加一个报表标题，主要用以输出报表主标题。
        Grid1.ReportTitles.Add(New SelraVex.ReportTitle("Main Report Title", New Font("Times New Roman", 20, FontStyle.Regular), HorizontalAlignment.Center, Color.Black, True, 0))

        ' 添加一个报表标题，主要用以输出页眉日期和页码。
        Grid1.ReportTitles.Add(New SelraVex.ReportTitle("Date: &D|Test|Page &P of &N", New Font("Times New Roman", 10.5, FontStyle.Regular), HorizontalAlignment.Left, Color.Black, True, 0))

        ' 使页眉微调对齐
        Grid1.ReportTitles.Item(3).AlignTo = SelraVex.AlignToEnum.Grid

    End Sub
    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Grid1.PrintPreview()
    End Sub
    Private Sub mnuColor1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuColor1.Click

        ' Exactly one colour item stays checked; this scheme uses the same values as Load, so
        ' choosing it restores the startup look.
        mnuColor1.Checked = True
        mnuColor2.Checked = False
        mnuColor3.Checked = False

        ' Redraw is paused while the four colours change so the grid repaints only once, at the
        ' Refresh below.
        Grid1.AutoRedraw = False

        Grid1.BorderColor = Color.FromArgb(101, 147, 207)
        Grid1.BackColorFixed = Color.FromArgb(229, 236, 244)
        Grid1.BackColorFixedSel = Color.FromArgb(229, 236, 244)
        Grid1.BackColorScrollBar = Color.FromArgb(235, 242, 250)

        Grid1.AutoRedraw = True
        Grid1.Refresh()

    End Sub

    Private Sub mnuColor2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuColor2.Click

        ' Same pattern as the first scheme, with a different set of RGB values for border, fixed
        ' cells and scroll bar.
        mnuColor1.Checked = False
        mnuColor2.Checked = True
        mnuColor3.Checked = False

        Grid1.AutoRedraw = False

        Grid1.BorderColor = Color.FromArgb(86, 153, 165)
        Grid1.BackColorFixed = Color.FromArgb(230, 240, 242)
        Grid1.BackColorFixedSel = Color.FromArgb(230, 240, 242)
        Grid1.BackColorScrollBar = Color.FromArgb(238, 245, 247)

        Grid1.AutoRedraw = True
        Grid1.Refresh()

    End Sub

    Private Sub mnuColor3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuColor3.Click

        ' In this scheme the fixed-cell and scroll bar backgrounds share one colour.
        mnuColor1.Checked = False
        mnuColor2.Checked = False
        mnuColor3.Checked = True

        Grid1.AutoRedraw = False

        Grid1.BorderColor = Color.FromArgb(128, 128, 192)
        Grid1.BackColorFixed = Color.FromArgb(240, 240, 247)
        Grid1.BackColorFixedSel = Color.FromArgb(240, 240, 247)
        Grid1.BackColorScrollBar = Color.FromArgb(240, 240, 247)

        Grid1.AutoRedraw = True
        Grid1.Refresh()

    End Sub

    Private Sub mnuDisplayArrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDisplayArrow.Click

        ' The current check mark decides the direction, so each click flips the menu state and the
        ' corner cell text together: unchecked leaves a single space there, checked leaves it
        ' empty.
        If mnuDisplayArrow.Checked = True Then
            mnuDisplayArrow.Checked = False
            Grid1.Cell(0, 0).Text = " "
        Else
            mnuDisplayArrow.Checked = True
            Grid1.Cell(0, 0).Text = ""
        End If

    End Sub
End Class
