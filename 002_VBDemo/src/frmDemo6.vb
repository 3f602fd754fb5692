''' <summary>
''' Shows a demo window whose grid puts images into cells alongside a checkbox that controls line
''' spacing. The load handler builds everything with redraw turned off: appearance, three keyed
''' images, page setup, a merged title and picture block, a description cell, and a ten-row table of
''' member icons. It then locks every row except the checkbox row and redraws once. Images must be
''' registered before any SetImage call that names their key. Toggling the checkbox switches the
''' grid's line spacing between 23 and 0 and repaints only the description cell.
''' </summary>
Public Class frmDemo6

    ' 退出
    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles mnuQuit.Click
        Me.Close()
    End Sub

    ' 关于
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles mnuAbout.Click
        MsgBox("本例程演示如何使用在单元格中插入图片。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    ' 窗体载入时，初始化表格，并显示数据
    Private Sub frmDemo6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        ' 先设置不自动刷新，以提高设置速度
        Grid1.AutoRedraw = False

        '--------------------------------------------------------------------
        ' 设置Grid的外观
        '--------------------------------------------------------------------
        Grid1.Cols = 5
        Grid1.AutoScale = True
        Grid1.DisplayClientBorder = False
        Grid1.MultiSelect = False
        Grid1.DisplayFocusRect = False
        Grid1.ReadonlyFocusRect = SelraVex.FocusRectEnum.Dot
        Grid1.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle
        Grid1.DefaultFont = New Font("Tahoma", 8)

        ' These two images draw the checkbox cell set up further down at row 4, column 2.
        Grid1.CheckedImage = My.Resources.Checked
        Grid1.UncheckedImage = My.Resources.Unchecked

        Grid1.BorderColor = Color.FromArgb(128, 128, 128)   ' 表格边框的颜色
        Grid1.BackColorBkg = Color.White                    ' 表格的背景色
        Grid1.GridColor = Color.White                       ' 表格线的颜色（单元格边框的颜色）

        Grid1.DefaultRowHeight = 19
        Grid1.CellPadding = 3
        ' Twenty-three is also the value the checkbox handler restores when checked, so the
        ' initial look matches the box's initial checked state.
        Grid1.LineSpacing = 23
        Grid1.AdditionalSettings = SelraVex.AdditionalSettingEnum.FontLineSpacing

        ' 加载图片到Images图片集合中
        Grid1.Images.Add(My.Resources.sample, "Sample")
        ' Each key given here must exactly match the strings later passed to SetImage.
        Grid1.Images.Add(My.Resources._property, "Property")
        Grid1.Images.Add(My.Resources.method, "Method")

        ' These margins and the horizontal centering apply to the print preview opened from the
        ' menu.
        Dim p As SelraVex.PageSetup = Grid1.PageSetup
        p.CenterHorizontally = True
        p.LeftMargin = 1
        p.RightMargin = 1.4

        ' 设置行列的属性
        Grid1.Row(0).Visible = False
        ' Row 0 and column 0 are hidden, so all visible content starts at row 1, column 1.
        Grid1.Row(1).Height = 50
        Grid1.Row(2).Height = 150
        Grid1.Column(0).Visible = False
        Grid1.Column(1).Width = 20
        Grid1.Column(2).Width = 140
        Grid1.Column(3).Width = 22
        Grid1.Column(4).Width = 450

        Dim c As SelraVex.Cell
        ' 设置标题
        c = Grid1.Cell(1, 2)
        c.Text = "图文并茂的表格"
        c.Alignment = SelraVex.AlignmentEnum.CenterCenter
        c.FontSize = 16
        c.FontBold = True

        Grid1.Range(1, 2, 1, 4).Merge()

        ' 插入图片
        Grid1.Cell(2, 2).SetImage("Sample")

        ' The picture spans columns 2 and 3, so it gets 140 + 22 = 162 width units beside the
        ' 450-wide description column.
        Grid1.Range(2, 2, 2, 3).Merge()

        ' 设置说明
        c = Grid1.Cell(2, 4)
        c.WrapText = True
        c.Alignment = SelraVex.AlignmentEnum.LeftCenter
        c.Text = "    SelraVex可以生成图文并茂的表格。先使用Grid.Images.Add方法向图片组添加图片，每个图片要使用不同的Key，再使用Cell.SetImage(Key)方法把图片设置到具体的单元格即可。" _
            & vbCrLf & "    是否拉伸图片是由单元格的对齐方式决定的，把单元格水平或垂直方向的对齐方式设置为General，就可以在对应的方向上拉伸图片以充满整个单元格。" _
            & vbCrLf & "    CenterCenter对齐方式较为特殊，如果图片比单元格小，会按原图大小居中显示，如果图片比单元格更大，则会保持长宽比例缩小并居中显示。"
        ' Row 4 is locked as a range first, and only the checkbox cell is unlocked next. The later
        ' locking loop skips row 4, so this cell stays the only editable one.
        Grid1.Range(4, 1, 4, 4).Locked = True

        ' 设置编辑栏
        c = Grid1.Cell(4, 2)
        c.CellType = SelraVex.CellTypeEnum.CheckBox
        c.Locked = False
        ' A text of "1" starts the box checked, in step with LineSpacing 23.
        c.Text = "1"
        c.Tag = "设置行距"

        ' 图片列表
        Grid1.Cell(6, 2).Text = "对象"
        Grid1.Cell(6, 3).Text = "成员"
        Grid1.Range(6, 3, 6, 4).Merge()

        Grid1.Cell(7, 2).Text = "Grid"
        ' Rows 7 to 16 each hold an object name in column 2, a property or method icon in column
        ' 3, and a member name in column 4.
        Grid1.Cell(7, 3).SetImage("Property")
        Grid1.Cell(7, 4).Text = "Images"

        Grid1.Cell(8, 2).Text = "Images"
        Grid1.Cell(8, 3).SetImage("Method")
        Grid1.Cell(8, 4).Text = "Add"

        Grid1.Cell(9, 2).Text = "Images"
        Grid1.Cell(9, 3).SetImage("Property")
        Grid1.Cell(9, 4).Text = "Count"

        Grid1.Cell(10, 2).Text = "Images"
        Grid1.Cell(10, 3).SetImage("Method")
        Grid1.Cell(10, 4).Text = "Item"

        Grid1.Cell(11, 2).Text = "Images"
        Grid1.Cell(11, 3).SetImage("Method")
        Grid1.Cell(11, 4).Text = "Remove"

        Grid1.Cell(12, 2).Text = "Image"
        Grid1.Cell(12, 3).SetImage("Property")
        Grid1.Cell(12, 4).Text = "Key"

        Grid1.Cell(13, 2).Text = "Image"
        Grid1.Cell(13, 3).SetImage("Property")
        Grid1.Cell(13, 4).Text = "Picture"

        Grid1.Cell(14, 2).Text = "Image"
        Grid1.Cell(14, 3).SetImage("Method")
        Grid1.Cell(14, 4).Text = "SaveAs"

        Grid1.Cell(15, 2).Text = "Cell"
        Grid1.Cell(15, 3).SetImage("Method")
        Grid1.Cell(15, 4).Text = "SetImage"

        Grid1.Cell(16, 2).Text = "Cell"
        Grid1.Cell(16, 3).SetImage("Property")
        Grid1.Cell(16, 4).Text = "ImageKey"

        ' Under CenterCenter, the description states that a smaller icon is shown at its own size
        ' and a larger one is scaled down with its aspect ratio kept.
        Grid1.Range(7, 3, 16, 3).Alignment = SelraVex.AlignmentEnum.CenterCenter

        Grid1.Range(6, 2, 16, 4).Borders(SelraVex.EdgeEnum.Outside) = SelraVex.LineStyleEnum.Thin
        Grid1.Range(6, 2, 6, 4).Borders(SelraVex.EdgeEnum.Bottom) = SelraVex.LineStyleEnum.Thin
        Grid1.Cell(6, 2).Border(SelraVex.EdgeEnum.Top) = SelraVex.LineStyleEnum.Thin
        ' Dotted top edges are applied to column 2 only, separating the object names while the
        ' icon and member columns keep no inner lines.
        Grid1.Range(7, 2, 16, 2).Borders(SelraVex.EdgeEnum.Top) = SelraVex.LineStyleEnum.Dot

        ' 锁定单元格
        Dim i As Integer
        ' The loop starts at 1 because row 0 is hidden. For example, with 17 rows it locks rows 1
        ' to 16 except row 4.
        For i = 1 To Grid1.Rows - 1
            If i <> 4 Then
                Grid1.Row(i).Locked = True
            End If
        Next
        ' 表格初始化完毕，重新设置自动刷新，并画出整个表格
        Grid1.AutoRedraw = True
        ' Because redraw was off during setup, this single refresh paints the whole grid.
        Grid1.Refresh()
    End Sub

    ' 根据复选框的值设置说明文字的行距
    Private Sub Grid1_CellChange(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.CellChangeEventArgs) _
    Handles Grid1.CellChange

        ' Only the checkbox cell reacts; edits anywhere else pass through this handler unchanged.
        If e.Row = 4 AndAlso e.Col = 2 Then
            If Grid1.Cell(4, 2).BooleanValue Then
                Grid1.LineSpacing = 23
            Else
                Grid1.LineSpacing = 0
            End If
            ' Only the wrapped description text visibly depends on line spacing, so just that cell
            ' is repainted.
            Grid1.Cell(2, 4).Refresh()
        End If
    End Sub

    ''' <summary>
    ''' 打印预览
    ''' </summary>
    Private Sub mnuPrintPreview_Click(sender As Object, e As EventArgs) Handles mnuPrintPreview.Click
        Try
            ' Any failure from the preview is shown as a message box rather than escaping the menu
            ' handler.
            Grid1.PrintPreview()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
