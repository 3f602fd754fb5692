' Implements a date and time entry control: a fixed-length text editor that accepts typing only in
' masked positions, a drop-down button, and a popup calendar painted by hand into picDropDown. The
' working date lives in mintYear, mintMonth and mintDay. Keyboard navigation, arrow scrolling, day
' clicks and parsing of the editor text all write these fields, and each change invalidates
' picDropDown, which redraws entirely from them. RebuildMask must run after the format, mode or
' mask-display settings change, because the typing and deletion handlers read the masks it builds.
' ShowPopup loads the date from the text, detaches picDropDown as a separate window and captures
' the mouse. Every path that closes the popup hides it and releases capture, and all but HidePopup
' also raise PopupClosed.
#Region " Imports "

Imports System.ComponentModel
Imports NativeInterop
Imports Rendering
Imports System.Threading
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing

#End Region

Namespace DatePickerControls
#Region " Control "
''' <summary>
''' Mouse events are forwarded with the sender that received them (picButton, txtEditor or the
''' control itself), so handlers of MouseRouted, PointerMoved, PointerReleased and Hovered should
''' not assume Sender is always the DatePicker.
''' </summary>
Friend Class DatePicker

#Region " Constants "

    ''' <summary>
    ''' picDropDown_MouseUp restores tmrUpDown.Interval to DROP_DELAY and tmrUpDown_Tick switches it
    ''' to REPEAT_DELAY, so the first automatic repeat after a press waits longer than the repeats
    ''' that follow.
    ''' </summary>
    Private Const DROP_DELAY As Integer = 200   ' milliseconds before the up/down value starts repeating.
    Private Const REPEAT_DELAY As Integer = 80  ' milliseconds between repeats.

    ''' <summary>
    ''' ProcessCmdKey intercepts Tab only on these two message kinds; any other message is passed to
    ''' the base class unchanged.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104

#End Region

#Region " Delegates "

    ''' <summary>
    ''' Each event has its own delegate with the usual sender and arguments shape; the key and char
    ''' delegates carry the editor's own argument objects, so the host sees keys exactly as
    ''' txtEditor received them.
    ''' </summary>
    Public Delegate Sub PopupOpenedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub KeyRoutedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub HoveredHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub DateChangedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub CharTypedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Delegate Sub KeyReleasedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub PointerReleasedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub DoubleClickedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub PopupClosedHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub PointerMovedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseRoutedHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub DateCommittedHandler(ByVal Sender As Object, ByVal e As EventArgs)

#End Region

#Region " Member Variables "

    ' The rectangles for various parts of the control.
    Private rectMonthUp As NativeMethods.Rect
    ''' <summary>
    ''' Hit tests with PointInRect use these rectangles, set once in InitializeControl to fixed
    ''' pixel positions inside the 180-pixel-wide popup header. The year arrows sit at the left and
    ''' the month arrows at the right.
    ''' </summary>
    Private rectMonthDown As NativeMethods.Rect
    Private rectYearUp As NativeMethods.Rect
    Private rectYearDown As NativeMethods.Rect

    ' The selected date.
    Private mintYear As Integer
    ''' <summary>
    ''' Together these three fields hold the calendar's working date. They can briefly name a day
    ''' past the month's end, for example after a month change; picDropDown_Paint clamps mintDay to
    ''' the month length before it draws.
    ''' </summary>
    Private mintMonth As Integer
    Private mintDay As Integer

    ' The scroll action repeated by the up/down timer.
    Private mstrScrollOrigin As String
    ''' <summary>
    ''' Set in picDropDown_MouseDown from StringTable entries and replayed unchanged by every
    ''' tmrUpDown tick. ScrollCalendar compares them against its own table entries to pick the
    ''' direction and step.
    ''' </summary>
    Private mstrScrollType As String

    ' The position of the cursor the last time the mouse was pressed in the drop-down.
    Private mintLastX As Integer
    ''' <summary>
    ''' Recorded on every press in picDropDown_MouseDown, before any of the arrow hit tests run.
    ''' </summary>
    Private mintLastY As Integer

    ''' <summary>
    ''' 0, 1 and 2 select year-month-day, month-day-year and day-month-year field order, as the
    ''' parsing in Text and ShowPopup shows.
    ''' </summary>
    Private mlngDateFormat As Integer
    ''' <summary>
    ''' 0 to 3: formats 0 and 1 include seconds and 2 and 3 stop at minutes. Formats 1 and 3 use a
    ''' 12-hour clock followed by an AM/PM part, which is why the Text accessors reduce hours modulo
    ''' 12 for them.
    ''' </summary>
    Private mlngTimeFormat As Integer

    ' Drop-down button.
    Private mbmpDP As Bitmap
    Private mbmpDPPressed As Bitmap

    ' Scroll arrows.
    Private mbmpUp As Bitmap
    Private mbmpDPUnused As Boolean = False
    ''' <summary>
    ''' Each scroll arrow has normal, hot and pressed images. picDropDown_Paint picks one per arrow
    ''' from its hot flag and mblnDropDownPressed, and the same up and down images serve both the
    ''' month and the year arrows.
    ''' </summary>
    Private mbmpUpHot As Bitmap
    Private mbmpUpPressed As Bitmap
    Private mbmpDown As Bitmap
    Private mbmpDownHot As Bitmap
    Private mbmpDownPressed As Bitmap

    ' Days.
    Private mbmpCheck As Bitmap

    ''' <summary>
    ''' Set True around code-driven writes to txtEditor in picDropDown_MouseUp and the Text setter.
    ''' </summary>
    Private mblnSettingText As Boolean

    ' More display information.
    Private mblnMonthUpHot As Boolean
    ''' <summary>
    ''' Only one of the four flags is set at a time, because every caller of SetArrowStates passes
    ''' at most one True.
    ''' </summary>
    Private mblnMonthDownHot As Boolean
    Private mblnYearUpHot As Boolean
    Private mblnYearDownHot As Boolean

    ''' <summary>
    ''' True between a press and a release inside the drop-down. Together with an arrow's hot flag,
    ''' it selects the pressed image for that arrow.
    ''' </summary>
    Private mblnDropDownPressed As Boolean
    ''' <summary>
    ''' Both button flags go True on a left press; hot alone is set on mouse enter. Pressed without
    ''' hot draws as normal, because picButton_Paint tests hot first.
    ''' </summary>
    Private mblnButtonHot As Boolean
    Private mblnButtonPressed As Boolean

    ' Colors.
    Private mintMDDTitleColor As Integer
    ''' <summary>
    ''' Stored as ColorTranslator.ToWin32 values, the integer colour form taken by the native GDI
    ''' calls used elsewhere in this class.
    ''' </summary>
    Private mintMDDTitleFontColor As Integer
    Private mintMDDMonthColor As Integer

    ''' <summary>
    ''' Defaults to True in InitializeControl. While it is True, Tab and Shift+Tab are swallowed by
    ''' ProcessCmdKey and surface only as KeyRouted, so the form does not move focus by itself.
    ''' </summary>
    Private mblnEnableTabKey As Boolean

    ''' <summary>
    ''' The themed drawing in picButton_Paint is attempted only when this is True; otherwise the
    ''' button is always drawn with brushes.
    ''' </summary>
    Private mblnEnableVisualStyles As Boolean

    ''' <summary>
    ''' Read only by RebuildMask. It decides whether the empty editor shows the mask characters
    ''' themselves and which separator text writes use.
    ''' </summary>
    Private mblnDisplayDateTimeMask As Boolean

    ''' <summary>
    ''' The separator used when code writes dates into the editor. RebuildMask sets it to the
    ''' culture separator or to a table entry, so writes line up with the template.
    ''' </summary>
    Private mstrDateSep As String
    ''' <summary>
    ''' 0 edits a date only, 1 a time only, and 2 a date followed by a time. Mode 1 hides the
    ''' drop-down button and blocks opening the popup from the keyboard.
    ''' </summary>
    Private mintDateTimeMode As Integer
    ''' <summary>
    ''' A per-character layout built by RebuildMask. The KeyPress handler compares the character at
    ''' the caret position against table entries to decide what may be typed there.
    ''' </summary>
    Private mstrDateMask As String
    ''' <summary>
    ''' The empty template text. RebuildMask and the invalid-input paths reset the editor to it, and
    ''' Delete and Backspace copy characters from it to blank positions while keeping the length
    ''' fixed.
    ''' </summary>
    Private mstrDateEditor As String
    ''' <summary>
    ''' A per-position limit: a typed digit is accepted only if it is not greater, as a
    ''' one-character string, than the character at the same position here.
    ''' </summary>
    Private mstrDateEditorMask As String
    ''' <summary>
    ''' Captured once from the current thread's culture in InitializeControl. A later culture change
    ''' is not picked up.
    ''' </summary>
    Private mstrCultureDateSep As String

    ' Set when the year was entered with two digits.
    Private mblnAdjustedYear As Boolean

    ''' <summary>
    ''' PopupOpened is raised at the end of ShowPopup. PopupClosed is raised by each close path
    ''' except HidePopup.
    ''' </summary>
    Public Event PopupOpened As PopupOpenedHandler
    Public Event PopupClosed As PopupClosedHandler
    Public Event DateChanged As DateChangedHandler
    Public Event DoubleClicked As DoubleClickedHandler
    Public Event KeyRouted As KeyRoutedHandler
    Public Event KeyReleased As KeyReleasedHandler
    Public Event CharTyped As CharTypedHandler
    Public Event DateCommitted As DateCommittedHandler
    Public Event MouseRouted As MouseRoutedHandler
    Public Event PointerMoved As PointerMovedHandler
    Public Event PointerReleased As PointerReleasedHandler
    Public Event Hovered As HoveredHandler

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' InitializeComponent must run first, because InitializeControl sizes picDropDown and reads
    ''' other child controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        InitializeControl()

    End Sub

    'Key down handler for ProcessCmdKey routine.
    ' Tab keys are handled here and passed on through the KeyRouted event.
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal key As System.Windows.Forms.Keys) As Boolean

        ' Built only so the Tab case can pass the key data to KeyRouted handlers.
        Dim e As System.Windows.Forms.KeyEventArgs

        'was EnableTabKey property set to true.
        If Me.mblnEnableTabKey = False Then
            'property set to false, let the system handle tab keys.
            Return MyBase.ProcessCmdKey(msg, key)
        End If

        'return a KeyEventArgs from the key event data.
        e = New System.Windows.Forms.KeyEventArgs(key)

        'what type of event are we evaluating.
        If msg.Msg = WM_KEYDOWN OrElse msg.Msg = WM_SYSKEYDOWN Then
            'Select case on event keystroke.
            Select Case key
                ' key carries modifier bits, so Shift+Tab arrives as Keys.Shift Or Keys.Tab.
                ' Ctrl+Tab and Alt+Tab match neither case and go to the base class.
                Case Keys.Tab, Keys.Shift Or Keys.Tab  'a tab key.
                    'pass the key on.
                    RaiseEvent KeyRouted(Me, e)

                    ' Returning True marks the key as processed, so neither the form nor the base
                    ' class also acts on the Tab.
                    Return True
                Case Else
                    'Just let windows handle it normally, 
                    ' no particular concern to us.
                    Return MyBase.ProcessCmdKey(msg, key)
            End Select
        Else
            'not a WM_KEYDOWN message, do nothing.
            Return MyBase.ProcessCmdKey(msg, key)
        End If

    End Function

    ' End of ProcessCmdKey

    Private Sub tmrUpDown_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpDown.Tick
        ' The tick repeats the step stored at mouse down. The first tick waits the current
        ' Interval (DROP_DELAY once a release has reset it), and every later tick waits
        ' REPEAT_DELAY until picDropDown_MouseUp disables the timer.
        ScrollCalendar(mstrScrollOrigin, mstrScrollType)
        tmrUpDown.Interval = REPEAT_DELAY
    End Sub

    Private Sub tmrCapture_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCapture.Tick
        ' One-shot: the timer disables itself after capturing the mouse for the drop-down again,
        ' one tick after a release that did not pick a day.
        NativeMethods.SetCapture(picDropDown.Handle.ToInt32())
        tmrCapture.Enabled = False
    End Sub

    Private Sub DatePicker_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub DatePicker_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DoubleClicked(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Closes an open popup when focus leaves the control, so the popup never stays behind holding
    ''' mouse capture.
    ''' </summary>
    Private Sub DatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Leave
        If picDropDown.Visible Then
            picDropDown.Visible = False
            NativeMethods.ReleaseCapture()
            RaiseEvent PopupClosed(Me, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Each resize lays out the editor and button again.
    ''' </summary>
    Private Sub DatePicker_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        LayoutChildren()
    End Sub

    ''' <summary>
    ''' Raised for every change, whether typed or written by code such as RebuildMask, SetDateText
    ''' or the Text setter.
    ''' </summary>
    Private Sub txtEditor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEditor.TextChanged
        RaiseEvent DateCommitted(Me, e)
    End Sub

    Private Sub txtEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEditor.KeyDown
        ' A runtime error, such as DateSerial or DateAdd going out of range, continues at the next
        ' statement instead of leaving the key handler.
        On Error Resume Next
        Dim intPos As Integer
        Dim dtDate, dtLimit As Date

        ' While the popup is open, keys move the calendar's working date and never reach the text
        ' box, because e.Handled is set after the Select.
        If picDropDown.Visible Then
            Select Case e.KeyCode
                Case Keys.Up
                    ' One week back, clamped at 1 Jan 1900. For example, 3 Jan 1900 minus 7 days
                    ' gives 27 Dec 1899, which is raised to 1 Jan 1900.
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    dtDate = DateAdd(DateInterval.Day, -7, dtDate)
                    dtLimit = DateSerial(1900, 1, 1)
                    If dtDate < dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    ' Called with no arguments, SetArrowStates clears every arrow hot flag and
                    ' invalidates the popup, so it repaints with the new date.
                    SetArrowStates()
                Case Keys.Down
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    dtDate = DateAdd(DateInterval.Day, 7, dtDate)
                    ' Forward moves are clamped to 31 Dec 9999, the last date the Date type holds.
                    dtLimit = DateSerial(9999, 12, 31)
                    If dtDate > dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    SetArrowStates()
                Case Keys.Left
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    dtDate = DateAdd(DateInterval.Day, -1, dtDate)
                    dtLimit = DateSerial(1900, 1, 1)
                    If dtDate < dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    SetArrowStates()
                Case Keys.Right
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    dtDate = DateAdd(DateInterval.Day, 1, dtDate)
                    dtLimit = DateSerial(9999, 12, 31)
                    If dtDate > dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    SetArrowStates()
                ' PageUp moves back one month, or one year with Ctrl. DateAdd keeps the day inside
                ' the target month, so 31 Mar becomes 28 or 29 Feb.
                Case Keys.PageUp
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    If e.Control Then
                        dtDate = DateAdd(DateInterval.Year, -1, dtDate)
                    Else
                        dtDate = DateAdd(DateInterval.Month, -1, dtDate)
                    End If
                    dtLimit = DateSerial(1900, 1, 1)
                    If dtDate < dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    SetArrowStates()
                Case Keys.PageDown
                    dtDate = DateSerial(mintYear, mintMonth, mintDay)
                    If e.Control Then
                        dtDate = DateAdd(DateInterval.Year, 1, dtDate)
                    Else
                        dtDate = DateAdd(DateInterval.Month, 1, dtDate)
                    End If
                    dtLimit = DateSerial(9999, 12, 31)
                    If dtDate > dtLimit Then
                        dtDate = dtLimit
                    End If
                    mintYear = dtDate.Year
                    mintMonth = dtDate.Month
                    mintDay = dtDate.Day
                    SetArrowStates()
                ' Home and End jump within the shown month only. End uses DaysInMonth, for example
                ' 29 in February 2024.
                Case Keys.Home
                    mintDay = 1
                    SetArrowStates()
                Case Keys.End
                    mintDay = DateTime.DaysInMonth(mintYear, mintMonth)
                    SetArrowStates()
                Case Keys.Escape
                    picDropDown.Visible = False
                    NativeMethods.ReleaseCapture()
                    RaiseEvent PopupClosed(Me, New EventArgs())
                ' Enter commits the working date to the editor and closes the popup. In mode 2 the
                ' caret goes to offset 11, the same offset SetDateText uses through
                ' Mid(txtEditor.Text, 11) to keep the time part; otherwise it goes to the end of
                ' the text.
                Case Keys.Return
                    SetDateText(mintYear, mintMonth, mintDay)
                    picDropDown.Visible = False
                    NativeMethods.ReleaseCapture()
                    RaiseEvent PopupClosed(Me, New EventArgs())
                    If mintDateTimeMode = 2 Then
                        txtEditor.SelectionStart = 11
                    Else
                        txtEditor.SelectionStart = Len(txtEditor.Text)
                    End If
                    txtEditor.SelectionLength = 0
            End Select
            e.Handled = True
            Exit Sub
        End If

        ' The popup is closed here. F4 opens it except in time-only mode or with Alt held, and the
        ' key is forwarded through KeyRouted in every case.
        Select Case e.KeyCode
            Case Keys.F4
                If mintDateTimeMode <> 1 AndAlso Not e.Alt Then
                    ShowPopup()
                End If
                RaiseEvent KeyRouted(Me, e)
            ' Alt+Down opens the popup, or is forwarded in time-only mode. Plain Down is always
            ' forwarded.
            Case Keys.Down
                If e.Alt Then
                    If mintDateTimeMode <> 1 Then
                        ShowPopup()
                    Else
                        RaiseEvent KeyRouted(Me, e)
                    End If
                Else
                    RaiseEvent KeyRouted(Me, e)
                End If
            ' Delete restores the selected characters from the template instead of removing them,
            ' so the text length and the separator positions never change. Selecting 2 characters
            ' from position 3 puts template characters 4 and 5 back into the text. With no
            ' selection, nothing changes.
            Case Keys.Delete
                e.Handled = True
                If txtEditor.SelectionLength > 0 Then
                    txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & Mid(mstrDateEditor, txtEditor.SelectionStart + 1, txtEditor.SelectionLength) & Mid(txtEditor.Text, txtEditor.SelectionStart + txtEditor.SelectionLength + 1)
                End If
            ' With no selection, Backspace restores the one character before the caret from the
            ' template and moves the caret left. At position 0 it does nothing.
            Case Keys.Back
                e.Handled = True
                If txtEditor.SelectionLength > 0 Then
                    txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & Mid(mstrDateEditor, txtEditor.SelectionStart + 1, txtEditor.SelectionLength) & Mid(txtEditor.Text, txtEditor.SelectionStart + txtEditor.SelectionLength + 1)
                ElseIf txtEditor.SelectionStart > 0 Then
                    intPos = txtEditor.SelectionStart
                    txtEditor.Text = Strings.Left(txtEditor.Text, intPos - 1) & Mid(mstrDateEditor, intPos, 1) & Mid(txtEditor.Text, intPos + 1)
                    txtEditor.SelectionStart = intPos - 1
                End If
            Case Else
                RaiseEvent KeyRouted(Me, e)
        End Select
    End Sub

    Private Sub txtEditor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEditor.KeyPress
        On Error Resume Next
        Dim intPos, intPos2, intPos3, intPos4 As Integer

        ' Raised before any filtering, so the host sees every character, including those discarded
        ' below.
        RaiseEvent CharTyped(Me, e)
        System.Windows.Forms.Cursor.Position = System.Windows.Forms.Cursor.Position

        Select Case e.KeyChar
            ' Esc closes the popup if it is open. Because e.Handled stays False, the text box
            ' still receives the character.
            Case ChrW(27)
                If picDropDown.Visible Then
                    picDropDown.Visible = False
                    NativeMethods.ReleaseCapture()
                    RaiseEvent PopupClosed(Me, New EventArgs())
                End If
            Case ChrW(13)
            ' A digit is accepted only inside the template and when it is not above the limit
            ' character at that position; for example, a limit of 3 accepts 0 to 3 and rejects 4.
            ' If the mask character there matches the table entry, the digit overwrites one
            ' character: Left plus the digit plus Mid from SelectionStart + 2 drops the old one.
            Case "0"c To "9"c
                intPos = txtEditor.SelectionStart
                If intPos < Len(mstrDateEditor) Then
                    If CStr(e.KeyChar) <= Mid(mstrDateEditorMask, intPos + 1, 1) Then
                        If Mid(mstrDateMask, intPos + 1, 1) = StringTable.GetString(18926) Then
                            txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & CStr(e.KeyChar) & Mid(txtEditor.Text, txtEditor.SelectionStart + 2)
                            ' After an overwrite, the caret moves one place when the next mask
                            ' character matches this entry and two places otherwise, which steps
                            ' over the single character between fields.
                            If Mid(mstrDateMask, intPos + 2, 1) = StringTable.GetString(18932) Then
                                txtEditor.SelectionStart = intPos + 1
                            Else
                                txtEditor.SelectionStart = intPos + 2
                            End If
                        Else
                            txtEditor.SelectionStart = intPos + 1
                        End If
                        txtEditor.SelectionLength = 0
                    End If
                End If
                ' Handled is always set, so the TextBox never inserts the typed character itself;
                ' every edit goes through the overwrite paths above.
                e.Handled = True
            ' A and P are uppercased and written only where the mask character matches the table
            ' entry. The bound check here uses the current text length, not the template length.
            Case "a"c, "A"c, "p"c, "P"c
                intPos2 = txtEditor.SelectionStart
                If intPos2 < Len(txtEditor.Text) Then
                    If Mid(mstrDateMask, intPos2 + 1, 1) = StringTable.GetString(18938) Then
                        txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & CStr(UCase(e.KeyChar)) & Mid(txtEditor.Text, txtEditor.SelectionStart + 2)
                        txtEditor.SelectionStart = intPos2 + 1
                    End If
                End If
                e.Handled = True
            Case "m"c, "M"c
                intPos3 = txtEditor.SelectionStart
                If intPos3 < Len(txtEditor.Text) Then
                    If Mid(mstrDateMask, intPos3 + 1, 1) = StringTable.GetString(18944) Then
                        txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & CStr(UCase(e.KeyChar)) & Mid(txtEditor.Text, txtEditor.SelectionStart + 2)
                        txtEditor.SelectionStart = intPos3 + 1
                    End If
                End If
                e.Handled = True
            ' A space is written as a table string, and only at positions whose mask character
            ' matches the entry.
            Case " "c
                intPos4 = txtEditor.SelectionStart
                If intPos4 < Len(txtEditor.Text) Then
                    If Mid(mstrDateMask, intPos4 + 1, 1) = StringTable.GetString(18950) Then
                        txtEditor.Text = Strings.Left(txtEditor.Text, txtEditor.SelectionStart) & StringTable.GetString(18956) & Mid(txtEditor.Text, txtEditor.SelectionStart + 2)
                        txtEditor.SelectionStart = intPos4 + 1
                    End If
                End If
                e.Handled = True
            ' Every other character is discarded.
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub txtEditor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEditor.KeyUp
        RaiseEvent KeyReleased(Me, e)
    End Sub

    Private Sub txtEditor_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtEditor.DoubleClick
        RaiseEvent DoubleClicked(Me, e)
    End Sub

    ''' <summary>
    ''' A left press marks the button pressed and hot for repainting. MouseRouted is raised for
    ''' every button, with picButton as the sender.
    ''' </summary>
    Private Sub picButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButton.MouseDown
        If e.Button = MouseButtons.Left Then
            mblnButtonHot = True
            mblnButtonPressed = True
            picButton.Invalidate()
        End If
        RaiseEvent MouseRouted(sender, e)
    End Sub

    ''' <summary>
    ''' Releasing the left button opens the popup even if the pointer has moved off the button; the
    ''' pressed look is cleared first.
    ''' </summary>
    Private Sub picButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButton.MouseUp
        If e.Button = MouseButtons.Left Then
            mblnButtonHot = False
            mblnButtonPressed = False
            picButton.Invalidate()
            ShowPopup()
        End If
        RaiseEvent PointerReleased(sender, e)
    End Sub

    Private Sub picButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles picButton.MouseEnter
        mblnButtonHot = True
        picButton.Invalidate()
    End Sub

    Private Sub picButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles picButton.MouseLeave
        mblnButtonHot = False
        picButton.Invalidate()
    End Sub

    Private Sub picButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picButton.Paint
        e.Graphics.Clear(Color.White)
        Dim intResult As Integer
        Dim hdc As IntPtr
        Dim rectButton As NativeMethods.Rect

        ' The theme path runs only when visual styles are enabled, the OS check passes, the
        ' application is themed and GridHelpers holds a non-zero theme handle. Part 1 is drawn in
        ' state 3 when pressed, 2 when only hot and 1 otherwise.
        If mblnEnableVisualStyles AndAlso GridHelpers.IsWindowsXPOrLater Then
            Try
                If NativeMethods.IsAppThemed() AndAlso Not GridHelpers.CachedBitmapHandle.Equals(IntPtr.Zero) Then
                    NativeMethods.SetRect(rectButton, 0, 0, picButton.ClientSize.Width, picButton.ClientSize.Height)
                    hdc = e.Graphics.GetHdc()
                    If mblnButtonHot Then
                        If mblnButtonPressed Then
                            intResult = NativeMethods.DrawThemeBackground(GridHelpers.CachedBitmapHandle, hdc, 1, 3, rectButton, 0)
                        Else
                            intResult = NativeMethods.DrawThemeBackground(GridHelpers.CachedBitmapHandle, hdc, 1, 2, rectButton, 0)
                        End If
                    Else
                        intResult = NativeMethods.DrawThemeBackground(GridHelpers.CachedBitmapHandle, hdc, 1, 1, rectButton, 0)
                    End If
                    e.Graphics.ReleaseHdc(hdc)
                    ' DrawThemeBackground returns 0 on success, and the handler then stops. Any
                    ' other result, or an exception swallowed by the Catch, falls through to the
                    ' manual drawing below.
                    If intResult = 0 Then
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        ' Manual fallback: when hot, the highlight colour is blended at alpha 150 if pressed or 75
        ' if not; otherwise the plain control colour is used.
        Dim objBrush As SolidBrush
        If mblnButtonHot Then
            If mblnButtonPressed Then
                objBrush = New SolidBrush(Color.FromArgb(150, SystemColors.Highlight))
            Else
                objBrush = New SolidBrush(Color.FromArgb(75, SystemColors.Highlight))
            End If
            e.Graphics.FillRectangle(objBrush, picButton.ClientRectangle)
            objBrush.Dispose()
        Else
            e.Graphics.FillRectangle(SystemBrushes.Control, picButton.ClientRectangle)
        End If

        Dim objPen As Pen
        If mblnButtonHot Then
            objPen = New Pen(SystemColors.Highlight)
            e.Graphics.DrawRectangle(objPen, New Rectangle(0, 0, picButton.ClientSize.Width - 1, picButton.ClientSize.Height - 1))
            objPen.Dispose()
        Else
            e.Graphics.DrawRectangle(Pens.White, New Rectangle(0, 0, picButton.ClientSize.Width - 1, picButton.ClientSize.Height - 1))
        End If
        ' The glyph from imgList is centred by subtracting its 7 by 4 size. A 17 by 21 button
        ' gives Int(10 / 2) = 5 and Int(17 / 2) = 8.
        e.Graphics.DrawImage(imgList.Images(0), New Point(CInt(Int((picButton.ClientSize.Width - 7) / 2)), CInt(Int((picButton.ClientSize.Height - 4) / 2))))
    End Sub

    Private Sub picDropDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDropDown.MouseDown
        ' Errors in the scroll or hit-test code are skipped instead of escaping the mouse handler.
        On Error Resume Next
        mblnDropDownPressed = True
        mintLastX = e.X
        mintLastY = e.Y

        ' The first step is taken at once. mstrScrollOrigin and mstrScrollType then let tmrUpDown repeat the
        ' same step until the button is released.
        If PointInRect(rectMonthUp, e.X, e.Y) Then
            ' Each arrow takes one step at once, records the same step in mstrScrollOrigin and
            ' mstrScrollType, and starts tmrUpDown so the step repeats while the button is held.
            ' The Exit Sub skips the remaining tests.
            ScrollCalendar(StringTable.GetString(18962), StringTable.GetString(18970))
            Delay(200)
            mstrScrollOrigin = StringTable.GetString(18976)
            mstrScrollType = StringTable.GetString(18984)
            tmrUpDown.Enabled = True
            Exit Sub
        End If

        If PointInRect(rectMonthDown, e.X, e.Y) Then
            ScrollCalendar(StringTable.GetString(18990), StringTable.GetString(19002))
            Delay(200)
            mstrScrollOrigin = StringTable.GetString(19008)
            mstrScrollType = StringTable.GetString(19020)
            tmrUpDown.Enabled = True
            Exit Sub
        End If

        If PointInRect(rectYearUp, e.X, e.Y) Then
            ScrollCalendar(StringTable.GetString(19026), StringTable.GetString(19034))
            Delay(200)
            mstrScrollOrigin = StringTable.GetString(19040)
            mstrScrollType = StringTable.GetString(19048)
            tmrUpDown.Enabled = True
            Exit Sub
        End If

        If PointInRect(rectYearDown, e.X, e.Y) Then
            ScrollCalendar(StringTable.GetString(19054), StringTable.GetString(19066))
            Delay(200)
            mstrScrollOrigin = StringTable.GetString(19072)
            mstrScrollType = StringTable.GetString(19084)
            tmrUpDown.Enabled = True
            Exit Sub
        End If

        ' A press inside the client area that is not on an arrow does nothing here; day selection
        ' happens on release in picDropDown_MouseUp.
        If e.X >= 0 AndAlso e.X <= picDropDown.ClientRectangle.Width AndAlso e.Y >= 0 AndAlso e.Y <= picDropDown.ClientRectangle.Height Then
            Exit Sub
        End If

        ' The popup holds mouse capture, so a press anywhere on screen arrives here. Coordinates
        ' outside the client rectangle therefore mean a click elsewhere, which closes the popup.
        picDropDown.Visible = False
        NativeMethods.ReleaseCapture()
        RaiseEvent PopupClosed(Me, New EventArgs())
    End Sub

    Private Sub picDropDown_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDropDown.MouseMove
        ' Hover tracking runs only with no button down. Capture is taken again on every move so
        ' clicks outside the popup keep arriving, and the first arrow rectangle containing the
        ' point becomes the only hot one.
        If e.Button = MouseButtons.None Then
            NativeMethods.SetCapture(picDropDown.Handle.ToInt32())
            If PointInRect(rectMonthUp, e.X, e.Y) Then
                SetArrowStates(True, False, False, False)
            ElseIf PointInRect(rectMonthDown, e.X, e.Y) Then
                SetArrowStates(False, True, False, False)
            ElseIf PointInRect(rectYearUp, e.X, e.Y) Then
                SetArrowStates(False, False, True, False)
            ElseIf PointInRect(rectYearDown, e.X, e.Y) Then
                SetArrowStates(False, False, False, True)
            Else
                SetArrowStates(False, False, False, False)
            End If
        End If
    End Sub

    Private Sub picDropDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDropDown.MouseUp
        On Error Resume Next
        ' Any release ends auto-repeat and resets the first-repeat delay for the next press.
        mblnDropDownPressed = False
        tmrUpDown.Enabled = False
        tmrUpDown.Interval = DROP_DELAY

        ' HitTestDay both tests the point and updates the working date. Grey days of the previous
        ' or next month also count, and they move mintMonth (and possibly mintYear) with them.
        If HitTestDay(e.X, e.Y) Then
            mblnSettingText = True
            SetDateText(mintYear, mintMonth, mintDay)
            mblnSettingText = False
            picDropDown.Visible = False
            NativeMethods.ReleaseCapture()
            ' DateCommitted is raised here in addition to the one txtEditor_TextChanged raised
            ' when SetDateText changed the text.
            RaiseEvent DateCommitted(Me, New EventArgs())
            RaiseEvent PopupClosed(Me, New EventArgs())
            If mintDateTimeMode = 2 Then
                txtEditor.SelectionStart = 11
            Else
                txtEditor.SelectionStart = Len(txtEditor.Text)
            End If
            txtEditor.SelectionLength = 0
            Exit Sub
        End If

        ' A release on an arrow or empty area keeps the popup open; hot flags are cleared, and
        ' tmrCapture takes capture back on its next tick.
        SetArrowStates(False, False, False, False)
        tmrCapture.Enabled = True
    End Sub

    Private Sub picDropDown_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picDropDown.Paint
        Dim hdc As IntPtr
        Dim hFont, hdcMem As Integer
        Dim hOldBitmap As Integer = 0
        Dim hOldFont, intIndex, intDays As Integer
        Dim intFirstDay As Integer = 0
        Dim intOldColor, intDayIndex As Integer
        Dim rectText As NativeMethods.Rect
        Dim strTitle As String
        Dim strDayName As String = ""

        ' All drawing goes to a memory DC and is copied to the window in one BitBlt at the end, so
        ' the popup is not seen half-drawn. The GDI+ Graphics must not be used until ReleaseHdc.
        hdc = e.Graphics.GetHdc()
        hdcMem = GridHelpers.CreateMemoryDc(hdc.ToInt32(), picDropDown.ClientSize.Width, picDropDown.ClientSize.Height, hOldBitmap)
        NativeMethods.SetBkMode(hdcMem, 1)
        ' Fills the whole client area, then a 28-pixel header band behind the title and arrows,
        ' then a line at y = 45 under the weekday names.
        GridHelpers.FillRegion(hdcMem, 0, 0, picDropDown.ClientRectangle.Width, picDropDown.ClientRectangle.Height, 16777215, 16777215, False, 1)
        GridHelpers.FillRegion(hdcMem, 0, 0, picDropDown.ClientRectangle.Width, 28, RGB(214, 211, 206), RGB(214, 211, 206), False, 1)
        GridHelpers.DrawLine(hdcMem, 1, 45, picDropDown.ClientRectangle.Width - 1, 45, RGB(128, 128, 128), 1, 0, True)

        If mblnMonthUpHot Then
            If mblnDropDownPressed Then
                GridHelpers.DrawBitmapToDc(hdcMem, rectMonthUp.Left, rectMonthUp.Top, mbmpUpPressed.Width, mbmpUpPressed.Height, mbmpUpPressed, 13369376L)
            Else
                GridHelpers.DrawBitmapToDc(hdcMem, rectMonthUp.Left, rectMonthUp.Top, mbmpUpHot.Width, mbmpUpHot.Height, mbmpUpHot, 13369376L)
            End If
        Else
            GridHelpers.DrawBitmapToDc(hdcMem, rectMonthUp.Left, rectMonthUp.Top, mbmpUp.Width, mbmpUp.Height, mbmpUp, 13369376L)
        End If

        If mblnMonthDownHot Then
            If mblnDropDownPressed Then
                GridHelpers.DrawBitmapToDc(hdcMem, rectMonthDown.Left, rectMonthDown.Top, mbmpDownPressed.Width, mbmpDownPressed.Height, mbmpDownPressed, 13369376L)
            Else
                GridHelpers.DrawBitmapToDc(hdcMem, rectMonthDown.Left, rectMonthDown.Top, mbmpDownHot.Width, mbmpDownHot.Height, mbmpDownHot, 13369376L)
            End If
        Else
            GridHelpers.DrawBitmapToDc(hdcMem, rectMonthDown.Left, rectMonthDown.Top, mbmpDown.Width, mbmpDown.Height, mbmpDown, 13369376L)
        End If

        If mblnYearUpHot Then
            If mblnDropDownPressed Then
                GridHelpers.DrawBitmapToDc(hdcMem, rectYearUp.Left, rectYearUp.Top, mbmpUpPressed.Width, mbmpUpPressed.Height, mbmpUpPressed, 13369376L)
            Else
                GridHelpers.DrawBitmapToDc(hdcMem, rectYearUp.Left, rectYearUp.Top, mbmpUpHot.Width, mbmpUpHot.Height, mbmpUpHot, 13369376L)
            End If
        Else
            GridHelpers.DrawBitmapToDc(hdcMem, rectYearUp.Left, rectYearUp.Top, mbmpUp.Width, mbmpUp.Height, mbmpUp, 13369376L)
        End If

        If mblnYearDownHot Then
            If mblnDropDownPressed Then
                GridHelpers.DrawBitmapToDc(hdcMem, rectYearDown.Left, rectYearDown.Top, mbmpDownPressed.Width, mbmpDownPressed.Height, mbmpDownPressed, 13369376L)
            Else
                GridHelpers.DrawBitmapToDc(hdcMem, rectYearDown.Left, rectYearDown.Top, mbmpDownHot.Width, mbmpDownHot.Height, mbmpDownHot, 13369376L)
            End If
        Else
            GridHelpers.DrawBitmapToDc(hdcMem, rectYearDown.Left, rectYearDown.Top, mbmpDown.Width, mbmpDown.Height, mbmpDown, 13369376L)
        End If

        ' Title.
        hFont = GridHelpers.CreateFont(CInt(-GridHelpers.DefaultFontSize * 96.0F / 72.0F), 0, 0, 0, 700, 0, 0, 0, 1, 0, 0, 0, 48, GridHelpers.DefaultFontName)
        ' The font height is the negated default point size converted to pixels at 96 DPI; for
        ' example, 8 points gives -10.67, rounded by CInt to -11. A negative height asks GDI for
        ' that character height.
        hOldFont = NativeMethods.SelectObject(hdcMem, hFont)
        intOldColor = NativeMethods.SetTextColor(hdcMem, 0)
        NativeMethods.SetRect(rectText, 0, 2, picDropDown.ClientRectangle.Width, 26)
        ' The title is formatted from the working date with a table format string and drawn
        ' centred in a band from y = 2 to 26 across the full popup width.
        strTitle = Format(DateSerial(mintYear, mintMonth, mintDay), StringTable.GetString(19090))
        GridHelpers.DrawTextNative(hdcMem, strTitle, -1, rectText, 2085)
        NativeMethods.SelectObject(hdcMem, hOldFont)
        NativeMethods.DeleteObject(hFont)

        ' Days of the week.
        hFont = GridHelpers.CreateFont(CInt(-GridHelpers.DefaultFontSize * 96.0F / 72.0F), 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0, 48, GridHelpers.DefaultFontName)
        hOldFont = NativeMethods.SelectObject(hdcMem, hFont)
        For intIndex = 0 To 6
            ' Weekday name index: intIndex + 2 + FirstDayOfWeek, plus 7 when below 9, which keeps
            ' every index in 9 to 15. With Sunday (0) first, the names run 9 to 15. With Monday
            ' (1) first, they run 10 to 15 and then 9.
            intDayIndex = intIndex + 2 + CInt(Thread.CurrentThread.CurrentCulture.DateTimeFormat.FirstDayOfWeek)
            If intDayIndex < 9 Then
                intDayIndex = intDayIndex + 7
            End If
            strDayName = GridHelpers.PrintStrings(intDayIndex)
            ' Each weekday heading takes a 24-pixel column starting at x = 7, in the band from y =
            ' 28 to 45.
            NativeMethods.SetRect(rectText, intIndex * 24 + 7, 28, (intIndex + 1) * 24 + 6, 45)
            GridHelpers.DrawTextNative(hdcMem, strDayName, -1, rectText, 37)
        Next
        NativeMethods.SetTextColor(hdcMem, intOldColor)
        NativeMethods.SelectObject(hdcMem, hOldFont)
        NativeMethods.DeleteObject(hFont)

        ' Days.
        hFont = GridHelpers.CreateFont(-11, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0, 48, StringTable.GetString(19112))
        hOldFont = NativeMethods.SelectObject(hdcMem, hFont)
        intDays = GetDaysInMonth(mintYear, mintMonth)
        Dim dtFirst As Date = DateSerial(mintYear, mintMonth, 1)
        ' intFirstDay is the month's first day's position relative to the culture's first weekday,
        ' where 1 is the first column. With Monday first and a month starting on Wednesday it is
        ' 3, so day 1 goes into cell 1 + 3 - 2 = 2.
        Select Case Thread.CurrentThread.CurrentCulture.DateTimeFormat.FirstDayOfWeek
            Case DayOfWeek.Monday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Monday)
            Case DayOfWeek.Tuesday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Tuesday)
            Case DayOfWeek.Wednesday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Wednesday)
            Case DayOfWeek.Thursday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Thursday)
            Case DayOfWeek.Friday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Friday)
            Case DayOfWeek.Saturday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Saturday)
            Case DayOfWeek.Sunday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Sunday)
        End Select

        ' Last days of the previous month.
        If mintYear <> 1900 OrElse mintMonth <> 1 Then
            ' Grey days of the previous month fill cells intFirstDay - 2 down to 0, counting back
            ' from that month's last day. With intFirstDay = 3 after a 31-day month, cells 1 and 0
            ' show 31 and 30. They are skipped for January 1900, the lower limit.
            intDayIndex = DateAdd(DateInterval.Day, -1, dtFirst).Day
            For intIndex = intFirstDay - 2 To 0 Step -1
                DrawDay(hdcMem, intIndex, intDayIndex, 12632256, False)
                intDayIndex = intDayIndex - 1
            Next
        End If

        ' Clamping here keeps the selection mark on a day that exists, for example after a move
        ' from 31 Jan into February.
        If mintDay > intDays Then
            mintDay = intDays
        End If

        ' Weekday with Sunday first returns 1 for Sunday, so Sundays get a separate text colour
        ' whatever the culture's first day is. The day equal to mintDay also gets the check
        ' bitmap.
        For intIndex = 1 To intDays
            If Weekday(DateSerial(mintYear, mintMonth, intIndex), FirstDayOfWeek.Sunday) = 1 Then
                If intIndex = mintDay Then
                    DrawDay(hdcMem, intIndex + intFirstDay - 2, intIndex, 255, True)
                Else
                    DrawDay(hdcMem, intIndex + intFirstDay - 2, intIndex, 255, False)
                End If
            ElseIf intIndex = mintDay Then
                DrawDay(hdcMem, intIndex + intFirstDay - 2, intIndex, 0, True)
            Else
                DrawDay(hdcMem, intIndex + intFirstDay - 2, intIndex, 0, False)
            End If
        Next

        ' First days of the next month.
        If mintYear <> 9999 OrElse mintMonth <> 12 Then
            intDayIndex = 0
            ' Grey days of the next month fill from the cell after the last day through cell 41,
            ' the last of 6 rows of 7. With intFirstDay = 3 and 31 days, cells 33 to 41 show days
            ' 1 to 9. They are skipped for December 9999.
            For intIndex = intFirstDay + intDays - 1 To 41
                intDayIndex = intDayIndex + 1
                DrawDay(hdcMem, intIndex, intDayIndex, 12632256, False)
            Next
        End If

        NativeMethods.SelectObject(hdcMem, hOldFont)
        NativeMethods.DeleteObject(hFont)
        ' Only the invalidated clip rectangle is copied, at the same coordinates in the memory DC
        ' and the window.
        NativeMethods.BitBlt(hdc.ToInt32(), e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcMem, e.ClipRectangle.Left, e.ClipRectangle.Top, 13369376)
        ' Selecting hOldBitmap back frees the memory bitmap from the DC, and the bitmap that comes
        ' out is deleted before the DC itself.
        NativeMethods.DeleteObject(NativeMethods.SelectObject(hdcMem, hOldBitmap))
        NativeMethods.DeleteDC(hdcMem)
        e.Graphics.ReleaseHdc(hdc)
    End Sub

    ''' <summary>
    ''' The editor's own menus are cleared on every press. On a right click they are then replaced
    ''' by the grandparent's menus, so the host container's context menu appears over the editor.
    ''' </summary>
    Private Sub txtEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtEditor.MouseDown
        If txtEditor.ContextMenu IsNot Nothing Then
            txtEditor.ContextMenu = Nothing
        End If
        If txtEditor.ContextMenuStrip IsNot Nothing Then
            txtEditor.ContextMenuStrip = Nothing
        End If

        Try
            ' The Try blocks absorb the exception thrown when txtEditor has no grandparent,
            ' because Parent.Parent is then Nothing.
            If e.Button = MouseButtons.Right AndAlso txtEditor.Parent.Parent.ContextMenu IsNot Nothing Then
                txtEditor.ContextMenu = txtEditor.Parent.Parent.ContextMenu
            End If
        Catch ex As Exception
        End Try

        Try
            If e.Button = MouseButtons.Right AndAlso txtEditor.Parent.Parent.ContextMenuStrip IsNot Nothing Then
                txtEditor.ContextMenuStrip = txtEditor.Parent.Parent.ContextMenuStrip
            End If
        Catch ex As Exception
        End Try

        RaiseEvent MouseRouted(sender, e)
    End Sub

    ''' <summary>
    ''' Hover, move and release events from the control, the button and the editor are forwarded
    ''' with their original sender.
    ''' </summary>
    Private Sub Control_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseHover, picButton.MouseHover, txtEditor.MouseHover
        RaiseEvent Hovered(sender, e)
    End Sub

    Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove, picButton.MouseMove, txtEditor.MouseMove
        RaiseEvent PointerMoved(sender, e)
    End Sub

    ''' <summary>
    ''' picButton is not listed here because picButton_MouseUp raises PointerReleased itself.
    ''' </summary>
    Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp, txtEditor.MouseUp
        RaiseEvent PointerReleased(sender, e)
    End Sub

    Private Sub DatePicker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        RaiseEvent MouseRouted(sender, e)
    End Sub

    Private Sub InitializeControl()
        mstrCultureDateSep = Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator
        ' Establish the bitmaps.
        mbmpDPPressed = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21132)))
        mbmpDP = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21166)))
        mbmpUp = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21204)))
        mbmpUpHot = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21246)))
        mbmpUpPressed = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21286)))
        mbmpDown = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21330)))
        mbmpDownHot = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21374)))
        mbmpDownPressed = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21416)))
        mbmpCheck = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream(StringTable.GetString(21462)))
        mintMDDTitleColor = System.Drawing.ColorTranslator.ToWin32(Color.FromArgb(8, 36, 107))  ' Navy.
        mintMDDTitleFontColor = System.Drawing.ColorTranslator.ToWin32(Color.FromArgb(181, 190, 214)) ' Light Blue.
        mintMDDMonthColor = System.Drawing.ColorTranslator.ToWin32(Color.FromArgb(132, 146, 181))
        mblnEnableTabKey = True
        mblnEnableVisualStyles = True
        ' Specify default height and width.
        picDropDown.Width = 180
        picDropDown.Height = 136
        ' Default to today's date.
        mintYear = Now.Year
        mintMonth = Now.Month
        mintDay = Now.Day
        ' Arrow hit boxes: the year arrows are at x 4 to 18 and the month arrows at x 159 to 173.
        ' The up arrows are at y 2 to 12 and the down arrows at y 15 to 25, inside the 28-pixel
        ' header.
        NativeMethods.SetRect(Me.rectMonthUp, 159, 2, 173, 12)
        NativeMethods.SetRect(Me.rectMonthDown, 159, 15, 173, 25)
        NativeMethods.SetRect(Me.rectYearUp, 4, 2, 18, 12)
        NativeMethods.SetRect(Me.rectYearDown, 4, 15, 18, 25)
        ' Default back color.
        MyBase.BackColor = SystemColors.Window
    End Sub
#End Region

#Region " Properties "

    Public Function GetEditorBackColor() As Color
        Return txtEditor.BackColor
    End Function

    Public Sub SetEditorBackColor(ByVal value As Color)
        ' The test compares against the control's BackColor, not the editor's. Both are always set
        ' together, so they stay in step.
        If Not MyBase.BackColor.Equals(value) Then
            txtEditor.BackColor = value
            MyBase.BackColor = value
        End If
    End Sub

    Public Sub SetEditorFont(ByVal value As Font)
        If Not txtEditor.Font.Equals(value) Then
            txtEditor.Font = value
            Using objGraphics As Graphics = Me.CreateGraphics()
                ' The editor height comes from measuring a table sample string in the new font,
                ' and the editor is then centred vertically. A 21-pixel control with a 15-pixel
                ' editor gives Top = 3.
                txtEditor.Height = CInt(objGraphics.MeasureString(StringTable.GetString(19128), txtEditor.Font).Height)
            End Using
            txtEditor.Top = CInt((Me.ClientSize.Height - txtEditor.Height) / 2)
        End If
    End Sub

    Public Property DateFormat() As Integer
        Get
            Return mlngDateFormat
        End Get
        Set(ByVal value As Integer)
            If mlngDateFormat <> value Then
                ' A value of 3 means "detect from the culture": the uppercased short date pattern
                ' is tested for starting with one of three table strings, mapped to orders 0, 1
                ' and 2. If none matches, mlngDateFormat keeps its previous value. RebuildMask
                ' must run afterwards.
                If value = 3 Then
                    Dim strPattern As String = UCase(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern)
                    If strPattern.IndexOf(StringTable.GetString(19136)) = 0 Then
                        mlngDateFormat = 0
                    ElseIf strPattern.IndexOf(StringTable.GetString(19142)) = 0 Then
                        mlngDateFormat = 1
                    ElseIf strPattern.IndexOf(StringTable.GetString(19148)) = 0 Then
                        mlngDateFormat = 2
                    End If
                Else
                    mlngDateFormat = value
                End If
            End If
        End Set
    End Property

    Public Overrides Property ForeColor() As Color
        Get
            Return txtEditor.ForeColor
        End Get
        Set(ByVal value As Color)
            If Not txtEditor.ForeColor.Equals(value) Then
                ' A colour equal to FromArgb(0, 0, 0, 0) is replaced by black, so the editor text
                ' never becomes invisible.
                If value.Equals(Color.FromArgb(0, 0, 0, 0)) Then
                    txtEditor.ForeColor = Color.Black
                Else
                    txtEditor.ForeColor = value
                End If
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Dim blnError As Boolean
            Dim intDay, intHour, intMinute, intMonth, intSecond, intYear As Integer
            Dim intPos As Integer
            Dim strDate, strCheck As String
            Dim strResult As String = ""
            strDate = ""
            Dim strTime As String = ""
            Dim strTimePart As String = ""
            Dim strAmPm As String = ""
            strCheck = ""

            ' The getter parses the editor text, checks it and returns it rebuilt in the current
            ' formats. An empty editor, or text starting with either of two table characters,
            ' returns an empty string.
            If Len(txtEditor.Text) = 0 Then
                Return ""
            End If

            strResult = Strings.Left(txtEditor.Text, 1)
            If strResult = StringTable.GetString(19154) OrElse strResult = StringTable.GetString(19160) Then
                Return ""
            End If
            strResult = ""

            Select Case mintDateTimeMode
                Case 0
                    strDate = txtEditor.Text
                Case 1
                    strTime = txtEditor.Text
                Case 2
                    ' In mode 2 the text is split at the first match of a table string. Without
                    ' one, text containing a second table string is treated as time only, and
                    ' anything else as date only.
                    intPos = InStr(1, txtEditor.Text, StringTable.GetString(19166))
                    If intPos > 0 Then
                        strDate = Trim(Strings.Left(txtEditor.Text, intPos))
                        strTime = Trim(Mid(txtEditor.Text, intPos + 1))
                    ElseIf InStr(1, txtEditor.Text, StringTable.GetString(19172)) > 0 Then
                        strTime = txtEditor.Text
                    Else
                        strDate = txtEditor.Text
                    End If
            End Select

            If Len(strTime) > 0 Then
                ' A time made only of the removed table characters and the culture AM/PM
                ' designators counts as untouched and is treated as empty.
                strCheck = Replace(strTime, StringTable.GetString(19178), "")
                strCheck = Replace(strCheck, StringTable.GetString(19184), "")
                strCheck = Replace(strCheck, StringTable.GetString(19190), "")
                strCheck = Replace(strCheck, StringTable.GetString(19198), "")
                strCheck = Replace(strCheck, GridHelpers.AmDesignator, "")
                strCheck = Replace(strCheck, GridHelpers.PmDesignator, "")
                If Len(strCheck) = 0 Then
                    strTime = ""
                End If
            End If

            strDate = Replace(strDate, StringTable.GetString(19206), "")

            Dim astrDate(), astrTime() As String
            If Len(strDate) > 0 Then
                ' Two table replacements and the culture separator are all mapped to one splitting
                ' string, and exactly three parts are required. Any other count marks the date as
                ' an error.
                astrDate = Split(Replace(Replace(Replace(strDate, StringTable.GetString(19212), StringTable.GetString(19218)), StringTable.GetString(19224), StringTable.GetString(19230)), mstrCultureDateSep, StringTable.GetString(19236)), StringTable.GetString(19242))
                If UBound(astrDate) = 2 Then
                    Select Case mlngDateFormat
                        Case 0
                            If IsNumeric(astrDate(0)) AndAlso IsNumeric(astrDate(1)) AndAlso IsNumeric(astrDate(2)) Then
                                intYear = CInt(Val(astrDate(0)))
                                intMonth = CInt(Val(astrDate(1)))
                                intDay = CInt(Val(astrDate(2)))
                            Else
                                blnError = True
                            End If
                        Case 1
                            ' In the month-first and day-first orders an empty year part defaults
                            ' to the current year; year-first order requires all three parts to be
                            ' numeric.
                            If Len(Trim(astrDate(2))) = 0 Then
                                intYear = Now.Year
                            ElseIf IsNumeric(astrDate(2)) Then
                                intYear = CInt(Val(astrDate(2)))
                            Else
                                blnError = True
                            End If
                            If IsNumeric(astrDate(0)) AndAlso IsNumeric(astrDate(1)) Then
                                intMonth = CInt(Val(astrDate(0)))
                                intDay = CInt(Val(astrDate(1)))
                            Else
                                blnError = True
                            End If
                        Case 2
                            If Len(Trim(astrDate(2))) = 0 Then
                                intYear = Now.Year
                            ElseIf IsNumeric(astrDate(2)) Then
                                intYear = CInt(Val(astrDate(2)))
                            Else
                                blnError = True
                            End If
                            If IsNumeric(astrDate(0)) AndAlso IsNumeric(astrDate(1)) Then
                                intMonth = CInt(Val(astrDate(1)))
                                intDay = CInt(Val(astrDate(0)))
                            Else
                                blnError = True
                            End If
                    End Select
                    If Not blnError Then
                        ' Year 0 passes and is checked as 2000, a leap year, so an entry of 29
                        ' February with year 00 is accepted. Months must be 1 to 12.
                        If intYear < 0 OrElse intYear > 9999 OrElse intMonth <= 0 OrElse intMonth > 12 Then
                            blnError = True
                        End If
                        If intDay <= 0 Then
                            blnError = True
                        ElseIf intDay > GetDaysInMonth(If(intYear = 0, 2000, intYear), intMonth) Then
                            blnError = True
                        End If
                    End If
                Else
                    blnError = True
                End If
                If blnError Then
                    strDate = ""
                    intYear = 0
                    intMonth = 0
                    intDay = 0
                Else
                    ' A valid date is copied into the working date, so reading Text also updates
                    ' what the popup will show.
                    mintYear = intYear
                    mintMonth = intMonth
                    mintDay = intDay
                End If
            End If

            If Len(strTime) > 0 Then
                If mlngTimeFormat = 0 OrElse mlngTimeFormat = 1 Then
                    ' The AM/PM split searches from position 9 for time formats 0 and 1 and from
                    ' position 6 for 2 and 3. Without a match, the whole string is the time part
                    ' and strAmPm takes a table default.
                    intPos = InStr(9, strTime, StringTable.GetString(19248))
                Else
                    intPos = InStr(6, strTime, StringTable.GetString(19254))
                End If
                If intPos > 0 Then
                    strTimePart = Trim(Strings.Left(strTime, intPos))
                    strAmPm = Trim(Mid(strTime, intPos + 1))
                Else
                    strTimePart = strTime
                    strAmPm = StringTable.GetString(19260)
                End If
                blnError = False
                astrTime = Split(strTimePart, StringTable.GetString(19268))
                If IsNumeric(astrTime(0)) Then
                    intHour = CInt(Val(astrTime(0)))
                    If UBound(astrTime) > 0 AndAlso IsNumeric(astrTime(1)) Then
                        intMinute = CInt(Val(astrTime(1)))
                    End If
                    If UBound(astrTime) > 1 AndAlso IsNumeric(astrTime(2)) Then
                        intSecond = CInt(Val(astrTime(2)))
                    End If
                    If mlngTimeFormat = 1 OrElse mlngTimeFormat = 3 Then
                        ' On a 12-hour clock the hour is reduced modulo 12, with 0 shown as 12: 12
                        ' gives 12 and 13 gives 1. On a 24-hour clock it is reduced modulo 24, so
                        ' 24 becomes 0.
                        intHour = intHour Mod 12
                        If intHour = 0 Then
                            intHour = 12
                        End If
                    Else
                        intHour = intHour Mod 24
                    End If
                    If intHour < 0 Then
                        blnError = True
                    End If
                    ' Missing minute or second parts stay 0. Values outside 0 to 59 blank the
                    ' whole time.
                    If intMinute < 0 OrElse intMinute > 59 Then
                        blnError = True
                    End If
                    If intSecond < 0 OrElse intSecond > 59 Then
                        blnError = True
                    End If
                Else
                    blnError = True
                End If
                If blnError Then
                    strTime = ""
                    intHour = 0
                    intMinute = 0
                    intSecond = 0
                End If
            End If

            Select Case mintDateTimeMode
                Case 0
                    If Len(strDate) > 0 Then
                        Select Case mlngDateFormat
                            Case 0
                                strResult = Format(intYear, StringTable.GetString(19274)) & mstrCultureDateSep & Format(intMonth, StringTable.GetString(19286)) & mstrCultureDateSep & Format(intDay, StringTable.GetString(19294))
                            Case 1
                                ' In mode 0 a year below 100 is formatted with a different table
                                ' format string from larger years. Mode 2 below uses a single
                                ' format per order.
                                If intYear >= 100 Then
                                    strResult = Format(intMonth, StringTable.GetString(19302)) & mstrCultureDateSep & Format(intDay, StringTable.GetString(19310)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19318))
                                Else
                                    strResult = Format(intMonth, StringTable.GetString(19330)) & mstrCultureDateSep & Format(intDay, StringTable.GetString(19338)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19346))
                                End If
                            Case 2
                                If intYear >= 100 Then
                                    strResult = Format(intDay, StringTable.GetString(19354)) & mstrCultureDateSep & Format(intMonth, StringTable.GetString(19362)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19370))
                                Else
                                    strResult = Format(intDay, StringTable.GetString(19382)) & mstrCultureDateSep & Format(intMonth, StringTable.GetString(19390)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19398))
                                End If
                        End Select
                    Else
                        strResult = ""
                    End If
                Case 1
                    If Len(strTime) > 0 Then
                        Select Case mlngTimeFormat
                            Case 0
                                strResult = Format(intHour, StringTable.GetString(19406)) & StringTable.GetString(19414) & Format(intMinute, StringTable.GetString(19420)) & StringTable.GetString(19428) & Format(intSecond, StringTable.GetString(19434))
                            Case 1
                                strResult = Format(intHour, StringTable.GetString(19442)) & StringTable.GetString(19450) & Format(intMinute, StringTable.GetString(19456)) & StringTable.GetString(19464) & Format(intSecond, StringTable.GetString(19470)) & StringTable.GetString(19478) & strAmPm
                            Case 2
                                strResult = Format(intHour, StringTable.GetString(19484)) & StringTable.GetString(19492) & Format(intMinute, StringTable.GetString(19498))
                            Case 3
                                strResult = Format(intHour, StringTable.GetString(19506)) & StringTable.GetString(19514) & Format(intMinute, StringTable.GetString(19520)) & StringTable.GetString(19528) & strAmPm
                        End Select
                    Else
                        strResult = ""
                    End If
                Case 2
                    If Len(strDate) > 0 Then
                        Select Case mlngDateFormat
                            Case 0
                                strResult = Format(intYear, StringTable.GetString(19534)) & mstrCultureDateSep & Format(intMonth, StringTable.GetString(19546)) & mstrCultureDateSep & Format(intDay, StringTable.GetString(19554))
                            Case 1
                                strResult = Format(intMonth, StringTable.GetString(19562)) & mstrCultureDateSep & Format(intDay, StringTable.GetString(19570)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19578))
                            Case 2
                                strResult = Format(intDay, StringTable.GetString(19590)) & mstrCultureDateSep & Format(intMonth, StringTable.GetString(19598)) & mstrCultureDateSep & Format(intYear, StringTable.GetString(19606))
                        End Select
                        If Len(strTime) > 0 Then
                            Select Case mlngTimeFormat
                                Case 0
                                    strResult = strResult & StringTable.GetString(19618) & Format(intHour, StringTable.GetString(19624)) & StringTable.GetString(19632) & Format(intMinute, StringTable.GetString(19638)) & StringTable.GetString(19646) & Format(intSecond, StringTable.GetString(19652))
                                Case 1
                                    strResult = strResult & StringTable.GetString(19660) & Format(intHour, StringTable.GetString(19666)) & StringTable.GetString(19674) & Format(intMinute, StringTable.GetString(19680)) & StringTable.GetString(19688) & Format(intSecond, StringTable.GetString(19694)) & StringTable.GetString(19702) & strAmPm
                                Case 2
                                    strResult = strResult & StringTable.GetString(19708) & Format(intHour, StringTable.GetString(19714)) & StringTable.GetString(19722) & Format(intMinute, StringTable.GetString(19728))
                                Case 3
                                    strResult = strResult & StringTable.GetString(19736) & Format(intHour, StringTable.GetString(19742)) & StringTable.GetString(19750) & Format(intMinute, StringTable.GetString(19756)) & StringTable.GetString(19764) & strAmPm
                            End Select
                        Else
                            ' In mode 2 with a valid date but no time, a fixed table suffix for
                            ' the current time format is appended instead.
                            Select Case mlngTimeFormat
                                Case 0
                                    strResult &= StringTable.GetString(19770)
                                Case 1
                                    strResult &= StringTable.GetString(19792)
                                Case 2
                                    strResult &= StringTable.GetString(19820)
                                Case 3
                                    strResult &= StringTable.GetString(19836)
                            End Select
                        End If
                    Else
                        strResult = ""
                    End If
            End Select

            Return strResult
        End Get
        Set(ByVal value As String)
            Dim blnTwoDigitYear As Boolean
            Dim intShortYear As Integer
            Dim intDay, intHour, intMinute, intMonth, intSecond, intYear As Integer
            Dim strAmPm As String
            Dim strValue As String = ""
            strAmPm = ""

            mblnSettingText = True
            ' The culture AM/PM designators are swapped for table strings only for the IsDate
            ' test. A value failing it resets the editor to the empty template.
            strValue = Replace(value, GridHelpers.AmDesignator, StringTable.GetString(19858))
            strValue = Replace(strValue, GridHelpers.PmDesignator, StringTable.GetString(19866))
            If Not IsDate(strValue) Then
                txtEditor.Text = mstrDateEditor
                Exit Property
            End If

            Dim dtValue As Date = CDate(value)
            intYear = dtValue.Year
            intMonth = dtValue.Month
            intDay = dtValue.Day
            intHour = dtValue.Hour
            intMinute = dtValue.Minute
            intSecond = dtValue.Second

            If mlngTimeFormat = 1 OrElse mlngTimeFormat = 3 Then
                ' For 12-hour formats, hours 0 and 13 to 23 take one table suffix and hours 1 to
                ' 12 the other. The hour is then reduced modulo 12 with 0 shown as 12, so 0
                ' becomes 12, 12 stays 12 and 15 becomes 3.
                If intHour < 1 OrElse intHour >= 13 Then
                    strAmPm = StringTable.GetString(19874)
                Else
                    strAmPm = StringTable.GetString(19882)
                End If
                intHour = intHour Mod 12
                If intHour = 0 Then
                    intHour = 12
                End If
            End If

            Dim intIndex As Integer
            Dim strTemp As String
            Select Case GetValueKind()
                Case 0
                    strTemp = Replace(Replace(value, StringTable.GetString(19890), StringTable.GetString(19896)), StringTable.GetString(19902), StringTable.GetString(19908))
                    ' If the text after the last separator entry parses as an integer below 100,
                    ' such as 5, the value is treated as a two-digit year and written back as
                    ' intShortYear instead of the full year.
                    intIndex = strTemp.LastIndexOf(StringTable.GetString(19914))
                    If intIndex >= 0 AndAlso Integer.TryParse(strTemp.Substring(intIndex + 1), intShortYear) AndAlso intShortYear < 100 Then
                        blnTwoDigitYear = True
                    End If
                    Select Case mlngDateFormat
                        Case 0
                            ' Writes use mstrDateSep rather than the culture separator, so the
                            ' text lines up with the template RebuildMask produced.
                            txtEditor.Text = Format(intYear, StringTable.GetString(19920)) & mstrDateSep & Format(intMonth, StringTable.GetString(19932)) & mstrDateSep & Format(intDay, StringTable.GetString(19940))
                        Case 1
                            If blnTwoDigitYear Then
                                txtEditor.Text = Format(intMonth, StringTable.GetString(19948)) & mstrDateSep & Format(intDay, StringTable.GetString(19956)) & mstrDateSep & Format(intShortYear, StringTable.GetString(19964))
                            Else
                                txtEditor.Text = Format(intMonth, StringTable.GetString(19972)) & mstrDateSep & Format(intDay, StringTable.GetString(19980)) & mstrDateSep & Format(intYear, StringTable.GetString(19988))
                            End If
                        Case 2
                            If blnTwoDigitYear Then
                                txtEditor.Text = Format(intDay, StringTable.GetString(20000)) & mstrDateSep & Format(intMonth, StringTable.GetString(20008)) & mstrDateSep & Format(intShortYear, StringTable.GetString(20016))
                            Else
                                txtEditor.Text = Format(intDay, StringTable.GetString(20024)) & mstrDateSep & Format(intMonth, StringTable.GetString(20032)) & mstrDateSep & Format(intYear, StringTable.GetString(20040))
                            End If
                    End Select
                Case 1
                    Select Case mlngTimeFormat
                        Case 0
                            txtEditor.Text = Format(intHour, StringTable.GetString(20052)) & StringTable.GetString(20060) & Format(intMinute, StringTable.GetString(20066)) & StringTable.GetString(20074) & Format(intSecond, StringTable.GetString(20080))
                        Case 1
                            txtEditor.Text = Format(intHour, StringTable.GetString(20088)) & StringTable.GetString(20096) & Format(intMinute, StringTable.GetString(20102)) & StringTable.GetString(20110) & Format(intSecond, StringTable.GetString(20116)) & StringTable.GetString(20124) & strAmPm
                        Case 2
                            txtEditor.Text = Format(intHour, StringTable.GetString(20130)) & StringTable.GetString(20138) & Format(intMinute, StringTable.GetString(20144))
                        Case 3
                            txtEditor.Text = Format(intHour, StringTable.GetString(20152)) & StringTable.GetString(20160) & Format(intMinute, StringTable.GetString(20166)) & StringTable.GetString(20174) & strAmPm
                    End Select
                Case 2
                    Select Case mlngDateFormat
                        Case 0
                            txtEditor.Text = Format(intYear, StringTable.GetString(20180)) & mstrDateSep & Format(intMonth, StringTable.GetString(20192)) & mstrDateSep & Format(intDay, StringTable.GetString(20200))
                        Case 1
                            txtEditor.Text = Format(intMonth, StringTable.GetString(20208)) & mstrDateSep & Format(intDay, StringTable.GetString(20216)) & mstrDateSep & Format(intYear, StringTable.GetString(20224))
                        Case 2
                            txtEditor.Text = Format(intDay, StringTable.GetString(20236)) & mstrDateSep & Format(intMonth, StringTable.GetString(20244)) & mstrDateSep & Format(intYear, StringTable.GetString(20252))
                    End Select
                    Select Case mlngTimeFormat
                        Case 0
                            txtEditor.Text = txtEditor.Text & StringTable.GetString(20264) & Format(intHour, StringTable.GetString(20270)) & StringTable.GetString(20278) & Format(intMinute, StringTable.GetString(20284)) & StringTable.GetString(20292) & Format(intSecond, StringTable.GetString(20298))
                        Case 1
                            txtEditor.Text = txtEditor.Text & StringTable.GetString(20306) & Format(intHour, StringTable.GetString(20312)) & StringTable.GetString(20320) & Format(intMinute, StringTable.GetString(20326)) & StringTable.GetString(20334) & Format(intSecond, StringTable.GetString(20340)) & StringTable.GetString(20348) & strAmPm
                        Case 2
                            txtEditor.Text = txtEditor.Text & StringTable.GetString(20354) & Format(intHour, StringTable.GetString(20360)) & StringTable.GetString(20368) & Format(intMinute, StringTable.GetString(20374))
                        Case 3
                            txtEditor.Text = txtEditor.Text & StringTable.GetString(20382) & Format(intHour, StringTable.GetString(20388)) & StringTable.GetString(20396) & Format(intMinute, StringTable.GetString(20402)) & StringTable.GetString(20410) & strAmPm
                    End Select
            End Select

            mblnSettingText = False
        End Set
    End Property

    ''' <summary>
    ''' The new value takes effect only at the next RebuildMask.
    ''' </summary>
    Public Property DisplayDateTimeMask() As Boolean
        Get
            Return mblnDisplayDateTimeMask
        End Get
        Set(ByVal value As Boolean)
            mblnDisplayDateTimeMask = value
        End Set
    End Property

    Public Property EnableTabKey() As Boolean
        Get
            Return mblnEnableTabKey
        End Get
        Set(ByVal value As Boolean)
            mblnEnableTabKey = value
        End Set
    End Property

    Public Property EnableVisualStyles() As Boolean
        Get
            Return mblnEnableVisualStyles
        End Get
        Set(ByVal value As Boolean)
            mblnEnableVisualStyles = value
            ' The button is repainted at once so the change in drawing style is visible
            ' immediately.
            picButton.Refresh()
        End Set
    End Property

    Public Function GetEditorSelectionStart() As Integer
        Return txtEditor.SelectionStart
    End Function

    Public Sub SetEditorSelectionStart(ByVal value As Integer)
        txtEditor.SelectionStart = value
    End Sub

    Public Function GetEditorSelectionLength() As Integer
        Return txtEditor.SelectionLength
    End Function

    Public Sub SetEditorSelectionLength(ByVal value As Integer)
        txtEditor.SelectionLength = value
    End Sub

    Public Function GetEditorText() As String
        Return txtEditor.Text
    End Function

    Public Sub SetEditorText(ByVal value As String)
        txtEditor.Text = value
    End Sub

    ''' <summary>
    ''' Write-only. Like DateFormat, it affects typing and display only after RebuildMask rebuilds
    ''' the masks.
    ''' </summary>
    Public WriteOnly Property TimeFormat() As Integer
        Set(ByVal value As Integer)
            If mlngTimeFormat <> value Then
                mlngTimeFormat = value
            End If
        End Set
    End Property

    Friend Function GetValueKind() As Integer
        Return mintDateTimeMode
    End Function

    Friend Sub SetValueKind(ByVal value As Integer)
        ' Changing the mode neither rebuilds the masks nor lays out the children again. Callers
        ' must follow it with RebuildMask and LayoutChildren, which hides the button in time-only
        ' mode.
        mintDateTimeMode = value
    End Sub

