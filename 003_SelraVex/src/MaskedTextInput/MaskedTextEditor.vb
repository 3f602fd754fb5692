Imports NativeInterop
Imports Rendering

Namespace MaskedTextInput
Friend Class MaskedTextEditor
    Inherits System.Windows.Forms.UserControl
#Region "Global variables"
    Private m_Mask As Byte
    Private m_DecimalLength As Integer
    Private m_WrapText As Boolean
    Private m_EnableTabKey As Boolean
#End Region
#Region "Events"
    Public Delegate Sub TextBoxMouseMoveHandler(ByVal Sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub TextBoxMouseUpHandler(ByVal Sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub MaskedTextChangedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub InvalidInputHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub TextBoxMouseDownHandler(ByVal Sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub TextBoxMouseHoverHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ClickedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub EditorKeyPressHandler(ByVal Sender As Object, ByVal e As KeyPressEventArgs)
    Public Delegate Sub EditorKeyDownHandler(ByVal Sender As Object, ByVal e As KeyEventArgs)
    Public Delegate Sub DoubleClickedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub EditorKeyUpHandler(ByVal Sender As Object, ByVal e As KeyEventArgs)

    Public Event InvalidInput As InvalidInputHandler
    Public Event Clicked As ClickedHandler
    Public Event DoubleClicked As DoubleClickedHandler
    Public Event EditorKeyDown As EditorKeyDownHandler
    Public Event EditorKeyUp As EditorKeyUpHandler
    Public Event EditorKeyPress As EditorKeyPressHandler
    Public Event MaskedTextChanged As MaskedTextChangedHandler
    Public Event TextBoxMouseDown As TextBoxMouseDownHandler
    Public Event TextBoxMouseMove As TextBoxMouseMoveHandler
    Public Event TextBoxMouseUp As TextBoxMouseUpHandler
    Public Event TextBoxMouseHover As TextBoxMouseHoverHandler
#End Region
#Region "Methods"
    Public Sub New()
        MyBase.New()
        ' Required for Windows Form Designer support
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BackColor = SystemColors.Window

        'Set this to zero upon opening the form
        m_Mask = 0

        'Set to zero decimal to show upon initializing
        m_DecimalLength = 0

        'Set the "Text" property to empty
        txtEditor.Text = ""

        ' Tab capture is on by default, so Tab and Shift+Tab go to the host unless this is turned
        ' off.
        m_EnableTabKey = True

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal KeyDat As Keys) As Boolean
        ' We need to override the ProcessCmdKey so we can capture special
        ' keys like Tab and Backtab.
        If Not m_EnableTabKey Then
            ProcessCmdKey = MyBase.ProcessCmdKey(msg, KeyDat)
            Exit Function
        End If
        ' Only key-down messages (WM_KEYDOWN and WM_SYSKEYDOWN) are examined here. Tab and
        ' Shift+Tab are given to the host as EditorKeyDown and reported as handled, so the form
        ' does not move focus. Every other key takes the normal route.
        If msg.Msg = &H100 Or msg.Msg = &H104 Then
            Select Case KeyDat
                Case System.Windows.Forms.Keys.Tab, System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Tab
                    RaiseEvent EditorKeyDown(Me, New KeyEventArgs(KeyDat))
                    Return True
            End Select
            Return MyBase.ProcessCmdKey(msg, KeyDat)
        Else
            Return MyBase.ProcessCmdKey(msg, KeyDat)
        End If
    End Function

    Private Sub txt_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles Me.Click
        RaiseEvent Clicked(Me, e)
    End Sub

    Private Sub txt_DoubleClick(ByVal Sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DoubleClicked(Me, e)
    End Sub

    Private Sub txt_Resize(ByVal Sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Together with the width minus 4, this leaves a 2-pixel margin on the left and right.
        txtEditor.Left = 2
        txtEditor.Width = Me.ClientRectangle.Width - 4
        ' Division gives a Double that is rounded when stored. For example, a height of 21 with a
        ' 14-pixel editor gives 3.5, stored as 4.
        txtEditor.Top = (Me.ClientRectangle.Height - txtEditor.Height) / 2
    End Sub

    Private Sub txtEditor_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles txtEditor.Click
        RaiseEvent Clicked(Me, e)
    End Sub

    Private Sub txtEditor_DoubleClick(ByVal Sender As Object, ByVal e As EventArgs) Handles txtEditor.DoubleClick
        RaiseEvent DoubleClicked(Me, e)
    End Sub

    ''' <summary>
    ''' The host gets the key first. Escape moves the caret to the end only when the host has not
    ''' marked the key handled.
    ''' </summary>
    Private Sub txt_KeyDown(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles txtEditor.KeyDown
        RaiseEvent EditorKeyDown(Me, e)
        If Not e.Handled Then
            If e.KeyCode = Keys.Escape Then
                txtEditor.SelectionStart = txtEditor.TextLength
            End If
        End If

        ' Only with mask 6 and a GridHelpers.DecimalSeparator of "$": the numeric-keypad decimal key is
        ' swallowed and "$" is sent instead. The sent character then arrives through KeyPress and
        ' passes the same decimal check as typed input.
        If e.KeyCode = Keys.Decimal AndAlso (m_Mask = 6) AndAlso GridHelpers.DecimalSeparator = "$" Then
            e.SuppressKeyPress = True
            SendKeys.Send("$")
        End If
    End Sub

    Private Sub txt_KeyUp(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles txtEditor.KeyUp
        RaiseEvent EditorKeyUp(Me, e)
    End Sub

    Private Sub txt_KeyPress(ByVal Sender As Object, ByVal e As KeyPressEventArgs) Handles txtEditor.KeyPress
        System.Windows.Forms.Cursor.Position = System.Windows.Forms.Cursor.Position

        Dim intCheck As Integer

        'If the key pressed represents a control key, then exit
        RaiseEvent EditorKeyPress(Me, e)
        ' The host sees every key press, control characters included, before any mask check.
        ' Control characters such as Backspace never reach the mask. In mask 6, e.Handled is
        ' reassigned below, so whatever the host set is replaced by the ValidateNumericKeyPress result.
        If Char.IsControl(e.KeyChar) Then Exit Sub

        'Based on what our Case is set at, we will perform different checks
        Select Case m_Mask
            'All are OK
            Case 0, 1
            ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
            Case 2
                If Char.IsDigit(e.KeyChar) Then
                    'Check to see if this is an extended character or not so we
                    '  can convert it for ANSI checking.
                    If CStr(e.KeyChar) >= "Ç" And CStr(e.KeyChar) <= "é" Then e.KeyChar = Chr(Asc(e.KeyChar) + &H5C80)
                Else
                    'Invalid
                    RaiseEvent InvalidInput(Me, New System.EventArgs)
                    'Cancel the character inputted
                    e.Handled = True
                End If

            Case 3
                'Check to see if this is an extended character or not so we
                '  can convert it for ANSI checking.
                If CStr(e.KeyChar) >= "â" And CStr(e.KeyChar) <= "ù" Then e.KeyChar = Chr(Asc(e.KeyChar) + &H5C80)

                If Not (Char.IsLetter(e.KeyChar) Or Char.IsDigit(e.KeyChar)) Then
                    'Invalid
                    RaiseEvent InvalidInput(Me, New System.EventArgs)
                    'Cancel the character inputted
                    e.Handled = True
                End If

            ' Lowercase letters are converted before validation, so they are always accepted.
            ' Anything else must already be uppercase, a digit or whitespace.
            Case 4
                'Check to see if it is LowerCase, and convert it to UpperCase
                If Char.IsLower(e.KeyChar) Then
                    'Convert this keychar to an uppercase character
                    e.KeyChar = Char.ToUpper(e.KeyChar)
                Else
                    'Check to see if this is an extended character or not so we
                    '  can convert it for ANSI checking.
                    If CStr(e.KeyChar) >= "â" And CStr(e.KeyChar) <= "ù" Then e.KeyChar = Chr(Asc(e.KeyChar) + &H5C80)

                    'Check for actual UpperCase, Numbers and Spaces
                    If Not (Char.IsUpper(e.KeyChar) Or Char.IsDigit(e.KeyChar) Or Char.IsWhiteSpace(e.KeyChar)) Then
                        'Invalid
                        RaiseEvent InvalidInput(Me, New System.EventArgs)
                        'Cancel the character inputted
                        e.Handled = True
                    End If
                End If

            Case 5
                'Check to see if it is UpperCase, and convert it to LowerCase
                If Char.IsUpper(e.KeyChar) Then
                    'Convert this keychar to a lowercase character
                    e.KeyChar = Char.ToLower(e.KeyChar)
                Else
                    'Check to see if this is an extended character or not so we
                    '  can convert it for ANSI checking.
                    If CStr(e.KeyChar) >= " " And CStr(e.KeyChar) <= " " Then e.KeyChar = Chr(Asc(e.KeyChar) + &H5C80)

                    'Check for actual LowerCase, Numbers and Spaces
                    If Not (Char.IsLower(e.KeyChar) Or Char.IsDigit(e.KeyChar) Or Char.IsWhiteSpace(e.KeyChar)) Then
                        'Invalid
                        RaiseEvent InvalidInput(Me, New System.EventArgs)
                        'Cancel the character inputted
                        e.Handled = True
                    End If
                End If

            Case 6
                'Check to see if this is an extended character or not so we
                '  can convert it for ANSI checking.
                If CStr(e.KeyChar) >= "¼" And CStr(e.KeyChar) <= "í" Then e.KeyChar = Chr(Asc(e.KeyChar) + &H5C80)

                'Check the MaxLength of our input to see if we exceed
                If txtEditor.MaxLength = 0 Then
                    'There is no limit, check only 16 then
                    intCheck = GridHelpers.ValidateNumericKeyPress(CType(Sender, System.Windows.Forms.TextBox), e.KeyChar, 16, m_DecimalLength)
                Else
                    ' ValidateNumericKeyPress gets the limit and the decimal count. A result of 0 lets the
                    ' character through. Any other result suppresses it, but only 1 raises
                    ' InvalidInput, so other nonzero results are dropped silently.
                    intCheck = GridHelpers.ValidateNumericKeyPress(CType(Sender, System.Windows.Forms.TextBox), e.KeyChar, txtEditor.MaxLength, m_DecimalLength)
                End If

                'Now if this did not return 0, then we need to suppress it
                e.Handled = intCheck > 0
                'If this return 1, then they typed past the edge
                If intCheck = 1 Then RaiseEvent InvalidInput(Me, New System.EventArgs)
        End Select
    End Sub

    Private Sub txt_TextChanged(ByVal Sender As Object, ByVal e As EventArgs) Handles txtEditor.TextChanged
        RaiseEvent MaskedTextChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Menus are cleared on every mouse down, so a menu borrowed on an earlier right-click is not
    ''' kept for later clicks. Parent.Parent is the control two levels up.
    ''' </summary>
    Private Sub txtEditor_MouseDown(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles txtEditor.MouseDown
        'Disable any Context of txtEditor if we have already detected
        '  that we have some Context to show.  This will allow us to get
        '  right-click menus from the parent.
        If Not txtEditor.ContextMenu Is Nothing Then txtEditor.ContextMenu = Nothing
        If Not txtEditor.ContextMenuStrip Is Nothing Then txtEditor.ContextMenuStrip = Nothing

        ' If Parent or Parent.Parent is Nothing, the exception is swallowed and no menu is
        ' borrowed. Each menu kind is tried in its own block, so a failure in one does not skip
        ' the other.
        Try
            'txtEditor does not show ContextMenus on its own.  So if we right-click
            '  we will check and see if the parent had one.  If so, we will there-for
            '  assign that to here.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not txtEditor.Parent.Parent.ContextMenu Is Nothing Then
                txtEditor.ContextMenu = txtEditor.Parent.Parent.ContextMenu
            End If
        Catch ex As Exception
        End Try

        Try
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not txtEditor.Parent.Parent.ContextMenuStrip Is Nothing Then
                txtEditor.ContextMenuStrip = txtEditor.Parent.Parent.ContextMenuStrip
            End If
        Catch ex As Exception
        End Try

        ' The mouse events forward the original sender, either txtEditor or this control, while
        ' Clicked and DoubleClicked always pass Me.
        RaiseEvent TextBoxMouseDown(Sender, e)
    End Sub

    Private Sub txt_MouseUp(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles txtEditor.MouseUp, MyBase.MouseUp
        RaiseEvent TextBoxMouseUp(Sender, e)
    End Sub

    Private Sub txt_MouseHover(ByVal Sender As Object, ByVal e As EventArgs) Handles txtEditor.MouseHover, MyBase.MouseHover
        RaiseEvent TextBoxMouseHover(Sender, e)
    End Sub

    Private Sub txt_MouseMove(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles txtEditor.MouseMove, MyBase.MouseMove
        RaiseEvent TextBoxMouseMove(Sender, e)
    End Sub

    Private Sub txt_MouseDown(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
        RaiseEvent TextBoxMouseDown(Sender, e)
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, any failing step is skipped and the rest still run.
    ''' </summary>
    Public Sub UpdateEditorLayout()
        On Error Resume Next
        If m_WrapText Then
            ' When wrapping, the editor fills the client height less a 2-pixel margin at the top
            ' and bottom.
            txtEditor.Height = Me.ClientRectangle.Height - 4
            txtEditor.Top = 2
        Else
            ' Height comes from measuring a fixed sample string in the current font, so it has to
            ' be recomputed after a font change.
            Dim g As Graphics = Me.CreateGraphics
            txtEditor.Height = g.MeasureString(" a" & Chr(13) & " Mi" & Chr(13) & " ", txtEditor.Font).Height
            g.Dispose()
            txtEditor.Top = (Me.ClientRectangle.Height - txtEditor.Height) / 2
        End If
    End Sub
#End Region
#Region "Properties"
    Public Property Locked() As Boolean
        Get
            Return txtEditor.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            txtEditor.ReadOnly = Value
        End Set
    End Property

    Public Function GetMaxLength() As Integer
        Return txtEditor.MaxLength
    End Function

    Public Sub SetMaxLength(ByVal Value As Integer)
        txtEditor.MaxLength = Value
    End Sub

    Public Property DecimalLength() As Integer
        Get
            DecimalLength = m_DecimalLength
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 20 are ignored and the previous length is kept.
            If Value >= 0 AndAlso Value <= 20 Then
                m_DecimalLength = Value
            End If
        End Set
    End Property

    Public Property EnableTabKey() As Boolean
        Get
            Return m_EnableTabKey
        End Get
        Set(ByVal Value As Boolean)
            m_EnableTabKey = Value
        End Set
    End Property

    Public Function IsCaretOnFirstLine() As Boolean
        If m_WrapText Then 'Multiline
            If NativeMethods.SendMessageA(txtEditor.Handle.ToInt32, 187, -1, 0) = NativeMethods.SendMessageA(txtEditor.Handle.ToInt32, 187, 0, 0) Then
                IsCaretOnFirstLine = True
            Else
                IsCaretOnFirstLine = False
            End If
        Else
            ' Without WrapText the editor is single-line, so the caret always counts as on the
            ' first line.
            IsCaretOnFirstLine = True
        End If
    End Function

    Public Function IsCaretOnLastLine() As Boolean
        Dim LineCount As Integer

        If m_WrapText Then  '' Multiline - compare the current line with the last line
            ' EM_GETLINECOUNT (186) returns at least 1, even for empty text.
            LineCount = NativeMethods.SendMessageA(txtEditor.Handle.ToInt32, 186, 0, 0) 'Get Line Count
            If NativeMethods.SendMessageA(txtEditor.Handle.ToInt32, 187, -1, 0) = NativeMethods.SendMessageA(txtEditor.Handle.ToInt32, 187, LineCount - 1, 0) Then
                IsCaretOnLastLine = True
            Else
                IsCaretOnLastLine = False
            End If
        Else 'Single-Line controls
            ' A single-line editor has only one line, so the caret is always on the last line.
            IsCaretOnLastLine = True
        End If
    End Function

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

    Public Overrides Property Text() As String
        Get
            Return txtEditor.Text
        End Get
        Set(ByVal Value As String)
            txtEditor.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Any value above 6 matches no case in the KeyPress filter and behaves like 0 and 1, with no
    ''' filtering.
    ''' </summary>
    Public Property Mask() As Byte
        '0-All Characters
        '1-No Mask/Custom
        '2-Numeric
        '3-Alphanumeric
        '4-Alphanumeric without special characters(Can have Uppercase)
        '5-Alphanumeric without special characters(Can have Lowercase)
        '6-Decimal
        Get
            Return m_Mask
        End Get
        Set(ByVal Value As Byte)
            m_Mask = Value
        End Set
    End Property

    Public Property Alignment() As HorizontalAlignment
        Get
            Return txtEditor.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            If txtEditor.TextAlign <> Value Then
                txtEditor.TextAlign = Value
            End If
        End Set
    End Property

    Public Property WrapText() As Boolean
        Get
            Return m_WrapText
        End Get
        Set(ByVal Value As Boolean)
            ' m_WrapText changes only together with Multiline, which keeps the two in step. Both
            ' start as False.
            If txtEditor.Multiline <> Value Then
                m_WrapText = Value
                txtEditor.Multiline = Value
            End If
        End Set
    End Property

    Public Sub SetEditorFont(ByVal Value As Font)
        If Not txtEditor.Font.Equals(Value) Then
            txtEditor.Font = Value
        End If
    End Sub

    Public Function GetEditorBackColor() As Color
        Return txtEditor.BackColor
    End Function

    Public Sub SetEditorBackColor(ByVal Value As Color)
        txtEditor.BackColor = Value
        ' The control's own back color is set as well, so the margin around the editor matches it.
        Me.BackColor = Value
    End Sub

    Public Overrides Property ForeColor() As Color
        Get
            Return txtEditor.ForeColor
        End Get
        Set(ByVal Value As Color)
            If txtEditor.ForeColor.Equals(Value) = False Then txtEditor.ForeColor = Value
        End Set
    End Property
#End Region

End Class
End Namespace
