''' <summary>
''' Calls internal helpers of the rendering, editing and barcode code directly, with no grid shown:
''' value choice and scaling, the numeric key check, the upper-case mask, the EAN-13 check digit and
''' the encoders' refusals. Protected and private members are reached through reflection with the
''' Hidden flags.
''' </summary>
Public Class RuntimeSupportTests

    ''' <summary>
    ''' Covers private and protected members, both shared and instance, so one set of flags reaches
    ''' protected handlers and private shared methods alike.
    ''' </summary>
    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance

    <Fact>
    Public Sub ChooseAndScaleHelpersPickByConditionAndRoundHalfToEven()
        Assert.Equal(700, Rendering.GridHelpers.ChooseInt(True, 700, 400))
        Assert.Equal(400, Rendering.GridHelpers.ChooseInt(False, 700, 400))
        ' 10 * 3 / 4 = 7.5 rounds to 8, and 5 * 1 / 2 = 2.5 rounds to 2, since a half goes to the
        ' even neighbour.
        Assert.Equal(8, Rendering.GridHelpers.ScaleValue(10, 3, 4))
        Assert.Equal(2, Rendering.GridHelpers.ScaleValue(5, 1, 2))
    End Sub

    Private Shared Function NumericKey(ByVal text As String, ByVal caret As Integer, ByVal key As Char, Optional ByVal maxLength As Integer = 10) As Integer
        Dim box As New System.Windows.Forms.TextBox With {.Text = text}
        box.SelectionStart = caret
        ' The separator is shared state, set on every call so the results do not depend on the
        ' machine's culture.
        Rendering.GridHelpers.DecimalSeparator = "."
        Return Rendering.GridHelpers.ValidateNumericKeyPress(box, key, maxLength, 2)
    End Function

    <Fact>
    Public Sub NumericKeyCheckRefusesKeysThatWouldBreakTheNumber()
        ' A return of 0 accepts the key, 2 refuses a digit past a limit (two decimals, or
        ' maxLength 4), and 1 refuses a misplaced or non-numeric key.
        Assert.Equal(0, NumericKey("12", 2, "3"c))
        Assert.Equal(2, NumericKey("3.14", 4, "5"c))
        Assert.Equal(2, NumericKey("1234", 4, "5"c, 4))
        ' 1 is returned for a digit before the minus, a minus not at the start, a second
        ' separator, a separator leaving three decimals, and a letter.
        Assert.Equal(1, NumericKey("-5", 0, "1"c))
        Assert.Equal(1, NumericKey("12", 1, "-"c))
        Assert.Equal(1, NumericKey("1.5", 3, "."c))
        Assert.Equal(1, NumericKey("12345", 2, "."c))
        Assert.Equal(1, NumericKey("12", 2, "x"c))
    End Sub

    <Fact>
    Public Sub UpperCaseMaskConvertsLowercaseAndRefusesPunctuation()
        Dim editor As New MaskedTextInput.MaskedTextEditor With {.Mask = 4}
        Dim press = Function(key As Char)
                        Dim e As New System.Windows.Forms.KeyPressEventArgs(key)
                        ' OnKeyPress is protected, so the key goes in through reflection, and the
                        ' same KeyPressEventArgs is read back for its changed KeyChar and Handled.
                        GetType(System.Windows.Forms.Control).GetMethod("OnKeyPress", Hidden).Invoke(editor.txtEditor, New Object() {e})
                        Return e
                    End Function
        Dim lower = press("a"c)
        Assert.Equal("A"c, lower.KeyChar)
        Assert.False(lower.Handled)
        Assert.True(press("-"c).Handled)
    End Sub

    <Fact>
    Public Sub Ean13CheckDigitWeighsDigitsOneThreeSkippingOthers()
        Dim checkDigit = GetType(BarcodeRendering.BarcodeRenderer).GetMethod("CheckDigit", Hidden)
        Assert.Equal("7"c, checkDigit.Invoke(Nothing, New Object() {"590123412345"}))
        ' The hyphen is skipped and gives the same digit, and twelve zeros give 0.
        Assert.Equal("7"c, checkDigit.Invoke(Nothing, New Object() {"59012-3412345"}))
        Assert.Equal("0"c, checkDigit.Invoke(Nothing, New Object() {"000000000000"}))
    End Sub

    ' Each refusal comes before anything is drawn, so no device context is needed.
    <Fact>
    Public Sub BarcodeEncodersRefuseDataTheirSymbologyCannotCarry()
        BarcodeRendering.BarcodeRenderer.InitBarcodes()
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawCode39(0, 0, 0, 200, 40, "A*B", False, True, 0, 0, 1, 1))
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawCode39(0, 0, 0, 200, 40, "A#B", False, True, 0, 0, 1, 1))
        ' The argument after the height picks the Code 128 mode. Mode 1 refuses a lowercase
        ' letter, and mode 3 refuses an odd count of digits and any letter.
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawCode128(0, 0, 0, 200, 40, 1, "a", False, True, 0, 0, 1, 1))
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawCode128(0, 0, 0, 200, 40, 3, "123", False, True, 0, 0, 1, 1))
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawCode128(0, 0, 0, 200, 40, 3, "12a4", False, True, 0, 0, 1, 1))
        ' EAN-13 refuses 11 digits, and it refuses a letter among 12 characters.
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawEan13(0, 0, 0, 200, 40, "12345678901", False, True, 0, 0, 1, 1))
        Assert.False(BarcodeRendering.BarcodeRenderer.DrawEan13(0, 0, 0, 200, 40, "12345678901a", False, True, 0, 0, 1, 1))
    End Sub

End Class
