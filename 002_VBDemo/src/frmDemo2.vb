' Builds a menu-driven table designer around one grid control, Grid1, where each menu item is a
' click handler bound through its Handles clause that forwards to a grid or selection call. File
' commands (new, open, save, import, export, page setup, print) act on Grid1 as a whole. The
' editing, border, type, mask, color, alignment, wrap, lock and printable commands act on
' Grid1.Selection, so they affect whatever range is selected at the moment of the click. The form
' keeps no fields of its own, so all document state lives in the grid, and no handler relies on
' another having run first. Several file and export calls return a Boolean that the handlers use
' only to decide whether to show a success message.
Imports SelraVex

Public Class frmDemo2

    ''' <summary>
    ''' Runs once when the form loads, before any menu can be used. It turns on row numbering and
    ''' writes the full sample paths into the two sample menu captions, so the user sees exactly
    ''' which files those items open.
    ''' </summary>
    Private Sub frmDemo2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Grid1.DisplayRowNumber = True

        ' The path built here must match the one rebuilt in mnuFLXSample_Click, and the XML line
        ' below must match mnuXMLSample_Click. If one is changed and not the other, the caption no
        ' longer names the file that is actually opened.
        mnuFLXSample.Text = Application.StartupPath + "\Sample.flx"
        mnuXMLSample.Text = Application.StartupPath + "\Sample.xml"
    End Sub

    ''' <summary>
    ''' 关于
    ''' </summary>
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程是一个功能简单的表格设计器。", vbExclamation, "演示")
    End Sub

    ''' <summary>
    ''' 新建文件
    ''' </summary>
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        ' The form asks for no confirmation before NewFile, so whatever the grid currently holds
        ' is handed straight to the grid's own handling.
        Grid1.NewFile()
    End Sub

    ''' <summary>
    ''' 打开文件
    ''' </summary>
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        ' An empty path is passed, which leaves the choice of file to OpenFile itself. Nothing is
        ' checked afterwards, so this form shows no message whether the open succeeds or not.
        Grid1.OpenFile("")
    End Sub

    ''' <summary>
    ''' 保存文件
    ''' </summary>
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        ' SaveFile returns a Boolean, and only True produces the confirmation. On False the form
        ' shows nothing.
        If Grid1.SaveFile("") Then
            MsgBox("保存成功。", vbExclamation)
        End If
    End Sub

    ''' <summary>
    ''' 导出HTML文件
    ''' </summary>
    Private Sub mnuExportToHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToHTML.Click
        ' Follows the same pattern as saving: an empty path, with a confirmation only when the
        ' call returns True.
        If Grid1.ExportToHTML("") Then
            MsgBox("输出成功。", vbExclamation)
        End If
    End Sub

    ''' <summary>
    ''' 导出Excel文件
    ''' </summary>
    Private Sub mnuExportToExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToExcel.Click
        ' The two False arguments are passed unchanged to ExportToExcel. The CSV export further
        ' down uses the same argument shape and the same values.
        If Grid1.ExportToExcel("", False, False) Then
            MsgBox("输出成功。", vbExclamation)
        End If
    End Sub

    ''' <summary>
    ''' 导出XML文件
    ''' </summary>
    Private Sub mnuExportToXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToXML.Click
        If Grid1.ExportToXML("") Then
            MsgBox("输出成功。", vbExclamation)
        End If
    End Sub

    ''' <summary>
    ''' 导入XML文件
    ''' </summary>
    Private Sub mnuLoadFromXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadFromXML.Click
        ' Unlike the export handlers, the import result is not checked, so no confirmation follows
        ' a load.
        Grid1.LoadFromXML("")
    End Sub

    ''' <summary>
    ''' 页面设置
    ''' </summary>
    Private Sub mnuPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPageSetup.Click
        ' Page setup, preview and print are the only file commands wrapped in Try. Any exception
        ' they raise is shown as a critical message box and the form keeps running, while
        ' exceptions from the other file handlers are not caught here.
        Try
            Grid1.ShowPageSetupDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' 打印预览
    ''' </summary>
    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Try
            Grid1.PrintPreview()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' 打印
    ''' </summary>
    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        Try
            Grid1.Print()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' 打开FLX示例
    ''' </summary>
    Private Sub mnuFLXSample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFLXSample.Click
        ' Opens the sample by an absolute path built from the program folder, so the result does
        ' not depend on the current directory. The string must stay in step with the caption set
        ' in the Load handler.
        Grid1.OpenFile(Application.StartupPath + "\Sample.flx")
    End Sub

    ''' <summary>
    ''' 打开XML示例
    ''' </summary>
    Private Sub mnuXMLSample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuXMLSample.Click
        ' The XML sample goes through LoadFromXML, the same call as the import command, rather
        ' than OpenFile. The path rule is the same as for the FLX sample.
        Grid1.LoadFromXML(Application.StartupPath + "\Sample.xml")
    End Sub

    ''' <summary>
    ''' 导出CSV文件
    ''' </summary>
    Private Sub mnuExportToCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToCSV.Click
        ' Uses the same argument shape and False values as the Excel export above, with a
        ' confirmation only on True.
        If Grid1.ExportToCSV("", False, False) Then
            MsgBox("输出成功。", vbExclamation)
        End If
    End Sub

    ''' <summary>
    ''' 导出PDF文件
    ''' </summary>
    Private Sub mnuExportToPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToPDF.Click
        '设置文件名，该名字将显示在pdf阅读器的标题栏中
        Grid1.PageSetup.DocumentName = "Sample Document"

        ' The DocumentName assignment comes before this call so that this export sees it. If it
        ' were moved after the call, it would not reach this export.
        If Grid1.ExportToPDF("") Then
            MsgBox("输出成功。", vbExclamation)
        End If
    End Sub

