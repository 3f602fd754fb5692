''' <summary>
''' Builds a grid with a lettered header row and 100 data rows, cut into pages by manual page
''' breaks, and shows it through the print preview menu item. The load handler sets everything up
''' with redrawing off and refreshes once at the end. The other menu handlers open the preview,
''' close the form or show a message.
''' </summary>
Public Class frmDemo15

    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Grid1.PrintPreview()
    End Sub

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何用分页符分页显示表格，请点击 [打印预览] 菜单观看效果。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo15_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Grid1.AutoRedraw = False
        Grid1.AutoScale = True
        Grid1.BoldFixedCell = False
        Grid1.PageSetup.PrintFixedRow = True
        Grid1.PageSetup.PrintGridLines = True
        ' Row 0 is the header, so 101 rows give data rows 1 to 100.
        Grid1.Rows = 101
        Grid1.Cols = 7
        For i As Integer = 1 To 6
            ' Chr(64 + i) gives the letters A to F for columns 1-6.
            Grid1.Cell(0, i).Text = Chr(64 + i)
        Next
        For i As Integer = 1 To 100
            Grid1.Cell(i, 1).Text = "Row " & i
        Next
        ' A manual page break starts a new page at rows 21, 41, 61 and 81: five pages of 20 rows.
        For i As Integer = 21 To 81 Step 20
            Grid1.HPageBreaks.Add(i)
        Next
        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

End Class
