' Builds a PDF in which each page shows one full-page RGB image, assembling every byte in a memory
' stream and copying it to the target file only at the end. The caller sets the page and image
' sizes, file path and page count, then calls CreateFile, which writes the header, catalog, page
' tree and resource dictionary. WriteImage must then be called once per page, in index order, and
' Save writes the pages, the info object, the cross-reference table and the trailer. Object
' numbers depend on this order: catalog 1, page tree 2, resources 3, images from 4, then three
' objects per page, with the info object last.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace PdfExport.Writer
Friend Class PdfDocument
	
	Public Sub ReleaseResources()
		Dispose(True)
	End Sub

    ''' <summary>
    ''' The finalizer passes False, so the streams are left alone and only the offset list is
    ''' released.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub
	
	''' <summary>
	''' With disposing True, both streams are closed and finalization is suppressed. In either case
	''' the offset list is emptied and dropped, so no further objects can be recorded afterwards.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' Remove reference to each object
		' and free all memory
		
		If disposing Then
			If fileWriter IsNot Nothing Then fileWriter.Close()
			If memoryStream IsNot Nothing Then memoryStream.Close()
		End If
		objectOffsets.Clear()
		objectOffsets = Nothing
		If disposing Then GC.SuppressFinalize(Me)
	End Sub
	
	''' <summary>
	''' Page size in PDF units, used both for the MediaBox and for the matrix that stretches each
	''' image over the page.
	''' </summary>
	Private pageWidth As Single
    Public Function GetPageWidth() As Single
        Return pageWidth
    End Function
    Public Sub SetPageWidth(ByVal value As Single)
        pageWidth = value
    End Sub
	
	Private pageHeight As Single
    Public Function GetPageHeight() As Single
        Return pageHeight
    End Function
    Public Sub SetPageHeight(ByVal value As Single)
        pageHeight = value
    End Sub
	
	''' <summary>
	''' Pixel dimensions written into every image XObject, so all images share them.
	''' </summary>
	Private imageWidth As Integer
	Public Function GetImageWidth() As Integer
		Return imageWidth
	End Function
	Public Sub SetImageWidth(ByVal value As Integer)
		imageWidth = value
	End Sub
	
	Private imageHeight As Integer
	Public Function GetImageHeight() As Integer
		Return imageHeight
	End Function
	Public Sub SetImageHeight(ByVal value As Integer)
		imageHeight = value
	End Sub
	
	Private filePath As String
	Public Function GetFilePath() As String
		Return filePath
	End Function
	Public Sub SetFilePath(ByVal value As String)
		filePath = value
	End Sub
	
	Private documentTitle As String
	Public Property Title() As String
		Get
			Title = documentTitle
		End Get
		Set(ByVal value As String)
			documentTitle = value
		End Set
	End Property
	
	''' <summary>
	''' Must be set before CreateFile, because the page tree and resource dictionary written there
	''' already number pages and images from it. It must also equal the number of WriteImage calls.
	''' </summary>
	Private pageCount As Integer
	
	Public Function GetPageCount() As Integer
		Return pageCount
	End Function
	Public Sub SetPageCount(ByVal value As Integer)
		pageCount = value
	End Sub
	
	' Object id (Index in pdf)
	Private objectId As Integer
	' Offset of each object (for xref)
	Private objectOffsets As System.Collections.ArrayList
	' Page root
	Private pagesRootId As Integer
	' File handles
	Private fileWriter As System.IO.StreamWriter
	Private memoryStream As System.IO.MemoryStream
	
	' Get number in ten digit
	Private Function FormatOffset(ByVal value As Long) As String
		' Left-pads with zeros to the ten digits an xref entry needs, so 1234 becomes 0000001234;
		' numbers of ten or more digits pass through unchanged.
		Dim length As Integer
		Dim text As String
		
		text = CStr(value)
		length = Len(text)
		If length < 10 Then
			Dim padCount As Integer
			Dim builder As New System.Text.StringBuilder
			padCount = 10 - length
			builder.Append("0"c, padCount)
			text = builder.ToString & text
		End If
		Return text
	End Function
	
	Private Sub WriteXRefAndTrailer()
		
		' XRef
		Dim xrefPosition As Long
		' The table starts at the current end of the stream, and startxref reports this byte
		' position.
		xrefPosition = memoryStream.Length
		WriteString("xref" & VB.Chr(10))
        ' The count includes the free entry for object 0.
        WriteString("0 " & CStr(objectOffsets.Count + 1) & VB.Chr(10))
		WriteString("0000000000 65535 f " & VB.Chr(10))
		Dim index As Integer
        Dim lastIndex As Integer = objectOffsets.Count - 1
        ' Entry i is taken as object i+1, which holds because offsets are appended in
        ' object-number order.
        For index = 0 To lastIndex
            WriteString(FormatOffset(CLng(objectOffsets.Item(index))) & " 00000 n " & VB.Chr(10))
        Next index
		
		'Trailer
        WriteString("trailer" & VB.Chr(10) & "<<" & VB.Chr(10) & "/Size " & CStr(objectOffsets.Count + 1) & VB.Chr(10) & "/Root 1 0 R" & VB.Chr(10) & "/Info " & CStr(objectId) & " 0 R" & VB.Chr(10) & ">>" & VB.Chr(10))
        ' The trailer's Info reference uses the current objectId, so WriteInfo must write the last
        ' object before this method runs.
        WriteString("startxref" & VB.Chr(10) & CStr(xrefPosition) & VB.Chr(10) & "%%EOF" & VB.Chr(10))
	End Sub
	
	''' <summary>
	''' These must be the first bytes in the stream, since object offsets are measured from its
	''' start.
	''' </summary>
	Private Sub WriteHeader()
		' Start by creating the header
		WriteString("%PDF-1.1" & VB.Chr(10) & VB.Chr(10))
	End Sub
	
	Private Sub WriteInfo()
        BeginObject()
        WriteString("/Title (" & documentTitle & ")" & VB.Chr(10))
        ' The creation date uses local time with no time-zone suffix.
        WriteString("/CreationDate (D:" & VB.Format(VB.Now, "yyyyMMddHHmmss") & ")" & VB.Chr(10))
		EndObject()
	End Sub
	
	' Tools
	Private Sub BeginObject()
		' Ids start at 1 because objectId begins at 0. The offset is taken before the object
		' header, so the xref points at the "n 0 obj" line; callers close the dictionary with
		' EndObject or by writing ">>" themselves.
		objectId = objectId + 1
		objectOffsets.Add(memoryStream.Length)
		WriteString((CStr(objectId)) & " 0 obj" & VB.Chr(10) & "<<" & VB.Chr(10))
	End Sub
	
	Private Sub EndObject()
		WriteString(">>" & VB.Chr(10) & "endobj" & VB.Chr(10) & VB.Chr(10))
	End Sub
	
	''' <summary>
	''' Each page uses three consecutive objects: the page dictionary, its content stream, and a
	''' separate object holding that stream's length, which is why WriteCatalogAndPages steps kid
	''' references by 3.
	''' </summary>
	Private Sub WritePage(ByVal imageIndex As Integer)
		
		Dim startPosition As Long
        Dim contentLength As Long

        BeginObject()
        WriteString("/Type /Page" & VB.Chr(10))
        WriteString("/Parent " & CStr(pagesRootId) & " 0 R" & VB.Chr(10))
        ' The content stream is the very next object.
        WriteString("/Contents [" & CStr(objectId + 1) & " 0 R]" & VB.Chr(10))
        EndObject()
		
		'Draw the page
        BeginObject()
        ' Length points forward to an object written after the stream, because the byte count is
        ' known only once the content is written. The dictionary is closed here rather than with
        ' EndObject because the stream must follow it.
        WriteString("/Length " & CStr(objectId + 1) & " 0 R" & VB.Chr(10) & ">>" & VB.Chr(10))
 	    WriteString("stream" & VB.Chr(10))
        ' Counting starts after the line break of the stream keyword.
        startPosition = memoryStream.Length()
        ' The cm matrix scales the image's unit square to the whole page. Replace turns a comma
        ' decimal separator, which VB.Format can emit under some cultures, into the period PDF
        ' requires.
        WriteString("q" & VB.Chr(10))
        'Drawing command that sets the photo's size and position on the page.
        WriteString(Replace(VB.Format(pageWidth, "0.0000"), ",", ".") & " 0 0 " & Replace(VB.Format(pageHeight, "0.0000"), ",", ".") & " 0.0000 0.0000 cm" & VB.Chr(10))
        ' Draw an image
        WriteString("/Image" & CStr(imageIndex) & " Do" & VB.Chr(10))
        WriteString("Q" & VB.Chr(10))
		
		'Obtain length of the content that was written out, and save it.
        contentLength = CLng(memoryStream.Length - startPosition)
       WriteString("endstream" & VB.Chr(10) & "endobj" & VB.Chr(10) & VB.Chr(10))
        ' Create an object for the length of the content streams
        objectOffsets.Add(memoryStream.Length)
        ' The length object holds a bare number rather than a dictionary, so its offset and id are
        ' recorded by hand instead of with BeginObject.
        objectId = objectId + 1
        WriteString(CStr(objectId) & " 0 obj" & VB.Chr(10) & CStr(contentLength) & VB.Chr(10) & "endobj" & VB.Chr(10) & VB.Chr(10))
	End Sub
	
	Private Sub WriteCatalogAndPages()
        Dim pageIndex As Integer

        BeginObject()
        'create the catalog
        WriteString("/Type /Catalog" & VB.Chr(10))
        ' The catalog is object 1, so the page tree it points to is object 2.
        WriteString("/Pages " & CStr(objectId + 1) & " 0 R" & VB.Chr(10))
        EndObject()

        'Create all pages object for total pages
        BeginObject()
        WriteString("/Type /Pages" & VB.Chr(10))
        WriteString("/Count " & CStr(pageCount) & VB.Chr(10))
        WriteString("/MediaBox [" & "0 0 " & Replace(VB.Format(pageWidth, "0.0000"), ",", ".") & " " & Replace(VB.Format(pageHeight, "0.0000"), ",", ".") & "]" & VB.Chr(10))
        ' Here objectId is 2; resources take 3 and images 4 to pageCount+3, so the first page is
        ' pageCount+4. With two pages, for example, the kids are 6 and 9.
        WriteString("/Kids [" & VB.Chr(10) & CStr(objectId + pageCount + 2) & " 0 R" & VB.Chr(10))
        ' For a single page this loop is skipped.
        For pageIndex = 2 To pageCount
            WriteString(CStr((pageIndex - 1) * 3 + objectId + pageCount + 2) & " 0 R" & VB.Chr(10))
        Next
        WriteString("]" & VB.Chr(10))

        'resource dictionary
        WriteString("/Resources " & CStr(objectId + 1) & " 0 R" & VB.Chr(10))
        EndObject()

        ' Kept for the Parent entry of every page.
        pagesRootId = objectId
	End Sub
	
	Private Sub WriteResources()
		Dim imageIndex As Integer
		
        BeginObject()
        'Important the stream to be drawn by ACROBAT distiller
        WriteString("/ProcSet [/PDF /Text /ImageC]" & VB.Chr(10))
        'All xobjects used by page
        WriteString("/XObject <<" & VB.Chr(10))
        For imageIndex = 0 To pageCount - 1
            ' Images directly follow the resources, so with objectId at 3, Image0 is object 4.
            WriteString("/Image" & CStr(imageIndex) & " " & CStr(objectId + imageIndex + 1) & " 0 R" & VB.Chr(10))
        Next imageIndex
        WriteString(">>" & VB.Chr(10))
        EndObject()

    End Sub
	
	Private Sub WriteString(ByVal text As String)
		Dim bytes() As Byte
		' ASCII encoding turns any non-ASCII character, such as one in the title, into a question
		' mark.
		bytes = System.Text.Encoding.ASCII.GetBytes(text)
		memoryStream.Write(bytes, 0, bytes.Length)
		
		bytes = Nothing
	End Sub
	
	' Our public functions interface
	Friend Sub DeleteFile()

        ' Abandons the export: both streams are closed before the partly written file at filePath
        ' is deleted.
        memoryStream.Close()
        fileWriter.Close()
		Kill(filePath)
	End Sub
	
	Friend Sub WriteImage(ByVal imageIndex As Integer, ByRef data As Byte())
	
        BeginObject()

        WriteString("/Type /XObject" & VB.Chr(10))
        WriteString("/Subtype /Image" & VB.Chr(10))
        WriteString("/Name /Image" & CStr(imageIndex) & VB.Chr(10))
        WriteString("/Width " & CStr(imageWidth) & VB.Chr(10))
        WriteString("/Height " & CStr(imageHeight) & VB.Chr(10))
        WriteString("/BitsPerComponent 8" & VB.Chr(10))
        WriteString("/ColorSpace /DeviceRGB" & VB.Chr(10))
        WriteString("/Filter /FlateDecode" & VB.Chr(10))
		' The length counts the two prefix bytes, the data and the four checksum bytes, which is
		' UBound+1 plus 6.
		WriteString("/Length " & CStr(VB.UBound(data) + 7) & VB.Chr(10))
		WriteString(">>" & VB.Chr(10) & "stream" & VB.Chr(10))
		' data is written as received after these two bytes, so it is taken to be compressed
		' already.
		memoryStream.WriteByte(CByte(Asc("X")))
		memoryStream.WriteByte(CByte(133))
		memoryStream.Write(data, 0, VB.UBound(data) + 1)
		
		' Adler-32 checksum
		' zlib takes Adler-32 over the uncompressed bytes, so data is inflated back first.
		Dim plain As Byte() = Rendering.GridHelpers.InflateData(data)
		Dim low As UInteger
		Dim high As UInteger
		Dim index As Integer
		Dim remaining As Integer
		index = 0
		remaining = plain.Length
		low = 1 'sum low word
        high = 0 'sum high word
		While remaining <> 0
			Dim count As Integer
			' Blocks of at most 5550 bytes keep the high sum from overflowing a UInteger before it
			' is folded.
			If remaining > 5550 Then
                count = 5550
            Else
                count = remaining
            End If
            remaining = remaining - count
            Do While count <> 0
                low = low + CUInt(plain(index))
                high = high + low
                index = index + 1
                count = count - 1
            Loop
			' Folding x into (x And FFFF) + (x >> 16) * 15 keeps it congruent modulo 65521,
			' because 65536 leaves 15 over 65521. The division is exact since the low bits are
			' masked first.
			low = CUInt((low And &HFFFFUL) + ((low And &HFFFF0000UL) / 65536 * 15))
			high = CUInt((high And &HFFFFUL) + ((high And &HFFFF0000UL) / 65536 * 15))
		End While
		' For example, plain bytes 1 and 2 give low 2 then 4 and high 2 then 6, so the trailing
		' bytes are 00 06 00 04; empty input gives 00 00 00 01.
		low = CUInt(CLng(low) Mod 65521)
        high = CUInt((high And &HFFFFUL) + ((high And &HFFFF0000UL) / 65536 * 15))
        high = CUInt(CLng(high) Mod 65521)
		
		' The checksum is written big-endian, high sum first.
		memoryStream.WriteByte(CByte((high And &HFF00UL) / 256))
		memoryStream.WriteByte(CByte(high And &HFFUL))
		memoryStream.WriteByte(CByte((low And &HFF00UL) / 256))
		memoryStream.WriteByte(CByte(low And &HFFUL))
		
		WriteString(VB.Chr(10) & "endstream" & VB.Chr(10) & "endobj" & VB.Chr(10) & VB.Chr(10))
	End Sub
	
	' Set up our pdf system
	Friend Function CreateFile() As Boolean
		
		Try
			' Any failure while deleting or opening the file is swallowed and leaves the result
			' False, so nothing is written to the stream.
			If VB.Len(VB.Dir(filePath)) > 0 Then Kill(filePath)
			
			' Create the file
			fileWriter = New System.IO.StreamWriter(filePath)
			
			' Create Memory stream
			memoryStream = New System.IO.MemoryStream
			
			CreateFile = True
		Catch ex As Exception
		End Try
		
		' The objects that depend only on settings come first, fixing objects 1 to 3 before any
		' image.
		If CreateFile Then
			'Start generating the core body content
			WriteHeader()
			WriteCatalogAndPages()
			WriteResources()
		End If
		
		Return CreateFile
	End Function
	
	Friend Function Save() As Boolean
		Dim pageIndex As Integer
		
		For pageIndex = 0 To pageCount - 1
			' Write out each page in the document
			WritePage(pageIndex)
		Next pageIndex
        ' Info must follow the pages because the trailer names the last object as Info.
        WriteInfo()
        WriteXRefAndTrailer()
		
		' Flush memory stream to file stream in one go
		memoryStream.WriteTo(fileWriter.BaseStream)
		
		' The copy above goes to the StreamWriter's base stream, bypassing its text encoding, and
		' closing both streams afterwards finishes the file.
		memoryStream.Close()
		fileWriter.Close()
		
		' Returns True whenever no exception is thrown.
		Save = True
		
	End Function
	
	
	Public Sub New()
		
		MyBase.New()
		' The offset list must exist before any object is begun.
		objectOffsets = New System.Collections.ArrayList
		
	End Sub
End Class
End Namespace