#Region "编辑"
    ''' <summary>
    ''' Closing goes through the normal Close path instead of ending the program directly.
    ''' </summary>
    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cut, copy and paste take no range from the form, so the grid's selection at click time
    ''' decides which cells are involved.
    ''' </summary>
    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        Grid1.Selection.CutData()
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Grid1.Selection.CopyData()
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        Grid1.Selection.PasteData()
    End Sub

    Private Sub mnuMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMerge.Click
        Try
            ' Any exception thrown by the merge call is shown as a critical message rather than
            ' escaping the handler.
            Grid1.Selection.Merge()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuUnmerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnmerge.Click
        Try
            ' Unmerging is done by setting MergeCells to False on the selection, not by a separate
            ' method, and it is wrapped in the same way as merging.
            Grid1.Selection.MergeCells = False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' 清除文字
    ''' 将所选单元格的内容清除掉
    ''' </summary>
    Private Sub mnuCleatText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearText.Click
        ' The menu is wired by the Handles clause naming mnuClearText, not by the method name, so
        ' the method can be renamed without breaking the menu.
        Grid1.Selection.ClearText()
    End Sub

    ''' <summary>
    ''' 清除格式
    ''' 将所选单元格的格式设置为默认值
    ''' </summary>
    Private Sub mnuClearFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearFormat.Click
        ' The three clear commands differ only in scope: ClearText removes text, ClearFormat
        ' resets formatting, and ClearAll, below, does both.
        Grid1.Selection.ClearFormat()
    End Sub

    ''' <summary>
    ''' 清除内容及格式
    ''' </summary>
    Private Sub mnuClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearAll.Click
        Grid1.Selection.ClearAll()
    End Sub


#End Region

#Region "插入行列"

    Private Sub mnuInsertRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsertRow.Click
        ' The form passes no position or count, so where rows or columns go is decided by the
        ' selection inside the grid.
        Grid1.Selection.InsertRows()
    End Sub

    Private Sub mnuInsertCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsertCol.Click
        Grid1.Selection.InsertCols()
    End Sub

#End Region

#Region "删除行列"

    Private Sub mnuDeleteRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteRow.Click
        ' Whether whole rows or whole columns are removed is chosen only by which method is
        ' called, and the range is the current selection.
        Grid1.Selection.DeleteByRow()
    End Sub

    Private Sub mnuDeleteCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCol.Click
        Grid1.Selection.DeleteByCol()
    End Sub

#End Region

