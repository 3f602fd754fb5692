<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDemo10
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Grid1 = New SelraVex.Grid()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllowUserSort = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveSort = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAllowNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNullText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVerifyData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuQuit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllowFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grid1
        '
        Me.Grid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid1.Location = New System.Drawing.Point(0, 25)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Size = New System.Drawing.Size(639, 421)
        Me.Grid1.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuAbout})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(639, 25)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAllowFilter, Me.ToolStripMenuItem4, Me.mnuAllowUserSort, Me.mnuRemoveSort, Me.ToolStripMenuItem1, Me.mnuAllowNew, Me.mnuNullText, Me.mnuVerifyData, Me.ToolStripMenuItem2, Me.mnuAddNew, Me.mnuDeleteRows, Me.ToolStripMenuItem3, Me.mnuQuit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(58, 21)
        Me.mnuFile.Text = "文件(&F)"
        '
        'mnuAllowUserSort
        '
        Me.mnuAllowUserSort.Name = "mnuAllowUserSort"
        Me.mnuAllowUserSort.Size = New System.Drawing.Size(152, 22)
        Me.mnuAllowUserSort.Text = "允许排序"
        '
        'mnuRemoveSort
        '
        Me.mnuRemoveSort.Name = "mnuRemoveSort"
        Me.mnuRemoveSort.Size = New System.Drawing.Size(152, 22)
        Me.mnuRemoveSort.Text = "取消排序"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(149, 6)
        '
        'mnuAllowNew
        '
        Me.mnuAllowNew.Checked = True
        Me.mnuAllowNew.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuAllowNew.Name = "mnuAllowNew"
        Me.mnuAllowNew.Size = New System.Drawing.Size(152, 22)
        Me.mnuAllowNew.Text = "允许添加新行"
        '
        'mnuNullText
        '
        Me.mnuNullText.Checked = True
        Me.mnuNullText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuNullText.Name = "mnuNullText"
        Me.mnuNullText.Size = New System.Drawing.Size(152, 22)
        Me.mnuNullText.Text = "显示Null值"
        '
        'mnuVerifyData
        '
        Me.mnuVerifyData.Name = "mnuVerifyData"
        Me.mnuVerifyData.Size = New System.Drawing.Size(152, 22)
        Me.mnuVerifyData.Text = "验证数据"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(149, 6)
        '
        'mnuAddNew
        '
        Me.mnuAddNew.Name = "mnuAddNew"
        Me.mnuAddNew.Size = New System.Drawing.Size(152, 22)
        Me.mnuAddNew.Text = "添加新行"
        '
        'mnuDeleteRows
        '
        Me.mnuDeleteRows.Name = "mnuDeleteRows"
        Me.mnuDeleteRows.Size = New System.Drawing.Size(152, 22)
        Me.mnuDeleteRows.Text = "删除选定行"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(149, 6)
        '
        'mnuQuit
        '
        Me.mnuQuit.Name = "mnuQuit"
        Me.mnuQuit.Size = New System.Drawing.Size(152, 22)
        Me.mnuQuit.Text = "退出(&Q)"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(60, 21)
        Me.mnuAbout.Text = "关于(&A)"
        '
        'mnuAllowFilter
        '
        Me.mnuAllowFilter.Checked = True
        Me.mnuAllowFilter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuAllowFilter.Name = "mnuAllowFilter"
        Me.mnuAllowFilter.Size = New System.Drawing.Size(152, 22)
        Me.mnuAllowFilter.Text = "允许筛选"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(149, 6)
        '
        'frmDemo10
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(639, 446)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDemo10"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Demo10 - 绑定数据源"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuQuit As ToolStripMenuItem
    Friend WithEvents mnuAbout As ToolStripMenuItem
    Friend WithEvents mnuAllowUserSort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveSort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuNullText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAddNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAllowNew As ToolStripMenuItem
    Friend WithEvents mnuVerifyData As ToolStripMenuItem
    Friend WithEvents mnuAllowFilter As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
End Class
