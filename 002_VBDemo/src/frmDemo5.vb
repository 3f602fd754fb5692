''' <summary>
''' Sets up a sample phone-charge table in Grid1 on load and binds three charts to it: a clustered
''' column chart, a line chart and a pie chart. All three charts read the same block of rows 2 to 4
''' and columns 1 to 7. Each chart sits in a merged, bordered area stacked below the table. The
''' mblnLoaded flag is set only after setup finishes, so any CellChange raised while the cells are
''' being filled is ignored. After that, editing the data rows repaints the charts. Menu items close
''' the form, show an about box, and open page setup and print preview, reporting any exception in a
''' message box.
''' </summary>
Public Class frmDemo5
    Private mblnLoaded As Boolean

    Private Sub mnuQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何使用图表，有关图表的详细资料，请参阅帮助文档中Chart对象的相关主题。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        With Grid1
            ' Redraw is switched off while the many properties are set, then restored and followed
            ' by one Refresh at the end of this method.
            .AutoRedraw = False
            .AutoScale = True
            .ExtendLastCol = True
            .GridColor = System.Drawing.Color.White
            ' The content uses rows 1 to 37 and columns 1 to 7, and the print area below is
            ' limited to exactly that. Column 8 stays a narrow spare column.
            .Rows = 40
            .Cols = 9   '设置Grid对象的行数和列数
            .Row(1).Height = 36
            .Column(8).Width = 20

            For i = 1 To 7
                .Column(i).Width = 75
            Next

            ' Row 1 holds the title, row 2 the month headers, and rows 3 and 4 the two charge
            ' series. Column 1 holds the labels and columns 2 to 7 hold six months.
            .Cell(1, 1).Text = "电话费统计图表"
            .Cell(2, 1).Text = "月份"
            .Cell(3, 1).Text = "通话费"
            .Cell(4, 1).Text = "上网费"

            .Cell(2, 2).Text = "一月"
            .Cell(2, 3).Text = "二月"
            .Cell(2, 4).Text = "三月"
            .Cell(2, 5).Text = "四月"
            .Cell(2, 6).Text = "五月"
            .Cell(2, 7).Text = "六月"

            .Cell(3, 2).Text = "198"
            .Cell(3, 3).Text = "128"
            .Cell(3, 4).Text = "156"
            .Cell(3, 5).Text = "156"
            .Cell(3, 6).Text = "98"
            .Cell(3, 7).Text = "100"

            .Cell(4, 2).Text = "50"
            .Cell(4, 3).Text = "86"
            .Cell(4, 4).Text = "160"
            .Cell(4, 5).Text = "136"
            .Cell(4, 6).Text = "190"
            .Cell(4, 7).Text = "196"

            '添加图表控件
            .AddChart(6, 1)
            ' The data source spans rows 2 to 4 and columns 1 to 7, so it includes the headers and
            ' labels along with the values. Only this chart sets PlotBy explicitly.
            With .Chart(6, 1)
                .PlotBy = SelraVex.Chart.PlotTypeEnum.Rows
                '设置数据源和数据的方向。
                .SetDataSource(2, 1, 4, 7)
                '设置图表类型，在这里选择为条形图
                .ChartType = SelraVex.Chart.ChartTypeEnum.ColumnClustered
                .DisplayDataLabels = True
                .ScaleFont = False
            End With
            ' Merging rows 6 to 15 gives the chart a 10-row by 7-column frame. The edge flags are
            ' added together to draw a thin border on all four sides.
            With .Range(6, 1, 15, 7)
                .Merge()
                .Borders( _
                    SelraVex.EdgeEnum.Bottom + _
                    SelraVex.EdgeEnum.Top + _
                    SelraVex.EdgeEnum.Left + _
                    SelraVex.EdgeEnum.Right) = SelraVex.LineStyleEnum.Thin
            End With
            ' Row 16 is left empty as a gap between the first and second charts.
            .AddChart(17, 1)
            With .Chart(17, 1)
                '设置数据源和数据的方向。
                .SetDataSource(2, 1, 4, 7)
                '设置图表类型，在这里选择为Line图
                .ChartType = SelraVex.Chart.ChartTypeEnum.Line
                .ScaleFont = False
            End With
            With .Range(17, 1, 26, 7)
                .Merge()
                .Borders( _
                    SelraVex.EdgeEnum.Bottom + _
                    SelraVex.EdgeEnum.Top + _
                    SelraVex.EdgeEnum.Left + _
                    SelraVex.EdgeEnum.Right) = SelraVex.LineStyleEnum.Thin
            End With

            ' The pie area ends at row 37, matching the PrintRows setting.
            .AddChart(28, 1)
            With .Chart(28, 1)
                '设置数据源和数据的方向。
                .SetDataSource(2, 1, 4, 7)
                '设置图表类型，在这里选择为Pie图
                .ChartType = SelraVex.Chart.ChartTypeEnum.Pie
                .DisplayDataLabels = True
            End With
            With .Range(28, 1, 37, 7)
                .Merge()
                .Borders( _
                    SelraVex.EdgeEnum.Bottom + _
                    SelraVex.EdgeEnum.Top + _
                    SelraVex.EdgeEnum.Left + _
                    SelraVex.EdgeEnum.Right) = SelraVex.LineStyleEnum.Thin
            End With

            .Cell(1, 1).Font = New Font("宋体", 12, FontStyle.Bold)
            .Range(1, 1, 1, 7).Merge()
            .Range(1, 1, 2, 7).Alignment = SelraVex.AlignmentEnum.CenterCenter
            .Range(3, 1, 4, 1).Alignment = SelraVex.AlignmentEnum.CenterCenter
            .Range(3, 2, 4, 7).Alignment = SelraVex.AlignmentEnum.RightCenter
            .Range(2, 1, 2, 7).BackColor = System.Drawing.Color.Gold

            ' Inside and outside edges are combined so the data table gets a full thin grid.
            .Range(2, 1, 4, 7).Borders( _
                SelraVex.EdgeEnum.InsideVertical + _
                SelraVex.EdgeEnum.InsideHorizontal + _
                SelraVex.EdgeEnum.Bottom + _
                SelraVex.EdgeEnum.Top + _
                SelraVex.EdgeEnum.Left + _
                SelraVex.EdgeEnum.Right) = SelraVex.LineStyleEnum.Thin

            .PageSetup.TopMargin = 2
            .PageSetup.BottomMargin = 2
            .PageSetup.CenterHorizontally = True
            .PageSetup.PrintRows = 37
            .PageSetup.PrintColumns = 7

            .AutoRedraw = True
            .Refresh()

        End With
        mblnLoaded = True
    End Sub

    Private Sub Grid1_CellChange(ByVal Sender As Object, ByVal e As SelraVex.Grid.CellChangeEventArgs) Handles Grid1.CellChange
        ' For example, changing cell (3,4) after loading refreshes the grid and its charts. A
        ' change to the title in row 1 does not trigger a refresh.
        If mblnLoaded Then
            If e.Row >= 2 AndAlso e.Row <= 4 Then
                Grid1.Refresh()
            End If
        End If
    End Sub

    Private Sub mnuPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPageSetup.Click
        ' Any exception from the dialog is shown to the user instead of propagating out of the
        ' handler.
        Try
            Grid1.ShowPageSetupDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Try
            Grid1.PrintPreview()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
