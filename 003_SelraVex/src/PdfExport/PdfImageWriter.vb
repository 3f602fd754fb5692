' Builds a PDF document in a memory buffer and copies it to a file once complete. CreateFile opens
' the target and writes the header, a form object and a range object; WriteImageData appends one
' Flate-compressed RGB image stream per call; Finish adds three objects per image, the catalog and
' the cross-reference table, then flushes the buffer to disk. BeginObject numbers objects and
' records their byte offsets, so object references and the xref table depend on this fixed order
' of calls. The properties must be set before CreateFile, and Abort deletes the file instead of
' finishing it.
Imports System.IO
Imports System.Text

Namespace PdfExport
Friend Class PdfImageWriter

    ''' <summary>
    ''' Page-space size, written into the form /BBox and the image object /Width and /Height.
    ''' </summary>
    Private m_Width As Single
    Private m_Height As Single

    ''' <summary>
    ''' Pixel size, written only into the image data stream dictionary.
    ''' </summary>
    Private m_ImageWidth As Integer
    Private m_ImageHeight As Integer

    Private m_FileName As String
    Private m_Title As String

    ''' <summary>
    ''' Drives the loops in WriteFormObject, WriteRangeObject and Finish, so it must be set before
    ''' CreateFile.
    ''' </summary>
    Private m_ImageCount As Integer
    ' Number of the last object written
    Private m_ObjectNumber As Integer
    ' Number of the object referenced as SMask by the image objects
    Private m_SMaskObject As Integer

    Private m_Writer As StreamWriter
    ''' <summary>
    ''' Holds the whole PDF; its current length is the byte offset of whatever is written next.
    ''' </summary>
    Private m_Buffer As MemoryStream
    ''' <summary>
    ''' Entry i holds the offset of object i + 1, in the order BeginObject was called.
    ''' </summary>
    Private m_Offsets As ArrayList

    Public Sub New()
        m_Offsets = New ArrayList
    End Sub

    Public Sub Dispose()
        Dispose(True)
    End Sub

    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

    ''' <summary>
    ''' The finalizer path only drops the offset list; the streams are closed and finalization
    ''' suppressed only when called from Dispose().
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        m_Offsets.Clear()
        m_Offsets = Nothing
        If disposing Then
            If m_Writer IsNot Nothing Then m_Writer.Close()
            If m_Buffer IsNot Nothing Then m_Buffer.Close()
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ' Contruct a string with a length of 10 characters
    ' This is used with the ArrayList of lengths to write the PDF xref table
    Private Function PadOffset(ByVal iLength As Long) As String
        ' Left-pads with zeros to the ten digits an xref entry needs, e.g. 1234 becomes
        ' "0000001234"; longer values pass through unchanged.
        Dim output As String = iLength.ToString()
        Dim strLen As Integer = output.Length
        If strLen < 10 Then
            Dim end1 As Integer = 10 - strLen
            Dim sb As New StringBuilder
            sb.Append("0"c, end1)
            output = sb.ToString() & output
        End If
        Return output
    End Function

    ' Use the offset values to create the xref table
    Private Sub WriteXref()
        Dim i As Integer
        Dim prevLength As Long
        ' Taken before anything is written, so startxref points at the "xref" keyword.
        prevLength = m_Buffer.Length
        ' Size counts the free entry for object 0 plus one entry per recorded offset.
        WriteString("xref" & vbLf & "0 " & m_Offsets.Count + 1 & vbLf)
        WriteString("0000000000 65535 f " & vbLf)
        For i = 0 To m_Offsets.Count - 1
            WriteString(PadOffset(CLng(m_Offsets(i))) & " 00000 n " & vbLf)
        Next
        ' Root is the last object number, which is the catalog because Finish calls WriteCatalog
        ' just before WriteXref.
        WriteString("trailer" & vbLf & "<</Size " & m_Offsets.Count + 1 & vbLf & "/Root " & m_ObjectNumber & " 0 R" & vbLf & ">>" & vbLf)
        WriteString("startxref" & vbLf & prevLength & vbLf)
    End Sub

    Private Sub WriteHeader()

        WriteString("%PDF-1.4" & vbLf)

    End Sub

    Private Sub WriteCatalog()

        BeginObject()

        WriteString("<</Type /Catalog" & vbLf & "/Title (" & m_Title & ")" & vbLf)
        WriteString("/CreationDate (" & Format(Now, "yyyyMMddHHmmss") & vbLf & ")")
        EndObject()

    End Sub

    Private Sub BeginObject()
        m_ObjectNumber += 1
        ' The offset is recorded before the "obj" line so the xref entry points at the object's
        ' first byte.
        m_Offsets.Add(m_Buffer.Length)
        WriteString(m_ObjectNumber & " 0 obj" & vbLf)
    End Sub

    Private Sub EndObject()
        WriteString(">>" & vbLf & "endobj" & vbLf)
    End Sub

    Private Sub WriteImageObject(ByVal columns As Integer)

        ' Each call writes three objects: a dictionary, a stream header and a length object.
        BeginObject()

        WriteString("<<" & vbLf)
        WriteString("/SMask " & m_SMaskObject & " 0 R" & vbLf)
        ' Refers forward to the next object, which BeginObject below creates.
        WriteString("/Length " & m_ObjectNumber + 1 & " 0 R" & vbLf)
        EndObject()
        BeginObject()
        WriteString("<</Length " & m_ObjectNumber + 1 & " 0 R" & vbLf)
        WriteString("/Type /XObject" & vbLf & "/Subtype /Image" & vbLf)

        WriteString("/BitsPerComponent 8" & vbLf)
        ' Format uses the current culture, so a decimal comma is replaced because PDF numbers need
        ' a dot.
        WriteString("/Width " & Replace(Format(m_Width), ",", ".") + " /Height " & Replace(Format(m_Height), ",", ".") & vbLf)
        WriteString("/DecodeParms<</Columns " & columns & ">>" & vbLf)
        WriteString(">>" & vbLf & "stream" & vbLf)

        Dim imageStartPos As Long = m_Buffer.Length

        Dim streamLen As Long = m_Buffer.Length - imageStartPos

        WriteString(vbLf & "endstream" & vbLf & "endobj" & vbLf)
        ' The length object is written by hand instead of through BeginObject because it needs no
        ' closing ">>".
        m_Offsets.Add(m_Buffer.Length)
        m_ObjectNumber += 1
        WriteString(m_ObjectNumber & " 0 obj" & vbLf & streamLen & vbLf & "endobj" & vbLf)

    End Sub

    Private Sub WriteFormObject()

        BeginObject()

        WriteString("<</Type/XObject" & vbLf)
        ' Points at the object written next by BeginObject.
        WriteString("/Group " & m_ObjectNumber + 1 & " 0 R" & vbLf)
        EndObject()
        BeginObject()
        WriteString("<</Subtype/Form" & vbLf)

        WriteString("/FormType " & m_ImageCount & vbLf)
        WriteString("/BBox[0 0 " & Replace(Format(m_Width), ",", ".") & " " & Replace(Format(m_Height), ",", ".") & "]" & vbLf)

        Dim i As Integer

        WriteString("/Resources<</XObject<</I" & m_ObjectNumber + m_ImageCount + 2 & " 0 R" & vbLf)
        ' Steps by three, the number of objects each WriteImageObject call adds.
        For i = 2 To m_ImageCount
            WriteString("/I" & (i - 1) * 3 + m_ObjectNumber + m_ImageCount + 2 & " 0 R" & vbLf)
        Next
        WriteString(">> >>" & vbLf)

        WriteString("/Length " & m_ObjectNumber + 1 & " 0 R" & vbLf)
        EndObject()
        ' Records the form object's number; WriteImageObject references it as /SMask, so
        ' CreateFile must run before Finish.
        m_SMaskObject = m_ObjectNumber
    End Sub

    Private Sub WriteRangeObject()
        BeginObject()
        WriteString("<</N 3" & vbLf)

        WriteString("/Range[")

        Dim j As Integer

        For j = 0 To m_ImageCount - 1
            ' Pairs each index j with the object number j positions past the current one.
            WriteString(j & " " & m_ObjectNumber + j + 1 & " ")
        Next

        WriteString("]" & vbLf)
        EndObject()
    End Sub

    Private Sub WriteString(ByVal mystr As String)
        Dim content() As Byte
        ' ASCII encoding turns any non-ASCII character, such as in Title, into "?".
        content = Encoding.ASCII.GetBytes(mystr)
        m_Buffer.Write(content, 0, content.Length)
        content = Nothing
    End Sub

    ' Close the streams and delete the file
    Friend Sub Abort()
        ' Nothing buffered reaches the file, since the buffer is only copied in Finish.
        m_Buffer.Close()
        m_Writer.Close()
        Kill(m_FileName)
    End Sub

    ' The image data is written in the compressed stream
    ' It must be wrapped with zlib header and footer
    Friend Sub WriteImageData(ByVal columns As Integer, ByRef Bytes() As Byte)

        BeginObject()
        WriteString("<<" & vbLf)

        WriteString("/N 3" & vbLf)

        WriteString("/Columns " & columns & vbLf)
        WriteString("/Width " & m_ImageWidth & vbLf)
        WriteString("/Height " & m_ImageHeight & vbLf)
        WriteString("/ColorSpace /DeviceRGB" & vbLf)
        WriteString("/BitsPerComponent 8" & vbLf)
        WriteString("/Filter /FlateDecode" & vbLf)

        ' Write the header of the stream
        WriteString("/Length " & UBound(Bytes, 1) + 7 & vbLf)
        WriteString(">>" & vbLf & "stream" & vbLf)

        ' Write the ZLib header
        m_Buffer.WriteByte(&H58)
        ' zlib requires the CMF and FLG bytes, read as a 16-bit number, to be divisible by 31.
        m_Buffer.WriteByte(&H85)

        ' Write the compressed data
        m_Buffer.Write(Bytes, 0, UBound(Bytes, 1) + 1)

        ' Write the footer of the filter including the checksum.
        ' Note all values must be written MSB i.e. multi-byte values are written in network order
        Dim i As Integer
        i = 0
        Const c_nMOD_ADLER% = 65521
        Dim baseL As UInteger = 1, highL As UInteger = 0, byt As Integer

        Dim remaining As Integer
        ' zlib takes Adler-32 over the uncompressed bytes, so Bytes is inflated back first.
        Dim plain As Byte() = Rendering.GridHelpers.InflateData(Bytes)
        ' An empty result skips the loop and gives checksum 1, the Adler-32 of no data.
        remaining = plain.Length

        Do While remaining <> 0
            ' Chunks of at most 5550 bytes keep both running sums within UInteger before each
            ' reduction.
            If remaining > 5550 Then
                byt = 5550
            Else
                byt = remaining
            End If
            remaining -= byt
            Do While byt <> 0
                baseL += plain(i)
                highL += baseL
                i += 1
                byt -= 1
            Loop
            ' Folds the high 16 bits in as multiples of 15, because 65536 leaves 15 modulo 65521;
            ' e.g. 70000 becomes 4464 + 15 = 4479, which equals 70000 - 65521.
            baseL = CUInt((baseL And &HFFFF&) + (baseL And &HFFFF0000) / &H10000 * 15)
            highL = CUInt((highL And &HFFFF&) + (highL And &HFFFF0000) / &H10000 * 15)
        Loop
        baseL = CUInt(baseL Mod c_nMOD_ADLER)
        ' One more fold keeps highL small before the final Mod.
        highL = CUInt((highL And &HFFFF&) + (highL And &HFFFF0000) / &H10000 * 15)
        highL = CUInt(highL Mod c_nMOD_ADLER)

        ' Write the checksum to the stream
        m_Buffer.WriteByte(CType((highL And &HFF00&) / &H100, Byte))
        m_Buffer.WriteByte(CType((highL And &HFF&), Byte))
        m_Buffer.WriteByte(CType((baseL And &HFF00&) / &H100, Byte))
        m_Buffer.WriteByte(CType((baseL And &HFF&), Byte))

        ' Complete the stream
        WriteString(vbLf & "endstream" & vbLf & "endobj" & vbLf)
    End Sub

    Friend Function CreateFile() As Boolean
        Try
            ' An existing file is deleted first, so a new document replaces it.
            If Len(Dir(m_FileName, FileAttribute.Normal)) > 0 Then
                Kill(m_FileName)
            End If
            m_Writer = New StreamWriter(m_FileName)
            m_Buffer = New MemoryStream
            CreateFile = True
        Catch Ex As Exception
        End Try
        If CreateFile Then
            WriteHeader()
            WriteFormObject()
            WriteRangeObject()
        End If
    End Function

    Friend Function Finish() As Boolean

        Dim i As Integer

        For i = 0 To m_ImageCount - 1
            WriteImageObject(i)
        Next

        ' The catalog must be the last object because WriteXref uses the current object number as
        ' /Root.
        WriteCatalog()

        WriteXref()

        ' Copy the intermediate memory stream to the file
        m_Buffer.WriteTo(m_Writer.BaseStream)

        m_Buffer.Close()
        m_Writer.Close()

        Return True
    End Function

    Public Property Width() As Single
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
        End Set
    End Property

    Public Property Height() As Single
        Get
            Return m_Height
        End Get
        Set(ByVal Value As Single)
            m_Height = Value
        End Set
    End Property

    Public Property ImageWidth() As Integer
        Get
            Return m_ImageWidth
        End Get
        Set(ByVal Value As Integer)
            m_ImageWidth = Value
        End Set
    End Property

    Public Property ImageHeight() As Integer
        Get
            Return m_ImageHeight
        End Get
        Set(ByVal Value As Integer)
            m_ImageHeight = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    Public Property ImageCount() As Integer
        Get
            Return m_ImageCount
        End Get
        Set(ByVal Value As Integer)
            m_ImageCount = Value
        End Set
    End Property

End Class
End Namespace
