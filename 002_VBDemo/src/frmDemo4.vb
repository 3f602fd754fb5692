' Imitates a database table-design window with a grid where each row describes one column: name,
' data type, length, allow-null flag and description. The load handler sets up the grid, the type
' drop-down and sample rows, and loads the two icons that the owner-draw handler paints in column
' 0. Grid events then enforce the rules: names must be unique ignoring case, types must come from
' the list, and a chosen type resets the length. An empty row is kept at the bottom for new
' entries.
Imports SelraVex

Public Class frmDemo4
    '-----------------------------------------------------------------------------------------------------------------------
    ' 名称：frmDemo4.vb
    ' 目的：
    '       本文件演示了通过一个表格控件模仿数据库设计表的问题。
    '
    ' 说明：
    '       SelraVex控件既可用于界面任务,也可用于生成报表任务,通过本例程/GridVB4.vbp您可以学习到SelraVex控件在
    '       界面任务中的用法，其中了解了很多功能可以给表格控件增加独特的风格。
    '
    ' 版本或日期：无
    '-----------------------------------------------------------------------------------------------------------------------

    '用于在表格中显示钥匙图标
    Dim m_IconKey As Icon
    '用于在表格中显示编辑图标
    Dim m_IconEdit As Icon

    '-----------------------------------------------------------------------------------------------------------------------
    ' 名称：GetDefaultLength(String strType) As String
    ' 目的：
    '       本函数的目的是该函数根据输入的类型，确定长度的显示为什么，运行实列3中的程序，第二列为
    '       类型，当混合的输入长度的时候，长度列自动更新为缺省长度。
    '
    ' 说明：
    '       具体说明请参考《SelraVex控件使用手册.doc》。
    '
    ' 参数：
    '       strType - (I)输入的类型
    '
    ' 返回：该类型的缺省长度
    '
    ' 版本或日期：2.91, 2002-04-29
    '-----------------------------------------------------------------------------------------------------------------------
    Private Function GetDefaultLength(ByVal strType As String) As String
        ' Matching is exact and case-sensitive against lowercase names, so the caller lowercases
        ' first. For example "varchar" gives "50", while "sql_variant" and any unknown type give
        ' an empty string.
        Select Case strType
            Case "bigint"
                GetDefaultLength = "8"
            Case "binary"
                GetDefaultLength = "50"
            Case "bit"
                GetDefaultLength = "1"
            Case "char"
                GetDefaultLength = "10"
            Case "datetime"
                GetDefaultLength = "8"
            Case "decimal"
                GetDefaultLength = "9"
            Case "float"
                GetDefaultLength = "8"
            Case "image"
                GetDefaultLength = "16"
            Case "int"
                GetDefaultLength = "4"
            Case "money"
                GetDefaultLength = "8"
            Case "nchar"
                GetDefaultLength = "10"
            Case "ntext"
                GetDefaultLength = "16"
            Case "numeric"
                GetDefaultLength = "9"
            Case "nvarchar"
                GetDefaultLength = "50"
            Case "real"
                GetDefaultLength = "4"
            Case "smalldatetime"
                GetDefaultLength = "4"
            Case "smallint"
                GetDefaultLength = "2"
            Case "smallmoney"
                GetDefaultLength = "4"
            Case "sql_variant"
                GetDefaultLength = ""
            Case "text"
                GetDefaultLength = "16"
            Case "timestamp"
                GetDefaultLength = "8"
            Case "tinyint"
                GetDefaultLength = "1"
            Case "uniqueidentifier"
                GetDefaultLength = "50"
            Case "varbinary"
                GetDefaultLength = "50"
            Case "varchar"
                GetDefaultLength = "50"
            Case Else
                GetDefaultLength = ""
        End Select
    End Function

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程模仿SQL Server企业管理器中设计表的窗口，通过本例程您可以学习到SelraVex控件各种事件的用法。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    ''' <summary>
    ''' Only the name and length columns report a mask violation here. The type column also has a
    ''' letter mask but shows no message.
    ''' </summary>
    Private Sub Grid1_MaskError(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.MaskErrorEventArgs) Handles Grid1.MaskError
        Select Case e.Col
            Case 1
                MsgBox("列名只能输入字母和数字。", MsgBoxStyle.Critical)
            Case 3
                MsgBox("长度只能输入数字。", MsgBoxStyle.Critical)
        End Select
    End Sub

    Private Sub Grid1_LeaveCell(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.LeaveCellEventArgs) Handles Grid1.LeaveCell
        Dim i As Integer
        Dim strCellText As String

        ' Row 0 is the header row, so leaving it needs no checks.
        If e.Row = 0 Then
            Exit Sub
        End If

        '-------- 该段代码用于阻止在一个表中出现两个相同的列名 --Start--
        If e.Col = 1 Then
            ' The name is trimmed and uppercased, so "tel" and "Tel" count as the same name. Empty
            ' names skip the check, so any number of blank rows can sit below the data.
            strCellText = UCase(Trim(Grid1.Cell(e.Row, 1).Text))

            If strCellText <> "" Then
                ' The scan skips the current row by checking the rows above it here and the rows
                ' below it next. Typing "tel" in a new row under "Tel" finds the match and cancels
                ' leaving the cell, so the duplicate has to be fixed first.
                For i = 1 To e.Row - 1
                    If UCase(Grid1.Cell(i, 1).Text) = strCellText Then
                        MsgBox("列 '" & Grid1.Cell(e.Row, 1).Text & "' 已经存在。", MsgBoxStyle.Critical)
                        e.Cancel = True
                        Exit Sub
                    End If
                Next

                For i = e.Row + 1 To Grid1.Rows - 1
                    If UCase(Grid1.Cell(i, 1).Text) = strCellText Then
                        MsgBox("列 '" & Grid1.Cell(e.Row, 1).Text & "' 已经存在。", MsgBoxStyle.Critical)
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
            End If
        End If
        '-------- 该段代码用于阻止在一个表中出现两个相同的列名 --End--

        If e.Col = 1 Then
            If Trim(Grid1.Cell(e.Row, 1).Text) <> "" Then
                ' A newly named column with no type gets char, length 10 (what GetDefaultLength
                ' gives for char) and allow-null ticked.
                If UCase(Grid1.Cell(e.Row, 2).Text) = "" Then
                    Grid1.Cell(e.Row, 2).Text = "char"
                    Grid1.Cell(e.Row, 3).Text = "10"
                    Grid1.Cell(e.Row, 4).Text = "1"
                End If
            End If
        ElseIf e.Col = 2 Then
            ' Blank rows with no name or type pass. Otherwise FindItem returns -1 when the typed
            ' type is not one of the drop-down entries, and leaving the cell is cancelled.
            If Grid1.Cell(e.Row, 1).Text <> "" OrElse Grid1.Cell(e.Row, 2).Text <> "" Then
                If Grid1.ComboBox(2).FindItem(Trim(Grid1.Cell(e.Row, 2).Text), 0, False) = -1 Then
                    MsgBox("输入项必须与列表中的一项相匹配。", MsgBoxStyle.Critical)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub Grid1_EditRow(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.EditRowEventArgs) Handles Grid1.EditRow
        Dim iTemp As Integer

        ' Editing the last row appends a blank one, so there is always an empty row to type into.
        ' The caret position is saved around AddItem and put back afterwards, so the cell being
        ' edited keeps it.
        If e.Row = Grid1.Rows - 1 Then
            iTemp = Grid1.SelectionStart
            Grid1.AddItem("", True)
            Grid1.SelectionStart = iTemp
        End If
    End Sub

    Private Sub Grid1_CellChanging(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.CellChangingEventArgs) Handles Grid1.CellChanging
        If e.Col = 2 Then
            ' Each type change overwrites the length with the type's default, even if a length was
            ' already typed. An empty allow-null cell is ticked, while an existing value is kept.
            Grid1.Cell(e.Row, 3).Text = GetDefaultLength(LCase(Grid1.Cell(e.Row, 2).Text))
            If Grid1.Cell(e.Row, 4).Text = "" Then
                Grid1.Cell(e.Row, 4).Text = "1"
            End If
        End If
    End Sub

    Private Sub Grid1_OwnerDrawCell(ByVal Sender As System.Object, ByVal e As SelraVex.Grid.OwnerDrawCellEventArgs) Handles Grid1.OwnerDrawCell
        ' Column 0 is the marker column. The row holding the active cell shows the edit icon. Row
        ' 1 shows the key icon unless it is the active row. For a cell 20 wide at Left 0, the
        ' 16-pixel icon is drawn at x = 2.
        If e.Col = 0 AndAlso e.Row > 0 Then
            If e.Row = Grid1.ActiveCell.Row Then
                '画表格中显示编辑标记的图标
                API.DrawIconEx(e.hDC, e.Bounds.Left + (e.Bounds.Width - 16) / 2, e.Bounds.Top + (e.Bounds.Height - 16) / 2, m_IconEdit.Handle, 16, 16, 0, 0, API.DI_NORMAL)
            ElseIf e.Row = 1 Then
                '画表格中显示主键/外键的图标
                API.DrawIconEx(e.hDC, e.Bounds.Left + (e.Bounds.Width - 16) / 2, e.Bounds.Top + (e.Bounds.Height - 16) / 2, m_IconKey.Handle, 16, 16, 0, 0, API.DI_NORMAL)
            End If
        End If
    End Sub

    Private Sub frmDemo4_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        '释放资源
        m_IconKey.Dispose()
        ' The icons are assigned in the load handler. They are released here because the form
        ' keeps them for every repaint.
        m_IconEdit.Dispose()
    End Sub

    Private Sub frmDemo4_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim grd As Grid

        m_IconKey = My.Resources.ICON3
        m_IconEdit = My.Resources.ICON4

        grd = Grid1
        ' Redraw is off while the layout is built and switched back on at the end, so the grid
        ' repaints once.
        grd.AutoRedraw = False
        ' Six columns give the icon column 0 plus the five data columns named below.
        grd.Cols = 6
        grd.AutoScale = True
        grd.DisplayFocusRect = False
        ' Owner draw makes the grid raise OwnerDrawCell, which paints the icons.
        grd.DrawMode = DrawModeEnum.OwnerDraw
        grd.ExtendLastCol = True
        grd.BoldFixedCell = False
        grd.AllowUserPaste = ClipboardDataEnum.Text
        grd.AdditionalSettings = OptionSettingsEnum.NoVerticalSizing
        grd.DefaultFont = New Font("Tahoma", 8)
        grd.Cell(0, 1).Text = "列名"
        grd.Cell(0, 2).Text = "数据类型"
        grd.Cell(0, 3).Text = "长度"
        grd.Cell(0, 4).Text = "允许空"
        grd.Cell(0, 5).Text = "描述"
        grd.Column(1).CellType = CellTypeEnum.TextBox
        grd.Column(2).CellType = CellTypeEnum.ComboBox
        grd.Column(3).CellType = CellTypeEnum.TextBox
        grd.Column(4).CellType = CellTypeEnum.CheckBox
        grd.Column(5).CellType = CellTypeEnum.TextBox
        ' The letter masks and the digit mask produce the MaskError events handled above. Length
        ' allows three digits with no decimals, so at most 999.
        grd.Column(1).Mask = MaskEnum.Letter
        grd.Column(2).Mask = MaskEnum.Letter
        grd.Column(3).Mask = MaskEnum.Digital
        grd.Column(3).DecimalLength = 0
        grd.Column(1).MaxLength = 16
        grd.Column(2).MaxLength = 16
        grd.Column(3).MaxLength = 3
        grd.Column(0).Width = 20
        grd.Column(1).Width = 140
        grd.Column(2).Width = 120
        grd.Column(3).Width = 80
        grd.Column(4).Width = 80
        grd.Column(5).Width = 150
        grd.AutoRedraw = True

        ' These 25 entries are the same type names that GetDefaultLength knows, and the
        ' type-column check in LeaveCell accepts only these entries. Adding a type means updating
        ' both places.
        Grid1.ComboBox(2).AutoComplete = True
        Grid1.ComboBox(2).DropDownFont = New Font("Tahoma", 8)
        With Grid1.ComboBox(2).Items
            .Clear()
            .Add("bigint")
            .Add("binary")
            .Add("bit")
            .Add("char")
            .Add("datetime")
            .Add("decimal")
            .Add("float")
            .Add("image")
            .Add("int")
            .Add("money")
            .Add("nchar")
            .Add("ntext")
            .Add("numeric")
            .Add("nvarchar")
            .Add("real")
            .Add("smalldatetime")
            .Add("smallint")
            .Add("smallmoney")
            .Add("sql_variant")
            .Add("text")
            .Add("timestamp")
            .Add("tinyint")
            .Add("uniqueidentifier")
            .Add("varbinary")
            .Add("varchar")
        End With

        With Grid1
            ' Setting Rows to 1 leaves only the header. Each AddItem string is tab-separated and
            ' fills columns 1 to 5 in order, with "0" or "1" for the allow-null check box.
            .Rows = 1
            ' 给表格中添加几行，模仿数据库中设计表的情况
            '
            .AddItem("SupplierCode" & vbTab & "char" & vbTab & "5" & vbTab & "0" & vbTab & "供应商代码", False)
            .AddItem("SupplierName" & vbTab & "varchar" & vbTab & "50" & vbTab & "0" & vbTab & "供应商名称", False)
            .AddItem("Address" & vbTab & "varchar" & vbTab & "50" & vbTab & "1" & vbTab & "地址", False)
            .AddItem("Tel" & vbTab & "varchar" & vbTab & "20" & vbTab & "1" & vbTab & "电话", False)
            .AddItem("Fax" & vbTab & "varchar" & vbTab & "20" & vbTab & "1" & vbTab & "传真", False)
            .AddItem("Email" & vbTab & "varchar" & vbTab & "30" & vbTab & "1" & vbTab & "电子邮箱", False)
            .AddItem("LogUser" & vbTab & "varchar" & vbTab & "16" & vbTab & "0" & vbTab & "操作员代码", False)
            .AddItem("LogType" & vbTab & "char" & vbTab & "1" & vbTab & "0" & vbTab & "修改标志", False)
            .AddItem("LogDateTime" & vbTab & "datetime" & vbTab & "8" & vbTab & "0" & vbTab & "修改日期", False)
            ' Raising the row count pads the table with empty rows after the nine sample columns.
            .Rows = 30
        End With
    End Sub

End Class