#Region "隐藏行列"
    Private Sub mnuHideRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideRow.Click
        Dim r As Integer
        ' The loop runs inclusively from the first to the last selected row, so a selection of
        ' rows 3 to 5 runs r = 3, 4, 5, and a one-row selection hides exactly that row. Rows are
        ' only made invisible, not removed, so Rows and the cell contents stay unchanged.
        For r = Grid1.Selection.FirstRow To Grid1.Selection.LastRow
            Grid1.Row(r).Visible = False
        Next
    End Sub

    Private Sub mnuHideCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideCol.Click
        Dim c As Integer
        ' Uses the same inclusive loop over the selected columns; hiding leaves Cols and the data
        ' as they were.
        For c = Grid1.Selection.FirstCol To Grid1.Selection.LastCol
            Grid1.Column(c).Visible = False
        Next
    End Sub
#End Region

#Region "设置行列"
    ''' <summary>
    ''' 设置行数
    ''' </summary>
    Private Sub mnuRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRows.Click
        Dim temp As String
        ' The current row count is offered as the default text. InputBox returns an empty string
        ' when the user cancels or clears the box, and the next check treats that as doing
        ' nothing.
        temp = InputBox("请输入行数（范围1~10,000,000）：", , Grid1.Rows)

        If temp = "" Then
            Exit Sub
        End If

        Dim rows As Integer
        ' Val reads leading numeric characters and gives 0 for text with none. For example, "abc"
        ' gives 0 and "25x" gives 25, and the result is then converted to Integer on assignment.
        rows = Val(temp)

        ' Pressing OK with the default untouched yields the same count, so the assignment is
        ' skipped and the grid is not touched.
        If rows = Grid1.Rows Then
            Exit Sub
        End If

        ' Unparseable text (0), negative numbers and anything above ten million are ignored
        ' silently, with no message. For example, "0" or "-3" exits here, while "10000000" passes.
        If rows < 1 OrElse rows > 10000000 Then
            Exit Sub
        End If

        Grid1.Rows = rows
    End Sub

    ''' <summary>
    ''' 设置列数
    ''' </summary>
    Private Sub mnuCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCols.Click
        Dim temp As String
        ' Mirrors the row handler step by step, using the same default, the same empty-string
        ' exit, the same Val parsing and the same 1 to 10,000,000 range. Both handlers need
        ' changing together to keep their limits equal.
        temp = InputBox("请输入列数（范围1~10,000,000）：", , Grid1.Cols)

        If temp = "" Then
            Exit Sub
        End If

        Dim cols As Integer
        cols = Val(temp)

        If cols = Grid1.Cols Then
            Exit Sub
        End If

        If cols < 1 OrElse cols > 10000000 Then
            Exit Sub
        End If

        Grid1.Cols = cols
    End Sub
#End Region

#Region "设置字体"
    Private Sub mnuFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFont.Click
        Dim FontDialog1 As New System.Windows.Forms.FontDialog()

        ' The dialog starts from the active cell's font, but the chosen font is applied to the
        ' whole selection. Every selected cell takes the new font, even if it had a different one
        ' before.
        FontDialog1.Font = Grid1.ActiveCell.Font

        If FontDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Grid1.Selection.Font = FontDialog1.Font
        End If

        ' A new dialog is created on each click and disposed here whether or not the user
        ' confirmed.
        FontDialog1.Dispose()
    End Sub
#End Region

#Region "设置边框"
    Private Sub mnuBorder_None_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_None.Click
        ' EdgeEnum values are combined with Or into one flag set, so a single assignment styles
        ' every named edge at once. This one sets the style to None for the four outer edges, both
        ' diagonals and the inside lines.
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Left Or SelraVex.EdgeEnum.Right Or SelraVex.EdgeEnum.Top Or SelraVex.EdgeEnum.Bottom Or _
                                SelraVex.EdgeEnum.DiagonalUp Or SelraVex.EdgeEnum.DiagonalDown Or _
                                SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.None
    End Sub

    Private Sub mnuBorder_Left_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_Left.Click
        ' Each single-edge handler from here through Inside sets exactly one flag to Thin.
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Left) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_Right_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_Right.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Right) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_Top_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_Top.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Top) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_Bottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_Bottom.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Bottom) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_DiagonalDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_DiagonalDown.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.DiagonalDown) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_DiagonalUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_DiagonalUp.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.DiagonalUp) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_Inside_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_Inside.Click
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_OutsideThin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_OutsideThin.Click
        ' Only the four outer edges are in this set; Inside is not, so lines between the selected
        ' cells are not part of this assignment.
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Left Or SelraVex.EdgeEnum.Right Or SelraVex.EdgeEnum.Top Or SelraVex.EdgeEnum.Bottom) = SelraVex.LineStyleEnum.Thin
    End Sub

    Private Sub mnuBorder_OutsideThick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_OutsideThick.Click
        ' Uses the same four outer edges as the thin version, but with the Thick style.
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Left Or SelraVex.EdgeEnum.Right Or SelraVex.EdgeEnum.Top Or SelraVex.EdgeEnum.Bottom) = SelraVex.LineStyleEnum.Thick
    End Sub

    Private Sub mnuBorder_All_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorder_All.Click
        ' Covers the four outer edges plus Inside, all Thin. Neither diagonal is in this set.
        Grid1.Selection.Borders(SelraVex.EdgeEnum.Left Or SelraVex.EdgeEnum.Right Or SelraVex.EdgeEnum.Top Or SelraVex.EdgeEnum.Bottom Or _
                                SelraVex.EdgeEnum.Inside) = SelraVex.LineStyleEnum.Thin
    End Sub
