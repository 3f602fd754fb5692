' Draws a flat button that shows a raised frame while the pointer is over it and a sunken frame
' while pressed, and raises Pressed when the mouse button is released over it. The mouse handlers
' set a shared state value and invalidate the control. OnPaint reads that state, renders the
' frame, icon and text into an off-screen memory device context, copies the result to the screen
' in one block, and then resets the state to normal. The frame uses the visual-style theme when
' one is active and falls back to a plain edge otherwise. Turning image mode off stops all mouse
' tracking.
Option Explicit On

Namespace ThemedControls

    Friend Class ThemedPictureButton

        Private mNormalIcon As Icon
        Private mHoverIcon As Icon
        Private mText As String = ""
        ''' <summary>
        ''' When False, all four mouse handlers return at once, so the state never changes and
        ''' Pressed is never raised. OnPaint then skips the frame and draws the hover icon in place
        ''' of the normal icon.
        ''' </summary>
        Private mImageEnabled As Boolean
        ''' <summary>
        ''' Paint state read by OnPaint: 0 draws no frame, 1 the raised frame, and 2 the sunken
        ''' frame.
        ''' </summary>
        Private mState As Integer

        Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        Public Event Pressed As ClickEventHandler

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            mImageEnabled = True

            Font = New Font(Rendering.GridHelpers.DefaultFontName, Rendering.GridHelpers.DefaultFontSize)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            If Not mImageEnabled Then Exit Sub
            mState = 1
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            If Not mImageEnabled Then Exit Sub
            mState = 0
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not mImageEnabled Then Exit Sub
            mState = 2
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If Not mImageEnabled Then Exit Sub
            mState = 1
            Invalidate()
            NativeInterop.NativeMethods.ReleaseCapture()
            ' Lets queued messages, including the repaint requested by Invalidate, be processed
            ' before any Pressed handler runs.
            Application.DoEvents()
            RaiseEvent Pressed(Me, New EventArgs())
        End Sub


        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim themed As Boolean
            Dim iconDrawn As Boolean
            Dim iconX As Integer
            Dim iconY As Integer

            ' The icon is centred when there is no text and left-aligned otherwise. For example, a
            ' client width of 40 with no text gives (40 - 16) / 2 = 12; with text it is always 4.
            If Len(mText) = 0 Then
                iconX = CInt((ClientSize.Width - 16) / 2)
            Else
                iconX = 4
            End If

            iconY = CInt((ClientSize.Height - 16) / 2)

            Dim hdc As IntPtr = e.Graphics.GetHdc()
            Dim memDc As Integer
            Dim oldBitmap As Integer

            ' The off-screen context is sized to the client area. oldBitmap receives the bitmap
            ' the helper displaced, and it must be selected back in during cleanup at the end.
            memDc = Rendering.GridHelpers.CreateMemoryDc(hdc.ToInt32(), ClientSize.Width, ClientSize.Height, oldBitmap)

            ' Filling with the control colour first means state 0 shows a bare face with no
            ' visible border.
            Rendering.GridHelpers.FillRegion(memDc, 0, 0, ClientSize.Width, ClientSize.Height, ColorTranslator.ToWin32(SystemColors.Control), ColorTranslator.ToWin32(SystemColors.Control), False, 1)

            Dim r As NativeInterop.NativeMethods.Rect

            If mImageEnabled Then
                Select Case mState
                    Case 0
                        'Leave the borders in the button face color.

                    Case 1
                        NativeInterop.NativeMethods.SetRect(r, 0, 0, ClientSize.Width, ClientSize.Height)
                        If Rendering.GridHelpers.IsWindowsXPOrLater Then
                            ' Any exception on the themed path is swallowed, leaving themed False
                            ' so the fallback border is drawn.
                            Try
                                ' The theme is used only when themes are active and the cached
                                ' handle is non-zero, and a return of 0 counts as success. Any
                                ' other outcome leaves themed False, so DrawEdge draws the frame
                                ' instead.
                                If NativeInterop.NativeMethods.IsAppThemed() AndAlso Not Rendering.GridHelpers.CachedDeviceHandle.Equals(IntPtr.Zero) Then
                                    Dim result As Integer = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedDeviceHandle, New IntPtr(memDc), 1, 2, r, 0) 'Draw a raised button rect
                                    If result = 0 Then themed = True
                                End If

                            Catch ex As Exception
                            End Try
                        End If

                        If Not themed Then
                            NativeInterop.NativeMethods.DrawEdge(memDc, r, 4, 15)
                        End If

                    Case 2
                        NativeInterop.NativeMethods.SetRect(r, 0, 0, ClientSize.Width, ClientSize.Height)
                        If Rendering.GridHelpers.IsWindowsXPOrLater Then
                            Try
                                If NativeInterop.NativeMethods.IsAppThemed() AndAlso Not Rendering.GridHelpers.CachedDeviceHandle.Equals(IntPtr.Zero) Then
                                    ' This matches the hover case except for the part state passed
                                    ' to the theme call and the edge style used in the fallback.
                                    Dim result As Integer = NativeInterop.NativeMethods.DrawThemeBackground(Rendering.GridHelpers.CachedDeviceHandle, New IntPtr(memDc), 1, 3, r, 0) 'Draw a sunken button rect
                                    If result = 0 Then themed = True
                                End If

                            Catch ex As Exception
                            End Try
                        End If

                        If Not themed Then
                            NativeInterop.NativeMethods.DrawEdge(memDc, r, 2, 15)
                        End If
                End Select

                If mNormalIcon IsNot Nothing Then
                    ' The icon is always drawn at 16 by 16, whatever its own size.
                    NativeInterop.NativeMethods.DrawIconEx(memDc, iconX, iconY, mNormalIcon.Handle.ToInt32, 16, 16, 0, 0, 3)
                    iconDrawn = True
                End If
            ElseIf mHoverIcon IsNot Nothing Then
                NativeInterop.NativeMethods.DrawIconEx(memDc, iconX, iconY + 1, mHoverIcon.Handle.ToInt32, 32, 32, 0, 0, 3)
                iconDrawn = True
            End If

            Dim fontHandle As Integer
            ' A negative height requests the character height. It is derived by scaling the
            ' default point size with a value queried from the memory context against 72. The font
            ' is selected into memDc so that DrawAlignedText uses it, and it is restored and
            ' deleted afterwards.
            fontHandle = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(Rendering.GridHelpers.DefaultFontSize, NativeInterop.NativeMethods.GetDeviceCaps(memDc, 90), 72.0F),
              0, 0, 0, 400, 0, 0, 0,
              1,
              0,
              0,
              0,
              48,
              Rendering.GridHelpers.DefaultFontName)

            Dim oldFont As Integer
            oldFont = NativeInterop.NativeMethods.SelectObject(memDc, fontHandle)

            If iconDrawn Then
                ' With text, the icon sits at x 4 and is 16 wide, so starting the text rectangle
                ' at x 20 places it just past the icon.
                NativeInterop.NativeMethods.SetRect(r, 20, 0, ClientSize.Width, ClientSize.Height)
                Rendering.GridHelpers.DrawAlignedText(memDc, mText, r, 37)
            Else
                NativeInterop.NativeMethods.SetRect(r, 0, 0, ClientSize.Width, ClientSize.Height)
                Rendering.GridHelpers.DrawAlignedText(memDc, mText, r, 37)
            End If

            NativeInterop.NativeMethods.SelectObject(memDc, oldFont)
            NativeInterop.NativeMethods.DeleteObject(fontHandle)

            ' Resetting here means any later repaint with no new mouse event draws the plain face.
            mState = 0

            ' The whole client area is copied to the screen in one operation, so the partly drawn
            ' stages never appear.
            NativeInterop.NativeMethods.BitBlt(hdc.ToInt32, 0, 0, ClientSize.Width, ClientSize.Height, memDc, 0, 0, 13369376)
            ' oldBitmap from the CreateMemoryDc call is passed back before memDc is released, and the
            ' bitmap it selects out is deleted.
            NativeInterop.NativeMethods.DeleteObject(NativeInterop.NativeMethods.SelectObject(memDc, oldBitmap))
            NativeInterop.NativeMethods.DeleteDC(memDc)

            ' The handle taken by GetHdc must be released before e.Graphics can be used again.
            e.Graphics.ReleaseHdc(hdc)
        End Sub


        Public Overrides Sub Refresh()
            ' This only invalidates the control and clears any hover or pressed frame, so the
            ' repaint happens on the next paint message.
            mState = 0
            Invalidate()
        End Sub

        Public Function GetNormalIcon() As Icon
            Return mNormalIcon
        End Function

        Public Sub SetNormalIcon(ByVal Value As Icon)
            mNormalIcon = Value
        End Sub

        Public Function GetHoverIcon() As Icon
            Return mHoverIcon
        End Function

        Public Sub SetHoverIcon(ByVal Value As Icon)
            mHoverIcon = Value
        End Sub


        Public Overrides Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal Value As String)
                mText = Value
            End Set
        End Property

        Public Function GetImageEnabled() As Boolean
            Return mImageEnabled
        End Function

        Public Sub SetImageEnabled(ByVal Value As Boolean)
            ' Returning early avoids a needless repaint. A real change also drops any hover or
            ' pressed state.
            If mImageEnabled = Value Then Exit Sub
            mImageEnabled = Value
            mState = 0
            Invalidate()
        End Sub


        ''' <summary>
        ''' Adjusts the button width to its text and icon.
        '''  </summary>
        Public Sub FitWidthToContent()
            Dim font As Font
            Dim Width As Integer
            ' For example, text measuring 50 with a normal icon gives 50 + 28 = 78. With no text
            ' and no icon, -4 + 8 = 4, which the next check raises to the control height.
            If Len(mText) > 0 Then
                font = New Font(StringTable.GetString(49184), 9)
                Width = CInt(CreateGraphics.MeasureString(mText, font).Width)
            Else
                Width = -4
            End If
            If mNormalIcon Is Nothing Then
                Width += 8
            Else
                Width += 28
            End If

            ' The width is never smaller than the height, so a nearly empty button stays at least
            ' square.
            If Width < Height Then Width = Height

            Me.Width = Width
        End Sub


    End Class
End Namespace
