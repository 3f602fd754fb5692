<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDemo15
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Grid1 = New SelraVex.Grid
        MenuStrip1 = New MenuStrip
        mnuFile = New ToolStripMenuItem
        mnuPrintPreview = New ToolStripMenuItem
        mnuQuit = New ToolStripMenuItem
        mnuAbout = New ToolStripMenuItem
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        '
        'Grid1
        '
        Grid1.DefaultFont = New Font("Tahoma", 8.0!)
        Grid1.Dock = DockStyle.Fill
        Grid1.Location = New Point(0, 25)
        Grid1.Name = "Grid1"
        Grid1.Size = New Size(639, 421)
        Grid1.TabIndex = 0
        '
        'MenuStrip1
        '
        MenuStrip1.Items.AddRange(New ToolStripItem() {mnuFile, mnuAbout})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(639, 25)
        MenuStrip1.TabIndex = 4
        MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        mnuFile.DropDownItems.AddRange(New ToolStripItem() {mnuPrintPreview, mnuQuit})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New Size(58, 21)
        mnuFile.Text = "文件(&F)"
        '
        'mnuPrintPreview
        '
        mnuPrintPreview.Name = "mnuPrintPreview"
        mnuPrintPreview.Size = New Size(152, 22)
        mnuPrintPreview.Text = "打印预览(&P)"
        '
        'mnuQuit
        '
        mnuQuit.Name = "mnuQuit"
        mnuQuit.Size = New Size(152, 22)
        mnuQuit.Text = "退出(&Q)"
        '
        'mnuAbout
        '
        mnuAbout.Name = "mnuAbout"
        mnuAbout.Size = New Size(60, 21)
        mnuAbout.Text = "关于(&A)"
        '
        'frmDemo15
        '
        AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(639, 446)
        Controls.Add(Grid1)
        Controls.Add(MenuStrip1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmDemo15"
        ShowInTaskbar = False
        SizeGripStyle = SizeGripStyle.Hide
        StartPosition = FormStartPosition.CenterScreen
        Text = "Demo15 - 分页显示"
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As ToolStripMenuItem
    Friend WithEvents mnuQuit As ToolStripMenuItem
    Friend WithEvents mnuAbout As ToolStripMenuItem
End Class
