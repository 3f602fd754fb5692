' A flat push button that draws itself with GDI calls. It paints a background, an optional theme
' or edge frame, a 16x16 icon and a caption into a memory DC, then copies the result onto the
' control in one step. Mouse overrides switch buttonState between 0 (no frame), 1 (hot) and 2
' (pressed) and invalidate. OnPaint reads that state and then sets it back to 0. Releasing the
' mouse raises Activated. AdjustWidth sizes the control from the caption and the icon.
Namespace PictureButtons
Friend Class PictureButton

    ''' <summary>
    ''' Icon drawn while buttonEnabled is True; it also adds 20 pixels to the width in AdjustWidth.
    ''' </summary>
    Private normalIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon drawn instead of normalIcon while buttonEnabled is False, one pixel lower.
    ''' </summary>
    Private disabledIcon As System.Drawing.Icon

    Private buttonText As String = ""

    ''' <summary>
    ''' The mouse overrides and OnPaint read this flag, not the base Enabled property, so only
    ''' SetEnabled turns the button off.
    ''' </summary>
    Private buttonEnabled As Boolean

    ''' <summary>
    ''' 0 draws no frame, 1 draws the hot frame and 2 draws the pressed frame.
    ''' </summary>
    Private buttonState As Integer

    ''' <summary>
    ''' Same signature as System.EventHandler; it is used only by Activated.
    ''' </summary>
    Public Delegate Sub ClickEventHandler2(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Event Activated As ClickEventHandler2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        buttonEnabled = True
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        ' A disabled button ignores the mouse, so its state stays at 0.
        If Not (buttonEnabled) Then Exit Sub
        buttonState = 1
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        If Not (buttonEnabled) Then Exit Sub
        buttonState = 0
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (buttonEnabled) Then Exit Sub
        buttonState = 2
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (buttonEnabled) Then Exit Sub
        buttonState = 1
        Invalidate()

        ' Releases the mouse capture that the press took.
        NativeInterop.NativeMethods.ReleaseCapture()

        ' Processes pending messages so the hot repaint happens before the Activated handlers run,
        ' even if they take a long time.
        Application.DoEvents()

        RaiseEvent Activated(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' All drawing goes to an off-screen DC, and only the final BitBlt touches the control, so a
    ''' half-drawn frame never shows.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim hdc As System.IntPtr
        Dim memDc As Integer
        Dim oldBitmap As Integer
        Dim themed As Boolean

        Dim iconDrawn As Boolean

        Dim iconLeft As Integer
        Dim fontHandle As Integer
        Dim oldFont As Integer
        Dim result As Integer

        ' With no caption the icon is centred. For a width of 25, (25-16)/2 = 4.5, and CInt rounds
        ' it to the even number 4. With a caption the icon sits at x = 4.
        If Len(buttonText) = 0 Then
            iconLeft = CInt((Me.ClientSize.Width - 16) / 2)
        Else
            iconLeft = 4
        End If

        Dim iconTop As Integer = CInt((Me.ClientSize.Height - 16) / 2)

        ' While this raw hdc is held, e.Graphics must not be used. It is released at the end of
        ' the method.
        hdc = e.Graphics.GetHdc

        ' -------------------------------------------------------------
        ' draw background to a memory hdc
        ' -------------------------------------------------------------

        memDc = Rendering.GridHelpers.CreateMemoryDc(hdc.ToInt32, Me.ClientSize.Width, Me.ClientSize.Height, oldBitmap)

        Rendering.GridHelpers.FillRegion(
                                    memDc, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height,
                                    Drawing.ColorTranslator.ToWin32(SystemColors.Control), Drawing.ColorTranslator.ToWin32(SystemColors.Control),
                                    False, 1)

        ' -------------------------------------------------------------
        ' paint theme button and store info about how it was painted
        ' -------------------------------------------------------------

        Dim buttonRect As NativeInterop.NativeMethods.Rect

        If (buttonEnabled) Then
            Select Case buttonState
                ' State 0 draws nothing over the plain background.
                Case 0
                Case 1
                    ' Hot

                    NativeInterop.NativeMethods.SetRect(buttonRect, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height)

                    If (Rendering.GridHelpers.IsWindowsXPOrLater) Then
                        Try
                            ' Theme drawing is tried only when the app is themed and GridHelpers
                            ' holds a non-zero shared handle. Any exception falls through to
                            ' DrawEdge.
                            If NativeInterop.NativeMethods.IsAppThemed() AndAlso Not Rendering.GridHelpers.CachedDeviceHandle.Equals(IntPtr.Zero) Then
                                result = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedDeviceHandle, New IntPtr(memDc), 1, 2, buttonRect, 0)
                                ' A return value of 0 (S_OK) means the theme drew the hot frame,
                                ' so no edge is needed.
                                If (result = 0) Then
                                    themed = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    If Not (themed) Then
                        NativeInterop.NativeMethods.DrawEdge(memDc, buttonRect, 4, 15)
                    End If
                Case 2
                    ' Pressed

                    NativeInterop.NativeMethods.SetRect(buttonRect, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height)

                    If (Rendering.GridHelpers.IsWindowsXPOrLater) Then
                        Try
                            If NativeInterop.NativeMethods.IsAppThemed() AndAlso Not Rendering.GridHelpers.CachedDeviceHandle.Equals(IntPtr.Zero) Then
                                result = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedDeviceHandle, New IntPtr(memDc), 1, 3, buttonRect, 0)
                                If (result = 0) Then
                                    themed = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    If Not (themed) Then
                        NativeInterop.NativeMethods.DrawEdge(memDc, buttonRect, 2, 15)
                    End If
            End Select

            ' The icon is drawn in every enabled state. iconDrawn later moves the caption to the
            ' right of it.
            If Not (normalIcon Is Nothing) Then

                NativeInterop.NativeMethods.DrawIconEx(
                                            memDc,
                                            iconLeft, iconTop,
                                            normalIcon.Handle.ToInt32,
                                            16, 16,
                                            0, 0, 3)
                iconDrawn = True
            End If
        Else
            If Not (disabledIcon Is Nothing) Then

                NativeInterop.NativeMethods.DrawIconEx(
                                            memDc,
                                            iconLeft, iconTop + 1,
                                            disabledIcon.Handle.ToInt32,
                                            16, 16,
                                            0, 0, 3)
                iconDrawn = True
            End If
        End If

        ' -------------------------------------------------------------
        ' draw the text
        ' -------------------------------------------------------------

        If Not (Rendering.GridHelpers.DefaultFontName Is Nothing) Then
            ' The negated scaled size goes to CreateFont as the height; GDI reads a negative
            ' height as a character height rather than a cell height.
            fontHandle = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(Rendering.GridHelpers.DefaultFontSize, NativeInterop.NativeMethods.GetDeviceCaps(memDc, 90), 72.0F), 0, 0, 0, 400, 0, 0, 0, 1, 0, 0, 0, 48, Rendering.GridHelpers.DefaultFontName)
            oldFont = NativeInterop.NativeMethods.SelectObject(memDc, fontHandle)
        End If

        ' An icon ends at x = 20 (4 + 16), so the caption rectangle starts there. Without an icon
        ' the caption uses the full width.
        If iconDrawn Then

            NativeInterop.NativeMethods.SetRect(buttonRect, 20, 0, Me.ClientSize.Width, Me.ClientSize.Height)

            Rendering.GridHelpers.DrawAlignedText(memDc, buttonText, buttonRect, 37)
        Else

            NativeInterop.NativeMethods.SetRect(buttonRect, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height)

            Rendering.GridHelpers.DrawAlignedText(memDc, buttonText, buttonRect, 37)
        End If

        ' The old font must be selected back in before the new one is deleted, because a GDI
        ' object cannot be deleted while it is still selected.
        If Not (Rendering.GridHelpers.DefaultFontName Is Nothing) Then
            NativeInterop.NativeMethods.SelectObject(memDc, oldFont)
            NativeInterop.NativeMethods.DeleteObject(fontHandle)
        End If

        ' Resetting here means that any later repaint without a new mouse event draws the button
        ' flat again.
        buttonState = 0

        ' -------------------------------------------------------------
        ' copy complete result to e.Graphics.Output using Win32 API
        ' -------------------------------------------------------------

        NativeInterop.NativeMethods.BitBlt(hdc.ToInt32, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height, memDc, 0, 0, 13369376)

        ' -------------------------------------------------------------
        ' free everything on the hdc after copy
        ' -------------------------------------------------------------

        ' Restore SelectObject mem hdc, and delete the bitmap it selects out
        NativeInterop.NativeMethods.DeleteObject(NativeInterop.NativeMethods.SelectObject(memDc, oldBitmap))

        NativeInterop.NativeMethods.DeleteDC(memDc)


        e.Graphics.ReleaseHdc(hdc)

    End Sub

    ''' <summary>
    ''' Unlike the base Refresh, this only clears the hot or pressed look and invalidates. The
    ''' repaint comes with the next paint message.
    ''' </summary>
    Public Overrides Sub Refresh()

        buttonState = 0

        Me.Invalidate()

    End Sub


    Public Function GetNormalIcon() As System.Drawing.Icon
        Return normalIcon
    End Function

    Public Sub SetNormalIcon(ByVal value As System.Drawing.Icon)
        normalIcon = value
    End Sub

    Public Function GetDisabledIcon() As System.Drawing.Icon
        Return disabledIcon
    End Function

    Public Sub SetDisabledIcon(ByVal value As System.Drawing.Icon)
        disabledIcon = value
    End Sub

    ''' <summary>
    ''' Setting the caption neither repaints nor resizes the control. AdjustWidth recomputes the
    ''' width from it.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return buttonText
        End Get
        Set(ByVal Value As String)
            buttonText = Value
        End Set
    End Property

    Public Function GetEnabled() As Boolean
        Return buttonEnabled
    End Function

    Public Sub SetEnabled(ByVal value As Boolean)
        ' Setting the same value again does nothing. A real change clears any hot or pressed look
        ' and repaints.
        If buttonEnabled <> value Then
            buttonEnabled = value
            buttonState = 0
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Width is the measured caption width plus 8, or plus 28 when there is a normal icon. It is
    ''' never less than the control's height. For example, a 50-pixel caption with an icon gives 78.
    ''' </summary>
    Public Sub AdjustWidth()

        Dim textFont As System.Drawing.Font
        Dim newWidth As Integer

        If Len(buttonText) > 0 Then

            textFont = New Drawing.Font(Rendering.GridHelpers.DefaultFontName, Rendering.GridHelpers.DefaultFontSize)

            Using measureGraphics As System.Drawing.Graphics = Me.CreateGraphics()
                newWidth = CInt(measureGraphics.MeasureString(
                            buttonText, textFont).Width)
            End Using
            textFont.Dispose()

        Else
            ' The -4 offsets the padding, so an icon-only button gets 24 (4 + 16 + 4). That is
            ' still raised to the height when the height is larger, for example 26.
            newWidth = -4

        End If

        ' Only normalIcon counts here, so a button that has just a disabled icon is sized as if it
        ' had no icon.
        If (normalIcon Is Nothing) Then
            newWidth = newWidth + 8
        Else
            newWidth = newWidth + 28
        End If

        If (newWidth < Me.Height) Then
            newWidth = Me.Height
        End If

        Me.Width = newWidth
    End Sub

End Class
End Namespace
