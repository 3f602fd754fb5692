' Builds a small tree of folders and files in a SelraVex grid and lets the user reshape it through
' a right-click menu. The Load handler fills a fixed array of level, image key and text records,
' sets up the columns, header and images, then adds the records in array order with their levels.
' The mouse handler selects the clicked tree cell, enables menu items from the selected node's
' state and shows the menu. Each menu handler then acts on Grid1.Tree.SelectedNode, so it depends
' on that earlier selection. Two check boxes switch tree images and lines on and off.
Imports SelraVex

Public Class frmDemo14

    ''' <summary>
    ''' One row to be added: its depth in the tree, a key into the grid's image list, and
    ''' tab-separated cell text.
    ''' </summary>
    Private Structure NodeData
        Public Level As Integer
        Public ImageKey As String
        Public Text As String
    End Structure

    Private Sub frmDemo14_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Sixteen records, indices 0 to 15; the loop below runs to UBound, so adding a record
        ' means raising this bound too.
        Dim Items(15) As NodeData

        ' Each Text joins the name, the current time, a type and, for files, a size with tabs, in
        ' the order of the header captions set in row 0; folder rows have no size part. Each
        ' record is at most one level deeper than the one before it, e.g. Release at level 2
        ' follows Bin at 1, and My Project drops back to 1.
        Items(0).Level = 0 : Items(0).ImageKey = "Folder" : Items(0).Text = "TreeDemo" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(1).Level = 1 : Items(1).ImageKey = "Folder" : Items(1).Text = "Bin" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(2).Level = 2 : Items(2).ImageKey = "Folder" : Items(2).Text = "Release" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(3).Level = 3 : Items(3).ImageKey = "File" : Items(3).Text = "SelraVex.dll" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "应用程序扩展" & vbTab & "625 KB"
        Items(4).Level = 3 : Items(4).ImageKey = "File" : Items(4).Text = "TreeDemo.exe" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "应用程序" & vbTab & "25 KB"
        Items(5).Level = 1 : Items(5).ImageKey = "Folder" : Items(5).Text = "My Project" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(6).Level = 2 : Items(6).ImageKey = "File" : Items(6).Text = "AssemblyInfo.vb" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Basic Source File" & vbTab & "2 KB"
        Items(7).Level = 2 : Items(7).ImageKey = "File" : Items(7).Text = "Resources.resx" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & ".NET Managed Resources File" & vbTab & "6 KB"
        Items(8).Level = 2 : Items(8).ImageKey = "File" : Items(8).Text = "Settings.settings" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Studio Settings-Designer File" & vbTab & "1 KB"
        Items(9).Level = 1 : Items(9).ImageKey = "Folder" : Items(9).Text = "Form" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(10).Level = 2 : Items(10).ImageKey = "File" : Items(10).Text = "Form1.Designer.vb" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Basic Source File" & vbTab & "3 KB"
        Items(11).Level = 2 : Items(11).ImageKey = "File" : Items(11).Text = "Form1.resx" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & ".NET Managed Resources File" & vbTab & "7 KB"
        Items(12).Level = 2 : Items(12).ImageKey = "File" : Items(12).Text = "Form1.vb" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Basic Source File" & vbTab & "2 KB"
        Items(13).Level = 1 : Items(13).ImageKey = "Folder" : Items(13).Text = "Class" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "文件夹"
        Items(14).Level = 2 : Items(14).ImageKey = "File" : Items(14).Text = "Node.vb" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Basic Source File" & vbTab & "12 KB"
        Items(15).Level = 2 : Items(15).ImageKey = "File" : Items(15).Text = "Nodes.vb" & vbTab & Format(Now, "yyyy/MM/dd HH:mm") & vbTab & "Visual Basic Source File" & vbTab & "6 KB"

        With Grid1
            ' Redraw stays off while the columns, images and all rows are set up, and is turned
            ' back on before a single Refresh at the end.
            .AutoRedraw = False
            .AutoScale = True
            .ExtendLastCol = True
            .MultiSelect = False
            .AllowUserPaste = ClipboardDataEnum.None
            .HighLightMode = HighLightModeEnum.Raised
            .SelectionBorderColor = Color.White
            .DefaultRowHeight = 20
            ' Column 0 is a narrow, 15-wide column with no caption; columns 1 to 4 carry the name,
            ' date, type and size captions.
            .Cols = 5
            ' Only the header row exists before the loop; AddItem adds one row per record.
            .Rows = 1
            .DefaultFont = New Font("Tahoma", 8)
            .Cell(0, 1).Text = "名称"
            .Cell(0, 2).Text = "修改日期"
            .Cell(0, 3).Text = "类型"
            .Cell(0, 4).Text = "大小"
            .Column(0).Width = 15
            .Column(1).Width = 200
            .Column(2).Width = 110
            .Column(3).Width = 230
            .Column(4).Width = 80
            ' Sizes such as "625 KB" are right-aligned in the last column.
            .Column(4).Alignment = AlignmentEnum.RightCenter
            ' These keys must match the ImageKey values used in the records, "Folder" and "File".
            .Images.Add(My.Resources.Folder, "Folder")
            .Images.Add(My.Resources.File, "File")
            .Tree.ShowImages = True
            .Tree.ShowLines = False

            Dim i As Integer
            For i = 0 To UBound(Items)
                .AddItem(Items(i).Level, Items(i).Text, Items(i).ImageKey)
            Next

            .AutoRedraw = True
            .Refresh()
        End With
    End Sub

    Private Sub Grid1_MouseDown(ByVal Sender As Object, _
             ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid1.MouseDown
        With Grid1
            ' Right clicks are ignored while a cell editor is open.
            If .EditorVisible = False Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim Cell As SelraVex.Cell
                    Cell = .HitTest(e.X, e.Y)
                    If Cell IsNot Nothing Then
                        ' Only a cell in the tree column, at or below Tree.Row, opens the menu;
                        ' clicks in other columns or above that row do nothing.
                        If Cell.Row >= .Tree.Row AndAlso Cell.Col = .Tree.Col Then
                            ' Selecting just the clicked cell before SelectedNode is read makes
                            ' the menu act on the row under the pointer rather than an earlier
                            ' selection.
                            .Range(Cell.Row, Cell.Col, Cell.Row, Cell.Col).SelectCells()
                            Dim Node As Node = .Tree.SelectedNode
                            If Node IsNot Nothing Then
                                ' Expand and Collapse are offered only opposite to the node's
                                ' current state, and together with ExpandAll only for a node that
                                ' has children; a leaf gets all three disabled.
                                If Node.Nodes.Count > 0 Then
                                    If Node.Expanded Then
                                        mnuExpand.Enabled = False
                                        mnuCollapse.Enabled = True
                                    Else
                                        mnuExpand.Enabled = True
                                        mnuCollapse.Enabled = False
                                    End If
                                    mnuExpandAll.Enabled = True
                                Else
                                    mnuExpand.Enabled = False
                                    mnuCollapse.Enabled = False
                                    mnuExpandAll.Enabled = False
                                End If
                                ' The level 0 node keeps Remove and Insert disabled, and Insert
                                ' goes through Node.Parent. mnuAdd is never changed here, so it
                                ' keeps whatever state it has elsewhere.
                                If Node.Level = 0 Then
                                    mnuRemove.Enabled = False
                                    mnuInsert.Enabled = False
                                Else
                                    mnuRemove.Enabled = True
                                    mnuInsert.Enabled = True
                                End If
                                ' MousePosition is in screen coordinates, which is what this Show
                                ' overload takes.
                                ContextMenuStrip1.Show(MousePosition.X, MousePosition.Y)
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub mnuExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExpand.Click
        ' Like every menu handler below, this uses whatever SelectedNode holds at click time,
        ' normally the cell selected in Grid1_MouseDown.
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            Node.Expand()
        End If
    End Sub

    Private Sub mnuExpandAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpandAll.Click
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            Node.ExpandAll()
        End If
    End Sub

    Private Sub mnuCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            Node.Collapse()
        End If
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            ' Works on the selected node's own Nodes collection, unlike Insert, which works on its
            ' parent's.
            Node.Nodes.Add(1, "File")
        End If
    End Sub

    Private Sub mnuInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInsert.Click
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            ' The new node goes into the parent's collection at the selected node's Index and
            ' takes the same image key, so it lands at the selected node's position among its
            ' siblings.
            Node.Parent.Nodes.Insert(Node.Index, Node.ImageKey)
        End If
    End Sub

    Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
        Dim Node As Node = Grid1.Tree.SelectedNode
        If Node IsNot Nothing Then
            Node.Remove()
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Refresh repaints the grid so the change shows at once; the same applies to ShowLines
        ' below.
        Grid1.Tree.ShowImages = CheckBox1.Checked
        Grid1.Refresh()
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Grid1.Tree.ShowLines = CheckBox2.Checked
        Grid1.Refresh()
    End Sub

End Class
