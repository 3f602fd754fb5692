' Turns text into barcode patterns and paints them as filled rectangles into a device context, for
' EAN-13, Code 39, Code 128 and Interleaved 2 of 5. InitBarcodes fills the shared lookup tables
' once, and the pattern builders read them. EAN-13 and Code 39 become strings of 1/0 modules; Code
' 128 and Interleaved 2 of 5 become strings of bar and space widths counted in modules. Each Draw
' function returns False for empty or invalid input, picks a whole-pixel module width from
' fitWidth or scaleX, and places the symbol by align. It can also measure the human-readable text
' and print it below shortened bars. DrawWidths does the painting for Code 128 and Interleaved 2
' of 5, while EAN-13 and Code 39 paint their own 1/0 strings.
Option Strict Off
Option Explicit On

'     Barcodes
Namespace BarcodeRendering
    ''' <summary>
    ''' Holds the pattern tables shared by the Draw functions. InitBarcodes must run before
    ''' any of them, because Code39Patterns stays Nothing and the Code 128 tables stay empty until
    ''' it does.
    ''' </summary>
    Friend Module BarcodeRenderer
        ''' <summary>
        ''' Indexed by the first EAN-13 digit. The six letters say whether each of the six left-half
        ''' digits uses EanSetA or EanSetB, and that choice is the only way the first digit reaches
        ''' the bars.
        ''' </summary>
        Public Ean13Parity(9) As String
        ''' <summary>
        ''' Seven modules per digit, '1' dark and '0' light. Set A entries start light and hold an
        ''' odd number of dark modules; sets A and B serve the left half as Ean13Parity picks, and
        ''' set C serves the right half.
        ''' </summary>
        Public EanSetA(9) As String
        Public EanSetB(9) As String
        Public EanSetC(9) As String
        ''' <summary>
        ''' Bar and space widths per Code 128 symbol value, indexed by that value. Code128Pattern
        ''' also uses entries 103, 104 and 105 as the start symbols for sets A, B and C, and entry
        ''' 102 matches the FNC1 widths it writes for set 4.
        ''' </summary>
        Public Code128Patterns(106) As String
        ''' <summary>
        ''' Map a one-character string to its symbol value. They are created empty at declaration,
        ''' so a lookup made before InitBarcodes finds no key and Code128Pattern returns Nothing
        ''' instead of failing on a null table.
        ''' </summary>
        Public Code128SetA As Hashtable = New Hashtable()
        Public Code128SetB As Hashtable = New Hashtable()
        ''' <summary>
        ''' Keys are upper-case letters, digits, seven symbols, space and '*', which is why
        ''' Code39Pattern upper-cases its input before looking characters up.
        ''' </summary>
        Public Code39Patterns As Hashtable
        ''' <summary>
        ''' Set on the first InitBarcodes call; every later call returns at once, so the tables are
        ''' filled only once.
        ''' </summary>
        Private initialized As Boolean

        Public Sub InitBarcodes()
            If initialized Then
                Return
            End If
            initialized = True
            ' Fresh tables replace the empty ones made at declaration. With the flag this means
            ' every Add meets an empty table, which matters because Hashtable.Add throws on a key
            ' that is already present.
            Code128SetA = New Hashtable()
            Code128SetB = New Hashtable()
            Code39Patterns = New Hashtable()
            ' E.g. first digit 0 gives AAAAAA, so all six left digits use set A; first digit 5
            ' gives ABBAAB, so left digits 1, 4 and 5 use set A and digits 2, 3 and 6 use set B.
            Ean13Parity(0) = "AAAAAA"
            Ean13Parity(1) = "AABABB"
            Ean13Parity(2) = "AABBAB"
            Ean13Parity(3) = "AABBBA"
            Ean13Parity(4) = "ABAABB"
            Ean13Parity(5) = "ABBAAB"
            Ean13Parity(6) = "ABBBAA"
            Ean13Parity(7) = "ABABAB"
            Ean13Parity(8) = "ABABBA"
            Ean13Parity(9) = "ABBABA"
            EanSetA(0) = "0001101"
            EanSetA(1) = "0011001"
            EanSetA(2) = "0010011"
            EanSetA(3) = "0111101"
            EanSetA(4) = "0100011"
            EanSetA(5) = "0110001"
            EanSetA(6) = "0101111"
            EanSetA(7) = "0111011"
            EanSetA(8) = "0110111"
            EanSetA(9) = "0001011"
            ' Set B entries are the set C entries read backwards, e.g. digit 0: set C 1110010
            ' reversed is 0100111.
            EanSetB(0) = "0100111"
            EanSetB(1) = "0110011"
            EanSetB(2) = "0011011"
            EanSetB(3) = "0100001"
            EanSetB(4) = "0011101"
            EanSetB(5) = "0111001"
            EanSetB(6) = "0000101"
            EanSetB(7) = "0010001"
            EanSetB(8) = "0001001"
            EanSetB(9) = "0010111"
            ' Set C entries are set A with every module inverted, e.g. digit 0: 0001101 becomes
            ' 1110010.
            EanSetC(0) = "1110010"
            EanSetC(1) = "1100110"
            EanSetC(2) = "1101100"
            EanSetC(3) = "1000010"
            EanSetC(4) = "1011100"
            EanSetC(5) = "1001110"
            EanSetC(6) = "1010000"
            EanSetC(7) = "1000100"
            EanSetC(8) = "1001000"
            EanSetC(9) = "1110100"
            ' Widths alternate bar, space, bar and so on. An entry such as 212222 spans
            ' 2+1+2+2+2+2 = 11 modules and, having six widths, ends on a space, so the next symbol
            ' again starts with a bar.
            Code128Patterns(0) = "212222"
            Code128Patterns(1) = "222122"
            Code128Patterns(2) = "222221"
            Code128Patterns(3) = "121223"
            Code128Patterns(4) = "121322"
            Code128Patterns(5) = "131222"
            Code128Patterns(6) = "122213"
            Code128Patterns(7) = "122312"
            Code128Patterns(8) = "132212"
            Code128Patterns(9) = "221213"
            Code128Patterns(10) = "221312"
            Code128Patterns(11) = "231212"
            Code128Patterns(12) = "112232"
            Code128Patterns(13) = "122132"
            Code128Patterns(14) = "122231"
            Code128Patterns(15) = "113222"
            Code128Patterns(16) = "123122"
            Code128Patterns(17) = "123221"
            Code128Patterns(18) = "223211"
            Code128Patterns(19) = "221132"
            Code128Patterns(20) = "221231"
            Code128Patterns(21) = "213212"
            Code128Patterns(22) = "223112"
            Code128Patterns(23) = "312131"
            Code128Patterns(24) = "311222"
            Code128Patterns(25) = "321122"
            Code128Patterns(26) = "321221"
            Code128Patterns(27) = "312212"
            Code128Patterns(28) = "322112"
            Code128Patterns(29) = "322211"
            Code128Patterns(30) = "212123"
            Code128Patterns(31) = "212321"
            Code128Patterns(32) = "232121"
            Code128Patterns(33) = "111323"
            Code128Patterns(34) = "131123"
            Code128Patterns(35) = "131321"
            Code128Patterns(36) = "112313"
            Code128Patterns(37) = "132113"
            Code128Patterns(38) = "132311"
            Code128Patterns(39) = "211313"
            Code128Patterns(40) = "231113"
            Code128Patterns(41) = "231311"
            Code128Patterns(42) = "112133"
            Code128Patterns(43) = "112331"
            Code128Patterns(44) = "132131"
            Code128Patterns(45) = "113123"
            Code128Patterns(46) = "113321"
            Code128Patterns(47) = "133121"
            Code128Patterns(48) = "313121"
            Code128Patterns(49) = "211331"
            Code128Patterns(50) = "231131"
            Code128Patterns(51) = "213113"
            Code128Patterns(52) = "213311"
            Code128Patterns(53) = "213131"
            Code128Patterns(54) = "311123"
            Code128Patterns(55) = "311321"
            Code128Patterns(56) = "331121"
            Code128Patterns(57) = "312113"
            Code128Patterns(58) = "312311"
            Code128Patterns(59) = "332111"
            Code128Patterns(60) = "314111"
            Code128Patterns(61) = "221411"
            Code128Patterns(62) = "431111"
            Code128Patterns(63) = "111224"
            Code128Patterns(64) = "111422"
            Code128Patterns(65) = "121124"
            Code128Patterns(66) = "121421"
            Code128Patterns(67) = "141122"
            Code128Patterns(68) = "141221"
            Code128Patterns(69) = "112214"
            Code128Patterns(70) = "112412"
            Code128Patterns(71) = "122114"
            Code128Patterns(72) = "122411"
            Code128Patterns(73) = "142112"
            Code128Patterns(74) = "142211"
            Code128Patterns(75) = "241211"
            Code128Patterns(76) = "221114"
            Code128Patterns(77) = "413111"
            Code128Patterns(78) = "241112"
            Code128Patterns(79) = "134111"
            Code128Patterns(80) = "111242"
            Code128Patterns(81) = "121142"
            Code128Patterns(82) = "121241"
            Code128Patterns(83) = "114212"
            Code128Patterns(84) = "124112"
            Code128Patterns(85) = "124211"
            Code128Patterns(86) = "411212"
            Code128Patterns(87) = "421112"
            Code128Patterns(88) = "421211"
            Code128Patterns(89) = "212141"
            Code128Patterns(90) = "214121"
            Code128Patterns(91) = "412121"
            Code128Patterns(92) = "111143"
            Code128Patterns(93) = "111341"
            Code128Patterns(94) = "131141"
            Code128Patterns(95) = "114113"
            Code128Patterns(96) = "114311"
            Code128Patterns(97) = "411113"
            Code128Patterns(98) = "411311"
            Code128Patterns(99) = "113141"
            Code128Patterns(100) = "114131"
            Code128Patterns(101) = "311141"
            Code128Patterns(102) = "411131"
            Code128Patterns(103) = "211412"
            Code128Patterns(104) = "211214"
            Code128Patterns(105) = "211232"
            ' The stop symbol has seven widths totalling 13 modules and ends on a bar.
            ' Code128Pattern appends the same literal "2331112" instead of reading this entry.
            Code128Patterns(106) = "2331112"
            ' Keys are one-character strings, matching the rest.Substring(0, 1) lookups in
            ' Code128Pattern. The value indexes Code128Patterns and is weighted into the checksum.
            ' Set A here covers space through underscore, values 0 to 63.
            Code128SetA.Add(" ", 0)
            Code128SetA.Add("!", 1)
            Code128SetA.Add("""", 2)
            Code128SetA.Add("#", 3)
            Code128SetA.Add("$", 4)
            Code128SetA.Add("%", 5)
            Code128SetA.Add("&", 6)
            Code128SetA.Add("'", 7)
            Code128SetA.Add("(", 8)
            Code128SetA.Add(")", 9)
            Code128SetA.Add("*", 10)
            Code128SetA.Add("+", 11)
            Code128SetA.Add(",", 12)
            Code128SetA.Add("-", 13)
            Code128SetA.Add(".", 14)
            Code128SetA.Add("/", 15)
            Code128SetA.Add("0", 16)
            Code128SetA.Add("1", 17)
            Code128SetA.Add("2", 18)
            Code128SetA.Add("3", 19)
            Code128SetA.Add("4", 20)
            Code128SetA.Add("5", 21)
            Code128SetA.Add("6", 22)
            Code128SetA.Add("7", 23)
            Code128SetA.Add("8", 24)
            Code128SetA.Add("9", 25)
            Code128SetA.Add(":", 26)
            Code128SetA.Add(";", 27)
            Code128SetA.Add("<", 28)
            Code128SetA.Add("=", 29)
            Code128SetA.Add(">", 30)
            Code128SetA.Add("?", 31)
            Code128SetA.Add("@", 32)
            Code128SetA.Add("A", 33)
            Code128SetA.Add("B", 34)
            Code128SetA.Add("C", 35)
            Code128SetA.Add("D", 36)
            Code128SetA.Add("E", 37)
            Code128SetA.Add("F", 38)
            Code128SetA.Add("G", 39)
            Code128SetA.Add("H", 40)
            Code128SetA.Add("I", 41)
            Code128SetA.Add("J", 42)
            Code128SetA.Add("K", 43)
            Code128SetA.Add("L", 44)
            Code128SetA.Add("M", 45)
            Code128SetA.Add("N", 46)
            Code128SetA.Add("O", 47)
            Code128SetA.Add("P", 48)
            Code128SetA.Add("Q", 49)
            Code128SetA.Add("R", 50)
            Code128SetA.Add("S", 51)
            Code128SetA.Add("T", 52)
            Code128SetA.Add("U", 53)
            Code128SetA.Add("V", 54)
            Code128SetA.Add("W", 55)
            Code128SetA.Add("X", 56)
            Code128SetA.Add("Y", 57)
            Code128SetA.Add("Z", 58)
            Code128SetA.Add("[", 59)
            Code128SetA.Add("\", 60)
            Code128SetA.Add("]", 61)
            Code128SetA.Add("^", 62)
            Code128SetA.Add("_", 63)
            ' Set B repeats set A's values 0 to 63 and continues with backquote, lower case and
            ' the last symbols up to 94.
            Code128SetB.Add(" ", 0)
            Code128SetB.Add("!", 1)
            Code128SetB.Add("""", 2)
            Code128SetB.Add("#", 3)
            Code128SetB.Add("$", 4)
            Code128SetB.Add("%", 5)
            Code128SetB.Add("&", 6)
            Code128SetB.Add("'", 7)
            Code128SetB.Add("(", 8)
            Code128SetB.Add(")", 9)
            Code128SetB.Add("*", 10)
            Code128SetB.Add("+", 11)
            Code128SetB.Add(",", 12)
            Code128SetB.Add("-", 13)
            Code128SetB.Add(".", 14)
            Code128SetB.Add("/", 15)
            Code128SetB.Add("0", 16)
            Code128SetB.Add("1", 17)
            Code128SetB.Add("2", 18)
            Code128SetB.Add("3", 19)
            Code128SetB.Add("4", 20)
            Code128SetB.Add("5", 21)
            Code128SetB.Add("6", 22)
            Code128SetB.Add("7", 23)
            Code128SetB.Add("8", 24)
            Code128SetB.Add("9", 25)
            Code128SetB.Add(":", 26)
            Code128SetB.Add(";", 27)
            Code128SetB.Add("<", 28)
            Code128SetB.Add("=", 29)
            Code128SetB.Add(">", 30)
            Code128SetB.Add("?", 31)
            Code128SetB.Add("@", 32)
            Code128SetB.Add("A", 33)
            Code128SetB.Add("B", 34)
            Code128SetB.Add("C", 35)
            Code128SetB.Add("D", 36)
            Code128SetB.Add("E", 37)
            Code128SetB.Add("F", 38)
            Code128SetB.Add("G", 39)
            Code128SetB.Add("H", 40)
            Code128SetB.Add("I", 41)
            Code128SetB.Add("J", 42)
            Code128SetB.Add("K", 43)
            Code128SetB.Add("L", 44)
            Code128SetB.Add("M", 45)
            Code128SetB.Add("N", 46)
            Code128SetB.Add("O", 47)
            Code128SetB.Add("P", 48)
            Code128SetB.Add("Q", 49)
            Code128SetB.Add("R", 50)
            Code128SetB.Add("S", 51)
            Code128SetB.Add("T", 52)
            Code128SetB.Add("U", 53)
            Code128SetB.Add("V", 54)
            Code128SetB.Add("W", 55)
            Code128SetB.Add("X", 56)
            Code128SetB.Add("Y", 57)
            Code128SetB.Add("Z", 58)
            Code128SetB.Add("[", 59)
            Code128SetB.Add("\", 60)
            Code128SetB.Add("]", 61)
            Code128SetB.Add("^", 62)
            Code128SetB.Add("_", 63)
            Code128SetB.Add("`", 64)
            Code128SetB.Add("a", 65)
            Code128SetB.Add("b", 66)
            Code128SetB.Add("c", 67)
            Code128SetB.Add("d", 68)
            Code128SetB.Add("e", 69)
            Code128SetB.Add("f", 70)
            Code128SetB.Add("g", 71)
            Code128SetB.Add("h", 72)
            Code128SetB.Add("i", 73)
            Code128SetB.Add("j", 74)
            Code128SetB.Add("k", 75)
            Code128SetB.Add("l", 76)
            Code128SetB.Add("m", 77)
            Code128SetB.Add("n", 78)
            Code128SetB.Add("o", 79)
            Code128SetB.Add("p", 80)
            Code128SetB.Add("q", 81)
            Code128SetB.Add("r", 82)
            Code128SetB.Add("s", 83)
            Code128SetB.Add("t", 84)
            Code128SetB.Add("u", 85)
            Code128SetB.Add("v", 86)
            Code128SetB.Add("w", 87)
            Code128SetB.Add("x", 88)
            Code128SetB.Add("y", 89)
            Code128SetB.Add("z", 90)
            Code128SetB.Add("{", 91)
            Code128SetB.Add("|", 92)
            Code128SetB.Add("}", 93)
            Code128SetB.Add("~", 94)
            ' Wide elements are two modules and narrow ones one. An entry spans 13 modules, e.g.
            ' "A" is bar 2, space 1, bar 1, space 1, bar 1, space 2, bar 1, space 1, bar 2 (12
            ' modules) and then a light module that separates it from the next character.
            Code39Patterns.Add("A", "1101010010110")
            Code39Patterns.Add("B", "1011010010110")
            Code39Patterns.Add("C", "1101101001010")
            Code39Patterns.Add("D", "1010110010110")
            Code39Patterns.Add("E", "1101011001010")
            Code39Patterns.Add("F", "1011011001010")
            Code39Patterns.Add("G", "1010100110110")
            Code39Patterns.Add("H", "1101010011010")
            Code39Patterns.Add("I", "1011010011010")
            Code39Patterns.Add("J", "1010110011010")
            Code39Patterns.Add("K", "1101010100110")
            Code39Patterns.Add("L", "1011010100110")
            Code39Patterns.Add("M", "1101101010010")
            Code39Patterns.Add("N", "1010110100110")
            Code39Patterns.Add("O", "1101011010010")
            Code39Patterns.Add("P", "1011011010010")
            Code39Patterns.Add("Q", "1010101100110")
            Code39Patterns.Add("R", "1101010110010")
            Code39Patterns.Add("S", "1011010110010")
            Code39Patterns.Add("T", "1010110110010")
            Code39Patterns.Add("U", "1100101010110")
            Code39Patterns.Add("V", "1001101010110")
            Code39Patterns.Add("W", "1100110101010")
            Code39Patterns.Add("X", "1001011010110")
            Code39Patterns.Add("Y", "1100101101010")
            Code39Patterns.Add("Z", "1001101101010")
            Code39Patterns.Add("0", "1010011011010")
            Code39Patterns.Add("1", "1101001010110")
            Code39Patterns.Add("2", "1011001010110")
            Code39Patterns.Add("3", "1101100101010")
            Code39Patterns.Add("4", "1010011010110")
            Code39Patterns.Add("5", "1101001101010")
            Code39Patterns.Add("6", "1011001101010")
            Code39Patterns.Add("7", "1010010110110")
            Code39Patterns.Add("8", "1101001011010")
            Code39Patterns.Add("9", "1011001011010")
            Code39Patterns.Add("+", "1001010010010")
            Code39Patterns.Add("-", "1001010110110")
            ' '*' is the start and stop pattern that Code39Pattern puts at both ends; inside data
            ' it makes Code39Pattern return Nothing.
            Code39Patterns.Add("*", "1001011011010")
            Code39Patterns.Add("/", "1001001010010")
            Code39Patterns.Add("%", "1010010010010")
            Code39Patterns.Add("$", "1001001001010")
            Code39Patterns.Add(".", "1100101011010")
            Code39Patterns.Add(" ", "1001101011010")
        End Sub

        '******************************************************************************
        'EAN-13
        '
        'hdc - device context to draw into.
        'x, y - coordinates in the cell of the point where the barcode is drawn.
        'width - maximum width of the barcode in pixels.
        'height - maximum height of the barcode in pixels.
        'data - 12 or 13 digits; the check digit is always computed from the first 12.
        'showText - True to display readable data below the bar code.
        'fitWidth - True to scale the bar code to the available width.
        'hFont - font used to draw the readable data.
        'align - alignment of bar code: left, center, right
        'scaleX - horizontal scaling factor.
        'scaleY - vertical scaling factor.
        '******************************************************************************
        Public Function DrawEan13(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal data As String, ByVal showText As Boolean, ByVal fitWidth As Boolean, ByVal hFont As Integer, ByVal align As Integer, ByVal scaleX As Single, ByVal scaleY As Single) As Boolean
            ' Not binds tighter than And, and And tighter than Or. So this reads (length is
            ' neither 12 nor 13) Or width <= 0 Or height <= 0, and any such input returns False
            ' before anything is drawn.
            If Not (data.Length = 12) And Not (data.Length = 13) Or width <= 0 Or height <= 0 Then Return False

            Dim chars As Char(), i As Integer, barHeight As Integer, startX As Integer
            Dim oldFont As Integer, textWidth As Integer, moduleWidth As Integer, posX As Integer
            Dim rc As NativeInterop.NativeMethods.Rect
            Dim digits As String, rest As String
            Dim pattern As String

            ' Only the first 12 characters are kept, and the check digit is always recomputed, so
            ' a 13th character supplied by the caller never affects the bars or the printed text.
            ' E.g. 400638133393 gets check digit 1.
            digits = Left(data, 12) & CheckDigit(Left(data, 12)).ToString()

            chars = digits.ToCharArray()
            ' CheckDigit skips non-digits, but any non-digit among the 13 characters still makes
            ' the function return False here.
            For i = 0 To chars.Length - 1
                If chars(i) < "0"c Or chars(i) > "9"c Then Return False
            Next i
            chars = Nothing

            ' The module string is built as start guard 101, six left digits of 7 modules, centre
            ' guard 01010, six right digits, then end guard 101. That totals 3+42+5+42+3 = 95
            ' modules, the 95 used for alignment below.
            pattern = "101"
            ' rest holds the digits not yet encoded. The first digit is never drawn as bars; it
            ' only selects the A/B sequence for the next six.
            rest = digits.Remove(0, 1)

            chars = Ean13Parity(Integer.Parse(digits.Substring(0, 1))).ToCharArray()
            For i = 0 To 5
                If chars(i) = "A"c Then
                    pattern = pattern & EanSetA(Integer.Parse(rest.Substring(0, 1)))
                Else
                    pattern = pattern & EanSetB(Integer.Parse(rest.Substring(0, 1)))
                End If
                rest = rest.Remove(0, 1)
            Next i

            pattern = pattern & "01010"

            ' The right half always uses set C, with no parity choice.
            For i = 0 To 5
                pattern = pattern & EanSetC(Integer.Parse(rest.Substring(0, 1)))
                rest = rest.Remove(0, 1)
            Next i
            pattern = pattern & "101"
            chars = Nothing

            chars = pattern.ToCharArray()

            textWidth = 0
            If showText Then
                ' Measures the first digit alone. rc is zeroed, DrawTextNative is called with
                ' flags 1056, and rc.Right is then read as the text width. That width is reserved
                ' to the left of the bars for printing the first digit.
                NativeInterop.NativeMethods.SetRect(rc, 0, 0, 0, 0)
                Rendering.GridHelpers.DrawTextNative(hdc, digits.Substring(0, 1), -1, rc, 1056)
                textWidth = rc.Right
                If fitWidth Then
                    ' With text shown, the room left after the first digit is divided by 96, which
                    ' is 95 modules plus one gap module. E.g. width 300 and text width 8 give
                    ' floor(292 / 96) = 3 pixels per module. Below 96 pixels the width stays 1, so
                    ' modules never become zero pixels wide.
                    If width - textWidth < chars.Length + 1 Then ' check for single pixel scaling factor
                        moduleWidth = 1  ' to allow maximum size bar code in selected region
                    Else
                        moduleWidth = CInt(Math.Floor((width - textWidth) / (chars.Length + 1)))
                    End If
                Else
                    moduleWidth = 1
                    ' scaleX only enlarges. Values up to 1 keep one pixel per module, and larger
                    ' ones are truncated, e.g. 2.7 gives 2.
                    If scaleX > 1 Then moduleWidth = CInt(Math.Floor(scaleX))
                End If
                ' Second measurement, of all 13 digits. rc.Bottom now holds the text height, which
                ' the bar heights and the text boxes below rely on.
                NativeInterop.NativeMethods.SetRect(rc, 0, 0, 0, 0)
                Rendering.GridHelpers.DrawTextNative(hdc, digits, -1, rc, 1056)
                ' If fewer than 15*scaleY pixels of bar would remain, setting textWidth to 0 drops
                ' both the printed digits and the reserved left margin. Every later step tests
                ' textWidth = 0 to decide whether text is shown.
                If height - rc.Bottom < 15 * scaleY Then textWidth = 0
            Else
                textWidth = 0
                If fitWidth Then
                    If width < chars.Length Then ' and for the same reasons
                        moduleWidth = 1
                    Else
                        ' Without text, the full width is split over the 95 modules, e.g. width
                        ' 200 gives floor(200 / 95) = 2.
                        moduleWidth = CInt(Math.Floor(width / chars.Length))
                    End If
                Else
                    moduleWidth = 1
                    If scaleX > 1 Then moduleWidth = CInt(Math.Floor(scaleX))
                End If
            End If
            ' Values 0 and 1 start at x. Values 2 and 3 centre or right-align the 95 modules
            ' within the width left after the text margin.
            Select Case align
                Case 0, 1
                    startX = x
                Case 2 'center
                    ' E.g. x 10, width 300, textWidth 8, moduleWidth 3: 10 + (292 - 285) / 2 =
                    ' 13.5, which CInt rounds to the even value 14.
                    startX = CInt(x + ((width - textWidth) - ((95) * moduleWidth)) / 2)
                Case 3 'right
                    startX = x + (width - textWidth) - ((95) * moduleWidth)
            End Select

            barHeight = 0

            ' Bars begin one module past the text margin; this is the extra module counted in the
            ' 96 above.
            posX = startX + textWidth + moduleWidth
            For i = 0 To chars.Length - 1
                ' Indices 0, 2, 46, 48, 92 and 94 are the dark modules of the three guard
                ' patterns. These are shortened by only half of (text height - 4), so they reach
                ' lower than the data bars, which lose the full text height - 4. E.g. height 60
                ' and text height 16 give guards 54 and data bars 48.
                If (i = 0) Or (i = 2) Or (i = 46) Or (i = 48) Or (i = 92) Or (i = 94) Then
                    barHeight = height - Rendering.GridHelpers.ChooseInt(textWidth = 0, 0, CInt((rc.Bottom - 4) / 2))
                Else
                    barHeight = height - Rendering.GridHelpers.ChooseInt(textWidth = 0, 0, rc.Bottom - 4)
                End If
                ' Only dark modules are filled. Light modules just advance posX and leave the
                ' background showing.
                If chars(i) = "1"c Then
                    ' hFont is passed here and to SetTextColor below, so the same value colours
                    ' both bars and text.
                    Rendering.GridHelpers.FillRectangleByRect(hdc, posX, y, moduleWidth, barHeight, hFont)
                End If
                posX = posX + moduleWidth
            Next i
            If textWidth > 0 Then
                ' SetTextColor returns the previous colour. It is kept in oldFont and restored
                ' after the digits, so the device context's text colour is left as it was found.
                oldFont = NativeInterop.NativeMethods.SetTextColor(hdc, hFont)
                rc.Left = startX
                rc.Right = rc.Left + textWidth
                ' rc.Top uses the measured text height still in rc.Bottom, so it must be set
                ' before rc.Bottom is overwritten on the next line. The box runs from one text
                ' height above the bottom of the area to 3 pixels below it.
                rc.Top = y + height - rc.Bottom
                rc.Bottom = y + height + 3
                Rendering.GridHelpers.DrawTextNative(hdc, digits.Substring(0, 1), 1, rc, 41)
                For i = 1 To 6
                    ' Digit i (1 to 6) is drawn in a box 7 modules wide starting (i - 1) * 7 + 5
                    ' modules right of the margin, e.g. i = 2 starts 12 modules in.
                    rc.Left = startX + textWidth + (((i - 1) * 7) + 5) * moduleWidth
                    rc.Right = rc.Left + (7) * moduleWidth
                    Rendering.GridHelpers.DrawTextNative(hdc, digits.Substring(i, 1), 1, rc, 41)
                Next i
                For i = 7 To 12
                    ' Right-half digits use boxes starting 51 modules in, e.g. i = 7 at 51 and i =
                    ' 12 at 86 modules.
                    rc.Left = startX + textWidth + (((i - 7) * 7) + 51) * moduleWidth
                    rc.Right = rc.Left + (7) * moduleWidth
                    Rendering.GridHelpers.DrawTextNative(hdc, digits.Substring(i, 1), 1, rc, 41)
                Next i
                NativeInterop.NativeMethods.SetTextColor(hdc, oldFont)
            End If
            Return True
        End Function

        'Code39
        '
        'hdc - device context to draw into.
        'x, y - coordinates in the cell of the point where the barcode is drawn.
        'width - maximum width of the barcode in pixels.
        'height - maximum height of the barcode in pixels.
        'data - text to be encoded.
        'showText - True to display readable data below the bar code.
        'fitWidth - True to scale the bar code to the available width.
        'hFont - font used to draw the readable data.
        'align - alignment (Left Top, Center Top, Right Top)
        'scaleX - horizontal scaling factor.
        'scaleY - vertical scaling factor.
        Public Function DrawCode39(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal data As String, ByVal showText As Boolean, ByVal fitWidth As Boolean, ByVal hFont As Integer, ByVal align As Integer, ByVal scaleX As Single, ByVal scaleY As Single) As Boolean
            Dim chars As Char(), showLabel As Boolean
            Dim i As Integer, barHeight As Integer, startX As Integer, oldFont As Integer, moduleWidth As Integer, posX As Integer
            Dim rc As NativeInterop.NativeMethods.Rect
            Dim encoded As String

            'make sure the value is within scope
            encoded = ""
            ' Len returns 0 for a Nothing string, so Nothing data also returns False here, as does
            ' an empty drawing area.
            If Len(data) = 0 Or width <= 0 Or height <= 0 Then Return False
            ' Nothing means data held a '*' or a character without a pattern, and then nothing is
            ' drawn.
            encoded = Code39Pattern(data)
            If encoded Is Nothing Then Return False
            chars = Nothing
            chars = encoded.ToCharArray()

            ' calculate scaling factor to fit fully available space for the bar code.
            If fitWidth Then ' check for single pixel scaling factor
                ' E.g. "A1" becomes start, A, 1, stop: 4 patterns of 13 = 52 modules. Width 200
                ' then gives floor(200 / 52) = 3, and widths under 52 fall back to 1 pixel per
                ' module.
                If width < chars.Length Then
                    moduleWidth = 1  ' to allow maximum size bar code in selected region
                Else
                    moduleWidth = CInt(Math.Floor(width / chars.Length))
                End If
            Else
                moduleWidth = 1
                If scaleX > 1 Then moduleWidth = CInt(Math.Floor(scaleX))
            End If

            Select Case align
                Case 0, 1
                    startX = x
                Case 2
                    ' Centre and right alignment use the full pattern width chars.Length *
                    ' moduleWidth, because Code 39 reserves no text margin beside the bars.
                    startX = CInt(x + (width - chars.Length * moduleWidth) / 2)
                Case 3
                    startX = x + width - chars.Length * moduleWidth
            End Select

            ' The whole label is measured at once. showLabel stays False when showText is False,
            ' so the bars then take the full height.
            If showText Then
                NativeInterop.NativeMethods.SetRect(rc, 0, 0, 0, 0)
                Rendering.GridHelpers.DrawTextNative(hdc, data, -1, rc, 1056)
                If height - rc.Bottom < 15 * scaleY Then
                    showLabel = False
                Else
                    showLabel = True
                End If
            End If
            If showLabel Then
                ' Bars stop text height - 4 pixels above the bottom, so they overlap the top 4
                ' pixels of the label box, which starts at y + barHeight.
                barHeight = height - rc.Bottom + 4
            Else
                barHeight = height
            End If
            posX = startX
            For i = 0 To chars.Length - 1
                If chars(i) = "1"c Then
                    Rendering.GridHelpers.FillRectangleByRect(hdc, posX, y, moduleWidth, barHeight, hFont)
                End If
                posX = posX + moduleWidth
            Next i
            If showLabel Then
                oldFont = NativeInterop.NativeMethods.SetTextColor(hdc, hFont)
                rc.Left = startX
                ' The label box spans the drawn symbol width and runs from the bottom of the bars
                ' to 3 pixels below the area.
                rc.Right = rc.Left + chars.Length * moduleWidth
                rc.Top = y + barHeight
                rc.Bottom = y + height + 3
                Rendering.GridHelpers.DrawTextNative(hdc, data, -1, rc, 41)
                NativeInterop.NativeMethods.SetTextColor(hdc, oldFont)
            End If
            Return True
        End Function

        ''' <summary>
        ''' The Code 39 modules of data framed by "*" start and stop, "1" dark and "0" light, or
        ''' Nothing when data holds a "*" or a character outside the table.
        ''' </summary>
        Friend Function Code39Pattern(ByVal data As String) As String
            Dim chars As Char(), found As Boolean, withStartStop As Boolean, i As Integer
            Dim encoded As String = ""
            Dim upper As String = ""
            ' Upper-casing lets lower-case letters use the upper-case table entries; every other
            ' character must match a key exactly.
            upper = data.ToUpper
            chars = upper.ToCharArray()

            withStartStop = True
            If withStartStop Then
                ' Start character. E.g. data "a1" becomes * A 1 *, and empty data yields only the
                ' start and stop patterns.
                encoded = encoded & Code39Patterns("*")
            End If

            For i = 0 To chars.Length - 1
                ' '*' is reserved for start and stop, so one inside data makes the whole result
                ' Nothing.
                If withStartStop And (chars(i) = "*"c) Then
                    Return Nothing
                End If

                ' A character without a table entry, such as '#' or '@', returns Nothing for the
                ' whole string; it is not skipped.
                found = Code39Patterns.ContainsKey(chars(i).ToString())
                If found Then
                    ' Hashtable values come back as Object, and ToString makes the concatenation a
                    ' plain string join.
                    encoded = encoded & Code39Patterns(chars(i).ToString()).ToString
                Else
                    Return Nothing
                End If
            Next i
            If withStartStop Then
                encoded = encoded & Code39Patterns("*")
            End If
            Return encoded
        End Function

        '*******************************************************************
        'Code128
        '
        'codeSet - 1 = set A, 2 = set B, 3 = set C, 4 = set C with FNC1 (EAN-128)
        '*******************************************************************
        Public Function DrawCode128(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal codeSet As Integer, ByVal data As String, ByVal showText As Boolean, ByVal fitWidth As Boolean, ByVal hFont As Integer, ByVal align As Integer, ByVal scaleX As Single, ByVal scaleY As Single) As Boolean
            ' A Nothing pattern from Code128Pattern (a character outside the set, an odd digit
            ' count or an unknown codeSet) makes DrawWidths return False.
            If Len(data) = 0 Or width <= 0 Or height <= 0 Then Return False
            Return DrawWidths(hdc, x, y, width, height, Code128Pattern(codeSet, data), data, showText, fitWidth, hFont, align, scaleX, scaleY)
        End Function

        ''' <summary>
        ''' The Code 128 bar and space widths of data in codeSet, start, checksum and stop
        ''' included, or Nothing when data does not fit the set.
        ''' </summary>
        Friend Function Code128Pattern(ByVal codeSet As Integer, ByVal data As String) As String
            Dim chars As Char(), found As Boolean, i As Integer
            Dim checksum As Integer = 0, value As Integer = 0
            Dim values As IList(Of Integer)
            Dim rest As String = data
            Dim pattern As String = ""
            values = New List(Of Integer)

            ' checksum starts as the start symbol's value (103 for A, 104 for B, 105 for C). The
            ' same value later indexes Code128Patterns when the start pattern is inserted.
            Select Case codeSet
                Case 1
                    checksum = 103
                    Do Until rest.Length = 0
                        ' One character per symbol. Any character missing from set A, including
                        ' every lower-case letter, returns Nothing.
                        found = Code128SetA.ContainsKey(rest.Substring(0, 1))
                        If found Then
                            value = CInt(Code128SetA(rest.Substring(0, 1)))
                        Else
                            Return Nothing
                        End If
                        pattern = pattern & Code128Patterns(value)
                        values.Add(value)
                        rest = rest.Remove(0, 1)
                    Loop
                Case 2
                    checksum = 104
                    Do Until rest.Length = 0
                        ' Same as set A but looked up in the wider set B table.
                        found = Code128SetB.ContainsKey(rest.Substring(0, 1))
                        If found Then
                            value = CInt(Code128SetB(rest.Substring(0, 1)))
                        Else
                            Return Nothing
                        End If
                        pattern = pattern & Code128Patterns(value)
                        values.Add(value)
                        rest = rest.Remove(0, 1)
                    Loop

                Case 3
                    checksum = 105
                    ' Set C packs two digits per symbol, so an odd length returns Nothing. E.g.
                    ' "1234" gives the values 12 and 34.
                    If (rest.Length And 1) <> 0 Then Return Nothing
                    chars = rest.ToCharArray
                    For i = 0 To chars.Length - 1
                        If (chars(i) < "0"c Or chars(i) > "9"c) Then
                            Return Nothing
                        End If
                    Next i
                    ' Every pair is already known to be two digits, so IsNumeric succeeds and the
                    ' parsed value is in the range 0 to 99.
                    Do Until rest.Length = 0
                        If IsNumeric(rest.Substring(0, 2)) Then
                            value = Integer.Parse(rest.Substring(0, 2))
                        Else
                            Return Nothing
                        End If
                        pattern = pattern & Code128Patterns(value)
                        values.Add(value)
                        rest = rest.Remove(0, 2)
                    Loop
                Case 4
                    checksum = 105
                    If (rest.Length And 1) <> 0 Then Return Nothing
                    ' Only the digits are checked: "\F" markers are removed for this test but kept
                    ' in rest for the loop. The length test above counts each "\F" as two
                    ' characters.
                    chars = rest.Replace("\F", "").ToCharArray
                    For i = 0 To chars.Length - 1
                        If (chars(i) < "0"c Or chars(i) > "9"c) Then
                            Return Nothing
                        End If
                    Next i
                    ' FNC1 (value 102, same widths as Code128Patterns(102)) goes first and takes
                    ' weight 1 in the checksum. "\F" in data is a further FNC1, the separator
                    ' between two fields, so each field must hold an even count of digits.
                    values.Add(102)
                    pattern = pattern & "411131"
                    Do Until rest.Length = 0
                        ' A "\F" takes the place of one digit pair and is removed as two
                        ' characters. A "\F" at an odd offset reaches IsNumeric as a digit plus a
                        ' backslash and returns Nothing, e.g. "1\F234".
                        If rest.StartsWith("\F") Then
                            value = 102
                        ElseIf IsNumeric(rest.Substring(0, 2)) Then
                            value = Integer.Parse(rest.Substring(0, 2))
                        Else
                            Return Nothing
                        End If
                        pattern = pattern & Code128Patterns(value)
                        values.Add(value)
                        rest = rest.Remove(0, 2)
                    Loop

            End Select

            ' Empty data, or a codeSet outside 1 to 4, leaves values empty and returns Nothing.
            ' Set 4 always holds the leading 102, so it passes this test.
            If values.Count = 0 Then Return Nothing
            ' The start pattern goes in front only now, once the Select has fixed which start
            ' value applies.
            pattern = pattern.Insert(0, Code128Patterns(checksum))

            ' Each value is weighted by its position, from 1 upward, added to the start value, and
            ' the total is taken Mod 103. E.g. set B "AB": 104 + 33*1 + 34*2 = 205, and 205 Mod
            ' 103 = 102. Set 4 "12\F34": 105 + 102*1 + 12*2 + 102*3 + 34*4 = 673, and Mod 103 that
            ' is 55.
            For i = 0 To values.Count - 1
                checksum = checksum + (values(i) * (i + 1))
            Next i
            checksum = checksum Mod 103
            ' The checksum symbol and the fixed stop widths close the pattern. Every width is a
            ' single digit, which is what DrawWidths relies on when it reads one character per
            ' element.
            pattern = pattern & Code128Patterns(checksum) & "2331112"
            Return pattern
        End Function

        ''' <summary>
        ''' Draws bar and space widths in modules, starting with a bar (Code 128, Interleaved 2 of
        ''' 5). A pattern of Nothing draws nothing and returns False.
        ''' </summary>
        Private Function DrawWidths(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal pattern As String, ByVal data As String, ByVal showText As Boolean, ByVal fitWidth As Boolean, ByVal hFont As Integer, ByVal align As Integer, ByVal scaleX As Single, ByVal scaleY As Single) As Boolean
            ' Nothing from a pattern builder is the only failure checked here; both callers shown
            ' already reject empty data and a non-positive width or height.
            If pattern Is Nothing Then Return False
            Dim chars As Char(), showLabel As Boolean, i As Integer
            Dim barHeight As Integer, startX As Integer, oldFont As Integer, barWidth As Integer
            Dim moduleWidth As Integer, totalModules As Integer, posX As Integer
            Dim rc As NativeInterop.NativeMethods.Rect
            chars = Nothing
            chars = pattern.ToCharArray

            ' Widths are single digits, so the symbol length in modules is the sum of the
            ' characters. E.g. set B "AB" is 4 symbols of 11 plus the 13-module stop = 57 modules.
            totalModules = 0
            For i = 0 To chars.Length - 1
                totalModules = totalModules + Integer.Parse(chars(i).ToString)
            Next i

            ' calculate scaling factor to fit fully available space for the bar code.
            If fitWidth Then
                ' E.g. 57 modules in width 200 give floor(200 / 57) = 3 pixels per module; widths
                ' under 57 pixels stay at 1.
                If width < totalModules Then
                    moduleWidth = 1  ' to allow maximum size bar code in selected region
                Else
                    moduleWidth = CInt(Math.Floor(width / totalModules))
                End If
            Else
                moduleWidth = 1
                If scaleX > 1 Then moduleWidth = CInt(Math.Floor(scaleX))
            End If

            'align the barcode in the frame
            Select Case align
                Case 0, 1
                    startX = x
                Case 2
                    ' Centring splits the unused pixels evenly, e.g. x 0, width 200, 57 modules of
                    ' 3: (200 - 171) / 2 = 14.5, which CInt rounds to 14.
                    startX = CInt(x + (width - totalModules * moduleWidth) / 2)
                Case 3
                    startX = x + width - totalModules * moduleWidth
            End Select

            ' Label handling matches DrawCode39: the text is measured as a whole and dropped when
            ' under 15*scaleY pixels of bars would remain.
            If showText Then
                NativeInterop.NativeMethods.SetRect(rc, 0, 0, 0, 0)
                Rendering.GridHelpers.DrawTextNative(hdc, data, -1, rc, 1056)
                If height - rc.Bottom < 15 * scaleY Then
                    showLabel = False
                Else
                    showLabel = True
                End If
            End If

            If showLabel Then
                barHeight = height - rc.Bottom + 4
            Else
                barHeight = height
            End If

            posX = startX
            For i = 0 To chars.Length - 1
                ' Even positions are bars and odd ones spaces, and every width advances posX. Both
                ' builders give an odd count of widths starting with a bar: Code 128 has 6 per
                ' symbol plus the 7-width stop, and Interleaved 2 of 5 has 4 + 10 per pair + 3. So
                ' the last element is a bar too.
                barWidth = Integer.Parse(chars(i).ToString) * moduleWidth
                If i Mod 2 = 0 Then
                    Rendering.GridHelpers.FillRectangleByRect(hdc, posX, y, barWidth, barHeight, hFont)
                End If
                posX = posX + barWidth
            Next i

            If showLabel Then
                oldFont = NativeInterop.NativeMethods.SetTextColor(hdc, hFont)
                rc.Left = startX
                ' The label box spans exactly the drawn symbol, totalModules * moduleWidth pixels,
                ' so centred text lines up with the bars.
                rc.Right = rc.Left + (totalModules * moduleWidth)
                rc.Top = y + barHeight
                rc.Bottom = y + height + 3
                Rendering.GridHelpers.DrawTextNative(hdc, data, -1, rc, 41)
                NativeInterop.NativeMethods.SetTextColor(hdc, oldFont)
            End If
            Return True
        End Function

        '*******************************************************************
        'Interleaved 2 of 5: same parameters as DrawCode39.
        '*******************************************************************
        Public Function DrawInterleaved2of5(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal data As String, ByVal showText As Boolean, ByVal fitWidth As Boolean, ByVal hFont As Integer, ByVal align As Integer, ByVal scaleX As Single, ByVal scaleY As Single) As Boolean
            ' Same flow as DrawCode128. Interleaved2of5Pattern returns Nothing for odd-length or
            ' non-digit data, and DrawWidths then returns False.
            If Len(data) = 0 Or width <= 0 Or height <= 0 Then Return False
            Return DrawWidths(hdc, x, y, width, height, Interleaved2of5Pattern(data), data, showText, fitWidth, hFont, align, scaleX, scaleY)
        End Function

        ''' <summary>
        ''' Bar and space widths, narrow 1 and wide 3 modules: start 1111, then the digits in pairs,
        ''' the first of a pair in the five bars and the second in the five spaces between them,
        ''' then stop 311. No check digit is added. Nothing for an odd count or a non-digit.
        ''' </summary>
        Friend Function Interleaved2of5Pattern(ByVal data As String) As String
            ' Five widths per digit 0-9, bars or spaces alike.
            Const Widths As String = "11331311131311333111113133131113311111333113113131"
            ' Start: four narrow elements, bar, space, bar, space.
            Dim pattern As String = "1111"
            ' Digits are taken in pairs, so an odd count such as "123" returns Nothing.
            If (data.Length And 1) <> 0 Then Return Nothing
            For Each c As Char In data
                If c < "0"c Or c > "9"c Then Return Nothing
            Next
            For i As Integer = 0 To data.Length - 1 Step 2
                For k As Integer = 0 To 4
                    ' For each of the five positions k, one bar width from the pair's first digit
                    ' and one space width from its second are appended, so a pair adds ten widths.
                    ' Digit d's five widths sit at Widths indices d*5 to d*5+4, e.g. digit 7 at 35
                    ' to 39.
                    pattern = pattern & Widths.Chars((Asc(data.Chars(i)) - 48) * 5 + k) & Widths.Chars((Asc(data.Chars(i + 1)) - 48) * 5 + k)
                Next k
            Next i
            ' Stop: wide bar, narrow space, narrow bar. E.g. "12" yields 4 + 10 + 3 = 17 widths.
            Return pattern & "311"
        End Function

        ''' <summary>
        ''' Check digit over the digit characters of text. The weights alternate 1, 3, 1 and so on
        ''' from the left, and the result is what brings the weighted sum up to a multiple of 10.
        ''' </summary>
        Private Function CheckDigit(ByVal text As String) As Char
            Dim c As Char
            Dim weight As Integer
            Dim sum As Integer = 0
            weight = 1
            For Each c In text
                If "0123456789".IndexOf(c) >= 0 Then
                    ' Asc(c) - 48 is the digit's value. Non-digits neither add to the sum nor
                    ' advance the weight.
                    sum = sum + (Asc(c) - 48) * weight
                    weight = Rendering.GridHelpers.ChooseInt(weight = 1, 3, 1)
                End If
            Next
            ' Mod binds tighter than minus, so this is 10 - (sum Mod 10), a value from 1 to 10,
            ' and the 11-character string maps 10 back to '0'. E.g. 400638133393 has weighted sum
            ' 89, and 10 - 9 = 1 gives '1'.
            Return "01234567890".Chars(10 - sum Mod 10)
        End Function
    End Module
End Namespace
