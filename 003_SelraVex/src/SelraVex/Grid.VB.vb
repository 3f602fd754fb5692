' Helper routines of the Grid control that filter typed characters by mask type, turn marked-up
' cell text into HTML, map colors and fonts to table indices, size a picture to fit a cell area,
' and resolve merged cells. Merged-cell work shares two pieces of state: _mergedRanges, which
' BinarySearchMerge needs sorted by MinCol then MinRow, and _cellHandles, whose negative markers
' FindMergeIndex walks to reach a merge's top-left cell before searching. HasFormulaAt chains
' PointToCell, FindMergeIndex and LoadCellData. GetFontIndex grows _fontTable in place, and the
' mask helpers report bad input through MaskError for _currentCell.
Imports System.Xml
Imports SelraVex.Controls
Imports Rendering

Namespace SelraVex
Partial Public Class Grid
	Inherits UserControl

	Const Salmon As Integer = 29

	''' <summary>
	''' Returns the text to insert for ch under maskType, or "" when the character is dropped. Types
	''' 0 and 1 accept anything, and any maskType outside 0 to 6 falls to the final return of ch
	''' unchanged. decimalPlaces matters only for type 6. Where a full-width range is matched, the
	''' character is rebuilt by adding a fixed offset to its Asc code.
	''' </summary>
	Private Function FormatMaskChar(ByVal maskType As Byte, ByVal decimalPlaces As Integer, ByVal ch As Char) As String
		Dim converted As String
		Select Case maskType
			Case 0, 1
				Return CStr(ch)
			' Digits are kept, with full-width ones converted first; any non-digit raises
			' MaskError and is dropped. For example "7" falls out of the Select and returns "7",
			' while "x" returns "".
			Case 2 'numerics
				If Char.IsDigit(ch) Then
					If ch >= "０" AndAlso ch <= "９" Then
						converted = Chr(Asc(ch) + 23680)
						Return converted.ToString()
					End If
				Else
					RaiseEvent MaskError(Me, New MaskErrorEventArgs(_currentCell.Row, _currentCell.Column))
					Return ""
				End If
			' Full-width capitals are converted; other letters and digits fall through unchanged;
			' everything else raises MaskError.
			Case 3 'letters and numbers
				If ch >= "Ａ" AndAlso ch <= "Ｚ" Then
					converted = Chr(Asc(ch) + 23680)
					Return converted.ToString()
				End If
				If Not Char.IsLetter(ch) AndAlso Not Char.IsDigit(ch) Then
					RaiseEvent MaskError(Me, New MaskErrorEventArgs(_currentCell.Row, _currentCell.Column))
					Return ""
				End If
			' Lowercase letters are upper-cased, while uppercase letters, digits and white space
			' pass; the rest raise MaskError. For example "a" returns "A".
			Case 4
				If Char.IsLower(ch) Then Return UCase(ch.ToString())
				If ch >= "ａ" AndAlso ch <= "ｚ" Then
					converted = Chr(Asc(ch) + 23680)
					Return converted.ToString()
				End If
				If Not Char.IsUpper(ch) AndAlso Not Char.IsDigit(ch) AndAlso Not Char.IsWhiteSpace(ch) Then
					RaiseEvent MaskError(Me, New MaskErrorEventArgs(_currentCell.Row, _currentCell.Column))
					Return ""
				End If
			' Mirror of type 4: uppercase letters are lower-cased, and only lowercase letters,
			' digits and white space pass.
			Case 5
				If Char.IsUpper(ch) Then Return LCase(ch.ToString())
				If ch >= "Ａ" AndAlso ch <= "Ｚ" Then
					converted = Chr(Asc(ch) + 23680)
					Return converted.ToString()
				End If
				If Not Char.IsLower(ch) AndAlso Not Char.IsDigit(ch) AndAlso Not Char.IsWhiteSpace(ch) Then
					RaiseEvent MaskError(Me, New MaskErrorEventArgs(_currentCell.Row, _currentCell.Column))
					Return ""
				End If
			' Accepts a sign, digits and the separator from GridHelpers.DecimalSeparator. Anything else
			' returns "" without raising MaskError.
			Case 6
				Select Case ch
					Case "+"c, "-"c
						Return CStr(ch)
					Case "0"c To "9"c
						Return CStr(ch)
					Case "０"c To "９"c
						converted = Chr(Asc(ch) + 23680)
						Return converted.ToString()
					' The separator is accepted only when the mask allows decimal places, so with
					' "." as the separator and decimalPlaces 0, "." returns "".
					Case CChar(GridHelpers.DecimalSeparator)
						If decimalPlaces > 0 Then
							Return CStr(ch)
						Else
							Return ""
						End If
					Case Else
						Return ""
				End Select
		End Select
		' Reached by accepted characters of types 2 to 5 and by any unlisted maskType.
		Return ch.ToString
	End Function

	' A character the open editor's mask refuses raises MaskError for the current cell.
	Private Sub Editor_InvalidInput(ByVal sender As Object, ByVal e As EventArgs) Handles TextEditor.InvalidInput, RowModel.InvalidCharacter
		RaiseEvent MaskError(Me, New MaskErrorEventArgs(_currentCell.Row, _currentCell.Column))
	End Sub

	''' <summary>
	''' A column qualifies when it is visible and has a positive cell width; when checkLocked is
	''' True, bit 32 of its Alignment must also be clear.
	''' </summary>
	Private Function IsColumnSelectable(ByVal col As Integer, ByVal checkLocked As Boolean) As Boolean
		IsColumnSelectable = (_columnInfos(col).Visible AndAlso (_columnInfos(col).CellWidth > 0) AndAlso (Not checkLocked OrElse (_columnInfos(col).Alignment And 32) = 0))
	End Function

	''' <summary>
	''' Scans the child controls for one whose runtime type equals that of GetColumnModel() and
	''' whose Col equals col, returning the first such match or Nothing.
	''' </summary>
	Private Function FindComboEditor(ByVal col As Integer) As ComboEditor
		Dim index As Integer
		For index = 0 To [Controls].Count - 1
			If [Controls](index).GetType Is GetColumnModel().GetType Then
				If CType([Controls](index), ComboEditor).Col = col Then Return CType([Controls](index), ComboEditor)
			End If
		Next index
		Return Nothing
	End Function

	''' <summary>
	''' Works in two passes. First, every "?" after each `&lt;c style="` opening, up to the next
	''' "&lt;", is turned into Chr(1); then everything from each Chr(1) through the following "&gt;"
	''' is dropped. Finally the short tag names s1, e1 and c are renamed to span, div and td when
	''' any styled tag remains.
	''' </summary>
	Private Function ConvertHtmlToText(ByVal html As String) As String

		Dim inTag As Boolean
		Dim pos As Integer
		Dim start As Integer
		Dim text As String

		ConvertHtmlToText = ""
		inTag = False
		start = 0
		text = html
		pos = 1

		Do
			' InStr is 1-based. The next search resumes where the scan stopped, so each opening is
			' handled once, and the loop ends when InStr returns 0.
			start = InStr(pos, text, "<" & "c style=" & Chr(34), CompareMethod.Binary)
			If start <= 0 Then Exit Do
			' Scanning begins 19 characters past the match and stops at the next "<", so only "?"
			' characters inside that stretch become markers.
			For pos = start + 19 To Len(text)
				Select Case Asc(Mid(text, pos, 1))
					Case 60
						Exit For
					Case 63
						Mid(text, pos, 1) = Chr(1)
				End Select
			Next pos
		Loop

		' start is 0 here because the search loop above exits only when InStr returns 0. For
		' example "A" & Chr(1) & "zz>B" appends "A" at the marker and "B" after the loop, giving
		' "AB".
		For pos = 0 To text.Length() - 1
			If inTag Then
				If text.Substring(pos, 1) = ">" Then
					start = pos + 1
					inTag = False
				End If
			Else
				If text.Substring(pos, 1) = Chr(1) Then
					ConvertHtmlToText = ConvertHtmlToText & text.Substring(start, pos - start)
					inTag = True
				End If
			End If
		Next pos

		' After the loop pos equals text.Length, so this appends the tail after the last removed
		' marker, or the whole text when there was none.
		ConvertHtmlToText = ConvertHtmlToText & text.Substring(start, pos - start)

		' Example: `<c style="x">` becomes `<td style="x">`; text with no ` style="` is left as
		' is.
		If ConvertHtmlToText.IndexOf(" style=" & Chr(34)) <> -1 Then
			ConvertHtmlToText = ConvertHtmlToText.Replace("<s1 style=" & Chr(34), "<span style=" & Chr(34))
			ConvertHtmlToText = ConvertHtmlToText.Replace("</s1", "</span")
			ConvertHtmlToText = ConvertHtmlToText.Replace("<e1 style=" & Chr(34), "<div style=" & Chr(34))
			ConvertHtmlToText = ConvertHtmlToText.Replace("</e1", "</div")
			ConvertHtmlToText = ConvertHtmlToText.Replace("<c style=" & Chr(34), "<td style=" & Chr(34))
		End If

	End Function

	''' <summary>
	''' ColorTranslator.ToWin32 packs red in the low byte, then green, then blue, and drops alpha.
	''' The tests run in order and the first match returns a value from 8 to 63; an unlisted color
	''' returns 0. For instance Color.Red gives &amp;HFF and returns 10.
	''' </summary>
	Private Function ColorToIndex(ByVal value As Color) As Short
		Dim win32 As Integer
		win32 = ColorTranslator.ToWin32(value)
		If win32 = CLng("&H0") Then Return 8
		If win32 = CLng("&HFFFFFF") Then Return 9
		If win32 = CLng("&HFF") Then Return 10
		If win32 = CLng("&HFF00") Then Return 11
		If win32 = CLng("&HFF0000") Then Return 12
		If win32 = CLng("&HFFFF") Then Return 13
		If win32 = CLng("&HFF00FF") Then Return 14
		If win32 = CLng("&HFFFF00") Then Return 15
		If win32 = CLng("&H80") Then Return 16
		If win32 = CLng("&H8000") Then Return 17
		If win32 = CLng("&H800000") Then Return 18
		If win32 = CLng("&H8080") Then Return 19
		If win32 = CLng("&H800080") Then Return 20
		If win32 = CLng("&H808000") Then Return 21
		If win32 = CLng("&HC0C0C0") Then Return 22
		If win32 = CLng("&H808080") Then Return 23
		If win32 = CLng("&HFF9999") Then Return 24
		If win32 = CLng("&H663399") Then Return 25
		If win32 = CLng("&HCCFFFF") Then Return 26
		If win32 = CLng("&HFFFFCC") Then Return 27
		If win32 = CLng("&H660066") Then Return 28
		If win32 = CLng("&H8080FF") Then Return 29
		If win32 = CLng("&HCC6600") Then Return 30
		If win32 = CLng("&HFFCCCC") Then Return 31
		If win32 = CLng("&H800000") Then Return 32
		If win32 = CLng("&HFF00FF") Then Return 33
		If win32 = CLng("&HFFFF") Then Return 34
		If win32 = CLng("&HFFFF00") Then Return 35
		If win32 = CLng("&H800080") Then Return 36
		If win32 = CLng("&H80") Then Return 37
		If win32 = CLng("&H808000") Then Return 38
		If win32 = CLng("&HFF0000") Then Return 39
		If win32 = CLng("&HFFCC00") Then Return 40
		If win32 = CLng("&HFFFFCC") Then Return 41
		If win32 = CLng("&HCCFFCC") Then Return 42
		If win32 = CLng("&H99FFFF") Then Return 43
		If win32 = CLng("&HFFCC99") Then Return 44
		If win32 = CLng("&HCC99FF") Then Return 45
		If win32 = CLng("&HFF99CC") Then Return 46
		If win32 = CLng("&H99CCFF") Then Return 47
		If win32 = CLng("&HFF6633") Then Return 48
		If win32 = CLng("&HCCCC33") Then Return 49
		If win32 = CLng("&HCC99") Then Return 50
		If win32 = CLng("&HCCFF") Then Return 51
		If win32 = CLng("&H99FF") Then Return 52
		If win32 = CLng("&H66FF") Then Return 53
		If win32 = CLng("&H996666") Then Return 54
		If win32 = CLng("&H969696") Then Return 55
		If win32 = CLng("&H663300") Then Return 56
		If win32 = CLng("&H669933") Then Return 57
		If win32 = CLng("&H3300") Then Return 58
		If win32 = CLng("&H3333") Then Return 59
		If win32 = CLng("&H3399") Then Return 60
		If win32 = CLng("&H663399") Then Return 61
		If win32 = CLng("&H993333") Then Return 62
		If win32 = CLng("&H333333") Then Return 63

		Return 0

	End Function


	''' <summary>
	''' Normalises range so that MinCol &lt;= EndColumn and MinRow &lt;= EndRow, swapping with index
	''' as the temporary. It then grows the range until no merged range overlaps it only partly.
	''' </summary>
	Private Sub ExpandToMerges(ByRef range As CellRange)
		Dim index As Integer
		Dim changed As Boolean

		If range.MinCol > range.EndColumn Then
			index = range.MinCol
			range.MinCol = range.EndColumn
			range.EndColumn = index
		End If
		If range.MinRow > range.EndRow Then
			index = range.MinRow
			range.MinRow = range.EndRow
			range.EndRow = index
		End If
		If _mergedRanges Is Nothing Then Exit Sub
		' Whole passes repeat because growing the range can make it overlap a merge already passed
		' over. Example: a cell at column 2, row 2, with merges over columns 1 to 3 of row 2 and
		' over rows 1 to 4 of column 3, grows to columns 1 to 3, then to rows 1 to 4. A third pass
		' changes nothing.
		Do
			changed = False
			For index = 0 To UBound(_mergedRanges)
				' Inclusive rectangle intersection: the merge and the range share at least one
				' cell.
				If _mergedRanges(index).MinCol <= range.EndColumn AndAlso _mergedRanges(index).EndColumn >= range.MinCol AndAlso _mergedRanges(index).MinRow <= range.EndRow AndAlso _mergedRanges(index).EndRow >= range.MinRow Then
					If range.MinCol > _mergedRanges(index).MinCol Then
						range.MinCol = _mergedRanges(index).MinCol
						changed = True
					End If
					If range.MinRow > _mergedRanges(index).MinRow Then
						range.MinRow = _mergedRanges(index).MinRow
						changed = True
					End If
					If range.EndColumn < _mergedRanges(index).EndColumn Then
						range.EndColumn = _mergedRanges(index).EndColumn
						changed = True
					End If
					If range.EndRow < _mergedRanges(index).EndRow Then
						range.EndRow = _mergedRanges(index).EndRow
						changed = True
					End If
				End If
			Next index
			If Not changed Then Exit Sub
		Loop
	End Sub

	''' <summary>
	''' Attribute names are read case-insensitively and unknown ones are ignored. Size is parsed
	''' with Val, so non-numeric text gives 0, and a style bit is set only when its value is exactly
	''' "1".
	''' </summary>
	Private Function ReadFontFromXml(ByVal element As XmlElement) As System.Drawing.Font
		Dim attribute As XmlNode
		Dim style As System.Drawing.FontStyle
		Dim size As Single
		Dim faceName As String
		Dim ex As Exception

		faceName = ""

		For Each attribute In element.Attributes
			Select Case LCase(attribute.Name)
				Case "facename"
					faceName = attribute.InnerText
				Case "size"
					size = CSng(Val(attribute.InnerText))
				Case "bold"
					If LCase(attribute.InnerText) = "1" Then style = style Or FontStyle.Bold
				Case "italic"
					If LCase(attribute.InnerText) = "1" Then style = style Or FontStyle.Italic
				Case "underline"
					If LCase(attribute.InnerText) = "1" Then style = style Or FontStyle.Underline
				Case "strikethrough"
					If LCase(attribute.InnerText) = "1" Then style = style Or FontStyle.Strikeout
			End Select
		Next attribute

		' The Font constructor throws for a size of 0 or less, so a missing or bad size attribute
		' yields Nothing rather than an exception.
		Try
			ReadFontFromXml = New System.Drawing.Font(faceName, size, style)
		Catch ex
			ReadFontFromXml = Nothing
		End Try
	End Function


	''' <summary>
	''' Looks for an entry matching name, size and all four style bits (1 bold, 2 italic, 4
	''' underline, 8 strikeout). The search starts at index 1, so entry 0 is never matched. If none
	''' matches, it appends an entry and returns its index. _fontTable must already be allocated,
	''' since UBound is called on it.
	''' </summary>
	Private Function GetFontIndex(ByVal value As System.Drawing.Font) As Short
		Dim index As Integer

		For index = 1 To UBound(_fontTable)
			If _fontTable(index).FontName.CompareTo(value.Name) = 0 AndAlso _fontTable(index).FontSize = value.Size AndAlso (((_fontTable(index).FontStyleBits And 1) <> 0) = value.Bold) AndAlso (((_fontTable(index).FontStyleBits And 2) <> 0) = value.Italic) AndAlso (((_fontTable(index).FontStyleBits And 4) <> 0) = value.Underline) AndAlso (((_fontTable(index).FontStyleBits And 8) <> 0) = value.Strikeout) Then
				Return CShort(index)
			End If
		Next index

		index = UBound(_fontTable) + 1

		' New indices must fit in a Short; once UBound reaches 32767 no entry is added and 0 is
		' returned.
		If index < 32768 Then
			ReDim Preserve _fontTable(index)
			With _fontTable(index)
				.FontName = String.Copy(value.Name)
				.FontSize = value.Size

				' ReDim Preserve gives the new element a FontStyleBits of 0, so these ORs build
				' the bits from scratch.
				If value.Bold Then .FontStyleBits = CByte(.FontStyleBits Or 1)
				If value.Italic Then .FontStyleBits = CByte(.FontStyleBits Or 2)
				If value.Underline Then .FontStyleBits = CByte(.FontStyleBits Or 4)
				If value.Strikeout Then .FontStyleBits = CByte(.FontStyleBits Or 8)
			End With

			Return CShort(index)
		Else
			Return 0
		End If

	End Function

	''' <summary>
	''' Builds "#RRGGBB" from two upper-case hex digits per channel and drops alpha;
	''' Color.FromArgb(10, 255, 0) gives "#0AFF00".
	''' </summary>
	Private Function ColorToHex(ByVal value As Color) As String

		Return "#" & Strings.Right("00" & Hex(value.R), 2) & Strings.Right("00" & Hex(value.G), 2) & Strings.Right("00" & Hex(value.B), 2)

	End Function

	''' <summary>
	''' Takes a point in pixels and returns True only when the cell there has kind 5 and a non-blank
	''' formula. For a merged cell, the merge's top-left cell is tested instead. Every other path
	''' returns the default False.
	''' </summary>
	Private Function HasFormulaAt(ByVal x As Integer, ByVal y As Integer) As Boolean
		Dim kind As Byte
		Dim mergeIndex As Integer
		Dim row As Integer
		Dim col As Integer
		Dim cell As New CellInfo

		If x < 0 OrElse x > TotalWidth OrElse y < 0 OrElse y > TotalHeight Then Return False
		PointToCell(x, y, row, col)
		' The indices from PointToCell are checked against _layout's bounds as written: row
		' against MinColumn and MaxColumn, and col against MinRow and MaxRow.
		If row < _layout.MinColumn OrElse row > _layout.MaxColumn OrElse col < _layout.MinRow OrElse col > _layout.MaxRow Then Exit Function

		' A negative handle marks a cell inside a merge, so data is read from the merge's top-left
		' cell.
		If _cellHandles(col, row).ToInt64() < 0 Then
			mergeIndex = FindMergeIndex(row, col)
			If mergeIndex >= 0 Then
				LoadCellData(_mergedRanges(mergeIndex).MinCol, _mergedRanges(mergeIndex).MinRow, cell, True, True)

				' The low four bits of Flags hold the kind, and kind 6 defers to the column's
				' Kind2. Only kind 5 triggers a second LoadCellData call to read Formula.
				kind = CByte(cell.Flags And 15)
				If kind = 6 Then
					kind = _columnInfos(cell.Column).Kind2
				End If

				If kind = 5 Then
					LoadCellData(_mergedRanges(mergeIndex).MinCol, _mergedRanges(mergeIndex).MinRow, cell, False, True)
					If Len(Trim(cell.Formula)) > 0 Then
						Return True
					End If
				End If

			End If
		ElseIf _cellHandles(col, row).ToInt64() > 0 OrElse (_cellHandles(col, row).ToInt64() = 0 AndAlso Not HasNoDataSource) Then
			' Reached for a positive handle, or for a zero handle when HasNoDataSource is False;
			' the cell's own data is checked the same way.
			LoadCellData(row, col, cell, True, True)

			kind = CByte(cell.Flags And 15)
			If kind = 6 Then
				kind = _columnInfos(cell.Column).Kind2
			End If

			If kind = 5 Then
				LoadCellData(row, col, cell, False, True)
				If Len(Trim(cell.Formula)) > 0 Then
					Return True
				End If
			End If

		End If

	End Function

	''' <summary>
	''' Returns "" when the key lookup throws, the picture is missing or has a zero dimension, or
	''' the spanned columns or rows add up to 0. Otherwise it returns the start of an IMG tag with
	''' width and height, not closed with "&gt;".
	''' </summary>
	Private Function GetScaledPictureSize(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal key As String) As String
		Dim areaHeight As Integer
		Dim areaWidth As Integer
		Dim scale As Double
		Dim picture As System.Drawing.Bitmap
		Dim index As Integer
		Dim picHeight As Integer
		Dim picWidth As Integer
		Dim ex As Exception

		Try
			picture = _imageList.Item(key).Picture
		Catch ex
			GetScaledPictureSize = ""
			Exit Function
		End Try

		If picture Is Nothing Then Return ""
		picWidth = picture.Width
		picHeight = picture.Height
		If picWidth = 0 OrElse picHeight = 0 Then
			Return ""
		End If
		areaWidth = 0

		For index = col1 To col2
			areaWidth = areaWidth + GetColumnWidth(index)
		Next index

		If areaWidth = 0 Then Return ""
		areaHeight = 0

		For index = row1 To row2
			areaHeight = areaHeight + GetRowHeight(index)
		Next index

		If areaHeight = 0 Then Return ""

		' A picture larger than the area in either direction is shrunk by the tighter of the two
		' ratios, which keeps its aspect; smaller pictures keep scale 1. Example: 200 by 100 into
		' 100 by 100 gives ratios 2 and 1, so scale is 0.5 and the result is width 100, height 50.
		If picWidth > areaWidth OrElse picHeight > areaHeight Then
			If CDbl(picWidth) / CDbl(areaWidth) > CDbl(picHeight) / CDbl(areaHeight) Then
				scale = CDbl(areaWidth) / CDbl(picWidth)
			Else
				scale = CDbl(areaHeight) / CDbl(picHeight)
			End If
		Else
			scale = 1
		End If

		' CInt rounds half to even, so a scaled size of 50.5 becomes 50.
		Return "<IMG border=0 width=" & CStr(CInt((picWidth * scale))) & " height=" & CStr(CInt((picHeight * scale)))

	End Function

	''' <summary>
	''' Returns an index into _mergedRanges, or -1 from BinarySearchMerge when no merge starts at
	''' the cell found.
	''' </summary>
	Private Function FindMergeIndex(ByVal row As Integer, ByVal col As Integer) As Integer
		Dim index As Integer
		Dim startCol As Integer
		Dim startRow As Integer

		' Walks up to the first -3 or positive handle, and left to the first -2 or positive
		' handle, to find the merge's top-left cell. The walks stop at 1, so if nothing is found
		' the start stays 0.
		For index = row To 1 Step -1
			If _cellHandles(col, index) = New IntPtr(-3) OrElse _cellHandles(col, index).ToInt64() > 0 Then
				startRow = index
				Exit For
			End If
		Next index

		For index = col To 1 Step -1
			If _cellHandles(index, row) = New IntPtr(-2) OrElse _cellHandles(index, row).ToInt64() > 0 Then
				startCol = index
				Exit For
			End If
		Next index

		' startRow goes into BinarySearchMerge's row argument, which is compared with MinCol, and
		' startCol goes into col, which is compared with MinRow.
		FindMergeIndex = BinarySearchMerge(startRow, startCol)
	End Function

	''' <summary>
	''' Requires at least one entry, sorted by MinCol and then MinRow. Returns the index, or -1 when
	''' no merge starts at (row, col).
	''' </summary>
	Private Function BinarySearchMerge(ByVal row As Integer, ByVal col As Integer) As Integer
		Dim high As Integer
		Dim low As Integer
		Dim middle As Integer

		' Entry 0 is checked as a shortcut before the search begins.
		If _mergedRanges(0).MinCol = row AndAlso _mergedRanges(0).MinRow = col Then Return 0

		low = 0
		high = UBound(_mergedRanges)

		Do While low <= high
			' The / operator gives a Double and CInt rounds half to even: low 0 and high 3 give
			' 1.5 and middle 2, while low 0 and high 1 give 0.5 and middle 0. Middle always lies
			' between low and high, so each pass narrows the range.
			middle = CInt((low + high) / 2)
			If _mergedRanges(middle).MinCol = row AndAlso _mergedRanges(middle).MinRow = col Then
				Return middle
			ElseIf row < _mergedRanges(middle).MinCol OrElse (row = _mergedRanges(middle).MinCol AndAlso col < _mergedRanges(middle).MinRow) Then
				high = middle - 1
			ElseIf row > _mergedRanges(middle).MinCol OrElse (row = _mergedRanges(middle).MinCol AndAlso col > _mergedRanges(middle).MinRow) Then
				low = middle + 1
			End If
		Loop
		Return -1

	End Function

End Class
End Namespace
