' Builds a PDF-style document of numbered objects in memory and writes it to a file in one step at
' the end. Start clears any old file, opens the output and writes the catalog and outline objects.
' WriteChunk then adds one image object per call. Finish adds one page per row, an info object and
' a trailer, then copies the buffer to disk. Each object begun through BeginObject raises
' m_ObjectNumber and records its buffer offset, and the objects refer to each other by numbers
' computed ahead from these counters, so the setters must run before Start.
Namespace Reporting
	Friend Class ReportFileWriter

		Private m_Gain As Single
		Private m_Offset As Single
		Private m_ImageWidth As Integer
		Private m_ImageHeight As Integer
		Private m_FilePath As String
		Private m_Title As String
		Private m_RowCount As Integer
		''' <summary>
		''' Number of the most recently begun object; the first BeginObject makes it 1.
		''' </summary>
		Private m_ObjectNumber As Integer
		''' <summary>
		''' Number of the catalog's second object, set by WriteCatalog and referenced by each page.
		''' </summary>
		Private m_ParentObject As Integer
		Private m_Writer As System.IO.StreamWriter
		''' <summary>
		''' All output collects here; the file on disk receives nothing until Finish.
		''' </summary>
		Private m_Buffer As System.IO.MemoryStream
		''' <summary>
		''' Buffer position where each object starts, in object order; the trailer lists them.
		''' </summary>
		Private m_Offsets As New ArrayList

		Public Sub Release()
			Dispose(True)
		End Sub

		Protected Overrides Sub Finalize()
			Try
				Dispose(False)
			Finally
				MyBase.Finalize()
			End Try
		End Sub

		''' <summary>
		''' Only the disposing path closes the streams and stops finalization; from the finalizer,
		''' just the offset list is dropped.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			m_Offsets.Clear()
			m_Offsets = Nothing
			If disposing Then
				If m_Buffer IsNot Nothing Then m_Buffer.Close()
				If m_Writer IsNot Nothing Then m_Writer.Close()
				GC.SuppressFinalize(Me)
			End If
		End Sub

		Public Function GetGain() As Single
			Return m_Gain
		End Function

		Public Sub SetGain(ByVal value As Single)
			m_Gain = value
		End Sub

		Public Function GetOffset() As Single
			Return m_Offset
		End Function

		Public Sub SetOffset(ByVal value As Single)
			m_Offset = value
		End Sub

		Public Function GetImageWidth() As Integer
			Return m_ImageWidth
		End Function

		Public Sub SetImageWidth(ByVal value As Integer)
			m_ImageWidth = value
		End Sub

		Public Function GetImageHeight() As Integer
			Return m_ImageHeight
		End Function

		Public Sub SetImageHeight(ByVal value As Integer)
			m_ImageHeight = value
		End Sub

		Public Function GetFilePath() As String
			Return m_FilePath
		End Function

		Public Sub SetFilePath(ByVal value As String)
			m_FilePath = value
		End Sub

		Public Property Title() As String
			Get
				Return m_Title
			End Get
			Set(ByVal Value As String)
				m_Title = Value
			End Set
		End Property

		Public Function GetRowCount() As Integer
			Return m_RowCount
		End Function

		Public Sub SetRowCount(ByVal value As Integer)
			m_RowCount = value
		End Sub

		''' <summary>
		''' Left-pads with zeros to ten digits, so 1234 gives 0000001234; values of ten or more
		''' digits pass through unchanged.
		''' </summary>
		Private Function FormatOffset(ByVal value As Long) As String
			Dim result As String
			Dim length As Integer
			Dim text As String

			text = value.ToString
			length = text.Length
			If length < 10 Then
				Dim padding As Integer
				Dim builder As New System.Text.StringBuilder
				padding = 10 - length
				builder.Append("0"c, padding)
				text = builder.ToString & text
			End If
			result = text

			Return result
		End Function

		Private Sub WriteTrailer()
			Dim i As Integer
			Dim startOffset As Long

			' Taken before any trailer text is written, so the last entry points at where the
			' trailer begins.
			startOffset = m_Buffer.Length
			WriteText("135 0 obj" & vbCr & "<<" & vbCr & "/Length " & m_Offsets.Count + 1 & " 0 R" & vbCr & "/Filter [ /ASCII85Decode /FlateDecode ]" & vbCr & ">>" & vbCr & "stream" & vbCr & "")
			' One padded line per recorded object offset, in the order the objects were begun.
			For i = 0 To m_Offsets.Count - 1
				WriteText(FormatOffset(CLng(m_Offsets.Item(i))) & " 0 obj" & vbCr)
			Next
			WriteText("142 0 obj" & vbCr & m_Offsets.Count + 1 & vbCr & "endobj" & vbCr & "143 0 obj" & vbCr & m_ObjectNumber & vbCr & "endobj" & vbCr)
			WriteText("144 0 obj " & vbCr & startOffset & vbCr & "endobj " & vbCr)
		End Sub

		Private Sub WriteHeader()
			WriteText("150 0 obj" & vbCr)
		End Sub

		Private Sub WriteInfo()
			BeginObject()
			WriteText("/TN (" & m_Title & ")" & vbCr)
			' Uses the current local time, formatted with a pattern from the string table.
			WriteText("/CA (" & Format(Now, StringTable.GetString(774)) & ")" & vbCr)
			EndObject()

		End Sub

		Private Sub BeginObject()
			m_ObjectNumber += 1
			' The offset is recorded before the opening line is written, so it points at the
			' object number itself.
			m_Offsets.Add(m_Buffer.Length)
			WriteText(CStr(m_ObjectNumber) & " 0 obj" & vbCr)
		End Sub

		Private Sub EndObject()
			WriteText("endobj" & vbCr)
		End Sub

		''' <summary>
		''' Writes three numbers per page: a page object pointing at m_ParentObject and its content,
		''' the content stream, and a trailing object holding the stream's byte length. The length
		''' object is numbered ahead as m_ObjectNumber + 1, because it can only be written once the
		''' stream has been measured.
		''' </summary>
		Private Sub WritePage(ByVal pageIndex As Integer)
			BeginObject()
			WriteText(StringTable.GetString(864))
			WriteText(StringTable.GetString(892) & m_ParentObject & StringTable.GetString(912))
			WriteText(StringTable.GetString(926) & m_ObjectNumber + 1 & StringTable.GetString(952))
			EndObject()
			BeginObject()
			WriteText(StringTable.GetString(968) & m_ObjectNumber + 1 & StringTable.GetString(988))
			WriteText(StringTable.GetString(1008))
			Dim streamLength As Long
			Dim streamStart As Long = m_Buffer.Length
			WriteText(StringTable.GetString(1026))
			WriteText(Replace(Format(m_Gain, StringTable.GetString(1034)), StringTable.GetString(1050), StringTable.GetString(1056)) & StringTable.GetString(1062) & Replace(Format(m_Offset, StringTable.GetString(1076)), StringTable.GetString(1092), StringTable.GetString(1098)) & StringTable.GetString(1104))
			WriteText(StringTable.GetString(1144) & pageIndex & StringTable.GetString(1160))
			WriteText(StringTable.GetString(1172))
			' Counts only the bytes written between the stream's opening and closing text.
			streamLength = m_Buffer.Length - streamStart
			WriteText(StringTable.GetString(1180))
			' Registered by hand rather than through BeginObject, since its opening line also
			' carries the measured length.
			m_Offsets.Add(m_Buffer.Length)
			m_ObjectNumber += 1
			WriteText(m_ObjectNumber & StringTable.GetString(1220) & streamLength & StringTable.GetString(1238))
		End Sub

		Private Sub WriteCatalog()
			Dim i As Integer

			BeginObject()
			WriteText(StringTable.GetString(1260))
			WriteText(StringTable.GetString(1294) & m_ObjectNumber + 1 & StringTable.GetString(1312))
			EndObject()
			BeginObject()
			WriteText(StringTable.GetString(1326))
			WriteText(StringTable.GetString(1356) & m_RowCount & StringTable.GetString(1374))
			WriteText(StringTable.GetString(1380) & Replace(Format(m_Gain, StringTable.GetString(1414)), StringTable.GetString(1430), StringTable.GetString(1436)) & StringTable.GetString(1442) & Replace(Format(m_Offset, StringTable.GetString(1448)), StringTable.GetString(1464), StringTable.GetString(1470)) & StringTable.GetString(1476))
			' Page references are computed ahead, three numbers per page. With m_ObjectNumber 2
			' and m_RowCount 3, this gives 7, then 10 and 13. These match the pages only if
			' WriteChunk ran exactly m_RowCount times between Start and Finish.
			WriteText(StringTable.GetString(1484) & m_ObjectNumber + m_RowCount + 2 & StringTable.GetString(1504))
			For i = 2 To m_RowCount
				WriteText((i - 1) * 3 + m_ObjectNumber + m_RowCount + 2 & StringTable.GetString(1518))
			Next
			WriteText(StringTable.GetString(1532))
			WriteText(StringTable.GetString(1540) & m_ObjectNumber + 1 & StringTable.GetString(1566))
			EndObject()
			m_ParentObject = m_ObjectNumber
		End Sub

		Private Sub WriteOutline()
			Dim i As Integer

			BeginObject()
			WriteText(StringTable.GetString(1580))
			WriteText(StringTable.GetString(1644))
			' Entries point at the objects right after the outline, which are the images
			' WriteChunk adds next; with the outline as object 3, they are 4, 5 and 6.
			For i = 0 To m_RowCount - 1
				WriteText(StringTable.GetString(1672) & i & StringTable.GetString(1688) & m_ObjectNumber + i + 1 & StringTable.GetString(1694))
			Next
			WriteText(StringTable.GetString(1708))
			EndObject()
		End Sub

		Private Sub WriteText(ByVal text As String)
			Dim bytes As Byte()
			' ASCII encoding turns any non-ASCII character, such as one in the title, into a
			' question mark.
			bytes = System.Text.Encoding.ASCII.GetBytes(text)
			m_Buffer.Write(bytes, 0, bytes.Length)
			bytes = Nothing
		End Sub

		Friend Sub CloseAndDelete()
			m_Buffer.Close()
			m_Writer.Close()
			' Removes the file that Start created; the buffered output is discarded.
			Kill(m_FilePath)
		End Sub

		Friend Sub WriteChunk(ByVal name As Integer, ByRef data As Byte())
			Dim sumA As UInteger
			Dim sumB As UInteger
			Dim remaining As Integer
			Dim position As Integer

			BeginObject()
			WriteText("" & vbCr & "<<" & vbCr & "/Filter [ /FlateDecode ]" & vbCr & "")
			WriteText("/Type /XObject" & vbCr)
			WriteText("/Name /" & name & vbCr)
			WriteText("/Width " & m_ImageWidth & vbCr)
			WriteText("/Height " & m_ImageHeight & vbCr)
			WriteText("/Subtype /Image" & vbCr)
			WriteText("/BitsPerComponent 8" & vbCr)
			WriteText("/ColorSpace /DeviceRGB" & vbCr)
			' The length counts the data plus two header bytes and the four checksum bytes, so it
			' is UBound + 1 + 6.
			WriteText("/Length " & UBound(data) + 7 & vbCr)
			WriteText(">>" & vbCr & "stream" & vbCr)
			m_Buffer.WriteByte(&H58)
			m_Buffer.WriteByte(&H85)
			m_Buffer.Write(data, 0, UBound(data) + 1)
			' Adler-32 over the raw data; empty data leaves sumA = 1 and sumB = 0.
			' zlib takes Adler-32 over the uncompressed bytes, so data is inflated back first.
			Dim plain As Byte() = Rendering.GridHelpers.InflateData(data)
			sumA = 1
			sumB = 0
			position = 0
			remaining = plain.Length
			While remaining <> 0
				Dim blockSize As Integer
				' Summing at most 5550 bytes before each fold keeps sumA and sumB within UInteger
				' range.
				If remaining > 5550 Then
					blockSize = 5550
				Else
					blockSize = remaining
				End If

				remaining = remaining - blockSize
				While blockSize <> 0
					sumA += plain(position)
					sumB += sumA
					position += 1
					blockSize -= 1
				End While

				' 65536 is congruent to 15 mod 65521, so adding the low 16 bits to 15 times the
				' high part shrinks the sum while keeping it congruent.
				sumA = (sumA And 65535) + ((sumA And &HFFFF0000) / 65536) * 15
				sumB = (sumB And 65535) + ((sumB And &HFFFF0000) / 65536) * 15
			End While
			sumA = sumA Mod 65521
			sumB = (sumB And 65535) + ((sumB And &HFFFF0000) / 65536) * 15
			sumB = sumB Mod 65521
			' Written big-endian with sumB before sumA; for plain = {1}, the bytes are 00 02 00
			' 02.
			m_Buffer.WriteByte((sumB And 65280) / 256)
			m_Buffer.WriteByte(sumB And 255)
			m_Buffer.WriteByte((sumA And 65280) / 256)
			m_Buffer.WriteByte(sumA And 255)
			WriteText(vbCr & "endstream" & vbCr & "endobj" & vbCr)
		End Sub

		Friend Function Start() As Boolean

			Try
				' Any failure while deleting the old file or opening the new one is swallowed,
				' leaving Start False and nothing written.
				If Len(Dir(m_FilePath, FileAttribute.Normal)) > 0 Then
					Kill(m_FilePath)
				End If
				m_Writer = New System.IO.StreamWriter(m_FilePath)
				m_Buffer = New System.IO.MemoryStream
				Start = True
			Catch ex As Exception
			End Try
			If Start Then
				WriteHeader()
				' Must come before any WriteChunk call, because the outline numbers the image
				' objects that follow it.
				WriteCatalog()
				WriteOutline()
			End If

		End Function

		Friend Function Finish() As Boolean
			Dim i As Integer
			' Pages are written after all chunks, which matches the numbers the catalog computed.
			For i = 0 To m_RowCount - 1
				WritePage(i)
			Next
			WriteInfo()
			WriteTrailer()

			' Copies the whole buffer into the file; this is the only write to disk.
			m_Buffer.WriteTo(m_Writer.BaseStream)
			m_Buffer.Close()
			m_Writer.Close()

			' Always returns True; failures propagate as exceptions instead.
			Finish = True
		End Function
	End Class
End Namespace
