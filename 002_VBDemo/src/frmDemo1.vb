Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms
Imports SelraVex

Partial Public Class frmDemo1
    Inherits System.Windows.Forms.Form

    Private m_IconNote As Icon
    Private m_IconEarth As Icon
    Dim dropdownGrid As SelraVex.Grid
    ''' <summary>
    ''' Inside VBDemo this name resolves to VBDemo.ToolStripDropDown, the composited subclass,
    ''' not the Windows Forms class.
    ''' </summary>
    Dim dropDown As ToolStripDropDown
    ''' <summary>
    ''' Both dropdownGrid and the combo column bind to this table, so it must be filled before
    ''' InitializeDropDownGrid runs.
    ''' </summary>
    Private demoTable As DataTable = New DataTable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' 创建示例数据表
        CreateDemoTable()

        'Add any initialization after the InitializeComponent() call
        InitializeDropDownGrid()

        ' This must follow InitializeDropDownGrid, because the host wraps dropdownGrid. It
        ' must also run before Load, which hands dropDown to the combo column.
        InitializeDropDown()

    End Sub

    Private Sub CreateDemoTable()
        ' 创建示例数据表
        demoTable = New DataTable()
        ' ID is the ValueMember written back by the drop-down and matched when it opens.
        demoTable.Columns.Add("ID", GetType(Integer))
        ' These column names are looked up by string for visibility, width and DisplayMember,
        ' so renaming them needs the same change there.
        demoTable.Columns.Add("演示程序", GetType(String))
        demoTable.Columns.Add("描述", GetType(String))

        ' 添加示例数据
        demoTable.Rows.Add(1, "Demo1", "单元格类型")
        demoTable.Rows.Add(2, "Demo2", "设计器")
        demoTable.Rows.Add(3, "Demo3", "属性框")
        demoTable.Rows.Add(4, "Demo4", "SQL Server企业管理器")
        demoTable.Rows.Add(5, "Demo5", "图表")
        demoTable.Rows.Add(6, "Demo6", "图片单元格")
        demoTable.Rows.Add(7, "Demo7", "排序")
        demoTable.Rows.Add(8, "Demo8", "虚表")
        demoTable.Rows.Add(9, "Demo9", "报表标题")
        demoTable.Rows.Add(10, "Demo10", "绑定数据源")
        demoTable.Rows.Add(11, "Demo11", "OwnerDraw模式")
        demoTable.Rows.Add(12, "Demo12", "条形码")
        demoTable.Rows.Add(13, "Demo13", "拖放")
        demoTable.Rows.Add(14, "Demo14", "树状表格")
        demoTable.Rows.Add(15, "Demo15", "分页显示")
    End Sub

    Private Sub InitializeDropDownGrid()
        ' 创建下拉表格
        dropdownGrid = New SelraVex.Grid()
        AddHandler dropdownGrid.Click, AddressOf dropdownGrid_Click
        AddHandler dropdownGrid.KeyDown, AddressOf dropdownGrid_KeyDown
        ' 配置下拉表格的外观
        dropdownGrid.AutoRedraw = False
        dropdownGrid.BorderStyle = BorderStyleEnum.FixedSingle
        dropdownGrid.SelectionMode = SelectionModeEnum.ByRow
        ' 设置边框颜色
        dropdownGrid.BorderColor = Color.Gray
        dropdownGrid.GridColor = Color.White
        dropdownGrid.CellBorderColor = Color.Gray
        dropdownGrid.SelectionBorderColor = Color.White
        ' Alpha 60 makes the highlight translucent, so the selected row's text stays readable.
        dropdownGrid.BackColorSel = Color.FromArgb(60, 0, 120, 215)
        dropdownGrid.BackColorActiveCellSel = Color.FromArgb(60, 0, 120, 215)
        dropdownGrid.BackColorFixedSel = Color.FromArgb(240, 240, 240)
        dropdownGrid.BackColorFixed = Color.FromArgb(240, 240, 240)
        dropdownGrid.AutoScale = True
        dropdownGrid.MultiSelect = False
        dropdownGrid.ExtendLastCol = True
        dropdownGrid.BoldFixedCell = False
        dropdownGrid.DisplayClientBorder = False
        dropdownGrid.DefaultFont = New Font("Tahoma", 8)
        dropdownGrid.CellPadding = 3
        dropdownGrid.Locked = True

        ' 绑定数据源
        dropdownGrid.DataSource = demoTable

        ' 设置列宽
        dropdownGrid.Column(0).Visible = False
        ' Column 0 is the fixed column, so ID lands in column 1 and the program name in column
        ' 2.
        dropdownGrid.Column("ID").Visible = False
        dropdownGrid.Column("演示程序").Width = 100

        ' 设置内边框虚线
        dropdownGrid.Range(1, 2, dropdownGrid.Rows - 1, 2).Borders(EdgeEnum.Left) = LineStyleEnum.Dot

        dropdownGrid.AutoRedraw = True
        dropdownGrid.Refresh()
    End Sub

    Public Sub InitializeDropDown()
        Dim host As ToolStripControlHost
        Dim g As Graphics

        ' 创建ToolStripControlHost包裹下拉表格
        host = New ToolStripControlHost(dropdownGrid)
        host.Dock = DockStyle.Fill
        host.AutoSize = False
        host.Margin = New Padding(0)

        ' Only DpiY is read, to scale the 300-pixel width: at 144 DPI it becomes 450. The
        ' height is nine default rows plus 2 pixels.
        g = CreateGraphics()

        ' 创建ToolStripDropDown
        dropDown = New ToolStripDropDown()
        ' With AutoSize off, the explicit Size is kept.
        dropDown.AutoSize = False
        dropDown.Size = New Size(CInt(300 * g.DpiY / 96), dropdownGrid.DefaultRowHeight * 9 + 2)
        dropDown.LayoutStyle = ToolStripLayoutStyle.Table
        dropDown.Padding = New Padding(0)

        ' 将ToolStripControlHost添加到ToolStripDropDown
        dropDown.Items.Add(host)

        g.Dispose()
    End Sub

    ''' <summary>
    ''' MouseRow &gt; 0 ignores clicks on the header row. The popup closes first, then the
    ''' selected row's ID becomes the combo value.
    ''' </summary>
    Private Sub dropdownGrid_Click(ByVal Sender As Object, ByVal e As EventArgs)
        ' 鼠标单击事件
        If dropdownGrid.MouseRow > 0 Then
            dropDown.Close()
            Grid1.ComboBox(Grid1.ActiveCell.Col).Value = dropdownGrid.Cell(dropdownGrid.ActiveCell.Row, "ID").IntegerValue
        End If
    End Sub

    ''' <summary>
    ''' Only Enter commits. Row 0 is the header and is never committed.
    ''' </summary>
    Private Sub dropdownGrid_KeyDown(ByVal Sender As Object, ByVal e As KeyEventArgs)
        ' Enter键
        If e.KeyCode = Keys.Enter AndAlso dropdownGrid.ActiveCell.Row > 0 Then
            dropDown.Close()
            Grid1.ComboBox(Grid1.ActiveCell.Col).Value = dropdownGrid.Cell(dropdownGrid.ActiveCell.Row, "ID").IntegerValue
        End If
    End Sub

    ''' <summary>
    ''' The icons are loaded in Load and released with the form.
    ''' </summary>
    Private Sub frmDemo1_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        m_IconNote.Dispose()
        m_IconEarth.Dispose()
    End Sub

    Private Sub frmDemo1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_IconNote = My.Resources.ICON1
        m_IconEarth = My.Resources.ICON2

        With Grid1
            .AutoRedraw = False
            ' Column 0 is the hidden fixed column; columns 1 to 6 hold the six cell types.
            .Cols = 7
            .AutoScale = True
            .DefaultFont = New Font("Tahoma", 8)
            .DisplayFocusRect = False
            .ExtendLastCol = True
            'Setting the EnableVisualStyles property to False, otherwise, the background color
            'of the fixed cells will be "white" in Window XP.
            .EnableVisualStyles = False
            ' OwnerDraw is what raises OwnerDrawCell, so the header icons depend on it.
            .DrawMode = DrawModeEnum.OwnerDraw
            .BorderStyle = BorderStyleEnum.FixedSingle
            .FixedRowColStyle = FixedRowColStyleEnum.Flat
            .ScrollBarStyle = ScrollBarStyleEnum.Flat
            .AllowUserPaste = ClipboardDataEnum.TextAndFormat
            .BackColorFixed = Color.FromArgb(90, 158, 214)
            .BackColorFixedSel = Color.FromArgb(110, 180, 230)
            .BackColorBkg = Color.FromArgb(90, 158, 214)
            .BackColor1 = Color.FromArgb(231, 235, 247)
            .BackColor2 = Color.FromArgb(239, 243, 255)
            .BackColorScrollBar = Color.FromArgb(239, 243, 255)
            .CellBorderColorFixed = Color.Black
            .GridColor = Color.FromArgb(148, 190, 231)

            'Setting the column type and data
            'Setting column captions.
            .Cell(0, 1).Text = "TextBox"
            .Cell(0, 2).Text = "ComboBox"
            .Cell(0, 3).Text = "CheckBox"
            .Cell(0, 4).Text = "Calendar"
            .Cell(0, 5).Text = "Button"
            .Cell(0, 6).Text = "HyperLink"

            'Setting column cell types
            .Column(1).CellType = CellTypeEnum.TextBox
            .Column(2).CellType = CellTypeEnum.ComboBox
            .Column(3).CellType = CellTypeEnum.CheckBox
            .Column(4).CellType = CellTypeEnum.Calendar
            .Column(5).CellType = CellTypeEnum.Button
            .Column(6).CellType = CellTypeEnum.HyperLink

            'Setting column widths
            .Column(0).Visible = False
            .Column(1).Width = 100
            .Column(2).Width = 100
            .Column(3).Width = 70
            .Column(4).Width = 90
            .Column(5).Width = 100
            .Column(6).Width = 140

            'Setting the items of column ComboBox
            Dim cboGrid As SelraVex.ComboBox = .ComboBox(2)
            cboGrid.Locked = True
            ' 绑定数据源
            cboGrid.DataSource = demoTable
            ' The cell value is the ID, while the program name is what is shown.
            cboGrid.ValueMember = "ID"
            cboGrid.DisplayMember = "演示程序"
            ' The combo uses this drop-down grid as its list.
            cboGrid.ToolStripDropDown = dropDown

            .AutoRedraw = True
            .Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Column 5 is the only Button column, so the active cell is the file cell. Cancelling
    ''' leaves its text unchanged, and the dialog is disposed either way.
    ''' </summary>
    Private Sub Grid1_ButtonClick(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.ButtonClickEventArgs) Handles Grid1.ButtonClick
        Dim oFile As OpenFileDialog = New OpenFileDialog()
        oFile.Title = "打开文件"
        oFile.Filter = "所有文件(*.*)|*.*"

        If oFile.ShowDialog() = DialogResult.OK Then
            Grid1.ActiveCell.Text = oFile.FileName
        End If

        oFile.Dispose()
    End Sub

    ''' <summary>
    ''' Selects the list row that matches the current cell. The cell text is compared with
    ''' column 1, the hidden ID, so combo cells hold IDs, like the "1" written by mnuAddData.
    ''' Empty text (Len treats Nothing as empty) selects row 1 and scrolls to the top. An
    ''' unmatched value leaves the previous selection.
    ''' </summary>
    Private Sub Grid1_ComboDropDown(ByVal Sender As Object, ByVal e As SelraVex.Grid.ComboDropDownEventArgs) Handles Grid1.ComboDropDown
        Dim i As Integer
        Dim strTemp As String

        strTemp = Grid1.ActiveCell.Text

        If Len(strTemp) = 0 Then
            dropdownGrid.TopRow = 1
            dropdownGrid.Row(1).SelectCells()
        Else
            With dropdownGrid
                For i = 1 To .Rows - 1
                    If .Cell(i, 1).Text = strTemp Then
                        'Adjust the line below to position
                        'an item in the drop down window.
                        .Row(i).SelectCells()
                        Exit For
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only the header cells of columns 1 and 6 are drawn here; every other cell leaves Handled
    ''' false and the grid paints it itself. The 18 pixels hold a 16-pixel icon plus a 2-pixel
    ''' gap, and icon and text are centred together. For example, a width of 100 and a text
    ''' width of 40 give iTextX = Left + 21, so the text starts at Left + 39.
    ''' </summary>
    Private Sub Grid1_OwnerDrawCell(ByVal Sender As Object, ByVal e As SelraVex.Grid.OwnerDrawCellEventArgs) Handles Grid1.OwnerDrawCell
        Dim rc As API.RECT
        Dim iTextX As Integer

        If e.Row = 0 Then
            If e.Col = 1 Or e.Col = 6 Then 'Column Text and Hyper Link
                'Get the start x coordinate of the column text.
                iTextX = e.Bounds.Left + (e.Bounds.Width - API.GetTextWidth(e.hDC, CStr(Grid1.Cell(e.Row, e.Col).Text.Clone())) - 18) / 2
                'Make up the Rect where the text locates.
                API.SetRect(rc, iTextX + 18, e.Bounds.Top, e.Bounds.Right, e.Bounds.Bottom)
                'Draw the Icon
                If e.Col = 1 Then 'Column Text
                    ' (Height - 16) / 2 centres the 16-pixel icon vertically: a height of 24
                    ' puts it 4 pixels below Top.
                    API.DrawIconEx(e.hDC, iTextX, e.Bounds.Top + (e.Bounds.Height - 16) / 2, m_IconNote.Handle, 16, 16, 0, 0, API.DI_NORMAL)
                Else 'Column Hyper Link
                    API.DrawIconEx(e.hDC, iTextX, e.Bounds.Top + (e.Bounds.Height - 16) / 2, m_IconEarth.Handle, 16, 16, 0, 0, API.DI_NORMAL)
                End If
                'Drawing text
                'hDC: the specified device context
                'pcString: the string to be drawn.
                'cchText: the number of characters in pcString. if this parameter is -1, pcString is assumed to be a pointer to a null-terminated string.
                'lprc: Pointer to a RECTL structure that contains the rectangle, in logical coordinates, in which the text is to be formatted.
                'uFormat: DrawText format Flag
                API.DrawText(e.hDC, CStr(Grid1.Cell(e.Row, e.Col).Text.Clone()), -1, rc, API.DT_VCENTER Or API.DT_SINGLELINE)
                ' Handled tells the grid this header is already drawn.
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub mnuAddData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddData.Click
        Dim i As Integer
        'Locate the AutoRedraw property and set AutoRedraw to false.
        'It will speed the adding process up.
        Grid1.AutoRedraw = False

        'Set row count to 1. Faster than .RemoveAll method.
        'Set the number of rows.
        Grid1.Rows = 1
        ' Row 0 is the header, so 5001 rows give data rows 1 to 5000.
        Grid1.Rows = 5001

        'Set the properites of each cell of each row
        For i = 1 To 5000
            'Set the text of the cell,same as the row number.
            Grid1.Cell(i, 1).Text = "Row " & i
            ' "1" is an ID from demoTable, so every row shows Demo1.
            Grid1.Cell(i, 2).Text = "1"
            Grid1.Cell(i, 3).Text = "1"
            ' The date uses the current culture's short format.
            Grid1.Cell(i, 4).Text = Now.ToShortDateString()
            Grid1.Cell(i, 5).Text = "C:\Readme.TXT"
            Grid1.Cell(i, 6).Text = "http://www.sample-grid.example/cn"
        Next

        ' Redraw the grid. Don't forget to set the AutoRedraw
        ' property back, then the Refresh method is invoked.
        Grid1.AutoRedraw = True
        Grid1.Refresh()

        MsgBox("添加完成。", MsgBoxStyle.Exclamation, Nothing)
    End Sub

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何为不同的列设置不同的单元格类型，以及如何快速添加数据。", MsgBoxStyle.Exclamation, "演示")
    End Sub
End Class
