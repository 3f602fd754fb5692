' Holds the grid control's shared runtime state in module fields and offers GDI and GDI+ drawing
' helpers, a numeric key filter and a bitmap compressor. InitializeResources must run first: it
' fills the Chinese default texts, lets registry values override them, reads the culture's decimal
' and thousands separators and sets the OS flags. The text drawers then branch on
' IsWindowsPlatform, and ValidateNumericKeyPress relies on DecimalSeparator. LoadDpiSettings is
' separate and fills DpiX and DpiY. The GDI helpers follow one pattern: create an object, select
' it into the DC, draw, reselect the previous object and only then delete the new one.
Imports MCXjSA9rciVFFodhPL

Namespace SelraVexRendering
Friend Module SelraVexResources
    Public Const CountryCode As String = "CN"
    Public ReservedTextOne As String
    Public VendorUrl As String
    Public BuyNowUrl As String
    Public AboutTitle As String
    Public ProductName As String
    Public VersionLabel As String
    Public EmptyText As String
    Public HomepageLabel As String
    Public ReservedTextTwo As String
    Public UnregisteredNotice As String
    Public BuyNowCaption As String
    Public CopyrightNotice As String
    Public LicenseeLabel As String
    Public LicensedNotice As String
    Public ReservedTextThree As String
    Public ReservedTextFour As String
    ''' <summary>
    ''' These labels are set by InitializeResources from XOR-masked byte tables through DecodeBytes,
    ''' so their text never appears as a literal in this file.
    ''' </summary>
    Public EncodedLabelOne As String
    Public EncodedLabelTwo As String
    Public EncodedLabelThree As String
    Public EncodedLabelFour As String
    Public EncodedLabelFive As String
    Public EncodedLabelSix As String
    Public EncodedLabelSeven As String
    Public EncodedLabelEight As String
    Public EncodedLabelNine As String
    ''' <summary>
    ''' Upper bound 89 gives 90 slots, 0 to 89. Each slot can be replaced by a registry value named
    ''' STR_ plus its index, so the index is part of the external contract.
    ''' </summary>
    Public UiStrings(89) As String
    ''' <summary>
    ''' Eleven slots, 0 to 10, each overridable by a registry value named STR_ERROR_ plus its index.
    ''' The override loops hard-code that bound.
    ''' </summary>
    Public ErrorMessages(10) As String
    ''' <summary>
    ''' Both separators are sampled from the current culture when InitializeResources runs and stay
    ''' fixed afterwards, even if the culture changes. Both are Nothing before that call.
    ''' </summary>
    Public DecimalSeparator As String
    Public ThousandsSeparator As String
    Public DefaultFontName As String
    Public DefaultFontSize As Single
    ''' <summary>
    ''' These stay 0 until LoadDpiSettings runs, because InitializeResources does not fill them.
    ''' </summary>
    Public DpiX As Integer
    Public DpiY As Integer
    ''' <summary>
    ''' This stays False until InitializeResources runs, so any text call made earlier takes the
    ''' ANSI path in DrawTextAuto and CalculateTextRect.
    ''' </summary>
    Public IsWindowsPlatform As Boolean
    Public IsWindowsXPOrLater As Boolean
    Public IsInitialized As Boolean
    Public IsWindowsVistaOrLater As Boolean
    Public SpareHandleOne As IntPtr
    Public SpareHandleTwo As IntPtr
    Public SpareHandleThree As IntPtr
    Public SpareHandleFour As IntPtr

    ''' <summary>
    ''' Runs once per process. The flag is raised before any work, so a second call returns at once.
    ''' If a later step throws, the remaining fields stay unset and no later call retries.
    ''' </summary>
    Public Sub InitializeResources()
        If IsInitialized = True Then Exit Sub
        IsInitialized = True

        VendorUrl = "http://www.vendor.example/cn"
        BuyNowUrl = "http://www.vendor.example/cn/buynow.html"
        AboutTitle = "关于"
        ProductName = "SelraVex表格控件 for .NET"
        VersionLabel = "版本:"
        EmptyText = ""
        HomepageLabel = "主页:"
        UnregisteredNotice = "未注册，"
        BuyNowCaption = "立即购买"
        CopyrightNotice = "版权所有 2003-2012，Sample Components Ltd。"
        LicenseeLabel = "本软件的使用权许可给："
        LicensedNotice = "此产品已授权。"

        ' These are the defaults for the two overridable arrays, and the registry passes below
        ' replace any slot that has a value. The URL and notice fields above have no registry
        ' override.
        ErrorMessages(0) = "行数的取值超出了0~10000000的限制。"
        ErrorMessages(1) = "列数的取值超出了0~10000000的限制。"
        ErrorMessages(2) = "行高小于0。"
        ErrorMessages(3) = "列宽小于0。"
        ErrorMessages(4) = "导出超文本文件的扩展名不是 'htm' 或 'html'。"
        ErrorMessages(5) = "控件只读或选定范围内包含锁定单元格，无法合并或取消合并单元格。"
        ErrorMessages(6) = "没有检测到可用的打印机，或Print Spooler服务未启动。"
        ErrorMessages(7) = "选择的区域内包含已合并单元格，无法合并单元格。"
        ErrorMessages(8) = "Chart对象不存在。"
        ErrorMessages(9) = "低版本的控件无法打开用高版本控件保存的文件。"
        ErrorMessages(10) = "导出Excel工作簿的扩展名不是 'xls'。"

        UiStrings(0) = "无效的属性值。"
        UiStrings(1) = "内存不足。"
        UiStrings(2) = "警告"
        UiStrings(3) = "分配内存失败。"
        UiStrings(4) = "要粘贴的区域超出表格边界。"
        UiStrings(5) = "粘贴区域包含只读单元格，无法进行粘贴。"
        UiStrings(6) = "系列"
        UiStrings(7) = "年"
        UiStrings(8) = "月"
        UiStrings(9) = "日"
        UiStrings(10) = "一"
        UiStrings(11) = "二"
        UiStrings(12) = "三"
        UiStrings(13) = "四"
        UiStrings(14) = "五"
        UiStrings(15) = "六"
        UiStrings(16) = "打印预览"
        UiStrings(17) = "打印"
        UiStrings(18) = "页面设置"
        UiStrings(19) = "关闭"
        UiStrings(20) = "页面设置"
        UiStrings(21) = "页面"
        UiStrings(22) = "页边距"
        UiStrings(23) = "页眉和页脚"
        UiStrings(24) = "确定(&O)"
        UiStrings(25) = "取消(&C)"
        UiStrings(26) = "纸张方向"
        UiStrings(27) = "纵向(&P)"
        UiStrings(28) = "横向(&L)"
        UiStrings(29) = "纸张大小"
        UiStrings(30) = "大小(&S):"
        UiStrings(31) = "自定义纸张"
        UiStrings(32) = "宽度:"
        UiStrings(33) = "高度:"
        UiStrings(34) = "标题"
        UiStrings(35) = "标题行数(&R):"
        UiStrings(36) = "标题列数(&C):"
        UiStrings(37) = "底部标题行数(&B):"
        UiStrings(38) = "打印区域"
        UiStrings(39) = "行数(&D):"
        UiStrings(40) = "列数(&E):"
        UiStrings(41) = "打印内容"
        UiStrings(42) = "打印固定行(&F)"
        UiStrings(43) = "打印固定列(&I)"
        UiStrings(44) = "打印网格线(&G)"
        UiStrings(45) = "左边距(&L):"
        UiStrings(46) = "右边距(&R):"
        UiStrings(47) = "上边距(&T):"
        UiStrings(48) = "下边距(&B):"
        UiStrings(49) = "页眉(&H):"
        UiStrings(50) = "页脚(&F):"
        UiStrings(51) = "居中"
        UiStrings(52) = "水平居中(&C)"
        UiStrings(53) = "垂直居中(&V)"
        UiStrings(54) = "页眉:"
        UiStrings(55) = "字体(&F)"
        UiStrings(56) = "(左)"
        UiStrings(57) = "(中)"
        UiStrings(58) = "(右)"
        UiStrings(59) = "页脚:"
        UiStrings(60) = "字体(&N)"
        UiStrings(61) = "(左)"
        UiStrings(62) = "(中)"
        UiStrings(63) = "(右)"
        UiStrings(64) = "打开文件"
        UiStrings(65) = "保存文件"
        UiStrings(66) = "输出到HTML"
        UiStrings(67) = "输出到XML"
        UiStrings(68) = "导入XML"
        UiStrings(69) = "输出到Excel"
        UiStrings(70) = "打印"
        UiStrings(71) = "页面设置"
        UiStrings(72) = "缩放比例"
        UiStrings(73) = "上一页"
        UiStrings(74) = "下一页"
        UiStrings(75) = "页号"
        UiStrings(76) = "关闭打印预览窗口"
        UiStrings(77) = "单色打印(&W)"
        UiStrings(78) = "输出到CSV"
        UiStrings(79) = "缩放"
        UiStrings(80) = "缩放比例(&A):"
        UiStrings(81) = "% 正常尺寸"
        UiStrings(82) = "输出到PDF"
        UiStrings(83) = "宽度:"
        UiStrings(84) = "高度:"
        UiStrings(85) = "像素"
        UiStrings(86) = "厘米"
        UiStrings(87) = "输出"
        UiStrings(88) = "输出"
        UiStrings(89) = "Excel文件(*.xls)|*.xls|CSV文件(*.csv)|*.csv|PDF文件(*.pdf)|*.pdf|HTML文件(*.htm)|*.htm|XML文件(*.xml)|*.xml"

        DefaultFontName = "宋体"
        DefaultFontSize = 9

        ' The label tables are stored XOR-masked and unmasked by DecodeBytes. Labels one and three
        ' are read as UTF-16, so their byte counts must be even: 20 bytes give 10 characters. The
        ' rest are read as ASCII.
        Dim labelOneBytes As Byte() = {&H22, &H7C, &HDF, &H82, &HBF, &H85, &H1D, &HA4, &HA, &H77, &HA4, &H95, &H87, &HA4, &HDB, &H8C, &HF7, &HB9, &H82, &H6F}
        Dim labelTwoBytes As Byte() = {&H80, &H80, &H80, &HD9, &H90, &H85, &H9E, &H93, &HC5, &HC7, &HC7, &HC7, &HD9, &H94, &H98, &H9A}
        Dim labelThreeBytes As Byte() = {&H7C, &HAC, &HA4, &HB8}
        Dim labelNineBytes As Byte() = {&HB1, &H9B, &H96, &H90, &H94, &HC5}

        ' Two spaces are appended after decoding, so the 10 UTF-16 characters from 20 bytes become
        ' a 12-character label.
        EncodedLabelOne = DecodeBytes(labelOneBytes, True) & "  "
        EncodedLabelTwo = DecodeBytes(labelTwoBytes, False)
        EncodedLabelThree = DecodeBytes(labelThreeBytes, True)
        EncodedLabelNine = DecodeBytes(labelNineBytes, False)

        ' These use the same masking, and all five are decoded as ASCII.
        Dim labelFourBytes As Byte() = {&HA4, &HB8, &HB1, &HA3, &HA0, &HB6, &HA5, &HB2, &HAB, &HB1, &H9B, &H92, &H8F, &HB4, &H92, &H9B, &H9B, &HD7, &HA3, &H92, &H94, &H9F, &H99, &H98, &H9B, &H98, &H90, &H9E, &H92, &H84, &HAB, &HB1, &H9B, &H92, &H8F, &HB4, &H92, &H9B, &H9B, &HD7, &H91, &H98, &H85, &HD7, &HD9, &HB9, &HB2, &HA3, &HD7, &HA1, &HC5}
        Dim labelFiveBytes As Byte() = {&HBE, &H99, &H84, &H83, &H96, &H9B, &H9B, &HB3, &H96, &H83, &H92}
        Dim labelSixBytes As Byte() = {&HA4, &H92, &H85, &H9E, &H96, &H9B, &HB9, &H82, &H9A, &H95, &H92, &H85}
        Dim labelSevenBytes As Byte() = {&HA4, &HB8, &HB1, &HA3, &HA0, &HB6, &HA5, &HB2, &HAB, &HA0, &H98, &H80, &HC1, &HC3, &HC4, &HC5, &HB9, &H98, &H93, &H92, &HAB, &HB1, &H9B, &H92, &H8F, &HB4, &H92, &H9B, &H9B, &HD7, &HA3, &H92, &H94, &H9F, &H99, &H98, &H9B, &H98, &H90, &H9E, &H92, &H84, &HAB, &HB1, &H9B, &H92, &H8F, &HB4, &H92, &H9B, &H9B, &HD7, &H91, &H98, &H85, &HD7, &HD9, &HB9, &HB2, &HA3, &HD7, &HA1, &HC5}
        Dim labelEightBytes As Byte() = {&HA4, &HB8, &HB1, &HA3, &HA0, &HB6, &HA5, &HB2, &HAB, &HBA, &H9E, &H94, &H85, &H98, &H84, &H98, &H91, &H83, &HAB, &HD9, &HB9, &HB2, &HA3, &HB1, &H85, &H96, &H9A, &H92, &H80, &H98, &H85, &H9C}

        EncodedLabelFour = DecodeBytes(labelFourBytes, False)
        EncodedLabelFive = DecodeBytes(labelFiveBytes, False)
        EncodedLabelSix = DecodeBytes(labelSixBytes, False)
        EncodedLabelSeven = DecodeBytes(labelSevenBytes, False)
        EncodedLabelEight = DecodeBytes(labelEightBytes, False)

        ' The machine hive is read first and the user hive second, so a user value wins over a
        ' machine value for the same slot. A missing key or value leaves the default in place, and
        ' the key is opened read-only.
        Dim oReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\SelraVex Technologies\SelraVex for .NET V2\CustomStrings", False)
        Dim I As Integer
        Dim Val_String As String

        If Not oReg Is Nothing Then
            For I = 0 To 10
                ' GetValue returns Nothing for an absent name, and only that case is skipped. Any
                ' present value replaces the slot and is converted to String implicitly.
                Val_String = oReg.GetValue("STR_ERROR_" & CStr(I))
                If Not Val_String Is Nothing Then ErrorMessages(I) = Val_String
            Next

            ' UBound keeps this loop in step with the declared size of UiStrings, 0 to 89.
            For I = 0 To UBound(UiStrings)
                Val_String = oReg.GetValue("STR_" & CStr(I))
                If Not Val_String Is Nothing Then UiStrings(I) = Val_String
            Next

            oReg.Close()
        End If

        ' This current-user pass runs even when the machine key was absent, and its values
        ' overwrite anything the first pass set.
        oReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\SelraVex Technologies\SelraVex for .NET V2\CustomStrings", False)

        If Not oReg Is Nothing Then
            For I = 0 To 10
                Val_String = oReg.GetValue("STR_ERROR_" & CStr(I))
                If Not Val_String Is Nothing Then ErrorMessages(I) = Val_String
            Next

            For I = 0 To UBound(UiStrings)
                Val_String = oReg.GetValue("STR_" & CStr(I))
                If Not Val_String Is Nothing Then UiStrings(I) = Val_String
            Next

            oReg.Close()
        End If

        ' Formatting 1 with one decimal gives three characters such as "1.0" or "1,0", so the
        ' second character is the culture's decimal separator.
        Dim sample As String = Format(1, "0.0")
        DecimalSeparator = Mid(sample, 2, 1)

        ' With a group separator, 10000 formats as "10,000". Prefixed with "00" and cut to the
        ' last six characters it stays "10,000", and the third character is the separator. Without
        ' one it is "10000", which becomes "010000" and yields "0".
        sample = Right("00" & Format(10000, "##,###"), 6)
        ThousandsSeparator = Mid(sample, 3, 1)

        ' A "0" means no group separator was found, so one is chosen to differ from the decimal
        ' separator: "," when the decimal is ".", otherwise ".".
        If ThousandsSeparator = "0" Then
            If DecimalSeparator = "." Then
                ThousandsSeparator = ","
            Else
                ThousandsSeparator = "."
            End If
        End If

        ' Only Win32NT counts here. Any other platform ID, such as the Win9x family, takes the
        ' ANSI text paths.
        If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT Then
            IsWindowsPlatform = True
        Else
            IsWindowsPlatform = False
        End If

        ' Major and minor are packed as Major*10+Minor, so 5.1 gives 51 and 6.1 gives 61. XP or
        ' later means 51 or more, and Vista or later means 60 or more.
        If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT And (System.Environment.OSVersion.Version.Major * 10 + System.Environment.OSVersion.Version.Minor) >= 51 Then
            IsWindowsXPOrLater = True
        Else
            IsWindowsXPOrLater = False
        End If

        If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT And (System.Environment.OSVersion.Version.Major * 10 + System.Environment.OSVersion.Version.Minor) >= 60 Then
            IsWindowsVistaOrLater = True
        Else
            IsWindowsVistaOrLater = False
        End If
    End Sub

    ''' <summary>
    ''' Reads logical pixels per inch from the screen DC; indexes 88 and 90 are LOGPIXELSX and
    ''' LOGPIXELSY. GetDC(0) must be paired with ReleaseDC(0, ...), or the screen DC stays held.
    ''' </summary>
    Public Sub LoadDpiSettings()
        Dim screenDc As Integer
        screenDc = GdiInterop.GetDC(0)
        DpiX = GdiInterop.GetDeviceCaps(screenDc, 88)
        DpiY = GdiInterop.GetDeviceCaps(screenDc, 90)
        GdiInterop.ReleaseDC(0, screenDc)
    End Sub

    ''' <summary>
    ''' Returns a memory DC holding a Width x Height bitmap filled with the Control color, with a
    ''' transparent background mode (1). It returns 0 on failure, deleting the DC if only the bitmap
    ''' failed. oldBitmap receives the bitmap that was selected before, which the caller needs
    ''' in order to reselect it before deleting the DC, and then to delete the bitmap it selects out.
    ''' </summary>
    Public Function CreateCompatibleMemoryDc(hdc As Integer, Width As Integer, Height As Integer, ByRef oldBitmap As Integer) As Integer
        Dim memDc As Integer
        Dim bitmap As Integer
        memDc = GdiInterop.CreateCompatibleDC(hdc)
        If memDc = 0 Then Return 0
        bitmap = GdiInterop.CreateCompatibleBitmap(hdc, Width, Height)
        If bitmap = 0 Then
            GdiInterop.DeleteObject(memDc)
            Return 0
        End If
        oldBitmap = GdiInterop.SelectObject(memDc, bitmap)
        ' Pen and brush both use the Control color, so the rectangle paints the whole new bitmap
        ' with no visible border.
        DrawRectangleFrame(memDc, 0, 0, Width, Height, System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.Control), System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.Control), False, 1)
        GdiInterop.SetBkMode(memDc, 1)
        Return memDc
    End Function

    ''' <summary>
    ''' Right and bottom edges are X + dwidth and Y + dheight, so X 10 with dwidth 20 spans 10 to
    ''' 30. A negative size draws nothing, while zero still reaches Rectangle. Pen style 0 is solid.
    ''' With AsFrame, stock object 5, the hollow brush, leaves the inside unpainted.
    ''' </summary>
    Public Sub DrawRectangleFrame(hdc As Integer, X As Integer, Y As Integer, dwidth As Integer, dheight As Integer, Optional Color As Integer = &H0, Optional FillColor As Integer = &HFFFFFF, Optional AsFrame As Boolean = False, Optional LineSize As Integer = 1)

        Dim brNewBrush As Integer
        Dim brOldBrush As Integer
        If dwidth < 0 Or dheight < 0 Then Exit Sub
        Dim penNewPen As Integer = GdiInterop.CreatePen(0, LineSize, Color)

        Dim penOldPen As Integer = GdiInterop.SelectObject(hdc, penNewPen)
        If AsFrame = False Then
            brNewBrush = GdiInterop.CreateSolidBrush(FillColor)
        Else
            brNewBrush = GdiInterop.GetStockObject(5)
        End If
        brOldBrush = GdiInterop.SelectObject(hdc, brNewBrush)

        GdiInterop.Rectangle(hdc, X, Y, X + dwidth, Y + dheight)
        ' A GDI object must not be deleted while it is still selected into a DC, so the previous
        ' pen and brush are put back first.
        GdiInterop.SelectObject(hdc, penOldPen)
        GdiInterop.DeleteObject(penNewPen)
        GdiInterop.SelectObject(hdc, brOldBrush)
        GdiInterop.DeleteObject(brNewBrush)
    End Sub

    ''' <summary>
    ''' Converts the edge-based rect to origin and size. Because FillColor serves as both outline
    ''' and fill, the result is a solid block of one color.
    ''' </summary>
    Public Sub DrawFrame(hdc As Integer, rect As GdiInterop.NativeRect, FillColor As Integer)
        DrawRectangleFrame(hdc, rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top, FillColor, FillColor, False, 1)
    End Sub

    ''' <summary>
    ''' No pen is involved here. FillRect paints up to but not including the right and bottom edges,
    ''' so X 10 with dwidth 20 fills columns 10 to 29.
    ''' </summary>
    Public Sub FillRectRegion(hdc As Integer, X As Integer, Y As Integer, dwidth As Integer, dheight As Integer, FillColor As Integer)
        If dwidth < 0 Or dheight < 0 Then Exit Sub

        Dim brush As Integer
        Dim rect As GdiInterop.NativeRect
        GdiInterop.SetRect(rect, X, Y, X + dwidth, Y + dheight)
        brush = GdiInterop.CreateSolidBrush(FillColor)
        GdiInterop.FillRect(hdc, rect, brush)
        GdiInterop.DeleteObject(brush)
    End Sub

    ''' <summary>
    ''' When usePen is False, the pen already selected into hdc is used, and Color, LineSize
    ''' and nStyle are ignored.
    ''' </summary>
    Public Sub DrawStyledLine(hdc As Integer, X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer, Optional Color As Integer = 0, Optional LineSize As Integer = 1, Optional nStyle As Integer = 0, Optional usePen As Boolean = True)
        Dim hOldPen, hNewPen As Integer

        If usePen Then
            ' nStyle goes straight to CreatePen as the pen style, where 0 is a solid line.
            hNewPen = GdiInterop.CreatePen(nStyle, LineSize, Color)
            hOldPen = GdiInterop.SelectObject(hdc, hNewPen)
        End If

        Dim ptOld As GdiInterop.PenState
        ' ptOld receives the previous current position and is not used further. LineTo leaves the
        ' current position at X2, Y2 and does not paint that end pixel.
        GdiInterop.MoveToEx(hdc, X1, Y1, ptOld)
        GdiInterop.LineTo(hdc, X2, Y2)

        If usePen Then
            GdiInterop.SelectObject(hdc, hOldPen)
            GdiInterop.DeleteObject(hNewPen)
        End If
    End Sub

    ''' <summary>
    ''' Copies Bmp1 unscaled from its top-left corner, and Width and Height only bound the copied
    ''' area. GetHbitmap makes a new GDI bitmap on every call, so each call creates and frees one
    ''' full copy.
    ''' </summary>
    Public Sub DrawBitmapToDc(hdc As Integer, left As Long, top As Long, Width As Long, Height As Long, Bmp1 As System.Drawing.Bitmap, RasterOp As Long)
        Dim hbmp As IntPtr
        Dim copyDc As Integer = GdiInterop.CreateCompatibleDC(hdc)
        hbmp = Bmp1.GetHbitmap()
        Dim hbitmapold As Integer = GdiInterop.SelectObject(copyDc, hbmp.ToInt32)
        GdiInterop.BitBlt(hdc, left, top, Width, Height, copyDc, 0, 0, RasterOp)
        ' Order matters here: the temporary bitmap is deselected and its DC deleted before
        ' DeleteObject frees the bitmap.
        GdiInterop.SelectObject(copyDc, hbitmapold)
        GdiInterop.DeleteDC(copyDc)
        GdiInterop.DeleteObject(hbmp.ToInt32)
    End Sub

    ''' <summary>
    ''' Centers bmp1 in rect with raster op &amp;H8800C6 (SRCAND). For example, rect 0 to 100 and a
    ''' 40-pixel bitmap give left 30. A wider bitmap gets a negative offset, and Int rounds down, so
    ''' a 25-wide bitmap in a 20-wide rect starts at -3.
    ''' </summary>
    Public Sub DrawBitmapInRect(hdc As Integer, bmp1 As System.Drawing.Bitmap, rect As GdiInterop.NativeRect)
        Dim savedRegion As Integer = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
        Dim hrgnClip As Integer
        ' savedRegion only serves as the buffer for GetClipRgn. On 0 or -1 it holds nothing to
        ' restore and is deleted at once, and on 1 it is kept until the restore below.
        ' SelectClipRgn keeps its own copy, so hrgnClip can be deleted right after selection.
        Dim clipResult As Integer = GdiInterop.GetClipRgn(hdc, savedRegion)
        Select Case clipResult
            Case -1 To 0
                hrgnClip = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
                GdiInterop.SelectClipRgn(hdc, hrgnClip)
                GdiInterop.DeleteObject(hrgnClip)
                GdiInterop.DeleteObject(savedRegion)
            Case 1
                hrgnClip = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
                GdiInterop.CombineRgn(hrgnClip, hrgnClip, savedRegion, 1)
                GdiInterop.SelectClipRgn(hdc, hrgnClip)
                GdiInterop.DeleteObject(hrgnClip)
        End Select

        DrawBitmapToDc(hdc, Int(rect.Left + (rect.Right - rect.Left - bmp1.Width) / 2), Int(rect.Top + (rect.Bottom - rect.Top - bmp1.Height) / 2), bmp1.Width, bmp1.Height, bmp1, &H8800C6)

        ' The clip is removed when the DC had none. Otherwise the saved region is reselected and
        ' then freed.
        Select Case clipResult
            Case -1 To 0
                GdiInterop.SelectClipRgn(hdc, 0)
            Case 1
                GdiInterop.SelectClipRgn(hdc, savedRegion)
                GdiInterop.DeleteObject(savedRegion)
        End Select
    End Sub

    ''' <summary>
    ''' No alpha blending happens here. It stretches the given source rectangle of Bmp1 onto the
    ''' destination with StretchBlt and the caller's raster operation.
    ''' </summary>
    Public Sub AlphaDrawBitmap(hdc As Integer, left As Long, top As Long, Width As Long, Height As Long, Bmp1 As System.Drawing.Bitmap, src As Long, src_top As Long, SrcWidth As Long, SrcHeight As Long, RasterOp As Long)
        Dim hbmp As IntPtr
        Dim copyDc As Integer = GdiInterop.CreateCompatibleDC(hdc)
        hbmp = Bmp1.GetHbitmap()
        Dim hbitmapold As Integer = GdiInterop.SelectObject(copyDc, hbmp.ToInt32)
        ' Mode 4 is HALFTONE, which averages source pixels when shrinking. The DC's previous mode
        ' is put back right after the copy.
        Dim oldMode As Integer = GdiInterop.SetStretchBltMode(hdc, 4)
        GdiInterop.StretchBlt(hdc, left, top, Width, Height, copyDc, src, src_top, SrcWidth, SrcHeight, RasterOp)
        GdiInterop.SetStretchBltMode(hdc, oldMode)
        GdiInterop.SelectObject(copyDc, hbitmapold)
        GdiInterop.DeleteDC(copyDc)
        GdiInterop.DeleteObject(hbmp.ToInt32)
    End Sub

    ''' <summary>
    ''' Converts the bitmap's pixels to gray using the weights 0.299, 0.587 and 0.114, then
    ''' stretches the result onto hdc. The pixels are read through GetDIBits into a pinned managed
    ''' array. The handle is freed on both paths before any further drawing. If GetDIBits returns 0,
    ''' the bitmap is drawn unchanged.
    ''' </summary>
    Public Sub DrawGrayscaleBitmap(hdc As Integer, left As Long, top As Long, Width As Long, Height As Long, Bmp1 As System.Drawing.Bitmap, src As Long, src_top As Long, SrcWidth As Long, SrcHeight As Long, RasterOp As Long)
        Dim pixels(,,) As Byte
        Dim bi As GdiInterop.BitmapInfoHolder
        Dim pinned As System.Runtime.InteropServices.GCHandle
        Dim cy As Integer
        Dim hbmp As IntPtr
        Dim hdcDIB As Integer = GdiInterop.CreateCompatibleDC(hdc)
        hbmp = Bmp1.GetHbitmap()
        Dim hbitmapold As Integer = GdiInterop.SelectObject(hdcDIB, CInt(hbmp))
        Dim j, lineCount, i, gray, oldMode As Integer
        Dim cx As Integer = Bmp1.Width
        cy = Bmp1.Height
        ReDim pixels(cy, cx, 3)

        ' A 32-bit BI_RGB header (compression 0) with positive height asks for bottom-up rows of
        ' four bytes per pixel in blue, green, red order. That is why index 2 is weighted as red
        ' and index 0 as blue below.
        bi.bmiHeader.biBitCount = 32
        bi.bmiHeader.biCompression = 0
        bi.bmiHeader.biPlanes = 1
        bi.bmiHeader.biSize = Len(bi.bmiHeader)
        bi.bmiHeader.biWidth = cx
        bi.bmiHeader.biHeight = cy
        ' Pinning stops the garbage collector from moving pixels while GDI writes and reads it
        ' through the raw address.
        pinned = System.Runtime.InteropServices.GCHandle.Alloc(pixels, System.Runtime.InteropServices.GCHandleType.Pinned)
        lineCount = GdiInterop.GetDIBits(hdcDIB, hbmp, 0, cy, pinned.AddrOfPinnedObject, bi, 0)
        If lineCount > 0 Then
            For j = 0 To cx
                For i = 0 To cy
                    ' Example: red 200, green 100 and blue 50 give 59.8 + 58.7 + 5.7 = 124.2,
                    ' which is stored as 124 in all three channels.
                    gray = pixels(i, j, 2) * 0.299 + pixels(i, j, 1) * 0.587 + pixels(i, j, 0) * 0.114
                    pixels(i, j, 2) = gray
                    pixels(i, j, 1) = gray
                    pixels(i, j, 0) = gray
                Next i
            Next j

            ' The gray pixels go back into the GDI copy selected in hdcDIB, not into Bmp1, so the
            ' caller's Bitmap object is untouched.
            GdiInterop.SetDIBitsToDevice(hdcDIB, 0, 0, cx, cy, 0, 0, 0, cy, pinned.AddrOfPinnedObject, bi, 0)
        End If
        pinned.Free()
        ' Stretching reads from hdcDIB, so it shows the gray copy. The halftone mode and cleanup
        ' order match AlphaDrawBitmap.
        oldMode = GdiInterop.SetStretchBltMode(hdc, 4)
        GdiInterop.StretchBlt(hdc, left, top, Width, Height, hdcDIB, src, src_top, SrcWidth, SrcHeight, RasterOp)
        GdiInterop.SetStretchBltMode(hdc, oldMode)
        GdiInterop.SelectObject(hdcDIB, hbitmapold)
        GdiInterop.DeleteDC(hdcDIB)
        GdiInterop.DeleteObject(hbmp.ToInt32)
    End Sub

    ''' <summary>
    ''' Passes the same arguments to the wide-character variant on Win32NT and to the ANSI variant
    ''' otherwise.
    ''' </summary>
    Public Function DrawTextAuto(height As Integer, width As Integer, escapement As Integer, orientation As Integer, weight As Integer, italic As Integer, underline As Integer, strikeOut As Integer, charSet As Integer, outPrecision As Integer, clipPrecision As Integer, quality As Integer, pitchAndFamily As Integer, faceName As String) As Integer
        If IsWindowsPlatform Then Return GdiInterop.DrawTextAutoW(height, width, escapement, orientation, weight, italic, underline, strikeOut, charSet, outPrecision, clipPrecision, quality, pitchAndFamily, faceName)
        Return GdiInterop.DrawTextAutoA(height, width, escapement, orientation, weight, italic, underline, strikeOut, charSet, outPrecision, clipPrecision, quality, pitchAndFamily, faceName)
    End Function

    ''' <summary>
    ''' Count is ignored, and -1 is passed so DrawText takes the whole string. It returns DrawText's
    ''' text height, or 0 for a Nothing string. With format bit 1024 (DT_CALCRECT), nothing is
    ''' painted and rect is adjusted to the text's extent.
    ''' </summary>
    Public Function CalculateTextRect(hdc As Integer, Text As String, Count As Integer, ByRef rect As GdiInterop.NativeRect, format As Integer) As Integer
        If Text Is Nothing Then Return 0

        ' A nonzero alignment is reset to 0, which is left and top. The change stays on the DC
        ' after return.
        If GdiInterop.GetTextAlign(hdc) <> 0 Then GdiInterop.SetTextAlign(hdc, 0)

        If IsWindowsPlatform Then Return GdiInterop.DrawTextW(hdc, Text, -1, rect, format)
        Return GdiInterop.DrawTextA(hdc, Text, -1, rect, format)
    End Function

    ''' <summary>
    ''' Without bit 16 (DT_WORDBREAK), the text goes straight to DrawText in rect, unclipped. With
    ''' it, the vertical position is computed here, because DrawText honours bit 4 (DT_VCENTER) and
    ''' bit 8 (DT_BOTTOM) only for single-line text, and the output is clipped to rect.
    ''' </summary>
    Public Sub DrawAlignedText(hdc As Integer, Text As String, ByRef rect As GdiInterop.NativeRect, format As Integer)
        Dim savedRegion, clipResult As Integer
        Dim measureRect, textRect As GdiInterop.NativeRect

        ' Empty or Nothing text returns before any GDI state is touched, since Len of Nothing is
        ' 0.
        If Len(Text) = 0 Then Exit Sub

        GdiInterop.SetRect(textRect, rect.Left, rect.Top, rect.Right, rect.Bottom)

        If (format And 16) Then
            GdiInterop.SetRect(measureRect, rect.Left, rect.Top, rect.Right, rect.Bottom)
            Dim hrgnClip As Integer
            ' Measures on a copy with DT_CALCRECT, so textRect keeps its size and textHeight is
            ' the wrapped block's height.
            Dim textHeight As Integer = CalculateTextRect(hdc, Text, -1, measureRect, format Or 1024)
            If (format And 0) Then
                textRect.Bottom = textRect.Top + textHeight
            ElseIf (format And 4) Then
                ' Example: rect top 0, bottom 100 and textHeight 40 give top 30 and bottom 70.
                textRect.Top = textRect.Top + (textRect.Bottom - textRect.Top - textHeight) / 2
                textRect.Bottom = textRect.Top + textHeight
            ElseIf (format And 8) Then
                ' Bottom alignment keeps the bottom edge and moves the top up by the text height.
                textRect.Top = textRect.Bottom - textHeight
            End If

            ' Every branch then adds textHeight to the bottom, so 70 becomes 110 and the drawing
            ' box reaches past rect. The clip region chosen below limits painted pixels to rect.
            textRect.Bottom = textRect.Bottom + textHeight
            savedRegion = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
            clipResult = GdiInterop.GetClipRgn(hdc, savedRegion)
            ' GetClipRgn returns 1 when the DC already had a clip region, which is then copied
            ' into savedRegion. It returns 0 when there was none and -1 on error. With an existing clip,
            ' the new clip is the intersection (mode 1), and savedRegion is reselected afterwards to
            ' restore it. Without one, the clip is simply removed afterwards.
            Select Case clipResult
                Case -1 To 0
                    hrgnClip = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
                    GdiInterop.SelectClipRgn(hdc, hrgnClip)
                    GdiInterop.DeleteObject(hrgnClip)
                    GdiInterop.DeleteObject(savedRegion)
                Case 1
                    hrgnClip = GdiInterop.CreateRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom)
                    GdiInterop.CombineRgn(hrgnClip, hrgnClip, savedRegion, 1)
                    GdiInterop.SelectClipRgn(hdc, hrgnClip)
                    GdiInterop.DeleteObject(hrgnClip)
            End Select
        End If

        ' format is passed unchanged. For wrapped text, textRect already carries the vertical
        ' position.
        CalculateTextRect(hdc, Text, -1, textRect, format)

        ' clipResult and savedRegion are set only when bit 16 is on, so the restore must test the
        ' same bit.
        If (format And 16) Then
            Select Case clipResult
                Case -1 To 0
                    GdiInterop.SelectClipRgn(hdc, 0)
                Case 1
                    GdiInterop.SelectClipRgn(hdc, savedRegion)
                    GdiInterop.DeleteObject(savedRegion)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Draws Text reading bottom to top with GDI+. After moving the origin to the bottom-left
    ''' corner and rotating by 270 degrees, the x axis points up and the y axis right. The layout
    ''' box is therefore as long as rect is high and as deep as rect is wide. An empty or inverted
    ''' rect draws nothing.
    ''' </summary>
    Public Sub DrawVerticalText(g As Graphics, TextFont As Font, TextColor As Color, Text As String, rect As GdiInterop.NativeRect, format As Integer)
        Dim textBrush As Brush
        Dim offset As Integer
        Dim sf As New StringFormat

        If rect.Right <= rect.Left Or rect.Bottom <= rect.Top Then Exit Sub

        ' A color whose ARGB value is 0, such as Color.Empty or transparent black, is drawn as
        ' opaque black.
        If TextColor.ToArgb = 0 Then
            textBrush = New SolidBrush(Color.Black)
        Else
            textBrush = New SolidBrush(TextColor)
        End If

        If (format And 16) = 0 Then sf.FormatFlags = StringFormatFlags.NoWrap

        ' The vertical flags now choose the position along the rotated line. Bit 4 centers the
        ' text. Bit 8 (bottom) maps to Near, the lower end after rotation, and no bit maps to Far,
        ' the upper end.
        If (format And 4) Then
            sf.Alignment = StringAlignment.Center
        ElseIf (format And 8) Then
            sf.Alignment = StringAlignment.Near
        Else
            sf.Alignment = StringAlignment.Far
        End If

        Dim textSize As SizeF
        g.SetClip(New Rectangle(rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top))
        g.TranslateTransform(rect.Left, rect.Bottom)
        g.RotateTransform(270)
        ' Measuring with the rect height as the width makes textSize.Height the block's depth
        ' across rect, which drives the offset below.
        textSize = g.MeasureString(Text, TextFont, rect.Bottom - rect.Top, sf)

        ' The horizontal flags become an offset along the rotated y axis. For example, a rect 50
        ' wide and text 14 high give 18 for bit 1 (center) and 36 for bit 2 (right).
        If (format And 1) Then
            offset = (rect.Right - rect.Left - textSize.Height) / 2
        ElseIf (format And 2) Then
            offset = rect.Right - rect.Left - textSize.Height
        Else
            offset = 0
        End If

        g.DrawString(Text, TextFont, textBrush, New Rectangle(0, offset, rect.Bottom - rect.Top, rect.Right - rect.Left), sf)
        ' The transform is reset to identity and the clip removed, not restored, so any transform
        ' or clip g had before this call is gone.
        g.ResetTransform()
        g.ResetClip()
        textBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Splits a Win32 color, with red in the low byte and blue in bits 16 to 23, and divides each
    ''' channel by Factor, so a Factor above 1 darkens. Example: &amp;H204080 is red 128, green 64,
    ''' blue 32, and Factor 2 gives &amp;H102040.
    ''' </summary>
    Public Function ScaleColorBrightness(Color As Integer, Factor As Single) As Integer
        Dim newcolor As Integer
        Dim nRed As Integer, nGreen As Integer, nBlue As Integer
        nRed = (Color And &HFF)
        nGreen = (Color And &HFF00&) \ &H100&
        nBlue = (Color And &HFF0000) \ &H10000
        newcolor = RGB(nRed / Factor, nGreen / Factor, nBlue / Factor)
        Return newcolor
    End Function

    ''' <summary>
    ''' The result is rounded to Integer with banker's rounding, so 10 * 120 / 96 = 12.5 gives 12,
    ''' while 11 * 120 / 96 = 13.75 gives 14.
    ''' </summary>
    Public Function ScaleToDpi(Pixel As Single, multiplier As Single, divisor As Single) As Integer
        Return Pixel * multiplier / divisor
    End Function

    ''' <summary>
    ''' MulDiv computes value * 12 / pixelsPerInch with a 64-bit intermediate and rounding. It returns
    ''' -1 when pixelsPerInch is 0 or the result overflows.
    ''' </summary>
    Public Function MulDivValue(value As Integer, pixelsPerInch As Integer) As Integer
        Return GdiInterop.MulDiv(value, 12, pixelsPerInch)
    End Function

    ''' <summary>
    ''' Calls SetTextJustification with 0 extra space and value as the break count, which clears any
    ''' justification on the DC. The GDI result is discarded and 0 is always returned.
    ''' </summary>
    Public Function ApplyDcSetting(handle As Integer, value As Integer) As Integer
        GdiInterop.SetTextJustification(handle, 0, value)
        Return 0
    End Function

    ''' <summary>
    ''' Creates a uniquely named empty file in the temporary folder and returns its full path, or an
    ''' empty string on failure. With uUnique 0, GetTempFileName both picks the name and creates the
    ''' file, using at most three characters of extn as the prefix. An empty extn falls back to CEL.
    ''' </summary>
    Public Function GetRegistrationCode(Optional extn As String = "CEL") As String
        Dim lRetval As Integer
        Dim lpFile As String
        Dim file As String = Space(260)
        ' GetTempPath fills the space-padded buffer and returns the path length, which Left uses
        ' to drop the padding.
        lRetval = GdiInterop.GetTempPath(260, file)
        file = Left(file, lRetval)
        lpFile = Space(260)
        If Len(extn) = 0 Then
            extn = "CEL"
        End If
        lRetval = GdiInterop.GetTempFileName(file, extn, 0, lpFile)
        If Not lRetval = 0 Then
            ' The API writes a null-terminated name, so everything from the first null character
            ' on is dropped.
            lpFile = Left(lpFile, InStr(lpFile, vbNullChar, CompareMethod.Binary) - 1)
            Return lpFile
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns 0 to accept keyChar, 2 when a digit-count limit would be exceeded, and 1 for any
    ''' other rejection. strtemp is the text with the current selection removed. Example: "1234"
    ''' with SelectionStart 1 and SelectionLength 2 gives "14". DecimalSeparator must already be set
    ''' by InitializeResources.
    ''' </summary>
    Public Function ValidateNumericKeyPress(ntextBox As System.Windows.Forms.TextBox, keyChar As Char, IntLen As Integer, DecLen As Integer) As Integer
        ' Control characters such as Backspace are always accepted.
        If Char.IsControl(keyChar) Then Return 0

        Dim nReturn As Integer
        Dim ndec As Integer
        Dim strtemp As String
        If Char.IsDigit(keyChar) Then
            ' The total length must stay below the set number of digits.
            strtemp = Left(ntextBox.Text, ntextBox.SelectionStart) + Mid(ntextBox.Text, ntextBox.SelectionStart + ntextBox.SelectionLength + 1)
            ' Example with IntLen 5: typing into "1234" leaves strtemp at 4 characters and is
            ' accepted, while "12345" gives 5 and returns 2. Signs and separators count toward the
            ' length.
            If strtemp.Length >= IntLen Then Return 2

            ' A digit may not be placed in front of an existing leading sign.
            If ntextBox.SelectionStart = 0 And strtemp.Length > 0 Then If Left(strtemp, 1) = "-" Or Left(strtemp, 1) = "+" Then Return 1
            ndec = strtemp.IndexOf(DecimalSeparator)
            If ndec <> -1 Then
                If ntextBox.SelectionStart > ndec Then
                    ' Only digits typed right of the separator count against DecLen. Example: with
                    ' DecLen 2, strtemp "1.25" and the caret at 4, Mid from position 3 is "25", so
                    ' 2 is returned.
                    If Mid(strtemp, ndec + 2).Length >= DecLen Then Return 2
                End If
            End If
        ElseIf ((keyChar = "+") Or (keyChar = "-")) Then
            ' A plus or minus sign is allowed only once and only at the beginning.
            strtemp = Left(ntextBox.Text, ntextBox.SelectionStart) + Mid(ntextBox.Text, ntextBox.SelectionStart + ntextBox.SelectionLength + 1)
            ' Any existing sign outside the selection blocks another one, and a sign typed
            ' anywhere but position 0 is rejected.
            If strtemp.IndexOf("-") <> -1 Then Return 1
            If strtemp.IndexOf("+") <> -1 Then Return 1

            If ntextBox.SelectionStart <> 0 Then Return 1
            If strtemp.Length >= IntLen Then Return 1
        ElseIf keyChar = DecimalSeparator Then
            If DecLen = 0 Then Return 1 ' No decimal part is allowed.

            ' The decimal point may appear only once, and the digits after it
            ' must not exceed the set number of decimals.
            strtemp = Left(ntextBox.Text, ntextBox.SelectionStart) + Mid(ntextBox.Text, ntextBox.SelectionStart + ntextBox.SelectionLength + 1)

            If strtemp.IndexOf(DecimalSeparator) <> -1 Then Return 1
            ' At most DecLen characters may follow the selection end. Example: in "12345" with
            ' DecLen 2, the caret at 2 gives 2 < 3 and is rejected. The caret at 3 is accepted and
            ' leads to "123.45".
            If ntextBox.SelectionStart + ntextBox.SelectionLength < ntextBox.TextLength - DecLen Then Return 1
            If ntextBox.SelectionStart = 0 Then If Left(strtemp, 1) = "+" Or Left(strtemp, 1) = "-" Then Return 1

            ' Appending the separator at the end allows strtemp up to IntLen - 2 characters, and
            ' inserting it earlier allows up to IntLen - 1. With IntLen 5, that is 3 and 4.
            If ntextBox.SelectionStart + ntextBox.SelectionLength = ntextBox.TextLength Then
                If strtemp.Length > IntLen - 2 Then Return 2
            Else
                If strtemp.Length > IntLen - 1 Then Return 2
            End If
        Else
            Return 1
        End If
        ' nReturn is never assigned, so every path that reaches here returns 0, which means
        ' accept.
        Return nReturn
    End Function

    ''' <summary>
    ''' Writes the bitmap currently selected into hdc as raw 24-bit rows, top row first, and
    ''' compresses them with Deflate. For 100 x 50 pixels the buffer is 100*50*3 = 15000 bytes
    ''' before compression. It returns False, leaving Data unchanged, when no bitmap is selected or
    ''' GetDIBits fails.
    ''' </summary>
    Public Function CompressBitmapToDeflate(hdc As Integer, Width As Integer, Height As Integer, ByRef Data() As Byte) As Boolean

        Dim bminfo As GdiInterop.BitmapInfoHeader
        Dim imagedib() As Byte
        Dim pixelData() As Byte
        Dim compressor As System.IO.Compression.DeflateStream
        Dim pinned As System.Runtime.InteropServices.GCHandle
        ' Object type 7 is OBJ_BITMAP, the bitmap currently selected into the DC.
        Dim hBitmap As Integer = GdiInterop.GetCurrentObject(hdc, 7)
        If hBitmap = 0 Then Return False

        bminfo.biSize = Len(bminfo)
        bminfo.biWidth = Width
        bminfo.biHeight = Height
        bminfo.biBitCount = 32
        bminfo.biPlanes = 1
        ' At 32 bits per pixel every row is exactly Width * 4 bytes with no padding, which the
        ' index arithmetic below relies on. biCompression stays 0 (BI_RGB) from the zeroed
        ' structure.
        bminfo.biSizeImage = bminfo.biWidth * bminfo.biHeight * 4
        ReDim imagedib(bminfo.biSizeImage - 1)
        pinned = System.Runtime.InteropServices.GCHandle.Alloc(imagedib, System.Runtime.InteropServices.GCHandleType.Pinned)
        If GdiInterop.GetDIBitsHeader(hdc, hBitmap, 0, bminfo.biHeight, pinned.AddrOfPinnedObject(), bminfo, 0) = 0 Then
            pinned.Free()
            imagedib = Nothing
            Return False
        End If
        pinned.Free()

        ReDim pixelData(bminfo.biWidth * bminfo.biHeight * 3 - 1)
        Dim dibfrom, dibfind As Integer
        Dim buffer As System.IO.MemoryStream
        Dim counter As Integer
        Dim ny As Integer
        Dim nx As Integer
        ' Rows arrive bottom-up, so walking ny from Height - 1 down to 0 emits the top row first.
        For ny = Height - 1 To 0 Step -1
            dibfrom = ny * Width * 4
            For nx = 0 To Width - 1
                ' Each stored pixel is blue, green, red, unused. Reading offsets 2 down to 0
                ' writes red, green, blue and skips the fourth byte, so stored 10, 20, 30, 0
                ' becomes 30, 20, 10.
                For dibfind = dibfrom + 2 To dibfrom Step -1
                    pixelData(counter) = imagedib(dibfind)
                    counter = counter + 1
                Next
                dibfrom = dibfrom + 4
            Next
        Next
        imagedib = Nothing
        buffer = New System.IO.MemoryStream
        ' leaveOpen is True so buffer can still be read after compressor is closed. compressor must be closed before
        ' ToArray, or the final compressed block is missing.
        compressor = New System.IO.Compression.DeflateStream(buffer, System.IO.Compression.CompressionMode.Compress, True)
        compressor.Write(pixelData, 0, pixelData.Length)
        compressor.Close()
        compressor.Dispose()

        pixelData = Nothing
        ' The result is a raw Deflate stream with no zlib header or checksum, as DeflateStream
        ' writes it.
        Data = buffer.ToArray()
        buffer.Close()
        buffer.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Unlike the If operator, the caller evaluates both values before the call, so side effects or
    ''' exceptions in either happen whatever Condition is. The other Pick functions behave the same.
    ''' </summary>
    Public Function PickInt(Condition As Boolean, Val1 As Integer, Val2 As Integer) As Integer
        If Condition = True Then Return Val1 Else Return Val2
    End Function

    Public Function PickString(Condition As Boolean, String1 As String, String2 As String) As String
        If Condition = True Then Return String1 Else Return String2
    End Function

    ''' <summary>
    ''' Arguments are converted to Byte at the call, so a value outside 0 to 255 fails there, before
    ''' Condition is looked at.
    ''' </summary>
    Public Function PickByte(Condition As Boolean, Val1 As Byte, Val2 As Byte) As Byte
        If Condition = True Then Return Val1 Else Return Val2
    End Function

    Public Function PickDouble(Condition As Boolean, Val1 As Double, Val2 As Double) As Double
        If Condition = True Then Return Val1 Else Return Val2
    End Function

    Public Function PickBool(Condition As Boolean, b1 As Boolean, b2 As Boolean) As Boolean
        If Condition = True Then Return b1 Else Return b2
    End Function

    ''' <summary>
    ''' XORs every byte with &amp;HF7, the same operation that masks it, then reads the result as
    ''' UTF-16 little-endian when UseUnicode is set and as ASCII otherwise. ASCIIEncoding turns any
    ''' byte above 127 into a question mark. The output array takes data's upper bound, so input
    ''' must start at index 0.
    ''' </summary>
    Private Function DecodeBytes(data() As Byte, UseUnicode As Boolean) As String
        Dim bytDecoded(UBound(data)) As Byte
        Dim i As Integer
        For i = LBound(data) To UBound(data)
            bytDecoded(i) = data(i) Xor &HF7
        Next
        If UseUnicode Then
            Dim unicodeEncoding As New System.Text.UnicodeEncoding
            Return unicodeEncoding.GetString(bytDecoded)
        Else
            Dim asciiEncoding As New System.Text.ASCIIEncoding
            Return asciiEncoding.GetString(bytDecoded)
        End If
    End Function

End Module
End Namespace
