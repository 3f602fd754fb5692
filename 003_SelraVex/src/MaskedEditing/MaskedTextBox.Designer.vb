Namespace MaskedEditing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaskedTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.picButton = New System.Windows.Forms.PictureBox()
        Me.txtEditor = New System.Windows.Forms.TextBox()
        CType(Me.picButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picButton
        '
        Me.picButton.BackColor = System.Drawing.Color.White
        Me.picButton.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.picButton.Location = New System.Drawing.Point(87, 0)
        Me.picButton.Name = "picButton"
        Me.picButton.Size = New System.Drawing.Size(15, 15)
        Me.picButton.TabIndex = 3
        Me.picButton.TabStop = False
        '
        'txtEditor
        '
        Me.txtEditor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtEditor.Location = New System.Drawing.Point(2, 0)
        Me.txtEditor.Name = "txtEditor"
        Me.txtEditor.Size = New System.Drawing.Size(80, 14)
        Me.txtEditor.TabIndex = 2
        '
        'Cell_Html_EditorTextBox
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.picButton)
        Me.Controls.Add(Me.txtEditor)
        Me.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Name = "Cell_Html_EditorTextBox"
        CType(Me.picButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picButton As System.Windows.Forms.PictureBox
    Friend WithEvents txtEditor As System.Windows.Forms.TextBox

End Class
End Namespace
