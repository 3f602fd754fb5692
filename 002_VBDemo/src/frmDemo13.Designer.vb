<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDemo13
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
        Grid1 = New SelraVex.Grid()
        ListView1 = New ListView()
        MenuStrip1 = New MenuStrip()
        mnuFile = New ToolStripMenuItem()
        mnuQuit = New ToolStripMenuItem()
        mnuAbout = New ToolStripMenuItem()
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' Grid1
        ' 
        Grid1.BackColorBkg = Color.White
        Grid1.BorderColor = SystemColors.WindowFrame
        Grid1.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle
        Grid1.Cols = 3
        Grid1.Location = New Point(12, 37)
        Grid1.Name = "Grid1"
        Grid1.Rows = 1
        Grid1.Size = New Size(610, 200)
        Grid1.TabIndex = 1
        ' 
        ' ListView1
        ' 
        ListView1.BorderStyle = BorderStyle.FixedSingle
        ListView1.HideSelection = False
        ListView1.Location = New Point(12, 251)
        ListView1.Name = "ListView1"
        ListView1.Size = New Size(611, 200)
        ListView1.TabIndex = 2
        ListView1.UseCompatibleStateImageBehavior = False
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {mnuFile, mnuAbout})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Padding = New Padding(5, 1, 0, 1)
        MenuStrip1.Size = New Size(634, 24)
        MenuStrip1.TabIndex = 3
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' mnuFile
        ' 
        mnuFile.DropDownItems.AddRange(New ToolStripItem() {mnuQuit})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New Size(58, 22)
        mnuFile.Text = "文件(&F)"
        ' 
        ' mnuQuit
        ' 
        mnuQuit.Name = "mnuQuit"
        mnuQuit.Size = New Size(118, 22)
        mnuQuit.Text = "退出(&Q)"
        ' 
        ' mnuAbout
        ' 
        mnuAbout.Name = "mnuAbout"
        mnuAbout.Size = New Size(60, 22)
        mnuAbout.Text = "关于(&A)"
        ' 
        ' frmDemo13
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(634, 464)
        Controls.Add(MenuStrip1)
        Controls.Add(ListView1)
        Controls.Add(Grid1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmDemo13"
        ShowInTaskbar = False
        SizeGripStyle = SizeGripStyle.Hide
        StartPosition = FormStartPosition.CenterScreen
        Text = "Demo13 - 拖放"
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
End Class
