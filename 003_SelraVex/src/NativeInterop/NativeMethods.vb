' Declares the native Windows entry points and marshalled structures that the rest of the program
' calls for GDI drawing, text measurement, clipboard transfer, memory allocation, window and theme
' handling and IME control, along with a flat set of integer constants passed to them. Nothing
' here holds state, and each import is bound to its DLL when it is first called. Callers own the
' handles these functions return and must pair each with its release call: GetDC with ReleaseDC,
' CreateCompatibleDC with DeleteDC, created GDI objects with DeleteObject, GlobalLock with
' GlobalUnlock, and HeapCreate with HeapDestroy.
Imports System.Runtime.InteropServices

Namespace NativeInterop

''' <summary>
''' The attribute skips the runtime's per-call check for unmanaged-code permission, so any code that
''' can reach this Friend module calls straight into native code without that demand.
''' </summary>
<System.Security.SuppressUnmanagedCodeSecurity()> _
Friend Module NativeMethods
    ''' <summary>
    ''' Four 32-bit edges in Left, Top, Right, Bottom order, 16 bytes with sequential layout; native
    ''' code reads the fields by offset, so their order must not change. Width is Right minus Left,
    ''' so edges at 10 and 30 give a width of 20.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' X then Y, 8 bytes; CreatePolygonRgn reads an array of these and MoveToEx writes the previous
    ''' pen position into one.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Point2
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' The header is followed immediately by one three-byte colour entry; with 4-byte alignment
    ''' from the header's integers, 40 + 3 bytes pad to 44.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BitmapInfo
        Public Header As BitmapInfoHeader
        Public Colors As RgbColor
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BitmapInfoHeader
        Public Size As Integer
        Public Width As Integer
        ''' <summary>
        ''' For a DIB, a positive Height means rows are stored bottom-up and a negative one means
        ''' top-down.
        ''' </summary>
        Public Height As Integer
        Public Planes As Short
        Public BitCount As Short
        Public Compression As Integer
        Public SizeImage As Integer
        Public XPelsPerMeter As Integer
        Public YPelsPerMeter As Integer
        Public ClrUsed As Integer
        Public ClrImportant As Integer
    End Structure

    ''' <summary>
    ''' Blue comes first, then green, then red, the byte order GDI uses for DIB colour entries;
    ''' there is no fourth reserved byte.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RgbColor
        Public Blue As Byte
        Public Green As Byte
        Public Red As Byte
    End Structure

    ''' <summary>
    ''' Filled by GetObjectA: four Integers, two Shorts and a final Integer make 24 bytes, which is
    ''' the size to pass to GetObjectA when this structure is the target.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BitmapObject
        ''' <summary>
        ''' The brackets let the keyword Type serve as a field name.
        ''' </summary>
        Public [Type] As Integer
        Public Width As Integer
        Public Height As Integer
        Public WidthBytes As Integer
        Public Planes As Short
        Public BitsPerPixel As Short
        Public Bits As Integer
    End Structure

    ''' <summary>
    ''' Passed by reference to ImmSetCompositionWindow: Style, then a nested Point2 and Rect laid
    ''' inline, 4 + 8 + 16 = 28 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure CompositionForm
        Public Style As Integer
        Public CurrentPos As Point2
        Public Area As Rect
    End Structure

    ''' <summary>
    ''' Receives the width and height measured by GetTextExtentPoint32A, 8 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Size2
        Public Width As Integer
        Public Height As Integer
    End Structure

    ''' <summary>
    ''' The border values are distinct single bits (1, 2, 4, 8, &amp;H10, &amp;H20, &amp;H400,
    ''' &amp;H800), so they can be combined with Or without colliding; BorderLeft Or BorderTop Or
    ''' BorderRight Or BorderBottom gives &amp;HF, the same value as Fifteen.
    ''' </summary>
    Public Const BorderBottom As Integer = &H8
    Public Const BorderLeft As Integer = &H1
    Public Const NoFlags As Integer = &H0
    Public Const BorderTop As Integer = &H2
    Public Const BorderMonoFlag As Integer = &H20
    Public Const ZeroStyle As Integer = &H0
    Public Const BorderRight As Integer = &H4
    Public Const BorderMiddle As Integer = &H800
    Public Const BorderSoftFlag As Integer = &H400
    Public Const BorderDiagonalFlag As Integer = &H10
    Public Const MonoBitFlag As Integer = &H8000
    ''' <summary>
    ''' Names in the BitN form give the decimal value of one set bit: &amp;H10000 is 65536 and
    ''' &amp;H40000 is 262144, so these can also be Or'ed together without overlap.
    ''' </summary>
    Public Const Bit65536 As Integer = &H10000
    Public Const Bit262144 As Integer = &H40000
    Public Const Bit8192 As Integer = &H2000
    ''' <summary>
    ''' Many names repeat one value. Two, TwoAlt, TwoB, TwoC, TwoD, TwoE and TwoF are all 2, and the
    ''' One, Three, Four, Five, Eight and Zero groups work the same way. Changing one copy leaves
    ''' its twins unchanged.
    ''' </summary>
    Public Const Two As Integer = &H2
    Public Const One As Integer = &H1
    Public Const Four As Integer = &H4
    Public Const Eight As Integer = &H8
    Public Const Fifteen As Integer = 15
    Public Const Twelve As Integer = &HC
    Public Const Three As Integer = &H3
    Public Const FourAlt As Integer = &H4
    Public Const OneAlt As Integer = &H1
    Public Const EightAlt As Integer = &H8
    Public Const TwoAlt As Integer = &H2
    Public Const Ten As Integer = &HA
    Public Const Five As Integer = &H5
    Public Const NegativeTwenty As Integer = -20
    Public Const EightB As Integer = 8
    Public Const Bit128 As Integer = &H80
    Public Const Bit131072 As Integer = &H20000
    Public Const NegativeTwentySix As Integer = -26
    Public Const NegativeOne As Integer = -1
    Public Const TwoB As Integer = 2
    Public Const OneB As Integer = 1
    Public Const OneC As Integer = 1
    Public Const ZeroA As Integer = 0
    Public Const ZeroB As Integer = 0
    Public Const ZeroC As Integer = 0
    Public Const FourB As Integer = 4
    Public Const ThreeB As Integer = 3
    Public Const ZeroD As Integer = 0
    Public Const Fortyeight As Integer = &H30
    Public Const Four00 As Integer = 400
    Public Const Seven00 As Integer = 700
    Public Const Six As Integer = &H6
    Public Const FourC As Integer = &H4
    ''' <summary>
    ''' The hex literals and their names agree here: &amp;H30 is 48, &amp;H58 is 88 and &amp;H5A is
    ''' 90.
    ''' </summary>
    Public Const Eighty8 As Integer = &H58
    Public Const Ninety As Integer = &H5A
    Public Const ThreeC As Integer = &H3
    Public Const TwoC As Integer = &H2
    ''' <summary>
    ''' The names spell the decimal form of each hex value: &amp;H8800C6 is 8913094 and &amp;HCC0020
    ''' is 13369376. Both fit in a positive Integer because the top byte is below &amp;H80.
    ''' </summary>
    Public Const Value8913094 As Integer = &H8800C6
    Public Const Value13369376 As Integer = &HCC0020
    Public Const OneD As Integer = &H1
    Public Const ThreeD As Integer = &H3
    Public Const Seven As Integer = &H7
    Public Const FiveB As Integer = &H5
    Public Const TwoD As Integer = &H2
    Public Const SixtyFour As Integer = &H40
    Public Const SixtySix As Integer = &H42
    Public Const EightD As Integer = &H8
    Public Const FourD As Integer = &H4
    Public Const OneE As Integer = &H1
    Public Const TwoE As Integer = &H2
    Public Const ThreeE As Integer = &H3
    Public Const FourE As Integer = &H4
    Public Const FiveC As Integer = &H5
    Public Const OneF As Integer = &H1
    Public Const Thirteen As Integer = &HD
    Public Const TwoF As Integer = &H2
    ''' <summary>
    ''' &amp;H40000000 is 2 to the 30th, 1073741824, the highest single bit that still gives a
    ''' positive Integer.
    ''' </summary>
    Public Const Bit1073741824 As Integer = &H40000000
    ''' <summary>
    ''' These decimal values share set bits, so they are not flags. Or'ing two of them cannot be
    ''' split back apart: 393 Or 394 gives 395, which is another constant in the list.
    ''' </summary>
    Public Const Value384 As Integer = 384
    Public Const Value410 As Integer = 410
    Public Const Value409 As Integer = 409
    Public Const Value395 As Integer = 395
    Public Const Value394 As Integer = 394
    Public Const Value393 As Integer = 393
    Public Const Value407 As Integer = 407
    Public Const Value186 As Integer = 186
    Public Const Value187 As Integer = 187
    Public Const Value256 As Integer = 256
    Public Const Twenty As Integer = 20
    ''' <summary>
    ''' ExactSpelling stops the runtime from probing name variants, and CharSet.Ansi converts
    ''' pszFaceName to the current ANSI code page. SetLastError lets Marshal.GetLastWin32Error read
    ''' the failure code after a zero return. The font handle comes back as an Integer and must go
    ''' to DeleteObject once no device context still has it selected.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateFontA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function CreateFontA(ByVal cHeight As Integer, ByVal cWidth As Integer, ByVal cEscapement As Integer, ByVal cOrientation As Integer, ByVal cWeight As Integer, ByVal bItalic As Integer, ByVal bUnderline As Integer, ByVal bStrikeOut As Integer, ByVal iCharSet As Integer, ByVal iOutPrecision As Integer, ByVal iClipPrecision As Integer, ByVal iQuality As Integer, ByVal iPitchAndFamily As Integer, ByVal pszFaceName As String) As Integer
    End Function
    ''' <summary>
    ''' Same parameters as CreateFontA, but the face name is passed as UTF-16, so names outside the
    ''' ANSI code page survive.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateFontW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function CreateFontW(ByVal cHeight As Integer, ByVal cWidth As Integer, ByVal cEscapement As Integer, ByVal cOrientation As Integer, ByVal cWeight As Integer, ByVal bItalic As Integer, ByVal bUnderline As Integer, ByVal bStrikeOut As Integer, ByVal iCharSet As Integer, ByVal iOutPrecision As Integer, ByVal iClipPrecision As Integer, ByVal iQuality As Integer, ByVal iPitchAndFamily As Integer, ByVal pszFaceName As String) As Integer
    End Function
    ''' <summary>
    ''' lprc is ByRef because DrawText reads the bounding box and, with some format flags, writes a
    ''' computed rectangle back. A cchText of -1 makes DrawText measure up to the string terminator.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="DrawTextA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function DrawTextA(ByVal hdc As IntPtr, ByVal lpchText As String, ByVal cchText As Integer, ByRef lprc As Rect, ByVal format As Integer) As Integer
    End Function
    ''' <summary>
    ''' Unicode twin of DrawTextA, taking the same rectangle and format arguments.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="DrawTextW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Public Function DrawTextW(ByVal hdc As IntPtr, ByVal lpchText As String, ByVal cchText As Integer, ByRef lprc As Rect, ByVal format As Integer) As Integer
    End Function
    ''' <summary>
    ''' Returns the length of the string after conversion to ANSI, counted in bytes, which can
    ''' exceed String.Length when the code page uses double-byte characters.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="lstrlenA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function lstrlenA(ByVal lpString As String) As Integer
    End Function
    ''' <summary>
    ''' A Declare without a charset modifier marshals strings as ANSI. These Declare statements type
    ''' handles and device contexts as Integer, while the DllImport functions above take IntPtr for
    ''' hdc, so values passed between the two groups need converting.
    ''' </summary>
    Declare Function Arc Lib "gdi32" Alias "Arc" (ByVal hdc As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer, ByVal x4 As Integer, ByVal y4 As Integer) As Boolean
    ''' <summary>
    ''' Copies a cx by cy block from hdcSrc at (x1, y1) to hdc at (x, y) using the raster operation
    ''' in rop; StretchBlt below is the scaling form.
    ''' </summary>
    Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal hdcSrc As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal rop As Integer) As Boolean
    ''' <summary>
    ''' Clipboard calls follow a fixed order: OpenClipboard, then EmptyClipboard before any
    ''' SetClipboardData, then CloseClipboard. While the clipboard is open, other windows cannot
    ''' change it.
    ''' </summary>
    Declare Function CloseClipboard Lib "user32" Alias "CloseClipboard" () As Boolean
    ''' <summary>
    ''' Writes the combination of two regions into hrgnDst, which must already exist, for example a
    ''' region from CreateRectRgn; iMode chooses the combining operation.
    ''' </summary>
    Declare Function CombineRgn Lib "gdi32" Alias "CombineRgn" (ByVal hrgnDst As Integer, ByVal hrgnSrc1 As Integer, ByVal hrgnSrc2 As Integer, ByVal iMode As Integer) As Integer
    Declare Function CreateCompatibleBitmap Lib "gdi32" Alias "CreateCompatibleBitmap" (ByVal hdc As Integer, ByVal cx As Integer, ByVal cy As Integer) As Integer
    Declare Function CreateCompatibleDC Lib "gdi32" Alias "CreateCompatibleDC" (ByVal hdc As Integer) As Integer
    Declare Function CreatePen Lib "gdi32" Alias "CreatePen" (ByVal iStyle As Integer, ByVal cWidth As Integer, ByVal color As Integer) As Integer
    ''' <summary>
    ''' cPoint must not exceed the length of the Point2 array; iMode is the polygon fill mode.
    ''' </summary>
    Declare Function CreatePolygonRgn Lib "gdi32" Alias "CreatePolygonRgn" (ByVal pptl As Point2(), ByVal cPoint As Integer, ByVal iMode As Integer) As Integer
    Declare Function CreateRectRgn Lib "gdi32" Alias "CreateRectRgn" (ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    Declare Function CreateSolidBrush Lib "gdi32" Alias "CreateSolidBrush" (ByVal color As Integer) As Integer
    Declare Function DeleteDC Lib "gdi32" Alias "DeleteDC" (ByVal hdc As Integer) As Boolean
    ''' <summary>
    ''' Fails on an object that is still selected into a device context, so the handle returned by
    ''' SelectObject has to be selected back first.
    ''' </summary>
    Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal ho As Integer) As Boolean
    Declare Function DrawEdge Lib "user32" Alias "DrawEdge" (ByVal hdc As Integer, ByRef qrc As Rect, ByVal edge As Integer, ByVal grfFlags As Integer) As Boolean
    Declare Function DrawFocusRect Lib "user32" Alias "DrawFocusRect" (ByVal hDC As Integer, ByRef lprc As Rect) As Boolean
    Declare Function DrawIconEx Lib "user32" Alias "DrawIconEx" (ByVal hdc As Integer, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal hIcon As Integer, ByVal cxWidth As Integer, ByVal cyWidth As Integer, ByVal istepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer, ByVal diFlags As Integer) As Boolean
    Declare Function DrawStateA Lib "user32" Alias "DrawStateA" (ByVal hdc As Integer, ByVal hbrFore As Integer, ByVal qfnCallBack As Integer, ByVal lData As Integer, ByVal wData As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    Declare Function Ellipse Lib "gdi32" Alias "Ellipse" (ByVal hdc As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Boolean
    Declare Function EmptyClipboard Lib "user32" Alias "EmptyClipboard" () As Boolean
    Declare Function FillRect Lib "user32" Alias "FillRect" (ByVal hDC As Integer, ByRef lprc As Rect, ByVal hbr As Integer) As Integer
    ''' <summary>
    ''' GetAsyncKeyState and GetKeyState return a Short that is negative while the key is down,
    ''' because bit 15 is set then; GetKeyState also reports a toggle state in its low bit.
    ''' </summary>
    Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short
    Declare Function GetCapture Lib "user32" Alias "GetCapture" () As Integer
    Declare Function GetCharWidthA Lib "gdi32" Alias "GetCharWidthA" (ByVal hdc As Integer, ByVal iFirst As Integer, ByVal iLast As Integer, ByRef lpBuffer As Integer) As Boolean
    ''' <summary>
    ''' The returned global handle belongs to the clipboard: the caller locks it to read and does
    ''' not free it.
    ''' </summary>
    Declare Function GetClipboardData Lib "user32" Alias "GetClipboardData" (ByVal uFormat As Integer) As IntPtr
    Declare Function GetClipRgn Lib "gdi32" Alias "GetClipRgn" (ByVal hdc As Integer, ByVal hrgn As Integer) As Integer
    Declare Function GetClientRect Lib "user32" Alias "GetClientRect" (ByVal hWnd As Integer, ByRef lpRect As Rect) As Integer
    Declare Function GetDeviceCaps Lib "gdi32" Alias "GetDeviceCaps" (ByVal hdc As Integer, ByVal index As Integer) As Integer
    Declare Function GetDC Lib "user32" Alias "GetDC" (ByVal hWnd As Integer) As Integer
    Declare Function GetFocus Lib "user32" Alias "GetFocus" () As Integer
    Declare Function GetKeyState Lib "user32" Alias "GetKeyState" (ByVal nVirtKey As Integer) As Short
    Declare Function GetParent Lib "user32" Alias "GetParent" (ByVal hWnd As Integer) As Integer
    Declare Function GetStockObject Lib "gdi32" Alias "GetStockObject" (ByVal i As Integer) As Integer
    Declare Function GetSystemDirectoryA Lib "kernel32" Alias "GetSystemDirectoryA" (ByRef lpBuffer As String, ByVal uSize As Integer) As Integer
    Declare Function GetSystemMetrics Lib "user32" Alias "GetSystemMetrics" (ByVal nIndex As Integer) As Integer
    Declare Function GetTextAlign Lib "gdi32" Alias "GetTextAlign" (ByVal hdc As Integer) As Integer
    ''' <summary>
    ''' c is the character count of lpString, and the measured extent is written into psizl.
    ''' </summary>
    Declare Function GetTextExtentPoint32A Lib "gdi32" Alias "GetTextExtentPoint32A" (ByVal hdc As Integer, ByRef lpString As String, ByVal c As Integer, ByRef psizl As Size2) As Boolean
    ''' <summary>
    ''' Milliseconds since system start in 32 bits; read as a signed Integer, the value turns
    ''' negative after about 24.8 days.
    ''' </summary>
    Declare Function GetTickCount Lib "kernel32" Alias "GetTickCount" () As Integer
    ''' <summary>
    ''' GlobalAlloc can return a movable handle rather than a pointer; GlobalLock turns it into a
    ''' pointer, each lock needs a matching GlobalUnlock, and GlobalSize can report more bytes than
    ''' were requested. Once SetClipboardData accepts a global handle, the clipboard owns that
    ''' memory.
    ''' </summary>
    Declare Function GlobalAlloc Lib "kernel32" Alias "GlobalAlloc" (ByVal uFlags As Integer, ByVal dwBytes As Integer) As IntPtr
    Declare Function GlobalLock Lib "kernel32" Alias "GlobalLock" (ByVal hMem As IntPtr) As IntPtr
    Declare Function GlobalReAlloc Lib "kernel32" Alias "GlobalReAlloc" (ByVal hMem As IntPtr, ByVal dwBytes As Integer, ByVal uFlags As Integer) As IntPtr
    Declare Function GlobalSize Lib "kernel32" Alias "GlobalSize" (ByVal hMem As IntPtr) As Integer
    Declare Function GlobalUnlock Lib "kernel32" Alias "GlobalUnlock" (ByVal hMem As IntPtr) As Boolean
    ''' <summary>
    ''' HeapCreate makes a private heap; HeapAlloc and HeapFree work inside it, and HeapDestroy
    ''' releases the heap together with every block still allocated from it.
    ''' </summary>
    Declare Function HeapAlloc Lib "kernel32" Alias "HeapAlloc" (ByVal hHeap As IntPtr, ByVal dwFlags As Integer, ByVal dwBytes As Integer) As IntPtr
    Declare Function HeapCreate Lib "kernel32" Alias "HeapCreate" (ByVal flOptions As Integer, ByVal dwInitialSize As Integer, ByVal dwMaximumSize As Integer) As IntPtr
    Declare Function HeapDestroy Lib "kernel32" Alias "HeapDestroy" (ByVal hHeap As IntPtr) As Boolean
    Declare Function HeapFree Lib "kernel32" Alias "HeapFree" (ByVal hHeap As IntPtr, ByVal dwFlags As Integer, ByVal lpMem As IntPtr) As Boolean
    Declare Function IsClipboardFormatAvailable Lib "user32" Alias "IsClipboardFormatAvailable" (ByVal format As Integer) As Boolean
    ''' <summary>
    ''' Synthesizes a single key press or release; a press that is not followed by its release
    ''' leaves the key reported as held.
    ''' </summary>
    Declare Sub keybd_event Lib "user32" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Declare Function LineTo Lib "gdi32" Alias "LineTo" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
    ''' <summary>
    ''' The old current position is written into lppt; LineTo then draws from the position set here
    ''' and moves the position to its own end point.
    ''' </summary>
    Declare Function MoveToEx Lib "gdi32" Alias "MoveToEx" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByRef lppt As Point2) As Boolean
    Declare Function OpenClipboard Lib "user32" Alias "OpenClipboard" (ByVal hWndNewOwner As Integer) As Boolean
    Declare Function Pie Lib "gdi32" Alias "Pie" (ByVal hdc As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal xr1 As Integer, ByVal yr1 As Integer, ByVal xr2 As Integer, ByVal yr2 As Integer) As Boolean
    Declare Function Rectangle Lib "gdi32" Alias "Rectangle" (ByVal hdc As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Boolean
    Declare Function ReleaseCapture Lib "user32" Alias "ReleaseCapture" () As Boolean
    Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As Integer, ByVal hDC As Integer) As Integer
    Declare Function RegisterClipboardFormatA Lib "user32" Alias "RegisterClipboardFormatA" (ByRef lpszFormat As String) As Integer
    Declare Function SelectClipRgn Lib "gdi32" Alias "SelectClipRgn" (ByVal hdc As Integer, ByVal hrgn As Integer) As Integer
    ''' <summary>
    ''' Returns the object of the same kind that was selected before; callers keep it and select it
    ''' back before deleting the new object or the device context.
    ''' </summary>
    Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hdc As Integer, ByVal h As Integer) As Integer
    Declare Function SetBkMode Lib "gdi32" Alias "SetBkMode" (ByVal hdc As Integer, ByVal mode As Integer) As Integer
    Declare Function SetCapture Lib "user32" Alias "SetCapture" (ByVal hWnd As Integer) As Integer
    Declare Function SetClipboardData Lib "user32" Alias "SetClipboardData" (ByVal uFormat As Integer, ByVal hMem As IntPtr) As Integer
    ''' <summary>
    ''' Both overloads bind the same entry point; Visual Basic picks the IntPtr form for a
    ''' global-memory handle and the String form when a String variable is passed.
    ''' </summary>
    Declare Function SetClipboardData Lib "user32" Alias "SetClipboardData" (ByVal uFormat As Integer, ByRef hMem As String) As Integer
    Declare Function SetParent Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Declare Function SetPixelV Lib "gdi32" Alias "SetPixelV" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal color As Integer) As Boolean
    Declare Function SetRect Lib "user32" Alias "SetRect" (ByRef lprc As Rect, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal xRight As Integer, ByVal yBottom As Integer) As Boolean
    Declare Function SetROP2 Lib "gdi32" Alias "SetROP2" (ByVal hdc As Integer, ByVal rop2 As Integer) As Integer
    Declare Function SetStretchBltMode Lib "gdi32" Alias "SetStretchBltMode" (ByVal hdc As Integer, ByVal mode As Integer) As Integer
    Declare Function SetTextAlign Lib "gdi32" Alias "SetTextAlign" (ByVal hdc As Integer, ByVal align As Integer) As Integer
    Declare Function SetTextColor Lib "gdi32" Alias "SetTextColor" (ByVal hdc As Integer, ByVal color As Integer) As Integer
    Declare Function SetWindowLongA Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    Declare Function SetWindowRgn Lib "user32" Alias "SetWindowRgn" (ByVal hWnd As Integer, ByVal hRgn As Integer, ByVal bRedraw As Boolean) As Integer
    Declare Function StretchBlt Lib "gdi32" Alias "StretchBlt" (ByVal hdcDest As Integer, ByVal xDest As Integer, ByVal yDest As Integer, ByVal wDest As Integer, ByVal hDest As Integer, ByVal hdcSrc As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal wSrc As Integer, ByVal hSrc As Integer, ByVal rop As Integer) As Boolean
    Declare Function TextOutA Lib "gdi32" Alias "TextOutA" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByRef lpString As String, ByVal c As Integer) As Boolean
    Declare Function GetCurrentObject Lib "gdi32" Alias "GetCurrentObject" (ByVal hdc As Integer, ByVal type As Integer) As Integer
    ''' <summary>
    ''' The two overloads differ only in whether the last argument is the full BitmapInfo or just
    ''' its header. With lpvBits set to IntPtr.Zero, GetDIBits fills in the header, including
    ''' SizeImage, without copying pixels, so a caller can size its buffer first.
    ''' </summary>
    Declare Function GetDIBits Lib "gdi32" Alias "GetDIBits" (ByVal hdc As IntPtr, ByVal hbm As IntPtr, ByVal start As Integer, ByVal cLines As Integer, ByVal lpvBits As IntPtr, ByRef lpbmi As BitmapInfo, ByVal usage As Integer) As Integer
    Declare Function GetDIBits Lib "gdi32" Alias "GetDIBits" (ByVal hdc As IntPtr, ByVal hbm As IntPtr, ByVal start As Integer, ByVal cLines As Integer, ByVal lpvBits As IntPtr, ByRef lpbmi As BitmapInfoHeader, ByVal usage As Integer) As Integer
    ''' <summary>
    ''' Draws cLines scan lines from lpvBits, starting at StartScan, in the format that lpbmi
    ''' describes.
    ''' </summary>
    Declare Function SetDIBitsToDevice Lib "gdi32" Alias "SetDIBitsToDevice" (ByVal hdc As Integer, ByVal xDest As Integer, ByVal yDest As Integer, ByVal w As Integer, ByVal h As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal StartScan As Integer, ByVal cLines As Integer, ByVal lpvBits As IntPtr, ByRef lpbmi As BitmapInfo, ByVal ColorUse As Integer) As Integer
    ''' <summary>
    ''' c is the byte count of pv; for BitmapObject that is 24.
    ''' </summary>
    Declare Function GetObjectA Lib "gdi32" Alias "GetObjectA" (ByVal h As Integer, ByVal c As Integer, ByRef pv As BitmapObject) As Integer
    Declare Function IsAppThemed Lib "UxTheme.dll" Alias "IsAppThemed" () As Boolean
    ''' <summary>
    ''' Declared Unicode, so the class list reaches OpenThemeData as UTF-16. The result is
    ''' IntPtr.Zero when no theme data matches; any other handle must be passed to CloseThemeData.
    ''' </summary>
    Declare Unicode Function OpenThemeData Lib "UxTheme.dll" Alias "OpenThemeData" (ByVal hwnd As IntPtr, ByRef pszClassList As String) As IntPtr
    Declare Function CloseThemeData Lib "UxTheme.dll" Alias "CloseThemeData" (ByVal hTheme As IntPtr) As Integer
    Declare Function DrawThemeBackground Lib "UxTheme.dll" Alias "DrawThemeBackground" (ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As Rect, ByVal pClipRect As Integer) As Integer
    ''' <summary>
    ''' Two overloads share the SendMessageA entry point, one taking lParam as an Integer and the
    ''' other as a String.
    ''' </summary>
    Declare Function SendMessageA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SendMessageA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
    ''' <summary>
    ''' Returns 0 on failure; a window created here is released with DestroyWindow.
    ''' </summary>
    Declare Function CreateWindowExA Lib "user32" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, ByRef lpClassName As String, ByRef lpWindowName As String, ByVal dwStyle As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As Integer, ByVal hMenu As Integer, ByVal hInstance As Integer, ByVal lpParam As Integer) As Integer
    Declare Function DestroyWindow Lib "user32" Alias "DestroyWindow" (ByVal hWnd As Integer) As Integer
    Declare Function ImmAssociateContextEx Lib "imm32.dll" Alias "ImmAssociateContextEx" (ByVal hWnd As IntPtr, ByVal hIMC As IntPtr, ByVal dwFlags As Integer) As Boolean
    ''' <summary>
    ''' ImmGetContext and ImmReleaseContext are called as a pair for the same window, and
    ''' ImmSetOpenStatus and ImmSetCompositionWindow act on the context between those two calls.
    ''' </summary>
    Declare Function ImmGetContext Lib "imm32.dll" Alias "ImmGetContext" (ByVal hWnd As IntPtr) As IntPtr
    Declare Function ImmSetOpenStatus Lib "imm32.dll" Alias "ImmSetOpenStatus" (ByVal hIMC As IntPtr, ByVal fOpen As Boolean) As Boolean
    Declare Function ImmSetCompositionWindow Lib "imm32.dll" Alias "ImmSetCompositionWindow" (ByVal hIMC As IntPtr, ByRef lpCompForm As CompositionForm) As Integer
    Declare Function ImmReleaseContext Lib "imm32.dll" Alias "ImmReleaseContext" (ByVal hWnd As IntPtr, ByVal hIMC As IntPtr) As Integer
    Declare Function GetClassLongW Lib "user32" Alias "GetClassLongW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Declare Function GetClassLongPtrW Lib "user32" Alias "GetClassLongPtrW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Declare Function SetClassLongW Lib "user32" Alias "SetClassLongW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Declare Function SetClassLongPtrW Lib "user32" Alias "SetClassLongPtrW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    ''' <summary>
    ''' Computes nNumber times nNumerator divided by nDenominator with a 64-bit intermediate and
    ''' rounds the result, so MulDiv(9, 96, 72) returns 12 (864 / 72). It returns -1 when the result
    ''' overflows or nDenominator is 0.
    ''' </summary>
    Declare Function MulDiv Lib "kernel32" Alias "MulDiv" (ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer
    ''' <summary>
    ''' Spreads extra pixels across count break characters in the text output that follows on this
    ''' device context.
    ''' </summary>
    Declare Function SetTextJustification Lib "gdi32" Alias "SetTextJustification" (ByVal hdc As Integer, ByVal extra As Integer, ByVal count As Integer) As Integer
    ''' <summary>
    ''' With Declare, a ByVal String is passed as a writable ANSI buffer and copied back, so
    ''' lpBuffer is pre-filled to at least nBufferLength characters and then cut to the returned
    ''' length.
    ''' </summary>
    Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    ''' <summary>
    ''' lpTempFileName needs a pre-filled buffer in the same way. When uUnique is 0, the function
    ''' chooses a unique name and creates the empty file, which the caller later deletes.
    ''' </summary>
    Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpPathName As String, ByVal lpPrefixString As String, ByVal uUnique As Integer, ByVal lpTempFileName As String) As Integer
End Module
End Namespace
