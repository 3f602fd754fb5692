' A user control that pairs a text box (txtEditor) with a small drawn button (picButton) on its
' right. It filters typed characters by a numeric mask mode and re-raises the inner controls'
' events as its own. Key presses go from txtEditor through OnTextBoxKeyPress, which first raises
' KeyPress, then applies the filter chosen by Mask and raises InvalidCharacter when it rejects a
' character. Two flags set by the button's mouse handlers decide how OnButtonPaint draws the
' button: it tries a themed draw first and otherwise paints a flat button. The resize handler and
' FitTextBoxHeight keep the text box vertically centred, with the button filling the right edge.
Namespace MaskedEditing
Partial Class MaskedTextBox
    Inherits System.Windows.Forms.UserControl

#Region " Local Events "

    ''' <summary>
    ''' Raised by the mask filter in OnTextBoxKeyPress when a typed character is rejected; for mask
    ''' 6 it is raised only when the numeric validator returns 1.
    ''' </summary>
    Public Event InvalidCharacter As InvalidCharacterHandler

    Public Event TextChanged As TextChangedHandler

    ''' <summary>
    ''' Raised on a left-button release over picButton, after the button has been redrawn in its
    ''' hover state.
    ''' </summary>
    Public Event ButtonClick As ButtonClickHandler

    Public Event Click As ClickHandler

    Public Event DoubleClick As DoubleClickHandler

#End Region

#Region " Parent Events "

    ''' <summary>
    ''' Also raised from ProcessCmdKey for Tab and Shift+Tab when EnableTabKey is on, so handlers
    ''' can see those keys even though focus does not move.
    ''' </summary>
    Public Event KeyDown As KeyDownHandler

    Public Event KeyUp As KeyUpHandler

    Public Event KeyPress As KeyPressHandler

    Public Event MouseDown As MouseDownHandler

    Public Event MouseMove As MouseMoveHandler

    Public Event MouseUp As MouseUpHandler

    Public Event MouseHover As MouseHoverHandler

