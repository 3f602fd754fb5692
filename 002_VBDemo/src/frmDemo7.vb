' Shows an order grid that can be sorted, with a bottom row of totals. The Load handler builds a
' two-level header, a frozen totals row and numeric columns for unit price, quantity and a locked
' amount, fills eight sample rows, then sorts on the amount column. CellChange keeps the grid
' consistent: when a price or quantity in a data row is edited, it recomputes that row's amount
' and sums the totals again over every data row.
Imports SelraVex

Public Class frmDemo7

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click

        Me.Close()

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        MsgBox("本例程演示如何对表格内容进行排序。", MsgBoxStyle.Exclamation, "演示")

    End Sub

    Private Sub frmDemo7_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With Grid1
            .AutoRedraw = false
            .AllowUserPaste = ClipboardDataEnum.None
            .AllowUserResizing = ResizeEnum.Both
            .AllowUserSort = True
            .AutoScale = True
            .DisplayFocusRect = False
            .ExtendLastCol = true
            .SelectionMode = SelectionModeEnum.Free
            .FixedRowColStyle = FixedRowColStyleEnum.Flat
            .SortIndicatorColor = Color.White
            .BoldFixedCell = false
            .CommentWindowWidth = 250

            ' Column 0 is a narrow leading column and columns 1 to 5 hold data. Rows 0-1 are
            ' headers, rows 2-9 are the eight data rows, and the last row is frozen for totals,
            ' which CellChange reaches as Rows - 1.
            .Cols = 6
            .Rows = 11
            .FixedRows = 2
            .FrozenBottomRows = 1

            ' Columns 0-2 each span both header rows, while columns 3-5 share one group heading
            ' across row 0 and carry their own titles in row 1.
            .Range(0, 0, 1, 0).Merge
            .Range(0, 1, 1, 1).Merge
            .Range(0, 2, 1, 2).Merge
            .Range(0, 3, 0, 5).Merge

            .Range(0, 1, 1, 5).Alignment = AlignmentEnum.CenterCenter

            ' The label sits in column 3, so the quantity and amount totals land directly under
            ' columns 4 and 5.
            .Cell(.Rows - 1, 3).Text = "合计："
            .Cell(.Rows - 1, 3).Comment = "这是一个冻结行，不参与排序，会一直显示在表格的底部。"
            .Cell(.Rows - 1, 3).Alignment = AlignmentEnum.RightCenter

            With .Range(.Rows - 1, 1, .Rows - 1, 5)
                .BackColor = SystemColors.Control
                .Locked = True
                .FontBold = True
            End With

            .Column(0).Width = 18
            .Column(1).Width = 190
            .Column(2).Width = 170
            .Column(3).Width = 80
            .Column(4).Width = 80
            .Column(5).Width = 80

            .Column(3).Alignment = AlignmentEnum.RightCenter
            .Column(4).Alignment = AlignmentEnum.RightCenter
            .Column(5).Alignment = AlignmentEnum.RightCenter

            ' CellChange reads these cells through SingleValue and LongValue, so they take numeric
            ' input only; quantity gets no decimal length because it is read as a whole number.
            .Column(3).Mask = MaskEnum.Numeric
            .Column(4).Mask = MaskEnum.Numeric
            .Column(5).Mask = MaskEnum.Numeric
            .Column(3).DecimalLength = 2
            .Column(5).DecimalLength = 2

            ' Amount is locked because CellChange always derives it as price times quantity.
            .Column(5).Locked = True

            .Cell(0, 1).Text = "组件名称"
            .Cell(0, 2).Text = "公司"
            .Cell(0, 3).Text = "定单"
            .Cell(1, 3).Text = "单价"
            .Cell(1, 4).Text = "数量"
            .Cell(1, 5).Text = "金额"

            .Cell(2, 1).Text = "Spread V6.0"
            .Cell(2, 2).Text = "FarPoint Technologies"
            .Cell(2, 3).Text = "592"
            .Cell(2, 4).Text = "6"

            .Cell(3, 1).Text = "VSFlexGrid Pro V8.0 Q4 2003"
            .Cell(3, 2).Text = "ComponentOne"
            .Cell(3, 3).Text = "389"
            .Cell(3, 4).Text = "4"

            .Cell(4, 1).Text = "True DBGrid Pro"
            .Cell(4, 2).Text = "ComponentOne"
            .Cell(4, 3).Text = "389"
            .Cell(4, 4).Text = "2"

            .Cell(5, 1).Text = "itGrid"
            .Cell(5, 2).Text = "it-partners.com"
            .Cell(5, 3).Text = "579"
            .Cell(5, 4).Text = "3"

            .Cell(6, 1).Text = "Janus GridEX"
            .Cell(6, 2).Text = "Janus Systems"
            .Cell(6, 3).Text = "320"
            .Cell(6, 4).Text = "5"

            .Cell(7, 1).Text = "#Grid V2.0"
            .Cell(7, 2).Text = "Data Dynamics"
            .Cell(7, 3).Text = "291"
            .Cell(7, 4).Text = "1"

            .Cell(8, 1).Text = "ExpressQuantumGrid Suite V4.5.1"
            .Cell(8, 2).Text = "Developer Express"
            .Cell(8, 3).Text = "341"
            .Cell(8, 4).Text = "3"

            .Cell(9, 1).Text = "SelraVex Grid Control"
            .Cell(9, 2).Text = "SelraVex Technologies"
            .Cell(9, 3).Text = "159"
            .Cell(9, 4).Text = "1"

            ' Sorts on column 5 in descending order and sets the header indicator so it agrees
            ' with the sort applied.
            .Column(5).Sort(SortEnum.Descending)
            .Column(5).UserSortIndicator = SortIndicatorEnum.Descending

            .AutoRedraw = True
            .Refresh
        End With

    End Sub

    Private Sub Grid1_CellChange(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.CellChangeEventArgs) Handles Grid1.CellChange
    
        Dim i As Integer, lngTotalQty As Integer, sglTotalAmt As Single
    
        ' Only data rows pass, so header rows and the totals row are skipped; the writes below to
        ' column 5 and to the totals row also fall outside both branches if they raise this event
        ' again.
        If e.Row >= Grid1.FixedRows AndAlso e.Row < Grid1.Rows - 1 Then
            If e.Col = 3 Then
                ' Price 389 with quantity 4 gives an amount of 1556; if either cell is empty the
                ' amount is cleared instead.
                If Grid1.Cell(e.Row, 3).Text <> "" AndAlso Grid1.Cell(e.Row, 4).Text <> "" Then
                    Grid1.Cell(e.Row, 5).Text = Grid1.Cell(e.Row, 3).SingleValue * Grid1.Cell(e.Row, 4).LongValue
                Else
                    Grid1.Cell(e.Row, 5).Text = ""
                End If

                sglTotalAmt = 0
                ' Rows 2 to Rows - 2 are exactly the data rows between the two fixed header rows
                ' and the frozen totals row, so the 2 assumes FixedRows stays 2.
                For i = 2 To Grid1.Rows - 2
                    sglTotalAmt = sglTotalAmt + Grid1.Cell(i, 5).SingleValue
                Next i
                Grid1.Cell(Grid1.Rows - 1, 5).Text = sglTotalAmt
            
            ElseIf e.Col = 4 Then
                ' A quantity edit changes both the row amount and the quantity total, so both sums
                ' are rebuilt below.
                If Grid1.Cell(e.Row, 3).Text <> "" AndAlso Grid1.Cell(e.Row, 4).Text <> "" Then
                    Grid1.Cell(e.Row, 5).Text = Grid1.Cell(e.Row, 3).SingleValue * Grid1.Cell(e.Row, 4).LongValue
                Else
                    Grid1.Cell(e.Row, 5).Text = ""
                End If

                lngTotalQty = 0
                For i = 2 To Grid1.Rows - 2
                    lngTotalQty = lngTotalQty + Grid1.Cell(i, 4).LongValue
                Next i
                Grid1.Cell(Grid1.Rows - 1, 4).Text = lngTotalQty

                ' The amount total runs after this row's amount was rewritten above, so it
                ' includes the new value.
                sglTotalAmt = 0
                For i = 2 To Grid1.Rows - 2
                    sglTotalAmt = sglTotalAmt + Grid1.Cell(i, 5).SingleValue
                Next i
                Grid1.Cell(Grid1.Rows - 1, 5).Text = sglTotalAmt
            End If
        End If
        
    End Sub

End Class
