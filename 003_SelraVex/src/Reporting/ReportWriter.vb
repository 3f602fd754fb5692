' Builds a PDF file in memory and writes it to disk in one step at the end. Open deletes any file
' already at FilePath, creates the file writer and a memory buffer, and emits the header, the page
' tree and the font resources. WriteChunk adds compressed RGB image objects. Finish appends one
' page per section that draws its image scaled by ScaleX and ScaleY, then an info object and the
' cross-reference table, and copies the buffer into the file. Every object goes through the shared
' object counter and offset list, so calls must come in the order Open, WriteChunk, Finish, or
' Discard in place of Finish.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text

Namespace Reporting
Friend Class ReportWriter
    Private _scaleX As Single
    Private _scaleY As Single
    Private _precision As Integer
    Private _spacing As Integer
    Private _filePath As String
    Private _title As String
    Private _sectionCount As Integer
    Private _objectCount As Integer
    ''' <summary>
    ''' Object number of the /Type /Pages dictionary, set at the end of WritePages and read by
    ''' WritePage for each page's /Parent.
    ''' </summary>
    Private _pagesObject As Integer
    Private _fileWriter As System.IO.StreamWriter
    Private _buffer As System.IO.MemoryStream
    ''' <summary>
    ''' Byte position in _buffer where each object starts, in object order, so entry i belongs to
    ''' object i + 1; WriteXref prints them as the cross-reference table.
    ''' </summary>
    Private _offsets As New System.Collections.ArrayList
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overloads Sub Dispose()
        Dispose(True)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub
    ''' <summary>
    ''' The offset list is cleared on both paths, while the file writer is closed only on an
    ''' explicit Dispose, which also stops the finalizer from running again.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        _offsets.Clear()
        _offsets = Nothing
        If disposing Then
            If _fileWriter IsNot Nothing Then _fileWriter.Close()
            GC.SuppressFinalize(Me)
        End If
    End Sub
    Public Property ScaleX() As Single
        Get
            ScaleX = _scaleX
        End Get
        Set(ByVal value As Single)
            _scaleX = value
        End Set
    End Property
    Public Property ScaleY() As Single
        Get
            ScaleY = _scaleY
        End Get
        Set(ByVal value As Single)
            _scaleY = value
        End Set
    End Property
    Public Property Precision() As Integer
        Get
            Precision = _precision
        End Get
        Set(ByVal value As Integer)
            _precision = value
        End Set
    End Property
    Public Property Spacing() As Integer
        Get
            Spacing = _spacing
        End Get
        Set(ByVal value As Integer)
            _spacing = value
        End Set
    End Property
    Public Property FilePath() As String
        Get
            FilePath = _filePath
        End Get
        Set(ByVal value As String)
            _filePath = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Title = _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property SectionCount() As Integer
        Get
            SectionCount = _sectionCount
        End Get
        Set(ByVal value As Integer)
            _sectionCount = value
        End Set
    End Property
    ''' <summary>
    ''' Left-pads the decimal offset with zeros to ten digits, as each cross-reference entry needs,
    ''' e.g. 1234 becomes "0000001234"; longer values are left as they are.
    ''' </summary>
    Private Function FormatOffset(ByVal offset As Long) As String
        Dim text As String
        Dim length As Integer
        Dim padding As StringBuilder
        text = CStr(offset)
        length = text.Length
        If length < 10 Then
            padding = New StringBuilder
            padding.Append("0"c, 10 - length)
            text = padding.ToString & text
        End If
        FormatOffset = text
    End Function
    Private Sub WriteXref()
        Dim i As Integer
        Dim xrefStart As Long
        xrefStart = _buffer.Length
        ' The table starts at object 0 and holds one entry more than there are recorded objects,
        ' because it begins with the free entry written next.
        WriteText("xref" + Chr(13) & Chr(10) & "0 " & CStr(_offsets.Count + 1) & Chr(13) & Chr(10))
        WriteText("0000000000 65535 f" + Chr(13) & Chr(10))
        For i = 0 To _offsets.Count - 1
            WriteText(FormatOffset(CLng(_offsets(i))) + " 00000 n" + Chr(13) & Chr(10))
        Next
        ' The info object is always the last one written, by WriteInfo just before this, so the
        ' current counter is its number.
        WriteText("trailer" + Chr(13) & Chr(10) & _
                  "<</Size " + CStr(_offsets.Count + 1) + " /Root 1 0 R /Info " + CStr(_objectCount) + " 0 R>>" + Chr(13) & Chr(10))
        WriteText("startxref" + Chr(13) & Chr(10) & _
                  CStr(xrefStart) + Chr(13) & Chr(10))
    End Sub
    Private Sub WriteHeader()
        WriteText("%PDF-1.5" & Chr(13) & Chr(10))
    End Sub

    Private Sub WriteInfo()
        BeginObject()
        WriteText("<</Title(" + _title & ")")
        ' The creation date uses local time with no time-zone suffix.
        WriteText("/CreationDate(D:" + Format$(Now, "yyyyMMddHHmmss") + ")/Producer(Report Writer)>>" + Chr(13) & Chr(10))
        EndObject()
    End Sub
    ''' <summary>
    ''' Takes the next object number and records where the object starts before writing its header,
    ''' so the cross-reference entry points at the "obj" line.
    ''' </summary>
    Private Sub BeginObject()
        _objectCount = _objectCount + 1
        _offsets.Add(_buffer.Length)
        WriteText(CStr(_objectCount) + " 0 obj" + Chr(13) & Chr(10))
    End Sub

    Private Sub EndObject()
        WriteText("endobj" + Chr(13) & Chr(10))
    End Sub
    ''' <summary>
    ''' Writes the page object, then its content stream, then a separate object holding the stream
    ''' length, which is only known once the content is written, so the page content refers to it by
    ''' object number.
    ''' </summary>
    Private Sub WritePage(ByVal pageIndex As Integer)
        Dim streamLength As Long
        BeginObject()
        WriteText("<</Type/Page")
        WriteText("/Parent " + CStr(_pagesObject) + " 0 R" + Chr(13) & Chr(10) & _
                  "/Resources 2 0 R" + Chr(13) & Chr(10))
        WriteText("/Contents " + CStr(_objectCount + 1) + " 0 R>>" + Chr(13) & Chr(10))
        EndObject()

        BeginObject()
        WriteText("<</Length " + CStr(_objectCount + 1) + " 0 R" + Chr(13) & Chr(10))
        WriteText(">>" + Chr(13) & Chr(10) & _
                  "stream" + Chr(13) & Chr(10))

        streamLength = _buffer.Length
        WriteText("q" + Chr(13) & Chr(10))

        ' Format follows the current culture, so a decimal comma is turned into a point, e.g.
        ' "612,50" becomes "612.50"; the matrix scales the unit image to the page size before
        ' drawing it.
        WriteText(Replace(Format(_scaleX, "0.00"), ",", ".") + " 0 0 " + Replace(Format(_scaleY, "0.00"), ",", ".") + " 0 0 cm" & Chr(13) & Chr(10))
        WriteText("/I" + CStr(pageIndex) & " Do" + Chr(13) & Chr(10))
        WriteText("Q" + Chr(13) & Chr(10))
        ' The measured length covers only the bytes between "stream" and "endstream".
        streamLength = _buffer.Length - streamLength
        WriteText("endstream" + Chr(13) & Chr(10))
        ' The length object is started by hand instead of through BeginObject because its number
        ' must follow the stream already written.
        _offsets.Add(_buffer.Length)
        _objectCount = _objectCount + 1
        WriteText(CStr(_objectCount) + " 0 obj" + Chr(13) & Chr(10) & _
                  CStr(streamLength) + Chr(13) & Chr(10))
        EndObject()
    End Sub

    ''' <summary>
    ''' Object 1 holds the /Kids list naming the next object, which carries the page count, media
    ''' box and the resources shared by all pages.
    ''' </summary>
    Private Sub WritePages()
        BeginObject()
        WriteText("<<" & Chr(13) & Chr(10))
        WriteText("/Kids [" + CStr(_objectCount + 1) + " 0 R" + Chr(13) & Chr(10))
        EndObject()
        BeginObject()
        WriteText("/Type /Pages" + Chr(13) & Chr(10))
        WriteText("/Count " + CStr(_sectionCount) + Chr(13) & Chr(10))
        WriteText("/MediaBox [0 0 " + Replace(Format(_scaleX, "0.00"), ",", ".") + " " + Replace(Format(_scaleY, "0.00"), ",", ".") + "]" + Chr(13) & Chr(10))
        WriteText("/Rotate 0" + Chr(13) & Chr(10) & _
                  "/Resources <<" & Chr(13) & Chr(10) & _
                  "/ProcSet [/PDF /Text /ImageB /ImageC]" & Chr(13) & Chr(10) & _
                  "/XObject <<" & _
                  "/I2 " + CStr(_objectCount + _sectionCount + 2) + " 0 R")
        Dim i As Integer
        ' Image references are spaced three objects apart, e.g. with two sections and the counter
        ' at 2 the entries are 6 and 9.
        For i = 2 To _sectionCount
            WriteText(CStr((i - 1) * 3 + _objectCount + _sectionCount + 2) + " 0 R")
        Next
        WriteText(">>" + Chr(13) & Chr(10))
        WriteText("/Font " + CStr(_objectCount + 1) + " 0 R" + Chr(13) & Chr(10) & _
                  ">>" + Chr(13) & Chr(10) & _
                  ">>" + Chr(13) & Chr(10))
        EndObject()
        ' The counter now holds the number of the dictionary just written.
        _pagesObject = _objectCount
    End Sub

    ''' <summary>
    ''' Writes one font entry per section, numbered from the object after this one.
    ''' </summary>
    Private Sub WriteResources()
        BeginObject()
        WriteText("<<" + Chr(13) & Chr(10))
        WriteText("/Font <<" & Chr(13) & Chr(10))
        Dim i As Integer
        For i = 0 To _sectionCount - 1
            WriteText("/F" + CStr(i) + " " + CStr(_objectCount + i + 1) + " 0 R")
        Next
        WriteText(">>" + Chr(13) & Chr(10) & _
                  ">>" + Chr(13) & Chr(10))
        EndObject()
    End Sub
    Private Sub WriteText(ByVal text As String)
        Dim bytes As Byte()
        ' ASCII encoding turns any character outside that range, such as in Title, into a question
        ' mark.
        bytes = System.Text.Encoding.ASCII.GetBytes(text)
        _buffer.Write(bytes, 0, bytes.Length)
        bytes = Nothing
    End Sub
    ''' <summary>
    ''' Drops everything built so far and deletes the output file.
    ''' </summary>
    Friend Sub Discard()
        _buffer.Close()
        _fileWriter.Close()
        Kill(_filePath)
    End Sub
    ''' <summary>
    ''' Wraps the compressed data in an image object whose size comes from Precision (width) and
    ''' Spacing (height).
    ''' </summary>
    Friend Sub WriteChunk(ByVal imageIndex As Integer, ByRef data As Byte())
        BeginObject()
        WriteText("<<" + Chr(13) & Chr(10) & _
                  "/Type /XObject" + Chr(13) & Chr(10))
        WriteText("/Subtype /Image" + Chr(13) & Chr(10))
        WriteText("/Name /I" + CStr(imageIndex) + Chr(13) & Chr(10))
        WriteText("/Width " + CStr(_precision) + Chr(13) & Chr(10))
        WriteText("/Height " + CStr(_spacing) + Chr(13) & Chr(10))
        WriteText("/BitsPerComponent 8" + Chr(13) & Chr(10))
        WriteText("/ColorSpace /DeviceRGB" + Chr(13) & Chr(10))
        WriteText("/Filter /FlateDecode" + Chr(13) & Chr(10))
        ' UBound is the last index, so this is data.Length + 6: the two bytes written before the
        ' data plus the four checksum bytes after it.
        WriteText("/Length " + CStr(UBound(data) + 7) + Chr(13) & Chr(10))
        WriteText(">>" + Chr(13) & Chr(10) & _
                  "stream" + Chr(13) & Chr(10))
        _buffer.WriteByte(88)
        _buffer.WriteByte(133)
        _buffer.Write(data, 0, UBound(data) + 1)
        'Adler-32 Checksum (to check if error in transmitting and saving)
        Dim sumA As UInt32
        Dim sumB As UInt32
        Dim position As Integer
        Dim remaining As Integer
        sumA = 1
        sumB = 0
        position = 0
        ' zlib takes Adler-32 over the uncompressed bytes, so data is inflated back first.
        Dim plain As Byte() = Rendering.GridHelpers.InflateData(data)
        remaining = plain.Length

        ' Process each byte of the data in order
        Do While remaining <> 0
            Dim blockSize As Integer
            ' for speed and efficiency, only do the modulo when necessary
            If remaining > 5550 Then
                blockSize = 5550
            Else
                blockSize = remaining
            End If
            remaining -= blockSize

            Do While blockSize <> 0
                sumA += plain(position)
                sumB += sumA
                position += 1
                blockSize -= 1
            Loop

            ' result can be provably shown to fit into a uint
            sumA = CUInt((sumA And &HFFFFUL) + (sumA And Not &HFFFFUL) / 65536 * 15)
            sumB = CUInt((sumB And &HFFFFUL) + (sumB And Not &HFFFFUL) / 65536 * 15)
        Loop

        ' result can be provably shown to be less than 65521
        sumA = sumA Mod &HFFF1UI

        ' once more, result can be provably shown to fit into a uint
        sumB = CUInt((sumB And &HFFFFUL) + (sumB And Not &HFFFFUL) / 65536 * 15)

        ' result can be provably shown to be less than 65521
        sumB = sumB Mod &HFFF1UI


        ' The checksum is stored with the high byte first, sumB before sumA.
        _buffer.WriteByte(CByte((sumB And &HFF00UL) / 256))
        _buffer.WriteByte(CByte(sumB And &HFFUL))

        _buffer.WriteByte(CByte((sumA And &HFF00UL) / 256))
        _buffer.WriteByte(CByte(sumA And &HFFUL))

        WriteText(Chr(13) & Chr(10) & _
                  "endstream" + Chr(13) & Chr(10))
    End Sub
    ''' <summary>
    ''' Returns False and writes nothing when the old file cannot be deleted or the new one cannot
    ''' be created.
    ''' </summary>
    Friend Function Open() As Boolean
        Try
            If Len(Dir(_filePath, FileAttribute.Normal)) > 0 Then
                Kill(_filePath)
            End If
            _fileWriter = New System.IO.StreamWriter(_filePath)
            _buffer = New System.IO.MemoryStream()
            Open = True
        Catch ex As Exception
        End Try
        If Open Then
            WriteHeader()
            WritePages()
            WriteResources()
        End If
    End Function
    ''' <summary>
    ''' Pages must come after all images so the numbers WritePages worked out ahead of time line up.
    ''' </summary>
    Friend Function Finish() As Boolean
        Dim i As Integer
        For i = 0 To _sectionCount - 1
            WritePage(i)
        Next
        WriteInfo()
        WriteXref()
        ' The buffer bytes go straight to the underlying stream, so the writer's text encoding is
        ' not applied.
        _buffer.WriteTo(_fileWriter.BaseStream)
        _buffer.Close()
        _fileWriter.Close()
        Finish = True
    End Function
End Class
End Namespace