#End Region

#Region " Methods "

    ' Wait while the up/down timer is running.
    Private Sub Delay(ByVal lngMilliseconds As Long)
        ' Waits by pumping messages until the deadline passes or tmrUpDown is disabled. DoEvents
        ' lets a mouse release run during the wait, and that release disables the timer and ends
        ' the loop early.
        Dim intEnd As Integer = CInt(NativeMethods.GetTickCount() + lngMilliseconds)
        Do While NativeMethods.GetTickCount() < intEnd AndAlso tmrUpDown.Enabled
            Application.DoEvents()
        Loop
    End Sub

    Public Sub ShowPopup()
        Dim scrCurrent As Screen
        Dim blnInvalid As Boolean
        Dim intPos As Integer
        Dim intDay As Integer = 0
        Dim intHeight, intLeft As Integer
        Dim intMonth As Integer = 0
        Dim intTop, intWidth As Integer
        Dim intYear As Integer = 0
        Dim rectControl As Rectangle
        Dim strDate As String
        Dim astrDate() As String

        ' The date is taken from the editor when possible. The text before the first match of a
        ' table string is the date part, and anything shorter than 6 characters is invalid.
        If Len(txtEditor.Text) = 0 Then
            blnInvalid = True
        Else
            intPos = InStr(1, txtEditor.Text, StringTable.GetString(20416))
            If intPos > 0 Then
                strDate = Trim(Strings.Left(txtEditor.Text, intPos))
            Else
                strDate = txtEditor.Text
            End If
            If Len(strDate) < 6 Then
                blnInvalid = True
            Else
                ' The parsing mirrors the Text getter, except that an empty year part is rejected
                ' here because all three parts must be numeric.
                astrDate = Split(Replace(Replace(Replace(strDate, StringTable.GetString(20422), StringTable.GetString(20428)), StringTable.GetString(20434), StringTable.GetString(20440)), mstrCultureDateSep, StringTable.GetString(20446)), StringTable.GetString(20452))
                If UBound(astrDate) = 2 Then
                    If IsNumeric(astrDate(0)) AndAlso IsNumeric(astrDate(1)) AndAlso IsNumeric(astrDate(2)) Then
                        Select Case mlngDateFormat
                            Case 0
                                intYear = CInt(Val(astrDate(0)))
                                intMonth = CInt(Val(astrDate(1)))
                                intDay = CInt(Val(astrDate(2)))
                            Case 1
                                intYear = CInt(Val(astrDate(2)))
                                intMonth = CInt(Val(astrDate(0)))
                                intDay = CInt(Val(astrDate(1)))
                            Case 2
                                intYear = CInt(Val(astrDate(2)))
                                intMonth = CInt(Val(astrDate(1)))
                                intDay = CInt(Val(astrDate(0)))
                        End Select
                        If intYear < 0 OrElse intYear > 9999 OrElse intMonth <= 0 OrElse intMonth > 12 Then
                            blnInvalid = True
                        End If
                        If intDay <= 0 Then
                            blnInvalid = True
                        ElseIf intDay > GetDaysInMonth(If(intYear = 0, 2000, intYear), intMonth) Then
                            blnInvalid = True
                        End If
                    Else
                        blnInvalid = True
                    End If
                Else
                    blnInvalid = True
                End If
            End If
        End If

        mblnAdjustedYear = False
        If blnInvalid Then
            Me.mintYear = Now.Year
            Me.mintMonth = Now.Month
            Me.mintDay = Now.Day
            ' Invalid text opens the popup on today's date and resets the editor to the empty
            ' template.
            txtEditor.Text = mstrDateEditor
        Else
            ' Two-digit year pivot: 0 to 29 become 2000 to 2029 and 30 to 99 become 1930 to 1999,
            ' so 05 opens 2005 and 87 opens 1987. mblnAdjustedYear lets SetDateText write the
            ' short form back.
            If intYear <= 29 Then
                mintYear = 2000 + intYear
                mblnAdjustedYear = True
            ElseIf intYear <= 99 Then
                mintYear = 1900 + intYear
                mblnAdjustedYear = True
            Else
                mintYear = intYear
            End If
            mintMonth = intMonth
            mintDay = intDay
        End If

        If GridHelpers.IsWindowsXPOrLater Then
            ' IntPtr.Size picks the 32-bit or pointer-sized class-long API for the process
            ' bitness.
            If IntPtr.Size = 4 Then
                NativeMethods.SetClassLongW(picDropDown.Handle, -26, NativeMethods.GetClassLongW(picDropDown.Handle, -26) Or 131072)
            Else
                NativeMethods.SetClassLongPtrW(picDropDown.Handle, -26, NativeMethods.GetClassLongPtrW(picDropDown.Handle, -26) Or 131072)
            End If
        End If

        NativeMethods.SetWindowLongA(picDropDown.Handle.ToInt32(), -20, 136)
        ' With no parent window, picDropDown is positioned in screen coordinates, which SetBounds
        ' below relies on, and is not clipped by the form.
        NativeMethods.SetParent(picDropDown.Handle.ToInt32(), 0)
        NativeMethods.SetWindowPos(picDropDown.Handle.ToInt32(), -1, 0, 0, 0, 0, 3)

        intHeight = 136
        intWidth = 180
        rectControl = Me.RectangleToScreen(Me.ClientRectangle)
        scrCurrent = Screen.FromControl(Me)

        ' The popup is left-aligned one pixel outside the control when it fits, otherwise
        ' right-aligned. With a screen right edge at 1920 and the control at 1800 to 1900, 1800 +
        ' 180 overflows, so the left edge becomes 1900 + 1 - 180 = 1721. It is then clamped to the
        ' screen's left edge.
        If rectControl.Left + intWidth <= scrCurrent.Bounds.Right Then
            intLeft = rectControl.Left - 1
        Else
            intLeft = rectControl.Right + 1 - intWidth
        End If
        If intLeft < scrCurrent.Bounds.Left Then
            intLeft = scrCurrent.Bounds.Left
        End If

        ' The popup opens below the control when 136 pixels fit above the screen bottom, otherwise
        ' above it, clamped to the screen top.
        If rectControl.Bottom <= scrCurrent.Bounds.Bottom - intHeight Then
            intTop = rectControl.Bottom
        Else
            intTop = rectControl.Top - intHeight
        End If
        If intTop < scrCurrent.Bounds.Top Then
            intTop = scrCurrent.Bounds.Top
        End If

        picDropDown.SetBounds(intLeft, intTop, intWidth, intHeight)
        picDropDown.Visible = True
        ' Capture routes every later mouse event to picDropDown, including clicks outside it,
        ' which picDropDown_MouseDown treats as a request to close.
        NativeMethods.SetCapture(picDropDown.Handle.ToInt32())
        RaiseEvent PopupOpened(Me, New EventArgs())
    End Sub

    Public Sub LayoutChildren()
        ' The button fills the control's height, takes its width from a system metric and sits at
        ' the right edge. Math.Max keeps the editor width from going negative on a very narrow
        ' control.
        picButton.Height = Me.ClientSize.Height
        picButton.Width = NativeMethods.GetSystemMetrics(2)
        picButton.Left = Me.ClientSize.Width - picButton.Width
        txtEditor.Left = 2
        If mintDateTimeMode = 1 Then
            txtEditor.Width = Math.Max(0, Me.ClientSize.Width - 2)
            picButton.Visible = False
        Else
            txtEditor.Width = Math.Max(0, Me.ClientSize.Width - picButton.Width - 2)
            picButton.Visible = True
        End If
        Using objGraphics As Graphics = Me.CreateGraphics()
            txtEditor.Height = CInt(objGraphics.MeasureString(StringTable.GetString(20458), txtEditor.Font).Height)
        End Using
        txtEditor.Top = CInt((Me.ClientSize.Height - txtEditor.Height) / 2)
    End Sub

    Public Sub RebuildMask()
        Dim strDatePart As String = ""
        Dim strDateMax As String = ""
        Dim strTimePart As String = ""
        Dim strTimeMax As String = ""

        ' The template and digit-limit strings for the date and time formats are chosen
        ' separately, then combined for the current mode with a table separator between them.
        Select Case mlngDateFormat
            Case 0
                strDatePart = StringTable.GetString(20466)
                strDateMax = StringTable.GetString(20490)
            Case 1
                strDatePart = StringTable.GetString(20514)
                strDateMax = StringTable.GetString(20538)
            Case 2
                strDatePart = StringTable.GetString(20562)
                strDateMax = StringTable.GetString(20586)
        End Select

        Select Case mlngTimeFormat
            Case 0
                strTimePart = StringTable.GetString(20610)
                strTimeMax = StringTable.GetString(20630)
            Case 1
                strTimePart = StringTable.GetString(20650)
                strTimeMax = StringTable.GetString(20676)
            Case 2
                strTimePart = StringTable.GetString(20702)
                strTimeMax = StringTable.GetString(20716)
            Case 3
                strTimePart = StringTable.GetString(20730)
                strTimeMax = StringTable.GetString(20750)
        End Select

        Select Case mintDateTimeMode
            Case 0
                mstrDateMask = strDatePart
                mstrDateEditorMask = strDateMax
            Case 1
                mstrDateMask = strTimePart
                mstrDateEditorMask = strTimeMax
            Case 2
                mstrDateMask = strDatePart & StringTable.GetString(20770) & strTimePart
                mstrDateEditorMask = strDateMax & StringTable.GetString(20776) & strTimeMax
        End Select

        ' Without mask display, a table character is replaced by the culture separator in both
        ' strings, and the same separator becomes mstrDateSep so code-written text matches.
        If Not mblnDisplayDateTimeMask Then
            mstrDateMask = Replace(mstrDateMask, StringTable.GetString(20782), mstrCultureDateSep)
            mstrDateEditorMask = Replace(mstrDateEditorMask, StringTable.GetString(20788), mstrCultureDateSep)
            mstrDateSep = mstrCultureDateSep
        Else
            mstrDateSep = StringTable.GetString(20794)
        End If

        If mblnDisplayDateTimeMask Then
            mstrDateEditor = mstrDateMask
        Else
            mstrDateEditor = Replace(mstrDateMask, StringTable.GetString(20800), StringTable.GetString(20806))
        End If

        ' The editor is reset to the empty template, which discards any value. Set Text after
        ' calling this, not before.
        txtEditor.Text = mstrDateEditor
    End Sub

    Public Sub SetDateText(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal intDay As Integer)
        Select Case GetValueKind()
            Case 0
                Select Case mlngDateFormat
                    Case 0
                        txtEditor.Text = Format(intYear, StringTable.GetString(20812)) & mstrDateSep & Format(intMonth, StringTable.GetString(20824)) & mstrDateSep & Format(intDay, StringTable.GetString(20832))
                    Case 1
                        ' When ShowPopup expanded a two-digit year, years 2000 to 2029 and 1930 to
                        ' 1999 are written back as offsets, for example 2005 as 5 in a table
                        ' format. Years outside those ranges fall back to the full form.
                        If mblnAdjustedYear Then
                            If intYear >= 2000 AndAlso intYear <= 2029 Then
                                txtEditor.Text = Format(intMonth, StringTable.GetString(20840)) & mstrDateSep & Format(intDay, StringTable.GetString(20848)) & mstrDateSep & Format(intYear - 2000, StringTable.GetString(20856))
                            ElseIf intYear >= 1930 AndAlso intYear <= 1999 Then
                                txtEditor.Text = Format(intMonth, StringTable.GetString(20864)) & mstrDateSep & Format(intDay, StringTable.GetString(20872)) & mstrDateSep & Format(intYear - 1900, StringTable.GetString(20880))
                            Else
                                txtEditor.Text = Format(intMonth, StringTable.GetString(20888)) & mstrDateSep & Format(intDay, StringTable.GetString(20896)) & mstrDateSep & Format(intYear, StringTable.GetString(20904))
                            End If
                        Else
                            txtEditor.Text = Format(intMonth, StringTable.GetString(20916)) & mstrDateSep & Format(intDay, StringTable.GetString(20924)) & mstrDateSep & Format(intYear, StringTable.GetString(20932))
                        End If
                    Case 2
                        If mblnAdjustedYear Then
                            If intYear >= 2000 AndAlso intYear <= 2029 Then
                                txtEditor.Text = Format(intDay, StringTable.GetString(20944)) & mstrDateSep & Format(intMonth, StringTable.GetString(20952)) & mstrDateSep & Format(intYear - 2000, StringTable.GetString(20960))
                            ElseIf intYear >= 1930 AndAlso intYear <= 1999 Then
                                txtEditor.Text = Format(intDay, StringTable.GetString(20968)) & mstrDateSep & Format(intMonth, StringTable.GetString(20976)) & mstrDateSep & Format(intYear - 1900, StringTable.GetString(20984))
                            Else
                                txtEditor.Text = Format(intDay, StringTable.GetString(20992)) & mstrDateSep & Format(intMonth, StringTable.GetString(21000)) & mstrDateSep & Format(intYear, StringTable.GetString(21008))
                            End If
                        Else
                            txtEditor.Text = Format(intDay, StringTable.GetString(21020)) & mstrDateSep & Format(intMonth, StringTable.GetString(21028)) & mstrDateSep & Format(intYear, StringTable.GetString(21036))
                        End If
                End Select
            Case 1
                ' In time-only mode the date is ignored and only the last 8 characters of the
                ' current text are kept.
                txtEditor.Text = Strings.Right(txtEditor.Text, 8)
            Case 2
                Select Case mlngDateFormat
                    Case 0
                        ' In date-and-time mode the date is rebuilt and the existing text from
                        ' position 11 onward, the time part, is appended unchanged.
                        txtEditor.Text = Format(intYear, StringTable.GetString(21048)) & mstrDateSep & Format(intMonth, StringTable.GetString(21060)) & mstrDateSep & Format(intDay, StringTable.GetString(21068)) & Mid(txtEditor.Text, 11)
                    Case 1
                        txtEditor.Text = Format(intMonth, StringTable.GetString(21076)) & mstrDateSep & Format(intDay, StringTable.GetString(21084)) & mstrDateSep & Format(intYear, StringTable.GetString(21092)) & Mid(txtEditor.Text, 11)
                    Case 2
                        txtEditor.Text = Format(intDay, StringTable.GetString(21104)) & mstrDateSep & Format(intMonth, StringTable.GetString(21112)) & mstrDateSep & Format(intYear, StringTable.GetString(21120)) & Mid(txtEditor.Text, 11)
                End Select
        End Select
    End Sub

    Friend Sub HidePopup()
        ' It releases capture and hides the popup but raises no PopupClosed, unlike the other
        ' close paths.
        If picDropDown.Visible Then
            NativeMethods.ReleaseCapture()
            picDropDown.Visible = False
        End If
    End Sub

    ' Mark the hot scroll arrow and redraw the drop-down.
    Private Sub SetArrowStates(Optional ByVal blnMonthUp As Boolean = False, Optional ByVal blnMonthDown As Boolean = False, Optional ByVal blnYearUp As Boolean = False, Optional ByVal blnYearDown As Boolean = False)
        ' Every caller sets all four flags at once, so calling with no arguments clears them all.
        ' Each call repaints the whole popup.
        mblnMonthUpHot = blnMonthUp
        mblnMonthDownHot = blnMonthDown
        mblnYearUpHot = blnYearUp
        mblnYearDownHot = blnYearDown
        picDropDown.Invalidate()
    End Sub

    Private Sub DrawDay(ByVal hdc As Integer, ByVal intCell As Integer, ByVal intDay As Integer, ByVal intColor As Integer, Optional ByVal blnSelected As Boolean = False)
        ' A cell number maps to column cell Mod 7 and row cell \ 7 in a 24 by 14 pixel grid
        ' starting at y = 49. Cell 9 is column 2, row 1, so x 48 to 72 and y 63 to 75. The check
        ' bitmap is drawn 5 pixels in from the left.
        Dim intCol As Integer = intCell Mod 7
        Dim intOldColor As Integer
        Dim intRow As Integer = CInt((intCell - intCell Mod 7) / 7)
        Dim rectDay As NativeMethods.Rect

        NativeMethods.SetRect(rectDay, intCol * 24, intRow * 14 + 49, (intCol + 1) * 24, (intRow + 1) * 14 + 47)
        If blnSelected Then
            GridHelpers.DrawBitmapToDc(hdc, rectDay.Left + 5, rectDay.Top, mbmpCheck.Width, mbmpCheck.Height, mbmpCheck, 13369376L)
        End If
        intOldColor = NativeMethods.SetTextColor(hdc, intColor)
        GridHelpers.DrawTextNative(hdc, CStr(intDay), -1, rectDay, 2086)
        NativeMethods.SetTextColor(hdc, intOldColor)
    End Sub

    ' Select the day under the given point of the drop-down.
    Private Function HitTestDay(ByVal x As Integer, ByVal y As Integer) As Boolean
        ' Points in the 9-pixel side margins, above the day grid or near the bottom edge return
        ' False without touching the date.
        If x < 9 OrElse x > picDropDown.ClientRectangle.Width - 9 OrElse y < 49 OrElse y > picDropDown.ClientRectangle.Height - 5 Then
            Return False
        End If

        Dim intDays As Integer
        Dim intFirstDay As Integer = 0
        Dim intCell As Integer
        Dim dtFirst As Date
        ' The column is measured from x = 7 and the row from y = 49. At x = 60, y = 70: column (53
        ' - 5) / 24 = 2 and row (21 - 7) / 14 = 1, giving cell 9. With intFirstDay = 3 that is day
        ' 9 - 3 + 2 = 8.
        Dim intCol As Integer = x - 7
        Dim intRow As Integer = y - 49

        intCol = CInt((intCol - intCol Mod 24) / 24)
        intRow = CInt((intRow - intRow Mod 14) / 14)
        intCell = intRow * 7 + intCol
        intDays = GetDaysInMonth(mintYear, mintMonth)
        dtFirst = DateSerial(mintYear, mintMonth, 1)

        Select Case Thread.CurrentThread.CurrentCulture.DateTimeFormat.FirstDayOfWeek
            Case DayOfWeek.Monday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Monday)
            Case DayOfWeek.Tuesday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Tuesday)
            Case DayOfWeek.Wednesday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Wednesday)
            Case DayOfWeek.Thursday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Thursday)
            Case DayOfWeek.Friday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Friday)
            Case DayOfWeek.Saturday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Saturday)
            Case DayOfWeek.Sunday
                intFirstDay = Weekday(dtFirst, FirstDayOfWeek.Sunday)
        End Select

        ' Cells before the first day belong to the previous month. With intFirstDay = 3 after a
        ' 31-day month, cell 0 gives 31 - 3 + 0 + 2 = 30, matching what picDropDown_Paint draws.
        ' January 1900 has no previous month and returns False.
        If intCell < intFirstDay - 1 Then
            ' A day of the previous month.
            If mintYear = 1900 AndAlso mintMonth = 1 Then
                Return False
            End If
            mintMonth = mintMonth - 1
            If mintMonth = 0 Then
                mintYear = mintYear - 1
                mintMonth = 12
            End If
            mintDay = DateAdd(DateInterval.Day, -1, dtFirst).Day - intFirstDay + intCell + 2
        ElseIf intCell >= intFirstDay - 1 AndAlso intCell < intFirstDay + intDays - 1 Then
            mintMonth = mintMonth
            mintDay = intCell - intFirstDay + 2
        Else
            ' A day of the next month.
            If mintYear = 9999 AndAlso mintMonth = 12 Then
                Return False
            End If
            mintMonth = mintMonth + 1
            If mintMonth = 13 Then
                mintYear = mintYear + 1
                mintMonth = 1
            End If
            mintDay = intCell - intFirstDay - intDays + 2
        End If

        Return True
    End Function

    Private Function GetDaysInMonth(ByVal intYear As Integer, ByVal intMonth As Integer) As Integer
        ' Any month number outside 1 to 12 reaches Case Else and returns 30. February is 29 only
        ' in leap years.
        Select Case intMonth
            Case 1, 3, 5, 7, 8, 10, 12
                Return 31
            Case 2
                If DateTime.IsLeapYear(intYear) Then
                    Return 29
                End If
                Return 28
            Case Else
                Return 30
        End Select
    End Function

    ' Move the calendar by one step.
    Private Sub ScrollCalendar(ByVal strOrigin As String, ByVal strType As String)

        Dim dtDateTime As Date

        ' Each origin entry moves the date in one direction only, and the type entry chooses the
        ' interval passed to DateAdd. At the 1900 or 9999 limit the step is skipped, but the date
        ' is still written back and an arrow is marked hot, so the press still shows.
        Select Case strOrigin

            Case StringTable.GetString(21508)
                dtDateTime = DateSerial(mintYear, mintMonth, mintDay)
                If strType = StringTable.GetString(21520) Then
                    If mintYear <> 9999 Then
                        dtDateTime = DateAdd(StringTable.GetString(21526), 1, dtDateTime)
                    End If
                    mintYear = dtDateTime.Year
                    mintMonth = dtDateTime.Month
                    mintDay = dtDateTime.Day
                    SetArrowStates(False, True, False, False)
                Else
                    If mintYear <> 9999 OrElse mintMonth <> 12 Then
                        dtDateTime = DateAdd(StringTable.GetString(21538), 1, dtDateTime)
                    End If
                    mintYear = dtDateTime.Year
                    mintMonth = dtDateTime.Month
                    mintDay = dtDateTime.Day
                    SetArrowStates(False, False, False, True)
                End If

            Case StringTable.GetString(21544)

                dtDateTime = DateSerial(mintYear, mintMonth, mintDay)
                If strType = StringTable.GetString(21552) Then
                    If mintYear <> 1900 Then
                        dtDateTime = DateAdd(StringTable.GetString(21558), -1, dtDateTime)
                    End If
                    mintYear = dtDateTime.Year
                    mintMonth = dtDateTime.Month
                    mintDay = dtDateTime.Day
                    SetArrowStates(True, False, False, False)
                Else
                    If mintYear <> 1900 OrElse mintMonth <> 1 Then
                        dtDateTime = DateAdd(StringTable.GetString(21570), -1, dtDateTime)
                    End If
                    mintYear = dtDateTime.Year
                    mintMonth = dtDateTime.Month
                    mintDay = dtDateTime.Day
                    SetArrowStates(False, False, True, False)
                End If

        End Select

    End Sub

    Private Function PointInRect(ByVal rect As NativeMethods.Rect, ByVal x As Integer, ByVal y As Integer) As Boolean

        ' Edges are inclusive, so x = 173 still lies inside the month arrows' box from 159 to 173.
        If x >= rect.Left AndAlso x <= rect.Right AndAlso _
         y >= rect.Top AndAlso y <= rect.Bottom Then
            PointInRect = True
        Else
            PointInRect = False
        End If

    End Function

#End Region

End Class
#End Region
End Namespace
