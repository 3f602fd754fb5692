' Binds a grid control to an in-memory product table and turns its category column into a
' drop-down that shows names from a second lookup table. The Load handler builds and fills both
' tables, binds the grid, and then sets headers, widths and the combo box; the headers are set
' after binding. The menu items' check marks are the shared state: most handlers flip a check and
' copy it onto a grid option. The LeaveRow handler reads the Verify Data and Allow New checks to
' decide whether the user may leave a row that has empty required fields.
Imports SelraVex

Public Class frmDemo10


  ''' <summary>
  ''' Created and filled in Load and bound as the grid's data source, so rows added or deleted in
  ''' the grid go through this table.
  ''' </summary>
  Private productTable As DataTable
  ''' <summary>
  ''' Used only as the combo box's data source; its byte ID column has the same type as the product
  ''' table's Category column.
  ''' </summary>
  Private categoryTable As DataTable

  Private Sub mnuAllowFilter_Click(sender As Object, e As EventArgs) Handles mnuAllowFilter.Click
    ' The menu check mark holds the state, and the grid option is copied from it after each
    ' toggle.
    mnuAllowFilter.Checked = Not mnuAllowFilter.Checked
    Grid1.AllowFilter = mnuAllowFilter.Checked
  End Sub

  Private Sub mnuAllowUserSort_Click(sender As Object, e As EventArgs) Handles mnuAllowUserSort.Click
    mnuAllowUserSort.Checked = Not mnuAllowUserSort.Checked

    Grid1.AllowUserSort = mnuAllowUserSort.Checked

    ' Turning user sorting off also clears any sort already applied, so rows do not stay in an
    ' order the user can no longer change.
    If Grid1.AllowUserSort = False Then Grid1.RemoveSort()

  End Sub

  Private Sub mnuRemoveSort_Click(sender As Object, e As EventArgs) Handles mnuRemoveSort.Click
    Grid1.RemoveSort()
  End Sub

  Private Sub mnuAllowNew_Click(sender As Object, e As EventArgs) Handles mnuAllowNew.Click
    ' The current cell edit is finished before the new-row option changes.
    Grid1.EndCurrentEdit()

    mnuAllowNew.Checked = Not mnuAllowNew.Checked
    Grid1.AllowNew = mnuAllowNew.Checked
  End Sub

  Private Sub mnuNullText_Click(sender As Object, e As EventArgs) Handles mnuNullText.Click
    mnuNullText.Checked = Not mnuNullText.Checked
    If mnuNullText.Checked = True Then
      ' This text is shown in cells whose value is null, and Refresh repaints the grid so the
      ' change shows at once.
      Grid1.NullText = "(Null)"
    Else
      Grid1.NullText = ""
    End If
    Grid1.Refresh()
  End Sub

  Private Sub mnuVerifyData_Click(sender As Object, e As EventArgs) Handles mnuVerifyData.Click
    ' Only the check mark changes here; Grid1_LeaveRow reads it when the user leaves a row.
    mnuVerifyData.Checked = Not mnuVerifyData.Checked
  End Sub

  Private Sub mnuAddNew_Click(sender As Object, e As EventArgs) Handles mnuAddNew.Click
    ' The pending edit is finished first, and the new row is then added through the grid's list
    ' manager rather than the DataTable.
    Grid1.EndCurrentEdit()

    Grid1.ListManager.AddNew()
  End Sub

  Private Sub mnuDeleteRows_Click(sender As Object, e As EventArgs) Handles mnuDeleteRows.Click
    ' The handler answers No to cancel the deletion in Grid1_BeforeUserDeleteRow.
    Grid1.Selection.DeleteByRow()
  End Sub

  Private Sub mnuQuit_Click(sender As Object, e As EventArgs) Handles mnuQuit.Click
    Me.Close()
  End Sub

  Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
    MsgBox("本例程演示如何将SelraVex表格控件绑定到数据源。", MsgBoxStyle.Exclamation, "演示")
  End Sub

  Private Sub frmDemo10_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    'Create 2 DataTables..
    '- productTable as the product table
    '- categoryTable as look up of product category

    '
    'Prepare product datatable and look up category table
    '
    '--create product table
    Me.productTable = New DataTable
    'define columns
    Me.productTable.Columns.Add("Product ID", GetType(System.Int32))
    Me.productTable.Columns.Add("Product Name", GetType(System.String))
    ' Stored as Byte to match categoryTable's ID column, so the combo box can match a stored value
    ' to a name.
    Me.productTable.Columns.Add("Category", GetType(System.Byte))
    Me.productTable.Columns.Add("Unit Price", GetType(System.Double))
    Me.productTable.Columns.Add("Discontinued", GetType(System.Boolean))

    '--create look up category table
    Me.categoryTable = New DataTable
    Me.categoryTable.Columns.Add("ID", GetType(System.Byte))
    Me.categoryTable.Columns.Add("Name", GetType(System.String))

    '--populate product table by 40 records
    Me.productTable.Rows.Add(1, "Chai", 0, 18, False)
    ' Values follow the column order above, and the third value is a category ID: 0 here shows as
    ' "Beverages" in the grid.
    Me.productTable.Rows.Add(2, "Chang", 0, 19, False)
    Me.productTable.Rows.Add(3, "Aniseed Syrup", 1, 10, False)
    Me.productTable.Rows.Add(4, "Chef Anton's Cajun Seasoning", 1, 22, True)
    Me.productTable.Rows.Add(5, "Chef Anton's Gumbo Mix", 1, 21.35, True)
    Me.productTable.Rows.Add(6, "Grandma's Boysenberry Spread", 1, 25, False)
    Me.productTable.Rows.Add(7, "Uncle Bob's Organic Dried Pears", 6, 30, False)
    Me.productTable.Rows.Add(8, "Northwoods Cranberry Sauce", 1, 40, False)
    Me.productTable.Rows.Add(9, "Mishi Kobe Niku", 5, 97, True)
    Me.productTable.Rows.Add(10, "Ikura", 7, 31, True)
    Me.productTable.Rows.Add(11, "Queso Cabrales", 3, 21, False)
    Me.productTable.Rows.Add(12, "Queso Manchego La Pastora", 3, 38, False)
    Me.productTable.Rows.Add(13, "Konbu", 7, 6, False)
    Me.productTable.Rows.Add(14, "Tofu", 6, 23.25, False)
    Me.productTable.Rows.Add(15, "Genen Shouyu", 1, 15.5, False)
    Me.productTable.Rows.Add(16, "Pavlova", 2, 17.45, False)
    Me.productTable.Rows.Add(17, "Alice Mutton", 5, 39, True)
    Me.productTable.Rows.Add(18, "Carnarvon Tigers", 7, 62.5, False)
    Me.productTable.Rows.Add(19, "Teatime Chocolate Biscuits", 2, 9.2, False)
    Me.productTable.Rows.Add(20, "Sir Rodney's Marmalade", 2, 81, False)
    Me.productTable.Rows.Add(21, "Sir Rodney's Scones", 2, 10, False)
    Me.productTable.Rows.Add(22, "Nord-Ost Matjeshering", 7, 25.89, False)
    Me.productTable.Rows.Add(23, "Gorgonzola Telino", 3, 12.5, False)
    Me.productTable.Rows.Add(24, "Mascarpone Fabioli", 3, 32, False)
    Me.productTable.Rows.Add(25, "Geitost", 3, 2.5, False)
    Me.productTable.Rows.Add(26, "Sasquatch Ale", 0, 14, False)
    Me.productTable.Rows.Add(27, "Steeleye Stout", 0, 18, False)
    Me.productTable.Rows.Add(28, "Inlagd Sill", 7, 19, False)
    Me.productTable.Rows.Add(29, "Gravad lax", 7, 26, False)
    Me.productTable.Rows.Add(30, "Chartreuse verte", 0, 18, False)
    Me.productTable.Rows.Add(31, "Boston Crab Meat", 7, 18.4, False)
    Me.productTable.Rows.Add(32, "Jack's New England Clam Chowder", 7, 9.65, False)
    Me.productTable.Rows.Add(33, "Singaporean Hokkien Fried Mee", 4, 14, True)
    Me.productTable.Rows.Add(34, "Ipoh Coffee", 0, 46, False)
    Me.productTable.Rows.Add(35, "Gula Malacca", 1, 19.45, False)
    Me.productTable.Rows.Add(36, "Spegesild", 7, 12, False)
    Me.productTable.Rows.Add(37, "Zaanse koeken", 2, 9.5, False)
    Me.productTable.Rows.Add(38, "Chocolade", 2, 12.75, False)
    Me.productTable.Rows.Add(39, "Maxilaku", 2, 20, False)
    Me.productTable.Rows.Add(40, "Outback Lager", 0, 15, False)


    '--populate category table
    Me.categoryTable.Rows.Add(0, "Beverages")
    Me.categoryTable.Rows.Add(1, "Condiments")
    Me.categoryTable.Rows.Add(2, "Confections")
    Me.categoryTable.Rows.Add(3, "Dairy Products")
    Me.categoryTable.Rows.Add(4, "Grains/Cereals")
    Me.categoryTable.Rows.Add(5, "Meat/Poultry")
    Me.categoryTable.Rows.Add(6, "Produce")
    Me.categoryTable.Rows.Add(7, "Seafood")

    'Assign DataTables as datasource..
    Grid1.DataSource = Me.productTable

    'Enable AutoScale..
    Grid1.AutoScale = True

    'Set Grid1 properties ..
    Grid1.BoldFixedCell = False 'Make no Fixed Cells Bold..
    ' Column 0 is a narrow fixed column that shows the row arrow, so data column n of the table is
    ' grid column n + 1.
    Grid1.DisplayFocusRect = False 'dont display Focus Rect 
    Grid1.DisplayRowArrow = True 'Display Row Arrow
    Grid1.ExtendLastCol = True 'Extend last column to fit the grid width

    ' Sorting starts off and filtering starts on; the menu handlers change these later.
    Grid1.AllowUserSort = False
    Grid1.AllowFilter = True

    ' Turns off vertical sizing in the grid.
    Grid1.AdditionalSettings = OptionSettingsEnum.NoVerticalSizing

    Grid1.DefaultFont = New System.Drawing.Font("Tahoma", 8)

    'Set Row and Col Size..
    Grid1.Row(0).Height = 22
    ' Row 0 is the header row, and columns 1 to 5 follow the table's order: ID, name, category,
    ' price, discontinued.
    Grid1.Cell(0, 1).Text = "产品编号"
    Grid1.Cell(0, 2).Text = "产品名称"
    Grid1.Cell(0, 3).Text = "类别"
    Grid1.Cell(0, 4).Text = "单价"
    Grid1.Cell(0, 5).Text = "已终止"

    Grid1.Column(0).Width = 16
    Grid1.Column(1).Width = 80
    Grid1.Column(2).Width = 220
    Grid1.Column(3).Width = 120
    Grid1.Column(4).Width = 80
    Grid1.Column(5).Width = 80


    'Set Cell property.. 
    Grid1.Column(1).Alignment = SelraVex.AlignmentEnum.CenterCenter
    ' Column 3 is Category, which holds a byte ID but shows a name picked from a list.
    Grid1.Column(3).Alignment = SelraVex.AlignmentEnum.LeftCenter
    Grid1.Column(3).CellType = CellTypeEnum.ComboBox

    'Set column(3) as masked edit with Digit only masking ..
    Grid1.Column(3).Mask = MaskEnum.Digital

    'Set column(3) as ComboBox ..
    Grid1.Column(3).CellType = CellTypeEnum.ComboBox


    ' The combo box for column 3 maps each stored ID to a name; for example, a cell holding 3
    ' shows "Dairy Products".
    Dim objCombo As SelraVex.ComboBox
    objCombo = Grid1.ComboBox(3)
    objCombo.DropDownFont = New System.Drawing.Font("Tahoma", 8) 'Set the DropDownFont of the ComboBox

    objCombo.DataSource = Me.categoryTable 'Set DataTable as DataSource.
    objCombo.ValueMember = "ID" 'Set Value Member
    objCombo.DisplayMember = "Name" 'Set Display Member
    objCombo.Locked = True 'Combobox is only dropdown
    objCombo.AutoComplete = True 'Enable Searching 

    'Refresh Grid1..
    Grid1.Refresh()

  End Sub

  Private Sub Grid1_BeforeUserDeleteRow(ByVal Sender As Object, ByVal e As SelraVex.Grid.BeforeUserDeleteRowEventArgs) Handles Grid1.BeforeUserDeleteRow

    Dim iAnswer As MsgBoxResult
    ' Answering No sets Cancel and the rows stay; any other answer lets the deletion go ahead.
    iAnswer = MsgBox("您确定要删除选中的行？", MsgBoxStyle.Question + MsgBoxStyle.YesNo)

    If iAnswer = MsgBoxResult.No Then
      e.Cancel = True
    End If

  End Sub

  Private Sub Grid1_LeaveRow(ByVal Sender As Object, ByVal e As SelraVex.Grid.LeaveRowEventArgs) Handles Grid1.LeaveRow

    If Me.mnuVerifyData.Checked = True Then
      ' Row 0 is the header and is never checked.
      If e.Row < 1 Then Exit Sub

      ' Every data row is checked, except the last grid row when Allow New is checked. For
      ' example, if Rows is 42, row 41 is skipped only while Allow New is on.
      If e.Row <> Grid1.Rows - 1 OrElse Me.mnuAllowNew.Checked = False Then
        ' The fields are checked in order: name, then category, then price, and only the first
        ' empty one is reported. Cancel keeps the user on the row, and the product ID is not
        ' checked.
        If Grid1.Cell(e.Row, 2).Text = "" Then
          e.Cancel = True
          MsgBox("[产品名称] 不能为空，请重新输入。", MsgBoxStyle.Exclamation)
        ElseIf Grid1.Cell(e.Row, 3).Text = "" Then
          e.Cancel = True
          MsgBox("[类别] 不能为空，请重新输入。", MsgBoxStyle.Exclamation)
        ElseIf Grid1.Cell(e.Row, 4).Text = "" Then
          e.Cancel = True
          MsgBox("[单价] 不能为空，请重新输入。", MsgBoxStyle.Exclamation)
        End If
      End If
    End If

  End Sub

  Private Sub Grid1_MaskError(ByVal Sender As Object, ByVal e As SelraVex.Grid.MaskErrorEventArgs) Handles Grid1.MaskError

    ' Only columns 1 and 4 give a message; mask errors in other columns, including the
    ' digit-masked column 3, pass without one.
    If e.Col = 1 Then
      MsgBox("[产品编号] 列只能输入数字。", MsgBoxStyle.Exclamation)
    ElseIf e.Col = 4 Then
      MsgBox("[单价] 列只能输入数字。", MsgBoxStyle.Exclamation)
    End If

  End Sub
End Class
