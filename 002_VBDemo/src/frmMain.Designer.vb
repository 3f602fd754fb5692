<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuQuit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo3 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo4 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo5 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo6 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo7 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo8 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo9 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo10 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo11 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo12 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo13 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo14 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo15 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDemo16 = New System.Windows.Forms.ToolStripMenuItem

        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuDemo})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(505, 25)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"

        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuQuit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(58, 21)
        Me.mnuFile.Text = "文件(&F)"
        '
        'mnuQuit
        '
        Me.mnuQuit.Name = "mnuQuit"
        Me.mnuQuit.Size = New System.Drawing.Size(118, 22)
        Me.mnuQuit.Text = "退出(&Q)"
        '
        'mnuDemo
        '
        Me.mnuDemo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDemo1, Me.mnuDemo2, Me.mnuDemo3, Me.mnuDemo4, Me.mnuDemo5, Me.mnuDemo6, Me.mnuDemo7, Me.mnuDemo8, Me.mnuDemo9, Me.mnuDemo10, Me.mnuDemo11, Me.mnuDemo12, Me.mnuDemo13, Me.mnuDemo14, Me.mnuDemo15, Me.mnuDemo16})
        Me.mnuDemo.Name = "mnuDemo"
        Me.mnuDemo.Size = New System.Drawing.Size(61, 21)
        Me.mnuDemo.Text = "演示(&D)"
        '
        'mnuDemo1
        '
        Me.mnuDemo1.Name = "mnuDemo1"
        Me.mnuDemo1.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo1.Text = "Demo01 - 单元格类型"
        '
        'mnuDemo2
        '
        Me.mnuDemo2.Name = "mnuDemo2"
        Me.mnuDemo2.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo2.Text = "Demo02 - 设计器"
        '
        'mnuDemo3
        '
        Me.mnuDemo3.Name = "mnuDemo3"
        Me.mnuDemo3.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo3.Text = "Demo03 - 属性框"
        '
        'mnuDemo4
        '
        Me.mnuDemo4.Name = "mnuDemo4"
        Me.mnuDemo4.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo4.Text = "Demo04 - SQL Server企业管理器"
        '
        'mnuDemo5
        '
        Me.mnuDemo5.Name = "mnuDemo5"
        Me.mnuDemo5.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo5.Text = "Demo05 - 图表"
        '
        'mnuDemo6
        '
        Me.mnuDemo6.Name = "mnuDemo6"
        Me.mnuDemo6.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo6.Text = "Demo06 - 图片单元格"
        '
        'mnuDemo7
        '
        Me.mnuDemo7.Name = "mnuDemo7"
        Me.mnuDemo7.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo7.Text = "Demo07 - 排序"
        '
        'mnuDemo8
        '
        Me.mnuDemo8.Name = "mnuDemo8"
        Me.mnuDemo8.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo8.Text = "Demo08 - 虚表"
        '
        'mnuDemo9
        '
        Me.mnuDemo9.Name = "mnuDemo9"
        Me.mnuDemo9.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo9.Text = "Demo09 - 报表标题"
        '
        'mnuDemo10
        '
        Me.mnuDemo10.Name = "mnuDemo10"
        Me.mnuDemo10.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo10.Text = "Demo10 - 绑定数据源"
        '
        'mnuDemo11
        '
        Me.mnuDemo11.Name = "mnuDemo11"
        Me.mnuDemo11.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo11.Text = "Demo11 - OwnerDraw"
        '
        'mnuDemo12
        '
        Me.mnuDemo12.Name = "mnuDemo12"
        Me.mnuDemo12.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo12.Text = "Demo12 - 条形码"
        '
        'mnuDemo13
        '
        Me.mnuDemo13.Name = "mnuDemo13"
        Me.mnuDemo13.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo13.Text = "Demo13 - 拖放"
        '
        'mnuDemo14
        '
        Me.mnuDemo14.Name = "mnuDemo14"
        Me.mnuDemo14.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo14.Text = "Demo14 - 树状表格"
        '
        'mnuDemo15
        '
        Me.mnuDemo15.Name = "mnuDemo15"
        Me.mnuDemo15.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo15.Text = "Demo15 - 分页显示"
        '
        'mnuDemo16
        '
        Me.mnuDemo16.Name = "mnuDemo16"
        Me.mnuDemo16.Size = New System.Drawing.Size(262, 22)
        Me.mnuDemo16.Text = "Demo16 - 财务金额栏"
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(505, 333)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("SimSun", 9.0!)
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "SelraVex for .NET Demo"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDemo16 As System.Windows.Forms.ToolStripMenuItem
End Class
