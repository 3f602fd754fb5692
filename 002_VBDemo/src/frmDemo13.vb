''' <summary>
''' Sets up a grid and a ListView side by side and lets the user drag a row from either one into the
''' other. Each drag wraps its source entry in a DraggedItem and starts DoDragDrop with the Move
''' effect. Each DragEnter accepts only that type. Each DragDrop acts only when ControlType names
''' the other control, so dropping onto the source control changes nothing. Load must run first to
''' enable AllowDrop, build the columns and style the rows, and the grid's drop handler gives new
''' rows that same styling.
''' </summary>
Public Class frmDemo13
    Private Sub mnuQuit_Click(sender As System.Object, e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(sender As System.Object, e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何在SelraVex和ListView之间拖放项目。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo13_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        With Grid1
            ' Redraw stays off while the grid is built and is switched back on with a Refresh at
            ' the end, so each setting does not repaint separately.
            .AutoRedraw = False
            .AllowDrop = True
            .AllowUserSort = True

            .AutoScale = True
            .ExtendLastCol = True
            .BoldFixedCell = False
            .MultiSelect = False
            .SelectionMode = SelraVex.SelectionModeEnum.ByRow
            .BackColorActiveCellSel = .BackColorSel
            .SelectionBorderColor = Color.White
            .DefaultFont = New Font("Tahoma", 8)

            ' Only fixed header row 0 is kept, so data rows start at 1; column 0 is hidden,
            ' leaving columns 1 and 2 visible.
            .Rows = 1 '删除所有现有项目
            .Cols = 3
            .Column(0).Visible = False
            .Column(1).Width = 200
            .Column(2).Width = 300

            .Cell(0, 1).Text = "Type"
            .Cell(0, 2).Text = "Value"
            .Range(0, 1, 0, 2).Alignment = SelraVex.AlignmentEnum.CenterCenter

            '填充网格
            Dim i As Integer
            For i = 1 To 5
                ' The tab splits each entry into the two values shown under Type and Value.
                .AddItem("SelraVex" & vbTab & CStr(i), True)
            Next i
            '设置网格线
            .HideGridLines = True
            .CellBorderColor = .GridColor
            ' After the loop this covers rows 1 to 5 and columns 1 to 2, so the header row keeps
            ' its own look.
            With .Range(1, 1, Grid1.Rows - 1, Grid1.Cols - 1)
                .BackColor = Color.White
                .Borders(SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.Thin
                .Borders(SelraVex.EdgeEnum.Outside) = SelraVex.LineStyleEnum.Thin
            End With
            .AutoRedraw = True
            .Refresh()
        End With

        Dim g As Graphics = Me.CreateGraphics
        ' The ListView widths are in pixels, so they are scaled from 96 DPI; at 144 DPI, 200
        ' becomes 200*144/96 = 300.
        Dim PixelsPerInch As Integer = CInt(g.DpiX)
        g.Dispose()

        With ListView1
            .AllowDrop = True
            .FullRowSelect = True
            .MultiSelect = False
            .View = View.Details
            .Font = New Font("Tahoma", 8)

            .Columns.Add("Type", CInt(200 * PixelsPerInch / 96))
            .Columns.Add("Value", CInt(300 * PixelsPerInch / 96))
            Dim i As Integer
            For i = 1 To 5
                .Items.Add(New ListViewItem(New String() {"ListView", CStr(i)}))
            Next i
        End With
    End Sub

    Private Sub Grid1_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid1.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim Row As Integer = Grid1.MouseRow
            ' Row 0 is the header, so it can never be dragged.
            If Row > 0 Then
                ' The row is selected first so the highlight matches the row being dragged, and
                ' only when it differs.
                If Grid1.ActiveCell.Row <> Row Then Grid1.Range(Row, 0, Row, 0).SelectCells()
                Grid1.DoDragDrop(New DraggedItem(Grid1, Row), DragDropEffects.Move)
            End If
        End If
    End Sub

    Private Sub Grid1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Grid1.DragDrop
        If e.Data.GetDataPresent(GetType(DraggedItem)) Then
            Dim DraggedItem As DraggedItem = CType(e.Data.GetData(GetType(DraggedItem)), DraggedItem)
            ' Grid-origin payloads are ignored here, so dragging a grid row onto the grid does
            ' nothing.
            If DraggedItem.ControlType = DraggedItem.ControlTypeEnum.ListView Then
                Grid1.AddItem(DraggedItem.Text, True)
                ' Only the newly appended last row is styled, with the same white background and
                ' thin borders that Load applies.
                With Grid1.Range(Grid1.Rows - 1, 1, Grid1.Rows - 1, Grid1.Cols - 1)
                    .BackColor = Color.White
                    .Borders(SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.Thin
                    .Borders(SelraVex.EdgeEnum.Outside) = SelraVex.LineStyleEnum.Thin
                End With
                ' The grid scrolls so the added row is in view.
                Grid1.Cell(Grid1.Rows - 1, 1).EnsureVisible()
                DraggedItem.Remove()
            End If
        End If
    End Sub

    Private Sub Grid1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Grid1.DragEnter
        If e.Data.GetDataPresent(GetType(DraggedItem)) Then
            ' Without this the effect stays None and the control refuses the drop.
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub ListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListView1.ItemDrag
        ' ItemDrag starts the drag for the ListView, whose items have no mouse-row lookup like the
        ' grid.
        ListView1.DoDragDrop(New DraggedItem(CType(e.Item, ListViewItem)), DragDropEffects.Move)
    End Sub

    Private Sub ListView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragEnter
        If e.Data.GetDataPresent(GetType(DraggedItem)) Then
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub ListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragDrop
        If e.Data.GetDataPresent(GetType(DraggedItem)) Then
            Dim DraggedItem As DraggedItem = CType(e.Data.GetData(GetType(DraggedItem)), DraggedItem)
            ' The payload's ListItem is appended only for drags that came from the grid.
            If DraggedItem.ControlType = DraggedItem.ControlTypeEnum.Grid Then
                ListView1.Items.Add(DraggedItem.ListItem)
                DraggedItem.Remove()
            End If
        End If
    End Sub

End Class
