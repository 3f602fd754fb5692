<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDemo11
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
        Grid1 = New SelraVex.Grid
        MenuStrip1 = New System.Windows.Forms.MenuStrip
        mnuFile = New System.Windows.Forms.ToolStripMenuItem
        mnuPrintPreview = New System.Windows.Forms.ToolStripMenuItem
        mnuQuit = New System.Windows.Forms.ToolStripMenuItem
        mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        '
        'Grid1
        '
        Grid1.Dock = System.Windows.Forms.DockStyle.Fill
        Grid1.Location = New System.Drawing.Point(0, 25)
        Grid1.Name = "Grid1"
        Grid1.Size = New System.Drawing.Size(639, 421)
        Grid1.TabIndex = 0
        '
        'MenuStrip1
        '
        MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {mnuFile, mnuAbout})
        MenuStrip1.Location = New System.Drawing.Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New System.Drawing.Size(639, 25)
        MenuStrip1.TabIndex = 4
        MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {mnuPrintPreview, mnuQuit})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New System.Drawing.Size(58, 21)
        mnuFile.Text = "文件(&F)"
        '
        'mnuPrintPreview
        '
        mnuPrintPreview.Name = "mnuPrintPreview"
        mnuPrintPreview.Size = New System.Drawing.Size(124, 22)
        mnuPrintPreview.Text = "打印预览"
        '
        'mnuQuit
        '
        mnuQuit.Name = "mnuQuit"
        mnuQuit.Size = New System.Drawing.Size(124, 22)
        mnuQuit.Text = "退出(&Q)"
        '
        'mnuAbout
        '
        mnuAbout.Name = "mnuAbout"
        mnuAbout.Size = New System.Drawing.Size(60, 21)
        mnuAbout.Text = "关于(&A)"
        '
        'frmDemo11
        '
        AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ClientSize = New System.Drawing.Size(639, 446)
        Controls.Add(Grid1)
        Controls.Add(MenuStrip1)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmDemo11"
        ShowInTaskbar = False
        SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "Demo11 - OwnerDraw"
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Friend WithEvents Grid1 As SelraVex.Grid
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
End Class
