' Holds the process-wide text, locale and platform settings and the GDI drawing helpers that the
' grid's painting, printing and export code share. InitializeResources fills the public fields
' once, in this order: built-in English strings, then registry overrides from the machine hive and
' then the user hive, then font defaults, number separators, time designators and operating-system
' flags. The drawing routines read IsWindows, and the key-press check reads DecimalSeparator, so
' that initialization has to run before them. Each drawing helper works on a caller's
' device-context handle: it creates temporary pens, brushes, memory contexts or clip regions, then
' reselects and deletes them before returning. The bitmap routines move pixels through DIB buffers
' that are pinned with GCHandle.
Imports System.Runtime.InteropServices
Imports NativeInterop

Namespace Rendering
Friend Module GridHelpers
    Public Const LanguageCode As String = "EN"

    ''' <summary>
    ''' These public fields are shared by the whole process with no locking. InitializeResources
    ''' writes them, and the rest of the program reads them afterwards.
    ''' </summary>
    Public SupportUrl As String
    Public VendorUrl As String
    Public BuyNowUrl As String
    Public AboutPrefix As String
    Public ProductTitle As String
    Public VersionLabel As String
    Public RegistrationSuffix As String
    Public HomePageLabel As String
    Public ReservedNotice As String
    Public UnregisteredPrefix As String
    Public BuyNowText As String
    Public CopyrightNotice As String
    Public LicensedToLabel As String
    Public LicensedText As String
    Public OptionalNoticeA As String
    Public OptionalNoticeB As String
    Public PrimaryNotice As String
    Public SecondaryNotice As String
    Public TertiaryNotice As String
    Public ExtendedNoticeA As String
    Public ExtendedNoticeB As String
    Public ExtendedNoticeC As String
    Public ExtendedNoticeD As String
    Public ExtendedNoticeE As String
    Public QuaternaryNotice As String
    ''' <summary>
    ''' Declared with upper bound 91, so it holds 92 entries, 0 through 91. Callers address the
    ''' entries by fixed index. Entries 90 and 91 become the default font face and size, so an
    ''' override of entry 91 must parse as a number.
    ''' </summary>
    Public PrintStrings(91) As String
    ''' <summary>
    ''' Eleven entries, 0 through 10, one for each registry override name from STR_ERROR_0 to
    ''' STR_ERROR_10.
    ''' </summary>
    Public ErrorMessages(10) As String
    ''' <summary>
    ''' Both separators come from formatting sample numbers under the current culture, not from a
    ''' fixed table.
    ''' </summary>
    Public DecimalSeparator As String
    Public ThousandsSeparator As String
    Public AmDesignator As String
    Public PmDesignator As String
    Public DefaultFontName As String
    ''' <summary>
    ''' Filled from a Double produced by CDbl, which narrows implicitly to Single.
    ''' </summary>
    Public DefaultFontSize As Single
    Public FallbackFontName As String
    Public FallbackFontSize As Single
    ''' <summary>
    ''' Set only by QueryDeviceResolution; both stay 0 until that method has run.
    ''' </summary>
    Public PixelsPerInchX As Integer
    Public PixelsPerInchY As Integer
    ''' <summary>
    ''' Guards InitializeResources so that its body runs at most once per process.
    ''' </summary>
    Public IsInitialized As Boolean
    ''' <summary>
    ''' True only on the Win32NT platform. CreateFont and DrawTextNative use it to choose the
    ''' wide-character API over the ANSI one.
    ''' </summary>
    Public IsWindows As Boolean
    Public IsWindowsXPOrLater As Boolean
    Public IsWindowsVistaOrLater As Boolean
    Public CachedBitmapHandle As IntPtr
    Public CachedDeviceHandle As IntPtr
    Public CachedFontHandle As IntPtr
    Public CachedBrushHandle As IntPtr

    ''' <summary>
    ''' The order matters. Machine-hive overrides replace the built-in text, user-hive overrides
    ''' replace those in turn, and the font fields are read only after both, so they pick up an
    ''' overridden entry 90 or 91.
    ''' </summary>
    Public Sub InitializeResources()
        If IsInitialized Then Exit Sub
        ' The flag is set before any of the work, so a later call returns at once even if this
        ' call throws partway through.
        IsInitialized = True

        VendorUrl = "http://www.vendor.example"
        BuyNowUrl = "http://www.vendor.example/buynow.html"
        AboutPrefix = "About "
        ProductTitle = "SelraVex Grid Control for .NET 4.0"
        VersionLabel = "Version: "
        RegistrationSuffix = ""
        HomePageLabel = "HomePage:"
        UnregisteredPrefix = "Unregistered, "
        BuyNowText = "buy now!"
        CopyrightNotice = "Copyright 2003-2012, SelraVex Technologies."
        LicensedToLabel = "This product is licensed to:"
        LicensedText = "This product is licensed."

        ' Each message sits at a fixed position that callers use. Registry value STR_ERROR_n
        ' replaces entry n.
        ErrorMessages(0) = "The row number is out of range 0 to 10000000."
        ErrorMessages(1) = "The column number is out of range 0 to 10000000."
        ErrorMessages(2) = "The row height is less than 0."
        ErrorMessages(3) = "The column width is less than 0."
        ErrorMessages(4) = "The extension name of the export hypertext file is not '.htm' or '.html'."
        ErrorMessages(5) = "The control is set to readonly or the selection contains locked cell, the merge or unmerge operation fail."
        ErrorMessages(6) = "No available printer detected."
        ErrorMessages(7) = "The selection contains the merged cell, merge operation fails."
        ErrorMessages(8) = "No chart object exists."
        ErrorMessages(9) = "SelraVex cannot open the selected file, because it was created by a newer version of SelraVex."
        ErrorMessages(10) = "The extension name of the export Excel Workbook file is not '.xls'."

        ' Registry value STR_n replaces entry n. Several labels occur twice, at separate indices,
        ' so each one can be overridden independently.
        PrintStrings(0) = "Invalid property value."
        PrintStrings(1) = "Insufficient memory."
        PrintStrings(2) = "Warning"
        PrintStrings(3) = "Memory allocation fails."
        PrintStrings(4) = "The range of the pasting content exceeds the grid boundary."
        PrintStrings(5) = "The range to be pasted contains the readonly cell, paste operation fails."
        PrintStrings(6) = "Series"
        PrintStrings(7) = ""
        PrintStrings(8) = ""
        PrintStrings(9) = "Sun"
        PrintStrings(10) = "Mon"
        PrintStrings(11) = "Tue"
        PrintStrings(12) = "Wed"
        PrintStrings(13) = "Thu"
        PrintStrings(14) = "Fri"
        PrintStrings(15) = "Sat"
        PrintStrings(16) = "Width:"
        PrintStrings(17) = "Height:"
        PrintStrings(18) = "Pixel"
        PrintStrings(19) = "cm"
        PrintStrings(20) = "Print Preview"
        PrintStrings(21) = "Print"
        PrintStrings(22) = "Page Setup"
        PrintStrings(23) = "Export"
        PrintStrings(24) = "Close"
        PrintStrings(25) = "Print"
        PrintStrings(26) = "Page Setup"
        PrintStrings(27) = "Export"
        PrintStrings(28) = "Zoom"
        PrintStrings(29) = "Previous Page"
        PrintStrings(30) = "Next Page"
        PrintStrings(31) = "Page Number"
        PrintStrings(32) = "Close"
        ' This is a file-dialog filter: description and pattern alternate, separated by "|". Its
        ' five pairs make filter indexes 1 to 5 correspond to xls, csv, pdf, htm and xml.
        PrintStrings(33) = "Excel File (*.xls)|*.xls|CSV File (*.csv)|*.csv|PDF File (*.pdf)|*.pdf|HTML File (*.htm)|*.htm|XML File (*.xml)|*.xml"
        PrintStrings(34) = "Page Setup"
        PrintStrings(35) = "Page"
        PrintStrings(36) = "Margins"
        PrintStrings(37) = "Header/Footer"
        ' The "&" marks the next letter as the keyboard access key when the text is shown on a
        ' Windows Forms control.
        PrintStrings(38) = "&OK"
        PrintStrings(39) = "&Cancel"
        PrintStrings(40) = "Orientation"
        PrintStrings(41) = "&Portrait"
        PrintStrings(42) = "&Landscape"
        PrintStrings(43) = "Paper size"
        PrintStrings(44) = "&Size:"
        PrintStrings(45) = "Custom paper"
        PrintStrings(46) = "Width:"
        PrintStrings(47) = "Height:"
        PrintStrings(48) = "Scaling"
        PrintStrings(49) = "&Adjust to:"
        PrintStrings(50) = "% normal size"
        PrintStrings(51) = "Print titles"
        PrintStrings(52) = "&Title rows:"
        PrintStrings(53) = "Ti&tle columns:"
        PrintStrings(54) = "&Bottom title rows:"
        PrintStrings(55) = "Print area"
        PrintStrings(56) = "&Rows:"
        PrintStrings(57) = "Col&umns:"
        PrintStrings(58) = "Print"
        PrintStrings(59) = "&Fixed row"
        PrintStrings(60) = "Fi&xed column"
        PrintStrings(61) = "&Grid lines"
        PrintStrings(62) = "Black and &white"
        PrintStrings(63) = "&Left:"
        PrintStrings(64) = "&Right:"
        PrintStrings(65) = "&Top:"
        PrintStrings(66) = "&Bottom:"
        PrintStrings(67) = "&Header:"
        PrintStrings(68) = "&Footer:"
        PrintStrings(69) = "Center on page"
        PrintStrings(70) = "C&entered horizontally"
        PrintStrings(71) = "Centered &vertically"
        PrintStrings(72) = "Header:"
        PrintStrings(73) = "&Font"
        PrintStrings(74) = "(Left header)"
        PrintStrings(75) = "(Center header)"
        PrintStrings(76) = "(Right header)"
        PrintStrings(77) = "Footer:"
        PrintStrings(78) = "Fo&nt"
        PrintStrings(79) = "(Left footer)"
        PrintStrings(80) = "(Center footer)"
        PrintStrings(81) = "(Right footer)"
        PrintStrings(82) = "Open"
        PrintStrings(83) = "Save"
        PrintStrings(84) = "Export To HTML"
        PrintStrings(85) = "Export To XML"
        PrintStrings(86) = "Import From XML"
        PrintStrings(87) = "Export To Excel"
        PrintStrings(88) = "Export To CSV"
        PrintStrings(89) = "Export To PDF"
        ' The face name and point size are stored as text so that the registry can override them
        ' like any other entry. They are parsed further down.
        PrintStrings(90) = "Tahoma"
        PrintStrings(91) = "8"

        ' Each table becomes text through DecodeBytes, which XORs every byte with one fixed value.
        ' The resulting strings are assigned to the notice fields.
        Dim primaryBytes() As Byte = {163, 159, 146, 215, 131, 133, 158, 150, 155, 215, 129, 146, 133, 132, 158, 152, 153, 215, 148, 150, 153, 215, 152, 153, 155, 142, 215, 135, 133, 158, 153, 131, 215, 131, 159, 146, 215, 145, 158, 133, 132, 131, 215, 135, 150, 144, 146, 217}
        Dim secondaryBytes() As Byte = {159, 131, 131, 135, 205, 216, 216, 128, 128, 128, 217, 144, 133, 158, 147, 197, 199, 199, 199, 217, 148, 152, 154}
        Dim tertiaryBytes() As Byte = {182, 133, 158, 150, 155}
        Dim quaternaryBytes() As Byte = {177, 155, 150, 144, 146, 195}

        ' False selects ASCII decoding, which gives one character per byte, so each string has as
        ' many characters as its table has bytes.
        PrimaryNotice = DecodeBytes(primaryBytes, False)
        SecondaryNotice = DecodeBytes(secondaryBytes, False)
        TertiaryNotice = DecodeBytes(tertiaryBytes, False)
        QuaternaryNotice = DecodeBytes(quaternaryBytes, False)

        Dim extendedBytesA() As Byte = {164, 184, 177, 163, 160, 182, 165, 178, 171, 177, 155, 146, 143, 180, 146, 155, 155, 215, 163, 146, 148, 159, 153, 152, 155, 152, 144, 158, 146, 132, 171, 177, 155, 146, 143, 180, 146, 155, 155, 215, 145, 152, 133, 215, 217, 185, 178, 163, 215, 161, 195}
        Dim extendedBytesB() As Byte = {190, 153, 132, 131, 150, 155, 155, 179, 150, 131, 146}
        Dim extendedBytesC() As Byte = {164, 146, 133, 158, 150, 155, 185, 130, 154, 149, 146, 133}
        Dim extendedBytesD() As Byte = {164, 184, 177, 163, 160, 182, 165, 178, 171, 160, 152, 128, 193, 195, 196, 197, 185, 152, 147, 146, 171, 177, 155, 146, 143, 180, 146, 155, 155, 215, 163, 146, 148, 159, 153, 152, 155, 152, 144, 158, 146, 132, 171, 177, 155, 146, 143, 180, 146, 155, 155, 215, 145, 152, 133, 215, 217, 185, 178, 163, 215, 161, 195}
        Dim extendedBytesE() As Byte = {164, 184, 177, 163, 160, 182, 165, 178, 171, 186, 158, 148, 133, 152, 132, 152, 145, 131, 171, 217, 185, 178, 163, 177, 133, 150, 154, 146, 128, 152, 133, 156}

        ExtendedNoticeA = DecodeBytes(extendedBytesA, False)
        ExtendedNoticeB = DecodeBytes(extendedBytesB, False)
        ExtendedNoticeC = DecodeBytes(extendedBytesC, False)
        ExtendedNoticeD = DecodeBytes(extendedBytesD, False)
        ExtendedNoticeE = DecodeBytes(extendedBytesE, False)

        Dim settingsKey As Microsoft.Win32.RegistryKey
        ' The key is opened read-only. A missing key returns Nothing, and the whole block is
        ' skipped.
        settingsKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\SelraVex Technologies\SelraVex for .NET V4\CustomStrings", False)
        If settingsKey IsNot Nothing Then
            Dim index As Integer
            Dim value As String
            For index = 0 To 10
                ' Only names present in the key replace built-in text. An absent value comes back
                ' as Nothing and leaves the entry as it was.
                value = CType(settingsKey.GetValue("STR_ERROR_" & CStr(index)), String)
                If value IsNot Nothing Then ErrorMessages(index) = value
            Next
            ' UBound(PrintStrings) is 91, so the names read are STR_0 through STR_91.
            For index = 0 To UBound(PrintStrings)
                value = CType(settingsKey.GetValue("STR_" & CStr(index)), String)
                If value IsNot Nothing Then PrintStrings(index) = value
            Next
            settingsKey.Close()
        End If

        ' The user hive is read second, so its values win. For example, if both hives hold STR_21,
        ' the user's text is the one kept.
        settingsKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\SelraVex Technologies\SelraVex for .NET V4\CustomStrings", False)
        If settingsKey IsNot Nothing Then
            Dim index As Integer
            Dim value As String
            For index = 0 To 10
                value = CType(settingsKey.GetValue("STR_ERROR_" & CStr(index)), String)
                If value IsNot Nothing Then ErrorMessages(index) = value
            Next
            For index = 0 To UBound(PrintStrings)
                value = CType(settingsKey.GetValue("STR_" & CStr(index)), String)
                If value IsNot Nothing Then PrintStrings(index) = value
            Next
            settingsKey.Close()
        End If

        ' The default and the fallback font receive the same face and size, taken from entries 90
        ' and 91 after all overrides.
        DefaultFontName = PrintStrings(90)
        ' CDbl follows the current culture. "8" gives 8 everywhere, but "8.5" parses as eight and
        ' a half only where "." is the decimal separator.
        DefaultFontSize = CDbl(PrintStrings(91))
        FallbackFontName = PrintStrings(90)
        FallbackFontSize = CDbl(PrintStrings(91))

        Dim sample As String
        ' Format(1, "0.0") yields "1", the culture's decimal separator, then "0", so character 2
        ' is the separator. In a comma culture the text is "1,0" and the field becomes ",".
        sample = Format(1, "0.0")
        DecimalSeparator = Mid(sample, 2, 1)
        ' In en-US, "00" & "10,000" gives "0010,000"; the last six characters are "10,000", and
        ' character 3 is ",". Without grouping the text is "0010000", which leaves "010000", and
        ' character 3 is "0".
        sample = Right("00" & Format(10000, "##,###"), 6)
        ThousandsSeparator = Mid(sample, 3, 1)
        ' A "0" means the culture inserted no group separator. The fallback then takes whichever
        ' of "," and "." is not the decimal separator.
        If ThousandsSeparator = "0" Then
            If DecimalSeparator = "." Then
                ThousandsSeparator = ","
            Else
                ThousandsSeparator = "."
            End If
        End If
        AmDesignator = "AM"
        PmDesignator = "PM"
        ' Once the key exists, each designator takes what the user's s1159 and s2359 values hold,
        ' overwriting the "AM" and "PM" defaults.
        settingsKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Control Panel\International", False)
        If settingsKey IsNot Nothing Then
            AmDesignator = CType(settingsKey.GetValue("s1159"), String)
            PmDesignator = CType(settingsKey.GetValue("s2359"), String)
            settingsKey.Close()
        End If

        IsWindows = System.Environment.OSVersion.Platform = PlatformID.Win32NT
        ' Major * 10 + Minor packs the version into one number: 5.1 gives 51, 6.0 gives 60, 6.1
        ' gives 61 and 10.0 gives 100. The comparison holds while Minor stays below 10.
        IsWindowsXPOrLater = (System.Environment.OSVersion.Platform = PlatformID.Win32NT) And (((System.Environment.OSVersion.Version.Major * 10) + System.Environment.OSVersion.Version.Minor) >= 51)
        IsWindowsVistaOrLater = (System.Environment.OSVersion.Platform = PlatformID.Win32NT) And (((System.Environment.OSVersion.Version.Major * 10) + System.Environment.OSVersion.Version.Minor) >= 60)

    End Sub

    ''' <summary>
    ''' Gets a screen device context with GetDC(0) and reads indices 88 and 90, which are LOGPIXELSX
    ''' and LOGPIXELSY. The context must go back through ReleaseDC because it came from GetDC.
    ''' </summary>
    Public Sub QueryDeviceResolution()
        Dim screenDc As Integer = NativeMethods.GetDC(0)
        PixelsPerInchX = NativeMethods.GetDeviceCaps(screenDc, 88)
        PixelsPerInchY = NativeMethods.GetDeviceCaps(screenDc, 90)
        NativeMethods.ReleaseDC(0, screenDc)
    End Sub

    ''' <summary>
    ''' Returns 0 on failure and leaves oldBitmap untouched; if the second step fails, memDc is
    ''' released first. On success the context comes back filled with SystemColors.Control. The
    ''' caller selects oldBitmap back in and deletes the bitmap that this selects out.
    ''' </summary>
    Public Function CreateMemoryDc(ByVal hdc As Integer, ByVal width As Integer, ByVal height As Integer, ByRef oldBitmap As Integer) As Integer
        Dim memDc As Integer
        Dim bitmap As Integer
        memDc = NativeMethods.CreateCompatibleDC(hdc)
        If memDc = 0 Then Return 0
        ' The bitmap is created against hdc, not memDc, because a fresh compatible DC holds only a
        ' 1x1 monochrome bitmap, and a bitmap made from it would also be monochrome.
        bitmap = NativeMethods.CreateCompatibleBitmap(hdc, width, height)
        If bitmap = 0 Then
            NativeMethods.DeleteObject(memDc)
            Return 0
        End If
        oldBitmap = NativeMethods.SelectObject(memDc, bitmap)
        ' Pen and brush share the Control color, so the outline merges into the fill and the whole
        ' surface is one flat background.
        FillRegion(memDc, 0, 0, width, height, ColorTranslator.ToWin32(SystemColors.Control), ColorTranslator.ToWin32(SystemColors.Control), False, 1)
        ' Mode 1 is TRANSPARENT, so text drawn into this context later does not paint a background
        ' box behind its glyphs.
        NativeMethods.SetBkMode(memDc, 1)
        Return memDc
    End Function

    ''' <summary>
    ''' Draws one GDI Rectangle, outlined with a solid pen of penWidth and filled with brushColor,
    ''' or left unfilled when hollow is set. A negative width or height returns without drawing;
    ''' zero is passed through. For example, x 10 and width 5 give a right edge at 15.
    ''' </summary>
    Public Sub FillRegion(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
    Optional ByVal penColor As Integer = &H0, Optional ByVal brushColor As Integer = &HFFFFFF,
    Optional ByVal hollow As Boolean = False, Optional ByVal penWidth As Integer = 1)
        If width < 0 Or height < 0 Then Return
        Dim pen, oldPen, brush, oldBrush As Integer
        pen = NativeMethods.CreatePen(0, penWidth, penColor)
        oldPen = NativeMethods.SelectObject(hdc, pen)
        If Not hollow Then
            brush = NativeMethods.CreateSolidBrush(brushColor)
        Else
            ' Stock object 5 is the null brush, so Rectangle draws only the outline and leaves the
            ' interior untouched.
            brush = NativeMethods.GetStockObject(5)
        End If
        oldBrush = NativeMethods.SelectObject(hdc, brush)
        NativeMethods.Rectangle(hdc, x, y, x + width, y + height)
        ' The previous pen and brush are selected back before the new ones are deleted, because a
        ' GDI object cannot be freed while a DC still has it selected.
        NativeMethods.SelectObject(hdc, oldPen)
        NativeMethods.DeleteObject(pen)
        NativeMethods.SelectObject(hdc, oldBrush)
        NativeMethods.DeleteObject(brush)
    End Sub

    ''' <summary>
    ''' Converts the edges of the Rect into a width and height for FillRegion. Using color for both
    ''' pen and brush gives a solid block. If Right is less than Left, the width is negative and
    ''' nothing is drawn.
    ''' </summary>
    Public Sub FillRectangleArea(ByVal hdc As Integer, ByVal bounds As NativeMethods.Rect, ByVal color As Integer)
        With bounds
            FillRegion(hdc, .Left, .Top, .Right - .Left, .Bottom - .Top, color, color, False, 1)
        End With
    End Sub

    ''' <summary>
    ''' Uses FillRect, which draws no outline and covers from x up to, but not including, x + width.
    ''' For example, x 0 and width 10 fill columns 0 to 9.
    ''' </summary>
    Public Sub FillRectangleByRect(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal color As Integer)
        If width < 0 Or height < 0 Then Return
        Dim bounds As NativeMethods.Rect
        Dim brush As Integer
        NativeMethods.SetRect(bounds, x, y, x + width, y + height)
        brush = NativeMethods.CreateSolidBrush(color)
        NativeMethods.FillRect(hdc, bounds, brush)
        NativeMethods.DeleteObject(brush)
    End Sub

    ''' <summary>
    ''' When usePen is False, the line uses whatever pen is already selected, so a caller can draw
    ''' many lines with one pen it manages itself. LineTo draws up to, but not including, the end
    ''' point.
    ''' </summary>
    Public Sub DrawLine(ByVal hdc As Integer, ByVal startX As Integer, ByVal startY As Integer, ByVal endX As Integer, ByVal endY As Integer,
    Optional ByVal penColor As Integer = &H0, Optional ByVal penWidth As Integer = &H1, Optional ByVal penStyle As Integer = &H0, Optional ByVal usePen As Boolean = True)
        Dim oldPen As Integer
        Dim pen As Integer
        If usePen Then
            pen = NativeMethods.CreatePen(penStyle, penWidth, penColor)
            oldPen = NativeMethods.SelectObject(hdc, pen)
        End If
        Dim lastPoint As NativeMethods.Point2
        ' MoveToEx writes the previous current position into lastPoint; only the move matters
        ' here.
        NativeMethods.MoveToEx(hdc, startX, startY, lastPoint)
        NativeMethods.LineTo(hdc, endX, endY)
        If usePen Then
            NativeMethods.SelectObject(hdc, oldPen)
            NativeMethods.DeleteObject(pen)
        End If
    End Sub

    ''' <summary>
    ''' Copies the bitmap from its top-left corner onto hdc at x, y with the given raster operation.
    ''' GetHbitmap creates a new GDI bitmap on every call, so the handle is deleted at the end,
    ''' after the old bitmap has been put back into memDc.
    ''' </summary>
    Public Sub DrawBitmapToDc(ByVal hdc As Integer, ByVal x As Long, ByVal y As Long, ByVal width As Long, ByVal height As Long, ByVal source As Bitmap, ByVal rasterOp As Long)
        Dim bitmapHandle As IntPtr
        Dim memDc As Integer = NativeMethods.CreateCompatibleDC(hdc)
        bitmapHandle = source.GetHbitmap()
        Dim oldBitmap As Integer = NativeMethods.SelectObject(memDc, bitmapHandle.ToInt32)
        NativeMethods.BitBlt(hdc, x, y, width, height, memDc, 0, 0, rasterOp)
        NativeMethods.SelectObject(memDc, oldBitmap)
        NativeMethods.DeleteDC(memDc)
        NativeMethods.DeleteObject(bitmapHandle.ToInt32)
    End Sub

    ''' <summary>
    ''' Draws the image centered in bounds and clipped to them. Bounds 100 wide and an image 40 wide
    ''' place the image at left + 30; an image 41 wide gives Int(29.5), so left + 29.
    ''' </summary>
    Public Sub DrawBitmapInRect(ByVal hdc As Integer, ByVal image As Bitmap, ByVal bounds As NativeMethods.Rect)
        Dim savedRegion As Integer = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
        Dim clipRegion As Integer
        Dim clipResult As Integer
        ' GetClipRgn returns 1 and copies the DC's clip into savedRegion when a clip exists, 0
        ' when there is none, and -1 on error.
        clipResult = NativeMethods.GetClipRgn(hdc, savedRegion)
        Select Case clipResult
            Case -1, 0
                clipRegion = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
                NativeMethods.SelectClipRgn(hdc, clipRegion)
                NativeMethods.DeleteObject(clipRegion)
                NativeMethods.DeleteObject(savedRegion)
            Case 1
                clipRegion = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
                ' Mode 1 is RGN_AND: the drawing is limited to the area inside both the bounds and
                ' the caller's clip.
                NativeMethods.CombineRgn(clipRegion, clipRegion, savedRegion, 1)
                NativeMethods.SelectClipRgn(hdc, clipRegion)
                ' SelectClipRgn keeps its own copy of the region, so the handle can be deleted
                ' straight away.
                NativeMethods.DeleteObject(clipRegion)
        End Select
        ' &H8800C6 is SRCAND: image pixels are ANDed with what is already on the DC, so white
        ' areas of the image leave the background visible.
        DrawBitmapToDc(hdc, Int(bounds.Left + (bounds.Right - bounds.Left - image.Width) / 2), Int(bounds.Top + (bounds.Bottom - bounds.Top - image.Height) / 2), image.Width, image.Height, image, &H8800C6L)
        ' Puts the caller's clip back: no clip for results 0 and -1, the saved copy for result 1.
        ' That copy is deleted only after being reselected.
        Select Case clipResult
            Case -1, 0
                NativeMethods.SelectClipRgn(hdc, 0)
            Case 1
                NativeMethods.SelectClipRgn(hdc, savedRegion)
                NativeMethods.DeleteObject(savedRegion)
        End Select
    End Sub

    ''' <summary>
    ''' Same steps as DrawBitmapToDc, except that StretchBlt scales the source rectangle to the
    ''' destination size. Mode 4 is HALFTONE, for smoother scaling; the DC's previous mode is
    ''' restored afterwards.
    ''' </summary>
    Public Sub DrawBitmapStretched(ByVal hdc As Integer, ByVal destX As Long, ByVal destY As Long, ByVal destWidth As Long, ByVal destHeight As Long, ByVal source As Bitmap, ByVal srcX As Long, ByVal srcY As Long, ByVal srcWidth As Long, ByVal srcHeight As Long, _
    ByVal rasterOp As Long)
        Dim bitmapHandle As IntPtr
        Dim memDc As Integer = NativeMethods.CreateCompatibleDC(hdc)
        bitmapHandle = source.GetHbitmap()
        Dim oldBitmap As Integer = NativeMethods.SelectObject(memDc, bitmapHandle.ToInt32)
        Dim oldMode As Integer
        oldMode = NativeMethods.SetStretchBltMode(hdc, &H4)
        NativeMethods.StretchBlt(hdc, destX, destY, destWidth, destHeight, memDc, srcX, srcY, srcWidth, srcHeight, rasterOp)
        NativeMethods.SetStretchBltMode(hdc, oldMode)
        NativeMethods.SelectObject(memDc, oldBitmap)
        NativeMethods.DeleteDC(memDc)
        NativeMethods.DeleteObject(bitmapHandle.ToInt32)
    End Sub

    ''' <summary>
    ''' Reads the bitmap's pixels as a 32-bit DIB into a pinned managed array, turns each pixel
    ''' gray, writes the pixels back into the bitmap held by memDc, then stretches the result onto
    ''' hdc.
    ''' </summary>
    Public Sub ConvertBitmapToGrayscale(ByVal hdc As Integer, ByVal destX As Long, ByVal destY As Long, ByVal destWidth As Long, ByVal destHeight As Long, ByVal source As Bitmap, ByVal srcX As Long, ByVal srcY As Long, ByVal srcWidth As Long, ByVal srcHeight As Long, _
    ByVal rasterOp As Long)
        Dim pixels(,,) As Byte
        Dim info As NativeMethods.BitmapInfo
        Dim pinned As GCHandle
        Dim bitmapHeight As Integer
        Dim bitmapHandle As IntPtr
        Dim memDc As Integer = NativeMethods.CreateCompatibleDC(hdc)
        bitmapHandle = source.GetHbitmap()
        Dim oldBitmap As Integer = NativeMethods.SelectObject(memDc, bitmapHandle.ToInt32)
        Dim column, lineCount, row, gray, oldMode As Integer
        Dim bitmapWidth As Integer = source.Width
        bitmapHeight = source.Height
        ReDim pixels(bitmapHeight, bitmapWidth, 3)
        info.Header.BitCount = 32
        info.Header.Compression = 0
        info.Header.Planes = 1
        ' GDI reads Size to tell which header layout it has been given; Len yields the byte size
        ' of the structure. Compression 0 is BI_RGB, meaning uncompressed.
        info.Header.Size = Len(info.Header)
        info.Header.Width = bitmapWidth
        ' A positive height asks for a bottom-up DIB, so the first row in the buffer is the bottom
        ' row of the image.
        info.Header.Height = bitmapHeight
        ' The array is pinned so that GDI can write into it through a fixed address; the handle is
        ' freed once the pixels have been written back.
        pinned = GCHandle.Alloc(pixels, GCHandleType.Pinned)
        lineCount = NativeMethods.GetDIBits(memDc, bitmapHandle, 0, bitmapHeight, pinned.AddrOfPinnedObject(), info, 0)
        ' If GetDIBits reads no lines, the conversion is skipped and the bitmap is stretched with
        ' its original colors.
        If lineCount > 0 Then
            For column = 0 To bitmapWidth
                For row = 0 To bitmapHeight
                    ' The weights 0.299, 0.587 and 0.114 sum to 1, so gray stays within 0 to 255.
                    ' The bytes are blue, green and red, so red takes 0.299 and blue 0.114.
                    ' Example: bytes 200, 100 and 50 give 22.8 + 58.7 + 14.95 = 96.45, stored as
                    ' 96. The fourth byte is left untouched.
                    gray = (pixels(row, column, 2) * 0.299 + pixels(row, column, 1) * 0.587 + pixels(row, column, 0) * 0.114)
                    pixels(row, column, 2) = gray
                    pixels(row, column, 1) = gray
                    pixels(row, column, 0) = gray
                Next
            Next
            NativeMethods.SetDIBitsToDevice(memDc, 0, 0, bitmapWidth, bitmapHeight, 0, 0, 0, bitmapHeight, pinned.AddrOfPinnedObject(), info, 0)
        End If
        pinned.Free()
        oldMode = NativeMethods.SetStretchBltMode(hdc, &H4)
        NativeMethods.StretchBlt(hdc, destX, destY, destWidth, destHeight, memDc, srcX, srcY, srcWidth, srcHeight, rasterOp)
        NativeMethods.SetStretchBltMode(hdc, oldMode)
        NativeMethods.SelectObject(memDc, oldBitmap)
        NativeMethods.DeleteDC(memDc)
        NativeMethods.DeleteObject(bitmapHandle.ToInt32)
    End Sub

    ''' <summary>
    ''' Passes every argument unchanged to CreateFontW or CreateFontA, chosen by IsWindows. It
    ''' returns the font handle, or 0 on failure; the caller deletes the handle once it has been
    ''' selected out.
    ''' </summary>
    Public Function CreateFont(ByVal height As Integer, ByVal width As Integer, ByVal escapement As Integer, ByVal orientation As Integer, ByVal weight As Integer, ByVal italic As Integer, ByVal underline As Integer, ByVal strikeOut As Integer, ByVal charSet As Integer, ByVal outPrecision As Integer, ByVal clipPrecision As Integer, ByVal quality As Integer, ByVal pitchAndFamily As Integer, ByVal faceName As String) As Integer
        If IsWindows Then
            Return NativeMethods.CreateFontW(height, width, escapement, orientation, weight, italic, underline, strikeOut, charSet, outPrecision, clipPrecision, quality, pitchAndFamily, faceName)
        Else
            Return NativeMethods.CreateFontA(height, width, escapement, orientation, weight, italic, underline, strikeOut, charSet, outPrecision, clipPrecision, quality, pitchAndFamily, faceName)
        End If
    End Function

    ''' <summary>
    ''' Nothing text returns 0 without drawing. Otherwise the return is DrawText's result, the text
    ''' height, which DrawAlignedText uses when it measures with flag 1024.
    ''' </summary>
    Public Function DrawTextNative(ByVal hdc As Integer, ByVal text As String, ByVal count As Integer, ByRef bounds As NativeMethods.Rect, ByVal flags As Integer) As Integer
        If text Is Nothing Then Return 0
        ' Any non-zero text alignment left on the DC is reset to 0 before DrawText runs. The reset
        ' is not undone, so the DC keeps alignment 0 afterwards.
        If NativeMethods.GetTextAlign(hdc) Then
            NativeMethods.SetTextAlign(hdc, 0)
        End If
        If IsWindows Then
            ' A length of -1 tells DrawText to take the string up to its end.
            Return NativeMethods.DrawTextW(hdc, text, -1, bounds, flags)
        Else
            Return NativeMethods.DrawTextA(hdc, text, -1, bounds, flags)
        End If
    End Function

    ''' <summary>
    ''' Empty or Nothing text returns at once, because Len gives 0 for both. Without flag 16 (word
    ''' break) the text goes straight to DrawText inside bounds.
    ''' </summary>
    Public Sub DrawAlignedText(ByVal hdc As Integer, ByVal text As String, ByRef bounds As NativeMethods.Rect, ByVal flags As Integer)
        Dim savedRegion, clipResult As Integer
        Dim measureRect As NativeMethods.Rect
        Dim textRect As NativeMethods.Rect
        If Len(text) = 0 Then Return
        NativeMethods.SetRect(textRect, bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
        ' DrawText centers or bottom-aligns vertically only for single-line text, so for wrapped
        ' text this code measures the height itself and positions the rectangle by hand.
        If (flags And 16) <> 0 Then
            Dim clipRegion, textHeight As Integer
            NativeMethods.SetRect(measureRect, bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
            ' Flag 1024 is DT_CALCRECT: DrawText only measures, on a copy of the bounds, and
            ' returns the height of the wrapped text.
            textHeight = DrawTextNative(hdc, text, -1, measureRect, flags Or 1024)
            If (flags And 0) Then
                textRect.Bottom = textRect.Top + textHeight
            ElseIf (flags And 4) Then
                ' Flag 4 centers: bounds 0 to 100 with text 30 high give a top of 35 and a bottom
                ' of 65.
                textRect.Top = textRect.Top + (textRect.Bottom - textRect.Top - textHeight) / 2
                textRect.Bottom = textRect.Top + textHeight
            ElseIf (flags And 8) Then
                textRect.Top = textRect.Bottom - textHeight
            End If
            textRect.Bottom = textRect.Bottom + textHeight
            savedRegion = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
            ' The clip is saved, narrowed and restored in the same way as in DrawBitmapInRect, so
            ' wrapped text cannot spill outside bounds.
            clipResult = NativeMethods.GetClipRgn(hdc, savedRegion)
            Select Case clipResult
                Case -1, 0
                    clipRegion = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
                    NativeMethods.SelectClipRgn(hdc, clipRegion)
                    NativeMethods.DeleteObject(clipRegion)
                    NativeMethods.DeleteObject(savedRegion)
                Case 1
                    clipRegion = NativeMethods.CreateRectRgn(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)
                    NativeMethods.CombineRgn(clipRegion, clipRegion, savedRegion, 1)
                    NativeMethods.SelectClipRgn(hdc, clipRegion)
                    NativeMethods.DeleteObject(clipRegion)
            End Select
        End If
        DrawTextNative(hdc, text, -1, textRect, flags)
        ' clipResult is changed only inside the flag-16 branch, so the restore runs under the same
        ' test.
        If (flags And 16) <> 0 Then
            Select Case clipResult
                Case -1, 0
                    NativeMethods.SelectClipRgn(hdc, 0)
                Case 1
                    NativeMethods.SelectClipRgn(hdc, savedRegion)
                    NativeMethods.DeleteObject(savedRegion)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Draws text with GDI+ running bottom to top inside bounds. Empty or inverted bounds return
    ''' without drawing. A color whose ARGB is 0 is drawn in black. Without flag 16 the text does
    ''' not wrap.
    ''' </summary>
    Public Sub DrawRotatedText(ByVal graphics As Graphics, ByVal textFont As Font, ByVal textColor As Color, ByVal text As String, ByVal bounds As NativeMethods.Rect, ByVal flags As Integer)
        Dim textBrush As Brush
        Dim offset As Integer
        Dim layout As New System.Drawing.StringFormat
        If (bounds.Right <= bounds.Left) Or (bounds.Bottom <= bounds.Top) Then
            Exit Sub
        End If
        If textColor.ToArgb = 0 Then
            textBrush = New SolidBrush(Color.Black)
        Else
            textBrush = New SolidBrush(textColor)
        End If
        If (flags And &H10) = 0 Then layout.FormatFlags = StringFormatFlags.NoWrap
        ' Along the rotated line, flag 4 centers the text, flag 8 uses Near, which is the bottom
        ' of the box, and anything else uses Far, which is the top.
        If (flags And &H4) Then
            layout.Alignment = StringAlignment.Center
        ElseIf (flags And &H8) Then
            layout.Alignment = StringAlignment.Near
        Else
            layout.Alignment = StringAlignment.Far
        End If
        graphics.SetClip(New Rectangle(bounds.Left, bounds.Top, bounds.Right - bounds.Left, bounds.Bottom - bounds.Top))
        ' Moving the origin to the bottom-left corner and rotating 270 degrees makes the x axis
        ' point up and the y axis point right. The layout rectangle therefore takes the height of
        ' bounds as its width and the width of bounds as its height.
        graphics.TranslateTransform(bounds.Left, bounds.Bottom)
        graphics.RotateTransform(270)
        Dim textSize As SizeF
        ' The measured height is the text's thickness across the rotated line, which is needed to
        ' work out the offset.
        textSize = graphics.MeasureString(text, textFont, bounds.Bottom - bounds.Top, layout)

        If flags And 1 Then
            ' Flag 1 centers across: bounds 40 wide with text 14 thick give an offset of 13. Flag
            ' 2 pushes the text to the right edge instead.
            offset = (bounds.Right - bounds.Left - textSize.Height) / 2
        ElseIf flags And 2 Then
            offset = bounds.Right - bounds.Left - textSize.Height
        Else
            offset = 0
        End If
        graphics.DrawString(text, textFont, textBrush, New Rectangle(0, offset, bounds.Bottom - bounds.Top, bounds.Right - bounds.Left), layout)
        ' Both resets leave the Graphics with an identity transform and no clip, whatever the
        ' caller had set before.
        graphics.ResetTransform()
        graphics.ResetClip()
        textBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Splits a COLORREF (&amp;H00BBGGRR) into channels and divides each by factor. &amp;H0080FF
    ''' with factor 2 gives red 127.5, rounded to even as 128, green 64 and blue 0. A factor below 1
    ''' brightens, and RGB treats any channel above 255 as 255.
    ''' </summary>
    Public Function ScaleColor(ByVal color As Integer, ByVal factor As Single) As Integer
        Dim red, green, blue As Integer
        Dim result As Integer
        red = color And &HFF
        green = (color And &HFF00&) \ 256
        blue = (color And &HFF0000) \ 65536
        result = RGB(CInt(red / factor), CInt(green / factor), CInt(blue / factor))
        Return result
    End Function

    ''' <summary>
    ''' The quotient is converted to Integer with banker's rounding: 10 * 96 / 72 is 13.33, which
    ''' gives 13. A divisor of 0 yields infinity, and the conversion then throws OverflowException.
    ''' </summary>
    Public Function ScaleValue(ByVal value As Single, ByVal multiplier As Single, ByVal divisor As Single) As Integer
        Return (value * multiplier) / divisor
    End Function

    ''' <summary>
    ''' Computes value * 12 / pixelsPerInch through MulDiv, which rounds and uses a 64-bit
    ''' intermediate. Value 96 at 96 ppi gives 12. MulDiv returns -1 when pixelsPerInch is 0.
    ''' </summary>
    Public Function ToDevicePixels(ByVal value As Integer, ByVal pixelsPerInch As Integer) As Integer
        Return NativeMethods.MulDiv(value, 12, pixelsPerInch)
    End Function

    ''' <summary>
    ''' Passing 0 extra space clears any justification set earlier, so the following text output is
    ''' not stretched. The return value is always 0.
    ''' </summary>
    Public Function ResetTextJustification(ByVal handle As Integer, ByVal value As Integer) As Integer
        NativeMethods.SetTextJustification(handle, 0, value)
        Return 0
    End Function

    ''' <summary>
    ''' GetTempFileName with a unique value of 0 creates an empty file under that name, so the file
    ''' exists on disk when this returns. An empty prefix is replaced with "CEL", and only the first
    ''' three prefix characters are used. Returns "" on failure.
    ''' </summary>
    Public Function CreateTempFileName(Optional ByVal prefix As String = "CEL") As String
        Dim length As Integer
        Dim fileName As String
        Dim tempPath As String
        tempPath = Space(260)
        ' The 260-character buffer is MAX_PATH. The returned length trims the padding spaces off
        ' the path.
        length = NativeMethods.GetTempPath(260, tempPath)
        tempPath = Left(tempPath, length)
        fileName = Space(260)
        If Len(prefix) = 0 Then prefix = "CEL"
        length = NativeMethods.GetTempFileName(tempPath, prefix, 0, fileName)
        If length <> 0 Then
            ' The API writes a null-terminated name into the space-filled buffer, so everything
            ' from the first null onward is cut off.
            fileName = Left(fileName, InStr(fileName, vbNullChar) - 1)
            Return fileName
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns 0 to accept the key. It returns 2 when a length or decimal-place limit is reached,
    ''' and 1 when the character is not allowed at that position. Control characters such as
    ''' Backspace are always accepted.
    ''' </summary>
    Public Function ValidateNumericKeyPress(ByVal box As TextBox, ByVal keyChar As Char, ByVal maxLength As Integer, ByVal decimals As Integer) As Integer
        If Char.IsControl(keyChar) Then Return 0
        Dim result, separatorIndex As Integer
        Dim remaining As String
        If Char.IsDigit(keyChar) Then
            ' remaining is the text with the current selection removed, which is what the typed
            ' character would replace.
            remaining = Left(box.Text, box.SelectionStart) & Mid(box.Text, box.SelectionStart + box.SelectionLength + 1)
            If remaining.Length >= maxLength Then Return 2
            If box.SelectionStart = 0 And remaining.Length > 0 Then
                ' A digit cannot go in front of a leading sign.
                If Left(remaining, 1) = "-" Or Left(remaining, 1) = "+" Then Return 1
            End If
            separatorIndex = remaining.IndexOf(DecimalSeparator)
            If separatorIndex <> -1 Then
                ' Mid(remaining, separatorIndex + 2) is everything after the separator. With
                ' "12.3" and decimals 1, a digit at caret 4 is refused because one decimal already
                ' exists.
                If box.SelectionStart > separatorIndex AndAlso Mid(remaining, separatorIndex + 2).Length >= decimals Then Return 2
            End If
        ElseIf CStr(keyChar) = "+" Or CStr(keyChar) = "-" Then
            remaining = Left(box.Text, box.SelectionStart) & Mid(box.Text, box.SelectionStart + box.SelectionLength + 1)
            ' A sign is allowed only at position 0, only when no sign is present yet, and only
            ' when there is room left.
            If remaining.IndexOf("-") <> -1 Then Return 1
            If remaining.IndexOf("+") <> -1 Then Return 1
            If box.SelectionStart <> 0 Then Return 1
            If remaining.Length >= maxLength Then Return 1
        ElseIf CStr(keyChar) = DecimalSeparator Then
            If decimals = 0 Then Return 1
            remaining = Left(box.Text, box.SelectionStart) & Mid(box.Text, box.SelectionStart + box.SelectionLength + 1)
            If remaining.IndexOf(DecimalSeparator) <> -1 Then Return 1
            ' Refuses a separator that would leave more than decimals digits after it. For text
            ' "12345" with decimals 2, caret 2 is refused (2 < 3, three digits would follow) and
            ' caret 3 is allowed.
            If box.SelectionStart + box.SelectionLength < box.TextLength - decimals Then Return 1
            If box.SelectionStart = 0 Then
                If Left(remaining, 1) = "+" Or Left(remaining, 1) = "-" Then Return 1
            End If
            ' At the end of the text, room is needed for the separator and one digit (maxLength -
            ' 2); in the middle, only for the separator.
            If box.SelectionStart + box.SelectionLength = box.TextLength Then
                If remaining.Length > maxLength - 2 Then Return 2
            Else
                If remaining.Length > maxLength - 1 Then Return 2
            End If
        Else
            Return 1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Takes the bitmap currently selected in hdc (object type 7, OBJ_BITMAP) and reads it as a
    ''' 32-bit DIB. It then rewrites the pixels as top-down RGB triplets without the fourth byte,
    ''' and deflates them. Returns False with output untouched if there is no bitmap or the read
    ''' fails.
    ''' </summary>
    Public Function CompressBitmapData(ByVal hdc As Integer, ByVal width As Integer, ByVal height As Integer, ByRef output As Byte()) As Boolean
        Dim header As NativeMethods.BitmapInfoHeader
        Dim bitmap As Integer
        bitmap = NativeMethods.GetCurrentObject(hdc, 7)
        If bitmap = 0 Then Return False
        header.Size = Len(header)
        header.Width = width
        header.Height = height
        header.BitCount = 32
        header.Planes = 1
        ' Four bytes per pixel: a 2x2 bitmap reads 16 bytes, which become 12 bytes of RGB before
        ' compression.
        header.SizeImage = header.Width * header.Height * 4
        Dim sourceBytes() As Byte
        Dim pinned As GCHandle
        Dim offset, column, channel, row, target As Integer
        ReDim sourceBytes(header.SizeImage - 1)
        pinned = GCHandle.Alloc(sourceBytes, GCHandleType.Pinned)
        If NativeMethods.GetDIBits(hdc, bitmap, 0, header.Height, pinned.AddrOfPinnedObject(), header, 0) = 0 Then
            pinned.Free()
            Erase sourceBytes
            Return False
        End If
        pinned.Free()
        Dim rgbBytes() As Byte
        ReDim rgbBytes(header.Width * header.Height * 3 - 1)
        Dim buffer As IO.MemoryStream
        ' The DIB is bottom-up, so walking rows from height - 1 down to 0 puts the top row first
        ' in rgbBytes.
        For row = height - 1 To 0 Step -1
            offset = row * width * 4
            For column = 0 To width - 1
                ' Going from offset + 2 down to offset turns stored blue, green and red into red,
                ' green and blue: bytes 10, 20, 30, 0 become 30, 20, 10.
                For channel = offset + 2 To offset Step -1
                    rgbBytes(target) = sourceBytes(channel)
                    target += 1
                Next
                offset += 4
            Next
        Next
        Erase sourceBytes
        buffer = New IO.MemoryStream
        Dim compressor As IO.Compression.DeflateStream
        ' Produces raw deflate data with no zlib header. The True argument leaves buffer open
        ' after the compressor closes, so it can still be read.
        compressor = New IO.Compression.DeflateStream(buffer, IO.Compression.CompressionMode.Compress, True)
        compressor.Write(rgbBytes, 0, rgbBytes.Length)
        ' Close writes the final deflate block. ToArray must come after it, or the output would be
        ' cut short.
        compressor.Close()
        compressor.Dispose()
        Erase rgbBytes
        output = buffer.ToArray()
        buffer.Close()
        buffer.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Inflates raw deflate data, such as CompressBitmapData gives. The PDF and report writers take
    ''' zlib's Adler-32 over the bytes this returns.
    ''' </summary>
    Public Function InflateData(ByVal data As Byte()) As Byte()
        Dim inflated As New IO.MemoryStream
        ' CopyTo reads to the end of the stream. Malformed input makes the DeflateStream throw
        ' InvalidDataException.
        Using inflater As New IO.Compression.DeflateStream(New IO.MemoryStream(data), IO.Compression.CompressionMode.Decompress)
            inflater.CopyTo(inflated)
        End Using
        Return inflated.ToArray()
    End Function

    ''' <summary>
    ''' Unlike the If operator, the caller evaluates both branch values before the call, so any side
    ''' effect or exception in either branch happens whatever the condition is. The same holds for
    ''' the typed variants below.
    ''' </summary>
    Public Function ChooseInt(ByVal condition As Boolean, ByVal whenTrue As Integer, ByVal whenFalse As Integer) As Integer
        If condition Then Return whenTrue Else Return whenFalse
    End Function

    Public Function ChooseString(ByVal condition As Boolean, ByVal whenTrue As String, ByVal whenFalse As String) As String
        If condition Then Return whenTrue Else Return whenFalse
    End Function

    Public Function ChooseByte(ByVal condition As Boolean, ByVal whenTrue As Byte, ByVal whenFalse As Byte) As Byte
        If condition Then Return whenTrue Else Return whenFalse
    End Function

    Public Function ChooseBool(ByVal condition As Boolean, ByVal whenTrue As Boolean, ByVal whenFalse As Boolean) As Boolean
        If condition Then Return whenTrue Else Return whenFalse
    End Function

    Public Function ChooseDouble(ByVal condition As Boolean, ByVal whenTrue As Double, ByVal whenFalse As Double) As Double
        If condition Then Return whenTrue Else Return whenFalse
    End Function

    ''' <summary>
    ''' XORs each byte with 247 and decodes the result as UTF-16 or ASCII. XOR is its own inverse,
    ''' so applying the same step to plain bytes gives the stored form. ASCII decoding turns any
    ''' byte above 127 into "?".
    ''' </summary>
    Private Function DecodeBytes(ByVal data() As Byte, ByVal unicode As Boolean) As String
        Dim index As Integer
        Dim decoded(UBound(data)) As Byte
        For index = LBound(data) To UBound(data)
            decoded(index) = data(index) Xor 247
        Next
        If unicode Then
            Dim unicodeEncoding As New System.Text.UnicodeEncoding
            Return unicodeEncoding.GetString(decoded)
        Else
            Dim asciiEncoding As New System.Text.ASCIIEncoding
            Return asciiEncoding.GetString(decoded)
        End If
    End Function

End Module
End Namespace
