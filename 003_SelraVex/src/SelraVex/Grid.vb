Option Explicit On
Option Strict Off
Imports System.ComponentModel

Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Any failing release step falls through to the next one, so MyBase.Dispose is still
        ' reached.
        On Error Resume Next
        ' Each managed drawing object is disposed only when it was created, so a control whose
        ' drawing setup never ran can still be disposed.
        If _calendarBitmap IsNot Nothing Then _calendarBitmap.Dispose()
        If _arrowBitmap IsNot Nothing Then _arrowBitmap.Dispose()
        If _dropdownBitmap IsNot Nothing Then _dropdownBitmap.Dispose()
        If _checkBitmap IsNot Nothing Then _checkBitmap.Dispose()
        If _components IsNot Nothing Then _components.Dispose()
        If _graphics IsNot Nothing Then _graphics.Dispose()
        If _bufferGraphics IsNot Nothing Then _bufferGraphics.Dispose()
        _bufferHdc = IntPtr.Zero
        ' A zero _bufferDc means no native back buffer is held, so this block runs at most once
        ' per buffer.
        If _bufferDc <> 0 Then
            ' The previously held objects are selected back in first, because GDI will not delete
            ' an object still selected into a device context. This must stay ahead of DeleteObject
            ' and DeleteDC.
            NativeInterop.NativeMethods.SelectObject(_bufferDc, BitmapHandle)
            NativeInterop.NativeMethods.SelectObject(_bufferDc, _oldBufferBitmap)
            NativeInterop.NativeMethods.DeleteObject(_bufferBitmap)
            NativeInterop.NativeMethods.DeleteDC(_bufferDc)
            ' Cleared so a second Dispose call skips this native release.
            _bufferDc = 0
        End If
        ' The state flags are reset only after the native buffer is gone, so code that reads them
        ' afterwards sees a control that is neither initialised nor dragging.
        SetDisposed(True)
        _isDragging = False
        _isInitialized = False
        ReleaseNativeHandles()
        ' SuppressFinalize is reached only on the explicit Dispose path, and only when the
        ' designer container exists.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
                GC.SuppressFinalize(Me)
            End If
        End If
        ' Base disposal runs last, after the control's own drawing objects are released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        _components = New Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New ComponentResourceManager(GetType(Grid))
        Me.HScrollBar = New System.Windows.Forms.HScrollBar
        Me.VScrollBar = New System.Windows.Forms.VScrollBar
        SetRedrawTimer(New System.Windows.Forms.Timer(Me._components))
        SetScrollTimer(New System.Windows.Forms.Timer(Me._components))
        SetCornerPictureBox(New System.Windows.Forms.PictureBox)
        SetRightPictureBox(New System.Windows.Forms.PictureBox)
        SetHeaderPictureBox(New System.Windows.Forms.PictureBox)
        SetFooterPictureBox(New System.Windows.Forms.PictureBox)
        SetLeftPictureBox(New System.Windows.Forms.PictureBox)
        SetPaintSurface(New System.Windows.Forms.PictureBox)
        SetColumnModel(New SelraVex.Controls.ComboEditor)
        SetRowModel(New MaskedEditing.MaskedTextBox)
        Me.CalendarEditor = New DatePickerControls.DatePicker
        Me.TextEditor = New MaskedTextInput.MaskedTextEditor
        SetBlinkTimer(New System.Windows.Forms.Timer(Me._components))
        CType(GetCornerPictureBox(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetRightPictureBox(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetHeaderPictureBox(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetFooterPictureBox(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetLeftPictureBox(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetPaintSurface(), System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HScrollBar
        '
        Me.HScrollBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.HScrollBar.LargeChange = 1
        Me.HScrollBar.Location = New System.Drawing.Point(0, 143)
        Me.HScrollBar.Maximum = 32767
        Me.HScrollBar.Name = "HScrollBar"
        Me.HScrollBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HScrollBar.Size = New System.Drawing.Size(223, 17)
        Me.HScrollBar.TabIndex = 14
        '
        'VScrollBar
        '
        Me.VScrollBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.VScrollBar.LargeChange = 1
        Me.VScrollBar.Location = New System.Drawing.Point(223, 0)
        Me.VScrollBar.Maximum = 32767
        Me.VScrollBar.Name = "VScrollBar"
        Me.VScrollBar.Size = New System.Drawing.Size(17, 144)
        Me.VScrollBar.TabIndex = 13
        '
        'RedrawTimer
        '
        GetRedrawTimer().Interval = 200
        '
        'ScrollTimer
        '
        GetScrollTimer().Interval = 30
        '
        'CornerPictureBox
        '
        GetCornerPictureBox().Image = My.Resources.Resources.NewRow
        GetCornerPictureBox().Location = New System.Drawing.Point(-30, 80)
        GetCornerPictureBox().Name = "CollapseImage"
        GetCornerPictureBox().Size = New System.Drawing.Size(16, 14)
        GetCornerPictureBox().TabIndex = 24
        GetCornerPictureBox().TabStop = False
        GetCornerPictureBox().Visible = False
        '
        'RightPictureBox
        '
        GetRightPictureBox().Image = My.Resources.Resources.Arrow
        GetRightPictureBox().Location = New System.Drawing.Point(-30, 80)
        GetRightPictureBox().Name = "ExpandImage"
        GetRightPictureBox().Size = New System.Drawing.Size(11, 14)
        GetRightPictureBox().TabIndex = 23
        GetRightPictureBox().TabStop = False
        GetRightPictureBox().Visible = False
        '
        'HeaderPictureBox
        '
        GetHeaderPictureBox().BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        GetHeaderPictureBox().Location = New System.Drawing.Point(-30, 80)
        GetHeaderPictureBox().Name = "ImageGrid"
        GetHeaderPictureBox().Size = New System.Drawing.Size(11, 10)
        GetHeaderPictureBox().TabIndex = 22
        GetHeaderPictureBox().TabStop = False
        GetHeaderPictureBox().Visible = False
        '
        'FooterPictureBox
        '
        GetFooterPictureBox().Image = CType(resources.GetObject("NoImageListImage.Image"), System.Drawing.Image)
        GetFooterPictureBox().Location = New System.Drawing.Point(-30, 80)
        GetFooterPictureBox().Name = "NoImageListImage"
        GetFooterPictureBox().Size = New System.Drawing.Size(24, 16)
        GetFooterPictureBox().TabIndex = 21
        GetFooterPictureBox().TabStop = False
        GetFooterPictureBox().Visible = False
        '
        'LeftPictureBox
        '
        GetLeftPictureBox().Image = CType(resources.GetObject("ApplicationImage.Image"), System.Drawing.Image)
        GetLeftPictureBox().Location = New System.Drawing.Point(-30, 80)
        GetLeftPictureBox().Name = "ApplicationImage"
        GetLeftPictureBox().Size = New System.Drawing.Size(24, 16)
        GetLeftPictureBox().TabIndex = 20
        GetLeftPictureBox().TabStop = False
        GetLeftPictureBox().Visible = False
        '
        'PaintSurface
        '
        GetPaintSurface().BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        GetPaintSurface().Location = New System.Drawing.Point(-20, 80)
        GetPaintSurface().Name = "NoImageRTF"
        GetPaintSurface().Size = New System.Drawing.Size(14, 17)
        GetPaintSurface().TabIndex = 25
        GetPaintSurface().TabStop = False
        GetPaintSurface().Visible = False
        '
        'ColumnModel
        '
        GetColumnModel().AutoComplete = False
        GetColumnModel().BackColor = System.Drawing.SystemColors.Window
        GetColumnModel().Col = 0
        GetColumnModel().SetControlBackColor(System.Drawing.SystemColors.Window)
        GetColumnModel().SetControlFont(New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)))
        GetColumnModel().Cursor = System.Windows.Forms.Cursors.IBeam
        GetColumnModel().DataSource = Nothing
        GetColumnModel().DecimalLength = 0
        GetColumnModel().SetDisplayDateTimeMask("")
        GetColumnModel().DropdownListWidth = 0
        GetColumnModel().EnableTabKey = True
        GetColumnModel().EnableVisualStyles = True
        GetColumnModel().Images = Nothing
        GetColumnModel().SetListFont(New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)))
        GetColumnModel().ListRows = 8
        GetColumnModel().Location = New System.Drawing.Point(14, 52)
        GetColumnModel().Mask = 0
        GetColumnModel().SetMaxLength(32767)
        GetColumnModel().Name = "CellEditHelper"
        GetColumnModel().SearchMode = SelraVex.SearchModeEnum.LinearSearch
        GetColumnModel().SetSelectionLength(-1)
        GetColumnModel().SetSelectionStart(0)
        GetColumnModel().SetShowDropDownButton(0)
        GetColumnModel().Size = New System.Drawing.Size(40, 13)
        GetColumnModel().TabIndex = 19
        GetColumnModel().Text = ""
        GetColumnModel().Visible = False
        '
        'RowModel
        '
        GetRowModel().BackColor = System.Drawing.SystemColors.Window
        GetRowModel().SetBackColor(System.Drawing.SystemColors.Window)
        GetRowModel().Cursor = System.Windows.Forms.Cursors.IBeam
        GetRowModel().DecimalLength = 0
        GetRowModel().EnableTabKey = True
        GetRowModel().EnableVisualStyles = True
        GetRowModel().Location = New System.Drawing.Point(14, 36)
        GetRowModel().Mask = 0
        GetRowModel().SetMaxLength(32767)
        GetRowModel().Name = StringTable.GetString(22168)
        GetRowModel().SetSelectionLength(0)
        GetRowModel().SetSelectionStart(0)
        GetRowModel().Size = New System.Drawing.Size(40, 13)
        GetRowModel().TabIndex = 18
        GetRowModel().Visible = False
        '
        'CalendarEditor
        '
        Me.CalendarEditor.BackColor = System.Drawing.SystemColors.Window
        Me.CalendarEditor.SetEditorBackColor(System.Drawing.SystemColors.Window)
        Me.CalendarEditor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CalendarEditor.DisplayDateTimeMask = False
        Me.CalendarEditor.EnableTabKey = True
        Me.CalendarEditor.EnableVisualStyles = True
        Me.CalendarEditor.Location = New System.Drawing.Point(14, 20)
        Me.CalendarEditor.Name = "CalendarEditor"
        Me.CalendarEditor.SetEditorSelectionLength(0)
        Me.CalendarEditor.SetEditorSelectionStart(0)
        Me.CalendarEditor.Size = New System.Drawing.Size(87, 13)
        Me.CalendarEditor.TabIndex = 17
        Me.CalendarEditor.SetEditorText("")
        Me.CalendarEditor.Visible = False
        '
        'TextEditor
        '
        Me.TextEditor.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.TextEditor.BackColor = System.Drawing.SystemColors.Window
        Me.TextEditor.SetEditorBackColor(System.Drawing.SystemColors.Window)
        Me.TextEditor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextEditor.DecimalLength = 0
        Me.TextEditor.EnableTabKey = True
        Me.TextEditor.Location = New System.Drawing.Point(14, 4)
        Me.TextEditor.Mask = 0
        Me.TextEditor.SetMaxLength(32767)
        Me.TextEditor.Name = "TextEditor"
        Me.TextEditor.SetSelectionLength(0)
        Me.TextEditor.SetSelectionStart(0)
        Me.TextEditor.Size = New System.Drawing.Size(40, 13)
        Me.TextEditor.TabIndex = 16
        Me.TextEditor.Visible = False
        Me.TextEditor.WrapText = False
        '
        'BlinkTimer
        '
        GetBlinkTimer().Interval = 50
        '
        'Grid
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(GetPaintSurface())
        Me.Controls.Add(GetCornerPictureBox())
        Me.Controls.Add(GetRightPictureBox())
        Me.Controls.Add(GetHeaderPictureBox())
        Me.Controls.Add(GetFooterPictureBox())
        Me.Controls.Add(GetLeftPictureBox())
        Me.Controls.Add(GetColumnModel())
        Me.Controls.Add(GetRowModel())
        Me.Controls.Add(Me.CalendarEditor)
        Me.Controls.Add(Me.TextEditor)
        Me.Controls.Add(Me.HScrollBar)
        Me.Controls.Add(Me.VScrollBar)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Grid"
        Me.Size = New System.Drawing.Size(240, 160)
        CType(GetCornerPictureBox(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetRightPictureBox(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetHeaderPictureBox(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetFooterPictureBox(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetLeftPictureBox(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetPaintSurface(), System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Because these are WithEvents fields, Handles clauses in the class attach to whatever
    ''' instance is assigned here, so replacing a field moves its handlers to the new control.
    ''' </summary>
    Friend WithEvents HScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents TextEditor As MaskedTextInput.MaskedTextEditor
    Friend WithEvents CalendarEditor As DatePickerControls.DatePicker

    'General constants
    Private Const ButtonTop As Integer = 80
    Private Const DeepSkyBlue As Integer = 40
    Private Const GripHeight As Integer = 10

    ''' <summary>
    ''' Native GDI handles are stored as Integer; Dispose selects _oldBufferBitmap back into
    ''' _bufferDc before deleting _bufferBitmap and then the DC itself.
    ''' </summary>
    Private _bufferDc As Integer
    Private _graphics As Graphics
    Private _bufferGraphics As Graphics
    Private _bufferHdc As IntPtr
    Private _bufferBitmap As Integer
    Private _oldBufferBitmap As Integer
    ''' <summary>
    ''' Also selected back into _bufferDc during Dispose, ahead of _oldBufferBitmap.
    ''' </summary>
    Private BitmapHandle As Integer
    ''' <summary>
    ''' These bitmaps are owned by the control and released at the start of Dispose.
    ''' </summary>
    Private _calendarBitmap As Bitmap
    Private _arrowBitmap As Bitmap
    Private _dropdownBitmap As Bitmap
    Private _checkBitmap As Bitmap
    Private _isInitialized As Boolean
    Private _isDragging As Boolean
End Class
End Namespace