#End Region

    ''' <summary>
    ''' Selects the key filter in OnTextBoxKeyPress: 0 and 1 filter nothing, 2 through 6 are the
    ''' filter modes, and any higher value also filters nothing because no case matches it.
    ''' </summary>
    Private myMask As Byte
    Private myDecimalLength As Integer
    ''' <summary>
    ''' Together with bMouseDown this picks the button's drawing state: hover and pressed, hover
    ''' only, or normal. When the pointer is not over the button, it is drawn normal even if the
    ''' left button is held.
    ''' </summary>
    Private bMouseOver As Boolean
    Private bMouseDown As Boolean
    Private myEnableTabKey As Boolean
    Private myEnableVisualStyles As Boolean

    ''' <summary>
    ''' When EnableTabKey is on, Tab and Shift+Tab arriving as one of the two tested key messages
    ''' are raised as KeyDown and consumed by returning True, so the form never moves focus. Every
    ''' other key, message or setting goes to the base handler unchanged.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef m As Message, ByVal keyData As Keys) As Boolean
        If Not myEnableTabKey Then Return MyBase.ProcessCmdKey(m, keyData)
        If m.Msg = 256 OrElse m.Msg = 260 Then
            Select Case keyData
                Case Keys.Tab, CType(Keys.Tab Or Keys.Shift, Keys)
                    RaiseEvent KeyDown(Me, New System.Windows.Forms.KeyEventArgs(keyData))
                    Return True
                Case Else
                    Return MyBase.ProcessCmdKey(m, keyData)
            End Select
        End If
        Return MyBase.ProcessCmdKey(m, keyData)
    End Function

    ''' <summary>
    ''' On Error Resume Next lets each placement step run even if an earlier one fails. For a client
    ''' height of 21 and an editor height of 13, Top becomes (21 - 13) / 2 = 4. The editor stops 21
    ''' pixels short of the right edge, and the button, sized from a system metric, is placed flush
    ''' against that edge.
    ''' </summary>
    Private Sub OnMeResize(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        txtEditor.Top = (Me.ClientRectangle.Height - txtEditor.Height) / 2
        txtEditor.Width = Me.ClientRectangle.Width - 21
        picButton.Height = Me.ClientRectangle.Height
        picButton.Width = NativeInterop.NativeMethods.GetSystemMetrics(2)
        picButton.Left = Me.ClientRectangle.Width - picButton.Width
    End Sub

    Private Sub OnMeDoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    ''' <summary>
    ''' The pressed look is tracked only for the left button, but MouseDown is forwarded for every
    ''' button, with picButton as the sender.
    ''' </summary>
    Private Sub OnButtonMouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButton.MouseDown
        If e.Button = MouseButtons.Left Then
            bMouseDown = True
            picButton.Invalidate()
        End If
        RaiseEvent MouseDown(Sender, e)
    End Sub

    ''' <summary>
    ''' Clearing bMouseDown and setting bMouseOver makes the repaint show the hover state.
    ''' ButtonClick fires on any left-button release, wherever the pointer is at that moment.
    ''' </summary>
    Private Sub OnButtonMouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButton.MouseUp
        If e.Button = MouseButtons.Left Then
            bMouseDown = False
            bMouseOver = True
            picButton.Invalidate()
            RaiseEvent ButtonClick(Me, e)
        End If
        RaiseEvent MouseUp(Sender, e)
    End Sub

    Private Sub OnButtonMouseEnter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles picButton.MouseEnter
        bMouseOver = True
        picButton.Invalidate()
    End Sub

    Private Sub OnButtonMouseLeave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles picButton.MouseLeave
        bMouseOver = False
        picButton.Invalidate()
    End Sub

    ''' <summary>
    ''' Clearing to white first gives both drawing paths a known background.
    ''' </summary>
    Private Sub OnButtonPaint(ByVal Sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picButton.Paint
        e.Graphics.Clear(Color.White)

        Dim hdc As System.IntPtr
        Dim iResult As Int32, iDot As Int32, iStartX As Int32
        Dim rc As NativeInterop.NativeMethods.Rect

        ' The themed path is tried only when visual styles are enabled on this control, the system
        ' check passes, the application is themed and a cached theme handle exists. Otherwise the
        ' flat drawing below is used.
        If myEnableVisualStyles AndAlso Rendering.GridHelpers.IsWindowsXPOrLater Then

            Try
                If NativeInterop.NativeMethods.IsAppThemed() AndAlso Not Rendering.GridHelpers.CachedBitmapHandle.Equals(System.IntPtr.Zero) Then

                    NativeInterop.NativeMethods.SetRect(rc, 0, 0, picButton.ClientSize.Width, picButton.ClientSize.Height)

                    hdc = e.Graphics.GetHdc

                    ' The state argument is 3 when pressed, 2 when hovered and 1 otherwise,
                    ' matching the two mouse flags.
                    If bMouseOver Then
                        If bMouseDown Then
                            iResult = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdc, 1, 3, rc, 0)
                        Else
                            iResult = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdc, 1, 2, rc, 0)
                        End If
                    Else
                        iResult = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedBitmapHandle, hdc, 1, 1, rc, 0)
                    End If

                    ' Zero means the themed draw succeeded. Any other result, or any exception
                    ' above, falls through to the plain drawing below. Three dots are set two
                    ' pixels apart: for a button 17 wide and 15 high, iStartX is 6, so the dots land
                    ' at x 6, 8 and 10 on row 9 (13 * 0.7 = 9.1).
                    If iResult = 0 Then
                        iStartX = CType(Int((picButton.ClientSize.Width - 5) / 2), Integer)
                        For iDot = 0 To 2
                            ' (3 iterations)
                            NativeInterop.NativeMethods.SetPixelV(hdc.ToInt32, iDot * 2 + iStartX, (picButton.ClientSize.Height - 2) * 0.7, 0)
                        Next iDot

                        ' The device context must be released before leaving, because the Graphics
                        ' object cannot be used again while it holds the handle.
                        e.Graphics.ReleaseHdc(hdc)
                        Exit Sub

                    End If
                    ' hdc is zeroed after release so the Catch block below does not release it a
                    ' second time.
                    e.Graphics.ReleaseHdc(hdc)
                    hdc = System.IntPtr.Zero
                End If

            Catch ex As Exception
                If Not hdc.Equals(System.IntPtr.Zero) Then e.Graphics.ReleaseHdc(hdc)

            End Try

        End If

        ' Hover fills the button with the highlight colour at alpha 75, and pressing raises the
        ' alpha to 150 for a darker look. The brush is created for each paint and disposed right
        ' away.
        Dim defbrush As SolidBrush

        If bMouseOver Then
            If bMouseDown Then
                defbrush = New SolidBrush(Color.FromArgb(150, SystemColors.Highlight))
            Else
                defbrush = New SolidBrush(Color.FromArgb(75, SystemColors.Highlight))
            End If
            e.Graphics.FillRectangle(defbrush, picButton.ClientRectangle)
            defbrush.Dispose()
        Else
            e.Graphics.FillRectangle(SystemBrushes.Control, picButton.ClientRectangle)
        End If

        ' The rectangle is one pixel smaller than the client size so its right and bottom edges
        ' stay inside the drawn area.
        Dim defpen As Pen
        If bMouseOver Then
            defpen = New Pen(SystemColors.Highlight)
            e.Graphics.DrawRectangle(defpen, New Rectangle(0, 0, picButton.ClientSize.Width - 1, picButton.ClientSize.Height - 1))
            defpen.Dispose()
        Else
            e.Graphics.DrawRectangle(Pens.White, New Rectangle(0, 0, picButton.ClientSize.Width - 1, picButton.ClientSize.Height - 1))
        End If

        ' The flat path puts its three dots at fixed x positions 5, 7 and 9 rather than centring
        ' them as the themed path does, on the same row of (height - 2) * 0.7.
        Dim x As Int32
        hdc = e.Graphics.GetHdc
        For x = 0 To 2
            NativeInterop.NativeMethods.SetPixelV(hdc.ToInt32, x * 2 + 5, (picButton.ClientSize.Height - 2) * 0.7, 0)
        Next

        e.Graphics.ReleaseHdc(hdc)
    End Sub

    ''' <summary>
    ''' Click, TextChanged and DoubleClick are raised with this control as the sender, not with the
    ''' inner text box.
    ''' </summary>
    Private Sub OnTextBoxTextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtEditor.TextChanged
        RaiseEvent TextChanged(Me, e)
    End Sub

    Private Sub OnTextBoxClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtEditor.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub OnTextBoxDoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtEditor.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    ''' <summary>
    ''' Escape moves the caret to the end of the text before KeyDown is raised, so handlers see the
    ''' new caret position.
    ''' </summary>
    Private Sub OnTextBoxKeyDown(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles txtEditor.KeyDown
        If e.KeyCode = Keys.Escape Then txtEditor.SelectionStart = txtEditor.TextLength
        RaiseEvent KeyDown(Me, e)
    End Sub

    Private Sub OnTextBoxKeyUp(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles txtEditor.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub

    ''' <summary>
    ''' KeyPress is raised before any filtering, so handlers see the raw character. Setting Handled
    ''' there does not stop the mask filter from running afterwards. Control characters such as
    ''' Backspace skip the filter entirely.
    ''' </summary>
    Private Sub OnTextBoxKeyPress(ByVal Sender As Object, ByVal e As KeyPressEventArgs) Handles txtEditor.KeyPress
        Cursor.Position = Cursor.Position
        Dim result As Integer
        RaiseEvent KeyPress(Me, e)
        If Char.IsControl(e.KeyChar) Then Exit Sub
        Select Case myMask
            Case 0, 1
                'None, Custom
            Case 2
                If Char.IsDigit(e.KeyChar) Then
                    If e.KeyChar >= Chr(0) AndAlso e.KeyChar <= Chr(9) Then
                        e.KeyChar = Chr(Asc(e.KeyChar) + 23680)
                    End If
                Else
                    RaiseEvent InvalidCharacter(Me, New System.EventArgs)
                    e.Handled = True
                End If
            Case 3
                'Alpha numeric char only
                If e.KeyChar >= Chr(0) AndAlso e.KeyChar <= Chr(9) Then
                    e.KeyChar = Chr(Asc(e.KeyChar) + 23680)
                End If
                ' Mask 3 accepts a character only if it is a letter or a digit.
                If Not (Char.IsLetter(e.KeyChar) OrElse Char.IsDigit(e.KeyChar)) Then
                    RaiseEvent InvalidCharacter(Me, New System.EventArgs)
                    e.Handled = True
                End If
            Case 4
                ' Convert letter to Uppercase
                If Char.IsLower(e.KeyChar) Then
                    e.KeyChar = Char.ToUpper(e.KeyChar)
                Else
                    If e.KeyChar >= "a" AndAlso e.KeyChar <= "z" Then
                        e.KeyChar = Chr(Asc(e.KeyChar) + 23680)
                    End If
                    If Not (Char.IsUpper(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse Char.IsWhiteSpace(e.KeyChar)) Then
                        RaiseEvent InvalidCharacter(Me, New System.EventArgs)
                        e.Handled = True
                    End If
                End If
            Case 5
                ' Convert letter to Lowercase
                If Char.IsUpper(e.KeyChar) Then
                    e.KeyChar = Char.ToLower(e.KeyChar)
                Else
                    If e.KeyChar >= "A" AndAlso e.KeyChar <= "Z" Then
                        e.KeyChar = Chr(Asc(e.KeyChar) + 23680)
                    End If
                    If Not (Char.IsLower(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse Char.IsWhiteSpace(e.KeyChar)) Then
                        RaiseEvent InvalidCharacter(Me, New System.EventArgs)
                        e.Handled = True
                    End If
                End If
            Case 6
                If e.KeyChar >= Chr(0) AndAlso e.KeyChar <= Chr(9) Then
                    e.KeyChar = Chr(Asc(e.KeyChar) + 23680)
                End If
                ' A MaxLength of 0 is replaced by 16 as the length limit passed to the numeric
                ' validator. Any positive result blocks the key, but only a result of 1 raises
                ' InvalidCharacter, so other rejections are silent.
                If txtEditor.MaxLength = 0 Then
                    result = Rendering.GridHelpers.ValidateNumericKeyPress(CType(Sender, TextBox), e.KeyChar, 16, myDecimalLength)
                Else
                    result = Rendering.GridHelpers.ValidateNumericKeyPress(CType(Sender, TextBox), e.KeyChar, txtEditor.MaxLength, myDecimalLength)
                End If
                If result > 0 Then e.Handled = True

                'If Max Decimals entered or decimal in wrong location, fire event
                If result = 1 Then
                    RaiseEvent InvalidCharacter(Me, New System.EventArgs)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Any menu the text box holds is cleared on every press. A right click then borrows the
    ''' grandparent's ContextMenu or ContextMenuStrip, so a left click leaves the box with no menu.
    ''' Each Try swallows the exception thrown when Parent or its Parent is Nothing.
    ''' </summary>
    Private Sub OnTextBoxMouseDown(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles txtEditor.MouseDown
        If txtEditor.ContextMenu IsNot Nothing Then txtEditor.ContextMenu = Nothing
        If txtEditor.ContextMenuStrip IsNot Nothing Then txtEditor.ContextMenuStrip = Nothing
        Try
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso txtEditor.Parent.Parent.ContextMenu IsNot Nothing Then txtEditor.ContextMenu = txtEditor.Parent.Parent.ContextMenu
        Catch ex As Exception
        End Try
        Try
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso txtEditor.Parent.Parent.ContextMenuStrip IsNot Nothing Then txtEditor.ContextMenuStrip = txtEditor.Parent.Parent.ContextMenuStrip
        Catch ex As Exception
        End Try
        RaiseEvent MouseDown(Sender, e)
    End Sub

    ''' <summary>
    ''' Hover, move and up events are forwarded with the original sender, so handlers receive
    ''' whichever inner control or this control produced them.
    ''' </summary>
    Private Sub OnTextBoxMouseEnter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover, picButton.MouseHover, txtEditor.MouseHover
        RaiseEvent MouseHover(Sender, e)
    End Sub

    Private Sub OnTextBoxMouseMove(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove, txtEditor.MouseMove
        RaiseEvent MouseMove(Sender, e)
    End Sub

    Private Sub OnTextBoxMouseUp(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp, txtEditor.MouseUp
        RaiseEvent MouseUp(Sender, e)
    End Sub

#Region " Public Properties "

    Public Property DecimalLength() As Integer
        Get
            Return myDecimalLength
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 20 are ignored without an error, so the previous decimal length
            ' stays in effect.
            If Value >= 0 And Value <= 20 Then myDecimalLength = Value
        End Set
    End Property

    Public Property Locked() As Boolean
        Get
            Return txtEditor.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            txtEditor.ReadOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Byte is accepted, but only 2 through 6 change what typing allows.
    ''' </summary>
    Public Property Mask() As Byte
        Get
            Return myMask
        End Get
        Set(ByVal Value As Byte)
            myMask = Value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return txtEditor.Text
        End Get
        Set(ByVal Value As String)
            txtEditor.Text = Value
        End Set
    End Property

    Public Sub SetFont(ByVal Value As Font)
        ' The font and colour setters assign only when the value differs, which avoids needless
        ' property updates on the text box.
        If Not txtEditor.Font.Equals(Value) Then txtEditor.Font = Value
    End Sub

    Public Function GetBackColor() As System.Drawing.Color
        Return txtEditor.BackColor
    End Function

    ''' <summary>
    ''' The control's own background is set as well, so the strip around the vertically centred
    ''' editor matches the editor.
    ''' </summary>
    Public Sub SetBackColor(ByVal Value As System.Drawing.Color)
        txtEditor.BackColor = Value
        MyBase.BackColor = Value
    End Sub

    Public Overrides Property ForeColor() As Color
        Get
            Return txtEditor.ForeColor
        End Get
        Set(ByVal Value As Color)
            If Not txtEditor.ForeColor.Equals(Value) Then txtEditor.ForeColor = Value
        End Set
    End Property

    Public Function GetMaxLength() As Integer
        Return txtEditor.MaxLength
    End Function

    Public Sub SetMaxLength(ByVal Value As Integer)
        txtEditor.MaxLength = Value
    End Sub

    Public Property EnableTabKey() As Boolean
        Get
            Return myEnableTabKey
        End Get
        Set(ByVal Value As Boolean)
            myEnableTabKey = Value
        End Set
    End Property

    Public Property EnableVisualStyles() As Boolean
        Get
            Return myEnableVisualStyles
        End Get
        Set(ByVal Value As Boolean)
            ' Refresh repaints the button at once, so switching between the themed and flat looks
            ' shows immediately.
            myEnableVisualStyles = Value
            picButton.Refresh()
        End Set
    End Property

    Public Function GetSelectionStart() As Integer
        Return txtEditor.SelectionStart
    End Function

    Public Sub SetSelectionStart(ByVal Value As Integer)
        txtEditor.SelectionStart = Value
    End Sub

    Public Function GetSelectionLength() As Integer
        Return txtEditor.SelectionLength
    End Function

    Public Sub SetSelectionLength(ByVal Value As Integer)
        txtEditor.SelectionLength = Value
    End Sub

    Public Function GetSelectedText() As String
        Return txtEditor.SelectedText
    End Function

    ''' <summary>
    ''' The editor height is set to the measured height of one "X" in its font, then the editor is
    ''' re-centred as in the resize handler. On Error Resume Next lets the centring run even if the
    ''' measuring fails.
    ''' </summary>
    Public Sub FitTextBoxHeight()
        On Error Resume Next
        Dim g As Graphics = Me.CreateGraphics
        txtEditor.Height = g.MeasureString("X", txtEditor.Font).Height
        g.Dispose()
        txtEditor.Top = (Me.ClientRectangle.Height - txtEditor.Height) / 2
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.BackColor = SystemColors.Window
        ' Tab capture and themed button drawing both start enabled. The text box uses the window
        ' background colour by default.
        myEnableTabKey = True
        myEnableVisualStyles = True

    End Sub

    ''' <summary>
    ''' These delegates give the event signatures declared above. The mouse and key ones carry the
    ''' standard Windows Forms event data, and the others carry plain EventArgs.
    ''' </summary>
    Public Delegate Sub DoubleClickHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub KeyUpHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Delegate Sub TextChangedHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub KeyDownHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Delegate Sub MouseHoverHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub ClickHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub KeyPressHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    Public Delegate Sub InvalidCharacterHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub MouseUpHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Delegate Sub ButtonClickHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub MouseMoveHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Delegate Sub MouseDownHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
End Class
End Namespace
