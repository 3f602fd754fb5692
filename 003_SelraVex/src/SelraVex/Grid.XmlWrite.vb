' Turns the complete state of the grid control into one XmlDocument. That state covers sheet
' appearance and behavior options, print setup, report titles, the _columnInfos and _rowInfos
' entries, the font and style tables, cell contents, charts, embedded image files, combo-box
' lists, merged ranges and page breaks. A single function does the work in two phases: it first
' adds up a weighted object count, then writes each section in a fixed order under one root while
' raising progress events scaled against that count. Every element and attribute name comes from
' StringTable by number. Most settings are written only when they differ from a default fixed in
' the code. Top-level sections that end up with no children are removed before the document is
' returned.
Imports System.Drawing
Imports System.Xml

Namespace SelraVex
Partial Public Class Grid
	Inherits System.Windows.Forms.UserControl

#Region " grid object model "

	''' <summary>
	''' Builds the document in one write pass per section, after a counting pass that sizes the
	''' progress reporting. It also calls RemoveUnusedFontsAndStyles, so the font and style tables
	''' can change as a side effect before anything is written. Progress goes to 0, 2 and 5 on fixed
	''' steps, then runs upward from 5 as weighted objects are written. Only the paper-size read is
	''' wrapped in a Try, so a failure while loading a cell or reading an image file propagates out
	''' and no document is returned.
	''' </summary>
	Private Function SerializeLayout() As XmlDocument
		' lNumObjects starts at zero, as every uninitialized VB Integer does. It grows by the same
		' weight for each object that the total below assigned to it, so the ratio lNumObjects /
		' lTotalNum tracks how far the write has got.
		Dim lNumObjects As Integer
		Dim lFile As Integer
		Dim aData() As Byte
		Dim oHeader As XmlElement
		Dim oSheets As XmlElement
		Dim oSheet As XmlElement
		Dim lXMLProgress As Integer
		Dim lTotalNum As Integer
		Dim oobj As XmlElement

		Dim lIndex As Integer
		Dim Ex As Exception
		' cell is one buffer that LoadCellData fills for each visited cell, in both the counting
		' pass and the writing pass.
		Dim cell As CellInfo
		' rangeName is a scratch string reused for the combined values of column alignment and
		' style BoxLeft. Both places assign it fresh in a Select that covers every value of the
		' masked bits 0 to 3, so no text carries over from an earlier iteration.
		Dim rangeName As String = ""

		RaisePercentComplete(StringTable.GetString(28148), 0)

		' Runs before any counting, so the UBound of the font and style tables read for the total
		' is the same size the later font and style loops walk.
		RemoveUnusedFontsAndStyles()

		RaisePercentComplete(StringTable.GetString(28174), 2)

		' This is the progress estimate. Each section is weighted as it is counted here: 2 for the
		' header, 10 each for sheet options, print setup, every column header and every
		' image, 5 per title and per column, and 1 per row, font, page break and list item. Charts
		' weigh 16, formulas 8 and merged ranges 4. If a weight here changes, the matching
		' increment below must change too.
		lTotalNum = 2

		' These two fixed tens are the sheet options and print setup sections. Each adds 10 to the
		' progress in a single step, however many of its elements are actually written.
		lTotalNum = lTotalNum + 10
		lTotalNum = lTotalNum + 10

		lTotalNum = lTotalNum + reportTitles.Count * 5 'title rows

		' This term is sized from MaxRow, and the next from MaxColumn, because the loop over
		' _columnInfos below runs from 0 to MaxRow and the loop over _rowInfos runs from 0 to
		' MaxColumn. The weights follow those loop bounds rather than the names.
		lTotalNum = lTotalNum + (_layout.MaxRow + 1) * 5 'columns
		lTotalNum = lTotalNum + (_layout.MaxColumn + 1)
		' UBound is one less than the element count, hence the +1; a table whose only entry is
		' index 0 still counts as one.
		lTotalNum = lTotalNum + (UBound(_fontTable) + 1) * 1 'fonts
		' Each style weighs 10, matching the increment at the end of the style loop.
		lTotalNum = lTotalNum + (UBound(_styleTable) + 1) * 10
		lTotalNum = lTotalNum + _charts.Count * 16 'charts
		lTotalNum = lTotalNum + _imageList.Count() * 10 'images
		lTotalNum = lTotalNum + (UBound(_mergedRanges) + 1) * 4 'merged ranges
		' Each horizontal and vertical page break weighs 1, matching the per-break increment in
		' the two page-break loops.
		lTotalNum = lTotalNum + _hPageBreaks.Count()
		lTotalNum = lTotalNum + _vPageBreaks.Count()

		Dim i As Integer
		Dim j As Integer

		' An extra full pass over the cells: each cell whose handle is positive is loaded only to
		' learn whether it has a value, adding 8 per valued cell. i runs to MaxColumn, j runs to
		' MaxRow, and _cellHandles takes j as its first index.
		For i = 0 To _layout.MaxColumn
			For j = 0 To _layout.MaxRow
				If _cellHandles(j, i).ToInt64 > 0 Then
					LoadCellData(i, j, cell, False, True)

					If cell.HasValue Then
						lTotalNum = lTotalNum + 8
					End If
				End If
			Next
		Next

		' Mirrors the combo-list loop near the end: both start at index 1, use the same Kind2 = 1
		' test and the same FindComboEditor lookup, and add 1 for the list plus 1 per item. Index
		' 0 is visited in neither loop.
		For i = 1 To _layout.MaxRow
			If _columnInfos(i).Kind2 = 1 Then
				Dim combo As Global.SelraVex.Controls.ComboEditor = FindComboEditor(i)
				If Not combo Is Nothing Then
					lTotalNum = lTotalNum + 1 + combo.GetItems().Count
				End If
			End If
		Next

		' Counting is done. The fixed 5 marks the start of the write phase, which the formula 5 +
		' 93 * done / total then spreads upward from 5.
		RaisePercentComplete(StringTable.GetString(28200), 5)

		' The document has a single root. Each section below is created as an empty child of it,
		' and any section still without children at the end is removed.
		Dim XmlDoc As New XmlDocument()
		Dim xmlRoot As XmlElement
		xmlRoot = XmlDoc.CreateElement(StringTable.GetString(28226))
		XmlDoc.AppendChild(xmlRoot)

		' AddXmlNode appends the new element under the given parent, and the next line fetches it
		' back as the parent's last child. Every section and record below uses this
		' append-then-take-last pattern, so nothing else may be appended to the same parent in
		' between.
		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(28254), "")
		oHeader = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' The header holds the current time, formatted with a pattern from the string table, plus
		' a fixed second value. Both are written unconditionally, so the header section is never
		' empty and the final cleanup never removes it.
		AddXmlNode(XmlDoc, oHeader, StringTable.GetString(28294), Format(Now, StringTable.GetString(28316)))
		AddXmlNode(XmlDoc, oHeader, StringTable.GetString(28358), StringTable.GetString(28376))

		lNumObjects = lNumObjects + 2
		' Division with / is floating point, and CInt rounds to the nearest integer with halves
		' going to even. Example: with a total of 300, after the header 5 + 93 * 2 / 300 = 5.62,
		' which becomes 6. The fixed terms alone make the total at least 22, so the divisor is
		' never zero.
		lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
		RaisePercentComplete(StringTable.GetString(28386), lXMLProgress)

		' This is the sheet options section. An element here usually appears only when a value
		' differs from the default written in its test, so a reader must assume those same
		' defaults wherever an element is missing.
		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(28412), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Color.Equals compares the known-color and name state as well as the ARGB value. A color
		' built with FromArgb(255, 255, 255) is therefore not equal to Color.White and is written
		' even though it looks the same.
		If _appearance.BackColor.Equals(System.Drawing.Color.White) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28444), _appearance.BackColor)
		End If

		If _appearance.BackColorAlternate.Equals(System.Drawing.Color.White) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28468), _appearance.BackColorAlternate)
		End If

		' Defaults taken from SystemColors are named system colors. A stored color is skipped only
		' if it is that same named color; an unnamed color with the same current RGB is still
		' written.
		If _appearance.BackColorBkg.Equals(SystemColors.AppWorkspace) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28492), _appearance.BackColorBkg)
		End If

		' The default comment color is an unnamed FromArgb value, so equality here reduces to ARGB
		' only when the stored color is also unnamed. A named color with the same RGB is still
		' written.
		If _appearance.CommentColor.Equals(System.Drawing.Color.FromArgb(255, 255, 200)) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28520), _appearance.CommentColor)
		End If

		If _appearance.EditorBackColor.Equals(System.Drawing.Color.White) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28556), _appearance.EditorBackColor)
		End If

		If _appearance.FixedBackColor.Equals(SystemColors.Control) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28604), _appearance.FixedBackColor)
		End If

		If _appearance.ScrollBarColor.Equals(SystemColors.Control) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28636), _appearance.ScrollBarColor)
		End If

		If _appearance.SelectionBorderColor.Equals(SystemColors.Highlight) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28674), _appearance.SelectionBorderColor)
		End If

		If _appearance.ForeColor.Equals(System.Drawing.Color.Black) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28702), _appearance.ForeColor)
		End If

		If _appearance.FixedForeColor.Equals(System.Drawing.Color.Black) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28728), _appearance.FixedForeColor)
		End If

		If _appearance.GridColor.Equals(SystemColors.ControlDark) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28762), _appearance.GridColor)
		End If

		If _appearance.CommentIndicatorColor.Equals(System.Drawing.Color.Red) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28806), _appearance.CommentIndicatorColor)
		End If

		If _appearance.BorderColor.Equals(System.Drawing.Color.Black) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28852), _appearance.BorderColor)
		End If

		If _appearance.CellBorderColor.Equals(System.Drawing.Color.FromArgb(192, 192, 192)) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28888), _appearance.CellBorderColor)
		End If

		If _appearance.EditorForeColor.Equals(System.Drawing.Color.Black) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28910), _appearance.EditorForeColor)
		End If

		If _appearance.DisabledForeColor.Equals(System.Drawing.Color.Gray) = False Then
			AddXmlColorNode(XmlDoc, oSheets, StringTable.GetString(28954), _appearance.DisabledForeColor)
		End If

		' BoldFixedCell is stored inverted: an element appears only when it is off.
		If _boldFixedCell = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(28994), StringTable.GetString(29024))
		End If

		' Boolean options are written with a constant value from the string table only in their
		' non-default state; the opposite state is expressed by the element's absence.
		If _readOnly Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29038), StringTable.GetString(29062))
		End If

		' Mode 2 has an empty case and values outside 0 to 3 match no case, so neither produces an
		' element.
		Select Case _layout.ScrollBarMode
			Case 0
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29074), StringTable.GetString(29100))
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29112), StringTable.GetString(29138))
			Case 2
			Case 3
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29164), StringTable.GetString(29190))
		End Select

		' Border mode 0 writes nothing, so only modes 1 and 2 leave an element.
		Select Case _layout.BorderMode
			Case 0
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29208), StringTable.GetString(29244))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29262), StringTable.GetString(29298))
		End Select

		If _cellBorderStyle = 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29326), StringTable.GetString(29366))
		End If

		' Drag mode 0, and any value above 3, writes nothing.
		Select Case _dragMode
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29384), StringTable.GetString(29416))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29462), StringTable.GetString(29494))
			Case 3
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29506), StringTable.GetString(29538))
		End Select

		If _layout.AutoFilter Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29550), StringTable.GetString(29598))
		End If

		' Mode 3 is filtered out before the Select. That mode, and any value other than 0, 1 or 2,
		' writes no element.
		If _selectionMode <> 3 Then
			Select Case _selectionMode

				Case 0
					AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29610), StringTable.GetString(29648))
				Case 1
					AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29660), StringTable.GetString(29698))
				Case 2
					AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29710), StringTable.GetString(29748))
			End Select
		End If

		If _layout.CellDragFill Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29766), StringTable.GetString(29796))
		End If

		' Each of the four move directions writes its own value; a direction outside 0 to 3 writes
		' nothing.
		Select Case _layout.MoveDirection
			Case 0
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29808), StringTable.GetString(29832))
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29842), StringTable.GetString(29866))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29876), StringTable.GetString(29900))
			Case 3
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29910), StringTable.GetString(29934))
		End Select

		' Time format codes 0 to 3 each map to their own value; any other code writes nothing.
		Select Case _timeFormatCode
			Case 0
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29950), StringTable.GetString(29974))
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(29984), StringTable.GetString(30008))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30026), StringTable.GetString(30050))
			Case 3
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30058), StringTable.GetString(30082))
		End Select

		If _allowUserSort Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30098), StringTable.GetString(30130))
		End If

		' The undo limit is written as its decimal text only when it is not 200. For example, 50
		' is stored as the text 50.
		If _maxUndoSteps <> 200 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30142), CType(_maxUndoSteps, String))
		End If

		If _layout.ShowHScroll = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30164), StringTable.GetString(30206))
		End If

		If _layout.ShowVScroll = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30220), StringTable.GetString(30256))
		End If

		If _extendLastColumn Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30270), StringTable.GetString(30304))
		End If

		If _layout.WrapText Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30316), StringTable.GetString(30352))
		End If

		If _displayDateMask Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30364), StringTable.GetString(30406))
		End If

		If _allowUserResizing = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30418), StringTable.GetString(30458))
		End If

		' The error mode is stored as its raw number and is written for every value except 3,
		' unlike the mode fields above that map each value to a separate string.
		If _errorMode <> 3 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30472), CType(_errorMode, String))
		End If

		If _hideSelection Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30508), StringTable.GetString(30540))
		End If

		If _scrollMode = 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30552), StringTable.GetString(30572))
		End If

		If _layout.HeaderMode = 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30594), StringTable.GetString(30626))
		End If

		If _gridLineMode = 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30644), StringTable.GetString(30672))
		End If

		If _allowUserPaste Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30696), StringTable.GetString(30726))
		End If

		If _drawsSecondPass Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30738), StringTable.GetString(30768))
		End If

		If _layout.Locked Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30780), StringTable.GetString(30796))
		End If

		If _showFocusRect = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30808), StringTable.GetString(30836))
		End If

		If _showScrollTips = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30850), StringTable.GetString(30890))
		End If

		If _isMultiSelect = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30904), StringTable.GetString(30930))
		End If

		' Selection style is written in both branches. 0 gives one value and every other number
		' gives the second, so a style of 2 is saved the same way as 1.
		If _layout.SelectionStyle = 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30944), StringTable.GetString(30982))
		Else
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(30996), StringTable.GetString(31034))
		End If

		' Resize modes 0, 1 and 2 each write their own value; mode 3 and any other number write
		' nothing.
		Select Case _layout.ColumnResizeMode
			Case 0
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31044), StringTable.GetString(31068))
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31080), StringTable.GetString(31104))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31128), StringTable.GetString(31152))
			Case 3
		End Select

		' Filter mode 0 writes nothing, and modes 1 to 3 each write their own value.
		Select Case _layout.FilterMode
			Case 0
			Case 1
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31172), StringTable.GetString(31202))
			Case 2
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31216), StringTable.GetString(31246))
			Case 3
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31266), StringTable.GetString(31296))
		End Select

		If _tooltipsEnabled Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31312), StringTable.GetString(31342))
		End If

		' The row height factor is written without a default check, as are the two pixels-per-inch
		' values and the MaxColumn and MaxRow that follow.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31354), CType(_layout.RowHeightFactor, String))

		If _maxTooltipWidth <> 200 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31390), CType(_maxTooltipWidth, String))
		End If

		' The horizontal and vertical pixels per inch are stored as GridHelpers reports them when
		' this save runs.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31430), CType(Rendering.GridHelpers.PixelsPerInchX, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31468), CType(Rendering.GridHelpers.PixelsPerInchY, String))

		' These are the same bounds that the cell, column-info and row-info loops below iterate
		' over.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31506), CType(_layout.MaxColumn, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31518), CType(_layout.MaxRow, String))
		' MinColumn, MinRow and the row number offset default to 1, and the frozen and fixed
		' counts default to 0. Each is written only when it differs from that default.
		If _layout.MinColumn <> 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31530), CType(_layout.MinColumn, String))
		End If

		If _layout.MinRow <> 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31552), CType(_layout.MinRow, String))
		End If

		If FrozenRowCount <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31574), CType(FrozenRowCount, String))
		End If

		If FrozenColumnCount <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31598), CType(FrozenColumnCount, String))
		End If

		If _fixedCount <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31622), CType(_fixedCount, String))
		End If

		If _rowNumberOffset <> 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31658), CType(_rowNumberOffset, String))
		End If

		' The selection range becomes an element with no children and four bound attributes.
		' oSheet is only a temporary handle here and is reused for every record that follows.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31690), "")
		oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

		oSheet.SetAttribute(StringTable.GetString(31714), CType(_layout.SelectionRange.MinCol, String))
		oSheet.SetAttribute(StringTable.GetString(31726), CType(_layout.SelectionRange.MinRow, String))
		oSheet.SetAttribute(StringTable.GetString(31738), CType(_layout.SelectionRange.EndColumn, String))
		oSheet.SetAttribute(StringTable.GetString(31750), CType(_layout.SelectionRange.EndRow, String))

		' The active range is saved the same way, as its own element with four bound attributes.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31762), "")
		oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

		oSheet.SetAttribute(StringTable.GetString(31784), CType(_layout.ActiveRange.MinCol, String))
		oSheet.SetAttribute(StringTable.GetString(31796), CType(_layout.ActiveRange.MinRow, String))
		oSheet.SetAttribute(StringTable.GetString(31808), CType(_layout.ActiveRange.EndColumn, String))
		oSheet.SetAttribute(StringTable.GetString(31820), CType(_layout.ActiveRange.EndRow, String))

		' The whole options section counts as 10, regardless of how many of its elements were
		' written.
		lNumObjects = lNumObjects + 10
		lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
		RaisePercentComplete(StringTable.GetString(31832), lXMLProgress)

		' This is the print setup section. oSheets is reassigned to each new section in turn, so
		' nothing further is added to the options section after this line.
		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(31858), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' VB's Len returns 0 for Nothing as well as for an empty string, so an unset name and an
		' empty one are both skipped.
		If Len(printSettings.DocumentName) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31880), printSettings.DocumentName)
		End If

		If Len(printSettings.PrinterName) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31908), printSettings.PrinterName)
		End If
		' Any exception while reading the paper size is discarded and serialization goes on. If
		' the failure occurs after the element was appended, that element keeps only the
		' attributes set so far.
		Try
			If printSettings.PaperSize Is Nothing = False Then
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(31934), "")
				oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

				oSheet.SetAttribute(StringTable.GetString(31956), printSettings.PaperSize.PaperName)
				oSheet.SetAttribute(StringTable.GetString(31978), CType(printSettings.PaperSize.Kind, String))
				oSheet.SetAttribute(StringTable.GetString(31990), CType(printSettings.PaperSize.Width, String))
				oSheet.SetAttribute(StringTable.GetString(32004), CType(printSettings.PaperSize.Height, String))
			End If
		Catch Ex
		End Try

		' Print orientation is always written, unlike the BoldFixedCell flag above which appears
		' only when off.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32020), Rendering.GridHelpers.ChooseString(printSettings.Landscape, StringTable.GetString(32042), StringTable.GetString(32054)))

		' The six header and footer texts follow the same Len rule as the document and printer
		' names, each written only when non-empty.
		If Len(printSettings.LeftHeader) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32068), printSettings.LeftHeader)
		End If

		If Len(printSettings.CenterHeader) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32092), printSettings.CenterHeader)
		End If

		If Len(printSettings.RightHeader) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32120), printSettings.RightHeader)
		End If

		If Len(printSettings.LeftFooter) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32146), printSettings.LeftFooter)
		End If

		If Len(printSettings.CenterFooter) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32170), printSettings.CenterFooter)
		End If

		If Len(printSettings.RightFooter) <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32198), printSettings.RightFooter)
		End If

		' The six header and footer fonts are written unconditionally, even when the matching text
		' above was skipped for being empty.
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32224), printSettings.LeftHeaderFont)
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32256), printSettings.CenterHeaderFont)
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32292), printSettings.RightHeaderFont)
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32326), printSettings.LeftFooterFont)
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32358), printSettings.CenterFooterFont)
		AddXmlFontNode(XmlDoc, oSheets, StringTable.GetString(32394), printSettings.RightFooterFont)

		' Only the Thin, Thick and Dot line styles produce an element; any other style writes
		' nothing, for the header here and for the footer below.
		Select Case printSettings.HeaderLineStyle
			Case LineStyleEnum.Thin
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32428), StringTable.GetString(32462))
			Case LineStyleEnum.Thick
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32474), StringTable.GetString(32508))
			Case LineStyleEnum.Dot
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32522), StringTable.GetString(32556))
		End Select

		Select Case printSettings.FooterLineStyle
			Case LineStyleEnum.Thin
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32566), StringTable.GetString(32600))
			Case LineStyleEnum.Thick
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32612), StringTable.GetString(32646))
			Case LineStyleEnum.Dot
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32660), StringTable.GetString(32694))
		End Select

		' The six margins are always written as numbers, with no default check.
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32704), CType(printSettings.LeftMargin, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32728), CType(printSettings.RightMargin, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32754), CType(printSettings.TopMargin, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32776), CType(printSettings.BottomMargin, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32804), CType(printSettings.HeaderMargin, String))
		AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32832), CType(printSettings.FooterMargin, String))

		If printSettings.BlackAndWhite Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32860), StringTable.GetString(32890))
		End If

		If printSettings.PrintFixedRow Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32902), StringTable.GetString(32932))
		End If

		If printSettings.PrintFixedColumn Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32944), StringTable.GetString(32980))
		End If

		If printSettings.PrintGridLines Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(32992), StringTable.GetString(33024))
		End If

		' Printing cell borders is the one print flag stored when false; the other print flags
		' here are stored when true.
		If printSettings.PrintCellBorders = False Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33036), StringTable.GetString(33072))
		End If

		If printSettings.CenterHorizontally Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33086), StringTable.GetString(33126))
		End If

		If printSettings.CenterVertically Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33138), StringTable.GetString(33174))
		End If

		If printSettings.MirrorMargins Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33186), StringTable.GetString(33216))
		End If

		' The first page number defaults to 1. The title and print row and column counts below are
		' written only when positive, so both zero and negative values are omitted.
		If printSettings.FirstPageNumber <> 1 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33228), CType(printSettings.FirstPageNumber, String))
		End If

		If printSettings.PrintTitleRows > 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33262), CType(printSettings.PrintTitleRows, String))
		End If

		If printSettings.PrintTitleColumns > 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33294), CType(printSettings.PrintTitleColumns, String))
		End If

		If printSettings.PrintBottomTitleRows > 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33332), CType(printSettings.PrintBottomTitleRows, String))
		End If

		If printSettings.PrintRows > 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33376), CType(printSettings.PrintRows, String))
		End If

		If printSettings.PrintColumns > 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33398), CType(printSettings.PrintColumns, String))
		End If

		' Border line widths are omitted at 0 and zoom is omitted at 100.
		If printSettings.ThinBorderLineWidth <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33426), CType(printSettings.ThinBorderLineWidth, String))
		End If

		If printSettings.ThickBorderLineWidth <> 0 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33468), CType(printSettings.ThickBorderLineWidth, String))
		End If

		If printSettings.Zoom <> 100 Then
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33512), CType(printSettings.Zoom, String))
		End If

		' Print setup counts as 10 in one step, like the options section.
		lNumObjects = lNumObjects + 10
		lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
		RaisePercentComplete(StringTable.GetString(33524), lXMLProgress)

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(33550), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' reportTitles is read 1-based, from 1 to Count. An empty collection gives no records, and
		' the section left empty is removed by the final cleanup.
		For lIndex = 1 To reportTitles.Count
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33578), "")
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

			' Text, image key and height are passed for every title even when empty, and color and
			' font follow unconditionally. Only the print-on-all-pages flag and the two alignment
			' choices are optional.
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33604), reportTitles.Item(lIndex).Text)
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33616), reportTitles.Item(lIndex).ImageKey)
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33636), CType(reportTitles.Item(lIndex).Height, String))

			If reportTitles.Item(lIndex).PrintOnAllPages Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33652), StringTable.GetString(33686))
			End If

			AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(33698), reportTitles.Item(lIndex).Color)
			AddXmlFontNode(XmlDoc, oSheet, StringTable.GetString(33712), reportTitles.Item(lIndex).Font)

			' An Align other than Left, Center or Right writes no element, and likewise an AlignTo
			' other than Grid or Margin.
			Select Case reportTitles.Item(lIndex).Align
				Case HorizontalAlignment.Left
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33724), StringTable.GetString(33738))
				Case HorizontalAlignment.Center
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33750), StringTable.GetString(33764))
				Case HorizontalAlignment.Right
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33780), StringTable.GetString(33794))
			End Select

			Select Case reportTitles.Item(lIndex).AlignTo
				Case AlignToEnum.Grid
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33808), StringTable.GetString(33826))
				Case AlignToEnum.Margin
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33838), StringTable.GetString(33856))
			End Select

			' Each title adds 5, matching its weight in the total.
			lNumObjects = lNumObjects + 5
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(33872), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(33898), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Writes one record per _columnInfos entry from 0 to MaxRow, with the index stored as an
		' attribute. Each record then receives its kind, format kind, barcode type and width, plus
		' optional extras.
		For lIndex = 0 To _layout.MaxRow
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(33916), "")
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)
			oSheet.SetAttribute(StringTable.GetString(33932), CType(lIndex, String))
			' Kind2 value 6 has no case and writes no kind element, and neither does any value
			' above 9.
			Select Case _columnInfos(lIndex).Kind2
				Case 0
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33942), StringTable.GetString(33954))
				Case 1
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(33972), StringTable.GetString(33984))
				Case 2
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34004), StringTable.GetString(34016))
				Case 3
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34036), StringTable.GetString(34048))
				Case 4
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34068), StringTable.GetString(34080))
				Case 5
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34096), StringTable.GetString(34108))
				Case 7
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34130), StringTable.GetString(34142))
				Case 8
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34154), StringTable.GetString(34166))
				Case 9
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34186), StringTable.GetString(34198))
			End Select

			' Format kind 0 writes nothing; values 1 to 6 each have their own string.
			Select Case _columnInfos(lIndex).FormatKind
				Case 0
				Case 1
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34216), StringTable.GetString(34228))
				Case 2
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34244), StringTable.GetString(34256))
				Case 3
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34274), StringTable.GetString(34286))
				Case 4
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34302), StringTable.GetString(34314))
				Case 5
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34328), StringTable.GetString(34340))
				Case 6
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34354), StringTable.GetString(34366))
			End Select

			' Barcode types 0 to 7 each write a value, 0 included, so a record lacks this element
			' only when the type is out of that range.
			Select Case _columnInfos(lIndex).BarcodeType
				Case 0
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34384), StringTable.GetString(34410))
				Case 1
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34428), StringTable.GetString(34454))
				Case 2
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34470), StringTable.GetString(34496))
				Case 3
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34516), StringTable.GetString(34542))
				Case 4
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34562), StringTable.GetString(34588))
				Case 5
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34608), StringTable.GetString(34634))
				Case 6
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34650), StringTable.GetString(34676))
				Case 7
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34690), StringTable.GetString(34716))
			End Select

			' Cell width is written unconditionally; decimal places and maximum length follow only
			' when positive.
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34750), CType(_columnInfos(lIndex).CellWidth, String))

			If _columnInfos(lIndex).DecimalPlaces > 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34764), CType(_columnInfos(lIndex).DecimalPlaces, String))
			End If

			If _columnInfos(lIndex).MaxLength > 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34780), CType(_columnInfos(lIndex).MaxLength, String))
			End If

			' An empty or Nothing format string for the column's FormatIndex leaves the element
			' out; otherwise GetFormatString is called a second time for the value.
			If Len(GetFormatString(_columnInfos(lIndex).FormatIndex)) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34810), GetFormatString(_columnInfos(lIndex).FormatIndex))
			End If

			' Alignment packs several fields. Bits 0-1 pick the first part of a combined string,
			' and bits 2-3, shifted down by integer division by 4, pick the second. Example:
			' Alignment = 9 gives 9 And 3 = 1 and (9 And 12) \ 4 = 2, so the second entry of the
			' first table is joined with the third entry of the second, and the joined string is
			' always written.
			Select Case (_columnInfos(lIndex).Alignment And 3)
				Case 0
					rangeName = StringTable.GetString(34838)
				Case 1
					rangeName = StringTable.GetString(34856)
				Case 2
					rangeName = StringTable.GetString(34868)
				Case 3
					rangeName = StringTable.GetString(34884)
			End Select

			Select Case (_columnInfos(lIndex).Alignment And 12) \ 4
				Case 0
					rangeName = rangeName & StringTable.GetString(34898)
				Case 1
					rangeName = rangeName & StringTable.GetString(34916)
				Case 2
					rangeName = rangeName & StringTable.GetString(34926)
				Case 3
					rangeName = rangeName & StringTable.GetString(34942)
			End Select

			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34958), rangeName)

			' Bits with values 16 and 32 are independent flags, and each adds its own element when
			' set.
			If (_columnInfos(lIndex).Alignment And 16) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(34980), StringTable.GetString(34996))
			End If

			If (_columnInfos(lIndex).Alignment And 32) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35008), StringTable.GetString(35026))
			End If

			' Bits 6-7 hold a third field that is read the same way, and a value of 0 writes
			' nothing. Example: Alignment = 130 gives (130 And 192) \ 64 = 2.
			Select Case (_columnInfos(lIndex).Alignment And 192) \ 64
				Case 0
				Case 1
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35040), StringTable.GetString(35078))
				Case 2
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35100), StringTable.GetString(35138))
				Case 3
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35162), StringTable.GetString(35200))
			End Select

			' Visibility is stored only for hidden columns.
			If _columnInfos(lIndex).Visible = False Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35220), StringTable.GetString(35238))
			End If

			' Each column adds 5, matching the (MaxRow + 1) * 5 term in the total.
			lNumObjects = lNumObjects + 5
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(35252), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(35278), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Walks _rowInfos over 0 to MaxColumn. An entry that is visible, unlocked and has height
		' -1 is entirely at its defaults and gets no record, but the jump still lands on the
		' progress update.
		For lIndex = 0 To _layout.MaxColumn
			If _rowInfos(lIndex).Visible Then
				If _rowInfos(lIndex).Locked = False Then
					If _rowInfos(lIndex).RowHeight = -1 Then
						GoTo SKIP_SERIALIZATION
					End If
				End If
			End If

			' The row index is the element's text rather than an attribute. Height, hidden and
			' locked are attributes added only when non-default.
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(35290), CType(lIndex, String))
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

			' A height of -1 is the default marker, so a row written only because it is hidden or
			' locked carries no height attribute.
			If _rowInfos(lIndex).RowHeight <> -1 Then
				oSheet.SetAttribute(StringTable.GetString(35300), CType(_rowInfos(lIndex).RowHeight, String))
			End If

			If _rowInfos(lIndex).Visible = False Then
				oSheet.SetAttribute(StringTable.GetString(35316), StringTable.GetString(35334))
			End If

			If _rowInfos(lIndex).Locked Then
				oSheet.SetAttribute(StringTable.GetString(35348), StringTable.GetString(35364))
			End If

