' Builds a PDF file of image pages by appending ASCII text and raw bytes to an in-memory stream,
' which is copied to the target file in one write at the end. Callers set the page count, sizes
' and path, then call InitFile, which writes the header, catalog, page tree and resources. They
' then call WriteImage once per page, and finally Save, which adds the page objects, a footer
' object and the cross-reference table. Object numbers are computed ahead of time from pageCount,
' so the number and order of these calls must match that arithmetic.
Imports System.IO
Imports System.Text

Namespace PdfWriting
    Friend Class PdfDocument

        Private pageWidth As Single
        Private pageHeight As Single
        Private imageWidth As Integer
        Private imageHeight As Integer
        Private filePath As String
        Private pdfTitle As String
        Private pageCount As Integer
        ''' <summary>
        ''' Number of the most recently started object. AddObject and NewPage increase it by one for
        ''' each object they begin.
        ''' </summary>
        Private objectCount As Integer
        ''' <summary>
        ''' Object number of the page tree, set by AddCatalog and referenced by every page NewPage
        ''' writes.
        ''' </summary>
        Private pagesObject As Integer
        Private fileWriter As System.IO.StreamWriter
        ''' <summary>
        ''' Holds the whole document until Save. Positions in it equal file positions because it is
        ''' written at the start of the file.
        ''' </summary>
        Private buffer As System.IO.MemoryStream
        ''' <summary>
        ''' Byte position in buffer of each object, in object-number order. AddXref reads these.
        ''' </summary>
        Private offsets As ArrayList

        Public Sub New()
            MyBase.New()
            offsets = New ArrayList
        End Sub

        Public Sub Close()
            Dispose(True)
        End Sub

        Protected Overrides Sub Finalize()
            Dispose(False)
        End Sub

        ''' <summary>
        ''' Only disposing closes the streams and suppresses finalization. The finalizer path only
        ''' releases the offsets list.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            offsets.Clear()
            offsets = Nothing
            If disposing Then
                If buffer IsNot Nothing Then buffer.Close()
                If fileWriter IsNot Nothing Then fileWriter.Close()
                GC.SuppressFinalize(Me)
            End If
        End Sub

        Public Function GetWidth() As Single
            Return pageWidth
        End Function

        Public Sub SetWidth(ByVal value As Single)
            pageWidth = value
        End Sub

        Public Function GetHeight() As Single
            Return pageHeight
        End Function

        Public Sub SetHeight(ByVal value As Single)
            pageHeight = value
        End Sub

        Public Function GetImageWidth() As Integer
            Return imageWidth
        End Function

        Public Sub SetImageWidth(ByVal value As Integer)
            imageWidth = value
        End Sub

        Public Function GetImageHeight() As Integer
            Return imageHeight
        End Function

        Public Sub SetImageHeight(ByVal value As Integer)
            imageHeight = value
        End Sub

        Public Function GetFilePath() As String
            Return filePath
        End Function

        Public Sub SetFilePath(ByVal value As String)
            filePath = value
        End Sub

        Public Property Title() As String
            Get
                Return pdfTitle
            End Get
            Set(ByVal Value As String)
                pdfTitle = Value
            End Set
        End Property

        Public Function GetPageCount() As Integer
            Return pageCount
        End Function

        Public Sub SetPageCount(ByVal value As Integer)
            pageCount = value
        End Sub

        ''' <summary>
        ''' Left-pads to ten digits for the cross-reference entries. For example, 1234 becomes
        ''' "0000001234", and a value with ten or more digits is returned unchanged.
        ''' </summary>
        Private Function GetOffset(ByVal offset As Long) As String
            Dim s As String = offset.ToString
            Dim j As Integer = s.Length
            If j < 10 Then
                Dim sb As New StringBuilder
                Dim num As Integer = 10 - j
                sb.Append("0"c, num)
                s = sb.ToString & s
            End If
            Return s
        End Function

        Private Sub AddXref()
            Dim i As Integer
            Dim j As Long

            ' The position before the table is written is recorded here and emitted after it by
            ' the last line.
            j = buffer.Length

            ' The count written is offsets.Count + 1, one more than the number of recorded
            ' objects.
            FileAdd(PdfStrings.GetString(342) & offsets.Count + 1 & PdfStrings.GetString(360))
            For i = 0 To offsets.Count - 1
                FileAdd(GetOffset(CLng(offsets(i))) & PdfStrings.GetString(406))
            Next i
            FileAdd(PdfStrings.GetString(430) & offsets.Count + 1 & PdfStrings.GetString(468) & objectCount & PdfStrings.GetString(510))
            FileAdd(PdfStrings.GetString(530) & j & PdfStrings.GetString(554))
        End Sub

        Private Sub AddHeader()
            FileAdd(PdfStrings.GetString(572))
        End Sub

        ''' <summary>
        ''' Writes one more object holding pdfTitle and the time at Save, formatted by Format.
        ''' </summary>
        Private Sub AddFooter()
            AddObject()
            FileAdd(PdfStrings.GetString(596) & pdfTitle & PdfStrings.GetString(616))
            FileAdd(PdfStrings.GetString(624) & Format(Now, PdfStrings.GetString(662)) & PdfStrings.GetString(694))

            EndObject()

        End Sub

        ''' <summary>
        ''' Records the current buffer length before the object's first byte, so the xref entry
        ''' points at the object header.
        ''' </summary>
        Private Sub AddObject()
            objectCount += 1
            offsets.Add(buffer.Length)
            FileAdd(objectCount & PdfStrings.GetString(702))
        End Sub

        Private Sub EndObject()
            FileAdd(PdfStrings.GetString(726))
        End Sub

        ''' <summary>
        ''' Each page takes three objects: the page, its content stream, and an indirect length
        ''' object holding streamLength. The length is only known after the stream is written.
        ''' </summary>
        Private Sub NewPage(ByVal index As Integer)
            AddObject()

            FileAdd(PdfStrings.GetString(752))
            FileAdd(PdfStrings.GetString(780) & pagesObject & PdfStrings.GetString(800))
            ' The page's content stream is always the next object, objectCount + 1.
            FileAdd(PdfStrings.GetString(814) & objectCount + 1 & PdfStrings.GetString(840))

            EndObject()

            AddObject()
            ' Points the stream at the length object that follows it.
            FileAdd(PdfStrings.GetString(856) & objectCount + 1 & PdfStrings.GetString(876))
            FileAdd(PdfStrings.GetString(896))

            Dim streamStart As Long
            Dim streamLength As Long

            streamStart = buffer.Length
            FileAdd(PdfStrings.GetString(914))
            FileAdd(Replace(Format(pageWidth, PdfStrings.GetString(922)), PdfStrings.GetString(938), PdfStrings.GetString(944)) & PdfStrings.GetString(950) & Replace(Format(pageHeight, PdfStrings.GetString(964)), PdfStrings.GetString(980), PdfStrings.GetString(986)) & PdfStrings.GetString(992))
            FileAdd(PdfStrings.GetString(1032) & index & PdfStrings.GetString(1048))
            FileAdd(PdfStrings.GetString(1060))
            ' streamLength counts only the bytes written since streamStart, so it excludes the stream end marker.
            streamLength = buffer.Length - streamStart
            FileAdd(PdfStrings.GetString(1068))

            ' The length object is started by hand rather than through AddObject, because its
            ' header and value are written together on one line.
            offsets.Add(buffer.Length)
            objectCount += 1

            FileAdd(objectCount & PdfStrings.GetString(1108) & streamLength & PdfStrings.GetString(1126))

        End Sub

        Private Sub AddCatalog()
            Dim i As Integer

            ' AddCatalog runs first after the header, so the catalog is object 1 and the page tree
            ' is object 2.
            AddObject()

            FileAdd(PdfStrings.GetString(1148))
            FileAdd(PdfStrings.GetString(1182) & objectCount + 1 & PdfStrings.GetString(1200))

            EndObject()

            AddObject()

            FileAdd(PdfStrings.GetString(1214))
            FileAdd(PdfStrings.GetString(1244) & pageCount & PdfStrings.GetString(1262))
            FileAdd(PdfStrings.GetString(1268) & Replace(Format(pageWidth, PdfStrings.GetString(1302)), PdfStrings.GetString(1318), PdfStrings.GetString(1324)) & PdfStrings.GetString(1330) & Replace(Format(pageHeight, PdfStrings.GetString(1336)), PdfStrings.GetString(1352), PdfStrings.GetString(1358)) & PdfStrings.GetString(1364))
            ' The first page object is 2 + pageCount + 2, after the catalog, page tree, resources
            ' and pageCount image objects. With pageCount 3 that is object 7, and the loop adds 10
            ' and 13, three apart because NewPage makes three objects per page.
            FileAdd(PdfStrings.GetString(1372) & objectCount + pageCount + 2 & PdfStrings.GetString(1392))
            For i = 2 To pageCount
                FileAdd((i - 1) * 3 + objectCount + pageCount + 2 & PdfStrings.GetString(1406))
            Next
            FileAdd(PdfStrings.GetString(1420))
            ' objectCount + 1 is 3, the resources object written next by AddResources.
            FileAdd(PdfStrings.GetString(1428) & objectCount + 1 & PdfStrings.GetString(1454))

            EndObject()

            pagesObject = objectCount

        End Sub

        Private Sub AddResources()
            AddObject()

            FileAdd(PdfStrings.GetString(1468))
            FileAdd(PdfStrings.GetString(1532))
            Dim i As Integer

            ' The image for 0-based page i is expected at object 4 + i, so the WriteImage calls
            ' must come before Save and number exactly pageCount.
            For i = 0 To pageCount - 1
                FileAdd(PdfStrings.GetString(1560) & i & PdfStrings.GetString(1576) & objectCount + i + 1 & PdfStrings.GetString(1582))
            Next
            FileAdd(PdfStrings.GetString(1596))

            EndObject()

        End Sub

        Private Sub FileAdd(ByVal s As String)
            Dim i() As Byte

            ' Encoding.ASCII turns any non-ASCII character, for example in the title, into "?".
            i = System.Text.Encoding.ASCII.GetBytes(s)
            buffer.Write(i, 0, i.Length)
            i = Nothing
        End Sub

        ''' <summary>
        ''' Closes both streams and removes the file, discarding anything still in buffer.
        ''' </summary>
        Friend Sub Delete()
            buffer.Close()
            fileWriter.Close()
            Kill(filePath)
        End Sub

        Friend Sub WriteImage(ByVal n As Integer, ByRef buf() As Byte)
            AddObject()

            FileAdd(PdfStrings.GetString(1606))
            FileAdd(PdfStrings.GetString(1640))
            FileAdd(PdfStrings.GetString(1676) & n & PdfStrings.GetString(1704))
            FileAdd(PdfStrings.GetString(1710) & imageWidth & PdfStrings.GetString(1728))
            FileAdd(PdfStrings.GetString(1734) & imageHeight & PdfStrings.GetString(1754))
            FileAdd(PdfStrings.GetString(1760))
            FileAdd(PdfStrings.GetString(1804))
            FileAdd(PdfStrings.GetString(1854))
            ' The declared length is the data plus the six bytes added around it. With UBound(buf)
            ' = 99, 2 + 100 + 4 = 106 = 99 + 7.
            FileAdd(PdfStrings.GetString(1900) & UBound(buf) + 7 & PdfStrings.GetString(1920))
            FileAdd(PdfStrings.GetString(1926))

            buffer.WriteByte(&H58)
            buffer.WriteByte(&H85)
            buffer.Write(buf, 0, UBound(buf) + 1)

            Dim s1 As UInt32 = 1
            Dim s2 As UInt32 = 0
            ' zlib takes Adler-32 over the uncompressed bytes, so buf is inflated back first.
            Dim plain As Byte() = Rendering.GridHelpers.InflateData(buf)
            Dim bytes As Integer = plain.Length
            Dim p As Integer = 0

            ' This is Adler-32 over plain. Blocks of at most 5550 bytes keep s2 below the UInt32
            ' limit before each reduction. An empty buf skips the loop and gives 1.
            Do While bytes <> 0
                Dim n2 As Integer

                If bytes > 5550 Then
                    n2 = 5550
                Else
                    n2 = bytes
                End If
                bytes -= n2

                Do While n2 <> 0
                    s1 += plain(p)
                    s2 += s1
                    p += 1
                    n2 -= 1
                Loop
                ' Folds each sum back under 65536 + 15 * 65535. This works because 65536 leaves
                ' remainder 15 when divided by 65521, so the high part times 15 is congruent to
                ' it.
                s1 = CUInt((s1 And 65535) + (s1 And &HFFFF0000) / 65536 * 15)
                s2 = CUInt((s2 And 65535) + (s2 And &HFFFF0000) / 65536 * 15)
            Loop
            s1 = CUInt(s1 Mod 65521)
            ' s2 gets one more fold before the final modulo. For an empty buf the result is s1 = 1
            ' and s2 = 0, giving bytes 00 00 00 01.
            s2 = CUInt((s2 And 65535) + (s2 And &HFFFF0000) / 65536 * 15)
            s2 = CUInt(s2 Mod 65521)
            ' The checksum is written big-endian, s2's two bytes first and then s1's.
            buffer.WriteByte(CByte((s2 And 65280) / 256))
            buffer.WriteByte(CByte(s2 And 255))
            buffer.WriteByte(CByte((s1 And 65280) / 256))
            buffer.WriteByte(CByte(s1 And 255))

            FileAdd(PdfStrings.GetString(1950))
        End Sub

        Friend Function InitFile() As Boolean
            Dim result As Boolean

            Try
                ' Any existing file at filePath is deleted first. If this or opening the writer
                ' throws, the result stays False and nothing is written to buffer.
                If Len(Dir(filePath)) > 0 Then Kill(filePath)
                fileWriter = New StreamWriter(filePath)
                buffer = New MemoryStream
                result = True
            Catch ex As Exception
            End Try
            If result Then
                AddHeader()
                AddCatalog()
                AddResources()
            End If
            ' The stream is left open on success. Save or Delete must be called afterwards to
            ' close it.
            Return result
        End Function

        Friend Function Save() As Boolean

            Dim i As Integer
            ' Page objects come after all images, matching the numbers AddCatalog already wrote
            ' into the page tree.
            For i = 0 To pageCount - 1
                NewPage(i)
            Next
            AddFooter()
            AddXref()
            ' Only at this point does any content reach the file. Save returns True whenever it
            ' does not throw.
            buffer.WriteTo(fileWriter.BaseStream)
            buffer.Close()
            fileWriter.Close()
            Return True
        End Function

    End Class

End Namespace