#End Region

#Region "设置单元格类型"
    Private Sub mnuType_TextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_TextBox.Click
        ' Each type handler assigns one CellTypeEnum member to every selected cell. DefaultType,
        ' at the end of this region, is the reset choice.
        Grid1.Selection.CellType = CellTypeEnum.TextBox
    End Sub

    Private Sub mnuType_ComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_ComboBox.Click
        Grid1.Selection.CellType = CellTypeEnum.ComboBox
    End Sub

    Private Sub mnuType_CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_CheckBox.Click
        Grid1.Selection.CellType = CellTypeEnum.CheckBox
    End Sub

    Private Sub mnuType_Calendar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_Calendar.Click
        Grid1.Selection.CellType = CellTypeEnum.Calendar
    End Sub

    Private Sub mnuType_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_Button.Click
        Grid1.Selection.CellType = CellTypeEnum.Button
    End Sub

    Private Sub mnuType_HyperLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_HyperLink.Click
        Grid1.Selection.CellType = CellTypeEnum.HyperLink
    End Sub

    Private Sub mnuType_Time_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_Time.Click
        Grid1.Selection.CellType = CellTypeEnum.Time
    End Sub

    Private Sub mnuType_DateTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_DateTime.Click
        Grid1.Selection.CellType = CellTypeEnum.DateTime
    End Sub

    Private Sub mnuType_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuType_Default.Click
        Grid1.Selection.CellType = CellTypeEnum.DefaultType
    End Sub
#End Region

#Region "设置掩码"
    Private Sub mnuMask_None_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_None.Click
        ' MaskEnum.None and MaskEnum.DefaultMask are separate members, offered as separate menu
        ' items, and the form treats them as distinct values.
        Grid1.Selection.Mask = MaskEnum.None
    End Sub

    Private Sub mnuMask_Letter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Letter.Click
        Grid1.Selection.Mask = MaskEnum.Letter
    End Sub

    Private Sub mnuMask_Upper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Upper.Click
        Grid1.Selection.Mask = MaskEnum.Upper
    End Sub

    Private Sub mnuMask_Lower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Lower.Click
        Grid1.Selection.Mask = MaskEnum.Lower
    End Sub

    Private Sub mnuMask_Digital_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Digital.Click
        Grid1.Selection.Mask = MaskEnum.Digital
    End Sub

    Private Sub mnuMask_Numeric_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Numeric.Click
        Grid1.Selection.Mask = MaskEnum.Numeric
    End Sub

    Private Sub mnuMask_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMask_Default.Click
        Grid1.Selection.Mask = MaskEnum.DefaultMask
    End Sub
#End Region

#Region "设置单元格颜色"
    Private Sub mnuForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuForeColor.Click
        ' A fresh ColorDialog is created on each click and is not given the selection's current
        ' color first, so it opens with its own default. It is disposed whether or not a color was
        ' chosen.
        Dim ColorDialog1 As New System.Windows.Forms.ColorDialog

        If ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Grid1.Selection.ForeColor = ColorDialog1.Color
        End If

        ColorDialog1.Dispose()
    End Sub

    Private Sub mnuBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBackColor.Click
        Dim ColorDialog1 As New System.Windows.Forms.ColorDialog

        If ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Works the same way as the fore color handler, but assigns the chosen color to
            ' BackColor of the selected cells.
            Grid1.Selection.BackColor = ColorDialog1.Color
        End If

        ColorDialog1.Dispose()
    End Sub
