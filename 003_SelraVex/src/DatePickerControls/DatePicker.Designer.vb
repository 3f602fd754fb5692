Namespace DatePickerControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatePicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)

        'free managed resources
        If Not mbmpDPPressed Is Nothing Then
            mbmpDPPressed.Dispose()
            mbmpDPPressed = Nothing
        End If

        If Not mbmpDP Is Nothing Then
            mbmpDP.Dispose()
            mbmpDP = Nothing
        End If

        If Not mbmpUp Is Nothing Then
            mbmpUp.Dispose()
            mbmpUp = Nothing
        End If

        If Not mbmpDown Is Nothing Then
            mbmpDown.Dispose()
            mbmpDown = Nothing
        End If

        If Not mbmpUpHot Is Nothing Then
            mbmpUpHot.Dispose()
            mbmpUpHot = Nothing
        End If

        If Not mbmpDownHot Is Nothing Then
            mbmpDownHot.Dispose()
            mbmpDownHot = Nothing
        End If

        If Not mbmpUpPressed Is Nothing Then
            mbmpUpPressed.Dispose()
            mbmpUpPressed = Nothing
        End If

        If Not mbmpDownPressed Is Nothing Then
            mbmpDownPressed.Dispose()
            mbmpDownPressed = Nothing
        End If

        If Not mbmpCheck Is Nothing Then
            mbmpCheck.Dispose()
            mbmpCheck = Nothing
        End If

        If e Then
            If Not (components Is Nothing) Then
                components.Dispose()
                GC.SuppressFinalize(Me)
            End If
        End If
        MyBase.Dispose(e)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DatePicker))
        Me.picButton = New System.Windows.Forms.PictureBox()
        Me.picDropDown = New System.Windows.Forms.PictureBox()
        Me.tmrUpDown = New System.Windows.Forms.Timer(Me.components)
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.txtEditor = New System.Windows.Forms.TextBox()
        Me.tmrCapture = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDropDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picButton
        '
        Me.picButton.BackColor = System.Drawing.Color.White
        Me.picButton.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.picButton.Location = New System.Drawing.Point(106, 0)
        Me.picButton.Name = StringTable.GetString(18774)
        Me.picButton.Size = New System.Drawing.Size(15, 14)
        Me.picButton.TabIndex = 20
        Me.picButton.TabStop = False
        '
        'picDropDown
        '
        Me.picDropDown.BackColor = System.Drawing.Color.White
        Me.picDropDown.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picDropDown.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.picDropDown.Location = New System.Drawing.Point(0, 20)
        Me.picDropDown.Name = StringTable.GetString(18796)
        Me.picDropDown.Size = New System.Drawing.Size(180, 136)
        Me.picDropDown.TabIndex = 19
        Me.picDropDown.TabStop = False
        Me.picDropDown.Visible = False
        '
        'tmrUpDown
        '
        Me.tmrUpDown.Interval = 200
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject(StringTable.GetString(18822)), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.White
        Me.imgList.Images.SetKeyName(0, StringTable.GetString(18864))
        '
        'txtEditor
        '
        Me.txtEditor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtEditor.Location = New System.Drawing.Point(2, 0)
        Me.txtEditor.Name = StringTable.GetString(18884)
        Me.txtEditor.Size = New System.Drawing.Size(98, 14)
        Me.txtEditor.TabIndex = 22
        '
        'tmrCapture
        '
        Me.tmrCapture.Interval = 50
        '
        'DatePicker
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.txtEditor)
        Me.Controls.Add(Me.picButton)
        Me.Controls.Add(Me.picDropDown)
        Me.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Name = StringTable.GetString(18906)
        Me.Size = New System.Drawing.Size(201, 177)
        CType(Me.picButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDropDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picButton As System.Windows.Forms.PictureBox
    Friend WithEvents picDropDown As System.Windows.Forms.PictureBox
    Friend WithEvents tmrUpDown As System.Windows.Forms.Timer
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents txtEditor As System.Windows.Forms.TextBox
    Friend WithEvents tmrCapture As System.Windows.Forms.Timer

End Class
End Namespace
