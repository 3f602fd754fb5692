Public Class BarcodeTests

    ' The checksum symbol stands just before the 7-width stop pattern.
    Private Shared Function ChecksumOf(ByVal pattern As String) As String
        Return pattern.Substring(pattern.Length - 13, 6)
    End Function

    <Fact>
    Public Sub Code39FramesUpperCasedDataWithStartAndStop()
        BarcodeRendering.BarcodeRenderer.InitBarcodes()
        Assert.Equal("1001011011010" & "1101010010110" & "1101001010110" & "1001011011010", BarcodeRendering.BarcodeRenderer.Code39Pattern("a1"))
    End Sub

    ' Demo 12's texts: sums 103 + weighted values give checksum values 15, 62 and 23.
    <Fact>
    Public Sub Code128ChecksumWeighsEachSymbolByItsPosition()
        BarcodeRendering.BarcodeRenderer.InitBarcodes()
        Dim setA = BarcodeRendering.BarcodeRenderer.Code128Pattern(1, "123-456-7890")
        Assert.StartsWith("211412", setA)
        Assert.Equal("113222", ChecksumOf(setA))
        Assert.Equal("431111", ChecksumOf(BarcodeRendering.BarcodeRenderer.Code128Pattern(2, "FLEX-20220101")))
        Dim setC = BarcodeRendering.BarcodeRenderer.Code128Pattern(3, "20220101001010020001")
        Assert.Equal(6 * 12 + 7, setC.Length)
        Assert.Equal("312131", ChecksumOf(setC))
    End Sub

    <Fact>
    Public Sub Ean128PutsFnc1FirstAndInPlaceOfTheFieldSeparator()
        BarcodeRendering.BarcodeRenderer.InitBarcodes()
        Dim ean = BarcodeRendering.BarcodeRenderer.Code128Pattern(4, "0199310095000358\F3008")
        ' Start C, FNC1, 8 digit pairs, FNC1, 2 digit pairs, checksum 102 (FNC1's widths), stop.
        Assert.Equal("211232411131", ean.Substring(0, 12))
        Assert.Equal("411131", ean.Substring(6 * 10, 6))
        Assert.Equal(6 * 14 + 7, ean.Length)
        Assert.Equal("411131", ChecksumOf(ean))
        Assert.Null(BarcodeRendering.BarcodeRenderer.Code128Pattern(4, "123\F4"))
    End Sub

    <Fact>
    Public Sub Interleaved2of5PutsThePairsFirstDigitInBarsAndSecondInSpaces()
        ' 1 is wide-narrow-narrow-narrow-wide, 2 narrow-wide-narrow-narrow-wide.
        Assert.Equal("1111" & "3113111133" & "311", BarcodeRendering.BarcodeRenderer.Interleaved2of5Pattern("12"))
        Assert.Null(BarcodeRendering.BarcodeRenderer.Interleaved2of5Pattern("123"))
        Assert.Null(BarcodeRendering.BarcodeRenderer.Interleaved2of5Pattern("1a"))
    End Sub

    ' 25 bytes need version 2 (25 modules) at M. Format bit 13, at row 8 column 1, is the low
    ' bit of the level (L 01, M 00), so it is dark for L and light for M.
    <Fact>
    Public Sub QRCodeHoldsTheSymbolWithoutQuietZoneAndItsCorrectionLevel()
        Dim qr = BarcodeEncoding.BarcodeEncoder.Encode("http://www.sample.example", SelraVex.CorrectionLevelEnum.M)
        Assert.Equal(25, qr.GetModuleCount())
        Assert.True(qr.Modules(0, 0))
        Assert.False(qr.Modules(8, 1))
        Assert.True(BarcodeEncoding.BarcodeEncoder.Encode("http://www.sample.example", SelraVex.CorrectionLevelEnum.L).Modules(8, 1))
    End Sub

End Class