' Both the skipped path and the written path arrive here, so every row adds exactly 1 to the
' progress.
SKIP_SERIALIZATION:
			lNumObjects = lNumObjects + 1
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(35376), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(35402), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Each font record gets an id made of a fixed prefix joined with its table index, followed
		' by its name and size as attributes.
		For lIndex = 0 To UBound(_fontTable)
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(35416), "")
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)
			oSheet.SetAttribute(StringTable.GetString(35428), StringTable.GetString(35436) & CType(lIndex, String))
			oSheet.SetAttribute(StringTable.GetString(35442), _fontTable(lIndex).FontName)
			oSheet.SetAttribute(StringTable.GetString(35462), CType(_fontTable(lIndex).FontSize, String))

			' FontStyleBits is a bit set. Each of bits 1, 2, 4 and 8 becomes its own attribute when
			' set, and higher bits are ignored.
			If (_fontTable(lIndex).FontStyleBits And 1) <> 0 Then
				oSheet.SetAttribute(StringTable.GetString(35474), StringTable.GetString(35486))
			End If

			If (_fontTable(lIndex).FontStyleBits And 2) <> 0 Then
				oSheet.SetAttribute(StringTable.GetString(35498), StringTable.GetString(35514))
			End If

			If (_fontTable(lIndex).FontStyleBits And 4) <> 0 Then
				oSheet.SetAttribute(StringTable.GetString(35526), StringTable.GetString(35548))
			End If

			If (_fontTable(lIndex).FontStyleBits And 8) <> 0 Then
				oSheet.SetAttribute(StringTable.GetString(35560), StringTable.GetString(35590))
			End If

			' Each font adds 1, matching the fonts term in the total.
			lNumObjects = lNumObjects + 1
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(35602), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(35628), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Each style record gets an id built like the font ids and a child element whose
		' attributes come from the packed BoxTop and BoxRight fields. The remaining fields become
		' further child elements of the style.
		For lIndex = 0 To UBound(_styleTable)
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(35644), "")
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)
			oSheet.SetAttribute(StringTable.GetString(35658), StringTable.GetString(35666) & CType(lIndex, String))
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(35672), "")
			oobj = CType(oSheet.ChildNodes(oSheet.ChildNodes.Count - 1), XmlElement)

			' BoxTop holds four 2-bit fields, at bits 0-1, 2-3, 4-5 and 6-7, and a field value of
			' 0 writes no attribute. Example: BoxTop = 201, binary 11001001, gives the fields 1,
			' 2, 0 and 3, so three attributes are set and the third field is omitted.
			Select Case (_styleTable(lIndex).BoxTop And 3)
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(35688), StringTable.GetString(35700))
				Case 2
					oobj.SetAttribute(StringTable.GetString(35712), StringTable.GetString(35724))
				Case 3
					oobj.SetAttribute(StringTable.GetString(35738), StringTable.GetString(35750))
			End Select

			Select Case (_styleTable(lIndex).BoxTop And 12) \ 4
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(35760), StringTable.GetString(35774))
				Case 2
					oobj.SetAttribute(StringTable.GetString(35786), StringTable.GetString(35800))
				Case 3
					oobj.SetAttribute(StringTable.GetString(35814), StringTable.GetString(35828))
			End Select

			Select Case (_styleTable(lIndex).BoxTop And 48) \ 16
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(35838), StringTable.GetString(35848))
				Case 2
					oobj.SetAttribute(StringTable.GetString(35860), StringTable.GetString(35870))
				Case 3
					oobj.SetAttribute(StringTable.GetString(35884), StringTable.GetString(35894))
			End Select

			Select Case (_styleTable(lIndex).BoxTop And 192) \ 64
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(35904), StringTable.GetString(35920))
				Case 2
					oobj.SetAttribute(StringTable.GetString(35932), StringTable.GetString(35948))
				Case 3
					oobj.SetAttribute(StringTable.GetString(35962), StringTable.GetString(35978))
			End Select

			' Only BoxRight's two low 2-bit fields become attributes; its bit 16 is read later as
			' a separate flag element, and its other bits are not read.
			Select Case (_styleTable(lIndex).BoxRight And 3)
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(35988), StringTable.GetString(36012))
				Case 2
					oobj.SetAttribute(StringTable.GetString(36024), StringTable.GetString(36048))
				Case 3
					oobj.SetAttribute(StringTable.GetString(36062), StringTable.GetString(36086))
			End Select

			Select Case (_styleTable(lIndex).BoxRight And 12) \ 4
				Case 0
				Case 1
					oobj.SetAttribute(StringTable.GetString(36096), StringTable.GetString(36124))
				Case 2
					oobj.SetAttribute(StringTable.GetString(36136), StringTable.GetString(36164))
				Case 3
					oobj.SetAttribute(StringTable.GetString(36178), StringTable.GetString(36206))
			End Select

			' BoxLeft is split like a column's Alignment: bits 0-3 form one combined string that
			' is always written, and the bits 16, 32, 64 and 128 each add a flag element.
			Select Case (_styleTable(lIndex).BoxLeft And 3)
				Case 0
					rangeName = StringTable.GetString(36216)
				Case 1
					rangeName = StringTable.GetString(36234)
				Case 2
					rangeName = StringTable.GetString(36246)
				Case 3
					rangeName = StringTable.GetString(36262)
			End Select

			Select Case (_styleTable(lIndex).BoxLeft And 12) \ 4
				Case 0
					rangeName = rangeName & StringTable.GetString(36276)
				Case 1
					rangeName = rangeName & StringTable.GetString(36294)
				Case 2
					rangeName = rangeName & StringTable.GetString(36304)
				Case 3
					rangeName = rangeName & StringTable.GetString(36320)
			End Select

			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36336), rangeName)

			If (_styleTable(lIndex).BoxLeft And 16) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36358), StringTable.GetString(36374))
			End If

			If (_styleTable(lIndex).BoxLeft And 32) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36386), StringTable.GetString(36398))
			End If

			If (_styleTable(lIndex).BoxLeft And 64) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36410), StringTable.GetString(36430))
			End If

			If (_styleTable(lIndex).BoxLeft And 128) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36442), StringTable.GetString(36464))
			End If

			' BoxBottom's low three bits give values 0 to 7. Values 0 and 7 write nothing, values
			' 1 to 6 each write their own string, and higher bits are not read.
			Select Case (_styleTable(lIndex).BoxBottom And 7)
				Case 0
				Case 1
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36478), StringTable.GetString(36490))
				Case 2
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36506), StringTable.GetString(36518))
				Case 3
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36536), StringTable.GetString(36548))
				Case 4
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36564), StringTable.GetString(36576))
				Case 5
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36590), StringTable.GetString(36602))
				Case 6
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36616), StringTable.GetString(36628))
			End Select

			If (_styleTable(lIndex).BoxRight And 16) <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(36646), StringTable.GetString(36672))
			End If

			' The back color is skipped only when it equals Color.Black under Color.Equals, which
			' includes the named-color state.
			If _styleTable(lIndex).BoxBackColor.Equals(System.Drawing.Color.Black) = False Then
				AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(36692), _styleTable(lIndex).BoxBackColor)
			End If

			' The fore color is written only when BoxLeft bit 32 is set, the same bit that added a
			' flag element above. Without that bit the fore color is not saved at all.
			If (_styleTable(lIndex).BoxLeft And 32) <> 0 Then
				AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(36714), _styleTable(lIndex).BoxForeColor)
			End If

			' Each style adds 10, matching its weight in the total.
			lNumObjects = lNumObjects + 10
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(36736), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(36762), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' This section writes the cells whose handle is not negative. Each cell with HasValue
		' becomes one element whose text is its formula, with i and j stored as two position
		' attributes.
		For i = 0 To _layout.MaxColumn
			For j = 0 To _layout.MaxRow
				If _cellHandles(j, i).ToInt64 >= 0 Then
					LoadCellData(i, j, cell, False, True)
					If cell.HasValue Then
						AddXmlNode(XmlDoc, oSheets, StringTable.GetString(36776), cell.Formula)
						oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)
						oSheet.SetAttribute(StringTable.GetString(36788), CType(i, String))
						oSheet.SetAttribute(StringTable.GetString(36798), CType(j, String))

						' Font and style indexes of 0 are left out, as are empty comments and tags
						' and a barcode type of 0.
						If cell.FontIndex > 0 Then
							oSheet.SetAttribute(StringTable.GetString(36808), CType(cell.FontIndex, String))
						End If

						If cell.StyleIndex > 0 Then
							oSheet.SetAttribute(StringTable.GetString(36820), CType(cell.StyleIndex, String))
						End If

						' The low four bits of Flags form a value that is written as a number
						' unless it equals 6. Example: Flags = 70, which is 64 + 6, gives 70 And
						' 15 = 6, so no number is written; bit 64 is set, though, and adds the
						' flag attribute below.
						If CType(cell.Flags And 15, Byte) <> 6 Then
							oSheet.SetAttribute(StringTable.GetString(36834), CType(CType(cell.Flags And 15, Byte), String))
						End If

						If Len(cell.Comment) > 0 Then
							oSheet.SetAttribute(StringTable.GetString(36846), cell.Comment)
						End If

						If Len(cell.Tag) > 0 Then
							oSheet.SetAttribute(StringTable.GetString(36856), cell.Tag)
						End If

						If cell.BarcodeType > 0 Then
							oSheet.SetAttribute(StringTable.GetString(36874), CType(cell.BarcodeType, String))
						End If

						If (cell.Flags And 64) <> 0 Then
							oSheet.SetAttribute(StringTable.GetString(36900), StringTable.GetString(36920))
						End If

						' Each written cell adds 8, matching the weight given in the counting
						' pass.
						lNumObjects = lNumObjects + 8
						lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
						RaisePercentComplete(StringTable.GetString(36932), lXMLProgress)
					End If
				End If
			Next
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(36958), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Charts are read 1-based from _charts and cast to Chart. Each record stores its anchor
		' row and column as attributes and has a child element holding the four bounds of its data
		' range.
		For lIndex = 1 To _charts.Count
			Dim ch As Chart

			ch = CType(_charts.Item(lIndex), Chart)
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(36974), "")
			oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

			oSheet.SetAttribute(StringTable.GetString(36988), CType(ch.Row, String))
			oSheet.SetAttribute(StringTable.GetString(36998), CType(ch.Col, String))
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37008), "")
			oobj = CType(oSheet.ChildNodes(oSheet.ChildNodes.Count - 1), XmlElement)

			oobj.SetAttribute(StringTable.GetString(37032), CType(ch.FirstRow, String))
			oobj.SetAttribute(StringTable.GetString(37044), CType(ch.FirstCol, String))
			oobj.SetAttribute(StringTable.GetString(37056), CType(ch.LastRow, String))
			oobj.SetAttribute(StringTable.GetString(37068), CType(ch.LastCol, String))

			' The three chart colors are written with no default check.
			AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(37080), ch.AxesColor)
			AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(37102), ch.GridLinesColor)
			AddXmlColorNode(XmlDoc, oSheet, StringTable.GetString(37134), ch.WallColor)

			If ch.DisplayAxes = False Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37156), StringTable.GetString(37182))
			End If

			' Each of the four axes-label settings writes its own value, so None is stored
			' explicitly rather than by absence.
			Select Case ch.DisplayAxesLabels
				Case SelraVex.Chart.AxesLabelsEnum.None
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37196), StringTable.GetString(37234))
				Case SelraVex.Chart.AxesLabelsEnum.XAxis
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37246), StringTable.GetString(37284))
				Case SelraVex.Chart.AxesLabelsEnum.YAxis
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37298), StringTable.GetString(37336))
				Case SelraVex.Chart.AxesLabelsEnum.Both
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37350), StringTable.GetString(37388))
			End Select

			If ch.DisplayGridLines = False Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37400), StringTable.GetString(37436))
			End If

			If ch.DisplayLegend = False Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37450), StringTable.GetString(37480))
			End If

			If ch.DisplayDataLabels Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37494), StringTable.GetString(37532))
			End If

			If ch.DisplayCategoryName Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37544), StringTable.GetString(37586))
			End If

			If ch.HideDecimalAxisLabel Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37598), StringTable.GetString(37642))
			End If

			If ch.ScaleFont Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37654), StringTable.GetString(37676))
			End If

			' Only the six listed chart types produce an element; any other type leaves none.
			Select Case ch.ChartType
				Case SelraVex.Chart.ChartTypeEnum.ColumnClustered
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37688), StringTable.GetString(37710))
				Case SelraVex.Chart.ChartTypeEnum.Line
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37744), StringTable.GetString(37766))
				Case SelraVex.Chart.ChartTypeEnum.Pie
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37778), StringTable.GetString(37800))
				Case SelraVex.Chart.ChartTypeEnum.ColumnClustered3D
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37810), StringTable.GetString(37832))
				Case SelraVex.Chart.ChartTypeEnum.Line3D
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37870), StringTable.GetString(37892))
				Case SelraVex.Chart.ChartTypeEnum.Pie3D
					AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37908), StringTable.GetString(37930))
			End Select

			' The plot direction is always written: one value when PlotBy is Columns and the other
			' for anything else. The line width is always written too.
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37944), Rendering.GridHelpers.ChooseString(ch.PlotBy = SelraVex.Chart.PlotTypeEnum.Columns, StringTable.GetString(37960), StringTable.GetString(37978)))
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(37990), CType(ch.LineWidth, String))

			' The label angle is omitted at 0, HideSmallPercentage at -1, and YMin at 0.
			If ch.XAxisLabelAngle <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38012), CType(ch.XAxisLabelAngle, String))
			End If

			If ch.HideSmallPercentage <> -1 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38046), CType(ch.HideSmallPercentage, String))
			End If

			If ch.YMin <> 0 Then
				AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38088), CType(ch.YMin, String))
			End If

			' Writes one color node per series, in order from 0 to GetSeriesCount() - 1, under a
			' container element; a chart with no series gets an empty container. j is reused here
			' because the cell loops are finished.
			AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38100), "")
			oobj = CType(oSheet.ChildNodes(oSheet.ChildNodes.Count - 1), XmlElement)

			For j = 0 To ch.GetSeriesCount() - 1
				AddXmlColorNode(XmlDoc, oobj, StringTable.GetString(38128), ch.GetSeriesColorAt(j))
			Next

			' Each chart adds 16.
			lNumObjects = lNumObjects + 16
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(38134), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(38160), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Each image's file is read whole from disk and embedded as Base64 element text, with the
		' image key as an attribute. A file that Dir$ cannot find, or whose length is 0, gets no
		' element, but progress still advances by 10.
		For lIndex = 1 To _imageList.Count()
			If Len(Dir$(_imageList.Item(lIndex).FilePath(), FileAttribute.[Normal])) > 0 AndAlso FileLen(_imageList.Item(lIndex).FilePath()) > 0 Then
				lFile = FreeFile()
				' ReDim with upper bound FileLen - 1 gives exactly FileLen bytes, so FileGet fills
				' the whole array from the start of the file. Example: a 1,024-byte file gives
				' aData(0 To 1023).
				ReDim aData(CInt(FileLen(_imageList.Item(lIndex).FilePath()) - 1))
				' The file is opened for binary read with shared access and is closed before its
				' bytes are encoded.
				FileOpen(lFile, _imageList.Item(lIndex).FilePath(), OpenMode.Binary, OpenAccess.Read, OpenShare.[Shared])
				FileGet(lFile, aData)
				FileClose(lFile)
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(38176), Convert.ToBase64String(aData))
				oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

				oSheet.SetAttribute(StringTable.GetString(38190), _imageList.Item(lIndex).Key)
				' Clearing the reference means aData holds at most one image's bytes at a time.
				aData = Nothing
			End If

			lNumObjects = lNumObjects + 10
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(38200), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(38226), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' Loops over the same indexes, with the same Kind2 test and the same lookup, as the
		' combo-counting loop at the top, so the increment below matches the counted weight.
		For lIndex = 1 To _layout.MaxRow
			If _columnInfos(lIndex).Kind2 = 1 Then
				Dim combo As Global.SelraVex.Controls.ComboEditor

				combo = FindComboEditor(lIndex)
				If Not combo Is Nothing Then
					AddXmlNode(XmlDoc, oSheets, StringTable.GetString(38250), "")
					oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)
					' The column index goes into an attribute, followed by the list width and row
					' count, which are always written; the three boolean flags are written only
					' when true.
					oSheet.SetAttribute(StringTable.GetString(38270), CType(lIndex, String))

					oSheet.SetAttribute(StringTable.GetString(38280), CType(combo.DropdownListWidth, String))
					oSheet.SetAttribute(StringTable.GetString(38318), CType(combo.ListRows, String))

					If combo.AutoComplete Then
						oSheet.SetAttribute(StringTable.GetString(38338), StringTable.GetString(38366))
					End If

					If combo.Locked Then
						oSheet.SetAttribute(StringTable.GetString(38378), StringTable.GetString(38394))
					End If

					If combo.Sorted Then
						oSheet.SetAttribute(StringTable.GetString(38406), StringTable.GetString(38422))
					End If

					' The search mode is always written: one value for BinarySearch and the other
					' for every other mode.
					If combo.SearchMode = SearchModeEnum.BinarySearch Then
						oSheet.SetAttribute(StringTable.GetString(38434), StringTable.GetString(38458))
					Else
						oSheet.SetAttribute(StringTable.GetString(38474), StringTable.GetString(38498))
					End If

					For i = 0 To combo.GetItems().Count - 1
						' The type test is exact. GetType() Is GetType(ImageComboBoxItem) is true
						' only for that class itself, so an item of a derived class goes through
						' GetItemText like a plain item.
						If combo.GetItems().Item(i).GetType() Is GetType(ImageComboBoxItem) Then
							Dim imageItem As ImageComboBoxItem

							imageItem = CType(combo.GetItems().Item(i), ImageComboBoxItem)
							AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38514), imageItem.Text)
						Else
							AddXmlNode(XmlDoc, oSheet, StringTable.GetString(38526), combo.GetItemText(i))
						End If

						oobj = CType(oSheet.ChildNodes(oSheet.ChildNodes.Count - 1), XmlElement)
					Next

					' The item count is read again here, so the increment is 1 plus the count at
					' this moment, the same value the counting pass added if the list has not
					' changed since.
					lNumObjects = lNumObjects + 1 + combo.GetItems().Count
					lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
					RaisePercentComplete(StringTable.GetString(38538), lXMLProgress)
				End If
			End If
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(38564), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' A single entry at index 0 with all four bounds equal to 0 is treated as no merged
		' ranges: nothing is written, and the empty section is dropped later. A second entry, or
		' any nonzero bound in the first, causes every entry to be written, index 0 included.
		If UBound(_mergedRanges) <> 0 OrElse (_mergedRanges(0).MinCol <> 0) OrElse _
		 (_mergedRanges(0).EndColumn <> 0) OrElse (_mergedRanges(0).MinRow <> 0) OrElse _
		 (_mergedRanges(0).EndRow <> 0) Then
			For lIndex = 0 To UBound(_mergedRanges)
				AddXmlNode(XmlDoc, oSheets, StringTable.GetString(38588), "")
				oSheet = CType(oSheets.ChildNodes(oSheets.ChildNodes.Count - 1), XmlElement)

				oSheet.SetAttribute(StringTable.GetString(38610), CType(_mergedRanges(lIndex).MinCol, String))
				oSheet.SetAttribute(StringTable.GetString(38622), CType(_mergedRanges(lIndex).MinRow, String))
				oSheet.SetAttribute(StringTable.GetString(38634), CType(_mergedRanges(lIndex).EndColumn, String))
				oSheet.SetAttribute(StringTable.GetString(38646), CType(_mergedRanges(lIndex).EndRow, String))

				' Each merged range adds 4.
				lNumObjects = lNumObjects + 4
				lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
				RaisePercentComplete(StringTable.GetString(38658), lXMLProgress)
			Next
		End If

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(38684), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		' The page-break collections are read 1-based. Each break becomes an element whose text is
		' its Location, with horizontal and vertical breaks in separate sections.
		For lIndex = 1 To _hPageBreaks.Count()
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(38710), CType(_hPageBreaks.Item(lIndex).Location, String))
			lNumObjects = lNumObjects + 1
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(38716), lXMLProgress)
		Next

		AddXmlNode(XmlDoc, xmlRoot, StringTable.GetString(38742), "")
		oSheets = CType(xmlRoot.ChildNodes(xmlRoot.ChildNodes.Count - 1), XmlElement)

		For lIndex = 1 To _vPageBreaks.Count()
			AddXmlNode(XmlDoc, oSheets, StringTable.GetString(38768), CType(_vPageBreaks.Item(lIndex).Location, String))
			lNumObjects = lNumObjects + 1
			lXMLProgress = CInt(5 + 93 * lNumObjects / lTotalNum)
			RaisePercentComplete(StringTable.GetString(38774), lXMLProgress)
		Next

		' Removes every top-level section left without children, for example titles, charts,
		' images or breaks when there are none. The loop runs backwards so that removing node i
		' only shifts nodes already visited and no section is skipped.
		For i = xmlRoot.ChildNodes.Count - 1 To 0 Step -1
			If (xmlRoot.ChildNodes(i).ChildNodes.Count = 0) Then
				xmlRoot.RemoveChild(xmlRoot.ChildNodes(i))
			End If
		Next

		' The document is returned in memory; nothing in this function writes it to disk.
		Return XmlDoc
	End Function

#End Region

End Class
End Namespace
