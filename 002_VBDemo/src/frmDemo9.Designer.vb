<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDemo9
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Grid1 = New SelraVex.Grid()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuQuit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDisplayArrow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuColor1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuColor2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuColor3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grid1
        '
        Me.Grid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid1.Location = New System.Drawing.Point(0, 25)
        Me.Grid1.MouseWheelSpeed = CType(3, Short)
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
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuColor, Me.mnuDisplayArrow, Me.ToolStripMenuItem1, Me.mnuPrintPreview, Me.mnuQuit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(58, 21)
        Me.mnuFile.Text = "文件(&F)"
        '
        'mnuPrintPreview
        '
        Me.mnuPrintPreview.Name = "mnuPrintPreview"
        Me.mnuPrintPreview.Size = New System.Drawing.Size(152, 22)
        Me.mnuPrintPreview.Text = "打印预览(&P)"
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
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(149, 6)
        '
        'mnuColor
        '
        Me.mnuColor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuColor1, Me.mnuColor2, Me.mnuColor3})
        Me.mnuColor.Name = "mnuColor"
        Me.mnuColor.Size = New System.Drawing.Size(152, 22)
        Me.mnuColor.Text = "颜色"
        '
        'mnuDisplayArrow
        '
        Me.mnuDisplayArrow.Checked = True
        Me.mnuDisplayArrow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuDisplayArrow.Name = "mnuDisplayArrow"
        Me.mnuDisplayArrow.Size = New System.Drawing.Size(152, 22)
        Me.mnuDisplayArrow.Text = "显示箭头"
        '
        'mnuColor1
        '
        Me.mnuColor1.Checked = True
        Me.mnuColor1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuColor1.Name = "mnuColor1"
        Me.mnuColor1.Size = New System.Drawing.Size(152, 22)
        Me.mnuColor1.Text = "浅蓝"
        '
        'mnuColor2
        '
        Me.mnuColor2.Name = "mnuColor2"
        Me.mnuColor2.Size = New System.Drawing.Size(152, 22)
        Me.mnuColor2.Text = "浅绿"
        '
        'mnuColor3
        '
        Me.mnuColor3.Name = "mnuColor3"
        Me.mnuColor3.Size = New System.Drawing.Size(152, 22)
        Me.mnuColor3.Text = "浅紫"
        '
        'frmDemo9
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(639, 446)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDemo9"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Demo9 - 报表标题"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuColor1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuColor2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuColor3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDisplayArrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
End Class
