<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDemo2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Grid1 = New SelraVex.Grid()
        MenuStrip1 = New MenuStrip()
        mnuFile = New ToolStripMenuItem()
        mnuNew = New ToolStripMenuItem()
        mnuOpen = New ToolStripMenuItem()
        mnuSave = New ToolStripMenuItem()
        ToolStripMenuItem1 = New ToolStripSeparator()
        mnuExportToExcel = New ToolStripMenuItem()
        mnuExportToCSV = New ToolStripMenuItem()
        mnuExportToHTML = New ToolStripMenuItem()
        mnuExportToPDF = New ToolStripMenuItem()
        mnuExportToXML = New ToolStripMenuItem()
        mnuLoadFromXML = New ToolStripMenuItem()
        ToolStripMenuItem2 = New ToolStripSeparator()
        mnuPageSetup = New ToolStripMenuItem()
        mnuPrintPreview = New ToolStripMenuItem()
        mnuPrint = New ToolStripMenuItem()
        ToolStripMenuItem3 = New ToolStripSeparator()
        mnuFLXSample = New ToolStripMenuItem()
        mnuXMLSample = New ToolStripMenuItem()
        ToolStripMenuItem4 = New ToolStripSeparator()
        mnuQuit = New ToolStripMenuItem()
        mnuEdit = New ToolStripMenuItem()
        mnuCut = New ToolStripMenuItem()
        mnuCopy = New ToolStripMenuItem()
        mnuPaste = New ToolStripMenuItem()
        ToolStripMenuItem5 = New ToolStripSeparator()
        mnuMerge = New ToolStripMenuItem()
        mnuUnmerge = New ToolStripMenuItem()
        ToolStripMenuItem6 = New ToolStripSeparator()
        mnuClear = New ToolStripMenuItem()
        mnuClearText = New ToolStripMenuItem()
        mnuClearFormat = New ToolStripMenuItem()
        mnuClearAll = New ToolStripMenuItem()
        ToolStripMenuItem7 = New ToolStripSeparator()
        mnuInsertRow = New ToolStripMenuItem()
        mnuInsertCol = New ToolStripMenuItem()
        ToolStripMenuItem8 = New ToolStripSeparator()
        mnuDeleteRow = New ToolStripMenuItem()
        mnuDeleteCol = New ToolStripMenuItem()
        ToolStripMenuItem9 = New ToolStripSeparator()
        mnuHideRow = New ToolStripMenuItem()
        mnuHideCol = New ToolStripMenuItem()
        ToolStripMenuItem10 = New ToolStripSeparator()
        mnuRows = New ToolStripMenuItem()
        mnuCols = New ToolStripMenuItem()
        mnuProperties = New ToolStripMenuItem()
        mnuFont = New ToolStripMenuItem()
        mnuBorder = New ToolStripMenuItem()
        mnuBorder_None = New ToolStripMenuItem()
        mnuBorder_Left = New ToolStripMenuItem()
        mnuBorder_Right = New ToolStripMenuItem()
        mnuBorder_Top = New ToolStripMenuItem()
        mnuBorder_Bottom = New ToolStripMenuItem()
        mnuBorder_DiagonalUp = New ToolStripMenuItem()
        mnuBorder_DiagonalDown = New ToolStripMenuItem()
        mnuBorder_Inside = New ToolStripMenuItem()
        mnuBorder_OutsideThin = New ToolStripMenuItem()
        mnuBorder_OutsideThick = New ToolStripMenuItem()
        mnuBorder_All = New ToolStripMenuItem()
        mnuType = New ToolStripMenuItem()
        mnuType_TextBox = New ToolStripMenuItem()
        mnuType_ComboBox = New ToolStripMenuItem()
        mnuType_CheckBox = New ToolStripMenuItem()
        mnuType_Calendar = New ToolStripMenuItem()
        mnuType_Button = New ToolStripMenuItem()
        mnuType_HyperLink = New ToolStripMenuItem()
        mnuType_Time = New ToolStripMenuItem()
        mnuType_DateTime = New ToolStripMenuItem()
        mnuType_Default = New ToolStripMenuItem()
        mnuMask = New ToolStripMenuItem()
        mnuMask_None = New ToolStripMenuItem()
        mnuMask_Letter = New ToolStripMenuItem()
        mnuMask_Upper = New ToolStripMenuItem()
        mnuMask_Lower = New ToolStripMenuItem()
        mnuMask_Digital = New ToolStripMenuItem()
        mnuMask_Numeric = New ToolStripMenuItem()
        mnuMask_Default = New ToolStripMenuItem()
        mnuAlignment = New ToolStripMenuItem()
        mnuAlign_GeneralGeneral = New ToolStripMenuItem()
        mnuAlign_GeneralTop = New ToolStripMenuItem()
        mnuAlign_GeneralCenter = New ToolStripMenuItem()
        mnuAlign_GeneralBottom = New ToolStripMenuItem()
        mnuAlign_LeftGeneral = New ToolStripMenuItem()
        mnuAlign_LeftTop = New ToolStripMenuItem()
        mnuAlign_LeftCenter = New ToolStripMenuItem()
        mnuAlign_LeftBottom = New ToolStripMenuItem()
        mnuAlign_CenterGeneral = New ToolStripMenuItem()
        mnuAlign_CenterTop = New ToolStripMenuItem()
        mnuAlign_CenterCenter = New ToolStripMenuItem()
        mnuAlign_CenterBottom = New ToolStripMenuItem()
        mnuAlign_RightGeneral = New ToolStripMenuItem()
        mnuAlign_RightTop = New ToolStripMenuItem()
        mnuAlign_RightCenter = New ToolStripMenuItem()
        mnuAlign_RightBottom = New ToolStripMenuItem()
        mnuForeColor = New ToolStripMenuItem()
        mnuBackColor = New ToolStripMenuItem()
        ToolStripMenuItem11 = New ToolStripSeparator()
        mnuSetWrapText = New ToolStripMenuItem()
        mnuCancelWrapText = New ToolStripMenuItem()
        ToolStripMenuItem12 = New ToolStripSeparator()
        mnuLock = New ToolStripMenuItem()
        mnuUnlock = New ToolStripMenuItem()
        ToolStripMenuItem13 = New ToolStripSeparator()
        mnuPrintable = New ToolStripMenuItem()
        mnuUnprintable = New ToolStripMenuItem()
        mnuAbout = New ToolStripMenuItem()
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' Grid1
        ' 
        Grid1.Dock = DockStyle.Fill
        Grid1.Location = New Point(0, 25)
        Grid1.Name = "Grid1"
        Grid1.Size = New Size(629, 411)
        Grid1.TabIndex = 0
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {mnuFile, mnuEdit, mnuProperties, mnuAbout})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(629, 25)
        MenuStrip1.TabIndex = 1
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' mnuFile
        ' 
        mnuFile.DropDownItems.AddRange(New ToolStripItem() {mnuNew, mnuOpen, mnuSave, ToolStripMenuItem1, mnuExportToExcel, mnuExportToCSV, mnuExportToHTML, mnuExportToPDF, mnuExportToXML, mnuLoadFromXML, ToolStripMenuItem2, mnuPageSetup, mnuPrintPreview, mnuPrint, ToolStripMenuItem3, mnuFLXSample, mnuXMLSample, ToolStripMenuItem4, mnuQuit})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New Size(58, 21)
        mnuFile.Text = "文件(&F)"
        ' 
        ' mnuNew
        ' 
        mnuNew.Name = "mnuNew"
        mnuNew.Size = New Size(171, 22)
        mnuNew.Text = "新建"
        ' 
        ' mnuOpen
        ' 
        mnuOpen.Name = "mnuOpen"
        mnuOpen.Size = New Size(171, 22)
        mnuOpen.Text = "打开 ..."
        ' 
        ' mnuSave
        ' 
        mnuSave.Name = "mnuSave"
        mnuSave.Size = New Size(171, 22)
        mnuSave.Text = "保存 ..."
        ' 
        ' ToolStripMenuItem1
        ' 
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        ToolStripMenuItem1.Size = New Size(168, 6)
        ' 
        ' mnuExportToExcel
        ' 
        mnuExportToExcel.Name = "mnuExportToExcel"
        mnuExportToExcel.Size = New Size(171, 22)
        mnuExportToExcel.Text = "导出Excel文件 ..."
        ' 
        ' mnuExportToCSV
        ' 
        mnuExportToCSV.Name = "mnuExportToCSV"
        mnuExportToCSV.Size = New Size(171, 22)
        mnuExportToCSV.Text = "导出CSV文件 ..."
        ' 
        ' mnuExportToHTML
        ' 
        mnuExportToHTML.Name = "mnuExportToHTML"
        mnuExportToHTML.Size = New Size(171, 22)
        mnuExportToHTML.Text = "导出HTML文件 ..."
        ' 
        ' mnuExportToPDF
        ' 
        mnuExportToPDF.Name = "mnuExportToPDF"
        mnuExportToPDF.Size = New Size(171, 22)
        mnuExportToPDF.Text = "导出PDF文件 ..."
        ' 
        ' mnuExportToXML
        ' 
        mnuExportToXML.Name = "mnuExportToXML"
        mnuExportToXML.Size = New Size(171, 22)
        mnuExportToXML.Text = "导出XML文件 ..."
        ' 
        ' mnuLoadFromXML
        ' 
        mnuLoadFromXML.Name = "mnuLoadFromXML"
        mnuLoadFromXML.Size = New Size(171, 22)
        mnuLoadFromXML.Text = "导入XML文件 ..."
        ' 
        ' ToolStripMenuItem2
        ' 
        ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        ToolStripMenuItem2.Size = New Size(168, 6)
        ' 
        ' mnuPageSetup
        ' 
        mnuPageSetup.Name = "mnuPageSetup"
        mnuPageSetup.Size = New Size(171, 22)
        mnuPageSetup.Text = "页面设置(&S)"
        ' 
        ' mnuPrintPreview
        ' 
        mnuPrintPreview.Name = "mnuPrintPreview"
        mnuPrintPreview.Size = New Size(171, 22)
        mnuPrintPreview.Text = "打印预览(&V)"
        ' 
        ' mnuPrint
        ' 
        mnuPrint.Name = "mnuPrint"
        mnuPrint.Size = New Size(171, 22)
        mnuPrint.Text = "打印(&P)"
        ' 
        ' ToolStripMenuItem3
        ' 
        ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        ToolStripMenuItem3.Size = New Size(168, 6)
        ' 
        ' mnuFLXSample
        ' 
        mnuFLXSample.Name = "mnuFLXSample"
        mnuFLXSample.Size = New Size(171, 22)
        mnuFLXSample.Text = "Sample.flx"
        ' 
        ' mnuXMLSample
        ' 
        mnuXMLSample.Name = "mnuXMLSample"
        mnuXMLSample.Size = New Size(171, 22)
        mnuXMLSample.Text = "Sample.xml"
        ' 
        ' ToolStripMenuItem4
        ' 
        ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        ToolStripMenuItem4.Size = New Size(168, 6)
        ' 
        ' mnuQuit
        ' 
        mnuQuit.Name = "mnuQuit"
        mnuQuit.Size = New Size(171, 22)
        mnuQuit.Text = "退出(&Q)"
        ' 
        ' mnuEdit
        ' 
        mnuEdit.DropDownItems.AddRange(New ToolStripItem() {mnuCut, mnuCopy, mnuPaste, ToolStripMenuItem5, mnuMerge, mnuUnmerge, ToolStripMenuItem6, mnuClear, ToolStripMenuItem7, mnuInsertRow, mnuInsertCol, ToolStripMenuItem8, mnuDeleteRow, mnuDeleteCol, ToolStripMenuItem9, mnuHideRow, mnuHideCol, ToolStripMenuItem10, mnuRows, mnuCols})
        mnuEdit.Name = "mnuEdit"
        mnuEdit.Size = New Size(59, 21)
        mnuEdit.Text = "编辑(&E)"
        ' 
        ' mnuCut
        ' 
        mnuCut.Name = "mnuCut"
        mnuCut.Size = New Size(136, 22)
        mnuCut.Text = "剪切"
        ' 
        ' mnuCopy
        ' 
        mnuCopy.Name = "mnuCopy"
        mnuCopy.Size = New Size(136, 22)
        mnuCopy.Text = "复制"
        ' 
        ' mnuPaste
        ' 
        mnuPaste.Name = "mnuPaste"
        mnuPaste.Size = New Size(136, 22)
        mnuPaste.Text = "粘贴"
        ' 
        ' ToolStripMenuItem5
        ' 
        ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        ToolStripMenuItem5.Size = New Size(133, 6)
        ' 
        ' mnuMerge
        ' 
        mnuMerge.Name = "mnuMerge"
        mnuMerge.Size = New Size(136, 22)
        mnuMerge.Text = "合并单元格"
        ' 
        ' mnuUnmerge
        ' 
        mnuUnmerge.Name = "mnuUnmerge"
        mnuUnmerge.Size = New Size(136, 22)
        mnuUnmerge.Text = "取消合并"
        ' 
        ' ToolStripMenuItem6
        ' 
        ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        ToolStripMenuItem6.Size = New Size(133, 6)
        ' 
        ' mnuClear
        ' 
        mnuClear.DropDownItems.AddRange(New ToolStripItem() {mnuClearText, mnuClearFormat, mnuClearAll})
        mnuClear.Name = "mnuClear"
        mnuClear.Size = New Size(136, 22)
        mnuClear.Text = "清除"
        ' 
        ' mnuClearText
        ' 
        mnuClearText.Name = "mnuClearText"
        mnuClearText.Size = New Size(100, 22)
        mnuClearText.Text = "文字"
        ' 
        ' mnuClearFormat
        ' 
        mnuClearFormat.Name = "mnuClearFormat"
        mnuClearFormat.Size = New Size(100, 22)
        mnuClearFormat.Text = "格式"
        ' 
        ' mnuClearAll
        ' 
        mnuClearAll.Name = "mnuClearAll"
        mnuClearAll.Size = New Size(100, 22)
        mnuClearAll.Text = "全部"
        ' 
        ' ToolStripMenuItem7
        ' 
        ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        ToolStripMenuItem7.Size = New Size(133, 6)
        ' 
        ' mnuInsertRow
        ' 
        mnuInsertRow.Name = "mnuInsertRow"
        mnuInsertRow.Size = New Size(136, 22)
        mnuInsertRow.Text = "插入行"
        ' 
        ' mnuInsertCol
        ' 
        mnuInsertCol.Name = "mnuInsertCol"
        mnuInsertCol.Size = New Size(136, 22)
        mnuInsertCol.Text = "插入列"
        ' 
        ' ToolStripMenuItem8
        ' 
        ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        ToolStripMenuItem8.Size = New Size(133, 6)
        ' 
        ' mnuDeleteRow
        ' 
        mnuDeleteRow.Name = "mnuDeleteRow"
        mnuDeleteRow.Size = New Size(136, 22)
        mnuDeleteRow.Text = "删除行"
        ' 
        ' mnuDeleteCol
        ' 
        mnuDeleteCol.Name = "mnuDeleteCol"
        mnuDeleteCol.Size = New Size(136, 22)
        mnuDeleteCol.Text = "删除列"
        ' 
        ' ToolStripMenuItem9
        ' 
        ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        ToolStripMenuItem9.Size = New Size(133, 6)
        ' 
        ' mnuHideRow
        ' 
        mnuHideRow.Name = "mnuHideRow"
        mnuHideRow.Size = New Size(136, 22)
        mnuHideRow.Text = "隐藏行"
        ' 
        ' mnuHideCol
        ' 
        mnuHideCol.Name = "mnuHideCol"
        mnuHideCol.Size = New Size(136, 22)
        mnuHideCol.Text = "隐藏列"
        ' 
        ' ToolStripMenuItem10
        ' 
        ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        ToolStripMenuItem10.Size = New Size(133, 6)
        ' 
        ' mnuRows
        ' 
        mnuRows.Name = "mnuRows"
        mnuRows.Size = New Size(136, 22)
        mnuRows.Text = "设置行数"
        ' 
        ' mnuCols
        ' 
        mnuCols.Name = "mnuCols"
        mnuCols.Size = New Size(136, 22)
        mnuCols.Text = "设置列数"
        ' 
        ' mnuProperties
        ' 
        mnuProperties.DropDownItems.AddRange(New ToolStripItem() {mnuFont, mnuBorder, mnuType, mnuMask, mnuAlignment, mnuForeColor, mnuBackColor, ToolStripMenuItem11, mnuSetWrapText, mnuCancelWrapText, ToolStripMenuItem12, mnuLock, mnuUnlock, ToolStripMenuItem13, mnuPrintable, mnuUnprintable})
        mnuProperties.Name = "mnuProperties"
        mnuProperties.Size = New Size(59, 21)
        mnuProperties.Text = "属性(P)"
        ' 
        ' mnuFont
        ' 
        mnuFont.Name = "mnuFont"
        mnuFont.Size = New Size(160, 22)
        mnuFont.Text = "字体"
        ' 
        ' mnuBorder
        ' 
        mnuBorder.DropDownItems.AddRange(New ToolStripItem() {mnuBorder_None, mnuBorder_Left, mnuBorder_Right, mnuBorder_Top, mnuBorder_Bottom, mnuBorder_DiagonalUp, mnuBorder_DiagonalDown, mnuBorder_Inside, mnuBorder_OutsideThin, mnuBorder_OutsideThick, mnuBorder_All})
        mnuBorder.Name = "mnuBorder"
        mnuBorder.Size = New Size(160, 22)
        mnuBorder.Text = "边框"
        ' 
        ' mnuBorder_None
        ' 
        mnuBorder_None.Name = "mnuBorder_None"
        mnuBorder_None.Size = New Size(163, 22)
        mnuBorder_None.Text = "None"
        ' 
        ' mnuBorder_Left
        ' 
        mnuBorder_Left.Name = "mnuBorder_Left"
        mnuBorder_Left.Size = New Size(163, 22)
        mnuBorder_Left.Text = "Left"
        ' 
        ' mnuBorder_Right
        ' 
        mnuBorder_Right.Name = "mnuBorder_Right"
        mnuBorder_Right.Size = New Size(163, 22)
        mnuBorder_Right.Text = "Right"
        ' 
        ' mnuBorder_Top
        ' 
        mnuBorder_Top.Name = "mnuBorder_Top"
        mnuBorder_Top.Size = New Size(163, 22)
        mnuBorder_Top.Text = "Top"
        ' 
        ' mnuBorder_Bottom
        ' 
        mnuBorder_Bottom.Name = "mnuBorder_Bottom"
        mnuBorder_Bottom.Size = New Size(163, 22)
        mnuBorder_Bottom.Text = "Bottom"
        ' 
        ' mnuBorder_DiagonalUp
        ' 
        mnuBorder_DiagonalUp.Name = "mnuBorder_DiagonalUp"
        mnuBorder_DiagonalUp.Size = New Size(163, 22)
        mnuBorder_DiagonalUp.Text = "DiagonalUp"
        ' 
        ' mnuBorder_DiagonalDown
        ' 
        mnuBorder_DiagonalDown.Name = "mnuBorder_DiagonalDown"
        mnuBorder_DiagonalDown.Size = New Size(163, 22)
        mnuBorder_DiagonalDown.Text = "DiagonalDown"
        ' 
        ' mnuBorder_Inside
        ' 
        mnuBorder_Inside.Name = "mnuBorder_Inside"
        mnuBorder_Inside.Size = New Size(163, 22)
        mnuBorder_Inside.Text = "Inside"
        ' 
        ' mnuBorder_OutsideThin
        ' 
        mnuBorder_OutsideThin.Name = "mnuBorder_OutsideThin"
        mnuBorder_OutsideThin.Size = New Size(163, 22)
        mnuBorder_OutsideThin.Text = "Outside (Thin)"
        ' 
        ' mnuBorder_OutsideThick
        ' 
        mnuBorder_OutsideThick.Name = "mnuBorder_OutsideThick"
        mnuBorder_OutsideThick.Size = New Size(163, 22)
        mnuBorder_OutsideThick.Text = "Outside (Thick)"
        ' 
        ' mnuBorder_All
        ' 
        mnuBorder_All.Name = "mnuBorder_All"
        mnuBorder_All.Size = New Size(163, 22)
        mnuBorder_All.Text = "All"
        ' 
        ' mnuType
        ' 
        mnuType.DropDownItems.AddRange(New ToolStripItem() {mnuType_TextBox, mnuType_ComboBox, mnuType_CheckBox, mnuType_Calendar, mnuType_Button, mnuType_HyperLink, mnuType_Time, mnuType_DateTime, mnuType_Default})
        mnuType.Name = "mnuType"
        mnuType.Size = New Size(160, 22)
        mnuType.Text = "单元格类型"
        ' 
        ' mnuType_TextBox
        ' 
        mnuType_TextBox.Name = "mnuType_TextBox"
        mnuType_TextBox.Size = New Size(141, 22)
        mnuType_TextBox.Text = "TextBox"
        ' 
        ' mnuType_ComboBox
        ' 
        mnuType_ComboBox.Name = "mnuType_ComboBox"
        mnuType_ComboBox.Size = New Size(141, 22)
        mnuType_ComboBox.Text = "ComboBox"
        ' 
        ' mnuType_CheckBox
        ' 
        mnuType_CheckBox.Name = "mnuType_CheckBox"
        mnuType_CheckBox.Size = New Size(141, 22)
        mnuType_CheckBox.Text = "CheckBox"
        ' 
        ' mnuType_Calendar
        ' 
        mnuType_Calendar.Name = "mnuType_Calendar"
        mnuType_Calendar.Size = New Size(141, 22)
        mnuType_Calendar.Text = "Calendar"
        ' 
        ' mnuType_Button
        ' 
        mnuType_Button.Name = "mnuType_Button"
        mnuType_Button.Size = New Size(141, 22)
        mnuType_Button.Text = "Button"
        ' 
        ' mnuType_HyperLink
        ' 
        mnuType_HyperLink.Name = "mnuType_HyperLink"
        mnuType_HyperLink.Size = New Size(141, 22)
        mnuType_HyperLink.Text = "HyperLink"
        ' 
        ' mnuType_Time
        ' 
        mnuType_Time.Name = "mnuType_Time"
        mnuType_Time.Size = New Size(141, 22)
        mnuType_Time.Text = "Time"
        ' 
        ' mnuType_DateTime
        ' 
        mnuType_DateTime.Name = "mnuType_DateTime"
        mnuType_DateTime.Size = New Size(141, 22)
        mnuType_DateTime.Text = "DateTime"
        ' 
        ' mnuType_Default
        ' 
        mnuType_Default.Name = "mnuType_Default"
        mnuType_Default.Size = New Size(141, 22)
        mnuType_Default.Text = "Default"
        ' 
        ' mnuMask
        ' 
        mnuMask.DropDownItems.AddRange(New ToolStripItem() {mnuMask_None, mnuMask_Letter, mnuMask_Upper, mnuMask_Lower, mnuMask_Digital, mnuMask_Numeric, mnuMask_Default})
        mnuMask.Name = "mnuMask"
        mnuMask.Size = New Size(160, 22)
        mnuMask.Text = "输入掩码"
        ' 
        ' mnuMask_None
        ' 
        mnuMask_None.Name = "mnuMask_None"
        mnuMask_None.Size = New Size(125, 22)
        mnuMask_None.Text = "None"
        ' 
        ' mnuMask_Letter
        ' 
        mnuMask_Letter.Name = "mnuMask_Letter"
        mnuMask_Letter.Size = New Size(125, 22)
        mnuMask_Letter.Text = "Letter"
        ' 
        ' mnuMask_Upper
        ' 
        mnuMask_Upper.Name = "mnuMask_Upper"
        mnuMask_Upper.Size = New Size(125, 22)
        mnuMask_Upper.Text = "Upper"
        ' 
        ' mnuMask_Lower
        ' 
        mnuMask_Lower.Name = "mnuMask_Lower"
        mnuMask_Lower.Size = New Size(125, 22)
        mnuMask_Lower.Text = "Lower"
        ' 
        ' mnuMask_Digital
        ' 
        mnuMask_Digital.Name = "mnuMask_Digital"
        mnuMask_Digital.Size = New Size(125, 22)
        mnuMask_Digital.Text = "Digital"
        ' 
        ' mnuMask_Numeric
        ' 
        mnuMask_Numeric.Name = "mnuMask_Numeric"
        mnuMask_Numeric.Size = New Size(125, 22)
        mnuMask_Numeric.Text = "Numeric"
        ' 
        ' mnuMask_Default
        ' 
        mnuMask_Default.Name = "mnuMask_Default"
        mnuMask_Default.Size = New Size(125, 22)
        mnuMask_Default.Text = "Default"
        ' 
        ' mnuAlignment
        ' 
        mnuAlignment.DropDownItems.AddRange(New ToolStripItem() {mnuAlign_GeneralGeneral, mnuAlign_GeneralTop, mnuAlign_GeneralCenter, mnuAlign_GeneralBottom, mnuAlign_LeftGeneral, mnuAlign_LeftTop, mnuAlign_LeftCenter, mnuAlign_LeftBottom, mnuAlign_CenterGeneral, mnuAlign_CenterTop, mnuAlign_CenterCenter, mnuAlign_CenterBottom, mnuAlign_RightGeneral, mnuAlign_RightTop, mnuAlign_RightCenter, mnuAlign_RightBottom})
        mnuAlignment.Name = "mnuAlignment"
        mnuAlignment.Size = New Size(160, 22)
        mnuAlignment.Text = "对齐方式"
        ' 
        ' mnuAlign_GeneralGeneral
        ' 
        mnuAlign_GeneralGeneral.Name = "mnuAlign_GeneralGeneral"
        mnuAlign_GeneralGeneral.Size = New Size(166, 22)
        mnuAlign_GeneralGeneral.Text = "GeneralGeneral"
        ' 
        ' mnuAlign_GeneralTop
        ' 
        mnuAlign_GeneralTop.Name = "mnuAlign_GeneralTop"
        mnuAlign_GeneralTop.Size = New Size(166, 22)
        mnuAlign_GeneralTop.Text = "GeneralTop"
        ' 
        ' mnuAlign_GeneralCenter
        ' 
        mnuAlign_GeneralCenter.Name = "mnuAlign_GeneralCenter"
        mnuAlign_GeneralCenter.Size = New Size(166, 22)
        mnuAlign_GeneralCenter.Text = "GeneralCenter"
        ' 
        ' mnuAlign_GeneralBottom
        ' 
        mnuAlign_GeneralBottom.Name = "mnuAlign_GeneralBottom"
        mnuAlign_GeneralBottom.Size = New Size(166, 22)
        mnuAlign_GeneralBottom.Text = "GeneralBottom"
        ' 
        ' mnuAlign_LeftGeneral
        ' 
        mnuAlign_LeftGeneral.Name = "mnuAlign_LeftGeneral"
        mnuAlign_LeftGeneral.Size = New Size(166, 22)
        mnuAlign_LeftGeneral.Text = "LeftGeneral"
        ' 
        ' mnuAlign_LeftTop
        ' 
        mnuAlign_LeftTop.Name = "mnuAlign_LeftTop"
        mnuAlign_LeftTop.Size = New Size(166, 22)
        mnuAlign_LeftTop.Text = "LeftTop"
        ' 
        ' mnuAlign_LeftCenter
        ' 
        mnuAlign_LeftCenter.Name = "mnuAlign_LeftCenter"
        mnuAlign_LeftCenter.Size = New Size(166, 22)
        mnuAlign_LeftCenter.Text = "LeftCenter"
        ' 
        ' mnuAlign_LeftBottom
        ' 
        mnuAlign_LeftBottom.Name = "mnuAlign_LeftBottom"
        mnuAlign_LeftBottom.Size = New Size(166, 22)
        mnuAlign_LeftBottom.Text = "LeftBottom"
        ' 
        ' mnuAlign_CenterGeneral
        ' 
        mnuAlign_CenterGeneral.Name = "mnuAlign_CenterGeneral"
        mnuAlign_CenterGeneral.Size = New Size(166, 22)
        mnuAlign_CenterGeneral.Text = "CenterGeneral"
        ' 
        ' mnuAlign_CenterTop
        ' 
        mnuAlign_CenterTop.Name = "mnuAlign_CenterTop"
        mnuAlign_CenterTop.Size = New Size(166, 22)
        mnuAlign_CenterTop.Text = "CenterTop"
        ' 
        ' mnuAlign_CenterCenter
        ' 
        mnuAlign_CenterCenter.Name = "mnuAlign_CenterCenter"
        mnuAlign_CenterCenter.Size = New Size(166, 22)
        mnuAlign_CenterCenter.Text = "CenterCenter"
        ' 
        ' mnuAlign_CenterBottom
        ' 
        mnuAlign_CenterBottom.Name = "mnuAlign_CenterBottom"
        mnuAlign_CenterBottom.Size = New Size(166, 22)
        mnuAlign_CenterBottom.Text = "CenterBottom"
        ' 
        ' mnuAlign_RightGeneral
        ' 
        mnuAlign_RightGeneral.Name = "mnuAlign_RightGeneral"
        mnuAlign_RightGeneral.Size = New Size(166, 22)
        mnuAlign_RightGeneral.Text = "RightGeneral"
        ' 
        ' mnuAlign_RightTop
        ' 
        mnuAlign_RightTop.Name = "mnuAlign_RightTop"
        mnuAlign_RightTop.Size = New Size(166, 22)
        mnuAlign_RightTop.Text = "RightTop"
        ' 
        ' mnuAlign_RightCenter
        ' 
        mnuAlign_RightCenter.Name = "mnuAlign_RightCenter"
        mnuAlign_RightCenter.Size = New Size(166, 22)
        mnuAlign_RightCenter.Text = "RightCenter"
        ' 
        ' mnuAlign_RightBottom
        ' 
        mnuAlign_RightBottom.Name = "mnuAlign_RightBottom"
        mnuAlign_RightBottom.Size = New Size(166, 22)
        mnuAlign_RightBottom.Text = "RightBottom"
        ' 
        ' mnuForeColor
        ' 
        mnuForeColor.Name = "mnuForeColor"
        mnuForeColor.Size = New Size(160, 22)
        mnuForeColor.Text = "文字颜色"
        ' 
        ' mnuBackColor
        ' 
        mnuBackColor.Name = "mnuBackColor"
        mnuBackColor.Size = New Size(160, 22)
        mnuBackColor.Text = "背景颜色"
        ' 
        ' ToolStripMenuItem11
        ' 
        ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        ToolStripMenuItem11.Size = New Size(157, 6)
        ' 
        ' mnuSetWrapText
        ' 
        mnuSetWrapText.Name = "mnuSetWrapText"
        mnuSetWrapText.Size = New Size(160, 22)
        mnuSetWrapText.Text = "折行显示"
        ' 
        ' mnuCancelWrapText
        ' 
        mnuCancelWrapText.Name = "mnuCancelWrapText"
        mnuCancelWrapText.Size = New Size(160, 22)
        mnuCancelWrapText.Text = "取消折行显示"
        ' 
        ' ToolStripMenuItem12
        ' 
        ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        ToolStripMenuItem12.Size = New Size(157, 6)
        ' 
        ' mnuLock
        ' 
        mnuLock.Name = "mnuLock"
        mnuLock.Size = New Size(160, 22)
        mnuLock.Text = "锁定"
        ' 
        ' mnuUnlock
        ' 
        mnuUnlock.Name = "mnuUnlock"
        mnuUnlock.Size = New Size(160, 22)
        mnuUnlock.Text = "取消锁定"
        ' 
        ' ToolStripMenuItem13
        ' 
        ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        ToolStripMenuItem13.Size = New Size(157, 6)
        ' 
        ' mnuPrintable
        ' 
        mnuPrintable.Name = "mnuPrintable"
        mnuPrintable.Size = New Size(160, 22)
        mnuPrintable.Text = "设置为可打印"
        ' 
        ' mnuUnprintable
        ' 
        mnuUnprintable.Name = "mnuUnprintable"
        mnuUnprintable.Size = New Size(160, 22)
        mnuUnprintable.Text = "设置为不可打印"
        ' 
        ' mnuAbout
        ' 
        mnuAbout.Name = "mnuAbout"
        mnuAbout.Size = New Size(60, 21)
        mnuAbout.Text = "关于(&A)"
        ' 
        ' frmDemo2
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(629, 436)
        Controls.Add(Grid1)
        Controls.Add(MenuStrip1)
        MainMenuStrip = MenuStrip1
        Name = "frmDemo2"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Demo2 - 设计器"
        WindowState = FormWindowState.Maximized
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuNew As ToolStripMenuItem
    Friend WithEvents mnuOpen As ToolStripMenuItem
    Friend WithEvents mnuSave As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents mnuExportToExcel As ToolStripMenuItem
    Friend WithEvents mnuExportToCSV As ToolStripMenuItem
    Friend WithEvents mnuExportToHTML As ToolStripMenuItem
    Friend WithEvents mnuExportToPDF As ToolStripMenuItem
    Friend WithEvents mnuExportToXML As ToolStripMenuItem
    Friend WithEvents mnuLoadFromXML As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents mnuPageSetup As ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As ToolStripMenuItem
    Friend WithEvents mnuPrint As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents mnuFLXSample As ToolStripMenuItem
    Friend WithEvents mnuXMLSample As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents mnuQuit As ToolStripMenuItem
    Friend WithEvents mnuEdit As ToolStripMenuItem
    Friend WithEvents mnuCut As ToolStripMenuItem
    Friend WithEvents mnuCopy As ToolStripMenuItem
    Friend WithEvents mnuPaste As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents mnuMerge As ToolStripMenuItem
    Friend WithEvents mnuUnmerge As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents mnuClear As ToolStripMenuItem
    Friend WithEvents mnuClearText As ToolStripMenuItem
    Friend WithEvents mnuClearFormat As ToolStripMenuItem
    Friend WithEvents mnuClearAll As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripSeparator
    Friend WithEvents mnuInsertRow As ToolStripMenuItem
    Friend WithEvents mnuInsertCol As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As ToolStripSeparator
    Friend WithEvents mnuDeleteRow As ToolStripMenuItem
    Friend WithEvents mnuDeleteCol As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As ToolStripSeparator
    Friend WithEvents mnuHideRow As ToolStripMenuItem
    Friend WithEvents mnuHideCol As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As ToolStripSeparator
    Friend WithEvents mnuRows As ToolStripMenuItem
    Friend WithEvents mnuCols As ToolStripMenuItem
    Friend WithEvents mnuProperties As ToolStripMenuItem
    Friend WithEvents mnuFont As ToolStripMenuItem
    Friend WithEvents mnuBorder As ToolStripMenuItem
    Friend WithEvents mnuBorder_None As ToolStripMenuItem
    Friend WithEvents mnuBorder_Left As ToolStripMenuItem
    Friend WithEvents mnuBorder_Right As ToolStripMenuItem
    Friend WithEvents mnuBorder_Top As ToolStripMenuItem
    Friend WithEvents mnuBorder_Bottom As ToolStripMenuItem
    Friend WithEvents mnuBorder_DiagonalUp As ToolStripMenuItem
    Friend WithEvents mnuBorder_DiagonalDown As ToolStripMenuItem
    Friend WithEvents mnuBorder_Inside As ToolStripMenuItem
    Friend WithEvents mnuBorder_OutsideThin As ToolStripMenuItem
    Friend WithEvents mnuBorder_OutsideThick As ToolStripMenuItem
    Friend WithEvents mnuBorder_All As ToolStripMenuItem
    Friend WithEvents mnuType As ToolStripMenuItem
    Friend WithEvents mnuType_TextBox As ToolStripMenuItem
    Friend WithEvents mnuType_ComboBox As ToolStripMenuItem
    Friend WithEvents mnuType_CheckBox As ToolStripMenuItem
    Friend WithEvents mnuType_Calendar As ToolStripMenuItem
    Friend WithEvents mnuType_Button As ToolStripMenuItem
    Friend WithEvents mnuType_HyperLink As ToolStripMenuItem
    Friend WithEvents mnuType_Time As ToolStripMenuItem
    Friend WithEvents mnuType_DateTime As ToolStripMenuItem
    Friend WithEvents mnuType_Default As ToolStripMenuItem
    Friend WithEvents mnuMask As ToolStripMenuItem
    Friend WithEvents mnuMask_None As ToolStripMenuItem
    Friend WithEvents mnuMask_Letter As ToolStripMenuItem
    Friend WithEvents mnuMask_Upper As ToolStripMenuItem
    Friend WithEvents mnuMask_Lower As ToolStripMenuItem
    Friend WithEvents mnuMask_Digital As ToolStripMenuItem
    Friend WithEvents mnuMask_Numeric As ToolStripMenuItem
    Friend WithEvents mnuMask_Default As ToolStripMenuItem
    Friend WithEvents mnuAlignment As ToolStripMenuItem
    Friend WithEvents mnuAlign_GeneralGeneral As ToolStripMenuItem
    Friend WithEvents mnuAlign_GeneralTop As ToolStripMenuItem
    Friend WithEvents mnuAlign_GeneralCenter As ToolStripMenuItem
    Friend WithEvents mnuAlign_GeneralBottom As ToolStripMenuItem
    Friend WithEvents mnuAlign_LeftGeneral As ToolStripMenuItem
    Friend WithEvents mnuAlign_LeftTop As ToolStripMenuItem
    Friend WithEvents mnuAlign_LeftCenter As ToolStripMenuItem
    Friend WithEvents mnuAlign_LeftBottom As ToolStripMenuItem
    Friend WithEvents mnuAlign_CenterGeneral As ToolStripMenuItem
    Friend WithEvents mnuAlign_CenterTop As ToolStripMenuItem
    Friend WithEvents mnuAlign_CenterCenter As ToolStripMenuItem
    Friend WithEvents mnuAlign_CenterBottom As ToolStripMenuItem
    Friend WithEvents mnuAlign_RightGeneral As ToolStripMenuItem
    Friend WithEvents mnuAlign_RightTop As ToolStripMenuItem
    Friend WithEvents mnuAlign_RightCenter As ToolStripMenuItem
    Friend WithEvents mnuAlign_RightBottom As ToolStripMenuItem
    Friend WithEvents mnuForeColor As ToolStripMenuItem
    Friend WithEvents mnuBackColor As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripSeparator
    Friend WithEvents mnuSetWrapText As ToolStripMenuItem
    Friend WithEvents mnuCancelWrapText As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As ToolStripSeparator
    Friend WithEvents mnuLock As ToolStripMenuItem
    Friend WithEvents mnuUnlock As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As ToolStripSeparator
    Friend WithEvents mnuPrintable As ToolStripMenuItem
    Friend WithEvents mnuUnprintable As ToolStripMenuItem
    Friend WithEvents mnuAbout As ToolStripMenuItem

End Class
