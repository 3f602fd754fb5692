Namespace ExcelExport
    ''' <summary>
    ''' Builds the Workbook stream of a BIFF8 file with one worksheet: number and text cells, and
    ''' pictures from the grid's image list (JPEG or PNG) kept in the drawing group's blip store.
    ''' Rows and columns are 0-based sheet positions. The compound file around the stream is the
    ''' caller's: WriteTo writes the stream's bytes only.
    ''' </summary>
    Friend Class BiffWorkbookWriter
        Private ReadOnly _images As SelraVex.Images
        Private ReadOnly _sheetName As String
        Private ReadOnly _cells As New IO.MemoryStream
        Private _lastRow As Integer = -1
        Private _lastCol As Integer = -1
        ' Per picture: col1, dx1, row1, dy1, col2, dx2, row2, dy2 and the 1-based blip number.
        Private ReadOnly _anchors As New List(Of Integer())
        Private ReadOnly _blipKeys As New List(Of String)
        Private ReadOnly _blipRefs As New List(Of Integer)

        Friend Sub New(ByVal images As SelraVex.Images, ByVal sheetName As String)
            _images = images
            _sheetName = sheetName
        End Sub

        Friend Sub AddNumber(ByVal row As Integer, ByVal col As Integer, ByVal value As Double)
            Record(_cells, &H203, Pack(CUShort(row), CUShort(col), 15S, value))
            Extend(row, col)
        End Sub

        ''' <summary>A LABEL cell; BIFF8 holds at most 255 characters in it, the rest is cut off.</summary>
        Friend Sub AddText(ByVal row As Integer, ByVal col As Integer, ByVal text As String)
            If text.Length > 255 Then text = text.Substring(0, 255)
            Record(_cells, &H204, Pack(CUShort(row), CUShort(col), 15S, CUShort(text.Length), CByte(1), text))
            Extend(row, col)
        End Sub

        ''' <summary>
        ''' Places the picture under key between the top-left corner (row1, col1) and the bottom-right
        ''' corner (row2, col2); dx offsets are in 1/1024 of a column width, dy in 1/256 of a row height.
        ''' </summary>
        Friend Sub AddPicture(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal dx1 As Integer, ByVal dy1 As Integer, ByVal dx2 As Integer, ByVal dy2 As Integer, ByVal key As String)
            Dim blip As Integer = _blipKeys.IndexOf(key)
            If blip < 0 Then
                _blipKeys.Add(key)
                _blipRefs.Add(0)
                blip = _blipKeys.Count - 1
            End If
            _blipRefs(blip) += 1
            _anchors.Add(New Integer() {col1, dx1, row1, dy1, col2, dx2, row2, dy2, blip + 1})
        End Sub

        Private Sub Extend(ByVal row As Integer, ByVal col As Integer)
            _lastRow = Math.Max(_lastRow, row)
            _lastCol = Math.Max(_lastCol, col)
        End Sub

        Friend Sub WriteTo(ByVal output As IO.Stream)
            Dim book As New IO.MemoryStream
            Record(book, &H809, Pack(&H600S, 5S, &HDBBS, &H7CCS, 0, 6))
            Record(book, &H3D, Pack(0S, 0S, &H3A5CS, &H2328S, &H38S, 0S, 0S, 1S, &H258S))
            For i As Integer = 1 To 4
                Record(book, &H31, Pack(200S, 0S, &H7FFFS, 400S, 0S, 0, CByte(5), CByte(1), "Arial"))
            Next
            ' XF 0-14 are style formats, XF 15 the cell format every cell uses.
            For i As Integer = 0 To 15
                Record(book, &HE0, Pack(0S, 0S, If(i < 15, &HFFF5S, 1S), &H20S, 0S, 0, 0, &H20C0S))
            Next
            Record(book, &H293, Pack(&H8000S, CByte(0), CByte(&HFF)))
            Dim sheetOffsetAt As Long = book.Position + 4
            Record(book, &H85, Pack(0, 0S, CByte(_sheetName.Length), CByte(1), _sheetName))
            If _blipKeys.Count > 0 Then Record(book, &HEB, DrawingGroup())
            Record(book, &HA, New Byte() {})
            book.Position = sheetOffsetAt
            book.Write(BitConverter.GetBytes(CInt(book.Length)), 0, 4)
            book.WriteTo(output)

            Dim sheet As New IO.MemoryStream
            Record(sheet, &H809, Pack(&H600S, &H10S, &HDBBS, &H7CCS, 0, 6))
            Record(sheet, &H200, Pack(0, _lastRow + 1, 0S, CShort(_lastCol + 1), 0S))
            _cells.WriteTo(sheet)
            WriteDrawing(sheet)
            Record(sheet, &H23E, Pack(&H6B6S, 0S, 0S, 64, 0S, 0S, 0))
            Record(sheet, &HA, New Byte() {})
            sheet.WriteTo(output)
        End Sub

        ''' <summary>The drawing group: shape id bookkeeping and one blip store entry per picture key.</summary>
        Private Function DrawingGroup() As Byte()
            Dim store As New IO.MemoryStream
            For i As Integer = 0 To _blipKeys.Count - 1
                Dim picture As SelraVex.ImageItem = _images.Item(_blipKeys(i))
                Dim data As Byte() = IO.File.ReadAllBytes(picture.FilePath())
                Dim uid As Byte() = Security.Cryptography.MD5.Create().ComputeHash(data)
                Dim png As Boolean = (picture.GetFormat() = 6)
                Dim blip As Byte() = Pack(Header(If(png, &H6E00, &H46A0), If(png, &HF01E, &HF01D), 17 + data.Length), uid, CByte(&HFF), data)
                Dim type As Byte = CByte(If(png, 6, 5))
                Dim entry As Byte() = Pack(Header(2 Or (type << 4), &HF007, 36 + blip.Length), type, type, uid, CUShort(&HFF), blip.Length, _blipRefs(i), 0, 0, blip)
                store.Write(entry, 0, entry.Length)
            Next
            Dim shapes As Integer = _anchors.Count + 1
            Dim dgg As Byte() = Pack(Header(0, &HF006, 24), 1024 + shapes, 2, shapes, 1, 1, shapes + 1)
            Dim bstore As Byte() = Pack(Header(&HF Or (_blipKeys.Count << 4), &HF001, CInt(store.Length)), store.ToArray())
            Return Pack(Header(&HF, &HF000, dgg.Length + bstore.Length), dgg, bstore)
        End Function

        ''' <summary>
        ''' The sheet's drawing: a patriarch group shape, then one picture shape per anchor. Each
        ''' picture's records end an MSODRAWING record that an OBJ record follows.
        ''' </summary>
        Private Sub WriteDrawing(ByVal sheet As IO.Stream)
            Dim n As Integer = _anchors.Count
            For i As Integer = 0 To n - 1
                Dim a As Integer() = _anchors(i)
                Dim shape As Byte() = Pack(Header(&HF, &HF004, 64), Header(2 Or (75 << 4), &HF00A, 8), 1025 + i, &HA00,
                    Header(3 Or (1 << 4), &HF00B, 6), CUShort(&H4104), a(8),
                    Header(0, &HF010, 18), 0S, CUShort(a(0)), CUShort(a(1)), CUShort(a(2)), CUShort(a(3)), CUShort(a(4)), CUShort(a(5)), CUShort(a(6)), CUShort(a(7)),
                    Header(0, &HF011, 0))
                If i = 0 Then
                    shape = Pack(Header(&HF, &HF002, 72 + 72 * n), Header(1 << 4, &HF008, 8), n + 1, 1024 + n,
                        Header(&HF, &HF003, 48 + 72 * n), Header(&HF, &HF004, 40), Header(1, &HF009, 16), 0, 0, 0, 0, Header(2, &HF00A, 8), 1024, 5, shape)
                End If
                Record(sheet, &HEC, shape)
                Record(sheet, &H5D, Pack(&H15S, &H12S, 8S, CUShort(i + 1), &H6011S, 0, 0, 0, 7S, 2S, &HFFFFS, 8S, 2S, 0S, 0))
            Next
        End Sub

        Private Shared Function Header(ByVal verInstance As Integer, ByVal type As Integer, ByVal length As Integer) As Byte()
            Return Pack(CUShort(verInstance), CUShort(type), length)
        End Function

        ''' <summary>Little-endian bytes of the values in turn; strings as UTF-16, byte arrays as they are.</summary>
        Private Shared Function Pack(ByVal ParamArray values() As Object) As Byte()
            Dim ms As New IO.MemoryStream
            Dim w As New IO.BinaryWriter(ms)
            For Each v As Object In values
                If TypeOf v Is String Then
                    w.Write(System.Text.Encoding.Unicode.GetBytes(CStr(v)))
                Else
                    w.Write(v)
                End If
            Next
            Return ms.ToArray()
        End Function

        ''' <summary>A record holds at most 8224 data bytes; the rest follows in CONTINUE records.</summary>
        Private Shared Sub Record(ByVal output As IO.Stream, ByVal id As Integer, ByVal data As Byte())
            Dim pos As Integer = 0
            Do
                Dim n As Integer = Math.Min(8224, data.Length - pos)
                output.Write(BitConverter.GetBytes(CUShort(id)), 0, 2)
                output.Write(BitConverter.GetBytes(CUShort(n)), 0, 2)
                output.Write(data, pos, n)
                pos += n
                id = &H3C
            Loop While pos < data.Length
        End Sub
    End Class
End Namespace