#End Region

#Region "设置对齐方式"
    Private Sub mnuAlign_GeneralGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_GeneralGeneral.Click
        ' Each alignment handler assigns the AlignmentEnum member with the same name as its menu
        ' item. The sixteen handlers cover every pairing of General, Left, Center or Right with
        ' General, Top, Center or Bottom.
        Grid1.Selection.Alignment = AlignmentEnum.GeneralGeneral
    End Sub

    Private Sub mnuAlign_GeneralTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_GeneralTop.Click
        Grid1.Selection.Alignment = AlignmentEnum.GeneralTop
    End Sub

    Private Sub mnuAlign_GeneralCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_GeneralCenter.Click
        Grid1.Selection.Alignment = AlignmentEnum.GeneralCenter
    End Sub

    Private Sub mnuAlign_GeneralBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_GeneralBottom.Click
        Grid1.Selection.Alignment = AlignmentEnum.GeneralBottom
    End Sub

    Private Sub mnuAlign_LeftGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_LeftGeneral.Click
        Grid1.Selection.Alignment = AlignmentEnum.LeftGeneral
    End Sub

    Private Sub mnuAlign_LeftTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_LeftTop.Click
        Grid1.Selection.Alignment = AlignmentEnum.LeftTop
    End Sub

    Private Sub mnuAlign_LeftCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_LeftCenter.Click
        Grid1.Selection.Alignment = AlignmentEnum.LeftCenter
    End Sub

    Private Sub mnuAlign_LeftBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_LeftBottom.Click
        Grid1.Selection.Alignment = AlignmentEnum.LeftBottom
    End Sub

    Private Sub mnuAlign_CenterGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_CenterGeneral.Click
        Grid1.Selection.Alignment = AlignmentEnum.CenterGeneral
    End Sub

    Private Sub mnuAlign_CenterTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_CenterTop.Click
        Grid1.Selection.Alignment = AlignmentEnum.CenterTop
    End Sub

    Private Sub mnuAlign_CenterCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_CenterCenter.Click
        Grid1.Selection.Alignment = AlignmentEnum.CenterCenter
    End Sub

    Private Sub mnuAlign_CenterBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_CenterBottom.Click
        Grid1.Selection.Alignment = AlignmentEnum.CenterBottom
    End Sub

    Private Sub mnuAlign_RightGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_RightGeneral.Click
        Grid1.Selection.Alignment = AlignmentEnum.RightGeneral
    End Sub

    Private Sub mnuAlign_RightTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_RightTop.Click
        Grid1.Selection.Alignment = AlignmentEnum.RightTop
    End Sub

    Private Sub mnuAlign_RightCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_RightCenter.Click
        Grid1.Selection.Alignment = AlignmentEnum.RightCenter
    End Sub

    Private Sub mnuAlign_RightBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign_RightBottom.Click
        Grid1.Selection.Alignment = AlignmentEnum.RightBottom
    End Sub
#End Region

#Region "折行显示"
    Private Sub mnuSetWrapText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetWrapText.Click
        ' Turns wrapping on for the selected cells; the handler below turns it off for the same
        ' range.
        Grid1.Selection.WrapText = True
    End Sub

    Private Sub mnuCancelWrapText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelWrapText.Click
        Grid1.Selection.WrapText = False
    End Sub
#End Region

#Region "锁定"
    Private Sub mnuLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLock.Click
        ' Sets or clears the Locked flag on every selected cell. This form never reads the flag
        ' back.
        Grid1.Selection.Locked = True
    End Sub

    Private Sub mnuUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnlock.Click
        Grid1.Selection.Locked = False
    End Sub
#End Region

#Region "打印"
    Private Sub mnuPrintable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintable.Click
        ' Sets or clears the Printable flag on the selected cells. The print, preview and export
        ' handlers above pass no such option themselves.
        Grid1.Selection.Printable = True
    End Sub

    Private Sub mnuUnprintable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnprintable.Click
        Grid1.Selection.Printable = False
    End Sub
#End Region

End Class
