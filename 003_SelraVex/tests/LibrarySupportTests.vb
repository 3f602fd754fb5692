''' <summary>
''' Checks two library helpers in isolation: the comparer's four modes on text, dates and numbers,
''' and the PDF writer's file layout read back as ASCII text. The PDF test writes a two-page file to
''' a temp path, then walks its cross-reference table to check every object offset.
''' </summary>
Public Class LibrarySupportTests

    <Fact>
    Public Sub ComparerOrdersTextWithoutCaseDatesAndNumbers()
        Assert.True(New ComparisonHelpers.VisualBasicComparer(0).Compare("b", "A") > 0)
        Assert.True(New ComparisonHelpers.VisualBasicComparer(1).Compare("2024-01-02", "2023-12-31") > 0)
        Assert.True(New ComparisonHelpers.VisualBasicComparer(2).Compare("9", "10") < 0)
        ' Mode 3 compares "9" and "10" as equal, while mode 2 above puts 9 before 10.
        Assert.Equal(0, New ComparisonHelpers.VisualBasicComparer(3).Compare("9", "10"))
    End Sub

    <Fact>
    Public Sub PdfWriterWritesOnePagePerImageWithExactOffsets()
        Dim path As String = IO.Path.GetTempFileName()
        Dim pdf As New PdfExport.Writer.PdfDocument()
        pdf.SetFilePath(path)
        pdf.SetPageWidth(100) : pdf.SetPageHeight(50)
        pdf.SetImageWidth(1) : pdf.SetImageHeight(1)
        pdf.SetPageCount(2)
        Assert.True(pdf.CreateFile())
        Dim data As Byte() = {1, 3, 0, 252, 255, 0, 0, 0}
        pdf.WriteImage(0, data)
        pdf.WriteImage(1, data)
        Assert.True(pdf.Save())

        Dim text As String = Encoding.ASCII.GetString(File.ReadAllBytes(path))
        Assert.StartsWith("%PDF-1.1", text)
        Assert.Contains("/Count 2", text)
        ' Every xref entry points at the start of its own "n 0 obj" line.
        Dim xref As Integer = text.IndexOf(vbLf & "xref" & vbLf) + 1
        ' The 9 letters of "startxref" and the line feed after them make 10, so the offset is left
        ' alone on the first line.
        Dim startxref As Integer = CInt(text.Substring(text.LastIndexOf("startxref") + 10).Split(Chr(10))(0))
        Assert.Equal(xref, startxref)
        Dim lines As String() = text.Substring(xref).Split(Chr(10))
        Dim count As Integer = CInt(lines(1).Split(" "c)(1))
        For id As Integer = 1 To count - 1
            ' Each entry starts with a 10-digit byte offset.
            Dim offset As Integer = CInt(lines(2 + id).Substring(0, 10))
            Assert.StartsWith(id & " 0 obj", text.Substring(offset))
        Next
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(text, "/Type /Page" & vbLf).Count)
        ' The zlib checksum is the Adler-32 of the inflated bytes, three zeros: 00 03 00 01.
        Assert.Contains(Chr(0) & Chr(3) & Chr(0) & Chr(1) & vbLf & "endstream", text)
        File.Delete(path)
    End Sub

End Class
