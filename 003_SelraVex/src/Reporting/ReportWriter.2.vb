' Builds an output file as a numbered series of text objects kept in a memory buffer, recording
' the byte offset where each object starts so a closing offset table can point back to them. The
' caller sets the properties and calls TryOpen, which writes the header, two catalog objects and a
' resources object as objects 1 to 3. The caller then calls WriteCompressedBlock once per section
' in section order, and finally Save. Save adds three objects per section, an info object and the
' offset table, then copies the buffer to disk. Objects refer to each other by object numbers
' worked out with arithmetic, so this call order and SectionCount must not change between TryOpen
' and Save.
Imports System.IO

Namespace Reporting

Friend Class ReportWriter

    Private mOffsetX As Single
    Private mOffsetY As Single
    Private mDepth As Integer
    Private mVersion As Integer
    Private mFilePath As String
    Private mTitle As String
    Private mSectionCount As Integer
    Private mObjectCount As Integer
    ''' <summary>
    ''' Number of the second object written by WriteCatalog; every page object written later refers
    ''' to it.
    ''' </summary>
    Private mPagesObject As Integer
    Private mFileWriter As StreamWriter
    ''' <summary>
    ''' Holds all output until Save; its Length also serves as the current byte offset for the
    ''' offset table and for stream lengths.
    ''' </summary>
    Private mBuffer As MemoryStream
    ''' <summary>
    ''' Starting byte offset of each object as a Long, where entry i belongs to object i + 1.
    ''' </summary>
    Private mOffsets As ArrayList

    Public Sub New()
        MyBase.New()

        mOffsets = New ArrayList

    End Sub

    Public Sub Close()
        Dispose(True)
    End Sub

    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Offsets are dropped on both paths, but the writer and buffer are closed only on an explicit
    ''' Close, because during finalization those objects may already be finalized.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        mOffsets.Clear()
        mOffsets = Nothing
        If disposing Then
            If mFileWriter IsNot Nothing Then mFileWriter.Close()
            If mBuffer IsNot Nothing Then mBuffer.Close()
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Property OffsetX() As Single
        Get
           Return mOffsetX
        End Get
        Set(ByVal value As Single)
            mOffsetX = value
        End Set
    End Property
    Public Property OffsetY() As Single
        Get
            Return mOffsetY
        End Get
        Set(ByVal value As Single)
            mOffsetY = value
        End Set
    End Property
    Public Property Depth() As Integer
        Get
           Return mDepth
        End Get
        Set(ByVal value As Integer)
            mDepth = value
        End Set
    End Property
    Public Property Version() As Integer
        Get
           Return mVersion
        End Get
        Set(ByVal value As Integer)
            mVersion = value
        End Set
    End Property
    Public Property FilePath() As String
        Get
            Return mFilePath
        End Get
        Set(ByVal value As String)
            mFilePath = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property
    Public Property SectionCount() As Integer
        Get
           Return mSectionCount
        End Get
        Set(ByVal value As Integer)
            mSectionCount = value
        End Set
    End Property

    ''' <summary>
    ''' Left-pads the decimal offset with zeros to ten digits, so 1234 becomes "0000001234"; an
    ''' offset with ten or more digits is returned unchanged.
    ''' </summary>
    Private Function FormatOffset(ByVal offset As Long) As String
        Dim text As String = offset.ToString()
        Dim length As Integer = text.Length
        If (length < 10) Then
            Dim builder As New System.Text.StringBuilder
            builder.Append("0"c, 10 - length)
            text = builder.ToString() & text
        End If
        Return text
    End Function

    Private Sub WriteXref()
        Dim index As Integer
        ' Taken before the table is written, so the value written at the end is the table's own
        ' byte position.
        Dim xrefStart As Long = mBuffer.Length
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(286) & CStr(mOffsets.Count + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(304))
        For index = 0 To mOffsets.Count - 1
            WriteText(FormatOffset(CLng(mOffsets(index))) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(350))
        Next index
        ' The table has one more entry than mOffsets, and mObjectCount here is the number of the
        ' last object, the one WriteInfo wrote.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(374) & CStr(mOffsets.Count + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(412) & CStr(mObjectCount) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(454))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(474) & CStr(xrefStart) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(498))
    End Sub
    Private Sub WriteHeader()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(516))
    End Sub
    Private Sub WriteInfo()
        BeginObject()
        ' The title is inserted as it is; WriteText encodes it as ASCII, so non-ASCII characters
        ' come out as question marks.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(540) & mTitle & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(560))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(568))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(658) & Format(Now, XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(696)) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(728))
        EndObject()
    End Sub
    ''' <summary>
    ''' The offset is recorded before the number is written, so the table points at the object's
    ''' first byte; numbering starts at 1 because mObjectCount starts at zero.
    ''' </summary>
    Private Sub BeginObject()
        mObjectCount += 1
        mOffsets.Add(CType(mBuffer.Length, Long))
        WriteText(CStr(mObjectCount) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(736))
    End Sub
    Private Sub EndObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(760))
    End Sub
    Private Sub WritePage(ByVal section As Integer)
        BeginObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(786))
        ' mObjectCount + 1 is the content object that the next BeginObject creates.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(814) & CStr(mPagesObject) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(834))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(848) & CStr(mObjectCount + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(874))
        EndObject()
        BeginObject()
        ' Refers to the length object created at the end of this method, two numbers after the
        ' page.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(890) & CStr(mObjectCount + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(910))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(930))
        ' Measured after the preceding text, so only the bytes that follow count toward
        ' streamLength.
        Dim streamStart As Long = mBuffer.Length
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(948))
        WriteText( _
          Replace(Format(mOffsetX, XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(956)), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(972), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(978)) & _
          XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(984) & _
          Replace(Format(mOffsetY, XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(998)), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1014), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1020)) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1026))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1066) & CStr(section) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1082))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1094))
        Dim streamLength As Long = CType(mBuffer.Length - streamStart, Long)
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1102))
        ' The length object is opened by hand rather than with BeginObject because its number, the
        ' measured length and its closing text are written as one string.
        mOffsets.Add(CType(mBuffer.Length, Long))
        mObjectCount += 1
        WriteText(CStr(mObjectCount) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1142) & CStr(streamLength) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1160))
    End Sub
    Private Sub WriteCatalog()
        Dim index As Integer
        BeginObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1182))
        ' mObjectCount is 1 here, so this refers to object 2, which is opened just below.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1216) & CStr(mObjectCount + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1234))
        EndObject()
        BeginObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1248))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1278) & CStr(mSectionCount) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1296))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1302) & _
            Replace(Format(mOffsetX, XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1336)), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1352), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1358)) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1364) & _
            Replace(Format(mOffsetY, XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1370)), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1386), XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1392)) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1398))
        ' With mObjectCount at 2 and, say, 3 sections, objects 4 to 6 are the blocks, so the first
        ' page is 2 + 3 + 2 = 7 and the loop adds 10 and 13, matching the three objects each
        ' WritePage creates.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1406) & CStr(mObjectCount + mSectionCount + 2) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1426))
        For index = 2 To mSectionCount
            WriteText(CStr((index - 1) * 3 + mObjectCount + mSectionCount + 2) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1440))
        Next index
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1454))
        ' mObjectCount + 1 is object 3, which WriteResources writes next.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1462) & CStr(mObjectCount + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1488))
        EndObject()
        mPagesObject = mObjectCount
    End Sub
    Private Sub WriteResources()
        Dim index As Integer
        BeginObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1502))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1566))
        For index = 0 To mSectionCount - 1
            ' mObjectCount is 3 here, so section index maps to object 4 + index, the number
            ' WriteCompressedBlock receives when called for that section in order.
            WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1594) & CStr(index) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1610) & CStr(mObjectCount + index + 1) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1616))
        Next index
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1630))
        EndObject()
    End Sub
    Private Sub WriteText(ByVal text As String)
        ' ASCII gives one byte per character, so the buffer length stays an exact byte offset.
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
        mBuffer.Write(bytes, 0, bytes.Length)
        bytes = Nothing
    End Sub

    Friend Sub DeleteOutput()
        mBuffer.Close()
        mFileWriter.Close()
        Kill(mFilePath)
    End Sub

    ''' <summary>
    ''' Wraps data, which must already be raw deflate output, in one object with a two-byte header
    ''' and a four-byte Adler-32 trailer; data is only read despite ByRef.
    ''' </summary>
    Friend Sub WriteCompressedBlock(ByVal section As Integer, ByRef data As Byte())
        BeginObject()
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1640))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1674))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1710) & CStr(section) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1738))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1744) & CStr(mDepth) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1762))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1768) & CStr(mVersion) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1788))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1794))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1838))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1888))
        ' UBound + 7 equals data.Length + 6, covering the two header bytes and four checksum
        ' bytes; 100 bytes of data give 106.
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1934) & CStr(UBound(data) + 7) & XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1954))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1960))
        ' 0x58 0x85 forms a valid zlib header: 0x5885 = 22661 is a multiple of 31, and the low
        ' nibble 8 selects deflate.
        mBuffer.WriteByte(CType(&H58, Byte))
        mBuffer.WriteByte(CType(&H85, Byte))
        mBuffer.Write(data, 0, UBound(data) + 1)
        Dim sumA, sumB As UInteger
        ' zlib takes Adler-32 over the uncompressed bytes, so data is inflated back first.
        Dim plain As Byte() = Rendering.GridHelpers.InflateData(data)
        Dim position As Integer = 0
        Dim remaining As Integer = plain.Length
        ' Adler-32 starts with A = 1 and B = 0.
        sumA = 1
        sumB = 0
        While (remaining <> 0)
            Dim chunk As Integer
            ' Chunks of at most 5550 bytes keep sumB within UInteger before the next fold.
            If (remaining > 5550) Then
                chunk = 5550
            Else
                chunk = remaining
            End If
            remaining -= chunk
            While (chunk <> 0)
                sumA += plain(position)
                sumB += sumA
                position += 1
                chunk -= 1
            End While
            ' Reduces without dividing by 65521: 65536 is 15 more than 65521, so high * 65536 +
            ' low keeps its remainder as high * 15 + low; for example, 0x00020005 becomes 5 + 30 =
            ' 35.
            sumA = CUInt((sumA And &HFFFFUI) + (sumA And &HFFFF0000UI) / 65536 * 15)
            sumB = CUInt((sumB And &HFFFFUI) + (sumB And &HFFFF0000UI) / 65536 * 15)
        End While
        ' The final Mod puts A in 0..65520; B gets one more fold before its own Mod.
        sumA = CUInt(sumA Mod 65521)
        sumB = CUInt((sumB And &HFFFFUI) + (sumB And &HFFFF0000UI) / 65536 * 15)
        sumB = CUInt(sumB Mod 65521)
        ' Writes B then A, each high byte first, forming the 32-bit value B * 65536 + A that zlib
        ' expects after the compressed data.
        mBuffer.WriteByte(CByte((sumB And &HFF00UI) / 256))
        mBuffer.WriteByte(CByte(sumB And &HFFUI))
        mBuffer.WriteByte(CByte((sumA And &HFF00UI) / 256))
        mBuffer.WriteByte(CByte(sumA And &HFFUI))
        WriteText(XtdrVTst7rDJA9Pp6JN.obYSCfsK5PqPAvBj68S.zxmtC22aMH(1984))
    End Sub

    ' Initializations
    Friend Function TryOpen() As Boolean
        Dim opened As Boolean
        Try
            ' Any failure while deleting the old file or creating the new one leaves opened False,
            ' and nothing is written.
            If (Len(Dir(mFilePath)) > 0) Then Kill(mFilePath)
            ' Save uses only this writer's BaseStream; no text passes through the StreamWriter
            ' itself.
            mFileWriter = New StreamWriter(mFilePath)
            mBuffer = New MemoryStream()
            opened = True ' All Ok
        Catch ex As Exception
        End Try
        ' SectionCount and the offsets must already be set, because the catalog and resources
        ' objects read them here.
        If opened Then
            WriteHeader()
            WriteCatalog()
            WriteResources()
        End If
        Return opened
    End Function

    ' Save everything
    Friend Function Save() As Boolean
        Dim index As Integer
        ' Page numbers are computed to follow all blocks, so Save must come after every
        ' WriteCompressedBlock call.
        For index = 0 To mSectionCount - 1
            WritePage(index)
        Next index
        WriteInfo()
        WriteXref()
        ' Copies the whole buffer in one write; True is always returned because exceptions
        ' propagate instead of producing False.
        mBuffer.WriteTo(mFileWriter.BaseStream)
        mBuffer.Close()
        mFileWriter.Close()
        Return True
    End Function
End Class
End Namespace
