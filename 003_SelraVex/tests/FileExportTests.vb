''' <summary>
''' Builds a small sheet, writes it through each of the grid's save and export paths into temp
''' files, and reads the result back. The grid's own file format and its XML export are checked by
''' loading into a fresh grid and saving again, so the second output must equal the first. CSV and
''' HTML are checked as text. The Excel file is checked by walking the BIFF records inside its
''' compound file. One test also checks that opening a file of another kind fails and leaves the
''' sheet as it was.
''' </summary>
Public Class FileExportTests

    ''' <summary>
    ''' A 4 x 4 sheet with one fixed row and one fixed column. Its texts are picked to need
    ''' escaping: a comma for CSV, and double quotes and angle brackets for CSV and HTML.
    ''' </summary>
    Private Shared Function SmallSheet() As Grid
        Dim g As New Grid()
        g.Rows = 4 : g.Cols = 4
        g.FixedRows = 1 : g.FixedCols = 1
        g.Cell(1, 1).Text = "a,b"
        g.Cell(1, 2).Text = "42"
        g.Cell(2, 1).Text = "say ""<hi>"""
        Return g
    End Function

    <Fact>
    Public Sub SavedSheetOpensBackUnchanged()
        ' Save, open in a new grid, then save again. Equal bytes in the two files show that the
        ' open-and-save cycle keeps the bold font, column width, merge and image key as well as
        ' the text.
        Dim first As String = Path.GetTempFileName(), second As String = Path.GetTempFileName()
        Using g As Grid = SmallSheet()
            g.Cell(1, 1).FontBold = True
            g.Column(2).Width = 123
            g.Range(2, 2, 3, 3).Merge()
            g.Images.Add(New Drawing.Bitmap(3, 2), "pic")
            g.Cell(3, 1).SetImage("pic")
            Assert.True(g.SaveFile(first))
        End Using
        Using g As New Grid()
            Assert.True(g.OpenFile(first))
            Assert.Equal("say ""<hi>""", g.Cell(2, 1).Text)
            Assert.Equal(123, CInt(g.Column(2).Width))
            Assert.Equal("pic", g.Cell(3, 1).ImageKey)
            ' Saving what was opened gives the same bytes: text, formats, merges, widths and images.
            Assert.True(g.SaveFile(second))
        End Using
        Assert.Equal(File.ReadAllBytes(first), File.ReadAllBytes(second))
    End Sub

    <Fact>
    Public Sub OpenRefusesAFileOfAnotherKindAndKeepsTheSheet()
        ' Plain comma-separated text, which OpenFile must reject.
        Dim other As String = Path.GetTempFileName()
        File.WriteAllText(other, "a,b" & vbCrLf & "c,d" & vbCrLf)
        ' OpenFile shows a modal message box and blocks. The timer fires every 100 ms on the
        ' message loop and closes any modal form, so the call can return.
        Using g As Grid = SmallSheet(), answer As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
            ' The grid says so in a message box, which the user closes.
            AddHandler answer.Tick, Sub()
                                        For Each box As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(f) f.Modal).ToArray()
                                            box.Close()
                                        Next
                                    End Sub
            Assert.False(g.OpenFile(other))
            Assert.Equal("a,b", g.Cell(1, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExportedXmlLoadsBack()
        ' Export, load into an empty grid, then export again.
        Dim first As String = Path.GetTempFileName(), second As String = Path.GetTempFileName()
        Using g As Grid = SmallSheet()
            Assert.True(g.ExportToXML(first))
        End Using
        Using g As New Grid()
            Assert.True(g.LoadFromXML(first))
            Assert.Equal("a,b", g.Cell(1, 1).Text)
            Assert.True(g.ExportToXML(second))
        End Using
        ' The first section holds the time of writing; every other section comes back unchanged.
        Dim written As New Xml.XmlDocument, rewritten As New Xml.XmlDocument
        written.Load(first) : rewritten.Load(second)
        ' The first child of each document element is dropped before comparing. The two exports
        ' are written at different moments, so only this section would differ.
        written.DocumentElement.RemoveChild(written.DocumentElement.FirstChild)
        rewritten.DocumentElement.RemoveChild(rewritten.DocumentElement.FirstChild)
        Assert.Equal(written.OuterXml, rewritten.OuterXml)
    End Sub

    <Fact>
    Public Sub CsvQuotesFieldsAndHtmlEncodesText()
        ' The CSV holds only the three non-fixed rows and columns, so each line has 3 fields. The
        ' HTML row also has a first cell for the fixed column.
        Dim csv As String = Path.GetTempFileName(), html As String = Path.ChangeExtension(Path.GetTempFileName(), ".htm")
        Using g As Grid = SmallSheet()
            Assert.True(g.ExportToCSV(csv, False, False))
            Assert.True(g.ExportToHTML(html))
        End Using
        ' "a,b" is quoted for its comma. say "<hi>" is quoted with each inner quote doubled. Empty
        ' cells leave empty fields.
        Assert.Equal("""a,b"",42," & vbCrLf & """say """"<hi>"""""",," & vbCrLf & ",," & vbCrLf, File.ReadAllText(csv))
        Assert.Contains("<tr><td></td><td>a,b</td><td>42</td><td></td></tr>", File.ReadAllText(html))
        Assert.Contains("<td>say &quot;&lt;hi&gt;&quot;</td>", File.ReadAllText(html))
    End Sub

    <Fact>
    Public Sub ExcelFileHoldsTheCellsInTheWorkbookStreamOfACompoundFile()
        Dim xls As String = Path.ChangeExtension(Path.GetTempFileName(), ".xls")
        Using g As Grid = SmallSheet()
            Assert.True(g.ExportToExcel(xls, False, False))
        End Using
        ' The BIFF8 NUMBER and LABEL (UTF-16, shown quoted) records as "row,col:value", from sheet cell (0, 0).
        Dim cells As New List(Of String)
        ' The workbook is read from the "Workbook" stream of the compound file.
        Using root As OpenMcdf.RootStorage = OpenMcdf.RootStorage.OpenRead(xls), book As New BinaryReader(root.OpenStream("Workbook"))
            ' The first record must be BOF (0x809). The position is then reset so the loop reads
            ' BOF again as an ordinary record.
            Assert.Equal(&H809, CInt(book.ReadUInt16()))
            book.BaseStream.Position = 0
            ' Each BIFF record is a 2-byte id, a 2-byte length, then that many data bytes. The
            ' loop skips unknown records by reading and discarding their data.
            Do While book.BaseStream.Position < book.BaseStream.Length
                Dim id As Integer = book.ReadUInt16()
                Dim data As Byte() = book.ReadBytes(book.ReadUInt16())
                ' In both NUMBER (0x203) and LABEL (0x204), bytes 0 and 2 hold the row and column
                ' and byte 4 the format index. NUMBER keeps its double at byte 6. LABEL keeps its
                ' character count at byte 6 and a flags byte at 8, with the UTF-16 text starting
                ' at byte 9.
                If id = &H203 OrElse id = &H204 Then cells.Add(BitConverter.ToUInt16(data, 0) & "," & BitConverter.ToUInt16(data, 2) & ":" &
                    If(id = &H203, CStr(BitConverter.ToDouble(data, 6)), "'" & Encoding.Unicode.GetString(data, 9, BitConverter.ToUInt16(data, 6) * 2) & "'"))
            Loop
        End Using
        ' Grid cell (1, 1) lands at sheet cell (0, 0), so the fixed row and column are not
        ' exported. "42" is written as a NUMBER record, and the two texts as LABEL records.
        Assert.Equal({"0,0:'a,b'", "0,1:42", "1,0:'say ""<hi>""'"}, cells)
    End Sub

End Class
